' Keeps per-loop and per-unit controller settings in step with the database, and runs the periodic
' alarm scan. Each setter writes the in-memory hardware object (goLoops or objController) only
' when bHasHdw is set, then records the value with SaveDBValue, so the database is updated even
' when no hardware is attached. CreateNewLoop chains these setters and sibling ones to give a loop
' a full default configuration, and finishes with the write that marks it active. TestAlarm reads
' the same goLoops state plus the gAlmActive and gHdwModule tables, posts alarms through
' SetNewFileAlarm and sets the controller's audible flag before calling ProcessShutDn. Each method
' here catches any exception, shows it in a dialog and logs it when EvLogger exists, instead of
' rethrowing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Timers
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1


#Region "Pages - Controller"
    ''' <summary>
    ''' Sets the unit-wide gas mix period on the controller object. Unlike the loop setters below,
    ''' nothing is saved to the database, so with no hardware attached the call has no effect at
    ''' all.
    ''' </summary>
    Sub ChangeGasMixPeriod(ByVal iUnit As Integer, ByVal fValue As Double)

        Dim sField As String

        Try

            sField = "GasMixPeriod"

            If bHasHdw Then
                ' CInt rounds to the nearest integer and sends halves to the even value, so 2500.5
                ' becomes 2500 and 2501.5 becomes 2502.
                objController(iUnit).GasMixPeriod = CInt(fValue)
            End If

        Catch ex As Exception

            ' The error is shown and swallowed, so a caller cannot tell that the write failed and
            ' carries on with its next step.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-ChgGasMixPeriod")
            ' The null check lets this handler run even before the event logger has been created.
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)

        End Try
    End Sub
#End Region

#Region "Save/Load Loops Into DB / Files"

    ''' <summary>
    ''' Marks a loop as in use (any nonzero iValue) or unused (zero). GetNumLoops and TestAlarm both
    ''' read this Active flag, so it decides whether the loop is counted and scanned. Flush is
    ''' passed straight to SaveDBValue.
    ''' </summary>
    Sub ChangeLoopActive(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                         ByVal iValue As Integer, ByVal Flush As Boolean)
        Dim sField As String
        sField = "Active"
        Try

            If bHasHdw Then
                ' CBool maps 0 to False and any other value to True, so 1 and -1 both activate the
                ' loop.
                goLoops(iUnit, iLoop).Active = CBool(iValue)
            End If
            ' The raw integer is stored, not the converted Boolean, and it is stored whether or
            ' not hardware is present.
            SaveDBValue(iUnit, iLoop, sField, CStr(iValue), Flush)

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-ChgLpActive")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the loop name under the Loopname field. The string goes in unchanged, so an empty
    ''' name is stored as empty.
    ''' </summary>
    Sub ChangeLoopName(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String, _
                       ByVal Flush As Boolean)

        Dim sField As String

        Try
            sField = "Loopname"

            If bHasHdw Then
                goLoops(iUnit, iLoop).LpName = sValue
            End If
            SaveDBValue(iUnit, iLoop, sField, sValue, Flush)

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-ChgLpName")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "Loop Setup"

    ''' <summary>
    ''' Unlike the name and active setters, this one gives the caller no choice and always passes
    ''' True for Flush.
    ''' </summary>
    Sub ChangeLoopUnits(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String)

        Dim sField As String

        Try
            sField = "Units"

            If bHasHdw Then
                goLoops(iUnit, iLoop).Units = sValue
            End If
            SaveDBValue(iUnit, iLoop, sField, sValue, True)

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopUnits")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Sub CreateNewLoop(ByVal iUnit As Integer, ByVal iLoop As Integer)
        '*** Initialize a new loop

        Try      'Preset values in the object

            Dim iLowVal As Integer = 0
            ' Declared as Integer rather than Boolean because ChangeLoopActive takes an integer;
            ' the value 1 becomes True there.
            Dim bActive As Integer
            Dim iHighVal As Integer = 100
            Dim iDecPlaces, iGain, iLoopType As Integer
            ' The value -1 lies outside the loop indexes 0 to 31 used elsewhere in this module.
            Dim iCascFrom As Integer = -1
            Dim iPeriod As Integer = 5000
            iLoopType = 255
            iDecPlaces = 1
            iGain = 1
            bActive = 1
            Dim sLoopName As String = "None"
            ' The absolute alarm starts silent and disabled with a 0 to 100 window. The deviation
            ' alarm below gets the same settings.
            ChangeAlarmABSAudible(iUnit, iLoop, iLowVal)
            ChangeAlarmABSEnable(iUnit, iLoop, iLowVal)
            ChangeAlarmABSLowLimit(iUnit, iLoop, iLowVal)
            ChangeAlarmABSHighLimit(iUnit, iLoop, iHighVal)

            ChangeAlarmDEVAudible(iUnit, iLoop, iLowVal)
            ChangeAlarmDEVEnable(iUnit, iLoop, iLowVal)
            ChangeAlarmDEVLowLimit(iUnit, iLoop, iLowVal)
            ChangeAlarmDEVHighLimit(iUnit, iLoop, iHighVal)

            ChangeCascFrom(iUnit, iLoop, iCascFrom)
            ChangeCascGain(iUnit, iLoop, iLowVal)
            ChangeCascLinear(iUnit, iLoop, iLowVal)
            ChangeCascMaxSet(iUnit, iLoop, iHighVal)
            ChangeCascMinSet(iUnit, iLoop, iLowVal)
            ChangeCascOffset(iUnit, iLoop, iLowVal)
            ChangeCO2Multiplier(iUnit, iLoop, iHighVal)
            ChangeControlMode(iUnit, iLoop, iLowVal)

            ChangeDeadBand(iUnit, iLoop, iLowVal)
            ChangeDecimalPlaces(iUnit, iLoop, iDecPlaces)

            ' The display range gets the same 0 to 100 span as the setpoint limits set further
            ' down.
            ChangeDspHighLimit(iUnit, iLoop, iHighVal)
            ChangeDspLowLimit(iUnit, iLoop, iLowVal)
            ' The gas mix period belongs to the unit, not the loop, so creating any loop keeps
            ' the unit's current period.
            ChangeGasMixPeriod(iUnit, If(bHasHdw, objController(iUnit).GasMixPeriod, iPeriod))
            ChangeIGain(iUnit, iLoop, iGain)
            ChangePGain(iUnit, iLoop, iGain)
            ' The input type, the output action, and output channels 0 and 1 (type, device and
            ' module) all get 0, passed as strings.
            ChangeLoopInputType(iUnit, iLoop, CStr(iLowVal), False)
            ChangeLoopOutputAction(iUnit, iLoop, CStr(iLowVal))

            ChangeLoopOutputType(iUnit, iLoop, 0, CStr(iLowVal), False)
            ChangeLoopOutputType(iUnit, iLoop, 1, CStr(iLowVal), False)

            ChangeLoopOutputDevice(iUnit, iLoop, 0, CStr(iLowVal))
            ChangeLoopOutputDevice(iUnit, iLoop, 1, CStr(iLowVal))

            ChangeLoopOutputModule(iUnit, iLoop, 0, CStr(iLowVal))
            ChangeLoopOutputModule(iUnit, iLoop, 1, CStr(iLowVal))

            ChangeLoopType(iUnit, iLoop, CStr(iLoopType), False)


            ChangeLpEnableCalibration(iUnit, iLoop, iLowVal)
            ChangemAmp0To20(iUnit, iLoop, iLowVal)
            ChangeNormConst(iUnit, iLoop, iHighVal)
            ChangePrimary(iUnit, iLoop, iLowVal)
            ChangePWMPeriod(iUnit, iLoop, iPeriod)
            ChangeSetHighLimit(iUnit, iLoop, iHighVal)
            ChangeSetLowLimit(iUnit, iLoop, iLowVal)
            ChangeSetPoint(iUnit, iLoop, iLowVal)

            ' Name and units both get "None". The name is saved without a flush and the units with
            ' one. Activation comes last, also flushed, so the loop is only marked active after
            ' all other defaults have been written.
            ChangeLoopName(iUnit, iLoop, sLoopName, False)
            ChangeLoopUnits(iUnit, iLoop, sLoopName)
            ChangeLoopActive(iUnit, iLoop, bActive, True)


        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-CreateNewLoop")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "Support Functions"
    ''' <summary>
    ''' Counts the active loops among indexes 0 to 31 for a unit. Gaps are allowed: if only loops 0,
    ''' 1 and 5 are active, the result is 3. Without hardware every loop reads as inactive, so the
    ''' result is 0. On an exception the dialog is shown and the function returns the Integer
    ''' default, 0.
    ''' </summary>
    Function GetNumLoops(ByVal iUnit As Integer) As Integer
        Dim sField As String
        Dim iLoop As Integer
        Dim iLoopCount As Integer
        Dim bValue As Boolean

        Try
            sField = "Active"

            ' ---- Count the number of loops for the current unit
            iLoopCount = 0
            ' All 32 slots are checked instead of stopping at the first inactive one, because
            ' active loops need not be contiguous.
            For iLoop = 0 To 31

                If bHasHdw Then
                    bValue = goLoops(iUnit, iLoop).Active
                Else
                    bValue = False
                End If

                If bValue = True Then

                    iLoopCount = iLoopCount + 1
                End If
            Next iLoop

            Return iLoopCount

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-GetNumLoops")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)

        End Try
    End Function

