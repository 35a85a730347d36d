' Pushes a unit's settings into its controller objects and keeps two kinds of per-unit text files.
' The first is the active CONTROL<unit>.CFG configuration, read and edited by bracketed loop block
' and key=value line. The second is the pipe-delimited alarm and alarm-history files.
' CreateAlarmFile and CreateHistoryAlarmFile must run first for a unit, because they seed the
' active file from the locked copy when it is absent and store its path in the per-unit globals
' that the later alarm calls read. SetNewFileAlarm appends records numbered through
' GetNewCurAlarmIndex, and the two readers parse them back with AlarmStringToStruct, trimming
' oversized files as they go.
Option Strict Off
Option Explicit On
Imports System.IO
Imports B310CTRL


Namespace RalmeVo
Partial Module Module1





    ''' <summary>
    ''' Copies the unit's loaded settings from UnitIni into its controller object and then hands
    ''' over to SetBioCmd. The integer OITLocked flag becomes a Boolean where 0 is unlocked and
    ''' anything else is locked; ExhaustHtrOn is on only when it is 1. Any exception is logged and
    ''' swallowed, so a failure part way leaves the earlier properties already set and skips
    ''' SetBioCmd.
    ''' </summary>
    Public Sub SendUnitIniToDLL(ByVal iUnit As Integer)

        Try


            objController(iUnit).MixTotalFlow = UnitIni(iUnit).MixFlow
            objController(iUnit).MixMinFlow = UnitIni(iUnit).MixMinFlow
            objController(iUnit).GasMixMode = UnitIni(iUnit).GasMixMode
            objController(iUnit).GasMixCycleTime = UnitIni(iUnit).GasMixCycleTime
            objController(iUnit).GasMixOffTime = UnitIni(iUnit).GasMixOffTime
            objController(iUnit).ControllerMode = UnitIni(iUnit).ControlMode
            If (UnitIni(iUnit).OITLocked = 0) Then
                objController(iUnit).OITLocked = False
            Else
                objController(iUnit).OITLocked = True
            End If

            If (UnitIni(iUnit).ExhaustHtrOn = 1) Then
                objController(iUnit).ExHtrOn = True
            Else
                objController(iUnit).ExHtrOn = False

            End If
            ' The pH mode write and the TMFC settings below always use unit 0 and its controller,
            ' whatever iUnit is. Hardware module slot 8 is written only when it is present.
            Dim tmpHdw As B310CTRL.clsB310HdwModule
            tmpHdw = objController(0).HdwModules(8)
            If Not tmpHdw Is Nothing Then tmpHdw.WriteOptopHRegister(3, UnitIni(0).AuxpHMode)

            '============== TMFC ===========================================
            objControlBus.TMFCType = UnitIni(0).TMFCType
            If Not objController(0) Is Nothing Then
                ' Modules 10 to 13 all get the same type. Their serial numbers come from
                ' TMFCCalGain entries 1, 2, 4 and 0 in that order, so entry 3 is not used here.
                For i = 10 To 13
                    objController(0).HdwModules(i).TMFCType = UnitIni(0).TMFCType
                Next

                objController(0).HdwModules(10).TMFCSerNum = UnitIni(0).TMFCCalGain(1)
                objController(0).HdwModules(11).TMFCSerNum = UnitIni(0).TMFCCalGain(2)
                objController(0).HdwModules(12).TMFCSerNum = UnitIni(0).TMFCCalGain(4)
                objController(0).HdwModules(13).TMFCSerNum = UnitIni(0).TMFCCalGain(0)
            End If
            SetBioCmd(iUnit)

        Catch exp As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the value of one key in one loop's block of the unit's active
    ''' CONTROL&lt;unit&gt;.CFG by rewriting the whole file. If the loop tag, the key or its "=" is
    ''' not found, the file is left untouched and nothing reports it. Exceptions show a message box
    ''' and are logged.
    ''' </summary>
    Public Sub SaveDBValue(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                           ByVal sSection As String, ByVal sValue As String, ByVal Flush As Boolean)
        Dim sUnitCfg As String
        Dim sLoopSec As String
        Dim sensor_end As String
        Dim sAry(10) As String

        Dim s2 As Long
        Dim Loop_start As Long
        Dim Loop_end As Long
        Dim sec_start As Long
        Dim sec_end As Long

        sensor_end = vbCrLf

        Try


            If (Not EvLogger Is Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Diagnostic, clsQUAVOVEXEventLogger.LogTargets.All, "SaveDBValue - " & sSection & " " & sValue & ".")

            sUnitCfg = WRITEDRIVE & "Active\CONTROL" & CStr(iUnit) & ".CFG"


            sAry(0) = ReadTextFile(sUnitCfg)
            ' Loop tags are two digits and zero-padded: loop 3 gives "[03]" and loop 12 gives
            ' "[12]".
            If (iLoop > 9) Then
                sLoopSec = "[" & CStr(iLoop) & "]"
            Else
                sLoopSec = "[0" & CStr(iLoop) & "]"
            End If

            ' A loop's block runs from its "[nn]" tag up to the next "[". When no "[" follows, as
            ' for the last block in the file, the block runs to the end of the file.
            sensor_end = "["
            Loop_start = InStr(1, sAry(0), sLoopSec, CompareMethod.Text)
            If Loop_start > 0 Then
                Loop_end = InStr(Loop_start + 1, sAry(0), sensor_end, CompareMethod.Text)
                If Loop_end = 0 Then Loop_end = Len(sAry(0)) + 1
                If Loop_end > Loop_start Then
                    ' Splits the file into three pieces: sAry(1) is the text before the tag,
                    ' sAry(10) is the loop block itself, and sAry(6) runs from the next "[" to the
                    ' end. Only the block is edited, and the other two pieces are joined back
                    ' unchanged.
                    sAry(10) = Mid(sAry(0), Loop_start, Loop_end - Loop_start)
                    sAry(1) = Mid(sAry(0), 1, Loop_start - 1)
                    sAry(6) = Mid(sAry(0), Loop_end)

                    sensor_end = vbCrLf
                    ' The key is found as a case-insensitive substring anywhere in the block, so
                    ' the first match wins. A key that appears inside a longer name earlier in the
                    ' block would be matched instead.
                    sec_start = InStr(1, sAry(10), sSection, CompareMethod.Text)
                    If sec_start > 0 Then
                        sec_end = InStr(sec_start, sAry(10), "=", CompareMethod.Text)
                        If sec_end > sec_start Then
                            ' The old value runs from just after "=" up to the next CrLf, or to
                            ' the end of the block when no CrLf follows.
                            s2 = InStr(sec_end + 1, sAry(10), sensor_end, CompareMethod.Text)
                            If s2 = 0 Then s2 = Len(sAry(10)) + 1
                            If Loop_end > sec_end Then
                                ' Example: the block "[03]" CrLf "Gain=1.5" CrLf with sSection
                                ' "Gain" and sValue "2.0" gives sAry(2) ending in "Gain=" and
                                ' sAry(4) starting at that CrLf. The block then becomes "[03]"
                                ' CrLf "Gain=2.0" CrLf.
                                sAry(2) = Mid(sAry(10), 1, sec_end)
                                sAry(4) = Mid(sAry(10), s2)
                                sAry(8) = sAry(2) & sValue & sAry(4)
                                sAry(9) = sAry(1) & sAry(8) & sAry(6)
                                ' Flush is passed on to WriteTextFile unchanged.
                                WriteTextFile(sUnitCfg, sAry(9), Flush)

                                If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Diagnostic, clsQUAVOVEXEventLogger.LogTargets.All, "Exit SaveDBValue")
                            End If
                        End If
                    End If
                End If
            End If

        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Reads one key's value from a loop's block of the active CONTROL&lt;unit&gt;.CFG, making it
    ''' the read counterpart of SaveDBValue. GetLoopSection cuts the block out and GetString looks
    ''' up the key. On any exception it shows and logs the error and returns an empty string.
    ''' </summary>
    Public Function GetDBValue(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                                ByVal sSection As String) As String
        Dim sDBValue As String
        Dim sAccFileFullPath As String
        Dim sNBSDBFile As String
        Dim sLoopSection As String

        sDBValue = ""
        sAccFileFullPath = ""
        sNBSDBFile = ""

        Try
            sAccFileFullPath = WRITEDRIVE & "Active\CONTROL" & CStr(iUnit) & ".CFG"
            sNBSDBFile = ReadTextFile(sAccFileFullPath)
            sLoopSection = GetLoopSection(sNBSDBFile, iLoop)
            sDBValue = GetString(sLoopSection, sSection)

        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetDBValue")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try
        GetDBValue = sDBValue

    End Function
    ''' <summary>
    ''' Returns a loop's factory default for one setting. The T1, Theta, TCarp, TEthanol, RPM, pH
    ''' and TipSpeed loop types take it from GetDefGain, keyed on unit type, vessel size and whether
    ''' the unit runs in "Fermentation" control mode. Any other loop type reads the key from its
    ''' loop block in the locked CONTROL.DEF file. Errors are shown and logged, and give an empty
    ''' string.
    ''' </summary>
    Public Function GetFSValue(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                               ByVal sSection As String) As String
        Dim bFermValid As Boolean
        Dim iType As Integer

        Dim sFSValue As String
        Dim sPath As String
        Dim sString As String
        Dim sAllSect As String
        Dim sLoopSection As String
        Dim sFile As String = ".txt"
        sFSValue = ""
        sPath = ""
        sString = ""

        Try


            If UnitIni(iUnit).ControlMode = "Fermentation" Then
                bFermValid = True
            Else
                bFermValid = False
            End If
            iType = goLoops(iUnit, iLoop).LoopType

            If iType = LoopTypeValues.ltT1 Or _
                iType = LoopTypeValues.ltTheta Or _
                iType = LoopTypeValues.ltTCarp Or _
                iType = LoopTypeValues.ltTEthanol Or _
                iType = LoopTypeValues.ltRPM Then
                Return CStr(GetDefGain(UnitIni(iUnit).UnitType, bFermValid, iType, UnitIni(iUnit).VesselSize, sSection))
            ElseIf iType = LoopTypeValues.ltPh Then
                ' pH loops borrow the TCarp defaults and TipSpeed loops borrow the TEthanol
                ' defaults, rather than having their own.
                Return CStr(GetDefGain(UnitIni(iUnit).UnitType, bFermValid, LoopTypeValues.ltTCarp, UnitIni(iUnit).VesselSize, sSection))
            ElseIf iType = LoopTypeValues.ltTipSpeed Then
                Return CStr(GetDefGain(UnitIni(iUnit).UnitType, bFermValid, LoopTypeValues.ltTEthanol, UnitIni(iUnit).VesselSize, sSection))
            Else

                sPath = READDRIVE & "DORVONIA\Locked\CONTROL.DEF"
                sAllSect = ReadTextFile(sPath)
                sLoopSection = GetLoopSection(sAllSect, iLoop)
                sString = GetString(sLoopSection, sSection)
            End If

        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetDBValue")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try

        GetFSValue = sString

    End Function
    ''' <summary>
    ''' Makes sure the unit's active alarm file exists and records its path for the later alarm
    ''' calls. When the active file is absent it is seeded from the same-named file under the locked
    ''' folder; an existing active file is kept as it is. Unit 1 maps to NBSALM01.txt in both
    ''' folders.
    ''' </summary>
    Public Sub CreateAlarmFile(ByVal iUnit As Integer)
        Dim sFile As String = ".txt"
        Dim sSrcFile As String
        Dim sDstnFile As String
        Dim sBakFile As String = ".tmp"

        Try


            sSrcFile = WRITEDRIVE & "Active\NBSALM0" & CStr(iUnit) & sFile
            sDstnFile = READDRIVE & "DORVONIA\Locked\NBSALM0" & CStr(iUnit) & sFile
            If Not DoesFileExist((sSrcFile)) Then
                myFileCopy(sDstnFile, sSrcFile)
            Else
            End If
            ' Only units 0 to 3 get a stored path. For any other unit the file is still seeded,
            ' but SetNewFileAlarm and GetFileCurAlarms will reject that unit.
            Select Case iUnit
                Case 0
                    gsAlmFile00 = sSrcFile
                Case 1
                    gsAlmFile01 = sSrcFile
                Case 2
                    gsAlmFile02 = sSrcFile

                Case 3
                    gsAlmFile03 = sSrcFile

            End Select


        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetUnitData")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try


    End Sub
    ''' <summary>
    ''' Works the same way as CreateAlarmFile, but for the alarm-history file
    ''' NBSHIS0&lt;unit&gt;.txt. Its path goes to the gsAlmHisFile globals that GetFileHisAlarms
    ''' reads.
    ''' </summary>
    Public Sub CreateHistoryAlarmFile(ByVal iUnit As Integer)
        Dim sFile As String = ".txt"
        Dim sSrcFile As String
        Dim sDstnFile As String
        Dim sBakFile As String = ".tmp"

        Try


            sSrcFile = WRITEDRIVE & "Active\NBSHIS0" & CStr(iUnit) & sFile
            sDstnFile = READDRIVE & "DORVONIA\Locked\NBSHIS0" & CStr(iUnit) & sFile
            If Not DoesFileExist((sSrcFile)) Then
                myFileCopy(sDstnFile, sSrcFile)
            Else
            End If
            Select Case iUnit
                Case 0
                    gsAlmHisFile00 = sSrcFile
                Case 1
                    gsAlmHisFile01 = sSrcFile
                Case 2
                    gsAlmHisFile02 = sSrcFile
                Case 3
                    gsAlmHisFile03 = sSrcFile

            End Select


        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetUnitData")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try


    End Sub
    ''' <summary>
    ''' Appends one new active alarm for a unit and loop to the unit's alarm file. The record is
    ''' numbered one past the highest index already in the file, with status 1, the current time and
    ''' an empty acknowledgement time.
    ''' </summary>
    Public Sub SetNewFileAlarm(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal sDesc As String)
        Dim sSrcFile As String = ""
        Dim sAlarmString As String
        Dim sDelimeter As String = "|"
        Dim iAlmIndex As Integer
        Dim sw As StreamWriter

        Try


            Select Case iUnit
                Case 0
                    sSrcFile = gsAlmFile00
                Case 1
                    sSrcFile = gsAlmFile01
                Case 2
                    sSrcFile = gsAlmFile02
                Case 3
                    sSrcFile = gsAlmFile03
                ' An invalid unit only shows this message and leaves sSrcFile empty. The file
                ' calls that follow then fail and are reported through the catch handlers.
                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            End Select
            iAlmIndex = 0
            iAlmIndex = GetNewCurAlarmIndex(sSrcFile)

            Dim stAlm As AlarmStruct
            stAlm = New AlarmStruct

            stAlm.idx = iAlmIndex
            stAlm.Lpnum = iLoop
            ' Loop numbers 0 to 31 take the loop's own name; any other number, such as a unit-wide
            ' alarm, is labelled "System".
            If iLoop >= 0 And iLoop < 32 Then
                stAlm.LpName = goLoops(iUnit, iLoop).LpName
            Else
                stAlm.LpName = "System"
            End If
            Dim adTime As DateTime
            adTime = Now
            ' The invariant culture keeps month names in a fixed form, so PurgeExpiredAlarms can
            ' parse the text back. Note the three spaces between the date and the time.
            stAlm.TimeOfAlarm = adTime.ToString("dd MMM yyyy   HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            stAlm.Status = 1
            stAlm.Description = sDesc

            ' Each record is the six fields, each followed by "|", plus one more "|" that closes
            ' an empty seventh field for the acknowledgement time. For example,
            ' "5|2|Temp|time|1|High||" is a complete record, and AlarmStringToStruct reads that
            ' shape back.
            sAlarmString = stAlm.idx & sDelimeter
            sAlarmString = sAlarmString & stAlm.Lpnum & sDelimeter
            sAlarmString = sAlarmString & stAlm.LpName & sDelimeter
            sAlarmString = sAlarmString & stAlm.TimeOfAlarm & sDelimeter
            sAlarmString = sAlarmString & stAlm.Status & sDelimeter
            sAlarmString = sAlarmString & stAlm.Description & sDelimeter

            sAlarmString = sAlarmString & sDelimeter


            ' Opening in append mode adds the line at the end and creates the file if it is
            ' missing.
            sw = New StreamWriter(sSrcFile, True)


            sw.WriteLine(sAlarmString)
            sw.Close()


        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetUnitData")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try


    End Sub
    ''' <summary>
    ''' Parses one pipe-delimited alarm line into an AlarmStruct, field by field, in the order
    ''' SetNewFileAlarm writes them. A field is stored only when its closing "|" is found, so text
    ''' after the last "|" is dropped and missing trailing fields keep their defaults. A non-numeric
    ''' idx, Lpnum or Status makes CInt throw; the error is logged and the function returns the
    ''' type's default value.
    ''' </summary>
    Public Function AlarmStringToStruct(ByVal sAlm As String) As AlarmStruct
        Dim iPos As Integer
        Dim iCharcnt As Integer
        Dim iLen As Integer
        Dim iLoop As Integer
        Dim sResult As AlarmStruct
        Dim sChar As String
        Dim sWord As String = ""
        Dim sDelimeter As String = "|"
        Dim sDoubleDelimeter As String = "||"
        Dim iDelimcnt As Integer = 0
        sResult = New AlarmStruct
        Try
            iLen = Len(sAlm)
            If Len(sAlm) > 0 Then
                For iLoop = 0 To 6
                    For iPos = 0 To iLen - 1
                        ' iCharcnt is never reset, so each field's scan resumes just after the
                        ' previous delimiter, and Exit For moves on to the next field. For
                        ' "5|2|Temp|time|1|High||" the fields come out as 5, 2, "Temp", "time", 1,
                        ' "High" and an empty TimeOfAck.
                        iCharcnt = iCharcnt + 1
                        sChar = Mid(sAlm, iCharcnt, 1)

                        If sChar = sDelimeter Then
                            Select Case iLoop
                                Case 0
                                    sResult.idx = CInt(sWord)
                                Case 1
                                    sResult.Lpnum = CInt(sWord)
                                Case 2
                                    sResult.LpName = sWord
                                Case 3
                                    sResult.TimeOfAlarm = sWord
                                Case 4
                                    sResult.Status = CInt(sWord)
                                Case 5
                                    sResult.Description = sWord
                                Case 6
                                    sResult.TimeOfAck = sWord
                            End Select

                            sWord = ""

                            Exit For
                        Else
                            sWord = sWord & sChar

                        End If
                    Next
                Next iLoop
            End If
            AlarmStringToStruct = sResult
        Catch exp As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Loads the unit's active alarms for one loop, or for all loops when iLoop is 200, into sary
    ''' and returns how many were found. sary is rebuilt from size one and always ends with one
    ''' unused slot: three matches fill sary(0) to sary(2), leave sary(3) empty and return 3. An
    ''' unknown unit returns 0 after a message.
    ''' </summary>
    Public Function GetFileCurAlarms(ByVal iUnit As Integer, ByVal iLoop As Integer, ByRef sary() As AlarmStruct) As Integer
        Dim sAlarmFile As String
        Dim sReadLine As String
        Dim sFirstchar As String
        Dim sr As StreamReader
        Dim iAlmIndex As Integer = 0
        Dim iCount As Integer
        ReDim sary(0)

        Try


            Select Case iUnit
                Case 0
                    sAlarmFile = gsAlmFile00
                Case 1
                    sAlarmFile = gsAlmFile01
                Case 2
                    sAlarmFile = gsAlmFile02
                Case 3
                    sAlarmFile = gsAlmFile03
                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
                    Return 0
            End Select

            ' Reads the whole file once as a test. If it cannot be opened or read, including when
            ' it is missing, the file is deleted if present and 0 is returned, so a broken file is
            ' discarded rather than parsed.
            Try
                Dim srtest As New StreamReader(sAlarmFile)
                Dim fileData As String = srtest.ReadToEnd()
                srtest.Close()

            Catch exp As Exception
                Try
                    If System.IO.File.Exists(sAlarmFile) Then
                        System.IO.File.Delete(sAlarmFile)
                    End If
                Catch expt As Exception
                End Try
                Return 0

            End Try


            sr = New StreamReader(sAlarmFile)
            iCount = 0
            ' Counts lines up to the first empty line or the end of the file. ReadLine gives
            ' Nothing at the end, and VB treats Nothing as equal to an empty string.
            Do
                sReadLine = sr.ReadLine
                If Not sReadLine = "" Then iCount = iCount + 1

            Loop While Not sReadLine = ""
            sr.Close()

            ' Over 50 lines, the first 20 are dropped by rewriting the file with the rest, so 55
            ' lines leave 35. This runs on every read, so reading also trims the file.
            If iCount > 50 Then
                sr.Close()
                Dim sr1 As New StreamReader(sAlarmFile)
                For i = 0 To 19
                    Dim str1 As String = sr1.ReadLine()

                Next
                Dim str As String = sr1.ReadToEnd()
                sr1.Close()
                Dim sr2 As New StreamWriter(sAlarmFile)
                sr2.Write(str)
                sr2.Flush()
                sr2.Close()
            End If
            sr = New StreamReader(sAlarmFile)
            sReadLine = sr.ReadLine
            ' Lines beginning with "[" are skipped, and parsing stops at the first empty line.
            Do While Not sReadLine = ""

                sFirstchar = Mid(sReadLine, 1, 1)
                If sFirstchar = "[" Then
                    sReadLine = sr.ReadLine
                    Continue Do
                End If
                Dim stAlarm As New AlarmStruct
                stAlarm = AlarmStringToStruct(sReadLine)
                If (iLoop = 200 Or iLoop = stAlarm.Lpnum) Then
                    ' Fills the last slot, then grows the array by one, which keeps a spare slot
                    ' at the end.
                    sary(UBound(sary)) = stAlarm

                    ReDim Preserve sary(UBound(sary) + 1)
                End If

                sReadLine = sr.ReadLine
            Loop

            sr.Close()
            GetFileCurAlarms = UBound(sary)
        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetFileCurAlarms")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Returns one more than the highest idx in the given alarm file, scanning up to the first
    ''' empty line and skipping "[" lines. An empty file gives 1, and idx values of 0 or below never
    ''' raise the result. If the file cannot be opened it shows and logs the error and returns 0.
    ''' </summary>
    Public Function GetNewCurAlarmIndex(ByVal sfile As String) As Integer
        Dim sr As StreamReader
        Dim sReadLine As String
        Dim sFirstchar As String
        Dim stAlm As AlarmStruct

        Dim iresult As Integer = 0
        Dim iNewIndex As Integer = 0

        Try


            sr = New StreamReader(sfile)
            sReadLine = sr.ReadLine
            Do While Not sReadLine = ""

                sFirstchar = Mid(sReadLine, 1, 1)
                If sFirstchar = "[" Then
                    sReadLine = sr.ReadLine
                    Continue Do
                End If
                stAlm = AlarmStringToStruct(sReadLine)
                If stAlm.idx > iNewIndex Then
                    iNewIndex = stAlm.idx
                End If

                sReadLine = sr.ReadLine
            Loop

            sr.Close()
            iresult = iNewIndex + 1
            GetNewCurAlarmIndex = iresult
            Return GetNewCurAlarmIndex
        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetNewCurAlarmIndex")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Removes unit 0 history alarms raised more than 30 days ago, handing each one's idx to
    ''' RemoveHisRecord. Only the records that GetFileHisAlarms returns are checked, which is at
    ''' most 50 per pass.
    ''' </summary>
    Public Sub PurgeExpiredAlarms()
        Dim iCntr As Integer
        Dim iresult As Integer
        Dim sDate As Date
        Dim aryAlm() As AlarmStruct
        Try


            ' GetFileHisAlarms does not size its array, so it must be given one here.
            ReDim aryAlm(0)
            iresult = GetFileHisAlarms(0, 200, aryAlm)
            If iresult > 0 Then
                For iCntr = 0 To iresult - 1
                    ' TimeOfAlarm is text in the format SetNewFileAlarm writes. The invariant-culture
                    ' conversion to Date throws on text it cannot parse, which ends the pass at
                    ' that record.
                    sDate = Date.Parse(aryAlm(iCntr).TimeOfAlarm, System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    ' DateDiff by day counts the midnights crossed, so an alarm expires once more
                    ' than 30 day boundaries lie between it and now.
                    If DateDiff(DateInterval.Day, sDate, Now) > 30 Then
                        RemoveHisRecord(0, aryAlm(iCntr).idx)


                    End If
                Next

            End If

        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-PurgeExpiredAlarms")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Loads history alarms for one unit and one loop, or all loops when iLoop is 200, into sary
    ''' and returns UBound of the result. It appends after whatever slot is last and does not reset
    ''' sary, unlike GetFileCurAlarms, so callers must pass an allocated array, usually of size one.
    ''' Unknown units and unreadable files return 0, the latter after the file is deleted.
    ''' </summary>
    Public Function GetFileHisAlarms(ByVal iUnit As Integer, ByVal iLoop As Integer, ByRef sary() As AlarmStruct) As Integer

        Dim sAlarmFile As String
        Dim sReadLine As String
        Dim sFirstchar As String
        Dim sr As StreamReader


        Try
            Dim iHisCnt As Integer = 0
            Select Case iUnit
                Case 0
                    sAlarmFile = gsAlmHisFile00
                Case 1
                    sAlarmFile = gsAlmHisFile01
                Case 2
                    sAlarmFile = gsAlmHisFile02
                Case 3
                    sAlarmFile = gsAlmHisFile03
                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
                    Return 0
            End Select

            Try
                Dim srtest As New StreamReader(sAlarmFile)
                Dim fileData As String = srtest.ReadToEnd()
                srtest.Close()

            Catch exp As Exception
                Try
                    If System.IO.File.Exists(sAlarmFile) Then
                        System.IO.File.Delete(sAlarmFile)
                    End If
                Catch expt As Exception
                End Try
                Return 0

            End Try


            sr = New StreamReader(sAlarmFile)
            Dim iCount As Integer = 0

            Dim sline As String
            Do
                sline = sr.ReadLine
                If Not sline = "" Then iCount = iCount + 1

            Loop While Not sline = ""
            sr.Close()

            ' Over 100 lines, the first 40 are dropped by rewriting the file with the rest, so 120
            ' lines leave 80.
            If iCount > 100 Then
                sr.Close()
                Dim sr1 As New StreamReader(sAlarmFile)


                For i = 0 To 39
                    Dim str1 As String = sr1.ReadLine()

                Next

                Dim str As String = sr1.ReadToEnd()
                sr1.Close()
                Dim sr2 As New StreamWriter(sAlarmFile)
                sr2.Write(str)
                sr2.Flush()
                sr2.Close()
            End If

            sr = New StreamReader(sAlarmFile)

            sReadLine = sr.ReadLine
            ' Stops at the first empty line or once UBound reaches 50. A fresh size-one array
            ' therefore receives at most 50 alarms, taken from the start of the file.
            Do While Not sReadLine = "" And UBound(sary) < 50

                sFirstchar = Mid(sReadLine, 1, 1)
                If sFirstchar = "[" Then
                    sReadLine = sr.ReadLine
                    Continue Do

                End If

                Dim stAlarm As New AlarmStruct
                stAlarm = AlarmStringToStruct(sReadLine)

                If (iLoop = 200 Or iLoop = stAlarm.Lpnum) Then
                    sary(UBound(sary)) = stAlarm

                    ReDim Preserve sary(UBound(sary) + 1)
                End If

                sReadLine = sr.ReadLine
            Loop

            sr.Close()
            GetFileHisAlarms = UBound(sary)
        Catch exp As Exception
            MsgBox(exp.Message & vbCrLf & vbCrLf & exp.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-GetFileHisAlarms")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.All, exp.Message & exp.StackTrace)
        Finally
        End Try

    End Function



End Module
End Namespace
