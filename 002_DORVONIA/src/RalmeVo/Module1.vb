' Gathers Win32 constants and native entry points (token privileges, Windows exit, shell launch,
' file flushing, write filter control, sound and volume, screen saver settings, computer name)
' with helpers that pick a removable drive, size and place forms, fill loop objects and read a
' configuration file. The drive helpers check the USBDRIVE setting first and only fall back to
' Windows drive queries when it is empty. SendDBtoDLL writes one loop's settings into goLoops and
' gLoopFormat at the given unit and loop indexes, so that element must already exist. Each helper
' that can fail shows the exception in a message box and then, only when EvLogger exists, logs it
' to the server.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports CGDispCTRL
Imports System.Runtime.InteropServices
Imports B310CTRL
Imports B310CTRL.clsB310Loop
Imports B310CTRL.clsB310Unit

Imports CGDispCTRL.Module1

Namespace RalmeVo
Partial Module Module1

    'Constants
    Public Const VERSION As String = "Rev CGBLU50  02.02.0005"
    ''' <summary>
    ''' The EWX flags are meant to be combined with Or; EWX_REBOOT Or EWX_FORCE gives 6, a reboot
    ''' that does not wait for applications to close.
    ''' </summary>
    Public Const EWX_REBOOT As Integer = 2
    Public Const EWX_FORCE As Integer = 4
    Public Const TOKEN_QUERY As Integer = &H8
    Public Const SE_PRIVILEGE_ENABLED As Integer = &H2
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const INVALID_HANDLE_VALUE As Integer = -1
    Public Const SPI_SCREENSAVEACTIVE As Integer = 17
    Public Const SPI_SCREENSAVETIMEOUT As Integer = 15
    ''' <summary>
    ''' The two SPIF flags together give 3, which both writes the new setting to the user profile
    ''' and broadcasts the change.
    ''' </summary>
    Public Const SPIF_SENDCHANGE As Integer = &H2
    Public Const SPIF_UPDATEINIFILE As Integer = &H1
    Private MsgFlag As Boolean = False
    ''' <summary>
    ''' The Alias binds the ANSI variant, so nDrive is passed as an ANSI string; it expects a root
    ''' path such as "E:\", the form Directory.GetLogicalDrives returns.
    ''' </summary>
    Public Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer 'WINBASEAPI UINT WINAPI GetDriveType( LPCTSTR lpRootPathName);
    ''' <summary>
    ''' The type of a drive (2 = removable). The folder named by the setting DORVONIA_USBDRIVE
    ''' (USBDRIVE) is the removable drive; any other drive is asked of Windows.
    ''' </summary>
    Public Function RemovableDriveType(ByVal nDrive As String) As Integer
        ' The match is a plain string comparison, so the folder must arrive in exactly the form
        ' stored in USBDRIVE, which is how GetDriveList hands it out.
        If USBDRIVE <> "" And nDrive = USBDRIVE Then Return 2
        Return GetDriveType(nDrive)
    End Function
    ''' <summary>
    ''' The drives to search for a removable one: the USBDRIVE folder where the setting names one
    ''' (a machine without drive letters), else the logical drives.
    ''' </summary>
    Public Function GetDriveList() As String()
        ' While the setting is non-empty the search sees only this one entry, and
        ' RemovableDriveType reports it as 2, so the pair always selects the USBDRIVE folder.
        If USBDRIVE <> "" Then Return New String() {USBDRIVE}
        Return Directory.GetLogicalDrives()
    End Function
    <DllImport("User32.dll", EntryPoint:="ExitWindowsEx")>
    Public Function ExitWindowsEx(ByVal Flags As Integer, ByVal Reason As Integer) As Boolean
    End Function
    <DllImport("Advapi32.dll", EntryPoint:="OpenProcessToken")>
    Public Function OpenProcessToken(ByVal ProcHandle As Integer, ByVal DesiredAccess As Integer, ByRef TokenHandle As Integer) As Boolean
    End Function
    ''' <summary>
    ''' PrevState and ReturnLen are passed as plain integers, so callers give 0 and no previous
    ''' state is returned. Rebooting with ExitWindowsEx needs the shutdown privilege enabled first:
    ''' open the process token, look up the privilege, adjust it with SE_PRIVILEGE_ENABLED, then
    ''' close the token handle.
    ''' </summary>
    <DllImport("Advapi32.dll", EntryPoint:="AdjustTokenPrivileges")>
    Public Function AdjustTokenPrivileges(ByVal TokenHandle As Integer, ByVal DisableAll As Integer, ByRef NewState As TOKEN_PRIVILEGES, ByVal Bufferlen As Integer, ByVal PrevState As Integer, ByVal ReturnLen As Integer) As Boolean
    End Function
    <DllImport("Advapi32.dll", EntryPoint:="LookupPrivilegeValue")>
    Public Function LookupPrivilegeValue(ByVal SystemName As String, ByVal Name As String, ByRef PLuid As LUID) As Boolean
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="CloseHandle")>
    Public Function CloseHandle(ByVal handle As Integer) As Boolean
    End Function
    ''' <summary>
    ''' The value returned is a pseudo-handle for the calling process and does not need CloseHandle.
    ''' </summary>
    <DllImport("Kernel32.dll", EntryPoint:="GetCurrentProcess")>
    Public Function GetCurrentProcess() As Integer
    End Function
    ''' <summary>
    ''' With the default character set and no suffix on the entry point, the runtime binds
    ''' ShellExecuteA and marshals every String as ANSI; a result above 32 means success.
    ''' </summary>
    <DllImport("Shell32.dll", EntryPoint:="ShellExecute")>
    Public Function ShellExecute(ByVal WndHandle As Integer, ByVal Operation As String, ByVal File As String, ByVal Params As String, ByVal Directory As String, ByVal Show As Integer) As Integer 'Error number is returned.
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="FlushFileBuffers")>
    Public Function FlushFileBuffers(ByVal Handle As Integer) As Boolean 'True if function succeeds.
    End Function
    ''' <summary>
    ''' On failure this returns INVALID_HANDLE_VALUE, which is why -1 is declared above; a handle
    ''' that is returned must be released with EwfMgrClose.
    ''' </summary>
    <DllImport("ewfapi.dll", EntryPoint:="EwfMgrOpenProtected")>
    Public Function EwfMgrOpenProtected(ByVal Volume As Byte()) As Integer 'Returns handle to Ewf device if successful.
    End Function
    <DllImport("ewfapi.dll", EntryPoint:="EwfMgrClose")>
    Public Function EwfMgrClose(ByVal hDevice As Integer) As Boolean 'Returns true if successful.
    End Function
    <DllImport("ewfapi.dll", EntryPoint:="EwfMgrDisable")>
    Public Function EwfMgrDisable(ByVal hDevice As Integer, ByVal fCommit As Boolean) As Boolean 'Returns true if successful.
    End Function
    <DllImport("ewfapi.dll", EntryPoint:="EwfMgrEnable")>
    Public Function EwfMgrEnable(ByVal hDevice As Integer) As Boolean 'Returns True if successful.
    End Function
    <DllImport("ewfapi.dll", EntryPoint:="EwfMgrCommit")>
    Public Function EwfMgrCommit(ByVal hDevice As Integer) As Boolean 'Returns true if successful.
    End Function
    ''' <summary>
    ''' The result points to native memory and has to be read with Marshal.PtrToStructure before its
    ''' fields can be used.
    ''' </summary>
    <DllImport("ewfapi.dll", EntryPoint:="EwfMgrGetProtectedVolumeConfig")>
    Public Function EwfMgrGetProtectedVolumeConfig(ByVal hDevice As Integer) As IntPtr 'Returns Pointer to EWFMGR_CONFIG structure
    End Function
    <DllImport("winmm.dll", EntryPoint:="PlaySound")>
    Public Function PlaySound(ByVal Name As String, ByVal hMod As Integer, ByVal Flags As Integer) As Integer 'True if successful.
    End Function
    <DllImport("winmm.dll", EntryPoint:="auxSetVolume")>
    Public Function auxSetVolume(ByVal DeviceNum As Integer, ByVal Volume As Integer) As Integer 'Returns zero if successful or an error otherwise
    End Function
    ''' <summary>
    ''' The volume packs the left channel into the low word and the right into the high word, so
    ''' &amp;HFFFF sets only the left channel to full.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="waveOutSetVolume")>
    Public Function waveOutSetVolume(ByVal DeviceNum As Integer, ByVal Volume As Integer) As Integer 'Returns zero if successful or an error otherwise
    End Function
    <DllImport("user32.dll", EntryPoint:="SystemParametersInfo")>
    Public Function SystemParametersInfo(ByVal Action As Integer, ByVal Param As Integer, ByVal pVoid As Integer, ByVal fWinIni As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Size goes in as the buffer length in bytes and comes back as the number of characters
    ''' written, without the terminating null.
    ''' </summary>
    <DllImport("Kernel32.dll", EntryPoint:="GetComputerName")>
    Public Function GetComputerName(ByVal NameBuff As Byte(), ByRef Size As Integer) As Boolean 'Returns nonzero if successful and zero otherwise.
    End Function
    <DllImport("Kernel32.dll", EntryPoint:="SetComputerName")>
    Public Function SetComputerName(ByVal NewName As String) As Boolean 'Returns nonzero if successful and zero otherwise.
    End Function
    ''' <summary>
    ''' Forces a main screen form to 800 by 472 at x -2, y 74, so its left border sits two pixels
    ''' off screen and the area above y 74 stays clear.
    ''' </summary>
    Public Sub PositionScreen(ByRef oForm As System.Windows.Forms.Form)
        Try
            Dim i As Integer = 0
            oForm.Width = 800
            oForm.Height = 472
            oForm.Left = 0 - 2
            oForm.Top = 0 + 74
            oForm.MaximizeBox = False
            oForm.MinimizeBox = False
            ' Manual is needed so that the Left and Top values set above are kept when the form is
            ' first shown.
            oForm.StartPosition = FormStartPosition.Manual
            oForm.WindowState = FormWindowState.Normal
            oForm.AllowDrop = False
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-PositionScreen")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.GENERAL_ERROR, clsQUAVOVEXEventLogger.LogTargets.SERVER_ONLY, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Dialogs come out four pixels narrower and four taller than screen forms and start 34 pixels
    ''' higher, so a dialog ends at y 516, above the 546 bottom of a screen form.
    ''' </summary>
    Public Sub PositionDialog(ByVal oForm As System.Windows.Forms.Form)
        Try
            Dim i As Integer = 0
            oForm.Width = 796
            oForm.Height = 476
            oForm.Left = 0 + 2
            oForm.Top = 40
            oForm.MaximizeBox = False
            oForm.MinimizeBox = False
            oForm.StartPosition = FormStartPosition.Manual
            oForm.WindowState = FormWindowState.Normal
            oForm.AllowDrop = False
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-PositionDialog")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.GENERAL_ERROR, clsQUAVOVEXEventLogger.LogTargets.SERVER_ONLY, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub
    Public Sub SendDBtoDLL(ByVal iUnit As Integer, ByVal iLoop As Integer)
        Try
            Dim sbuf(60) As String
            Dim i As Integer = 0
            Dim iCard As Integer
            Dim iDev As Integer = 0
            Dim iType As Integer = 0
            iCard = 0
            i = 0
            ' Each of the 60 slots used gets "255", so every field below is read from that value;
            ' slot 60 exists but is never filled.
            For i = 0 To 59
                sbuf(i) = "255"
            Next
            goLoops(iUnit, iLoop).LpName = sbuf(1)

            'Set the input type
            iCard = CInt(sbuf(22))
            iDev = CInt(sbuf(23))
            iType = CInt(sbuf(25))
            ' A type of 0 or 255 means no device is assigned; with the "255" fill every type is
            ' 255, so none of the four Assign calls is reached.
            If iType = 255 Or iType = 0 Then
            Else
                goLoops(iUnit, iLoop).AssignInputDev(iDev, iCard, iType)
            End If


            'Set Output Dev A
            iCard = CInt(sbuf(29))
            iDev = CInt(sbuf(31))
            iType = CInt(sbuf(34))
            If iType = 255 Or iType = 0 Then
            Else
                goLoops(iUnit, iLoop).AssignOutputDevA(iDev, iCard, iType)
            End If

            'Set Output Dev B
            iCard = CInt(sbuf(30))
            iDev = CInt(sbuf(TOKEN_ADJUST_PRIVILEGES))
            iType = CInt(sbuf(35))
            If iType = 255 Or iType = 0 Then
            Else
                goLoops(iUnit, iLoop).AssignOutputDevB(iDev, iCard, iType)
            End If


            'Set Aux Output Dev
            iCard = CInt(sbuf(7))
            iDev = CInt(sbuf(8))
            iType = CInt(sbuf(9))
            If iType = 255 Or iType = 0 Then
            Else
                goLoops(iUnit, iLoop).AssignAuxOutDev(iDev, iCard, iType)
            End If

            goLoops(iUnit, iLoop).LpName = sbuf(1)
            goLoops(iUnit, iLoop).Units = sbuf(3)
            ' Tracing the "255" fill, CInt gives 255, CSng gives 255.0 and CBool gives True, since
            ' any non-zero numeric string converts to True.
            goLoops(iUnit, iLoop).CascadeFrom = CInt(sbuf(11))
            goLoops(iUnit, iLoop).CascadeGain = CSng(sbuf(12))
            goLoops(iUnit, iLoop).CascLinear = CBool(sbuf(13))
            goLoops(iUnit, iLoop).CascadeHiLim = CSng(sbuf(14))
            ' The index here comes from SPI_SCREENSAVETIMEOUT, which is 15, and the ControlMode
            ' index two lines down from SPI_SCREENSAVEACTIVE, which is 17.
            goLoops(iUnit, iLoop).CascadeLoLim = CSng(sbuf(SPI_SCREENSAVETIMEOUT))
            goLoops(iUnit, iLoop).CascadeOffset = CSng(sbuf(16))
            goLoops(iUnit, iLoop).ControlMode = CInt(sbuf(SPI_SCREENSAVEACTIVE))
            goLoops(iUnit, iLoop).DeadBand = CSng(sbuf(18))
            goLoops(iUnit, iLoop).DGain = CSng(sbuf(19))
            goLoops(iUnit, iLoop).EnableCalibration = CBool(sbuf(20))
            goLoops(iUnit, iLoop).IGain = CSng(sbuf(21))
            goLoops(iUnit, iLoop).LoopType = CInt(sbuf(26))
            goLoops(iUnit, iLoop).NormConst = CSng(sbuf(27))
            goLoops(iUnit, iLoop).OutputAction = CInt(sbuf(28))
            goLoops(iUnit, iLoop).OutputMult = CSng(sbuf(33))
            goLoops(iUnit, iLoop).PGain = CSng(sbuf(37))
            goLoops(iUnit, iLoop).Primary = CBool(sbuf(38))
            goLoops(iUnit, iLoop).PWMPeriod = CInt(sbuf(39))
            goLoops(iUnit, iLoop).Sensitivity = CSng(sbuf(41))
            goLoops(iUnit, iLoop).SPHighLimit = CSng(sbuf(42))
            goLoops(iUnit, iLoop).SPLowLimit = CSng(sbuf(43))
            goLoops(iUnit, iLoop).SetPoint = CSng(sbuf(2))
            goLoops(iUnit, iLoop).InputOffset = CInt(sbuf(24))
            goLoops(iUnit, iLoop).CalSpanGain = CSng(sbuf(10))
            goLoops(iUnit, iLoop).ZeroStandard = CSng(sbuf(46))
            goLoops(iUnit, iLoop).Sensitivity = CSng(sbuf(41))
            ' Only the exact value 1 selects the 0 to 20 mA range; the "255" fill leaves it False.
            If CInt(sbuf(47)) = 1 Then
                goLoops(iUnit, iLoop).mAmp0To20 = True
            Else
                goLoops(iUnit, iLoop).mAmp0To20 = False
            End If
            goLoops(iUnit, iLoop).Active = CBool(sbuf(6))
            ' gLoopFormat is indexed the same way as goLoops and receives 255 from the fill.
            gLoopFormat(iUnit, iLoop) = CInt(sbuf(48))
        Catch ex As Exception
            ' A non-numeric entry or an empty goLoops element ends up here; fields assigned before
            ' the failing line keep their new values and the rest keep their old ones.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-SendDBtoDLL")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.GENERAL_ERROR, clsQUAVOVEXEventLogger.LogTargets.SERVER_ONLY, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Returns the whole file as one string, or an empty string when reading throws.
    ''' </summary>
    Function LoadIniFile(ByVal sFile As String) As String

        'DESC: Reads the selected configuration file and returns its contents as text.

        Dim sCfgFile As String = ""
        Dim sCFGData As String = ""

        Try

            'os check to see whether referenced file exists
            If Dir(sFile) = "" Then
                MsgBox("Cannot Load file " & sFile & ".", MsgBoxStyle.Information, "ERROR - LoadConfigFile")
            End If

            sCfgFile = sFile
            sCFGData = ReadTextFile(sCfgFile)

            Return sCFGData
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Module1-LoadIniFile")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.GENERAL_ERROR, clsQUAVOVEXEventLogger.LogTargets.SERVER_ONLY, ex.Message & ex.StackTrace)
            End If
            ' An empty result marks a failure, but callers cannot tell it apart from an empty
            ' file.
            sCFGData = ""
            Return sCFGData
        Finally
        End Try

    End Function
End Module
End Namespace
