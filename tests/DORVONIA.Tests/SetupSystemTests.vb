''' <summary>
''' The setup screen's system, admin and maintenance pages through frmTabSetup as frmMain opens it:
''' language, date and time, touchscreen calibration, computer name, update and backup from the USB
''' drive (the folder the fixture names as removable drive), users, maintenance key, status window, log
''' filter, volume, exit and factory default. Each test leaves the program as it found it.
''' </summary>
<Collection("App")>
Public Class SetupSystemTests
    Private ReadOnly App As AppFixture
    ''' <summary>
    ''' Path separator as a string, for building paths under the write drive and USB folder.
    ''' </summary>
    Private ReadOnly S As String = IO.Path.DirectorySeparatorChar

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
    End Sub

    ' Opens Setup from the main window on page iTab.
    Private Function OpenSetup(ByVal iTab As Integer) As frmTabSetup
        ' Each call starts from the main window, so a Setup screen already open is left and a
        ' fresh one opened.
        App.OnUi(Sub()
                     CurrentPrivilegeLevel = PL_ADMIN
                     AppFixture.Tap(App.Main.btnMain)
                     AppFixture.Tap(App.Main.btnSetup)
                 End Sub)
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmTabSetup))
        Dim frm As frmTabSetup = App.OnUi(Function() CType(CurrentForm, frmTabSetup))
        ' The page is chosen after the form is current, on the form just found.
        App.OnUi(Sub() frm.tabSetup.SelectedIndex = iTab)
        Return frm
    End Function

    Private Sub CloseSetup()
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnMain))
    End Sub

    ''' <summary>
    ''' True once any message box text the fixture recorded contains sText; WaitFor allows for boxes
    ''' shown after the call.
    ''' </summary>
    Private Function Box(ByVal sText As String) As Boolean
        Return App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.Contains(sText)))
    End Function

    ' The removable (USB) drive's folder, as the setting DORVONIA_USBDRIVE names it.
    Private Function Usb() As String
        Return App.OnUi(Function() USBDRIVE)
    End Function

    <Fact>
    Public Sub EachLanguageOfTheComboIsSavedShownInItsTextsAndReopensSelected()
        Dim sCfg As String = App.WriteDrive & "Active" & S & "DORVONIA.CFG"
        Try
            ' Each tuple holds the combo index, the name saved in DORVONIA.CFG and the controller
            ' tab's text in that language.
            For Each t In {Tuple.Create(1, "German", "Regler"), Tuple.Create(2, "French", "Contrôleur"), Tuple.Create(3, "Spanish", "Controlador")}
                Dim frm = OpenSetup(2)
                ' Selecting a language saves it at once, without a Done.
                App.OnUi(Sub() frm.cmbLanguage.SelectedIndex = t.Item1)
                Assert.Equal(t.Item2, App.OnUi(Function() MainIni.Language))
                Assert.Contains("Language=" & t.Item2, IO.File.ReadAllText(sCfg))
                Assert.Equal(t.Item3, App.OnUi(Function() frm.tabController.Text))
                ' A new screen selects the saved language again (it threw for these three).
                frm = OpenSetup(2)
                Assert.Equal(t.Item1, App.OnUi(Function() frm.cmbLanguage.SelectedIndex))
                ' Reopening must not add entries: the combo keeps its 4 languages.
                Assert.Equal(4, App.OnUi(Function() frm.cmbLanguage.Items.Count))
            Next
        Finally
            ' Finally reopens the page and selects index 0, which the check after it expects as
            ' English in the file.
            Dim frm = OpenSetup(2)
            App.OnUi(Sub() frm.cmbLanguage.SelectedIndex = 0)
            CloseSetup()
        End Try
        Assert.Contains("Language=English", IO.File.ReadAllText(sCfg))
        ' No selection or reopen may end in an unhandled-exception box.
        Assert.DoesNotContain(App.BoxesSeen(), Function(s) s.StartsWith("Unhandled"))
    End Sub

    <Fact>
    Public Sub SettingTheClockFailsInsideItsTryAndARejectedDayIsMarkedRed()
        Dim frm = OpenSetup(2)
        Try
            ' The first tick of the screen's timer shows the present date and time.
            Assert.True(App.WaitFor(Function() frm.txtYear.Text = CStr(Now.Year)))
            App.OnUi(Sub()
                         ' Day 31 with the month at index 1 is expected to be refused and the day
                         ' box turned red.
                         frm.txtDay.Text = "31"
                         frm.cmbMonth.SelectedIndex = 1
                         AppFixture.Tap(frm.cmdSetTime)
                     End Sub)
            Assert.Equal(System.Drawing.Color.Red, App.OnUi(Function() frm.txtDay.ForeColor))
            App.OnUi(Sub()
                         ' Day 28 is accepted, so the code goes on to set the clock.
                         frm.txtDay.Text = "28"
                         AppFixture.Tap(frm.cmdSetTime)
                     End Sub)
            ' Mono can't set the system clock: the code's own Try shows its box.
            Assert.True(Box("ERROR:SaveNewTime"))
            ' After the failed set, the button is MediumBlue.
            Assert.Equal(System.Drawing.Color.MediumBlue, App.OnUi(Function() frm.cmdSetTime.BackColor))
        Finally
            CloseSetup()
        End Try
    End Sub

    <Fact>
    Public Sub TouchscreenCalibrationAndComputerNameFailInsideTheirTryAndTheProgramGoesOn()
        Dim frm = OpenSetup(2)
        Try
            App.OnUi(Sub() AppFixture.Tap(frm.cmdCal))
            ' The missing library is reported in a box, and the main window stays visible.
            Assert.True(Box("Error in ELO Cal: System.DllNotFoundException: ewfapi"))
            Assert.True(App.OnUi(Function() App.Main.Visible))
            App.OnUi(Sub()
                         ' The computer name is on page 3.
                         frm.tabSetup.SelectedIndex = 3
                         frm.txtCompName.Text = "STATION2"
                         AppFixture.Tap(frm.btnSetCompName)
                     End Sub)
            ' A name that isn't set neither commits nor restarts: the bus runs on.
            Assert.Equal("Active", App.OnUi(Function() objControlBus.Status))
            Assert.DoesNotContain(App.BoxesSeen(), Function(s) s.StartsWith("Unhandled") Or s.Contains("Master Station name has been changed"))
        Finally
            CloseSetup()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateListsTheUsbUpdateFolderAndBackupCopiesRecipesConfigurationAndProgramDrive()
        Dim sUsb As String = Usb()
        ' An update folder on the USB folder that Refresh should list.
        IO.Directory.CreateDirectory(sUsb & "UPDATE_V9")
        ' A recipe whose content "x" must turn up unchanged in the backup.
        IO.File.WriteAllText(App.WriteDrive & "RECIPES" & S & "BKTEST.rcp", "x")
        Dim frm = OpenSetup(2)
        Try
            App.OnUi(Sub() AppFixture.Tap(frm.cmdRefresh))
            Assert.Equal({sUsb & "UPDATE_V9"}, App.OnUi(Function() frm.lstUpdateFiles.Items.Cast(Of String).ToArray()))
            ' The update asks first; without a Yes nothing is copied and the program stays.
            App.OnUi(Sub() frm.lstUpdateFiles.SelectedIndex = 0)
            App.OnUiLater(Sub() AppFixture.Tap(frm.cmdUpdate))
            Assert.True(Box("Update the software from the USB drive?"))
            ' No UPDATE folder under the write drive: nothing was copied.
            Assert.False(IO.Directory.Exists(App.WriteDrive & "UPDATE"))
            App.OnUi(Sub()
                         AppFixture.Tap(frm.cmdBkup)
                         ' Backing up everything copies recipes, the active configuration and the
                         ' locked program files.
                         AppFixture.Tap(frm.chkBkupAll)
                         AppFixture.Tap(frm.cmdBkSav)
                     End Sub)
            Assert.Equal("x", IO.File.ReadAllText(sUsb & "RECIPES" & S & "BKTEST.rcp"))
            Assert.Equal(IO.File.ReadAllText(App.WriteDrive & "Active" & S & "DORVONIA.CFG"), IO.File.ReadAllText(sUsb & "ACTIVECFG" & S & "DORVONIA.CFG"))
            Assert.True(IO.File.Exists(sUsb & "NBSCTLDIR" & S & "Locked" & S & "DORVONIA.DEF"))
            ' The USB folder is taken as the drive, so no insert request appears.
            Assert.DoesNotContain(App.BoxesSeen(), Function(s) s.Contains("Insert the USB backup device"))
        Finally
            CloseSetup()
            IO.File.Delete(App.WriteDrive & "RECIPES" & S & "BKTEST.rcp")
            ' All folders the test or the backup made on the USB folder are removed.
            For Each sDir In {"UPDATE_V9", "RECIPES", "ACTIVECFG", "NBSCTLDIR"}
                If IO.Directory.Exists(sUsb & sDir) Then IO.Directory.Delete(sUsb & sDir, True)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub AdminPageAddsPromotesDemotesAndRemovesUsersInTheUsersFile()
        Dim sDat As String = App.WriteDrive & "Active" & S & "SecurityInfo.dat"
        Dim sBak As String = App.WriteDrive & "Active" & S & "SecurityInfo.bak"
        ' Security state, presence of the backup file and log-off time are kept so Finally can
        ' restore them.
        Dim bWasOn As Boolean = App.OnUi(Function() gSecurityObj.Enabled)
        Dim bBak As Boolean = IO.File.Exists(sBak)
        Dim iLogOff As Integer = App.OnUi(Function() gLogOffTime)
        ' Logged on as Admin so the admin page allows user changes.
        App.OnUi(Sub() gSecurityObj.Logon("Admin", "ADMIN"))
        Dim frm = OpenSetup(4)
        Try
            App.OnUi(Sub() frm.chkEnSec.Checked = True)
            Assert.True(App.OnUi(Function() gSecurityObj.Enabled))
            AddUser(frm, "")
            Assert.True(Box("Please enter a non-empty user name."))
            ' The name "svc1" is listed upper-cased as SVC1.
            AddUser(frm, "svc1")
            Assert.Contains("SVC1", App.OnUi(Function() frm.lstOper.Items.Cast(Of String).ToList()))
            App.OnUi(Sub()
                         AppFixture.Tap(frm.btnOtoS)
                         ' The user is promoted from operator to supervisor, then from supervisor
                         ' to admin.
                         AppFixture.Tap(frm.btnStoA)
                     End Sub)
            ' A new clsSecurity reads the users file, so this checks the saved level and not only
            ' memory.
            Assert.Equal(PL_ADMIN, New clsSecurity().GetUserByName("SVC1").PrivilegeLevel)
            App.OnUi(Sub()
                         AppFixture.Tap(frm.btnAtoS)
                         ' Log-off choice index 2 gives 15 minutes, 900 s.
                         frm.ComboBox1.SelectedIndex = 2
                     End Sub)
            Assert.Equal(15 * 60, App.OnUi(Function() gLogOffTime))
            ' The users file read as at a restart: security on, the user a supervisor.
            Dim oRead As New clsSecurity()
            Assert.True(oRead.Enabled)
            Assert.Equal(PL_SUPV, oRead.GetUserByName("SVC1").PrivilegeLevel)
            Assert.Equal("pw", oRead.GetUserByName("SVC1").Password)
            App.OnUi(Sub() frm.lstSupv.SelectedIndex = frm.lstSupv.Items.IndexOf("SVC1"))
            ' Removal asks first, so the tap is queued and the question awaited.
            App.OnUiLater(Sub() AppFixture.Tap(frm.btnRmvUsr))
            Assert.True(Box("Are you sure you want to remove user SVC1"))
            ' The user goes from memory, and a fresh read of the file no longer finds it.
            Assert.True(App.WaitFor(Function() gSecurityObj.GetUserByName("SVC1") Is Nothing))
            Assert.Null(New clsSecurity().GetUserByName("SVC1"))
        Finally
            App.OnUi(Sub()
                         gLogOffTime = iLogOff
                         ' Security returns to its starting state.
                         frm.chkEnSec.Checked = bWasOn
                     End Sub)
            CloseSetup()
            ' The backup file is deleted only if the test made it.
            If Not bBak And IO.File.Exists(sBak) Then IO.File.Delete(sBak)
        End Try
        ' The users file exists exactly when security was on at the start.
        Assert.Equal(bWasOn, IO.File.Exists(sDat))
    End Sub

    Private Sub AddUser(ByVal frm As frmTabSetup, ByVal sName As String)
        ' Keyboard answers three prompts in turn: name, password and its confirmation.
        App.Keyboard(Sub() AppFixture.Tap(frm.btnAddUsr), sName, "pw", "pw")
    End Sub

    <Fact>
    Public Sub MaintenanceModeNeedsTheKeyAndShowsStatusServiceExitAndVolume()
        Dim frm = OpenSetup(2)
        Try
            ' The key is searched on the drives Windows calls removable, which this machine lacks.
            App.OnUi(Sub() AppFixture.Tap(frm.cmdMaint))
            Assert.True(Box("A USB Maintenance key is required"))
            ' Without a key the maintenance timer stays 0.
            Assert.Equal(0, App.OnUi(Function() MaintModeTimer))
            ' Maintenance mode as the key gives it: the page opens with its maintenance buttons.
            Dim sKey As String = Usb() & "MaintFolder"
            IO.Directory.CreateDirectory(sKey)
            ' Not a key: the test begins behind the key check, and the main window only asks that
            ' the file it was given still exists.
            IO.File.WriteAllText(sKey & S & "MaintKey.lic", "")
            App.OnUi(Sub()
                         ' A key file path and a running timer are what maintenance mode holds.
                         MaintKeyFile = sKey & S & "MaintKey.lic"
                         MaintModeTimer = 300
                     End Sub)
            ' Reopened so the page lays out its maintenance buttons.
            frm = OpenSetup(2)
            Assert.True(App.OnUi(Function() frm.Button1.Visible And frm.btnStatus.Visible And frm.cmbLogFilter.Visible And frm.cmdExit.Visible And frm.cmdVol.Visible))
            ' The status button toggles StatusOn, and the status window reports the bus as Active.
            App.OnUi(Sub() AppFixture.Tap(frm.btnStatus))
            Assert.True(App.OnUi(Function() App.Main.StatusOn))
            Assert.True(App.WaitFor(Function() Application.OpenForms.OfType(Of frmStatus)().Any(Function(f) f.lblInfo.Text.Contains("Control bus: Active"))))
            App.OnUi(Sub() AppFixture.Tap(frm.btnStatus))
            Assert.False(App.OnUi(Function() App.Main.StatusOn))
            ' The volume tool and the utility started on exit are Windows programs; without a Yes
            ' the program does not exit.
            App.OnUi(Sub() AppFixture.Tap(frm.cmdVol))
            Assert.True(Box("Error in Volume Control"))
            ' Exit asks first, so the tap is queued.
            App.OnUiLater(Sub() AppFixture.Tap(frm.cmdExit))
            Assert.True(Box("Do you really want to EXIT ?"))
            ' The bus still Active shows the program did not exit.
            Assert.Equal("Active", App.OnUi(Function() objControlBus.Status))
            ' A second maintenance tap leaves the mode: timer 0 and the service button hidden.
            App.OnUi(Sub() AppFixture.Tap(frm.cmdMaint))
            Assert.Equal(0, App.OnUi(Function() MaintModeTimer))
            Assert.False(App.OnUi(Function() frm.Button1.Visible))
        Finally
            App.OnUi(Sub()
                         ' Normal mode and an empty key file path in Finally, so later tests see
                         ' no maintenance buttons.
                         SetNormalMode()
                         MaintKeyFile = ""
                     End Sub)
            CloseSetup()
            If IO.Directory.Exists(Usb() & "MaintFolder") Then IO.Directory.Delete(Usb() & "MaintFolder", True)
        End Try
    End Sub

    <Fact>
    Public Sub LogFilterComboWritesTheLevelByPositionAndShowsItAgain()
        Dim frm = OpenSetup(2)
        Try
            For i As Integer = 0 To 5
                ' Each pass's own copy of i is used inside the lambda.
                Dim iLevel As Integer = i
                App.OnUi(Sub() frm.cmbLogFilter.SelectedIndex = iLevel)
                ' Combo position equals the logger's filter level, 0 to 5.
                Assert.Equal(iLevel, CInt(App.OnUi(Function() EvLogger.FilterLevel)))
            Next
            ' With the level set directly, a reopened page must select it by the same rule:
            ' Warning at index 3.
            App.OnUi(Sub() EvLogger.FilterLevel = B310CTRL.clsQUAVOVEXEventLogger.LogType.Warning)
            frm = OpenSetup(2)
            Assert.Equal(3, App.OnUi(Function() frm.cmbLogFilter.SelectedIndex))
        Finally
            App.OnUi(Sub() SetNormalMode())
            CloseSetup()
        End Try
    End Sub

    <Fact>
    Public Sub SaveFactoryDefaultWritesTheUnitConfigurationAsDefaultAndStopsAtTheWriteFilter()
        ' The default file's content is kept and written back in Finally.
        Dim sDef As String = App.OnUi(Function() gsDefFile)
        Dim sKeep As String = IO.File.ReadAllText(sDef)
        Dim frm = OpenSetup(1)
        Try
            ' Queued because the write-filter failure shows a box.
            App.OnUiLater(Sub() AppFixture.Tap(frm.cmdSvDef))
            Assert.True(Box("EwfMgrOpenProtected failed"))
            ' The default file already holds the unit configuration when the write filter step
            ' fails.
            Assert.Equal(IO.File.ReadAllText(App.WriteDrive & "Active" & S & "CONTROL0.CFG"), IO.File.ReadAllText(sDef))
            ' The bus runs on after the failure.
            Assert.Equal("Active", App.OnUi(Function() objControlBus.Status))
        Finally
            IO.File.WriteAllText(sDef, sKeep)
            CloseSetup()
        End Try
    End Sub
End Class
