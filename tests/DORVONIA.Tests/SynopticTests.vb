''' <summary>
''' The synoptic screen (frmCGSynoptic, reached with the main button from the summary) and the gas
''' overlay screen (frmOvrly, opened by a tile of an overlay loop), in the program AppFixture starts.
''' Each test ends on the summary screen.
''' </summary>
<Collection("App")>
Public Class SynopticTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)
    End Sub

    ' The main button, pressed until the screen shown is of type T (summary and synoptic take
    ' turns under it).
    Private Function Main(Of T As Form)() As T
        For i = 1 To 3
            If App.OnUi(Function() TypeOf CurrentForm Is T) Then Exit For
            App.OnUi(Sub() AppFixture.Tap(App.Main.btnMain))
        Next
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is T AndAlso CurrentForm.Visible), App.OnUi(Function() If(CurrentForm Is Nothing, "none", CurrentForm.GetType().Name & CurrentForm.Visible)) & String.Join("|", App.BoxesSeen()))
        Return App.OnUi(Function() CType(CurrentForm, T))
    End Function

    <Fact>
    Public Sub TilesShowTheLoopsLiveValuesAndOpenTheirGauge()
        Dim sInputs = IO.File.ReadAllText(App.Inputs)
        Try
            Dim syn = Main(Of RalmeVo.frmCGSynoptic)()
            Assert.True(App.WaitFor(Function() syn.SynLoop8.LpName = "Temp" And syn.SynLoop8.PV = "37.0" And syn.SynLoop8.Visible))
            Assert.False(App.OnUi(Function() syn.SynLoop14.Visible)) ' no OvlFlo loop
            IO.File.WriteAllText(App.Inputs, sInputs.Replace("rtd_c=37.0", "rtd_c=39.5"))
            Assert.True(App.WaitFor(Function() syn.SynLoop8.PV = "39.5", 15))
            App.OnUi(Sub() ChangeControlMode(0, syn.SynLoop8.LpNum, 1))
            Assert.True(App.WaitFor(Function() syn.SynLoop8.Mode = 1, 5))
            App.OnUi(Sub() ChangeControlMode(0, syn.SynLoop8.LpNum, 0))
            App.OnUi(Sub() AppFixture.Tap(syn.SynLoop8))
            Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmGauge AndAlso CType(CurrentForm, frmGauge).LoopNumber = 1))
            Assert.Equal("Temp", App.OnUi(Function() goLoops(0, 1).LpName))
        Finally
            IO.File.WriteAllText(App.Inputs, sInputs)
            Main(Of Formcolor)()
        End Try
    End Sub

    <Fact>
    Public Sub LeavingTheSynopticStopsItsTimer()
        Dim syn = Main(Of RalmeVo.frmCGSynoptic)()
        Assert.True(App.OnUi(Function() syn.Timer1.Enabled))
        Main(Of Formcolor)()
        Assert.False(App.OnUi(Function() syn.Timer1.Enabled))
    End Sub

    ' The overlay loops come as a user gets them: Setup's save turns the overlay mix on, removes
    ' the loops and builds them again (SaveSettings), here once with the scale option and once
    ' without, so each overlay loop takes a slot whose earlier loop held a device. The unit's loops
    ' are put back afterwards, as a recipe load does.
    <Fact>
    Public Sub OverlayTileOpensTheOverlayScreenWhoseSetpointAndModeReachTheLoops()
        Dim sCfg = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG"
        Dim sSaved = IO.File.ReadAllText(sCfg)
        Dim oIni = App.OnUi(Function() UnitIni(0))
        Try
            App.OnUi(Sub()
                         UnitIni(0).OvlyMix = 1
                         RemoveLoops()
                         BuildCfgInfo(0, True)
                         RemoveLoops()
                         BuildCfgInfo(0, False)
                     End Sub)
            Dim aOvl = App.OnUi(Function() Enumerable.Range(0, 32).Where(Function(i) goLoops(0, i).Active And goLoops(0, i).LoopType = 13).ToList())
            Assert.Equal({"OvlAir", "OvlO2", "OvlN2", "OvlCO2"}, App.OnUi(Function() aOvl.Select(Function(i) goLoops(0, i).LpName).ToList()))
            Dim syn = Main(Of RalmeVo.frmCGSynoptic)()
            Assert.True(App.WaitFor(Function() syn.SynLoop15.LpName = "OvlMix" And syn.SynLoop15.Visible))
            App.OnUi(Sub() AppFixture.Tap(syn.SynLoop15))
            Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmOvrly AndAlso CurrentForm.Visible))
            Dim ovl = App.OnUi(Function() CType(CurrentForm, frmOvrly))
            Assert.Equal(aOvl(0), ovl.LoopNum)
            Assert.Equal(4, App.OnUi(Function() ovl.lvLoops.Items.Count))

            App.OnUi(Sub() AppFixture.Tap(ovl.cmdManual))
            Assert.All(aOvl, Sub(i) Assert.Equal(2, App.OnUi(Function() CInt(goLoops(0, i).ControlMode))))
            App.Pad(ovl.txtSetpoint, "30")
            Assert.Equal(30.0F, App.OnUi(Function() goLoops(0, aOvl(0)).SetPoint))
            Assert.Contains("Setpoint=30" & vbCrLf, IO.File.ReadAllText(sCfg))
            ' The manual share runs: the loop's value follows its setpoint in the control pass.
            Assert.True(App.WaitFor(Function() ovl.lvLoops.Items(0).SubItems(1).Text = "30.0", 5))
            ' The air share reaches the overlay air valve of the gas mix module (slot 3, device 4).
            Assert.True(App.WaitFor(Function() App.Unit.FindModule(0, 3).Describe().Contains(" SPWM4=600/2000"), 5), App.Unit.FindModule(0, 3).Describe())

            App.OnUi(Sub() AppFixture.Tap(ovl.cmdOFF))
            Assert.All(aOvl, Sub(i) Assert.Equal(0, App.OnUi(Function() CInt(goLoops(0, i).ControlMode))))
        Finally
            App.OnUi(Sub()
                         RemoveLoops()
                         IO.File.WriteAllText(sCfg, sSaved)
                         UnitIni(0) = oIni
                         SendUnitIniToDLL(0)
                         For i = 0 To 31
                             SendFileDBtoDLL(0, i)
                         Next
                     End Sub)
            Main(Of Formcolor)()
        End Try
    End Sub

    Private Shared Sub RemoveLoops()
        For i = 0 To 31
            RemoveLoop(0, i, i = 31)
        Next
    End Sub
End Class
