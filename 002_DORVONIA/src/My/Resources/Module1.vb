' Two modules live here. The generated Resources module hands out one lazily created
' ResourceManager for the embedded "DORVONIA.Resources" data, plus a settable culture. Module1
' keeps a per-unit calibration backup file of bracketed sections and Item=Value lines, and copies
' controller, configuration and per-loop calibration values between that file, the unit's
' CONTROL<Unit>.CFG file and the loop database, in both directions. It also pushes DO cascade
' linearity and gas-flow cascade settings into the unit's in-memory settings and loop objects.
' Finally, it reads and writes network adapter TCP/IP settings in the registry and declares
' sequential-layout structures for native token-privilege calls.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports B310CTRL
Imports Microsoft.Win32

Namespace My.Resources

    ''' <summary>
    '''   A strongly-typed resource class, for looking up localized strings, etc.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Stays Nothing until the ResourceManager property is first read, and is reused on every
        ''' later read.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is built on first access only; the base name must match the embedded
                ' resource name in this assembly, or lookups through it fail at that point.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DORVONIA.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Namespace RalmeVo
Partial Module Module1

#Region "Permanent TOD constants"
#End Region

#Region "Type definitions"
    ''' <summary>
    ''' GetTCPIPParameters fills this structure and SetTCPIPParameters writes it back; each array
    ''' holds the entries of one multi-string registry value.
    ''' </summary>
    Public Structure TCPIPParams
        Dim DHCPEnabled As Boolean      ' Is DHCP enabled
        Dim IPAddress() As String       ' IP addresses
        Dim DefGateway() As String      ' IP default gateway(s)
        Dim SubnetMask() As String      ' Subnet masks
    End Structure
#End Region

#Region "Fermentor extensions to Ini API"
    ''' <summary>
    ''' Rebuilds the whole backup file on every call. It finds the section, then the item line
    ''' inside that section, splits the text into a head and a tail around that line, and writes
    ''' head &amp; "Item=NewValue" &amp; CRLF &amp; tail back. For example, with "[A]CRLF X=1 CRLF
    ''' Y=2 CRLF [B]..." and Save(A, X, 5): the data start is 1+3+2=6, the item is found at 6 before
    ''' "[B]", its CRLF is at 9, and the tail starts at 11 ("Y=2"). The result is "[A]CRLF X=5 CRLF
    ''' Y=2 ...". Errors never reach the caller.
    ''' </summary>
    Public Sub SaveCalibrationValue(ByVal Unit As Integer, ByVal Section As String, ByVal Item As String, ByVal NewValue As String)
        Try
            Dim CalFilePath As String = ""      ' Full path to Calibration Backup file
            Dim SectBegins, ItemBegins, NextSection As Integer
            Dim FileText As String = ""         ' Complete calibration file in string form
            Dim Paragraph As String = ""        ' String data for section searching
            Dim SectHeading As String = ""      ' String of section name to search for
            Dim ItemHeading As String = ""      ' String of item to search for
            Dim NewFileText As String = ""      ' Buidling new calibration text
            Dim TextHead As String = ""         ' Text from beginning to item
            Dim TextTail As String = ""         ' Text from "Next section" to end

            SectBegins = 0
            ItemBegins = 0
            Paragraph = ""
            SectHeading = ""
            NextSection = 0
            ItemHeading = ""

            ' Locate the backup file
            CalFilePath = WRITEDRIVE & "Active\CalibrationBackup" & CStr(Unit) & ".dat"
            ' Creating an empty file first lets the read below work on a unit that has never been
            ' backed up; the new section is then appended to empty text.
            If (Not System.IO.File.Exists(CalFilePath)) Then
                Dim objWriter As System.IO.StreamWriter
                objWriter = System.IO.File.CreateText(CalFilePath)
                objWriter.Close()
            End If
            FileText = ReadTextFile(CalFilePath)

            ' If section not in file then add it
            SectHeading = "[" & Section & "]"
            ' InStr is 1-based and returns 0 when the heading is absent. When the heading is
            ' present, SectBegins is moved past the heading and its two-character CRLF, so section
            ' text is assumed to use CRLF line ends.
            SectBegins = InStr(FileText, SectHeading)
            ' A new heading goes at the end, and SectBegins is set one past the end of the text.
            ' The next searches from there return 0, so the NextSection = 0 branch appends the
            ' item after the new heading.
            If SectBegins = 0 Then
                FileText = FileText & vbCrLf & SectHeading & vbCrLf
                SectBegins = Len(FileText) + 1
            Else
                ' otherwise reset pointer past end of section heading
                SectBegins = SectBegins + Len(SectHeading) + 2
            End If

            ' Check for next section
            NextSection = InStr(SectBegins, FileText, "[")
            ' Three cases follow: a "[" right at the data start (empty section), no later "["
            ' (this is the last section), or a later heading that bounds the section.
            If NextSection = SectBegins Then
                ' if no items then head and tail are the same
                TextHead = Left(FileText, NextSection - 1)
                ' Head and tail meet at the next heading, so the new line becomes the section's
                ' only item.
                TextTail = Right(FileText, Len(FileText) - NextSection + 1)
            ElseIf NextSection = 0 Then
                ' In the last section the item search runs to the end of the file, and NextSection
                ' is reused to hold the item's position.
                ItemHeading = Item & "="
                NextSection = InStr(SectBegins, FileText, ItemHeading)
                ' A missing item is appended after all existing text, which stays as the head.
                If NextSection = 0 Then
                    ' Did not find item or next section, append new item to list
                    TextHead = FileText
                    TextTail = ""
                Else
                    ' Found item header, find end of item
                    TextHead = Left(FileText, NextSection - 1)
                    ' NextSection now marks the CRLF that ends the old item line. The tail begins
                    ' two characters later, so the old line is dropped and replaced.
                    NextSection = InStr(NextSection, FileText, vbCrLf)
                    ' When that CRLF is the last two characters of the file, neither branch runs
                    ' and TextTail keeps its empty value.
                    If NextSection = 0 Then
                        ' if no more end of file then end
                        TextTail = ""
                    ElseIf NextSection < (Len(FileText) - 1) Then
                        ' if item found and other items after
                        ' Get beginning of next item
                        TextTail = Right(FileText, Len(FileText) - NextSection - 1)
                    End If
                End If
            Else
                ItemHeading = Item & "="
                ' A match at or past the next heading belongs to a later section, so it counts as
                ' absent here.
                ItemBegins = InStr(SectBegins, FileText, ItemHeading)
                If (ItemBegins = 0) Or (ItemBegins >= NextSection) Then
                    ' Did not find item in this section, append new item to list
                    TextHead = Left(FileText, NextSection - 1)
                    ' The new item is inserted just before the next section heading, keeping it
                    ' inside its own section.
                    TextTail = Right(FileText, Len(FileText) - NextSection + 1)
                Else
                    ' Found item header, find end of item
                    TextHead = Left(FileText, ItemBegins - 1)
                    ' NextSection is reused for the end of the old item line; the tail logic
                    ' matches the last-section case above.
                    NextSection = InStr(ItemBegins, FileText, vbCrLf)
                    If NextSection = 0 Then
                        ' if no more end of file then end
                        TextTail = ""
                    ElseIf NextSection < (Len(FileText) - 1) Then
                        ' if item found and other items after
                        ' Get beginning of next item
                        TextTail = Right(FileText, Len(FileText) - NextSection - 1)
                    End If
                End If
            End If

            ' Build new value and compose entire file
            ItemHeading = Item & "=" & NewValue & vbCrLf
            ' The written line always ends in CRLF, which the +2 skips above rely on for later
            ' edits.
            NewFileText = TextHead & ItemHeading & TextTail

            WriteTextFile(CalFilePath, NewFileText, True)
        Catch ex As Exception
            ' Failures only show a message box and, when a logger exists, an event log entry.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SaveINIValue")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.Both, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the unit's CONTROL&lt;Unit&gt;.CFG once and copies Offset, ZeroStd and CalGain for
    ''' five TMFC entries into the CONTROLLER section. Index 0 maps to "Ovl" and 1-4 to digits,
    ''' giving keys TMFCOvlOffset and TMFC1Offset through TMFC4Offset. Each value is a separate
    ''' read-and-rewrite of the backup file.
    ''' </summary>
    Private Sub CopyTMFCCalToBackup(ByVal Unit As Integer)
        Dim LoopIndex As Integer            ' Loop index
        Dim Val As String                   ' String value

        ' Copy static controller calibration values
        Dim ControlINIPath As String       ' Full file name of control ini
        ControlINIPath = "CONTROL" & CStr(Unit) & ".CFG"
        Dim devData As String = LoadIniFile(WRITEDRIVE & "Active\" & ControlINIPath)

        For LoopIndex = 0 To 4
            Dim LoopStr As String
            If LoopIndex = 0 Then
                LoopStr = "Ovl"
            Else
                LoopStr = CStr(LoopIndex)
            End If

            Val = GetString(devData, "TMFC" & LoopStr & "Offset")
            SaveCalibrationValue(Unit, "CONTROLLER", "TMFC" & LoopStr & "Offset", Val)
            Val = GetString(devData, "TMFC" & LoopStr & "ZeroStd")
            SaveCalibrationValue(Unit, "CONTROLLER", "TMFC" & LoopStr & "ZeroStd", Val)
            Val = GetString(devData, "TMFC" & LoopStr & "CalGain")
            SaveCalibrationValue(Unit, "CONTROLLER", "TMFC" & LoopStr & "CalGain", Val)
        Next LoopIndex

        'set the dissolved oxygen linearization value to 0.5 if not defined
        Val = GetString(devData, "DOAgitCascLinearity")
        ' A non-numeric or missing linearity gets "0.5" in the control file as well, so both
        ' stores hold the same value.
        If Not IsNumeric(Val) Then
            Val = "0.5"
            SaveControlIniValue(Unit, "DOAgitCascLinearity", Val)
        End If
        SaveCalibrationValue(Unit, "CONTROLLER", "DOAgitCascLinearity", Val)
    End Sub

    ''' <summary>
    ''' Copies ten configuration keys from the control file into the CONTROLLER section.
    ''' RetrieveBF510Backup restores only five of them: ScaleOption, OverlayMix, OverlayTMFC,
    ''' VesselSize and ControlMode.
    ''' </summary>
    Private Sub CopyBF510ToBackup(ByVal Unit As Integer)
        Dim Val As String          'String Values
        Dim ControlINIPath As String       ' Full file name of control ini
        ControlINIPath = "CONTROL" & CStr(Unit) & ".CFG"
        Dim devData As String = LoadIniFile(WRITEDRIVE & "Active\" & ControlINIPath)

        ' Copy Fermentor configuration to backup
        Val = GetString(devData, "PressureControl")
        SaveCalibrationValue(Unit, "CONTROLLER", "PressureControl", Val)
        Val = GetString(devData, "ScaleOption")
        SaveCalibrationValue(Unit, "CONTROLLER", "ScaleOption", Val)
        Val = GetString(devData, "MagneticDrive")         'agit hardware option
        SaveCalibrationValue(Unit, "CONTROLLER", "MagneticDrive", Val)
        Val = GetString(devData, "CoolingMode")
        SaveCalibrationValue(Unit, "CONTROLLER", "CoolingMode", Val)
        Val = GetString(devData, "FermOverlay")
        SaveCalibrationValue(Unit, "CONTROLLER", "FermOverlay", Val)
        Val = GetString(devData, "ExhaustCondenser")
        SaveCalibrationValue(Unit, "CONTROLLER", "ExhaustCondenser", Val)
        Val = GetString(devData, "OverlayMix")
        SaveCalibrationValue(Unit, "CONTROLLER", "OverlayMix", Val)
        Val = GetString(devData, "OverlayTMFC")
        SaveCalibrationValue(Unit, "CONTROLLER", "OverlayTMFC", Val)
        Val = GetString(devData, "VesselSize")
        SaveCalibrationValue(Unit, "CONTROLLER", "VesselSize", Val)
        Val = GetString(devData, "ControlMode")
        SaveCalibrationValue(Unit, "CONTROLLER", "ControlMode", Val)
    End Sub

    ''' <summary>
    ''' Walks all 32 loop slots and stores eight values per loop in a section named after the loop.
    ''' Two slots with the same name share one section, so the higher slot's values win.
    ''' </summary>
    Private Sub CopyLoopCalToBackup(ByVal Unit As Integer)
        Dim LoopIndex As Integer            ' Loop index
        Dim LoopName As String              ' Name of loop
        Dim Val As String                    ' String value

        For LoopIndex = 0 To 31
            ' give key loop values in db
            LoopName = GetDBValue(Unit, LoopIndex, "Loopname")
            ' The empty Then branch skips slots whose name is "NONE" in any letter case.
            If UCase(LoopName) = "NONE" Then
            Else
                ' Copy loop specific variables to backup
                Val = GetDBValue(Unit, LoopIndex, "CalFlowRate")
                SaveCalibrationValue(Unit, LoopName, "CalFlowRate", Val)
                Val = GetDBValue(Unit, LoopIndex, "CalSpanGain")
                SaveCalibrationValue(Unit, LoopName, "CalSpanGain", Val)
                Val = GetDBValue(Unit, LoopIndex, "InputOffset")
                SaveCalibrationValue(Unit, LoopName, "InputOffset", Val)
                Val = GetDBValue(Unit, LoopIndex, "OnModeScale") '(base 900 then, and may be 700 in 3L)
                SaveCalibrationValue(Unit, LoopName, "OnModeScale", Val)
                Val = GetDBValue(Unit, LoopIndex, "Sensitivity")
                SaveCalibrationValue(Unit, LoopName, "Sensitivity", Val)
                Val = GetDBValue(Unit, LoopIndex, "ZeroStandard")
                SaveCalibrationValue(Unit, LoopName, "ZeroStandard", Val)

                Val = GetDBValue(Unit, LoopIndex, "AgitBoostInc")
                SaveCalibrationValue(Unit, LoopName, "AgitBoostInc", Val)
                Val = GetDBValue(Unit, LoopIndex, "AgitBoostStart")
                SaveCalibrationValue(Unit, LoopName, "AgitBoostStart", Val)
            End If
        Next LoopIndex
    End Sub

    ''' <summary>
    ''' Reverse of CopyTMFCCalToBackup, using the same Ovl/1-4 key mapping, from the CONTROLLER
    ''' section back into the control file.
    ''' </summary>
    Private Sub RetrieveTMFCCalBackup(ByVal Unit As Integer)
        Dim LoopIndex As Integer            ' Loop index
        Dim Val As String                   ' String value

        ' Retrieve static controller calibration values
        For LoopIndex = 0 To 4
            Dim LoopStr As String
            If LoopIndex = 0 Then
                LoopStr = "Ovl"
            Else
                LoopStr = CStr(LoopIndex)
            End If

            Val = GetCalibrationItem(Unit, "CONTROLLER", "TMFC" & LoopStr & "Offset")
            SaveControlIniValue(Unit, "TMFC" & LoopStr & "Offset", Val)
            Val = GetCalibrationItem(Unit, "CONTROLLER", "TMFC" & LoopStr & "ZeroStd")
            SaveControlIniValue(Unit, "TMFC" & LoopStr & "ZeroStd", Val)
            Val = GetCalibrationItem(Unit, "CONTROLLER", "TMFC" & LoopStr & "CalGain")
            SaveControlIniValue(Unit, "TMFC" & LoopStr & "CalGain", Val)
        Next LoopIndex

        'set the dissolved oxygen linearization value to 0.5 if not defined
        Val = GetCalibrationItem(Unit, "CONTROLLER", "DOAgitCascLinearity")
        ' The default is written back to the backup as well, so both stores agree afterwards.
        If Not IsNumeric(Val) Then
            Val = "0.5"
            SaveCalibrationValue(Unit, "CONTROLLER", "DOAgitCascLinearity", Val)
        End If
        SaveControlIniValue(Unit, "DOAgitCascLinearity", Val)

    End Sub

    ''' <summary>
    ''' Restores five configuration keys. Values are passed through as read, with no default when a
    ''' key is absent.
    ''' </summary>
    Private Sub RetrieveBF510Backup(ByVal Unit As Integer)
        Dim Val As String   ' String value

        ' Retrieve Fermentor configuration to ini
        Val = GetCalibrationItem(Unit, "CONTROLLER", "ScaleOption")
        SaveControlIniValue(Unit, "ScaleOption", Val)
        Val = GetCalibrationItem(Unit, "CONTROLLER", "OverlayMix")
        SaveControlIniValue(Unit, "OverlayMix", Val)
        Val = GetCalibrationItem(Unit, "CONTROLLER", "OverlayTMFC")
        SaveControlIniValue(Unit, "OverlayTMFC", Val)
        Val = GetCalibrationItem(Unit, "CONTROLLER", "VesselSize")
        SaveControlIniValue(Unit, "VesselSize", Val)
        Val = GetCalibrationItem(Unit, "CONTROLLER", "ControlMode")
        SaveControlIniValue(Unit, "ControlMode", Val)

    End Sub

    ''' <summary>
    ''' Restores loop calibration from the backup sections into the loop database. Slots are skipped
    ''' when LoopType is non-numeric, when the name is "NONE", or when the type is LT_AGITREGWEIGHT
    ''' or LT_PHREGWEIGHT. Each missing or non-numeric backup value is replaced by a fixed default
    ''' before it is saved.
    ''' </summary>
    Private Sub RetrieveLoopCalBackup(ByVal Unit As Integer)
        Dim LoopIndex As Integer            ' Loop index
        Dim LoopName As String              ' Name of loop
        Dim LoopTypeStr As String            ' Type of loop
        Dim Val As String                    ' String value
        Dim LoopType As Integer

        For LoopIndex = 0 To 31
            ' give key loop values in db
            LoopName = GetDBValue(Unit, LoopIndex, "Loopname")
            LoopTypeStr = GetDBValue(Unit, LoopIndex, "LoopType")
            ' A slot with a non-numeric LoopType is skipped entirely, even when its name is valid.
            If IsNumeric(LoopTypeStr) Then
                LoopType = CInt(LoopTypeStr)
                If UCase(LoopName) = "NONE" Then
                ElseIf LoopType = LpTypes.LT_AGITREGWEIGHT Then
                ElseIf LoopType = LpTypes.LT_PHREGWEIGHT Then
                Else
                    ' Copy loop specific variables to backup
                    Val = GetCalibrationItem(Unit, LoopName, "CalFlowRate")
                    ' For example, CalFlowRate falls back to ".016667", CalSpanGain to "1", and
                    ' InputOffset and ZeroStandard to "0".
                    If Not IsNumeric(Val) Then Val = ".016667"
                    SaveDBValue(Unit, LoopIndex, "CalFlowRate", Val, False)

                    Val = GetCalibrationItem(Unit, LoopName, "CalSpanGain")
                    If Not IsNumeric(Val) Then Val = "1"
                    SaveDBValue(Unit, LoopIndex, "CalSpanGain", Val, False)

                    Val = GetCalibrationItem(Unit, LoopName, "InputOffset")
                    If Not IsNumeric(Val) Then Val = "0"
                    SaveDBValue(Unit, LoopIndex, "InputOffset", Val, False)

                    Val = GetCalibrationItem(Unit, LoopName, "ZeroStandard")
                    If Not IsNumeric(Val) Then Val = "0"
                    SaveDBValue(Unit, LoopIndex, "ZeroStandard", Val, True)

                    ' Only weight-regulated temperature loops get these four fields restored, although
                    ' CopyLoopCalToBackup saves them for every named loop.
                    If LoopType = LpTypes.LT_TEMPREGWEIGHT Then
                        Val = GetCalibrationItem(Unit, LoopName, "OnModeScale")
                        If Not IsNumeric(Val) Then Val = "700"
                        SaveDBValue(Unit, LoopIndex, "OnModeScale", Val, False)


                        Val = GetCalibrationItem(Unit, LoopName, "AgitBoostInc")
                        If Not IsNumeric(Val) Then Val = "1500"
                        SaveDBValue(Unit, LoopIndex, "AgitBoostInc", Val, False)

                        Val = GetCalibrationItem(Unit, LoopName, "AgitBoostStart")
                        If Not IsNumeric(Val) Then Val = "6000"
                        SaveDBValue(Unit, LoopIndex, "AgitBoostStart", Val, False)

                        Val = GetCalibrationItem(Unit, LoopName, "Sensitivity")
                        If Not IsNumeric(Val) Then Val = "70"
                        SaveDBValue(Unit, LoopIndex, "Sensitivity", Val, False)
                    End If
                End If
            End If
        Next LoopIndex
    End Sub

    ''' <summary>
    ''' Pushes one linearity value to four places in order: the unit's in-memory settings, the
    ''' control file, the backup file, and every DO loop object. A failure partway leaves the
    ''' earlier places updated; it is only reported, not undone.
    ''' </summary>
    Public Sub ChangeDOCascadeLinearity(ByVal Unit As Integer, ByVal Linearity As Single)
        Try
            Dim LoopIndex As Integer       ' Loop index

            ' change entry in UnitControllerINI structure
            UnitIni(Unit).DOAgitCascLin = Linearity

            ' reflect in CONTROLxxx.CFG
            SaveControlIniValue(Unit, "DOAgitCascLinearity", CStr(Linearity))

            ' change entry in calibration backup file
            SaveCalibrationValue(Unit, "CONTROLLER", "DOAgitCascLinearity", CStr(Linearity))
            ' The scan does not stop at the first DO loop, so every DO-type loop on the unit gets
            ' the new value.
            For LoopIndex = 0 To 31 '0 base
                ' change DO cascade Linearity in loop objects
                If goLoops(Unit, LoopIndex).LoopType = clsB310Loop.LpType.LT_DO Then
                    goLoops(Unit, LoopIndex).CascadeLinearity = Linearity
                End If
            Next LoopIndex
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ChangeDOCascadeLinearity")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.Both, ex.Message & ex.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Links the loop named exactly "GasFlo" to the first DO-type loop as its cascade source, then
    ''' sets min and max, turns on linearity, and enables the cascade only in gas mix mode 1.
    ''' Nothing changes unless both loops are found and Unit is 0 to 3.
    ''' </summary>
    Public Sub ConfigureGasFloCascade(ByVal Unit As Integer, ByVal MaxFlo As Single, ByVal MinFlo As Single)
        Dim LoopIndex As Integer       ' Loop index
        Dim GasFloLooIndex As Integer   ' Index to GasFlo loop
        Dim ProcFloLooIndex As Integer  ' Index to ProcFlo loop

        ' need to get loops id.
        GasFloLooIndex = -1
        ProcFloLooIndex = -1
        For LoopIndex = 0 To 31
            ' The match is exact and case-sensitive, and the first matching slot wins.
            If goLoops(Unit, LoopIndex).LpName = "GasFlo" Then GasFloLooIndex = LoopIndex : Exit For
        Next LoopIndex

        For LoopIndex = 0 To 31
            ' The first DO-type loop serves as the cascade source (the "ProcFlo" of these
            ' variables).
            If goLoops(Unit, LoopIndex).LoopType = clsB310Loop.LpType.LT_DO Then ProcFloLooIndex = LoopIndex : Exit For
        Next LoopIndex

        ' if insufficient critiria return
        If ProcFloLooIndex >= 0 And GasFloLooIndex >= 0 And Unit >= 0 And Unit < 4 Then
            ChangeCascFrom(Unit, GasFloLooIndex, ProcFloLooIndex)
            ChangeCascMinSet(Unit, GasFloLooIndex, MinFlo)
            ChangeCascMaxSet(Unit, GasFloLooIndex, MaxFlo)
            ChangeCascLinear(Unit, GasFloLooIndex, 1) '1 means enabled because the GasFlo cascade to proc flo exists.
            ' In any other mix mode the cascade is configured but not enabled by this call. The
            ' mode is still copied to the controller object in both cases.
            If UnitIni(Unit).GasMixMode = 1 Then
                ChangeCascEnable(Unit, GasFloLooIndex, ProcFloLooIndex, 1)
            End If
            objController(Unit).GasMixMode = UnitIni(Unit).GasMixMode
        End If
    End Sub

    ' with gas flo gone - we now have airflo and o2flo linked to procflo -
    Public Sub ConfigureMixFloCascades(ByVal Unit As Integer, ByVal MaxFlo As Single, ByVal MinFlo As Single)
        Dim LoopIndex As Integer       ' Loop index
        Dim mixFloLooIndex As Integer   ' Index to AirFlo loop
        Dim procFloLooIndex As Integer  ' Index to ProcFlo loop
        Dim o2FloLooIndex As Integer    ' Index to O2Flo loop

        mixFloLooIndex = -1
        procFloLooIndex = -1
        o2FloLooIndex = -1

        For LoopIndex = 0 To 31
            If goLoops(Unit, LoopIndex).LoopType = clsB310Loop.LpType.LT_DO Then procFloLooIndex = LoopIndex : Exit For
        Next LoopIndex

        For LoopIndex = 0 To 31
            ' This is a prefix test, so a name such as "AirFlo2" also matches.
            If Left$(goLoops(Unit, LoopIndex).LpName, 6) = "AirFlo" Then mixFloLooIndex = LoopIndex : Exit For
        Next LoopIndex

        For LoopIndex = 0 To 31
            If Left$(goLoops(Unit, LoopIndex).LpName, 5) = "O2Flo" Then o2FloLooIndex = LoopIndex : Exit For
        Next LoopIndex

        If procFloLooIndex >= 0 And mixFloLooIndex >= 0 And Unit >= 0 And Unit < 4 Then
            ChangeCascFrom(Unit, mixFloLooIndex, procFloLooIndex)
            ChangeCascMinSet(Unit, mixFloLooIndex, MinFlo)
            ChangeCascLinear(Unit, mixFloLooIndex, 1) '1 means enabled because the MixFlo cascade to proc flo exists.
            If UnitIni(Unit).GasMixMode = 1 Then
                ChangeCascEnable(Unit, mixFloLooIndex, procFloLooIndex, 1)
            End If
            objController(Unit).GasMixMode = UnitIni(Unit).GasMixMode
        End If


        ' This O2 branch runs whether or not the air branch ran.
        If procFloLooIndex >= 0 And o2FloLooIndex >= 0 And Unit >= 0 And Unit < 4 Then
            ChangeCascFrom(Unit, o2FloLooIndex, procFloLooIndex)
            ChangeCascMaxSet(Unit, o2FloLooIndex, MaxFlo)
            ChangeCascLinear(Unit, o2FloLooIndex, 1) '1 means enabled because the O2Flo cascade to proc flo exists.
            If UnitIni(Unit).GasMixMode = 1 Then
                ChangeCascEnable(Unit, o2FloLooIndex, procFloLooIndex, 1)
            End If
            objController(Unit).GasMixMode = UnitIni(Unit).GasMixMode
        End If
    End Sub

    ''' <summary>
    ''' Lists the ServiceName value of each subkey under the network cards registry key. Result
    ''' slots keep the subkey's index: with subkeys 0,1,2 and no name on 1, the result has length 3
    ''' and slot 1 is Nothing. When the key is missing or no names are found, the function returns
    ''' Nothing.
    ''' </summary>
    Public Function GetNetworkCardServiceNames() As String()
        Dim regKey As String
        Dim nameArr() As String
        Dim regKeyServices As RegistryKey
        Dim regSubKey As RegistryKey
        Dim serviceName As String
        Dim ret As String()

        ' Get names of services used by network cards.
        regKey = _
            "SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion\\NetworkCards"
        regKeyServices = Registry.LocalMachine.OpenSubKey(regKey)
        If Not (regKeyServices Is Nothing) Then
            nameArr = regKeyServices.GetSubKeyNames
            If Not (nameArr Is Nothing) Then
                Dim loopInteger As Integer
                For loopInteger = 0 To UBound(nameArr)
                    regSubKey = regKeyServices.OpenSubKey(nameArr(loopInteger))
                    If Not (regSubKey Is Nothing) Then
                        Try
                            ' A missing value converts to Nothing, and VB treats Nothing as equal
                            ' to "", so such subkeys are skipped.
                            serviceName = CType(regSubKey.GetValue("ServiceName"), String)
                            If serviceName <> "" Then
                                ReDim Preserve ret(loopInteger)
                                ret(loopInteger) = serviceName
                            End If
                        Catch ex As Exception
                        End Try
                        ' This runs after any swallowed read error, so each opened subkey is
                        ' closed.
                        regSubKey.Close()
                    End If
                Next
            End If
            regKeyServices.Close()
        End If

        ' Callers must handle both a Nothing array and Nothing elements inside it.
        GetNetworkCardServiceNames = ret
    End Function

    ''' <summary>
    ''' Reads EnableDHCP, DefaultGateway, IPAddress and SubnetMask for one service into Params. It
    ''' returns True only when all four are read. A missing multi-string value converts to Nothing,
    ''' so the next .Length check throws and the function returns False, possibly with Params partly
    ''' filled.
    ''' </summary>
    Public Function GetTCPIPParameters(ByVal Servicename As String, ByRef Params As TCPIPParams) As Boolean
        Dim regTCPIP As String
        Dim regKeyTCPIP As RegistryKey
        Dim myDhcpEnabled As Object
        Dim myIpAddress As Object
        Dim myDefGateway As Object
        Dim mySubnetMask As Object

        regTCPIP = "SYSTEM\\CurrentControlSet\\Services\\" & Servicename & "\\Parameters\\Tcpip"
        regKeyTCPIP = Registry.LocalMachine.OpenSubKey(regTCPIP)

        ' If reg key is null, moved on to the next interface.
        If Not (regKeyTCPIP Is Nothing) Then
            ' Extract this instance's network configuration
            ' values from the Registry.
            Try
                myDhcpEnabled = regKeyTCPIP.GetValue("EnableDHCP")
                ' Under Option Strict Off, a stored nonzero DWORD converts to True and a missing
                ' value to False.
                Params.DHCPEnabled = CType(myDhcpEnabled, Boolean)
                myDefGateway = regKeyTCPIP.GetValue("DefaultGateway")
                Params.DefGateway = CType(myDefGateway, String())
                ' An empty list gets one placeholder entry, so callers can always read element 0
                ' after success.
                If Params.DefGateway.Length = 0 Then
                    ReDim Params.DefGateway(0)
                    Params.DefGateway(0) = "0.0.0.0"
                End If
                myIpAddress = regKeyTCPIP.GetValue("IPAddress")
                Params.IPAddress = CType(myIpAddress, String())
                If Params.IPAddress.Length = 0 Then
                    ReDim Params.IPAddress(0)
                    Params.IPAddress(0) = "0.0.0.0"

                End If
                mySubnetMask = regKeyTCPIP.GetValue("SubnetMask")
                Params.SubnetMask = CType(mySubnetMask, String())
                If Params.SubnetMask.Length = 0 Then
                    ReDim Params.SubnetMask(0)
                    Params.SubnetMask(0) = "255.255.255.255"
                End If
                GetTCPIPParameters = True
            Catch ex As Exception
                GetTCPIPParameters = False
            Finally
                ' The key is closed on both the success path and the exception path.
                regKeyTCPIP.Close()
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the three string arrays and EnableDHCP as 1 or 0 to the service's Tcpip key, opened
    ''' for writing. Writes happen in order, so an exception after the first SetValue leaves the
    ''' earlier values changed. A Nothing array makes SetValue throw, which ends in a message box
    ''' and False.
    ''' </summary>
    Public Function SetTCPIPParameters(ByVal Servicename As String, ByRef Params As TCPIPParams) As Boolean
        Dim regTCPIP As String
        Dim regKeyTCPIP As RegistryKey

        regTCPIP = "SYSTEM\\CurrentControlSet\\Services\\" & Servicename & "\\Parameters\\Tcpip"
        regKeyTCPIP = Registry.LocalMachine.OpenSubKey(regTCPIP, True)

        ' If reg key is null, moved on to the next interface.
        If Not (regKeyTCPIP Is Nothing) Then
            ' Write this instance's network configuration
            ' values to the Registry.
            Try
                ' RegistryKey.SetValue stores a String array as a multi-string value, the same
                ' form GetTCPIPParameters reads back.
                regKeyTCPIP.SetValue("DefaultGateway", Params.DefGateway)
                regKeyTCPIP.SetValue("IPAddress", Params.IPAddress)
                regKeyTCPIP.SetValue("SubnetMask", Params.SubnetMask)
                If Params.DHCPEnabled Then
                    ' An Integer argument is stored as a DWORD, which the read side converts back
                    ' to Boolean.
                    regKeyTCPIP.SetValue("EnableDHCP", 1)
                Else
                    regKeyTCPIP.SetValue("EnableDHCP", 0)
                End If
                SetTCPIPParameters = True
            Catch ex As Exception
                MsgBox(ex.ToString)
                SetTCPIPParameters = False
            Finally
                regKeyTCPIP.Close()
            End Try
        Else
            Return False
        End If
    End Function

#End Region

#Region "Type definitions for BF510 Startup Page"
    ''' <summary>
    ''' Two 32-bit fields packed with no padding give the 8-byte layout of the native LUID.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, Pack:=1)> _
        Public Structure LUID
        Public LowPart As Integer
        Public HighPart As Integer
    End Structure
    ' Values for managing NIC Properties
    <StructLayoutAttribute(LayoutKind.Sequential, Pack:=1)> _
         Public Structure LUID_AND_ATTRIBUTES
        ''' <summary>
        ''' With Pack 1 this struct is 12 bytes: the LUID followed by the attribute flags.
        ''' </summary>
        Public theLuid As LUID
        Public Attributes As Integer
    End Structure
    <StructLayoutAttribute(LayoutKind.Sequential, Pack:=1)> _
    Public Structure TOKEN_PRIVILEGES
        Dim PrivilegeCount As Integer
        Dim theLuid As LUID
        Dim Attributes As Integer
    End Structure
#End Region

End Module
End Namespace
