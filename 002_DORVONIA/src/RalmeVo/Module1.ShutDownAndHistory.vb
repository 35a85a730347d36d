' Maintains the per-unit alarm files and loop shutdowns for units 0 to 3, choosing each unit's
' file from the matching Globals path. Alarm records are pipe-separated lines. GetNewHisAlarmIndex
' finds the next history index, AddHISData appends a line, RemoveHisRecord rewrites a history file
' without one index, and MoveCurrentToHistory moves current alarms of one index into history while
' updating the shared gAlmActive states and module-ack flags. Shutdown handling reads the gAlmShut
' lists of loop numbers: BuildShutDnMask must fill gShutMask before ProcessShutDn uses it to
' switch a loop to mode 0 and later restore the mode saved in gAlmResumeMode, while AlmShutDown
' switches listed loops off directly. Every method except ProcessShutDn and isProcessRunning
' catches its own errors, shows a message box and logs through EvLogger instead of passing the
' exception on.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports B310CTRL
Imports System.Management
Imports CGDispCTRL
Imports System.Runtime.InteropServices
Namespace RalmeVo
Partial Module Module1

#Region "Shut Down Functions and  modules"

    ''' <summary>
    ''' Returns one more than the largest idx among the file's record lines, so an empty file, or
    ''' one whose records all have idx 0 or less, gives 1.
    ''' </summary>
    Public Function GetNewHisAlarmIndex(ByVal sfile As String) As Integer
        Dim sreader As StreamReader = Nothing
        Try

            Dim ssTemp As String
            Dim iAIdx, iCount As Integer
            Dim oAlarmStruct As AlarmStruct
            iAIdx = 0
            iCount = 0
            sreader = New StreamReader(sfile)
            ssTemp = sreader.ReadLine

            ' ReadLine returns Nothing at end of file, which VB compares equal to "", so reading
            ' stops at the end or at the first blank line, and records after a blank line are not
            ' counted. Lines starting with "[" are skipped.
            Do Until ssTemp = ""
                Dim sTemp As String
                sTemp = Mid(ssTemp, 1, 1)
                If sTemp = "[" Then
                    ssTemp = sreader.ReadLine()
                    Continue Do
                End If
                oAlarmStruct = New AlarmStruct
                oAlarmStruct = Module1.AlarmStringToStruct(ssTemp)
                ' For records with idx 3, 7 and 5, iCount ends at 7 and the function returns 8.
                If oAlarmStruct.idx > iCount Then iCount = oAlarmStruct.idx
                ssTemp = sreader.ReadLine
            Loop
            sreader.Close()
            iAIdx = iCount + 1
            Return iAIdx

        Catch ex As Exception

            ' After reporting the error the function falls off its end and so returns 0, the
            ' Integer default.
            If sreader IsNot Nothing Then sreader.Close()
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetNewHisAlarmIndex")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)

        End Try
    End Function
    ''' <summary>
    ''' Rewrites the unit's history file with every record except those whose idx equals idx, so
    ''' duplicate indexes are all removed. The records are renumbered nowhere, so gaps stay.
    ''' </summary>
    Public Sub RemoveHisRecord(ByVal iUnit As Integer, ByVal idx As Integer)
        Dim imax As Integer
        Dim sFilename As String = ""
        imax = 0

        Dim stmpFilename As String
        Dim msFile As String = ""
        Dim sreader As StreamReader = Nothing

        Try
            Select Case iUnit
                Case 0
                    sFilename = Globals.gsAlmHisFile00
                Case 1
                    sFilename = Globals.gsAlmHisFile01
                Case 2
                    sFilename = Globals.gsAlmHisFile02
                Case 3
                    sFilename = Globals.gsAlmHisFile03
                Case Else
                    ' For any other unit sFilename stays "", and the Mid and file calls below
                    ' raise into the Catch.
                    VB.MsgBox("Invalid Unit Number !!!" & ControlChars.CrLf & ControlChars.CrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            End Select
            ' Drops the last three characters and adds "tmp", so "Alarm.dat" gives "Alarm.tmp".
            ' The copy is taken before the original is rewritten.
            stmpFilename = Mid(sFilename, 1, Len(sFilename) - 3)
            stmpFilename = stmpFilename & "tmp"
            FileCopy(sFilename, stmpFilename)
            sreader = New StreamReader(sFilename)
            Dim oalm() As AlarmStruct
            Dim i As Integer
            Dim ssTemp As String
            ' Slot 0 is never filled and the last slot is always an empty spare: each kept record
            ' goes into the current top slot and the array then grows by one.
            ReDim oalm(1)
            ssTemp = sreader.ReadLine()
            Do Until ssTemp = ""
                Dim sTemp As String
                sTemp = Mid(ssTemp, 1, 1)
                If sTemp = "[" Then
                    ssTemp = sreader.ReadLine()
                    Continue Do
                End If

                Dim oAlarmStruct As AlarmStruct
                oAlarmStruct = New AlarmStruct
                oAlarmStruct = AlarmStringToStruct(ssTemp)
                If idx <> oAlarmStruct.idx Then
                    oalm(UBound(oalm)) = oAlarmStruct
                    ReDim Preserve oalm(UBound(oalm) + 1)
                End If
                ssTemp = sreader.ReadLine
            Loop
            sreader.Close()
            ' With three kept records they sit in slots 1 to 3, UBound is 4 and imax is 3; with
            ' none kept imax is 0, the loop is skipped and the file is written empty.
            imax = UBound(oalm) - 1
            For i = 1 To imax
                Dim sTemp As String = ""
                sTemp = AlarmStructToString(oalm(i))

                msFile = msFile & sTemp & ControlChars.CrLf
            Next
            ' Only kept records read before the first blank line are written back; lines starting
            ' with "[" are not copied into msFile.
            WriteTextFile(sFilename, msFile, True)


        Catch ex As Exception
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-RemoveHisRecord")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)


        Finally
            If sreader IsNot Nothing Then sreader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Builds idx|Lpnum|LpName|TimeOfAlarm|Status|Description|TimeOfAck| with a trailing separator.
    ''' The field order sets the layout of every record line that RemoveHisRecord and
    ''' MoveCurrentToHistory write.
    ''' </summary>
    Public Function AlarmStructToString(ByVal oStruct As AlarmStruct) As String
        Try
            Dim sTemp As String = ""
            Dim sSep As String = "|"
            Dim stmp2 As String = ""
            stmp2 = oStruct.idx & sSep
            stmp2 = stmp2 & oStruct.Lpnum & sSep
            stmp2 = stmp2 & oStruct.LpName & sSep
            stmp2 = stmp2 & oStruct.TimeOfAlarm & sSep
            stmp2 = stmp2 & oStruct.Status & sSep
            stmp2 = stmp2 & oStruct.Description & sSep
            stmp2 = stmp2 & oStruct.TimeOfAck & sSep
            sTemp = stmp2
            Return sTemp
        Catch ex As Exception
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-AlarmStructToString")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)
            ' A failure yields "", which callers in this file would still write as a blank line.
            Return ""
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Appends sTemp as one line to the unit's history file; the StreamWriter in append mode
    ''' creates the file if it does not yet exist.
    ''' </summary>
    Public Sub AddHISData(ByVal iunit As Integer, ByVal sTemp As String)
        Dim sFilename As String = ""
        Try
            Select Case iunit
                Case 0
                    sFilename = Globals.gsAlmHisFile00
                Case 1
                    sFilename = Globals.gsAlmHisFile01
                Case 2
                    sFilename = Globals.gsAlmHisFile02
                Case 3
                    sFilename = Globals.gsAlmHisFile03
                Case Else
                    VB.MsgBox("Invalid Unit Number !!!" & ControlChars.CrLf & ControlChars.CrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            End Select
            ' For an invalid unit sFilename is "", so creating the writer throws and the Catch
            ' reports it.
            Dim fileout As StreamWriter = New StreamWriter(sFilename, True)
            fileout.WriteLine(sTemp)
            fileout.Close()
        Catch ex As Exception
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-AddHISData")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Moves every current alarm of the unit whose idx matches into the history file with a new
    ''' index and the present time as TimeOfAck, then rewrites the current file with only the
    ''' records that did not match.
    ''' </summary>
    Public Sub MoveCurrentToHistory(ByVal iunit As Integer, ByVal idx As Integer)
        Dim ssCur As String
        Try
            Dim ssOld As String
            Dim lpnum, k, ibytes, imax As Integer
            Dim sAlarm As String
            Dim sFilename As String
            Dim oStruct(), aryNew() As AlarmStruct
            Dim oidx As Integer
            Dim dt As Date
            ReDim aryNew(0)
            ReDim oStruct(0)

            ssOld = ""
            sFilename = ""
            imax = 0
            ibytes = 0
            Select Case iunit
                Case 0
                    sFilename = Globals.gsAlmFile00
                Case 1
                    sFilename = Globals.gsAlmFile01
                Case 2
                    sFilename = Globals.gsAlmFile02
                Case 3
                    sFilename = Globals.gsAlmFile03
                Case Else
                    VB.MsgBox("Invalid Unit Number !!!" & ControlChars.CrLf & ControlChars.CrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            End Select

            ' Entries 0 to imax-1 of oStruct are taken as the loaded current alarms. Choose below
            ' is one-based, so unit 0 selects the first history path.
            imax = GetFileCurAlarms(iunit, 200, oStruct)
            For ibytes = 0 To imax - 1
                If oStruct(ibytes).idx = idx Then
                    ' Each matching record gets an index one past the highest in the unit's
                    ' history, read again after every append, so several matches get increasing
                    ' indexes.
                    oidx = GetNewHisAlarmIndex(Choose(iunit + 1, Globals.gsAlmHisFile00, Globals.gsAlmHisFile01, Globals.gsAlmHisFile02, Globals.gsAlmHisFile03))
                    oStruct(ibytes).idx = oidx
                    dt = Now
                    ' The invariant culture keeps the month name in English whatever the machine's
                    ' locale, with three spaces between date and time.
                    oStruct(ibytes).TimeOfAck = dt.ToString("dd MMM yyyy   HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    ssCur = AlarmStructToString(oStruct(ibytes))
                    AddHISData(iunit, ssCur)
                    sAlarm = oStruct(ibytes).Description
                    lpnum = oStruct(ibytes).Lpnum
                    'if channel alarm  set the appropriate gAlmActive(iunit, lpnum).state(value) else if module alarm set the gHdwModuleAlarm(iunit,imod)
                    If lpnum < 32 Then
                        If sAlarm = RM.Rs("AAH") Then
                            ' The same rule is used for each alarm kind below: a state of 16 or
                            ' more becomes 48, anything lower becomes 0, so 20 gives 48 and 3
                            ' gives 0. A description matching none of the strings leaves all
                            ' states unchanged.
                            If gAlmActive(iunit, lpnum).ABHiState >= 16 Then
                                gAlmActive(iunit, lpnum).ABHiState = 48
                            Else
                                gAlmActive(iunit, lpnum).ABHiState = 0
                            End If
                        ElseIf sAlarm = RM.Rs("AAL") Then
                            If gAlmActive(iunit, lpnum).ABLoState >= 16 Then
                                gAlmActive(iunit, lpnum).ABLoState = 48

                            Else
                                gAlmActive(iunit, lpnum).ABLoState = 0

                            End If
                        ElseIf sAlarm = RM.Rs("ADH") Then
                            If gAlmActive(iunit, lpnum).DvHiState >= 16 Then
                                gAlmActive(iunit, lpnum).DvHiState = 48
                            Else
                                gAlmActive(iunit, lpnum).DvHiState = 0
                            End If
                        ElseIf sAlarm = RM.Rs("ADL") Then
                            If gAlmActive(iunit, lpnum).DvLoState >= 16 Then
                                gAlmActive(iunit, lpnum).DvLoState = 48
                            Else
                                gAlmActive(iunit, lpnum).DvLoState = 0
                            End If
                        ElseIf sAlarm = RM.Rs("ACM") Then
                            If gAlmActive(iunit, lpnum).CommState >= 16 Then
                                gAlmActive(iunit, lpnum).CommState = 48
                            Else
                                gAlmActive(iunit, lpnum).CommState = 0
                            End If
                        End If
                    Else
                        ' A record with Lpnum 32 or more sets the ack flag of every currently
                        ' alarmed module 0 to 14 of the unit, not only the one the record came
                        ' from.
                        For k = 0 To 14


                            If gHdwModuleAlarm(iunit, k) = True Then

                                gHdwModuleAlmAck(iunit, k) = True
                            End If
                        Next

                    End If
                Else
                    ' Non-matching records are collected in file order for the rewrite below.
                    Dim sTemp As String
                    sTemp = AlarmStructToString(oStruct(ibytes))
                    ssOld = ssOld & sTemp & ControlChars.CrLf
                End If
            Next
            ' The current file is rewritten even when nothing matched, in which case it keeps the
            ' same records.
            WriteTextFile(sFilename, ssOld, True)
        Catch ex As Exception
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-MoveCurToHis")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Stores sValue unchanged in the "ShutDown" column for the loop; the value is not parsed or
    ''' checked here.
    ''' </summary>
    Public Sub ChangeAlmShutDown(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sValue As String)
        Try
            Dim dbCol As String = "ShutDown"

            Dim sUpdateInEDOnly As Boolean = bHasHdw
            SaveDBValue(iUnit, iLoop, dbCol, sValue, True)
        Catch ex As Exception
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChgLoopUnits")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Parses the gAlmShut list into gShutMask(iUnit, iLoop, n) flags. ProcessShutDn reads the same
    ''' array as gShutMask(unit, channel, loop), so iLoop here acts as the alarm channel and each
    ''' parsed n as a loop that channel shuts down.
    ''' </summary>
    Public Sub BuildShutDnMask(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Try
            Dim sTemp As String
            Dim sSep As String = "|"
            Dim si, [iN] As Integer
            Dim sN As String = ""
            sTemp = gAlmShut(iUnit, iLoop)
            si = 0
            ' All 32 flags are cleared first, so entries removed from the list are dropped and
            ' "255" leaves none set.
            Do
                gShutMask(iUnit, iLoop, si) = False
                si += 1
            Loop Until si >= 32
            If sTemp = "255" Then
                Exit Sub

            End If
            ' Only the first 61 characters are read, and a number counts only when a "|" follows
            ' it: "3|17|" sets flags 3 and 17, while "3|17" sets only 3.
            For si = 0 To 60 Step 1
                Dim s As String = Mid(sTemp, si + 1, 1)
                If s = "" Then
                    Exit Sub
                End If
                If s = sSep Then
                    ' Empty or non-numeric tokens are skipped, so "||" or "x|" set nothing.
                    If IsNumeric(sN) Then
                        [iN] = CInt(sN)
                        gShutMask(iUnit, iLoop, [iN]) = True
                    End If
                    sN = ""
                Else
                    sN = sN & s
                End If
            Next
        Catch ex As Exception
            VB.MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-BuildShutDownMask")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs for an active loop: if any of channels 0 to 31 has an absolute or deviation alarm and a
    ''' mask flag for this loop, the loop is shut down once; when none remain, its saved mode is
    ''' restored.
    ''' </summary>
    Public Sub ProcessShutDn(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim anyChannelAlarmed As Boolean = False
        Dim bAnyAlarm As Boolean
        Dim iCh As Integer


        If Not goLoops(iUnit, iLoop).Active Then Exit Sub

        For iCh = 0 To 31
            ' A channel whose mask flag for this loop is False never causes a shutdown, however
            ' many alarms it has.
            bAnyAlarm = (gAlmActive(iUnit, iCh).ABSHigh Or gAlmActive(iUnit, iCh).ABSLow Or gAlmActive(iUnit, iCh).DEVHigh Or gAlmActive(iUnit, iCh).DEVLow)
            anyChannelAlarmed = anyChannelAlarmed Or (gShutMask(iUnit, iCh, iLoop) And bAnyAlarm)
        Next

        ' gIsShutDown makes each change happen once per transition; without it, a repeated call
        ' during the alarm would save mode 0 as the resume mode and the loop would never come
        ' back.
        If anyChannelAlarmed And (Not gIsShutDown(iUnit, iLoop)) Then

            gIsShutDown(iUnit, iLoop) = True
            gAlmResumeMode(iUnit, iLoop) = goLoops(iUnit, iLoop).ControlMode
            'shutdown loop   : change the control mode to  0
            ChangeControlMode(iUnit, iLoop, 0)
        ElseIf (Not anyChannelAlarmed) And gIsShutDown(iUnit, iLoop) Then

            ' gAlmResumeMode holds the mode that was current when the shutdown began.
            gIsShutDown(iUnit, iLoop) = False
            ChangeControlMode(iUnit, iLoop, gAlmResumeMode(iUnit, iLoop))


        End If


    End Sub

    ''' <summary>
    ''' Switches every loop listed in gAlmShut for this entry to mode 0 at once, saving its previous
    ''' mode in gAlmResumeMode. gIsShutDown is not set, so ProcessShutDn does not restore these
    ''' loops.
    ''' </summary>
    Public Sub AlmShutDown(ByVal iUnit As Integer, ByVal iLoop As Integer)

        Try

            Dim sTemp As String
            Dim sSep As String = "|"
            Dim si As Integer
            Dim sN As String = ""
            sTemp = gAlmShut(iUnit, iLoop)

            If sTemp = "255" Then
                Exit Sub

            End If

            For si = 0 To 60 Step 1
                Dim s As String = Mid(sTemp, si + 1, 1)
                If s = "" Then
                    Exit Sub
                End If
                If s = sSep Then
                    ' Loops that are inactive or already CM_OFF are skipped, which keeps an
                    ' earlier saved mode from being overwritten. Tokens are not checked with
                    ' IsNumeric, so an empty or non-numeric token raises into the Catch and the
                    ' remaining loops are left unchanged.
                    If goLoops(iUnit, CInt(sN)).Active AndAlso goLoops(iUnit, CInt(sN)).ControlMode <> clsB310Loop.ContMode.CM_OFF Then
                        gAlmResumeMode(iUnit, CInt(sN)) = goLoops(iUnit, CInt(sN)).ControlMode
                        ChangeControlMode(iUnit, CInt(sN), 0)
                    End If
                    sN = ""
                Else
                    sN = sN & s
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-AlmShutDown")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Copies the display limits of trend position iPosition into the loop and saves position,
    ''' colour, limits and sample rate to the loop's database columns.
    ''' </summary>
    Public Sub ChangeTrendSettings(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal iPosition As Integer)
        Try

            Dim dbCol(5) As String
            Dim sVal(5) As String

            dbCol(0) = "TrendPosition"
            dbCol(1) = "TrendColor"
            dbCol(2) = "TrendHigh"
            dbCol(3) = "TrendLow"
            dbCol(4) = "TrendSampleRate"

            ' -1 and 255 both store "255" in TrendPosition only; the other columns and the loop's
            ' limits keep their values.
            If iPosition = -1 Or iPosition = 255 Then
                SaveDBValue(iUnit, iLoop, dbCol(0), "255", True)
                Exit Sub

            End If
            goLoops(iUnit, iLoop).TrendHighLimit = gobjLogger.TrendSettings.DisplayHigh(iUnit, iPosition)
            goLoops(iUnit, iLoop).TrendLowLimit = gobjLogger.TrendSettings.DisplayLow(iUnit, iPosition)

            sVal(0) = CStr(iPosition)
            ' The colour is stored as its KnownColor number; a colour that is not a known colour
            ' gives 0.
            sVal(1) = CStr(CInt(gobjLogger.TrendSettings.DisplayColor(iUnit, iPosition).ToKnownColor))
            sVal(2) = CStr(gobjLogger.TrendSettings.DisplayHigh(iUnit, iPosition))
            sVal(3) = CStr(gobjLogger.TrendSettings.DisplayLow(iUnit, iPosition))
            sVal(4) = CStr(gobjLogger.TrendSettings.SampleRate(iUnit, iPosition))
            ' Only the last of the five writes passes True, as the single-column writes elsewhere
            ' in this file do.
            SaveDBValue(iUnit, iLoop, dbCol(0), sVal(0), False)
            SaveDBValue(iUnit, iLoop, dbCol(1), sVal(1), False)
            SaveDBValue(iUnit, iLoop, dbCol(2), sVal(2), False)
            SaveDBValue(iUnit, iLoop, dbCol(3), sVal(3), False)
            SaveDBValue(iUnit, iLoop, dbCol(4), sVal(4), True)
        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChangeTrendSettings")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERROR_, clsQUAVOVEXEventLogger.LogTargets.MBTCP, ex.Message & ex.StackTrace)

        Finally
        End Try

    End Sub

    Public Function isProcessRunning() As Boolean
        Dim _result As Boolean = False

        ' Location is the full path of this assembly's file; only its base name is compared, so
        ' copies started from other folders also count.
        Dim pc As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        Dim pname As String = System.IO.Path.GetFileNameWithoutExtension(pc)
        ' Processes are matched by the program's own executable name without extension, whatever
        ' host (Mono, a test host) runs it. A running program is one of them, so more than one
        ' means another copy of the program is running.
        Dim pgss() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(pname)
        If pgss.Length > 1 Then
            _result = True
        End If
        Return _result
    End Function

End Module
End Namespace
