Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports B310CTRL
Imports B310CTRL.clsB310Loop

Namespace RalmeVo
Partial Module Module1

    ''' <summary>
    ''' Forces a written file out of the cache onto the disk (compact flash behind the write filter).
    ''' The kernel32 flush is Windows-only; elsewhere the managed flush alone runs.
    ''' </summary>
    Public Sub FlushFileToDisk(ByVal sFile As String)
        Dim oStream As FileStream = Nothing
        Try
            oStream = New FileStream(sFile, FileMode.Open, FileAccess.ReadWrite)
            oStream.Flush()
            FlushFileBuffers(oStream.SafeFileHandle.DangerousGetHandle().ToInt32())
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Warning, clsQUAVOVEXEventLogger.LogTargets.File, "FlushFileToDisk " & sFile & ": " & ex.Message)
        Finally
            If oStream IsNot Nothing Then oStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads Item from [Section] of the unit's calibration backup file; "" when the file, the
    ''' section or the item is missing. The reader paired with SaveCalibrationValue.
    ''' </summary>
    Public Function GetCalibrationItem(ByVal Unit As Integer, ByVal Section As String, ByVal Item As String) As String
        Dim CalFilePath As String = WRITEDRIVE & "Active\CalibrationBackup" & CStr(Unit) & ".dat"
        Dim FileText, Paragraph As String
        Dim SectBegins, NextSection As Integer
        Try
            If Not File.Exists(CalFilePath) Then Return ""
            FileText = ReadTextFile(CalFilePath)
            SectBegins = InStr(FileText, "[" & Section & "]")
            If SectBegins = 0 Then Return ""
            SectBegins = SectBegins + Len(Section) + 2
            NextSection = InStr(SectBegins, FileText, "[")
            If NextSection = 0 Then
                Paragraph = Mid(FileText, SectBegins)
            Else
                Paragraph = Mid(FileText, SectBegins, NextSection - SectBegins)
            End If
            For Each sLine As String In Split(Paragraph, vbCrLf)
                If Left(sLine, Len(Item) + 1) = Item & "=" Then Return Mid(sLine, Len(Item) + 2)
            Next
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Checks the unit's CONTROL file: it must hold the [CONTROLLER] section, the 32 loop sections
    ''' and [END]. A file that does not is replaced by the default file (gsDefFile).
    ''' </summary>
    Public Sub ValidateConfigFile(ByVal iUnit As Integer)
        Dim sFile As String = WRITEDRIVE & "Active\CONTROL" & CStr(iUnit) & ".CFG"
        Dim sText As String
        Dim bValid As Boolean
        Dim iLp As Integer
        Try
            sText = ReadTextFile(sFile)
            bValid = InStr(sText, "[CONTROLLER]") > 0 And InStr(sText, "[END]") > 0
            For iLp = 0 To 31
                If InStr(sText, "[" & Format(iLp, "00") & "]") = 0 Then bValid = False
            Next
            If Not bValid Then
                If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Warning, clsQUAVOVEXEventLogger.LogTargets.File, sFile & " not valid, replaced by " & gsDefFile)
                FileCopy(gsDefFile, sFile)
                FlushFileToDisk(sFile)
                DefaultStart = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-ValidateConfigFile")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes one loop's stored settings from the unit's CONTROL file into goLoops(iUnit, iLoop):
    ''' the I/O assignments (module, device, type), then the loop values.
    ''' </summary>
    Public Sub SendFileDBtoDLL(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Dim sSect As String
        Dim iType As Integer
        Try
            If goLoops(iUnit, iLoop) Is Nothing Then Exit Sub
            sSect = GetLoopSection(ReadTextFile(WRITEDRIVE & "Active\CONTROL" & CStr(iUnit) & ".CFG"), iLoop)
            If sSect = "" Then Exit Sub

            With goLoops(iUnit, iLoop)
                .LpName = GetString(sSect, "Loopname")
                .Units = GetString(sSect, "Units")
                .LoopType = CInt(GetString(sSect, "LoopType"))
                ' A type of 255 or 0 leaves the device unassigned, as in SendDBtoDLL.
                iType = CInt(GetString(sSect, "InputType"))
                If iType <> 255 And iType <> 0 Then .AssignInputDev(CInt(GetString(sSect, "InputModule")), CInt(GetString(sSect, "InputDevice")), iType)
                iType = CInt(GetString(sSect, "OutputTypeA"))
                If iType <> 255 And iType <> 0 Then .AssignOutputDevA(CInt(GetString(sSect, "OutputModuleA")), CInt(GetString(sSect, "OutputADevice")), iType)
                iType = CInt(GetString(sSect, "OutputTypeB"))
                If iType <> 255 And iType <> 0 Then .AssignOutputDevB(CInt(GetString(sSect, "OutputModuleB")), CInt(GetString(sSect, "OutputBDevice")), iType)
                iType = CInt(GetString(sSect, "AuxOutType"))
                If iType <> 255 And iType <> 0 Then .AssignAuxOutDev(CInt(GetString(sSect, "AuxOutputModule")), CInt(GetString(sSect, "AuxOutputDevice")), iType)
                .OutputAction = CInt(GetString(sSect, "OutputAction"))
                .OutputMult = CSng(GetString(sSect, "OutputMult"))
                .InputOffset = CInt(GetString(sSect, "InputOffset"))
                .DisplayNumber = CInt(GetString(sSect, "Dispnum"))
                .DecimalPlaces = CInt(GetString(sSect, "DecimalPlaces"))
                gLoopFormat(iUnit, iLoop) = .DecimalPlaces
                .Primary = CInt(GetString(sSect, "Primary1")) <> 0
                .CalSpanGain = CSng(GetString(sSect, "CalSpanGain"))
                .ZeroStandard = CSng(GetString(sSect, "ZeroStandard"))
                .PumpCalFlowRate = CDbl(GetString(sSect, "CalFlowRate"))
                .PumpTotalFlowRate = CDbl(GetString(sSect, "TotalFlowRate"))
                .FilterBand = CSng(GetString(sSect, "FilterBand"))
                .FilterGain = CSng(GetString(sSect, "FilterGain"))
                .PGain = CSng(GetString(sSect, "PGain"))
                .IGain = CSng(GetString(sSect, "IGain"))
                .DGain = CSng(GetString(sSect, "DGain"))
                .DeadBand = CSng(GetString(sSect, "Deadband"))
                .NormConst = CSng(GetString(sSect, "NormConst"))
                .Sensitivity = CSng(GetString(sSect, "Sensitivity"))
                .OnModeScale = CSng(GetString(sSect, "OnModeScale"))
                .AgitBoostStart = CSng(GetString(sSect, "AgitBoostStart"))
                .AgitBoostInc = CSng(GetString(sSect, "AgitBoostInc"))
                .PumpMode = CInt(GetString(sSect, "PumpMode"))
                .PumpAssign = CInt(GetString(sSect, "PumpAsgn"))
                .PWMPeriod = CInt(GetString(sSect, "PWMPeriod"))
                ' A serial loop's instrument: its config file in the program drive's SERIALCFG folder.
                If GetString(sSect, "SerialConfigFile") <> "" Then .SerialConfigFile = READDRIVE & "DORVONIA\SERIALCFG\" & GetString(sSect, "SerialConfigFile")
                .mAmp0To20 = CInt(GetString(sSect, "mAmp0To20")) = 1
                .EnableCalibration = CInt(GetString(sSect, "EnableCalibration")) <> 0
                .SPHighLimit = CSng(GetString(sSect, "SetpointHighLimit"))
                .SPLowLimit = CSng(GetString(sSect, "SetpointLowLimit"))
                .SetPoint = CSng(GetString(sSect, "Setpoint"))
                .DisplayHighLimit = CDbl(GetString(sSect, "DisplayHighLimit"))
                .DisplayLowLimit = CDbl(GetString(sSect, "DisplayLowLimit"))
                .TrendColor = CInt(GetString(sSect, "TrendColor"))
                .TrendHighLimit = CDbl(GetString(sSect, "TrendHigh"))
                .TrendLowLimit = CDbl(GetString(sSect, "TrendLow"))
                .ABSHighLimit = CDbl(GetString(sSect, "ABSHigh"))
                .ABSLowLimit = CDbl(GetString(sSect, "ABSLow"))
                .ABSEnable = CInt(GetString(sSect, "ABSEnable")) <> 0
                .ABSAudible = CInt(GetString(sSect, "ABSAudible")) <> 0
                .DEVHighLimit = CDbl(GetString(sSect, "DEVHigh"))
                .DEVLowLimit = CDbl(GetString(sSect, "DEVLow"))
                .DEVEnable = CInt(GetString(sSect, "DEVEnable")) <> 0
                .DEVAudible = CInt(GetString(sSect, "DEVAudible")) <> 0
                .CascadeFrom = CInt(GetString(sSect, "CascadeFrom"))
                .CascadeGain = CSng(GetString(sSect, "CascadeGain"))
                .CascadeOffset = CSng(GetString(sSect, "CascadeOffset"))
                .CascadeLoLim = CSng(GetString(sSect, "CascadeLowLimit"))
                .CascadeHiLim = CSng(GetString(sSect, "CascadeHighLimit"))
                .CascLinear = CInt(GetString(sSect, "CascadeLinear")) <> 0
                .CascadeEnable = CInt(GetString(sSect, "CascadeEnable")) <> 0
                gAlmShut(iUnit, iLoop) = GetString(sSect, "ShutDown")
                BuildShutDnMask(iUnit, iLoop)
                .Active = CInt(GetString(sSect, "Active")) <> 0
                .ControlMode = CInt(GetString(sSect, "ControlMode"))
            End With
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SendFileDBtoDLL")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Factory default of one loop setting for a default gain set: the value the unit's default
    ''' CONTROL file (gsDefFile) holds for the first loop of that type.
    ''' </summary>
    Public Function GetDefGain(ByVal UnitType As Integer, ByVal Ferm As Boolean, ByVal LoopType As Integer, ByVal VesselSize As Integer, ByVal sKey As String) As Double
        Dim sText, sSect, sVal As String
        Dim iLp As Integer
        Try
            If LoopType = LoopTypeValues.ltTCarp Then LoopType = LpType.LT_PH
            If LoopType = LoopTypeValues.ltTEthanol Then LoopType = LpType.LT_AGIT
            sText = ReadTextFile(gsDefFile)
            For iLp = 0 To 31
                sSect = GetLoopSection(sText, iLp)
                If GetString(sSect, "LoopType") = CStr(LoopType) Then
                    sVal = GetString(sSect, sKey)
                    If IsNumeric(sVal) Then Return CDbl(sVal)
                    Exit For
                End If
            Next
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The single board computer's model, from WMI (Win32_BaseBoard.Product); "" where WMI is not
    ''' available.
    ''' </summary>
    Public Function GetSBCType() As String
        Try
            Dim oSearch As New ManagementObjectSearcher("SELECT Product FROM Win32_BaseBoard")
            For Each oBoard As ManagementObject In oSearch.Get()
                Return CStr(oBoard("Product")).Trim()
            Next
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Warning, clsQUAVOVEXEventLogger.LogTargets.File, "GetSBCType: " & ex.Message)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Makes sure the enhanced write filter protects the C: volume: a disabled filter is enabled
    ''' (from the next boot on). Only Windows Embedded has ewfapi.
    ''' </summary>
    Public Sub CheckEWFStatus()
        Dim fileNamePtr() As Byte
        Dim hEwf As Integer
        Dim pConfig As IntPtr
        Try
            ReDim fileNamePtr(20 * 2)
            BuildUnicodeArray("\\.\C:", fileNamePtr)
            hEwf = EwfMgrOpenProtected(fileNamePtr)
            If hEwf = INVALID_HANDLE_VALUE Then Exit Sub
            pConfig = EwfMgrGetProtectedVolumeConfig(hEwf)
            ' EWF_VOLUME_CONFIG starts with the type and then the state, where 1 is disabled.
            If pConfig <> IntPtr.Zero AndAlso Marshal.ReadInt32(pConfig, 4) = 1 Then EwfMgrEnable(hEwf)
            EwfMgrClose(hEwf)
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Warning, clsQUAVOVEXEventLogger.LogTargets.File, "CheckEWFStatus: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts the panel PC: takes the shutdown privilege and calls ExitWindowsEx.
    ''' </summary>
    Public Sub RebootComputer()
        Dim hToken As Integer
        Dim tp As TOKEN_PRIVILEGES
        Try
            If OpenProcessToken(GetCurrentProcess(), TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, hToken) Then
                LookupPrivilegeValue("", "SeShutdownPrivilege", tp.theLuid)
                tp.PrivilegeCount = 1
                tp.Attributes = SE_PRIVILEGE_ENABLED
                AdjustTokenPrivileges(hToken, 0, tp, 0, 0, 0)
                CloseHandle(hToken)
            End If
            ExitWindowsEx(EWX_REBOOT Or EWX_FORCE, 0)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR:Module1-RebootComputer")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for user name and password (frmkbd) and logs the user on. A wrong name or password is
    ''' refused: nobody stays logged on and the protected buttons stay off. Cancel keeps a logged-on
    ''' user's level; with nobody logged on it leaves the program as a refusal does.
    ''' </summary>
    Public Sub DoLogonDialog()
        Dim kbdForm As New frmkbd
        Dim oUser As clsUserInfo = Nothing
        Try
            If gSecurityObj Is Nothing Then Exit Sub
            kbdForm.Visible = False
            kbdForm.Logon = True
            kbdForm.SetExistingValue("Log On", "")
            kbdForm.ShowDialog()
            If kbdForm.Cancel And gSecurityObj.CurrentUser IsNot Nothing Then Exit Sub
            If Not kbdForm.Cancel Then oUser = gSecurityObj.Logon(kbdForm.UserName, kbdForm.Password)
            LogOffTimer = 0
            If oUser Is Nothing Then
                CurrentPrivilegeLevel = PL_NONE
                If Not MainForm Is Nothing Then MainForm.SetMainButtonEnable(False)
                If Not kbdForm.Cancel Then MsgBox("Invalid user name or password - not logged on", MsgBoxStyle.OkOnly, "Vessora Security System")
            Else
                CurrentPrivilegeLevel = oUser.PrivilegeLevel
                If Not MainForm Is Nothing Then MainForm.SetMainButtonEnable(True)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR:Module1-DoLogonDialog")
        Finally
            kbdForm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Leaves maintenance mode: clears its flags and timer and turns the event log back to its
    ''' normal filter.
    ''' </summary>
    Public Sub SetNormalMode()
        MaintModeTimer = 0
        EngMaintMode = False
        If Not objController(0) Is Nothing Then objController(0).MaintenanceMode = False
        If Not EvLogger Is Nothing Then EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.LOG_INFO
    End Sub

    ''' <summary>
    ''' Takes a loop out of service: mode Off and inactive, in the loop object and in the CONTROL
    ''' file (Flush is passed on to the last write). Its module devices are given back, so that the
    ''' loops loaded into the slots next can take them.
    ''' </summary>
    Public Sub RemoveLoop(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal Flush As Boolean)
        Try
            If bHasHdw Then goLoops(iUnit, iLoop).ControlMode = ContMode.CM_OFF
            If bHasHdw Then
                goLoops(iUnit, iLoop).ReleaseInputDevice()
                goLoops(iUnit, iLoop).ReleaseOutputDevA()
                goLoops(iUnit, iLoop).ReleaseOutputDevB()
            End If
            SaveDBValue(iUnit, iLoop, "ControlMode", CStr(ContMode.CM_OFF), False)
            ChangeLoopActive(iUnit, iLoop, 0, Flush)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-RemoveLoop")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' True when a plug and play device whose name contains sName is present (WMI
    ''' Win32_PnPEntity); False where WMI is not available.
    ''' </summary>
    Public Function IsUSBDevicePresent(ByVal sName As String) As Boolean
        Try
            Dim oSearch As New ManagementObjectSearcher("SELECT Name FROM Win32_PnPEntity")
            For Each oDev As ManagementObject In oSearch.Get()
                If InStr(CStr(oDev("Name")), sName, CompareMethod.Text) > 0 Then Return True
            Next
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Warning, clsQUAVOVEXEventLogger.LogTargets.File, "IsUSBDevicePresent: " & ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Fills bArray with sText as UTF-16 (two bytes a character, low byte first) for the wide
    ''' string calls of ewfapi; the rest of the array stays zero, which ends the string.
    ''' </summary>
    Public Sub BuildUnicodeArray(ByVal sText As String, ByVal bArray() As Byte)
        Dim i As Integer
        For i = 0 To Len(sText) - 1
            If 2 * i + 1 > UBound(bArray) Then Exit For
            bArray(2 * i) = AscW(sText.Chars(i)) And &HFF
            bArray(2 * i + 1) = (AscW(sText.Chars(i)) >> 8) And &HFF
        Next
    End Sub

    ''' <summary>
    ''' The gas a mixing loop doses, as clsB310Loop.OutDevices (0 CO2, 1 N2, 2 O2, 3 air): the TMFC
    ''' gas flow loops by their name, sparge loops by their output A device; -1 for other loops.
    ''' </summary>
    Public Function GetMixLoopGas(ByVal iUnit As Integer, ByVal iLoop As Integer) As Integer
        Dim sName As String = goLoops(iUnit, iLoop).LpName
        If goLoops(iUnit, iLoop).LoopType = LpType.LT_ANALOG Then
            If Strings.Left(sName, 3) = "CO2" Then Return OutDevices.OD_CO2Out
            If Strings.Left(sName, 2) = "N2" Then Return OutDevices.OD_N2Out
            If Strings.Left(sName, 2) = "O2" Then Return OutDevices.OD_O2Out
            If Strings.Left(sName, 3) = "Air" Then Return OutDevices.OD_AirOut
        ElseIf goLoops(iUnit, iLoop).LoopType = LpType.LT_GAS Then
            Return goLoops(iUnit, iLoop).OutputADevice
        End If
        Return -1
    End Function

End Module
End Namespace
