''' <summary>
''' The jobs of the loop gauge (frmGauge), opened as the synoptic tiles open it
''' (frmMain.CallGaugeScreen) in the program AppFixture starts. Loops of the stand-in's unit: Agit 0,
''' Temp 1, Pump1-3 2-4, DO 5, pH-Std 6, GasFlo 7.
''' </summary>
<Collection("App")>
Public Class GaugeTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        ' xUnit builds a new instance of the class for each Fact, so this runs before every test
        ' and each one starts at PL_ADMIN.
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)
    End Sub

    ''' <summary>
    ''' The optional action runs on the UI thread in the same call, just before CallGaugeScreen, so
    ''' whatever it sets is already in place while the gauge loads.
    ''' </summary>
    Private Function Open(ByVal iLp As Integer, Optional ByVal oBefore As Action = Nothing) As frmGauge
        App.OnUi(Sub()
                     If oBefore IsNot Nothing Then oBefore.Invoke()
                     App.Main.CallGaugeScreen(iLp)
                 End Sub)
        ' TryCast gives Nothing when the current form is not a gauge, and then reading LoopNumber
        ' throws, failing the test there.
        Dim g = App.OnUi(Function() TryCast(CurrentForm, frmGauge))
        Assert.Equal(iLp, g.LoopNumber)
        ' Loaded and refreshed once: the loop's name is up.
        Assert.True(App.WaitFor(Function() g.lblLpName.Text = goLoops(0, iLp).LpName))
        Return g
    End Function

    <Fact>
    Public Sub ValueSetpointAndOutputRefresh()
        Dim g = Open(1)
        ' WaitFor polls until the gauge's periodic refresh has filled the labels, so the value
        ' label is expected with one decimal place.
        Assert.True(App.WaitFor(Function() g.lblCV2.Text = "37.0" And g.lblLpName.Text = "Temp" And g.lblUnits.Text = "DegC"))
        App.OnUi(Sub() goLoops(0, 1).SetPoint = 41.5)
        ' The output label is compared with the same "####0.0" format, so an OutPercent of 12.345
        ' must show as "12.3".
        Assert.True(App.WaitFor(Function() g.lblSet2.Text = "41.5" And g.txtSetpoint.Text = "41.5" And g.lblOut2.Text = Format(goLoops(0, 1).OutPercent, "####0.0")))
    End Sub

    <Fact>
    Public Sub SetpointPadStoresAValueInsideTheLimitsAndRefusesOneOutside()
        Dim g = Open(1)
        App.OnUi(Sub() AppFixture.Tap(g.cmdOFF))
        ' The pad is kept because an out-of-range value leaves it open; it is cancelled once the
        ' refusal box has been seen.
        Dim oPad = App.Pad(g.txtSetpoint, "95", True)
        ' 95 is above the upper setpoint limit named in the message, so the value is refused.
        Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.Contains("Value out of range: 0 ... 80"))))
        ' Boxes is shared with the UI thread, so it is locked while edited; removing the box keeps
        ' later tests that count boxes from seeing it.
        SyncLock App.Boxes
            App.Boxes.RemoveAll(Function(s) s.Contains("Value out of range"))
        End SyncLock
        App.OnUi(Sub() AppFixture.Tap(oPad.btnCancel))
        ' The refused value must not have reached the loop, whatever the setpoint was before.
        Assert.NotEqual(95.0F, App.OnUi(Function() goLoops(0, 1).SetPoint))
        App.Pad(g.txtSetpoint, "38")
        Assert.Equal(38.0F, App.OnUi(Function() goLoops(0, 1).SetPoint))
        ' The file holds "38" while the reopened box shows "38.0", so the stored text and the
        ' display format differ.
        Assert.Equal("38", App.Cfg(1, "Setpoint"))
        g = Open(1)
        Assert.True(App.WaitFor(Function() g.txtSetpoint.Text = "38.0"))
    End Sub

    <Fact>
    Public Sub OffAutoAndManualReachTheLoopAndStandAfterReopening()
        Dim g = Open(1)
        App.OnUi(Sub() AppFixture.Tap(g.cmdAuto))
        ' The Auto button stores mode 1 on the loop and in its file section.
        Assert.Equal(1, App.OnUi(Function() CInt(goLoops(0, 1).ControlMode)))
        Assert.Equal("1", App.Cfg(1, "ControlMode"))
        g = Open(1)
        ' After reopening, the buttons are coloured from the stored mode: Auto green, OFF not red.
        Assert.True(App.WaitFor(Function() g.cmdAuto.BackColor = Drawing.Color.LimeGreen And g.cmdOFF.BackColor <> Drawing.Color.Red))
        ' Manual: the setpoint is the output and the setpoint limits are locked.
        App.OnUi(Sub() AppFixture.Tap(g.cmdManual))
        Assert.Equal("2", App.Cfg(1, "ControlMode"))
        Assert.True(App.WaitFor(Function() g.txtSetLow.BackColor = Drawing.Color.LightGray And g.lblSetptUnits.Text = "( % )"))
        ' OFF is mode 0, which leaves the loop as the next tests expect it.
        App.OnUi(Sub() AppFixture.Tap(g.cmdOFF))
        Assert.Equal(0, App.OnUi(Function() CInt(goLoops(0, 1).ControlMode)))
        Assert.Equal("0", App.Cfg(1, "ControlMode"))
        g = Open(1)
        Assert.Equal(Drawing.Color.Red, App.OnUi(Function() g.cmdOFF.BackColor))
    End Sub

    <Fact>
    Public Sub GasLoopOffersManualO2Enrich4GasAndSparge()
        ' No configuration of the stand-in's unit holds a gas (process flow) loop, so pH-Std plays one.
        App.OnUi(Sub() goLoops(0, 6).LoopType = clsB310Loop.LpType.LT_GAS)
        Try
            Dim g = Open(6)
            ' A gas loop hides Auto and shows the four gas buttons instead.
            Assert.Equal({False, True, True, True, True}, App.OnUi(Function() {g.cmdAuto.Visible, g.cmdManual.Visible, g.cmdO2Enrh.Visible, g.cmd4Gas.Visible, g.cmdSparge.Visible}))
            App.OnUi(Sub() AppFixture.Tap(g.cmd4Gas))
            ' 4-Gas changes two loops at once: the gas loop is stored as 7 and loop 7 (GasFlo) as
            ' 11.
            Assert.Equal({"7", "11"}, {App.Cfg(6, "ControlMode"), App.Cfg(7, "ControlMode")})
            App.OnUi(Sub() AppFixture.Tap(g.cmdO2Enrh))
            Assert.Equal("6", App.Cfg(6, "ControlMode"))
            ' Sparge follows the unit's gas mix mode (1: mode 18).
            App.OnUi(Sub() AppFixture.Tap(g.cmdSparge))
            Assert.Equal("18", App.Cfg(6, "ControlMode"))
            Assert.True(App.WaitFor(Function() g.cmdSparge.BackColor = Drawing.Color.LimeGreen))
            App.OnUi(Sub() AppFixture.Tap(g.cmdOFF))
            ' OFF clears both loops, including loop 7, which the gas loop's button had set.
            Assert.Equal({"0", "0"}, {App.Cfg(6, "ControlMode"), App.Cfg(7, "ControlMode")})
        Finally
            ' Puts loop 6 back as a pH loop with a setpoint of 7, for the tests that use pH-Std.
            App.OnUi(Sub()
                         goLoops(0, 6).LoopType = clsB310Loop.LpType.LT_PH
                         ChangeSetPoint(0, 6, 7)
                     End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub ManualSetpointIsTheWholeOutputOfADOLoop()
        Dim g = Open(5)
        Try
            App.OnUi(Sub() AppFixture.Tap(g.cmdManual))
            App.Pad(g.txtSetpoint, "30")
            ' In Manual, a setpoint of 30 becomes an OutPercent of exactly 30, and the label shows
            ' "30.0".
            Assert.True(App.WaitFor(Function() goLoops(0, 5).OutPercent = 30 And g.lblOut2.Text = "30.0"))
        Finally
            ' Turns the loop off again so the DO loop does not keep a 30 % output for later tests.
            App.OnUi(Sub() AppFixture.Tap(g.cmdOFF))
        End Try
    End Sub

    <Fact>
    Public Sub SetpointAndDisplayLimitsStandAfterReopening()
        Dim g = Open(6)
        App.Pad(g.txtSetHigh, "11")
        App.Pad(g.txtSetLow, "3")
        App.Pad(g.txtDspHigh, "13")
        App.Pad(g.txtDspLow, "1")
        Assert.Equal({"3", "11", "1", "13"}, {App.Cfg(6, "SetpointLowLimit"), App.Cfg(6, "SetpointHighLimit"), App.Cfg(6, "DisplayLowLimit"), App.Cfg(6, "DisplayHighLimit")})
        ' The high limit reaches the loop object as well as the file.
        Assert.Equal(11.0F, App.OnUi(Function() goLoops(0, 6).SPHighLimit))
        g = Open(6)
        ' The reopened boxes show two decimals, so a stored "3" shows as "3.00".
        Assert.True(App.WaitFor(Function() g.txtSetLow.Text = "3.00" And g.txtSetHigh.Text = "11.00" And g.txtDspLow.Text = "1.00" And g.txtDspHigh.Text = "13.00"))
    End Sub

    <Fact>
    Public Sub TuningPwmAndDecimalPlacesReachTheLoopAndFile()
        ' Agit: P, I and deadband.
        Dim g = Open(0)
        App.Pad(g.txtProportional, "0.02")
        App.Pad(g.txtIntegral, "7")
        App.Pad(g.txtDeadband, "2")
        Assert.Equal({"0.02", "7", "2"}, {App.Cfg(0, "PGain"), App.Cfg(0, "IGain"), App.Cfg(0, "Deadband")})
        ' Temp: its deadband box is the D gain, its normal box the sensitivity; PWM in seconds.
        g = Open(1)
        ' On the Temp loop the normal box is labelled Sensitivity, and the values below go to
        ' different keys than on Agit.
        Assert.Equal("Sensitivity", App.OnUi(Function() g.lblNormal.Text))
        App.Pad(g.txtDeadband, "0.5")
        App.Pad(g.txtNormal, "4")
        App.Pad(g.txtPWM, "6")
        App.OnUi(Sub() AppFixture.Tap(g.cmdDec2))
        ' The PWM box takes seconds but the file holds thousandths: 6 is stored as 6000.
        Assert.Equal({"0.5", "4", "6000", "2"}, {App.Cfg(1, "DGain"), App.Cfg(1, "Sensitivity"), App.Cfg(1, "PWMPeriod"), App.Cfg(1, "DecimalPlaces")})
        ' Filter band and gain show in maintenance mode only (while its key file is there).
        App.OnUi(Sub()
                     ' Both values are set in one UI call so the gauge opened next finds
                     ' maintenance mode on.
                     MaintKeyFile = App.Inputs
                     MaintModeTimer = 100
                 End Sub)
        g = Open(1)
        Assert.True(App.WaitFor(Function() g.txtFBand.Visible))
        App.Pad(g.txtFBand, "1.5")
        App.Pad(g.txtFGain, "0.25")
        App.OnUi(Sub()
                     ' Maintenance mode is ended before the check so the reopened gauge can be
                     ' shown to hide the filter boxes.
                     MaintModeTimer = 0
                     MaintKeyFile = ""
                 End Sub)
        Assert.Equal({"1.5", "0.25"}, {App.Cfg(1, "FilterBand"), App.Cfg(1, "FilterGain")})
        g = Open(1)
        ' The reopened PWM box converts back from the file: 6000 shows as "6".
        Assert.True(App.WaitFor(Function() g.txtDeadband.Text = "0.5" And g.txtNormal.Text = "4.0" And g.txtPWM.Text = "6" And g.cmdDec2.BackColor = clrInnerButtonSelBack And Not g.txtFBand.Visible))
        ' Puts Temp back to one decimal place, which the value checks such as "37.0" rely on.
        App.OnUi(Sub() ChangeDecimalPlaces(0, 1, 1))
    End Sub

    <Fact>
    Public Sub MixCycleAndOffTimeAreSavedForTheUnit()
        ' GasFlo (air TMFC, module 10) is a mix loop of a unit with two TMFCs in 4-gas mode (the
        ' main window counts the TMFCs again every second, so the count is set as the gauge opens).
        Dim iMix = App.OnUi(Function() UnitIni(0).GasMixMode)
        ' Passed to both openings, since the count has to be in place each time a gauge loads.
        Dim TwoTMFCs As Action = Sub()
                                     UnitIni(0).NumTMFCs = 2
                                     UnitIni(0).GasMixMode = 5
                                 End Sub
        Try
            Dim g = Open(7, TwoTMFCs)
            Assert.True(App.OnUi(Function() g.txtCyTime.Visible And g.cmdManual.Text = "4-Gas/Auto"))
            App.Pad(g.txtOffTime, "20")
            App.Pad(g.txtCyTime, "100")
            ' The stored cycle is the entered cycle plus the off time: 100 + 20 = 120, while the
            ' box shows 100 again after reopening.
            Assert.Equal(120, App.OnUi(Function() objController(0).GasMixCycleTime))
            Assert.Equal(20, App.OnUi(Function() objController(0).GasMixOffTime))
            ' The mix times are read from the raw file, not a loop section, because they are unit
            ' settings.
            Dim sFile = IO.File.ReadAllText(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG")
            Assert.Contains("GasMixCycleTime=120", sFile)
            Assert.Contains("GasMixOffTime=20", sFile)
            g = Open(7, TwoTMFCs)
            Assert.Equal({"100", "20"}, App.OnUi(Function() {g.txtCyTime.Text, g.txtOffTime.Text}))
        Finally
            ' Only the mix mode is put back; the TMFC count is recounted by the main window.
            App.OnUi(Sub() UnitIni(0).GasMixMode = iMix)
        End Try
    End Sub

    <Fact>
    Public Sub GasFloMixFlowsReachTheCascadeFromDOAndStandAfterReopening()
        Dim g = Open(7)
        ' The unit's TMFC range is 1 SLPM
        App.Pad(g.txtMixFlow, "0.8")
        App.Pad(g.txtMinFlow, "0.1")
        ' CascadeFrom 5 is the DO loop; rounding to three places compares the values however many
        ' digits the file holds.
        Assert.Equal({5, 0.1, 0.8}, {App.Cfg(7, "CascadeFrom"), App.Cfg(7, "CascadeLowLimit"), App.Cfg(7, "CascadeHighLimit")}.Select(Function(v) Math.Round(Val(v), 3)))
        ' The mix flow reaches both the controller's total flow and the loop's cascade high limit.
        Assert.True(App.OnUi(Function() objController(0).MixTotalFlow = 0.8F And goLoops(0, 7).CascadeHiLim = 0.8F))
        g = Open(7)
        ' Flows show with three decimals after reopening.
        Assert.Equal({"0.800", "0.100"}, App.OnUi(Function() {g.txtMixFlow.Text, g.txtMinFlow.Text}))
    End Sub

    <Fact>
    Public Sub ResetTotalZeroesThePumpTotal()
        ' Temp has no flow rate and shows no total; GasFlo totals its TMFC flow.
        Dim g = Open(1)
        Assert.False(App.OnUi(Function() g.txtTotal.Visible Or g.cmdRstTotal.Visible))
        ' A TMFC input of 1 gives GasFlo a flow so its total can grow above 0.
        App.SetInput("tmfc1", "1")
        Try
            g = Open(7)
            Assert.True(App.WaitFor(Function() g.cmdRstTotal.Visible And goLoops(0, 7).PumpTotalFlowRate > 0))
            App.OnUi(Sub() AppFixture.Tap(g.cmdRstTotal))
            ' Less than 1 rather than 0, because the flow keeps running and can add a little
            ' between the reset and the read.
            Assert.True(App.OnUi(Function() goLoops(0, 7).PumpTotalFlowRate) < 1)
            Assert.Equal("0", App.Cfg(7, "TotalFlowRate"))
        Finally
            ' Nothing clears the input for the following tests.
            App.SetInput("tmfc1", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub FactoryGainsOfTheLoopType()
        Dim g = Open(0)
        ' P is moved off its factory value first so the factory button has something to undo.
        App.Pad(g.txtProportional, "3")
        App.OnUi(Sub() AppFixture.Tap(g.cmdFactory))
        ' The factory button writes P, I, D, the normal constant and deadband for the loop type in
        ' one step.
        Assert.Equal({"0.01", "6", "0", "1200", "0"}, {App.Cfg(0, "PGain"), App.Cfg(0, "IGain"), App.Cfg(0, "DGain"), App.Cfg(0, "NormConst"), App.Cfg(0, "Deadband")})
        Assert.True(App.WaitFor(Function() g.txtProportional.Text = "0.01"))
    End Sub

    <Fact>
    Public Sub AlarmLimitsOfTheLoopAreEditedAndStand()
        Dim g = Open(6)
        ' Tapped through OnUiLater, and the dialog is then awaited with WaitForForm.
        App.OnUiLater(Sub() AppFixture.Tap(g.cmdAlarmSettings))
        Dim dlg = App.WaitForForm(Of frmAlarmSettings)()
        Assert.Equal("pH-Std", App.OnUi(Function() dlg.lblLoop.Text))
        App.OnUi(Sub() AppFixture.Tap(dlg.chkDEVEnable))
        App.Pad(dlg.txtABSHigh, "9")
        ' A low of 10 against a high of 9 is the case checked below: it is stored as 9.
        App.Pad(dlg.txtABSLow, "10")
        App.Pad(dlg.txtDEVHigh, "0.5")
        App.OnUi(Sub() AppFixture.Tap(dlg.cmdClose))
        ' The low limit is held at or below the high limit by ChangeAlarmABSLowLimit.
        Assert.Equal({"9", "9", "1", "0.5"}, {App.Cfg(6, "ABSHigh"), App.Cfg(6, "ABSLow"), App.Cfg(6, "DEVEnable"), App.Cfg(6, "DEVHigh")})
        Assert.True(App.OnUi(Function() goLoops(0, 6).DEVEnable And goLoops(0, 6).ABSHighLimit = 9))
        App.OnUiLater(Sub() AppFixture.Tap(g.cmdAlarmSettings))
        dlg = App.WaitForForm(Of frmAlarmSettings)()
        ' The reopened dialog reads the stored settings: DEV checked and the high limit as "9.00".
        Assert.True(App.OnUi(Function() dlg.chkDEVEnable.Checked And dlg.txtABSHigh.Text = "9.00"))
        ' Unchecks DEV again so the deviation alarm of loop 6 is off for later tests; the limits
        ' of 9 stay.
        App.OnUi(Sub()
                     AppFixture.Tap(dlg.chkDEVEnable)
                     AppFixture.Tap(dlg.cmdClose)
                 End Sub)
    End Sub
End Class
