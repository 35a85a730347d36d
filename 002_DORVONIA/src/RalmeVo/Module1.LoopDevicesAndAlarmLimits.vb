' Applies per-loop configuration changes (output and input device assignments, loop type, alarm
' enables, alarm limits, primary flag and output multiplier) to the live loop objects in goLoops
' and records each change through SaveDBValue, keyed by unit, loop and a setting name. The live
' objects are only touched when bHasHdw is set; most methods still save to the database without
' hardware, but the ABS limit setters and ChangeLoopType save nothing in that case. The
' active-alarm table gAlmActive is rebuilt by GetActiveAlarms, which clears unit 0 and then sets
' flags from the current alarm descriptions. Every method catches all exceptions, shows a message
' box with the stack trace, logs it through EvLogger when one exists and does not rethrow, so
' callers cannot tell that a call failed.
Option Strict Off
Option Explicit On

Imports B310CTRL
Imports B310CTRL.clsB310Loop
Imports QUAVOVEXSerialDriver


Namespace RalmeVo
Partial Module Module1

    'Change an existing loop's output type
    Public Sub ChangeLoopOutputDevice(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal idx As Integer, ByVal iValue As String)
        Try
            Dim Key As String
            Dim Location As String = "Output"
            Dim Temp As String = "Device"

            ' Only the database is updated here, never the live loop: idx 0 gives the key
            ' "OutputADevice" and any other idx, including negative values, gives "OutputBDevice".
            If idx = 0 Then
                Key = Location & "A" & Temp
            Else
                Key = Location & "B" & Temp
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, Key, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpOutDevice")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Database-only update of the output module for side A (idx 0) or side B (any other idx),
    ''' stored under "OutputModuleA" or "OutputModuleB" and flushed immediately.
    ''' </summary>
    Public Sub ChangeLoopOutputModule(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal idx As Integer, ByVal iValue As String)
        Try
            Dim Key As String
            Dim Temp As String = "OutputModule"

            If idx = 0 Then
                Key = Temp & "A"
            Else
                Key = Temp & "B"
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, Key, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpOutModule")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Assigns or releases an output device on side A or B of a loop, first on the live loop when
    ''' hardware is present and then in the database. The hardware call comes before the saves, so
    ''' if it throws, the catch skips all three database writes and the stored configuration keeps
    ''' its previous values.
    ''' </summary>
    Public Sub ChangeLoopOutputAssignment(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal idx As Integer, ByVal iMod As Integer, ByVal idev As Integer, ByVal iType As Integer, ByVal Flush As Boolean)
        Try

            Dim key1 As String
            Dim sTempA As String = ""
            Dim Temp As String = "OutputModule"
            Dim Temp1 As String = "Output"
            Dim Temp2 As String = "Device"
            Dim str As String = "OutputType"

            ' idx 0 selects the A side and any other value the B side; the same suffix is then
            ' added to the module, device and output-type keys below.
            If idx = 0 Then
                key1 = sTempA & "A"
            Else
                key1 = sTempA & "B"
            End If

            Temp = Temp & key1
            Temp1 = Temp1 & key1 & Temp2
            str = str & key1

            ' A module number of 255 is handled like the input "NONE" reset: the device is forced
            ' to 255 and the type to 0 before saving, so the database never keeps a stale device
            ' or type for an unassigned side. For example, (iMod 255, idev 4, iType 2) is stored
            ' as 255, 255, 0.
            If iMod = 255 Then
                idev = 255
                iType = 0
                If idx = 0 Then
                    If bHasHdw Then goLoops(iUnit, iLoop).ReleaseOutputDevA()
                Else
                    If bHasHdw Then goLoops(iUnit, iLoop).ReleaseOutputDevB()
                End If
            Else
                If idx = 0 Then
                    If bHasHdw Then goLoops(iUnit, iLoop).AssignOutputDevA(iMod, idev, iType)
                Else
                    If bHasHdw Then goLoops(iUnit, iLoop).AssignOutputDevB(iMod, idev, iType)
                End If
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, Temp, iMod, False)
            ' The first two saves pass False and only the last one passes the caller's Flush
            ' value, so the three related keys are written with at most one flush request, made at
            ' the end.
            SaveDBValue(iUnit, iLoop, Temp1, idev, False)
            SaveDBValue(iUnit, iLoop, str, iType, Flush)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpAssignment")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Database-only update of the input type, stored as the string given by the caller; the
    ''' caller's Flush flag decides whether this write is flushed.
    ''' </summary>
    Public Sub ChangeLoopInputType(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As String, ByVal Flush As Boolean)
        Try
            Dim key As String = "InputType"

            SaveDBValue(iUnit, iLoop, key, iValue, Flush)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpInputType")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    Public Sub ChangeLoopInputAssignment(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iMod As Integer, ByVal idev As Integer, ByVal iType As Integer, ByVal Flush As Boolean)
        Try
            Dim sTemp As String = ""
            Dim Temp As String = "InputModule"
            Dim Temp1 As String = "InputDevice"
            Dim Temp2 As String = "InputType"

            'Handle the case where the module is being reset to "NONE"
            If iMod = 255 Then
                idev = 255
                iType = 0
                If bHasHdw Then goLoops(iUnit, iLoop).ReleaseInputDevice()
            Else
                ' The integer type code is cast to the InType enumeration for the hardware call,
                ' but the database stores the raw integer iType.
                If bHasHdw Then goLoops(iUnit, iLoop).AssignInputDev(iMod, idev, CType(iType, InType))
            End If


            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, Temp, iMod, False)
            ' As with the output assignment, only the final save carries the caller's Flush flag.
            ' When iMod is 255 the values saved are 255, 255 and 0, regardless of what the caller
            ' passed.
            SaveDBValue(iUnit, iLoop, Temp1, idev, False)
            SaveDBValue(iUnit, iLoop, Temp2, iType, Flush)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpInputAssignment")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Any nonzero iValue enables the absolute alarm on the live loop. The database receives the
    ''' original integer, so a value of 2 is stored as 2 while the hardware sees True.
    ''' </summary>
    Public Sub ChangeAlarmABSEnable(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim bValue As Boolean
            Dim key As String = "ABSEnable"

            If iValue = 0 Then
                bValue = False
                If bHasHdw Then goLoops(iUnit, iLoop).ABSEnable = False
            Else
                bValue = True
                If bHasHdw Then goLoops(iUnit, iLoop).ABSEnable = True
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, iValue, True)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmABSEnable")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the enable flag: zero clears the audible flag, any other value sets it, and
    ''' the raw integer is saved.
    ''' </summary>
    Public Sub ChangeAlarmABSAudible(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim bValue As Boolean
            Dim key As String = "ABSAudible"

            If iValue = 0 Then
                bValue = False
                If bHasHdw Then goLoops(iUnit, iLoop).ABSAudible = False
            Else
                bValue = True
                If bHasHdw Then goLoops(iUnit, iLoop).ABSAudible = True
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmABSAudible")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Clamps a new absolute high alarm limit to a per-loop-type ceiling and to the current low
    ''' limit, then writes it to the live loop and the database. Nothing is changed or saved when
    ''' there is no hardware or the loop is inactive.
    ''' </summary>
    Public Sub ChangeAlarmABSHighLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Try
            Dim key As String = "ABSHigh"
            Dim fOldLowLimit As Double
            Dim loopType As LpType

            If bHasHdw And goLoops(iUnit, iLoop).Active Then
                'Check that the new value is within the valid range
                loopType = goLoops(iUnit, iLoop).LoopType
                fOldLowLimit = goLoops(iUnit, iLoop).ABSLowLimit

                ' The ceiling depends on the loop type: 500 for temperature, 80 for humidity, 12
                ' for CO or Agas, the loop's OnModeScale for O2, no ceiling for serial loops and
                ' 100 for everything else. For example, a temperature request of 650 becomes 500.
                If loopType = LpType.LT_TEMP Then
                    'Temperature
                    If fValue > 500 Then fValue = 500
                ElseIf loopType = LpTypes.Humidity Then
                    'Humidity
                    If fValue > 80 Then fValue = 80
                ElseIf loopType = LpTypes.CO Or loopType = LpTypes.Agas Then
                    'Agas or CO
                    If fValue > 12 Then fValue = 12
                ElseIf loopType = LpTypes.O2 Then
                    'O2
                    If fValue > goLoops(iUnit, iLoop).OnModeScale Then fValue = goLoops(iUnit, iLoop).OnModeScale
                ElseIf loopType = LpType.LT_SERIAL Or loopType = LpType.LT_SERIAL Then
                    'Serial (A). Do nothing.
                Else
                    'CO2, Pres, Volume
                    If fValue > 100 Then fValue = 100
                End If

                ' This check runs after the ceiling, so the floor wins when the two conflict. With
                ' a low limit of 30, a request of 20 is raised to 30, and high is never stored
                ' below low.
                If fValue < fOldLowLimit Then
                    fValue = fOldLowLimit
                End If

                'Type conversions
                goLoops(iUnit, iLoop).ABSHighLimit = CDbl(fValue)

                'Reflect changes in our database
                SaveDBValue(iUnit, iLoop, key, fValue, True)
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmABSHighLimit")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the high-limit setter: applies a per-type floor, then caps the value at the
    ''' current high limit before writing it to the live loop and the database. Nothing happens
    ''' without hardware or on an inactive loop.
    ''' </summary>
    Public Sub ChangeAlarmABSLowLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Try
            Dim key As String = "ABSLow"
            Dim fOldHighLimit As Double
            Dim loopType As LpType

            If bHasHdw And goLoops(iUnit, iLoop).Active Then
                'Check that the new value is within the valid range
                loopType = goLoops(iUnit, iLoop).LoopType
                fOldHighLimit = goLoops(iUnit, iLoop).ABSHighLimit

                ' The floor is 25 for temperature, 10 for humidity, 2 for CO or Agas, none for
                ' serial loops and 0 for all other types, including O2. A humidity request of 5
                ' becomes 10.
                If loopType = LpType.LT_TEMP Then
                    'Temperature
                    If fValue < 25 Then fValue = 25
                ElseIf loopType = LpTypes.Humidity Then
                    'Humidity
                    If fValue < 10 Then fValue = 10
                ElseIf loopType = LpTypes.CO Or loopType = LpTypes.Agas Then
                    'Agas or CO
                    If fValue < 2 Then fValue = 2
                ElseIf loopType = LpType.LT_SERIAL Or loopType = LpType.LT_SERIAL Then
                    'Serial (A). Do nothing.
                Else
                    'CO2, Pres, Volume, O2
                    If fValue < 0 Then fValue = 0
                End If

                ' With a high limit of 400, a low request of 450 is cut to 400, so the stored low
                ' never exceeds the stored high.
                If fValue > fOldHighLimit Then
                    fValue = fOldHighLimit
                End If

                'Type conversions
                goLoops(iUnit, iLoop).ABSLowLimit = CDbl(fValue)

                'Reflect changes in our database
                SaveDBValue(iUnit, iLoop, key, fValue, True)
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmLowLimit")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Zero disables the deviation alarm and any other value enables it; the integer as given is
    ''' what the database stores.
    ''' </summary>
    Public Sub ChangeAlarmDEVEnable(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim bValue As Boolean
            Dim key As String = "DEVEnable"

            If iValue = 0 Then
                bValue = False
                If bHasHdw Then goLoops(iUnit, iLoop).DEVEnable = False
            Else
                bValue = True
                If bHasHdw Then goLoops(iUnit, iLoop).DEVEnable = True
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVEnable")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Zero clears the deviation audible flag and any other value sets it, with the raw integer
    ''' saved.
    ''' </summary>
    Public Sub ChangeAlarmDEVAudible(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim bValue As Boolean
            Dim key As String = "DEVAudible"

            If iValue = 0 Then
                bValue = False
                If bHasHdw Then goLoops(iUnit, iLoop).DEVAudible = False
            Else
                bValue = True
                If bHasHdw Then goLoops(iUnit, iLoop).DEVAudible = True
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, iValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVAudible")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the absolute limits, deviation limits are neither clamped nor checked against each
    ''' other, and they are saved to the database even when there is no hardware.
    ''' </summary>
    Public Sub ChangeAlarmDEVHighLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Try
            Dim key As String = "DEVHigh"

            'Type conversions
            If bHasHdw Then goLoops(iUnit, iLoop).DEVHighLimit = fValue

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, fValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVHighLimit")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' No range check or comparison with DEVHigh is made; the value goes unchanged to the live loop
    ''' (when hardware exists) and to the database.
    ''' </summary>
    Public Sub ChangeAlarmDEVLowLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Try

            Dim key As String = "DEVLow"

            'Type conversions
            If bHasHdw Then goLoops(iUnit, iLoop).DEVLowLimit = fValue

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, fValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAlrmDEVLowLimit")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Resets the alarm entries for loops 0 through 31 of one unit. GetActiveAlarms calls this
    ''' before re-reading, so flags for alarms that are no longer reported do not carry over.
    ''' </summary>
    Public Sub ClearActiveAlarms(ByVal iunit As Integer)
        Try
            Dim i As Integer

            i = 0
            For i = 0 To 31
                gAlmActive(iunit, i).ABSHigh = False
                gAlmActive(iunit, i).ABSLow = False
                gAlmActive(iunit, i).DEVHigh = False
                gAlmActive(iunit, i).DEVLow = False
                ' Lpnum is reset to 255, the same value the assignment setters use for an
                ' unassigned module.
                gAlmActive(iunit, i).Lpnum = 255
                gAlmActive(iunit, i).ABHiState = 0
                gAlmActive(iunit, i).ABLoState = 0
                gAlmActive(iunit, i).DvHiState = 0
                gAlmActive(iunit, i).DvLoState = 0
            Next i


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ClearActiveAlrms")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the active-alarm flags for unit 0 only, from the current alarm list returned by
    ''' GetFileCurAlarms. Each alarm's description is matched against four fixed phrases, and a
    ''' match sets the corresponding flag on the entry indexed by the alarm's Lpnum.
    ''' </summary>
    Public Sub GetActiveAlarms()
        Try

            Dim dtAlarms As New DataTable()
            Dim i As Integer
            Dim j As Integer
            Dim iCount As Integer
            Dim sTemp As String
            Dim sMsg As String
            Dim curAlarms(0) As AlarmStruct

            j = 0
            i = 0
            iCount = 0

            ' When controller 0 is inactive, gAlmActive is left exactly as it was and is not
            ' cleared.
            If objController(0).Active Then
                ClearActiveAlarms(0)
                ' Requests at most 200 current alarms. The returned count decides the path: zero
                ' leaves every flag cleared, one is handled by the single-alarm branch and more
                ' are looped over.
                iCount = GetFileCurAlarms(0, 200, curAlarms)
                If iCount > 1 Then
                    ' Several alarms may name the same loop; flags are only ever set here, so a
                    ' loop ends up with the union of all the flags matched in its alarms.
                    For i = 0 To (iCount - 1)
                        j = curAlarms(i).Lpnum
                        sTemp = ""
                        sTemp = curAlarms(i).Description
                        sMsg = "Deviation Low Error"

                        ' InStr with CompareMethod.Text matches case-insensitively anywhere in the
                        ' description, and one description can set more than one flag if it
                        ' contains several phrases.
                        If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                            gAlmActive(0, j).DEVLow = True
                        End If

                        sMsg = "Deviation High Error"
                        If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                            gAlmActive(0, j).DEVHigh = True
                        End If

                        sMsg = "Absolute Low Error"
                        If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                            gAlmActive(0, j).ABSLow = True
                        End If

                        sMsg = "Absolute High Error"
                        If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                            gAlmActive(0, j).ABSHigh = True
                        End If


                    Next i
                ElseIf iCount > 0 Then
                    ' i is still 0 here, so this branch reads the first and only alarm, applying
                    ' the same four phrase tests as the loop.
                    j = curAlarms(i).Lpnum
                    sTemp = ""
                    sTemp = curAlarms(i).Description
                    sMsg = "Deviation Low Error"

                    If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                        gAlmActive(0, j).DEVLow = True
                    End If

                    sMsg = "Deviation High Error"
                    If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                        gAlmActive(0, j).DEVHigh = True
                    End If

                    sMsg = "Absolute Low Error"
                    If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                        gAlmActive(0, j).ABSLow = True
                    End If

                    sMsg = "Absolute High Error"
                    If (InStr(sTemp, sMsg, CompareMethod.Text) <> 0) Then
                        gAlmActive(0, j).ABSHigh = True
                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetActiveAlrms")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Changes a loop's sensor type on the live loop and saves the requested value as given.
    ''' Nothing happens at all, not even the database save, when there is no hardware.
    ''' </summary>
    Public Sub ChangeLoopType(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As String, ByVal Flush As Boolean)
        Try

            Dim key As String = "LoopType"

            If bHasHdw Then
                'Reconfigure the sensor attached to a loop
                If Not IsNumeric(iValue) Then
                    'Our new loop is configured as serial. Check if a config file is chosen.
                    If goLoops(iUnit, iLoop).InputType = InType.IT_SERIAL Or goLoops(iUnit, iLoop).OutputTypeA = OutType.OT_SERIAL Then
                        ' A non-numeric value is taken as a serial configuration file name. The
                        ' loop switches to serial only if its input or output A is already serial
                        ' and the file exists under READDRIVE; if the file is missing, the loop is
                        ' left unchanged but the name is still saved.
                        If System.IO.File.Exists(READDRIVE & "DORVONIA\SERIALCFG\" & iValue) Then
                            goLoops(iUnit, iLoop).LoopType = LpType.LT_SERIAL
                            goLoops(iUnit, iLoop).SerialConfigFile = READDRIVE & "DORVONIA\SERIALCFG\" & iValue
                        End If
                    Else
                        ' When neither side is serial, the loop type is set to -1 and the config
                        ' file is cleared, while the name is still written to the database.
                        goLoops(iUnit, iLoop).LoopType = -1 'LpType.UNKNOWN
                        goLoops(iUnit, iLoop).SerialConfigFile = ""
                    End If
                Else
                    'Legacy support. Do not set SerialGas or Serial(A) from loopbox UI
                    If Not (CDbl(iValue) = 8 Or CDbl(iValue) = 9) Then
                        ' The 8/9 test uses CDbl, but the assignment uses CInt, which rounds. For
                        ' example, "3.6" passes the test and sets type 4, and a value of "8" or
                        ' "9" leaves the live loop untouched although "8" or "9" is still saved.
                        goLoops(iUnit, iLoop).LoopType = CInt(iValue)
                        goLoops(iUnit, iLoop).SerialConfigFile = ""
                    End If
                End If

                'Reflect changes in our database
                SaveDBValue(iUnit, iLoop, key, iValue, Flush)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopType")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets gLoopFormat to 1 for units 0 to 3 and loops 0 to 31, which is 128 entries in total.
    ''' Nothing is saved to the database.
    ''' </summary>
    Public Sub SetDefaultValues()
        Try

            Dim i As Integer
            Dim j As Integer

            i = 0
            j = 0

            For i = 0 To 3
                For j = 0 To 31
                    gLoopFormat(i, j) = 1
                Next j
            Next i

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SetDefaultValues")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stored under the key "Primary1". A nonzero value marks the live loop as primary, and the raw
    ''' integer is saved even when there is no hardware.
    ''' </summary>
    Public Sub ChangePrimary(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
        Try
            Dim key As String = "Primary1"

            If bHasHdw Then
                If iValue = 0 Then
                    goLoops(iUnit, iLoop).Primary = False
                Else
                    goLoops(iUnit, iLoop).Primary = True
                End If
            End If

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, iValue, True)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPrimary")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    Public Sub ChangeCO2Multiplier(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Try
            Dim key As String = "OutputMult"

            ' The live loop receives a Single from CSng, while the database keeps the full Double,
            ' so the two can differ in the last digits.
            If bHasHdw Then goLoops(iUnit, iLoop).OutputMult = CSng(fValue)

            'Reflect changes in our database
            SaveDBValue(iUnit, iLoop, key, fValue, True)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgCO2Multiplier")
            If Not IsNothing(EvLogger) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.LOGFILE, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

End Module
End Namespace
