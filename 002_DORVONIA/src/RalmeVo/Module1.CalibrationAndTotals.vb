' Handles calibration and configuration changes for process loops, plus pump flow totalizing and
' number formatting for display, all working on the shared goLoops(unit, loop) array. Each change
' routine first updates the live loop object, in most cases only when bHasHdw is set. It then
' saves the new value through SaveDBValue and, for calibration, also through SaveCalibrationValue
' as a record that can be restored. Zero and span changes on input modules 10 to 13, device 0,
' also copy the offset and zero standard into the controller ini file and the UnitIni cache.
' PumpCalcTotalFlowRate adds to totals in memory on each call and writes every loop's total to the
' database about once an hour, timed by the shared dLastTotalUpdate. Every routine catches its own
' exceptions and logs them through EvLogger when it exists, and most also show a message box.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports B310CTRL
Namespace RalmeVo
Partial Module Module1

#Region "QUAVOVEX CALIBRATION ROUTINES"


    ''' <summary>
    ''' Applies a new zero to one loop through SetZero, then reads InputOffset and ZeroStandard back
    ''' from the loop; the read-back values, not fValue, are what get stored. Loop 0 is refused by
    ''' throwing, which goes to the catch, shows the message box and changes nothing. Without
    ''' hardware the saves are skipped and dValue keeps its default 0 values for the later steps.
    ''' </summary>
    Public Sub ChangeZeroCalib(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Single)
        'determine the agitator loops based on the current option page
        'selected
        Dim l_sKeys(3), sLpName As String
        ' Index 0 is not written by the zero routine; only the offset and zero standard keys at
        ' indexes 1 and 2 are used here.
        l_sKeys(0) = "CalSpanGain"          'calcurve parameters tblLoop
        l_sKeys(1) = "InputOffset"
        l_sKeys(2) = "ZeroStandard"

        Try
            Dim dValue(2) As Double
            Dim lModule, lDevice As Integer


            If iLoop = 0 Then Throw New Exception("Attemp to calibrate Agit Loop")

            If bHasHdw Then
                sLpName = goLoops(iUnit, iLoop).LpName

                ' The extra parentheses around fValue pass it by value in VB, so SetZero cannot
                ' change the caller's variable even if its parameter is ByRef.
                goLoops(iUnit, iLoop).SetZero((fValue))
                'update the calibration values
                dValue(1) = CDbl(goLoops(iUnit, iLoop).InputOffset)
                dValue(2) = CDbl(goLoops(iUnit, iLoop).ZeroStandard)

                ' The table rows are written before the calibration records, so if a record write
                ' throws, the rows are already changed and the ini and shared-input steps below
                ' are skipped.
                SaveDBValue(iUnit, iLoop, l_sKeys(1), CStr(dValue(1)), False)
                SaveDBValue(iUnit, iLoop, l_sKeys(2), CStr(dValue(2)), True)

                'Create CAL RECORD (can be used to restore if adjustments go awry.
                SaveCalibrationValue(iUnit, sLpName, l_sKeys(1), CStr(dValue(1)))
                SaveCalibrationValue(iUnit, sLpName, l_sKeys(2), CStr(dValue(2)))
            End If

            ' Module and device are read outside the hardware check, so this part runs for any
            ' loop that has a goLoops entry.
            lModule = goLoops(iUnit, iLoop).InputModule
            lDevice = goLoops(iUnit, iLoop).InputDevice
            ' Modules 10 to 12 map to ini keys "TMFC1" to "TMFC3" and module 13 to "TMFCOvl", so
            ' module 11 writes TMFC2Offset and TMFC2ZeroStd. UnitIni keeps them in the same slot as
            ' the ini key: 1 to 3, and 0 for the overlay (Val("Ovl") is 0).
            If (lModule >= 10 And lModule <= 13 And lDevice = 0) Then
                Dim sMod As String
                If lModule = 13 Then
                    sMod = "Ovl"
                Else
                    sMod = CStr(lModule - 9)
                End If
                SaveControlIniValue(iUnit, "TMFC" & sMod & "Offset", CStr(dValue(1)))
                ' CInt rounds the offset to a whole number with banker's rounding (2.5 becomes 2,
                ' 3.5 becomes 4) before caching it, while the ini file gets the full value as
                ' written by CStr.
                UnitIni(iUnit).TMFCOffset(Val(sMod)) = CInt(dValue(1))
                SaveControlIniValue(iUnit, "TMFC" & sMod & "ZeroStd", CStr(dValue(2)))
                UnitIni(iUnit).TMFCZeroStd(Val(sMod)) = CSng(dValue(2))

                'Create CAL RECORD
                SaveCalibrationValue(iUnit, "CONTROLLER", "TMFC" & sMod & "Offset", CStr(dValue(1)))
                SaveCalibrationValue(iUnit, "CONTROLLER", "TMFC" & sMod & "ZeroStd", CStr(dValue(2)))
            End If

            ' An analog loop reading module 11, device 1 is given the same offset and zero
            ' standard as the module 11, device 0 input, both live and in its table rows. Exit For
            ' means only the first such loop among indexes 0 to 31 is updated.
            If (lModule = 11 And lDevice = 0) Then
                Dim i As Integer
                For i = 0 To 31
                    If (goLoops(iUnit, i).LoopType = clsB310Loop.LpType.LT_ANALOG And goLoops(iUnit, i).InputModule = 11 And goLoops(iUnit, i).InputDevice = 1) Then
                        goLoops(iUnit, i).InputOffset = goLoops(iUnit, iLoop).InputOffset
                        goLoops(iUnit, i).ZeroStandard = goLoops(iUnit, iLoop).ZeroStandard
                        SaveDBValue(iUnit, i, l_sKeys(1), CStr(dValue(1)), False)
                        SaveDBValue(iUnit, i, l_sKeys(2), CStr(dValue(2)), True)

                        Exit For
                    End If
                Next i
            End If
        Catch ex As Exception
            ' The message box is modal and includes the stack trace; the same text goes to the
            ' logger's file target when a logger exists.
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgZeroCalib")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Applies a new span through SetSpan and stores all three calibration values, because the
    ''' read-back includes the span gain as well as the offset and zero standard. Unlike the zero
    ''' routine, the calibration records are written before the table rows. The module 11, device 1
    ''' copy also happens only inside the module 10 to 13 block.
    ''' </summary>
    Public Sub ChangeSpanCalib(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Single)
        'determine the agitator loops based on the current option page
        'selected
        Dim l_sKeys(3), sLpName As String
        l_sKeys(0) = "CalSpanGain"          'calcurve parameters tblLoop
        l_sKeys(1) = "InputOffset"
        l_sKeys(2) = "ZeroStandard"

        Try
            Dim dValue(2) As Double
            Dim lModule, lDevice As Integer


            If iLoop = 0 Then Throw New Exception("Attemp to calibrate Agit Loop")
            If bHasHdw Then
                sLpName = goLoops(iUnit, iLoop).LpName
                goLoops(iUnit, iLoop).SetSpan((fValue))

                'update the calibration values
                dValue(0) = CDbl(goLoops(iUnit, iLoop).CalSpanGain)
                dValue(1) = CDbl(goLoops(iUnit, iLoop).InputOffset)
                dValue(2) = CDbl(goLoops(iUnit, iLoop).ZeroStandard)

                'Create CAL RECORD (can be used to restore if adjustments go awry.
                SaveCalibrationValue(iUnit, sLpName, l_sKeys(0), CStr(dValue(0)))
                SaveCalibrationValue(iUnit, sLpName, l_sKeys(1), CStr(dValue(1)))
                SaveCalibrationValue(iUnit, sLpName, l_sKeys(2), CStr(dValue(2)))
            End If

            'save the current calibration values
            If bHasHdw Then
                SaveDBValue(iUnit, iLoop, l_sKeys(0), CStr(dValue(0)), False)
                SaveDBValue(iUnit, iLoop, l_sKeys(1), CStr(dValue(1)), False)
                SaveDBValue(iUnit, iLoop, l_sKeys(2), CStr(dValue(2)), True)
            End If

            'Update the control.ini values
            lModule = goLoops(iUnit, iLoop).InputModule
            lDevice = goLoops(iUnit, iLoop).InputDevice
            ' Uses the same module-to-key mapping as the zero routine; module 12, for example,
            ' writes "TMFC3Offset" and UnitIni slot 3.
            If (lModule >= 10 And lModule <= 13 And lDevice = 0) Then
                Dim sMod As String
                If lModule = 13 Then
                    sMod = "Ovl"
                Else
                    sMod = CStr(lModule - 9)
                End If
                SaveControlIniValue(iUnit, "TMFC" & sMod & "Offset", CStr(dValue(1)))
                UnitIni(iUnit).TMFCOffset(Val(sMod)) = CInt(dValue(1))
                SaveControlIniValue(iUnit, "TMFC" & sMod & "ZeroStd", CStr(dValue(2)))
                UnitIni(iUnit).TMFCZeroStd(Val(sMod)) = CSng(dValue(2))

                'Create CAL RECORD
                SaveCalibrationValue(iUnit, "CONTROLLER", "TMFC" & sMod & "Offset", CStr(dValue(1)))
                SaveCalibrationValue(iUnit, "CONTROLLER", "TMFC" & sMod & "ZeroStd", CStr(dValue(2)))

                ' For module 11 this test always passes, since the enclosing block already
                ' requires device 0.
                If (lModule = 11 And lDevice = 0) Then
                    Dim i As Integer
                    For i = 0 To 31
                        If (goLoops(iUnit, i).LoopType = clsB310Loop.LpType.LT_ANALOG And goLoops(iUnit, i).InputModule = 11 And goLoops(iUnit, i).InputDevice = 1) Then
                            goLoops(iUnit, i).InputOffset = goLoops(iUnit, iLoop).InputOffset
                            goLoops(iUnit, i).ZeroStandard = goLoops(iUnit, iLoop).ZeroStandard
                            SaveDBValue(iUnit, i, l_sKeys(1), CStr(dValue(1)), False)
                            SaveDBValue(iUnit, i, l_sKeys(2), CStr(dValue(2)), True)

                            Exit For
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSpanCalib")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sets a pump loop's calibrated flow rate and stores it under CalFlowRate in both the loop
    ''' table and the calibration record. Unlike the cascade setters, nothing is saved when bHasHdw
    ''' is false. PumpCalcTotalFlowRate later reads this value back from the database, not from the
    ''' loop object.
    ''' </summary>
    Public Sub ChangePumpCalibration(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        'determine the agitator loops based on the current option page
        'selected
        Dim l_sKey, sLpName As String
        l_sKey = "CalFlowRate"          'calcurve parameters tblLoop
        Try
            If bHasHdw Then
                sLpName = goLoops(iUnit, iLoop).LpName
                goLoops(iUnit, iLoop).PumpCalFlowRate = fValue

                'Create CAL RECORD
                SaveDBValue(iUnit, iLoop, l_sKey, CStr(fValue), True)
                SaveCalibrationValue(iUnit, sLpName, l_sKey, CStr(fValue))
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpCalib")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored CalFlowRate text from the database without converting it, or an empty
    ''' string after any error.
    ''' </summary>
    Public Function GetPumpCalibration(ByVal iUnit As Integer, ByVal iLoop As Integer) As String
        'determine the agitator loops based on the current option page
        'selected
        Dim l_sKey As String
        l_sKey = "CalFlowRate"          'calcurve parameters tblLoop
        Try
            Dim s(20), sTempValue As String

            sTempValue = ""
            sTempValue = GetDBValue(iUnit, iLoop, l_sKey)

            GetPumpCalibration = sTempValue
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetPumpCalib")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
            GetPumpCalibration = ""
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Takes the loop index as text and converts it with CInt, so "3" reads loop 3 and "2.5" rounds
    ''' to loop 2. Text that is not a number throws, and after the message box the function returns
    ''' an empty string.
    ''' </summary>
    Public Function GetLoopName(ByVal iUnit As Integer, ByVal iLoop As String) As String
        Dim l_sKey As String

        l_sKey = "Loopname"
        Try
            Dim sTempValue As String

            sTempValue = ""
            sTempValue = GetDBValue(iUnit, CInt(iLoop), l_sKey)

            GetLoopName = sTempValue
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetLoopName")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
            GetLoopName = ""
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Adds one increment to a loop's running total on each call, so the total grows with how often
    ''' it is called; the increment does not use elapsed time.
    ''' </summary>
    Public Sub PumpCalcTotalFlowRate(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim l_sKey(3) As String
        l_sKey(0) = "CalFlowRate"          'calcurve parameters tblLoop
        l_sKey(1) = "TotalFlowRate"

        Try
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnDebug, clsQUAVOVEXEventLogger.LogTargets.litFile, "Do Pump Totalizers")
            Dim dCalFlowRate, dTotFlowRate, dOutput, dSecPerSample As Double
            Dim s As String = ""

            dTotFlowRate = 0
            dOutput = 0
            dSecPerSample = 0
            dCalFlowRate = 0
            dTotFlowRate = goLoops(iUnit, iLoop).PumpTotalFlowRate
            ' A loop with no input is totalized from its output percent: increment = rate × output
            ' / 100. With a CalFlowRate of 12 and output at 50, the total rises by 6 per call.
            If goLoops(iUnit, iLoop).InputType = clsB310Loop.InType.IT_NONE Then
                dOutput = goLoops(iUnit, iLoop).OutPercent
                If goLoops(iUnit, iLoop).LoopType = clsB310Loop.LpType.LT_GASOVLY Then
                    Dim sTempStr As String
                    sTempStr = goLoops(iUnit, iLoop).LpName
                    ' A gas overlay loop takes its rate from the live value of another loop,
                    ' divided by 60. Names starting with "Ovl" use the loop named "OvlFlo", and
                    ' other names use "GasFlo". A source reading 120 gives a rate of 2, so at 50
                    ' percent output the total rises by 1. If no loop has that name, the rate
                    ' stays 0 and nothing is added.
                    If Left(sTempStr, 3) = "Ovl" Then
                        dCalFlowRate = 0
                        Dim k As Integer
                        For k = 0 To 31
                            If goLoops(iUnit, k).LpName = "OvlFlo" Then
                                dCalFlowRate = goLoops(iUnit, k).CurrValue / 60
                                Exit For
                            End If
                        Next k
                    Else
                        dCalFlowRate = 0
                        Dim k As Integer
                        For k = 0 To 31
                            If goLoops(iUnit, k).LpName = "GasFlo" Then
                                dCalFlowRate = goLoops(iUnit, k).CurrValue / 60
                                Exit For
                            End If
                        Next k
                    End If

                Else
                    ' CDbl throws on an empty or non-numeric stored value, so a pump with no
                    ' CalFlowRate goes to the catch and its total is not updated on that call.
                    dCalFlowRate = CDbl(GetDBValue(iUnit, iLoop, l_sKey(0)))
                End If
                ' Sample-to and sample-from loops never add to their total, and an output or rate
                ' of zero or below adds nothing.
                If (dOutput > 0 And dCalFlowRate > 0 And goLoops(iUnit, iLoop).LoopType <> LpTypes.lptSampleTo And goLoops(iUnit, iLoop).LoopType <> LpTypes.lptSampleFrom) Then
                    dTotFlowRate = dTotFlowRate + ((dCalFlowRate) * (dOutput / 100))
                End If
            Else    'run as a CURRENT input ua/min ==> uL/min
                ' A loop with an input adds its live value divided by 60 when that value is
                ' positive; a reading of 30 adds 0.5 per call.
                dOutput = goLoops(iUnit, iLoop).CurrValue
                If dOutput > 0 Then
                    dTotFlowRate = dTotFlowRate + dOutput / 60
                End If
            End If

            ' Between database writes the in-memory total is the current value, and
            ' GetPumpTotalFlowRate reads it from here.
            goLoops(iUnit, iLoop).PumpTotalFlowRate = dTotFlowRate

            'Write the totals to database once more than 60 minutes have passed.
            If DateDiff(DateInterval.Minute, dLastTotalUpdate, Now) > 60 Then
                dLastTotalUpdate = Now()
                Dim j, u As Integer
                ' Loops 0 to 31 of every unit are written here, whatever iUnit was passed in.
                For u = 0 To UBound(goLoops, 1)
                    For j = 0 To 31
                        ' Slots holding Nothing are skipped.
                        If goLoops(u, j) IsNot Nothing Then
                            SaveDBValue(u, j, l_sKey(1), CStr(goLoops(u, j).PumpTotalFlowRate), True)
                        End If
                    Next j
                Next u
            End If
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnDebug, clsQUAVOVEXEventLogger.LogTargets.litFile, "End Pump Totalizers")

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-PumpCalcTotalFlowRate")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the running total kept in the loop object, not the TotalFlowRate database row, so it
    ''' includes increments not yet written. If an error occurs, nothing is assigned and the
    ''' function returns 0.
    ''' </summary>
    Public Function GetPumpTotalFlowRate(ByVal iUnit As Integer, ByVal iLoop As Integer) As Double
        Dim l_sKey As String
        l_sKey = "TotalFlowRate"          'calcurve parameters tblLoop
        Try
            Dim s(20) As String
            Dim l_dbValue As Double

            l_dbValue = 0
            l_dbValue = goLoops(iUnit, iLoop).PumpTotalFlowRate
            GetPumpTotalFlowRate = l_dbValue
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetPumpTotalFlowRate")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Chooses the number of decimals from the value's size: four below 1, two below 10, one below
    ''' 100, none above. The sign is removed first and added back at the end, so -3.14159 becomes
    ''' "-3.14" and 250.7 becomes "251". Val reads text that is not a number as 0, which gives
    ''' "0.0000".
    ''' </summary>
    Public Function AutoFormat(ByVal sTemp As String) As String


        'this method duplicates the Thermox 'auto' function which
        'displays the values with different number of digits based on
        'its value
        Try
            Dim sStr As String
            Dim bNeg As Boolean
            sStr = ""
            bNeg = False
            If Val(sTemp) < 0 Then
                bNeg = True
                ' Assigning the Double back to the String parameter relies on Option Strict Off to
                ' convert it implicitly.
                sTemp = Math.Abs(Val(sTemp))
            End If

            ' The range is chosen before rounding, so 0.99996 formats as "1.0000" and 9.996 as
            ' "10.00".
            If Val(sTemp) < 1 Then
                sStr = Format(Val(sTemp), "####0.0000")
            ElseIf Val(sTemp) < 10 Then
                sStr = Format(Val(sTemp), "#####0.00")
            ElseIf Val(sTemp) < 100 Then
                sStr = Format(Val(sTemp), "######0.0")
            Else
                sStr = Format(Val(sTemp), "#######0")
            End If

            If bNeg = True Then
                sStr = "-" & sStr
            End If

            AutoFormat = sStr

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-AutoFormat")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
            AutoFormat = ""
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Formats with the number of decimals stored in gLoopFormat for this unit and loop, 0 to 3;
    ''' with format 2, "-7.456" becomes "-7.46". Any other format value matches no case, and the
    ''' result is "" or just "-". Errors are only logged, with no message box, and the function
    ''' returns an empty string.
    ''' </summary>
    Public Function FormatDecimal(ByVal iunt As Integer, ByVal ilp As Integer, ByVal sTemp As String) As String
        Dim bNeg As Boolean
        Dim sStr As String = ""
        bNeg = False
        Try
            If Val(sTemp) < 0 Then
                bNeg = True
                sTemp = Math.Abs(Val(sTemp))
            End If

            Select Case gLoopFormat(iunt, ilp)
                Case 0
                    sStr = Format(Val(sTemp), "####0")
                Case 1
                    sStr = Format(Val(sTemp), "####0.0")
                Case 2
                    sStr = Format(Val(sTemp), "####0.00")
                Case 3
                    sStr = Format(Val(sTemp), "####0.000")
            End Select

            If bNeg = True Then
                sStr = "-" & sStr
            End If
            FormatDecimal = sStr

        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
            FormatDecimal = ""
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Writes SValue to sFile through WriteTextFile. Dir returns an empty string when the file does
    ''' not exist; the message is shown, but the write still goes ahead.
    ''' </summary>
    Public Sub SaveIniFile(ByVal sFile As String, ByVal SValue As String)
        Dim sfn As String = ""
        Try
            If Dir(sFile) = "" Then
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - SaveConfigFile")
            End If
            sfn = sFile
            WriteTextFile(sfn, SValue, True)
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveIniFile")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The cascade setters share one pattern: the live loop is updated only when bHasHdw is set,
    ''' but the database row is always written, so the table changes even without hardware. Values
    ''' arrive as Double and are narrowed with CSng for the loop object, while CStr stores the full
    ''' Double text.
    ''' </summary>
    Public Sub ChangeCascMinSet(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sKey As String
        Try
            sKey = "CascadeLowLimit"
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeLoLim = CSng(fValue)
            SaveDBValue(iUnit, iLoop, sKey, CStr(fValue), True)

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascMinSet")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeCascMaxSet(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sKey As String
        Try
            sKey = "CascadeHighLimit"
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeHiLim = CSng(fValue)
            SaveDBValue(iUnit, iLoop, sKey, CStr(fValue), True)
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascMaxSet")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeCascOffset(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sKey As String
        Try
            sKey = "CascadeOffset"
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeOffset = CSng(fValue)
            SaveDBValue(iUnit, iLoop, sKey, CStr(fValue), True)

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascOffset")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeCascGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sKey As String
        Try
            sKey = "CascadeGain"
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeGain = CSng(fValue)
            SaveDBValue(iUnit, iLoop, sKey, CStr(fValue), True)

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascGain")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Stores the cascade source loop index as an integer both on the loop and in the table.
    ''' </summary>
    Public Sub ChangeCascFrom(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Dim sKey As String
        Try
            sKey = "CascadeFrom"
            Dim s As String = ""
            If bHasHdw Then goLoops(iUnit, iLoop).CascadeFrom = iValue
            s = CType(iValue, String)
            SaveDBValue(iUnit, iLoop, sKey, CStr(iValue), True)

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascGain")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Any nonzero iValue turns cascading on, but the table receives iValue as given, so 5 stores
    ''' "5" while the loop is simply enabled.
    ''' </summary>
    Public Sub ChangeCascEnable(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iFrom As Integer, ByVal iValue As Integer)
        Dim sKey As String
        Try
            sKey = "CascadeEnable"
            Dim s As String = ""
            If iValue = 0 Then
                If bHasHdw Then goLoops(iUnit, iLoop).CascadeEnable = False
            Else
                If bHasHdw Then goLoops(iUnit, iLoop).CascadeEnable = True
            End If
            SaveDBValue(iUnit, iLoop, sKey, CStr(iValue), True)

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCascEnable")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ltnError, clsQUAVOVEXEventLogger.LogTargets.litFile, ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

#End Region

End Module
End Namespace
