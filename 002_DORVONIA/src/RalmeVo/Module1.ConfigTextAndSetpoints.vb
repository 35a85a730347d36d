' Serialises one unit's settings and all 32 of its loops into INI-style key=value text, reads
' single values back out of text in that layout, and pushes set point, control mode, pump
' assignment and loop name changes to the loop objects and the database. It works on shared
' module-level state: UnitIni and MainIni for unit-wide values, goLoops(unit, loop) for per-loop
' settings, gAlmShut for shutdown flags, gobjLogger.TrendSettings for trend slots, and bHasHdw,
' which decides whether loop objects are touched at all. SaveConfigFile builds the whole text in
' memory and hands it to WriteTextFile in one call. GetString expects the CRLF line ends that
' SaveConfigFile writes. Every method catches its own exceptions, shows a message box and logs to
' EvLogger when one is set.
Option Strict Off
Option Explicit On

Imports B310CTRL
Imports System.IO
Imports Microsoft.Win32


Namespace RalmeVo
    Module Module1

        ''' <summary>
        ''' Windows token access right with value 0x20 (32).
        ''' </summary>
        Public Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20

        ''' <summary>
        ''' iUnit indexes UnitIni and is the first index into goLoops and gAlmShut, so the unit must
        ''' have loops 0 to 31 set up. PrgBar is stepped once per loop, so it must be a live
        ''' control.
        ''' </summary>
        Public Sub SaveConfigFile(ByVal sFile As String, ByVal iUnit As Integer, ByVal PrgBar As System.Windows.Forms.ProgressBar)
            Try
                '** Check to see if the file already exists
                If Dir(sFile) <> "" Then
                    MsgBox("File Already Exists!!!" & vbCrLf, MsgBoxStyle.Critical, "ERROR:Saving Configuration File")

                End If
            Catch Excep As Exception
                ' Logged only, so the second block below still runs its own check.
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, Excep.Message & Excep.StackTrace)

            End Try


            Try
                Dim i As Integer = 0
                Dim ctlName As String = ""
                Dim rec(31) As String
                Dim jrec() As String
                Dim UnitNumber As Integer = iUnit

                '** Check to see if the file already exists
                If Dir(sFile) = "" Then
                Else
                    ' This check is the one that stops the save, so an existing file is never
                    ' overwritten and nothing is written.
                    MsgBox("Filename Already Exists!!!", MsgBoxStyle.Critical, "ERROR-Saving File")
                    Exit Sub
                End If

                ' Layout: a [QUAVOVEX] line, a [Unit] section with five keys, 32 loop sections,
                ' then [END].
                ctlName = "[QUAVOVEX]" & vbCrLf

                ctlName = ctlName & "[Unit]" & vbCrLf

                ctlName = ctlName & "UnitName=" & UnitIni(iUnit).UnitName & vbCrLf
                ctlName = ctlName & "UnitType=" & UnitIni(iUnit).UnitType & vbCrLf
                ctlName = ctlName & "ControlMode=" & UnitIni(iUnit).ControlMode & vbCrLf

                ctlName = ctlName & "Language=" & MainIni.Language & vbCrLf
                ctlName = ctlName & "SampleTime=" & MainIni.SampleTime & vbCrLf

                ' There is one PerformStep per loop, and the step size is whatever the caller set.
                ' The bar is forced to 100 just before the write and reset to 0 after it.
                PrgBar.Value = 0
                i = 0
                Do Until i > 31
                    PrgBar.PerformStep()
                    ReDim jrec(31)
                    ' Loop numbers in headers are one-based and padded to two digits. For example,
                    ' i = 8 gives [Loop09] and i = 9 gives [Loop10].
                    If i > 8 Then
                        rec(i) = "[Loop" & i + 1 & "]" & vbCrLf
                    Else
                        rec(i) = "[Loop0" & i + 1 & "]" & vbCrLf
                    End If
                    rec(i) = rec(i) & "LoopName=" & goLoops(UnitNumber, i).LpName & vbCrLf
                    rec(i) = rec(i) & "Setpoint=" & goLoops(UnitNumber, i).SetPoint & vbCrLf

                    rec(i) = rec(i) & "Units=" & goLoops(UnitNumber, i).Units & vbCrLf
                    rec(i) = rec(i) & "DispNum=" & goLoops(UnitNumber, i).DisplayNumber & vbCrLf

                    ' Boolean settings are written as 1 or 0, not True or False.
                    If goLoops(UnitNumber, i).Active = True Then
                        rec(i) = rec(i) & "Active=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "Active=0" & vbCrLf
                    End If

                    rec(i) = rec(i) & "AuxOutAction=" & goLoops(UnitNumber, i).AuxOutAction & vbCrLf
                    rec(i) = rec(i) & "AuxOutputDevice=" & goLoops(UnitNumber, i).AuxOutputDevice & vbCrLf
                    rec(i) = rec(i) & "AuxOutputModule=" & goLoops(UnitNumber, i).AuxOutputModule & vbCrLf
                    rec(i) = rec(i) & "AuxOutType=" & goLoops(UnitNumber, i).AuxOutType & vbCrLf

                    rec(i) = rec(i) & "CalFlowRate=" & goLoops(UnitNumber, i).PumpCalFlowRate & vbCrLf
                    rec(i) = rec(i) & "CalSpanGain=" & goLoops(UnitNumber, i).CalSpanGain & vbCrLf
                    rec(i) = rec(i) & "CascadeFrom=" & goLoops(UnitNumber, i).CascadeFrom & vbCrLf
                    If goLoops(UnitNumber, i).CascadeEnable = True Then
                        rec(i) = rec(i) & "CascadeEnable=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "CascadeEnable=0" & vbCrLf
                    End If
                    rec(i) = rec(i) & "CascadeGain=" & goLoops(UnitNumber, i).CascadeGain & vbCrLf

                    If goLoops(UnitNumber, i).CascLinear = True Then
                        rec(i) = rec(i) & "CascadeLinear=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "CascadeLinear=0" & vbCrLf
                    End If

                    rec(i) = rec(i) & "CascadeHiLim=" & goLoops(UnitNumber, i).CascadeHiLim & vbCrLf
                    rec(i) = rec(i) & "CascadeLoLim=" & goLoops(UnitNumber, i).CascadeLoLim & vbCrLf
                    rec(i) = rec(i) & "CascadeOffset=" & goLoops(UnitNumber, i).CascadeOffset & vbCrLf

                    rec(i) = rec(i) & "ControlMode=" & goLoops(UnitNumber, i).ControlMode & vbCrLf
                    rec(i) = rec(i) & "DeadBand=" & goLoops(UnitNumber, i).DeadBand & vbCrLf
                    rec(i) = rec(i) & "DecimalPlaces=" & goLoops(UnitNumber, i).DecimalPlaces & vbCrLf
                    rec(i) = rec(i) & "DispHighLimit=" & goLoops(UnitNumber, i).DisplayHighLimit & vbCrLf
                    rec(i) = rec(i) & "DispLowLimit=" & goLoops(UnitNumber, i).DisplayLowLimit & vbCrLf
                    rec(i) = rec(i) & "DGain=" & goLoops(UnitNumber, i).DGain & vbCrLf
                    If goLoops(UnitNumber, i).EnableCalibration = True Then
                        rec(i) = rec(i) & "EnableCalibration=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "EnableCalibration=0" & vbCrLf
                    End If
                    rec(i) = rec(i) & "IGain=" & goLoops(UnitNumber, i).IGain & vbCrLf
                    rec(i) = rec(i) & "InputDevice=" & goLoops(UnitNumber, i).InputDevice & vbCrLf
                    rec(i) = rec(i) & "InputModule=" & goLoops(UnitNumber, i).InputModule & vbCrLf
                    rec(i) = rec(i) & "InputOffset=" & goLoops(UnitNumber, i).InputOffset & vbCrLf
                    rec(i) = rec(i) & "InputType=" & goLoops(UnitNumber, i).InputType & vbCrLf
                    rec(i) = rec(i) & "LoopType=" & goLoops(UnitNumber, i).LoopType & vbCrLf
                    If goLoops(UnitNumber, i).mAmp0To20 = True Then
                        rec(i) = rec(i) & "mAmp0To20=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "mAmp0To20=0" & vbCrLf
                    End If


                    rec(i) = rec(i) & "NormConst=" & goLoops(UnitNumber, i).NormConst & vbCrLf

                    rec(i) = rec(i) & "OutputAction=" & goLoops(UnitNumber, i).OutputAction & vbCrLf
                    rec(i) = rec(i) & "OutputADevice=" & goLoops(UnitNumber, i).OutputADevice & vbCrLf
                    rec(i) = rec(i) & "OutputBDevice=" & goLoops(UnitNumber, i).OutputBDevice & vbCrLf
                    rec(i) = rec(i) & "OutputModuleA=" & goLoops(UnitNumber, i).OutputModuleA & vbCrLf
                    rec(i) = rec(i) & "OutputModuleB=" & goLoops(UnitNumber, i).OutputModuleB & vbCrLf
                    rec(i) = rec(i) & "OutputMult=" & goLoops(UnitNumber, i).OutputMult & vbCrLf
                    rec(i) = rec(i) & "OutputTypeA=" & goLoops(UnitNumber, i).OutputTypeA & vbCrLf
                    rec(i) = rec(i) & "OutputTypeB=" & goLoops(UnitNumber, i).OutputTypeB & vbCrLf

                    ' OutputPercent and RawInput are always written as 0, not taken from the loop
                    ' object.
                    rec(i) = rec(i) & "OutputPercent=" & 0 & vbCrLf


                    rec(i) = rec(i) & "PGain=" & goLoops(UnitNumber, i).PGain & vbCrLf
                    If goLoops(UnitNumber, i).Primary = True Then
                        ' The key for the Primary flag is written as Primary1.
                        rec(i) = rec(i) & "Primary1=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "Primary1=0" & vbCrLf
                    End If

                    rec(i) = rec(i) & "PumpAsgn=" & goLoops(UnitNumber, i).PumpAssign & vbCrLf

                    rec(i) = rec(i) & "PWMPeriod=" & goLoops(UnitNumber, i).PWMPeriod & vbCrLf
                    rec(i) = rec(i) & "RawInput=" & 0 & vbCrLf
                    rec(i) = rec(i) & "Sensitivity=" & goLoops(UnitNumber, i).Sensitivity & vbCrLf
                    rec(i) = rec(i) & "SetptHighLimit=" & goLoops(UnitNumber, i).SPHighLimit & vbCrLf
                    rec(i) = rec(i) & "SetptLowLimit=" & goLoops(UnitNumber, i).SPLowLimit & vbCrLf
                    rec(i) = rec(i) & "TotalFlowRate=" & goLoops(UnitNumber, i).PumpTotalFlowRate & vbCrLf
                    rec(i) = rec(i) & "ZeroStandard=" & goLoops(UnitNumber, i).ZeroStandard & vbCrLf


                    rec(i) = rec(i) & "ABSLow=" & goLoops(UnitNumber, i).ABSLowLimit & vbCrLf
                    rec(i) = rec(i) & "ABSHigh=" & goLoops(UnitNumber, i).ABSHighLimit & vbCrLf
                    If goLoops(UnitNumber, i).ABSEnable = True Then
                        rec(i) = rec(i) & "ABSEnable=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "ABSEnable=0" & vbCrLf
                    End If
                    If goLoops(UnitNumber, i).ABSAudible = True Then
                        rec(i) = rec(i) & "ABSAudible=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "ABSAudible=0" & vbCrLf
                    End If
                    rec(i) = rec(i) & "DEVLow=" & goLoops(UnitNumber, i).DEVLowLimit & vbCrLf
                    rec(i) = rec(i) & "DEVHigh=" & goLoops(UnitNumber, i).DEVHighLimit & vbCrLf
                    If goLoops(UnitNumber, i).DEVEnable = True Then
                        rec(i) = rec(i) & "DEVEnable=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "DEVEnable=0" & vbCrLf
                    End If
                    If goLoops(UnitNumber, i).DEVAudible = True Then
                        rec(i) = rec(i) & "DEVAudible=1" & vbCrLf
                    Else
                        rec(i) = rec(i) & "DEVAudible=0" & vbCrLf
                    End If

                    ' The shutdown value comes from gAlmShut, not from the loop object.
                    rec(i) = rec(i) & "ShutDown=" & gAlmShut(UnitNumber, i) & vbCrLf

                    Dim stra(5) As String
                    Dim strb(5) As String



                    stra(0) = "TrendPosition="
                    stra(1) = "TrendColor="
                    stra(2) = "TrendHigh="
                    stra(3) = "TrendLow="
                    stra(4) = "TrendSampleRate="

                    ' These defaults are written for a loop that no trend slot selects.
                    strb(0) = "255" '' position
                    strb(1) = "255"  '' color
                    strb(2) = "100"    '' high alm
                    strb(3) = "0"       '' low alm
                    strb(4) = "30"      '' sample rate

                    Dim j As Integer = 0
                    ' The eight trend slots are scanned for one that selects loop i. If several
                    ' slots select it, the last matching slot wins, and its index j becomes
                    ' TrendPosition.
                    For j = 0 To 7
                        If gobjLogger.TrendSettings.SelectedLoopNumber(UnitNumber, j) = i Then
                            strb(0) = j
                            ' The colour is saved through its known-colour value, not as RGB.
                            strb(1) = gobjLogger.TrendSettings.DisplayColor(UnitNumber, j).ToKnownColor
                            strb(2) = gobjLogger.TrendSettings.DisplayHigh(UnitNumber, j)
                            strb(3) = gobjLogger.TrendSettings.DisplayLow(UnitNumber, j)
                            strb(4) = gobjLogger.TrendSettings.SampleRate(UnitNumber, j)
                        End If
                    Next

                    rec(i) = rec(i) & stra(0) & strb(0) & vbCrLf
                    rec(i) = rec(i) & stra(1) & strb(1) & vbCrLf
                    rec(i) = rec(i) & stra(2) & strb(2) & vbCrLf
                    rec(i) = rec(i) & stra(3) & strb(3) & vbCrLf
                    rec(i) = rec(i) & stra(4) & strb(4) & vbCrLf

                    i = i + 1
                Loop

                ' Loop records follow the unit section in loop order 0 to 31.
                i = 0
                Do Until i > 31
                    ctlName = ctlName & rec(i)
                    i = i + 1
                Loop

                ctlName = ctlName & "[END]" & vbCrLf

                PrgBar.Value = 100

                ' Flush is True, so the text is flushed and FlushFileToDisk is called after the
                ' writer closes.
                WriteTextFile(sFile, ctlName, True)

                PrgBar.Value = 0


            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveConfigFile")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Scans key=value text line by line for the first key equal to sLabel and returns the text
        ''' after its "=" up to the next carriage return. Keys repeat across sections (ControlMode
        ''' is under [Unit] and every loop), so on a whole file the [Unit] one is found first. It
        ''' returns "" for empty input, and either "" or "No match" when the key is absent.
        ''' </summary>
        Public Function GetString(ByVal sStream As String, ByVal sLabel As String) As String
            Dim Location As Integer
            Dim EQPos As Integer
            Dim i As Integer
            Dim sTemp As String
            Dim TStream As String
            Dim sEq As String

            GetString = ""
            sTemp = ""
            TStream = ""
            sEq = "="

            i = 1
            Location = 0
            EQPos = 0

            Try


                TStream = sStream
                Do
                    ' This skips line breaks, tabs and Chr(20) characters before a key. Because
                    ' the loop stops one character short of the end, a lone final character is
                    ' never examined.
                    While i < Len(TStream) AndAlso (Mid(TStream, i, 1) = vbCr Or Mid(TStream, i, 1) = vbLf Or Mid(TStream, i, 1) = vbTab Or Mid(TStream, i, 1) = Chr(20))
                        i = i + 1
                    End While
                    ' Empty or all-whitespace input ends here with sTemp still "".
                    If i >= Len(TStream) Then Exit Do

                    EQPos = InStr(i, TStream, sEq)
                    ' If no "=" is found on the first pass, "" is returned. After a non-matching
                    ' key, sTemp already holds "No match".
                    If EQPos = 0 Then
                        Exit Do
                    Else
                        ' The key is the text from the last line break before the next "=" up to
                        ' that "=", so a key that follows a header line is also compared.
                        sTemp = Mid$(TStream, i, EQPos - i)
                        If InStr(sTemp, vbLf) > 0 Then sTemp = Mid$(sTemp, InStrRev(sTemp, vbLf) + 1)
                        ' The comparison is exact and case-sensitive, and spaces around the key
                        ' are not trimmed.
                        If sTemp = sLabel Then
                            i = EQPos + 1
                            ' The value runs to the next carriage return, so the matching line
                            ' needs one after it. A value may contain "=", and an empty value
                            ' returns "".
                            EQPos = InStr(i, TStream, vbCr)
                            sTemp = Mid$(TStream, i, EQPos - i)
                            Exit Do
                        Else
                            ' The non-empty sentinel keeps the Loop While condition true so the
                            ' scan continues.
                            sTemp = "No match"
                            i = EQPos
                            ' The search starts after this "=", so the rest of the line, including
                            ' any further "=" in its value, is skipped.
                            Location = InStr(i + 1, TStream, vbCr)
                            If Location = 0 Then
                                Exit Do
                            Else
                                ' Adding 2 steps over the CR LF pair. For "UnitName=A" + CRLF +
                                ' "UnitType=3" + CRLF with label UnitType: the first "=" is at 9,
                                ' the CR is at 11, i becomes 13, and the match then returns "3".
                                i = Location + 2
                            End If
                        End If
                    End If
                Loop While sTemp <> ""

            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetString")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try

            ' On an exception the value built so far is returned after the message and log.
            Return sTemp
        End Function


        ''' <summary>
        ''' Reads the whole file as one string, or returns "" when opening or reading fails.
        ''' </summary>
        Function ReadTextFile(ByVal sPath As String) As String

            Dim str As String = ""
            Try
                Dim objReader As New StreamReader(sPath)
                str = objReader.ReadToEnd()
                objReader.Close()

            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ReadTextFile")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally
            End Try

            Return str
        End Function


        ''' <summary>
        ''' The StreamWriter(path) constructor creates the file or replaces its contents. Flush
        ''' controls both the explicit flush and the FlushFileToDisk call.
        ''' </summary>
        Sub WriteTextFile(ByVal sPath As String, ByVal sValue As String, ByVal Flush As Boolean)
            Try
                Dim fs As New StreamWriter(sPath)
                fs.Write(sValue)
                If Flush = True Then
                    fs.Flush()
                End If
                fs.Close()
                If Flush = True Then
                    ' This runs only after Close, so the file already holds the complete text when
                    ' it is called.
                    FlushFileToDisk(sPath)
                End If


            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-WriteTextFile")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally
            End Try


        End Sub

        '************ New Subs


        Public Sub ChangePumpSetPoint(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)
            Try
                ' Pump set points go through the same path as any loop set point.
                Call ChangeSetPoint(iUnit, iLoop, fValue)
            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpSetPoint")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try
        End Sub
        Public Sub ChangePumpLoopName(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String)
            Try
                ' The True argument is passed on to ChangeLoopName unchanged.
                Call ChangeLoopName(iUnit, iLoop, sValue, True)
            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpSetPoint")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try
        End Sub
        Public Sub ChangePumpAsgn(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
            ' This database key is the same string SaveConfigFile uses for this setting in the
            ' file.
            Dim sCntrlMethod As String = "PumpAsgn"
            Try
                ' Without hardware only the database changes, and the loop object keeps its old
                ' value.
                If bHasHdw = True Then
                    goLoops(iUnit, iLoop).PumpAssign = iValue

                End If
                ' The value is saved whether or not hardware is present.
                SaveDBValue(iUnit, iLoop, sCntrlMethod, iValue, True)
            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpAsgn")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try
        End Sub
        ''' <summary>
        ''' With hardware, the value saved is the set point read back from the loop object after
        ''' assignment, not fValue itself. Without hardware, fValue is saved.
        ''' </summary>
        Public Sub ChangeSetPoint(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal fValue As Double)

            Dim fNewSetpoint As Double = fValue

            Dim sCntrlMethod As String = "Setpoint"
            Try
                If bHasHdw = True Then
                    ' Reading back after the assignment means the saved value is whatever the loop
                    ' object holds once it accepts fValue.
                    goLoops(iUnit, iLoop).SetPoint = fValue
                    fNewSetpoint = goLoops(iUnit, iLoop).SetPoint
                End If
                SaveDBValue(iUnit, iLoop, sCntrlMethod, fNewSetpoint, True)
            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgSetPoint")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try
        End Sub
        Public Sub ChangePumpControlMode(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)

            Try
                ' Pump control mode changes use the same path as any loop.
                Call ChangeControlMode(iUnit, iLoop, iValue)
            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgPumpControlMode")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try
        End Sub
        Public Sub ChangeControlMode(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iValue As Integer)
            Try
                '***** Database Update

                Dim sCntrlMethod As String = "ControlMode"

                ' As in ChangePumpAsgn, the loop object is updated only when hardware is present,
                ' while the database write below always runs.
                If bHasHdw = True Then
                    goLoops(iUnit, iLoop).ControlMode = iValue

                End If
                SaveDBValue(iUnit, iLoop, sCntrlMethod, iValue, True)

            Catch excep As Exception
                MsgBox(excep.Message & vbCrLf & vbCrLf & excep.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgControlMode")
                If EvLogger Is Nothing = False Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.Both, excep.Message & excep.StackTrace)

            Finally

            End Try

        End Sub

    End Module

End Namespace
