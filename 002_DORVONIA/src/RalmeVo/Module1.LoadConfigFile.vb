' Reads a configuration file made of bracket-headed sections and copies its settings into this
' unit's in-memory data and per-loop stored values. LoadConfigFile loads the whole text and cuts
' out the [CONTROLLER] block to fill UnitIni(iUnit). It then cuts out one block per loop, [Loop01]
' through [Loop32], each ending at the next loop header or, for the last, at [END]. For each
' active loop, keys are fetched with GetString and passed to SaveDBValue, while limit fields go
' through the Change* helpers. A progress bar is stepped as loops are processed, and an exception
' during loading is shown and logged before the unit's active alarms are cleared.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Diagnostics
Imports System.Data.OleDb
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1
    ''' <summary>
    ''' sFile is the path that is checked and read. iUnit is the first index into UnitIni, goLoops
    ''' and gLoopFormat and the unit passed to every save call. Prog is stepped once per loop plus
    ''' once more for each active loop, so a full load advances it by 32 to 64 steps.
    ''' </summary>
    Public Sub LoadConfigFile(ByVal sFile As String, ByVal iUnit As Integer, ByVal Prog As ProgressBar)

        ' The outer handler catches failures in the cleanup calls that follow the inner Try. It
        ' reports them with the stack trace under a separate title, so they can be told apart from
        ' load errors.
        Try
            '*************************************************
            ' setup all the variables
            Dim iCtr As Integer
            Dim sTmp As String
            Dim sStart As String
            Dim sEnd As String
            Dim iStart As Integer
            Dim iEnd As Integer
            Dim sCfgData As String
            Dim sSection As String
            Dim iDeviceID As Integer
            Dim iIOType As Integer
            Dim AOModule As Integer
            Dim AOType As Integer
            Dim sLines() As String

            sTmp = ""
            iStart = 0
            sStart = ""
            iEnd = 0
            sEnd = ""
            sCfgData = ""
            sSection = ""
            iCtr = 0
            iIOType = 0

            Try
                ' Dir returns an empty string when nothing matches the path, so a missing file is
                ' reported and the method returns before any loop state is touched.
                If Dir(sFile) = "" Then
                    MsgBox("Cannot load file " & sFile & ".", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "ERROR - LoadConfigFile")
                    Exit Sub
                End If

                ' Every loop of the unit is first marked with LoopType -1, so loops whose sections
                ' are never reached, because the load stops early, keep that marker.
                For iCtr = 0 To 31 Step 1
                    goLoops(iUnit, iCtr).LoopType = -1
                Next iCtr

                ' All later searches run over this one string with InStr, which is 1-based,
                ' returns 0 when nothing is found, and is case-sensitive under the default binary
                ' comparison.
                sCfgData = ReadTextFile(sFile)
                '*************************************************
                ' get the device information
                sStart = "[CONTROLLER]"
                iStart = InStr(sCfgData, sStart)
                If iStart = 0 Then
                    MsgBox("Cannot find section " & sStart & " in file " & sFile & ".", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ERROR - Loop Section Not Found")
                    Exit Sub
                End If

                ' The controller block runs from [CONTROLLER] up to the first occurrence of
                ' "[Loop" anywhere in the file. If no loop header exists, the load stops with an
                ' error and no unit fields are set.
                sEnd = "[Loop"
                iEnd = InStr(sCfgData, sEnd)
                If iEnd = 0 Then
                    MsgBox("Did not find end of section.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ERROR - Loop Section Not Found")
                    Exit Sub
                End If

                ' A Mid length of iEnd - iStart takes text up to, but not including, the first
                ' loop header. The second Mid then drops the first eight characters of that block
                ' before keys are looked up.
                sSection = Mid(sCfgData, iStart, iEnd - iStart)
                sSection = Mid(sSection, 9)

                sTmp = GetString(sSection, "UnitName")
                UnitIni(iUnit).UnitName = sTmp

                sTmp = GetString(sSection, "UnitType")
                ' CInt throws for a blank or non-numeric UnitType, which jumps to the inner Catch
                ' and skips all loop loading.
                UnitIni(iUnit).UnitType = CInt(sTmp)

                sTmp = GetString(sSection, "ControlMode")
                UnitIni(iUnit).ControlMode = sTmp

                sTmp = GetString(sSection, "Language")

                '*************************************************
                ' get the loop information
                For iCtr = 0 To 31 Step 1
                    Prog.PerformStep()

                    ' Header numbers are one more than iCtr and zero-padded to two digits. iCtr 0
                    ' through 8 give [Loop01] to [Loop09], iCtr 9 gives [Loop10], and iCtr 31
                    ' gives [Loop32].
                    If iCtr > 8 Then
                        sStart = "[Loop" & iCtr + 1 & "]"
                    Else
                        sStart = "[Loop0" & iCtr + 1 & "]"
                    End If
                    iStart = InStr(sCfgData, sStart)
                    ' A missing header returns at once: earlier loops are already saved and later
                    ' loops are untouched. Exit Sub leaves the whole method, so the cleanup after
                    ' the inner Try is skipped. The message shows the zero-based iCtr, one less
                    ' than the number in the header.
                    If iStart = 0 Then
                        MsgBox("Cannot find loop section for loop " & iCtr & ".", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ERROR - Loop Section Not Found")
                        Exit Sub
                    End If

                    ' AOModule is borrowed here as the next loop's index. For iCtr 30, AOModule is
                    ' 31 and the section ends at [Loop32]; for iCtr 31 it is 32, so the last loop
                    ' ends at [END]. Its value is replaced inside the active branch only after
                    ' sEnd is built.
                    AOModule = iCtr + 1
                    If AOModule > 31 Then
                        sEnd = "[END]"
                    Else
                        If AOModule > 8 Then
                            sEnd = "[Loop" & AOModule + 1 & "]"
                        Else
                            sEnd = "[Loop0" & AOModule + 1 & "]"
                        End If
                    End If
                    ' InStr finds the first occurrence from the start of the file. If the end
                    ' marker appears before the start header, iEnd - iStart is negative, and Mid
                    ' throws an ArgumentException that lands in the inner Catch.
                    iEnd = InStr(sCfgData, sEnd)
                    If iEnd = 0 Then
                        MsgBox("cannot find end of loop section.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ERROR - Loop Section Not Found")
                        Exit Sub
                    End If

                    sSection = Mid(sCfgData, iStart, iEnd - iStart)
                    ' Drops the first ten characters of the loop block; GetString then searches
                    ' what remains.
                    sSection = Mid(sSection, 11)

                    sTmp = GetString(sSection, "Active")
                    ' CInt rounds numeric text, so "1" or "01" count as active and any other
                    ' number takes the else branch. A blank value throws into the inner Catch and
                    ' ends the load.
                    If CInt(sTmp) = 1 Then

                        sTmp = GetString(sSection, "LoopName")
                        ' Most keys are stored under the name they have in the file. A few are
                        ' renamed on the way, such as LoopName to Loopname, CascadeHiLim to
                        ' CascadeHighLimit, DeadBand to Deadband and DispHighLimit to
                        ' DisplayHighLimit.
                        SaveDBValue(iUnit, iCtr, "Loopname", sTmp, False)

                        sTmp = GetString(sSection, "AuxOutAction")
                        SaveDBValue(iUnit, iCtr, "AuxOutAction", sTmp, False)

                        sTmp = GetString(sSection, "AuxOutputDevice")
                        SaveDBValue(iUnit, iCtr, "AuxOutputDevice", sTmp, False)
                        ' Each CInt into iDeviceID, AOModule or AOType runs after the raw text is
                        ' already saved. A non-numeric value therefore leaves that field stored
                        ' but aborts the rest of the load through the inner Catch.
                        iDeviceID = CInt(sTmp)

                        sTmp = GetString(sSection, "AuxOutputModule")
                        SaveDBValue(iUnit, iCtr, "AuxOutputModule", sTmp, False)
                        AOModule = CInt(sTmp)

                        sTmp = GetString(sSection, "AuxOutType")
                        SaveDBValue(iUnit, iCtr, "AuxOutType", sTmp, False)
                        AOType = CInt(sTmp)
                        If AOType = 0 Or AOType = 255 Then
                        End If

                        sTmp = GetString(sSection, "CalSpanGain")
                        SaveDBValue(iUnit, iCtr, "CalSpanGain", sTmp, False)

                        sTmp = GetString(sSection, "CascadeFrom")
                        SaveDBValue(iUnit, iCtr, "CascadeFrom", sTmp, False)

                        sTmp = GetString(sSection, "CascadeGain")
                        SaveDBValue(iUnit, iCtr, "CascadeGain", sTmp, False)

                        sTmp = GetString(sSection, "CascadeHiLim")
                        SaveDBValue(iUnit, iCtr, "CascadeHighLimit", sTmp, False)

                        sTmp = GetString(sSection, "CascadeLoLim")
                        SaveDBValue(iUnit, iCtr, "CascadeLowLimit", sTmp, False)

                        sTmp = GetString(sSection, "CascadeLinear")
                        SaveDBValue(iUnit, iCtr, "CascadeLinear", sTmp, False)

                        sTmp = GetString(sSection, "CascadeEnable")
                        ' The file's CascadeEnable value is read, but "0" is always the value
                        ' saved.
                        SaveDBValue(iUnit, iCtr, "CascadeEnable", "0", False)

                        sTmp = GetString(sSection, "CascadeOffset")
                        SaveDBValue(iUnit, iCtr, "CascadeOffset", sTmp, False)

                        sTmp = GetString(sSection, "ControlMode")
                        SaveDBValue(iUnit, iCtr, "ControlMode", sTmp, False)

                        sTmp = GetString(sSection, "DeadBand")
                        SaveDBValue(iUnit, iCtr, "Deadband", sTmp, False)

                        sTmp = GetString(sSection, "DecimalPlaces")
                        SaveDBValue(iUnit, iCtr, "DecimalPlaces", sTmp, False)
                        ' DecimalPlaces is also kept as an integer in gLoopFormat for this unit
                        ' and loop, so a non-numeric value throws here.
                        gLoopFormat(iUnit, iCtr) = CInt(sTmp)

                        sTmp = GetString(sSection, "DGain")
                        SaveDBValue(iUnit, iCtr, "DGain", sTmp, False)

                        sTmp = GetString(sSection, "EnableCalibration")
                        ' Only the exact text "1" is kept; anything else, including "true" or a
                        ' blank, is stored as "0".
                        If sTmp = "1" Then
                            sTmp = "1"
                        Else
                            sTmp = "0"
                        End If
                        SaveDBValue(iUnit, iCtr, "EnableCalibration", sTmp, False)

                        sTmp = GetString(sSection, "IGain")
                        SaveDBValue(iUnit, iCtr, "IGain", sTmp, False)

                        sTmp = GetString(sSection, "InputOffset")
                        SaveDBValue(iUnit, iCtr, "InputOffset", sTmp, False)

                        sTmp = GetString(sSection, "InputModule")
                        SaveDBValue(iUnit, iCtr, "InputModule", sTmp, False)
                        AOModule = CInt(sTmp)

                        sTmp = GetString(sSection, "InputType")
                        SaveDBValue(iUnit, iCtr, "InputType", sTmp, False)
                        AOType = CInt(sTmp)

                        sTmp = GetString(sSection, "InputDevice")
                        SaveDBValue(iUnit, iCtr, "InputDevice", sTmp, False)
                        iDeviceID = CInt(sTmp)

                        sTmp = GetString(sSection, "LoopType")
                        SaveDBValue(iUnit, iCtr, "LoopType", sTmp, False)

                        sTmp = GetString(sSection, "PumpAsgn")
                        SaveDBValue(iUnit, iCtr, "PumpAsgn", sTmp, False)

                        sTmp = GetString(sSection, "NormConst")
                        SaveDBValue(iUnit, iCtr, "NormConst", sTmp, False)

                        sTmp = GetString(sSection, "OutputAction")
                        SaveDBValue(iUnit, iCtr, "OutputAction", sTmp, False)

                        sTmp = GetString(sSection, "OutputADevice")
                        SaveDBValue(iUnit, iCtr, "OutputADevice", sTmp, False)
                        iDeviceID = CInt(sTmp)

                        sTmp = GetString(sSection, "OutputModuleA")
                        SaveDBValue(iUnit, iCtr, "OutputModuleA", sTmp, False)
                        AOModule = CInt(sTmp)

                        sTmp = GetString(sSection, "OutputTypeA")
                        SaveDBValue(iUnit, iCtr, "OutputTypeA", sTmp, False)
                        AOType = CInt(sTmp)

                        sTmp = GetString(sSection, "OutputMult")
                        SaveDBValue(iUnit, iCtr, "OutputMult", sTmp, False)

                        sTmp = GetString(sSection, "OutputBDevice")
                        SaveDBValue(iUnit, iCtr, "OutputBDevice", sTmp, False)
                        iDeviceID = CInt(sTmp)

                        sTmp = GetString(sSection, "OutputModuleB")
                        SaveDBValue(iUnit, iCtr, "OutputModuleB", sTmp, False)
                        AOModule = CInt(sTmp)

                        sTmp = GetString(sSection, "OutputTypeB")
                        SaveDBValue(iUnit, iCtr, "OutputTypeB", sTmp, False)
                        AOType = CInt(sTmp)

                        sTmp = GetString(sSection, "PGain")
                        SaveDBValue(iUnit, iCtr, "PGain", sTmp, False)

                        sTmp = GetString(sSection, "Primary1")
                        SaveDBValue(iUnit, iCtr, "Primary1", sTmp, False)

                        sTmp = GetString(sSection, "PWMPeriod")
                        SaveDBValue(iUnit, iCtr, "PWMPeriod", sTmp, False)

                        sTmp = GetString(sSection, "Sensitivity")
                        SaveDBValue(iUnit, iCtr, "Sensitivity", sTmp, False)

                        sTmp = GetString(sSection, "SetptHighLimit")
                        ' Setpoint limits go through ChangeSetHighLimit and ChangeSetLowLimit
                        ' rather than SaveDBValue. A missing or non-numeric value falls back to
                        ' 1200 for the high limit and 0 for the low limit instead of throwing.
                        If IsNumeric(sTmp) Then
                            ChangeSetHighLimit(iUnit, iCtr, CSng(sTmp))
                        Else
                            ChangeSetHighLimit(iUnit, iCtr, 1200)
                        End If

                        sTmp = GetString(sSection, "SetptLowLimit")
                        If IsNumeric(sTmp) Then
                            ChangeSetLowLimit(iUnit, iCtr, CSng(sTmp))
                        Else
                            ChangeSetLowLimit(iUnit, iCtr, 0)
                        End If

                        sTmp = GetString(sSection, "DispHighLimit")
                        SaveDBValue(iUnit, iCtr, "DisplayHighLimit", sTmp, False)

                        sTmp = GetString(sSection, "DispLowLimit")
                        SaveDBValue(iUnit, iCtr, "DisplayLowLimit", sTmp, False)

                        sTmp = GetString(sSection, "ZeroStandard")
                        SaveDBValue(iUnit, iCtr, "ZeroStandard", sTmp, False)

                        sTmp = GetString(sSection, "Setpoint")
                        SaveDBValue(iUnit, iCtr, "Setpoint", sTmp, False)

                        sTmp = GetString(sSection, "Units")
                        SaveDBValue(iUnit, iCtr, "Units", sTmp, False)

                        sTmp = GetString(sSection, "DispNum")
                        SaveDBValue(iUnit, iCtr, "Dispnum", sTmp, False)

                        sTmp = GetString(sSection, "mAmp0To20")
                        SaveDBValue(iUnit, iCtr, "mAmp0To20", sTmp, False)

                        sTmp = GetString(sSection, "CalFlowRate")
                        ' CalFlowRate and TotalFlowRate are written as "0" regardless of the
                        ' values read from the file.
                        SaveDBValue(iUnit, iCtr, "CalFlowRate", "0", False)

                        sTmp = GetString(sSection, "TotalFlowRate")
                        SaveDBValue(iUnit, iCtr, "TotalFlowRate", "0", False)

                        sTmp = GetString(sSection, "Active")
                        ' Active is saved as read, so text such as "01" that passed the CInt check
                        ' is stored unchanged.
                        SaveDBValue(iUnit, iCtr, "Active", sTmp, False)

                        sTmp = GetString(sSection, "AgitBoostStart")
                        SaveDBValue(iUnit, iCtr, "AgitBoostStart", sTmp, False)

                        sTmp = GetString(sSection, "AgitBoostInc")
                        SaveDBValue(iUnit, iCtr, "AgitBoostInc", sTmp, False)

                        sTmp = GetString(sSection, "OnModeScale")
                        SaveDBValue(iUnit, iCtr, "OnModeScale", sTmp, False)

                        ' This is the second progress step for an active loop; inactive loops step
                        ' the bar only once.
                        Prog.PerformStep()

                        sTmp = GetString(sSection, "ABSLow")
                        ' Absolute alarm limits use the same fallback as the setpoint limits: 0
                        ' for the low limit and 1200 for the high limit when the value is not
                        ' numeric.
                        If IsNumeric(sTmp) Then
                            ChangeAlarmABSLowLimit(iUnit, iCtr, CSng(sTmp))
                        Else
                            ChangeAlarmABSLowLimit(iUnit, iCtr, 0)
                        End If

                        sTmp = GetString(sSection, "ABSHigh")
                        If IsNumeric(sTmp) Then
                            ChangeAlarmABSHighLimit(iUnit, iCtr, CSng(sTmp))
                        Else
                            ChangeAlarmABSHighLimit(iUnit, iCtr, 1200)
                        End If

                        sTmp = GetString(sSection, "ABSEnable")
                        SaveDBValue(iUnit, iCtr, "ABSEnable", sTmp, False)

                        sTmp = GetString(sSection, "ABSAudible")
                        SaveDBValue(iUnit, iCtr, "ABSAudible", sTmp, False)

                        sTmp = GetString(sSection, "DEVLow")
                        SaveDBValue(iUnit, iCtr, "DEVLow", sTmp, False)

                        sTmp = GetString(sSection, "DEVHigh")
                        SaveDBValue(iUnit, iCtr, "DEVHigh", sTmp, False)

                        sTmp = GetString(sSection, "DEVEnable")
                        SaveDBValue(iUnit, iCtr, "DEVEnable", sTmp, False)

                        sTmp = GetString(sSection, "DEVAudible")
                        SaveDBValue(iUnit, iCtr, "DEVAudible", sTmp, False)

                        sTmp = GetString(sSection, "ShutDown")
                        SaveDBValue(iUnit, iCtr, "ShutDown", sTmp, False)

                        ' the trending stuff
                        sLines = New String(5) {}
                        sLines(0) = "TrendPosition"
                        sLines(1) = "TrendColor"
                        sLines(2) = "TrendHigh"
                        sLines(3) = "TrendLow"
                        sLines(4) = "TrendSampleRate"

                        sTmp = GetString(sSection, sLines(0))
                        SaveDBValue(iUnit, iCtr, sLines(0), sTmp, False)

                        sTmp = GetString(sSection, sLines(1))
                        SaveDBValue(iUnit, iCtr, sLines(1), sTmp, False)

                        sTmp = GetString(sSection, sLines(2))
                        SaveDBValue(iUnit, iCtr, sLines(2), sTmp, False)

                        sTmp = GetString(sSection, sLines(3))
                        SaveDBValue(iUnit, iCtr, sLines(3), sTmp, False)

                        sTmp = GetString(sSection, sLines(4))
                        ' The last write for an active loop passes True as the final argument, as
                        ' does the single write for an inactive loop; every other write passes
                        ' False.
                        SaveDBValue(iUnit, iCtr, sLines(4), sTmp, True)
                    Else
                        ' For an inactive loop this branch writes only Active as "0"; no other key
                        ' of that section is read or saved.
                        SaveDBValue(iUnit, iCtr, "Active", "0", True)
                    End If

                Next iCtr

            Catch ex As Exception
                ' Load errors, such as failed CInt conversions or a negative Mid length, are shown
                ' and, when EvLogger exists, logged. Execution then continues to the cleanup
                ' below, so alarms are cleared even after a partial load.
                MsgBox(ex.Message, vbCritical, "ERROR - LoadConfigFile")
                If Not EvLogger Is Nothing Then
                    EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_TO_FILE, ex.Message & ex.StackTrace)
                End If
            End Try

            '*************************************************
            ' clean it up
            MainForm.ChangeErrorMsg(" ")
            ' Reached after normal completion or a caught load error, but not after any of the
            ' early Exit Sub returns.
            ClearActiveAlarms(iUnit)

        Catch ex2 As Exception
            MsgBox(ex2.Message & vbCrLf & vbCrLf & ex2.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-LoadConfigFile2")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_TO_FILE, ex2.Message & ex2.StackTrace)
            End If
        Finally

        End Try
    End Sub
End Module
End Namespace
