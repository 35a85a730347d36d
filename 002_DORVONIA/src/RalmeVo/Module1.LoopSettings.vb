' Setters that apply one tuning or limit value to a loop, addressed by unit and loop index in the
' shared goLoops table, and write the value to the database through SaveDBValue. The shared
' bHasHdw flag decides whether the live loop object is written. Most setters save even when it is
' False; the setpoint limit setters save only when it is True. The limit setters clamp the value
' first, using the type of the loop and the opposite limit already stored on it. Every setter
' catches its own exceptions, shows them in a message box and logs them when EvLogger exists, so
' callers never see a failure.
Option Strict Off
Option Explicit On
Imports CGDispCTRL
Imports STKUTILS
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports B310CTRL.clsFoundation
Imports B310CTRL.clsQUAVOVEXEventLogger
Imports System.Management
Imports System.Data.OleDb

Namespace RalmeVo
Partial Module Module1




    ''' <summary>
    ''' Any positive value enables calibration and anything else disables it, but only with hardware
    ''' is iValue normalised before saving. With hardware, 5 is saved as "1" and -3 as "0". Without
    ''' hardware, the raw 5 is saved.
    ''' </summary>
    Public Sub ChangeLpEnableCalibration(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sParameter As String

        Try

            sParameter = "EnableCalibration"

            If bHasHdw Then
                If iValue > 0 Then
                    goLoops(iUnit, iLoop).EnableCalibration = True
                    iValue = 1
                Else
                    goLoops(iUnit, iLoop).EnableCalibration = False
                    iValue = 0
                End If
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(iValue), True)

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLpEnableCalib")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally


        End Try
    End Sub


    ''' <summary>
    ''' The loop receives a Single but the database gets the Double text. For example, 1.23456789012
    ''' is saved with all its digits while the loop holds about 1.234568. The I, D, agitation boost,
    ''' on-mode scale, NormConst, filter and deadband setters below follow the same pattern.
    ''' </summary>
    Public Sub ChangePGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "PGain"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).PGain = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPGain")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try


    End Sub

    Public Sub ChangeIGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "IGain"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).IGain = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgIGain")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeDGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "DGain"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).DGain = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPGain")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try


    End Sub

    Public Sub ChangeAgitBoostStart(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        Try

            sParameter = "AgitBoostStart"

            If bHasHdw Then
                goLoops(iUnit, iLoop).AgitBoostStart = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgAgitBoostStart")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' OnModeScale feeds the analog limit rules in ChangeSetLowLimit and ChangeSetHighLimit, so
    ''' changing it alters the floors and caps they apply later.
    ''' </summary>
    Public Sub ChangeOnModeScale(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        Try

            sParameter = "OnModeScale"

            If bHasHdw Then
                goLoops(iUnit, iLoop).OnModeScale = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgOnModeScale")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is clamped or saved without hardware, because the loop type and the high limit both
    ''' come from the live loop.
    ''' </summary>
    Public Sub ChangeSetLowLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String
        Dim iHiLimit As Double
        Dim LoopType As B310CTRL.clsB310Loop.LpType

        sParameter = "SetpointLowLimit"

        Try

            If bHasHdw Then

                LoopType = goLoops(iUnit, iLoop).LoopType

                ' Select Case takes the first matching case, so the LpTypes entries only apply
                ' when the loop type does not match an earlier B310CTRL case.
                Select Case LoopType

                    ' Each branch raises a value that is too low to a per-type floor. For example,
                    ' a temperature loop set to 10 becomes 25.
                    Case B310CTRL.clsB310Loop.LpType.LT_TEMP
                        If fValue < 25 Then fValue = 25

                    Case B310CTRL.clsB310Loop.LpType.LT_AGIT
                        If fValue < 10 Then fValue = 10

                    Case LpTypes.lpAccessory1
                        If fValue < 2 Then fValue = 2

                    Case LpTypes.lpInoculation
                        If fValue < 6 Then fValue = 6

                    ' A zero request skips the floor, so an analog loop can still get a low limit
                    ' of 0. With OnModeScale 5 the floor is a fixed 0.05. For any other scale it
                    ' is 0.2 percent of the scale, so a scale of 20 gives a floor of 0.04.
                    Case B310CTRL.clsB310Loop.LpType.LT_ANALOG
                        If fValue <> 0 Then
                            If goLoops(iUnit, iLoop).OnModeScale = 5 Then
                                If fValue < 0.05 Then fValue = 0.05
                            Else
                                If fValue < 0.002 * goLoops(iUnit, iLoop).OnModeScale Then fValue = 0.002 * goLoops(iUnit, iLoop).OnModeScale
                            End If
                        End If

                    ' Gas loops keep the requested value with no floor.
                    Case B310CTRL.clsB310Loop.LpType.LT_GAS, B310CTRL.clsB310Loop.LpType.LT_GAS

                    Case Else
                        If fValue < 0 Then fValue = 0
                End Select

                ' The high-limit clamp runs after the floor, so it wins. If a temperature loop's
                ' high limit is 20, a request of 10 is raised to 25 and then lowered to 20.
                iHiLimit = goLoops(iUnit, iLoop).SPHighLimit
                If fValue > iHiLimit Then fValue = iHiLimit

                goLoops(iUnit, iLoop).SPLowLimit = CSng(fValue)

                Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)

            End If

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSetLowLimit")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' This mirrors ChangeSetLowLimit. Each loop type gets a ceiling, then the value is raised to
    ''' the current low limit, and nothing happens without hardware.
    ''' </summary>
    Public Sub ChangeSetHighLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String
        Dim iLoLimit As Double
        Dim LoopType As B310CTRL.clsB310Loop.LpType

        sParameter = "SetpointHighLimit"

        Try
            If bHasHdw Then

                LoopType = goLoops(iUnit, iLoop).LoopType

                Select Case LoopType

                    Case B310CTRL.clsB310Loop.LpType.LT_TEMP

                        ' The temperature cap depends on the unit's vessel size setting: 200 when
                        ' VesselSize is 0, and 150 otherwise.
                        If UnitIni(iUnit).VesselSize = 0 Then
                            If fValue > 200 Then fValue = 200
                        Else
                            If fValue > 150 Then fValue = 150
                        End If


                    Case B310CTRL.clsB310Loop.LpType.LT_AGIT
                        If fValue > 40 Then fValue = 40

                    Case LpTypes.lpAccessory1
                        If fValue > 12 Then fValue = 12

                    Case LpTypes.lpInoculation
                        If fValue > 8 Then fValue = 8  'Amended max to 8hrs

                    Case LpTypes.lpAirflow
                        If fValue > 150 Then fValue = 150

                    Case B310CTRL.clsB310Loop.LpType.LT_ANALOG
                        ' With TMFCRange 20 the cap is a fixed 7.5. Otherwise it is the loop's
                        ' OnModeScale.
                        If UnitIni(iUnit).TMFCRange = 20 Then
                            '07OCT2019 ADDED
                            'KEEP AT 7.5%
                            If fValue > 7.5 Then fValue = 7.5
                        Else
                            If fValue > goLoops(iUnit, iLoop).OnModeScale Then fValue = goLoops(iUnit, iLoop).OnModeScale
                        End If

                        ' A zero high limit is kept as zero. A non-zero value below 0.2 percent of
                        ' the scale is raised to that minimum. For example, with a scale of 10 a
                        ' request of 0.01 becomes 0.02.
                        If fValue = 0 Then
                            '24MAY2024
                            'Want min > 0 when setting SPH

                        ElseIf fValue < 0.002 * goLoops(iUnit, iLoop).OnModeScale Then
                            fValue = 0.002 * goLoops(iUnit, iLoop).OnModeScale

                        End If

                    ' Gas loops get no type cap, only the low-limit check below.
                    Case B310CTRL.clsB310Loop.LpType.LT_GAS, B310CTRL.clsB310Loop.LpType.LT_GAS

                    Case Else
                        If fValue > 100 Then fValue = 100
                End Select


                ' The low limit is applied last, so a high limit can never be saved below the
                ' current low limit, even if that exceeds the type cap.
                iLoLimit = goLoops(iUnit, iLoop).SPLowLimit
                If fValue < iLoLimit Then fValue = iLoLimit

                goLoops(iUnit, iLoop).SPHighLimit = CSng(fValue)

                Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)

            End If

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSetHighLimit")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Unlike the setpoint limits, display limits are saved even without hardware.
    ''' </summary>
    Public Sub ChangeDspHighLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String
        ' fLowLimit stays at its default of 0 when there is no hardware. In that case a request of
        ' -5 is raised to 0 and saved as "0".
        Dim fLowLimit As Double

        sParameter = "DisplayHighLimit"

        Try
            If bHasHdw Then
                fLowLimit = goLoops(iUnit, iLoop).DisplayLowLimit
            End If

            If fValue < fLowLimit Then
                fValue = fLowLimit
            End If

            If bHasHdw Then
                ' The Double is assigned without a CSng conversion, unlike the gain setters.
                goLoops(iUnit, iLoop).DisplayHighLimit = fValue
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-chgDspHighLimit")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try

    End Sub


    Public Sub ChangeDspLowLimit(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String
        ' fHiLimit stays at 0 without hardware, so any positive request is lowered to 0. For
        ' example, 10 is saved as "0".
        Dim fHiLimit As Double

        sParameter = "DisplayLowLimit"

        Try
            If bHasHdw Then
                fHiLimit = goLoops(iUnit, iLoop).DisplayHighLimit
            End If

            If fValue > fHiLimit Then
                fValue = fHiLimit
            End If

            If bHasHdw Then
                goLoops(iUnit, iLoop).DisplayLowLimit = fValue
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgDspLowLimit")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try

    End Sub

    Public Sub ChangeNormConst(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "NormConst"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).NormConst = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgNormConst")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeFilterBand(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "FilterBand"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).FilterBand = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgFilterBand")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
    Public Sub ChangeFilterGain(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "FilterGain"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).FilterGain = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgFilterGain")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Sub ChangePWMPeriod(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        sParameter = "PWMPeriod"

        Try
            If bHasHdw Then
                goLoops(iUnit, iLoop).PWMPeriod = CInt(fValue)
            End If

            ' The loop type is read from goLoops whether or not hardware is present. For
            ' temperature and condenser loops, the period is copied to every loop 0 to 31 of the
            ' same type on this unit. Each of those loops is saved, including the requested one,
            ' so they all share one period.
            If goLoops(iUnit, iLoop).LoopType = B310CTRL.clsB310Loop.LpType.LT_TEMP Then
                ' iLoop is ByVal, so reusing it as the loop counter does not affect the caller.
                ' However, the requested index is lost from here on.
                For iLoop = 0 To 31
                    If goLoops(iUnit, iLoop).LoopType = B310CTRL.clsB310Loop.LpType.LT_TEMP Then
                        goLoops(iUnit, iLoop).PWMPeriod = CInt(fValue)
                        Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
                    End If
                Next
            ElseIf goLoops(iUnit, iLoop).LoopType = LpTypes.lpCondenser Then
                For iLoop = 0 To 31
                    If goLoops(iUnit, iLoop).LoopType = LpTypes.lpCondenser Then
                        goLoops(iUnit, iLoop).PWMPeriod = CInt(fValue)
                        Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
                    End If
                Next
            Else
                ' Other loop types save only the requested loop.
                Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
            End If
        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPwmPeriod")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Indexes of 32 and above address probe inputs rather than loops. They are mapped to entry
    ''' iLoop - 32 on hardware module 2 of the unit's controller.
    ''' </summary>
    Public Sub ChangeSensitivity(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String
        Dim ctlr As B310CTRL.clsB310Controller
        Dim hdwmods As B310CTRL.clsB310HdwModule

        sParameter = "Sensitivity"

        Try

            If (bHasHdw And (iLoop >= 32)) Then

                ctlr = objController(iUnit)
                ' If module 2 is Nothing, the hardware write is skipped, but the value is still
                ' saved below.
                hdwmods = ctlr.HdwModules(2)

                If hdwmods IsNot Nothing Then
                    hdwmods.ProbeSensitivity(iLoop - 32) = fValue
                End If
            End If


            ' A probe's value is saved under the reduced index, so iLoop 34 is written to
            ' ProbeSensitivity(2) and saved against loop 2.
            If (iLoop >= 32) Then
                Call SaveDBValue(iUnit, iLoop - 32, sParameter, CStr(fValue), True)
            Else
                ' For ordinary loops, goLoops is written whether or not hardware is present.
                goLoops(iUnit, iLoop).Sensitivity = fValue
                Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)
            End If


        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSensitivity")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try
    End Sub


    Public Sub ChangeDecimalPlaces(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

        Dim sParameter As String

        sParameter = "DecimalPlaces"
        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).DecimalPlaces = iValue
            End If

            ' gLoopFormat is updated only after the save succeeds. If SaveDBValue throws, the
            ' cached format keeps its old value.
            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(iValue), True)
            gLoopFormat(iUnit, iLoop) = iValue

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgDecimalPlaces")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Only an exact 1 turns the 0 to 20 mA setting on. Values such as 0.5 or 2 turn it off, yet
    ''' they are still saved as given.
    ''' </summary>
    Public Sub ChangemAmp0To20(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Double)

        Dim sParameter As String

        sParameter = "mAmp0To20"

        Try

            If bHasHdw Then
                If iValue = 1 Then
                    goLoops(iUnit, iLoop).mAmp0To20 = True
                Else
                    goLoops(iUnit, iLoop).mAmp0To20 = False
                End If
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(iValue), True)

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgMAmp0to20")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, Ex.Message & Ex.StackTrace)
        Finally
        End Try
    End Sub

    Public Sub ChangeDeadBand(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

        Dim sParameter As String

        ' The saved parameter name is spelled "Deadband", which differs in case from the DeadBand
        ' property.
        sParameter = "Deadband"

        Try

            If bHasHdw Then
                goLoops(iUnit, iLoop).DeadBand = CSng(fValue)
            End If

            Call SaveDBValue(iUnit, iLoop, sParameter, CStr(fValue), True)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgDeadBand")
            If Not (EvLogger Is Nothing) Then EvLogger.LogEvent(LogType.ErrMsg, LogTargets.EventLogFile, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

End Module
End Namespace
