Imports System.Threading

''' <summary>
''' The three jobs of the program's start, through frmMain as Program.Main starts it (AppFixture).
''' </summary>
<Collection("App")>
Public Class AppStartTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
    End Sub

    <Fact>
    Public Sub StartOpensMainWindowWithTheUnitsLoopsOnTheSummaryScreen()
        ' Only the program's own first-start notices (no DORVONIA.CFG / CONTROL0.CFG yet) were shown.
        Assert.All(App.StartBoxes, Sub(s) Assert.StartsWith("ERROR-Loading INI File:", s))
        For Each sFile In {"DORVONIA.CFG", "CONTROL0.CFG", "CalibrationBackup0.dat", "NBSALM00.txt", "NBSHIS00.txt"}
            Assert.True(IO.File.Exists(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & sFile), sFile)
        Next
        Assert.True(App.OnUi(Function() objControlBus.Status = "Active" And objController(0).Active), "bus")
        ' The start shows the summary; a test run before this one may have left another screen.
        App.OnUi(Sub() If Not TypeOf CurrentForm Is Formcolor Then AppFixture.Tap(App.Main.btnMain))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is Formcolor), "summary")
        ' The list shows the stand-in's temperature once the loop has read it.
        Assert.True(App.WaitFor(Function() CType(CurrentForm, Formcolor).lvLoops.Items.Cast(Of ListViewItem).Any(Function(i) i.Text = "Temp" And i.SubItems(1).Text = "37.0")), "temp")
        Dim names = App.OnUi(Function() CType(CurrentForm, Formcolor).lvLoops.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList())
        Assert.Equal({"Agit", "Temp", "Pump1", "Pump2", "Pump3", "DO", "pH-Std", "GasFlo"}, names)
    End Sub

    <Fact>
    Public Sub SettingMissingFromTextWhoseLastLineHasNoLineBreakReadsNoMatch()
        ' The start reads its settings with GetString; the search once began again from the top.
        Dim tRead = Tasks.Task.Run(Function() GetString("Language=English" & vbCrLf & "SCADAMode=1", "SCADATCPPort"))
        Assert.True(tRead.Wait(5000), "search does not end")
        Assert.Equal("No match", tRead.Result)
    End Sub

    <Fact>
    Public Sub LogOnRefusesAWrongPasswordThenLogsOnChangesPasswordAndLogsOffWhenIdle()
        App.CloseDialogs.Remove("frmkbd")
        App.OnUi(Sub()
                     gLogOffTime = 0
                     gSecurityObj.AddUser("oper1", "pw1", PL_OPER)
                     gSecurityObj.Enabled = True
                 End Sub)
        SecMenu(Function() App.Main.btnLogOff)
        Assert.Equal(PL_NONE, App.OnUi(Function() CurrentPrivilegeLevel))
        Assert.False(App.OnUi(Function() App.Main.btnSetup.Enabled))
        ' As at start: security on, nobody logged on yet and the level still 0. Cancel is a refusal.
        App.OnUi(Sub()
                     CurrentPrivilegeLevel = PL_ADMIN
                     App.Main.SetMainButtonEnable(True)
                 End Sub)
        LogOn(Nothing, Nothing)
        Assert.Equal(PL_NONE, App.OnUi(Function() CurrentPrivilegeLevel))
        Assert.False(App.OnUi(Function() App.Main.btnSetup.Enabled))

        LogOn("OPER1", "wrong")
        Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.Contains("Invalid user name or password"))))
        Assert.Null(App.OnUi(Function() gSecurityObj.CurrentUser))
        Assert.Equal(PL_NONE, App.OnUi(Function() CurrentPrivilegeLevel))

        ' The code once built into the program resets nothing without the setting.
        LogOn("security", "RESET_CODE_PLACEHOLDER")
        Assert.True(App.OnUi(Function() gSecurityObj.CurrentUser Is Nothing And gSecurityObj.Enabled And gSecurityObj.GetUserByName("OPER1") IsNot Nothing))

        LogOn("OPER1", "pw1")
        Assert.True(App.WaitFor(Function() CurrentPrivilegeLevel = PL_OPER))
        Assert.True(App.OnUi(Function() App.Main.btnCal.Enabled))
        ' A logged-on user who cancels a later log-on keeps the level.
        LogOn(Nothing, Nothing)
        Assert.Equal(PL_OPER, App.OnUi(Function() CurrentPrivilegeLevel))
        Assert.True(App.OnUi(Function() App.Main.btnCal.Enabled))

        SecMenu(Function() App.Main.btnChgPW)
        Dim kbd = App.WaitForForm(Of frmkbd)()
        App.OnUi(Sub()
                     kbd.txtField(0).Text = "pw1"
                     kbd.txtField(1).Text = "pw2"
                     kbd.txtField(2).Text = "pw2"
                     AppFixture.Tap(kbd.btnEnter)
                 End Sub)
        Assert.True(App.WaitFor(Function() gSecurityObj.GetUserByName("OPER1").Password = "pw2"))
        ' The users file keeps its 64-byte records.
        Assert.Equal(0L, New IO.FileInfo(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "SecurityInfo.dat").Length Mod 64)

        App.OnUi(Sub() gLogOffTime = 2)
        Assert.True(App.WaitFor(Function() CurrentPrivilegeLevel = PL_NONE And gSecurityObj.CurrentUser Is Nothing))
        App.OnUi(Sub()
                     gLogOffTime = 0
                     gSecurityObj.Logon("Admin", "ADMIN")
                     CurrentPrivilegeLevel = PL_ADMIN
                 End Sub)
    End Sub

    ' The security button (shown while security is on) opens the menu of log on, log off and
    ' change password; the chosen entry starts without waiting for the dialog it may open (the
    ' event returned is set once the tap has returned).
    Private Function SecMenu(ByVal fEntry As Func(Of Button)) As ManualResetEvent
        Assert.True(App.WaitFor(Function() App.Main.btnSec.Visible))
        App.OnUi(Sub() If Not fEntry.Invoke().Visible Then AppFixture.Tap(App.Main.btnSec))
        Return App.OnUiLaterDone(Sub() AppFixture.Tap(fEntry.Invoke()))
    End Function

    ' Logs on as sUser, or cancels the log-on when sUser is Nothing.
    Private Sub LogOn(ByVal sUser As String, ByVal sPW As String)
        Dim oDone = SecMenu(Function() App.Main.btnLogOn)
        Dim kbd = App.WaitForForm(Of frmkbd)()
        Assert.NotNull(kbd)
        App.OnUi(Sub()
                     kbd.txtField(0).Text = sUser
                     kbd.txtField(1).Text = sPW
                     AppFixture.Tap(If(sUser Is Nothing, kbd.btnCancel, kbd.btnEnter))
                 End Sub)
        Assert.True(oDone.WaitOne(10000))
    End Sub

    <Fact>
    Public Sub ToolbarOpensEachScreenWithItsPrivilegeAndHeaterAndStatusBarWork()
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)
        Dim screens As New List(Of Tuple(Of Func(Of Button), Type)) From {
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnCal, GetType(frmCalib)),
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnCasc, GetType(frmCasc1)),
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnTrend, GetType(frmTrend)),
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnPumps, GetType(frmPump)),
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnAlarm, GetType(FrmAlarmMain)),
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnSetup, GetType(frmTabSetup)),
            Tuple.Create(Of Func(Of Button), Type)(Function() App.Main.btnMain, GetType(Formcolor))}
        For Each s In screens
            App.OnUiLater(Sub() AppFixture.Tap(s.Item1.Invoke()))
            Assert.True(App.WaitFor(Function() CurrentForm IsNot Nothing AndAlso CurrentForm.GetType() Is s.Item2), s.Item2.Name & App.OnUi(Function() App.Main.Enabled & " " & s.Item1.Invoke().Enabled & " " & s.Item1.Invoke().Visible & " " & String.Join(",", Application.OpenForms.Cast(Of Form).Select(Function(f) f.GetType().Name & f.Visible & f.Enabled)) & " cur=" & If(CurrentForm Is Nothing, "-", CurrentForm.GetType().Name) & " pl=" & CurrentPrivilegeLevel & " scr=" & CurrentScreen))
        Next
        ' An operator may not open setup.
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_OPER)
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnSetup))
        Assert.IsType(Of Formcolor)(App.OnUi(Function() CurrentForm))
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)

        ' Exhaust heater: the button switches the controller and the unit's CONTROL file.
        Dim bWas As Boolean = App.OnUi(Function() objController(0).ExHtrOn)
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnHeater))
        Assert.Equal(Not bWas, App.OnUi(Function() objController(0).ExHtrOn))
        Assert.Contains("ExhaustHtrOn=" & If(bWas, "0", "1"), IO.File.ReadAllText(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG"))
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnHeater))

        ' Status bar: the time, and the alarm banner once the temperature (37) passes its limit.
        Assert.True(App.WaitFor(Function() App.Main.P2LabelTime.Text = Now.ToString("dd MMM yyyy   HH:mm", Globalization.DateTimeFormatInfo.InvariantInfo)))
        App.OnUi(Sub()
                     ChangeAlarmABSHighLimit(0, 1, 30)
                     ChangeAlarmABSEnable(0, 1, 1)
                 End Sub)
        Assert.True(App.WaitFor(Function() App.Main.P2LabelErrMsg.Text = "Unit 1, Temp --- Absolute High Error", 20))
        App.OnUi(Sub() ChangeAlarmABSEnable(0, 1, 0))

        ' A locked operator terminal shows the lock information instead of setup.
        App.CloseDialogs.Add("frmLockInfo")
        App.OnUi(Sub() objController(0).OITLocked = True)
        App.OnUiLater(Sub() AppFixture.Tap(App.Main.btnSetup))
        App.OnUi(Sub() objController(0).OITLocked = False)
        Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.StartsWith("OIT Locked"))))
        Assert.IsNotType(Of frmTabSetup)(App.OnUi(Function() CurrentForm))
    End Sub
End Class