#Region "TotalFlow Methods "
    ''' <summary>
    ''' Stores a new pump total flow value, flushed at once, then copies it into the loop object.
    ''' The database write comes first, so if it throws, the in-memory total keeps its old value.
    ''' </summary>
    Sub ChangePumpTotalTo0(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
        Dim sField As String
        sField = "TotalFlowRate"

        Try

            'Save Total Flow Rate to current DB after reset
            SaveDBValue(iUnit, iLoop, sField, CStr(fValue), True)
            ' This write is not gated on bHasHdw, so goLoops must hold an object for this unit and
            ' loop or the handler below fires.
            goLoops(iUnit, iLoop).PumpTotalFlowRate = fValue

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpTotalTo0")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try
    End Sub
#End Region

#End Region

#Region "TEST CODE"
    ''' <summary>
    ''' Runs one pass of the alarm scan for unit 0. It checks that hardware modules are still
    ''' present, updates each active loop's alarm counters and flags in gAlmActive, sets the
    ''' controller's audible alarm, and then runs ProcessShutDn for every loop. The counters live in
    ''' gAlmActive between passes, so the method must be called repeatedly for them to advance.
    ''' Nothing happens without hardware or while the controller is inactive.
    ''' </summary>
    Sub TestAlarm(ByVal iunit As Integer)

        Dim sAlarm As String
        Dim iLoop As Integer
        Dim sLoopName As String

        Dim fABSHighLimit As Double
        Dim fABSLowLimit As Double
        Dim bABSEnable As Boolean
        Dim bABSAudible As Boolean

        Dim fDEVHighLimit As Double
        Dim fDEVLowLimit As Double
        Dim bDEVEnable As Boolean
        Dim bDEVAudible As Boolean

        Dim eCount As Integer
        Dim fCurrValue As Double
        Dim fSESPoint As Double
        Dim fSESP As Double
        Dim iModule As Integer
        Dim lpAud As Boolean


        Try

            eCount = 255
            fSESPoint = 0.0#
            fCurrValue = 0.0#
            fSESP = 0.0#
            ' lpAud stays True only while no audible alarm has been found on any loop during this
            ' pass.
            lpAud = True

            If bHasHdw Then
                'Only unit 0 is checked
                iunit = 0
                If objController(iunit).Active = True Then
                    'Each unit has 0-14
                    For iModule = 0 To 14
                        ' Module 9 is skipped entirely, and its active, alarm and acknowledge
                        ' flags are never touched here.
                        If iModule <> 9 Then
                            If objController(iunit).HdwModules(iModule).Active = True Then
                                ' A module that reports active clears its alarm and
                                ' acknowledgement on every pass.
                                gHdwModuleActive(iunit, iModule) = True
                                gHdwModuleAlarm(iunit, iModule) = False
                                gHdwModuleAlmAck(iunit, iModule) = False
                            Else
                                ' The missing-module alarm is posted only on the change from
                                ' active to inactive. A module already marked inactive posts
                                ' nothing, so a module that is absent from the first pass never
                                ' raises this alarm.
                                If gHdwModuleActive(iunit, iModule) = True Then
                                    gHdwModuleActive(iunit, iModule) = False
                                    gHdwModuleAlarm(iunit, iModule) = True
                                    ' Passes 32, one past the last loop index, as the loop number
                                    ' for this module message.
                                    Call SetNewFileAlarm(iunit, 32, objController(iunit).HdwModules(iModule).ModuleName & " not Active.")
                                End If
                            End If
                        End If
                    Next iModule

                    'Each unit has 0-31
                    For iLoop = 0 To 31

                        ' Both notification flags are cleared at the start of each loop's check
                        ' and set again only by an alarm that still holds, so they reflect the
                        ' current pass. Inactive loops end up with both flags cleared while their
                        ' state counters keep their old values.
                        gAlmActive(iunit, iLoop).UnAckAlarm = False
                        gAlmActive(iunit, iLoop).AudAlarm = False

                        If goLoops(iunit, iLoop).Active Then

                            'Get Current values
                            sLoopName = goLoops(iunit, iLoop).LpName
                            fABSHighLimit = goLoops(iunit, iLoop).ABSHighLimit
                            fABSLowLimit = goLoops(iunit, iLoop).ABSLowLimit
                            bABSEnable = goLoops(iunit, iLoop).ABSEnable
                            bABSAudible = goLoops(iunit, iLoop).ABSAudible
                            fDEVHighLimit = goLoops(iunit, iLoop).DEVHighLimit
                            fDEVLowLimit = goLoops(iunit, iLoop).DEVLowLimit
                            bDEVEnable = goLoops(iunit, iLoop).DEVEnable
                            bDEVAudible = goLoops(iunit, iLoop).DEVAudible
                            fSESPoint = goLoops(iunit, iLoop).SetPoint
                            fCurrValue = goLoops(iunit, iLoop).CurrValue

                            'Alarms:  Serial Driver/Communication Failure

                            If goLoops(iunit, iLoop).LoopType = clsB310Loop.LpType.LT_SERIAL Then
                                ' A True driver status is treated as a communication failure. Comm
                                ' alarms apply only to serial loops, and any other loop type
                                ' resets the comm state.
                                If goLoops(iunit, iLoop).SerialDriverStatus Then
                                    'StartState
                                    If gAlmActive(iunit, iLoop).CommState < 2 Then
                                        ' Every alarm kind uses the same counter pattern. The
                                        ' first pass with the condition moves the state from 0 to
                                        ' 1 and does nothing else. The second pass moves it to 2
                                        ' and posts the alarm, which sets the state to 16. Later
                                        ' passes at 16 reach the Else branch and only renew the
                                        ' notifications. A condition must therefore hold on two
                                        ' consecutive passes before it is posted, and one clear
                                        ' pass resets the counter to 0.
                                        gAlmActive(iunit, iLoop).CommState += 1
                                    End If

                                    'CallStates
                                    If gAlmActive(iunit, iLoop).CommState >= 2 Then
                                        'CTStates
                                        If (gAlmActive(iunit, iLoop).CommState < 16) Or _
                                            ((gAlmActive(iunit, iLoop).CommState > 16) And (gAlmActive(iunit, iLoop).RePostCount > 300)) Then
                                            'AlarmState
                                            sAlarm = RM.Rs("ACM")
                                            ' The branch for states above 16 counts up RePostCount
                                            ' and posts again once the count exceeds 300.
                                            ' RePostCount is a single field shared by the loop's
                                            ' comm, absolute and deviation alarms, and every
                                            ' posting resets it.
                                            Call SetNewFileAlarm(iunit, iLoop, sAlarm)
                                            'Clean Up
                                            gAlmActive(iunit, iLoop).CommState = 16
                                            gAlmActive(iunit, iLoop).RePostCount = 0
                                            gAlmActive(iunit, iLoop).CommFail = True
                                            'User Notifications
                                            gAlmActive(iunit, iLoop).UnAckAlarm = True
                                            ' Communication alarms always sound; there is no
                                            ' audible setting to check here, unlike the limit
                                            ' alarms.
                                            lpAud = False
                                            gAlmActive(iunit, iLoop).AudAlarm = True
                                            'APState
                                        ElseIf gAlmActive(iunit, iLoop).CommState > 16 Then
                                            gAlmActive(iunit, iLoop).RePostCount += 1
                                        Else
                                            'UserNotifications
                                            gAlmActive(iunit, iLoop).UnAckAlarm = True
                                            lpAud = False
                                            gAlmActive(iunit, iLoop).AudAlarm = True
                                        End If
                                        'PostAlarm
                                    End If
                                Else
                                    ' When the driver status clears, the state drops straight back
                                    ' to 0, so the next failure again needs two passes before it
                                    ' is posted.
                                    gAlmActive(iunit, iLoop).CommState = 0
                                    gAlmActive(iunit, iLoop).CommFail = False
                                End If
                            Else
                                gAlmActive(iunit, iLoop).CommState = 0
                                gAlmActive(iunit, iLoop).CommFail = False
                            End If

                            'ABS LIMIT ALARMS
                            '--- Abs - High
                            If (bABSEnable) Then
                                ' The test is strictly greater, so a value equal to the limit does
                                ' not count. With a limit of 80, a value of 80.0 resets the state
                                ' and 80.1 advances it.
                                If fCurrValue > fABSHighLimit Then
                                    'StartState
                                    If gAlmActive(iunit, iLoop).ABHiState < 2 Then
                                        gAlmActive(iunit, iLoop).ABHiState += 1
                                    End If

                                    'CallStates
                                    If gAlmActive(iunit, iLoop).ABHiState >= 2 Then
                                        'CTStates
                                        If (gAlmActive(iunit, iLoop).ABHiState < 16) Or _
                                            ((gAlmActive(iunit, iLoop).ABHiState > 16) And (gAlmActive(iunit, iLoop).RePostCount > 300)) Then
                                            'AlarmState
                                            sAlarm = RM.Rs("AAH")
                                            Call SetNewFileAlarm(iunit, iLoop, sAlarm)
                                            'Clean Up
                                            gAlmActive(iunit, iLoop).ABHiState = 16
                                            gAlmActive(iunit, iLoop).RePostCount = 0
                                            gAlmActive(iunit, iLoop).ABSHigh = True
                                            'User Notifications
                                            gAlmActive(iunit, iLoop).UnAckAlarm = True
                                            ' The absolute alarm is posted and flagged even when
                                            ' it is silent; bABSAudible only decides whether it
                                            ' sounds.
                                            If bABSAudible Then
                                                lpAud = False
                                                gAlmActive(iunit, iLoop).AudAlarm = True
                                            End If
                                            'APState
                                        ElseIf gAlmActive(iunit, iLoop).ABHiState > 16 Then
                                            gAlmActive(iunit, iLoop).RePostCount += 1
                                        Else
                                            'UserNotifications
                                            gAlmActive(iunit, iLoop).UnAckAlarm = True
                                            If bABSAudible Then
                                                lpAud = False
                                                gAlmActive(iunit, iLoop).AudAlarm = True
                                            End If
                                        End If
                                        'PostAlarm
                                    End If
                                Else
                                    ' Disabling the alarm and returning within the limit both
                                    ' reset the counter and the flag in the same way.
                                    gAlmActive(iunit, iLoop).ABHiState = 0
                                    gAlmActive(iunit, iLoop).ABSHigh = False
                                End If
                            Else
                                gAlmActive(iunit, iLoop).ABHiState = 0
                                gAlmActive(iunit, iLoop).ABSHigh = False
                            End If

                            '--- Abs - Low
                            If bABSEnable Then
                                ' The low check runs independently of the high one. If the low
                                ' limit is set above the high limit, both can be in alarm at the
                                ' same time.
                                If fCurrValue < fABSLowLimit Then
                                    'StartState
                                    If gAlmActive(iunit, iLoop).ABLoState < 2 Then
                                        gAlmActive(iunit, iLoop).ABLoState += 1
                                    End If

                                    'CallStates
                                    If gAlmActive(iunit, iLoop).ABLoState >= 2 Then
                                        'CTStates
                                        If (gAlmActive(iunit, iLoop).ABLoState < 16) Or _
                                            ((gAlmActive(iunit, iLoop).ABLoState > 16) And (gAlmActive(iunit, iLoop).RePostCount > 300)) Then
                                            'AlarmState
                                            sAlarm = RM.Rs("AAL")
                                            Call SetNewFileAlarm(iunit, iLoop, sAlarm)
                                            'Clean Up
                                            gAlmActive(iunit, iLoop).ABLoState = 16
                                            gAlmActive(iunit, iLoop).RePostCount = 0
                                            gAlmActive(iunit, iLoop).ABSLow = True
                                            'User Notifications
                                            gAlmActive(iunit, iLoop).UnAckAlarm = True
                                            If bABSAudible Then
                                                lpAud = False
                                                gAlmActive(iunit, iLoop).AudAlarm = True
                                            End If
                                            'APState
                                        ElseIf gAlmActive(iunit, iLoop).ABLoState > 16 Then
                                            gAlmActive(iunit, iLoop).RePostCount += 1
                                        Else
                                            'UserNotifications
                                            gAlmActive(iunit, iLoop).UnAckAlarm = True
                                            If bABSAudible Then
                                                lpAud = False
                                                gAlmActive(iunit, iLoop).AudAlarm = True
                                            End If
                                        End If
                                        'PostAlarm
                                    End If
                                Else
                                    gAlmActive(iunit, iLoop).ABLoState = 0
                                    gAlmActive(iunit, iLoop).ABSLow = False
                                End If
                            Else
                                gAlmActive(iunit, iLoop).ABLoState = 0
                                gAlmActive(iunit, iLoop).ABSLow = False
                            End If

                            'DEVIATION FROM SETPOINT ALARMS
                            '--- Dev - High
                            If fCurrValue >= fSESPoint Then
                                ' At or above setpoint, the low-deviation side is cleared before
                                ' the high side is judged. Only one deviation direction can
                                ' therefore be in alarm at any time.
                                gAlmActive(iunit, iLoop).DvLoState = 0
                                gAlmActive(iunit, iLoop).DEVLow = False

                                ' The deviation is a positive distance. With setpoint 50 and value
                                ' 57 it is 7, which trips a high limit of 5 but not one of 7. At
                                ' exactly the setpoint the distance is 0.
                                fSESP = fCurrValue - fSESPoint
                                If bDEVEnable Then
                                    If fSESP > fDEVHighLimit Then
                                        'StartState
                                        If gAlmActive(iunit, iLoop).DvHiState < 2 Then
                                            gAlmActive(iunit, iLoop).DvHiState += 1
                                        End If

                                        'CallStates
                                        If gAlmActive(iunit, iLoop).DvHiState >= 2 Then
                                            'CTStates
                                            If (gAlmActive(iunit, iLoop).DvHiState < 16) Or _
                                                ((gAlmActive(iunit, iLoop).DvHiState > 16) And (gAlmActive(iunit, iLoop).RePostCount > 300)) Then
                                                'AlarmState
                                                sAlarm = RM.Rs("ADH")
                                                Call SetNewFileAlarm(iunit, iLoop, sAlarm)
                                                'Clean Up
                                                gAlmActive(iunit, iLoop).DvHiState = 16
                                                gAlmActive(iunit, iLoop).RePostCount = 0
                                                gAlmActive(iunit, iLoop).DEVHigh = True
                                                'User Notifications
                                                gAlmActive(iunit, iLoop).UnAckAlarm = True
                                                If bDEVAudible Then
                                                    lpAud = False
                                                    gAlmActive(iunit, iLoop).AudAlarm = True
                                                End If
                                                'APState
                                            ElseIf (gAlmActive(iunit, iLoop).DvHiState > 16) Then
                                                gAlmActive(iunit, iLoop).RePostCount = gAlmActive(iunit, iLoop).RePostCount + 1
                                            Else
                                                'UserNotifications
                                                gAlmActive(iunit, iLoop).UnAckAlarm = True
                                                If bDEVAudible Then
                                                    lpAud = False
                                                    gAlmActive(iunit, iLoop).AudAlarm = True
                                                End If
                                            End If
                                            'PostAlarm
                                        End If
                                    Else
                                        gAlmActive(iunit, iLoop).DvHiState = 0
                                        gAlmActive(iunit, iLoop).DEVHigh = False
                                    End If
                                Else
                                    gAlmActive(iunit, iLoop).DvHiState = 0
                                    gAlmActive(iunit, iLoop).DEVHigh = False
                                End If
                            End If

                            '--- Dev - Low
                            If (fSESPoint > fCurrValue) Then
                                ' This condition is the exact complement of the one above, so
                                ' exactly one of the two deviation branches runs on each pass.
                                gAlmActive(iunit, iLoop).DvHiState = 0
                                gAlmActive(iunit, iLoop).DEVHigh = False

                                ' With setpoint 50 and value 44 the distance is 6, compared as a
                                ' positive number. The low limit is therefore a distance below
                                ' setpoint, not an absolute value.
                                fSESP = fSESPoint - fCurrValue
                                If bDEVEnable Then
                                    If fSESP > fDEVLowLimit Then
                                        'StartState
                                        If gAlmActive(iunit, iLoop).DvLoState < 2 Then
                                            gAlmActive(iunit, iLoop).DvLoState += 1
                                        End If

                                        'CallStates
                                        If gAlmActive(iunit, iLoop).DvLoState >= 2 Then
                                            'CTStates
                                            If (gAlmActive(iunit, iLoop).DvLoState < 16) Or _
                                                ((gAlmActive(iunit, iLoop).DvLoState > 16) And (gAlmActive(iunit, iLoop).RePostCount > 300)) Then
                                                'AlarmState
                                                sAlarm = RM.Rs("ADL")
                                                Call SetNewFileAlarm(iunit, iLoop, sAlarm)
                                                'Clean Up
                                                gAlmActive(iunit, iLoop).DvLoState = 16
                                                gAlmActive(iunit, iLoop).RePostCount = 0
                                                gAlmActive(iunit, iLoop).DEVLow = True
                                                'User Notifications
                                                gAlmActive(iunit, iLoop).UnAckAlarm = True
                                                If bDEVAudible Then
                                                    lpAud = False
                                                    gAlmActive(iunit, iLoop).AudAlarm = True
                                                End If
                                                'APState
                                            ElseIf gAlmActive(iunit, iLoop).DvLoState > 16 Then
                                                gAlmActive(iunit, iLoop).RePostCount += 1
                                            Else
                                                'UserNotifications
                                                gAlmActive(iunit, iLoop).UnAckAlarm = True
                                                If bDEVAudible Then
                                                    lpAud = False
                                                    gAlmActive(iunit, iLoop).AudAlarm = True
                                                End If
                                            End If
                                            'PostAlarm
                                        End If
                                    Else
                                        gAlmActive(iunit, iLoop).DvLoState = 0
                                        gAlmActive(iunit, iLoop).DEVLow = False
                                    End If
                                Else
                                    gAlmActive(iunit, iLoop).DvLoState = 0
                                    gAlmActive(iunit, iLoop).DEVLow = False
                                End If
                            End If

                            'RePostCount Spot
                            If ((gAlmActive(iunit, iLoop).ABSHigh = False And gAlmActive(iunit, iLoop).ABSLow = False) _
                                And (gAlmActive(iunit, iLoop).DEVHigh = False And gAlmActive(iunit, iLoop).DEVLow = False) _
                                And gAlmActive(iunit, iLoop).CommFail = False) = True Then

                                ' RePostCount is reset only when every alarm flag of the loop is
                                ' clear, so one alarm still holding keeps the shared count
                                ' running.
                                gAlmActive(iunit, iLoop).RePostCount = 0
                            End If

                        End If
                    Next iLoop

                    ' A pass with no audible alarm on any active loop turns the controller's
                    ' audible alarm off; a single audible alarm on any loop turns it on.
                    If lpAud Then
                        objController(iunit).AudibleAlarm = False
                    Else
                        objController(iunit).AudibleAlarm = True
                    End If

                    'NowiLoop
                    For iLoop = 0 To 31
                        ' ProcessShutDn runs for all 32 loops, active or not, and only after this
                        ' pass's alarm flags and audible state are in place.
                        Call ProcessShutDn(iunit, iLoop)
                    Next iLoop


                End If
            End If

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-TestAlarm")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "File IO"

    ''' <summary>
    ''' Dir returns the first name matching sPath, or an empty string, so a wildcard pattern gives
    ''' True if any file matches. With no attribute argument, Dir skips directories and hidden or
    ''' system files, so those report False. Errors such as a malformed path show the dialog and
    ''' return False.
    ''' </summary>
    Function DoesFileExist(ByVal sPath As String) As Boolean
        'Check to see if a file exists

        DoesFileExist = False
        Try
            If Dir(sPath) <> "" Then

                ' File was found
                DoesFileExist = True
            End If

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-DoesFileExist")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try

    End Function
    ''' <summary>
    ''' Kill raises an error when nothing matches, so a missing file brings up the error dialog and
    ''' returns False instead of passing quietly. Kill also accepts wildcards and deletes every
    ''' matching file.
    ''' </summary>
    Function DeleteFile(ByVal sPath As String) As Boolean
        'Delete a file

        DeleteFile = False
        Try
            Kill(sPath)
            ' File was found and deleted
            DeleteFile = True

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-DeleteFile")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try

    End Function
    ''' <summary>
    ''' Returns True only when both the copy and FlushFileToDisk on the destination finish without
    ''' an exception. A failure in either shows the dialog and returns False, even if the copy
    ''' itself has already been made.
    ''' </summary>
    Function myFileCopy(ByVal sPath As String, ByVal sDest As String) As Boolean
        'Copy one file to another

        myFileCopy = False
        Try
            FileCopy(sPath, sDest)
            Call FlushFileToDisk(sDest)
            'File Copied
            myFileCopy = True

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-myFileCopy")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try

    End Function

#End Region

#Region "Old Hdw Read Functions "

    ''' <summary>
    ''' Cuts one loop's block out of a unit's text, from the loop's bracketed tag up to the next "["
    ''' after it. Any failure returns an empty string.
    ''' </summary>
    Public Function GetLoopSection(ByVal sUnitSection As String, ByVal iLoop As Integer) As String
        'Return the section containing a given loop's variables
        Dim iLoopBegin, iLoopEnd As Integer
        Dim sLoopN, sLoopDelim As String

        GetLoopSection = ""
        Try

            ' Loops 0 to 9 are padded to two digits, so loop 3 searches for [03] and loop 12 for
            ' [12]. Only the first occurrence of the tag is used.
            If iLoop > 9 Then
                sLoopN = "[" & CStr(iLoop) & "]"
            Else
                sLoopN = "[0" & CStr(iLoop) & "]"
            End If
            iLoopBegin = InStr(sUnitSection, sLoopN, CompareMethod.Binary)
            ' InStr is 1-based and returns 0 when the tag is missing, which is why 0 means not
            ' found.
            If iLoopBegin = 0 Then
                ' Loop not found
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Return ""
            End If

            ' Find the start of the next loop
            sLoopDelim = "["
            ' Searching from one past the tag's "[" skips that bracket. The block must be followed
            ' by another "[" somewhere in the text; otherwise it is reported as not found and an
            ' empty string is returned.
            iLoopEnd = InStr(iLoopBegin + 1, sUnitSection, sLoopDelim, CompareMethod.Binary)
            If iLoopEnd = 0 Then

                ' Loop not found
                MsgBox("Invalid Filename!", MsgBoxStyle.Critical, "ERROR - Loop Section Not Found")
                Return ""
            End If
            ' The length is the distance between the two brackets, so the slice includes this tag
            ' and excludes the next one. Mid$ from position 7 then drops the first six characters:
            ' the four-character tag plus the two characters after it. For example, "[03]"
            ' followed by a line break and "A=1" yields "A=1" and everything after it up to the
            ' next "[".
            GetLoopSection = Mid$(sUnitSection, iLoopBegin, iLoopEnd - iLoopBegin)

            ' Strip the loop delimiter
            GetLoopSection = Mid$(GetLoopSection, 7)

        Catch ex As Exception

            ' The result stays the empty string assigned at the start.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace(), MsgBoxStyle.Critical, "ERROR:Module1-GetLoopSection")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Log, ex.Message & ex.StackTrace)
        End Try

    End Function


#End Region

End Module
End Namespace
