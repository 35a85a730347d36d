''' <summary>
''' The pump screen's jobs through frmPump as frmMain opens it, against the bus stand-in: see the
''' pumps, set mode and setpoint, calibrate the flow rate, reset the total. Pump1 (first row) is
''' left off at setpoint 0 with its default rate and no total.
''' </summary>
<Collection("App")>
Public Class PumpTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
    End Sub

    <Fact>
    Public Sub PumpLoopJumpsToThePumpScreenShowingEachPumpsModeSetpointFlowAndTotal()
        ' Admin level is set before the navigation so the jump to the pump screen runs with full
        ' rights.
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)
        ' A tap on a pump loop (type 2) of the summary goes through CallGaugeScreen to screen 4.
        Dim iLp As Integer = App.OnUi(Function() Enumerable.Range(0, 32).First(Function(i) goLoops(0, i).LpName = "Pump2"))
        App.OnUi(Sub()
                     ' The total is set before the screen opens, so its refresh shows it with two
                     ' decimals: 12.5 becomes "12.50".
                     goLoops(0, iLp).PumpTotalFlowRate = 12.5
                     App.Main.CallGaugeScreen(iLp)
                 End Sub)
        Try
            ' WaitFor polls because the screen change is not done by the time CallGaugeScreen
            ' returns.
            Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmPump))
            Dim frm As frmPump = App.OnUi(Function() CType(CurrentForm, frmPump))
            ' Rows follow the pump loops' order, so Pump2 is row 1, the row checked below.
            Assert.Equal({"Pump1", "Pump2", "Pump3"}, App.OnUi(Function() frm.lblName.Select(Function(l) l.Text).ToArray()))
            ' The total label is filled by the screen's refresh, not at once, hence the wait.
            Assert.True(App.WaitFor(Function() frm.lblTotal(1).Text = "12.50"))
            App.OnUi(Sub()
                         ' Pump2 is expected off at setpoint 0, with no output or flow, and the
                         ' default calibration 0.016667, the state Restore leaves a pump in.
                         Assert.Equal(clrcmdOffBack, frm.cmdOff(1).BackColor)
                         Assert.Equal("0.0", frm.txtSetpoint(1).Text)
                         Assert.Equal("0.0", frm.lblOut(1).Text)
                         Assert.Equal("0.0", frm.lblFlow(1).Text)
                         Assert.Equal("0.016667", frm.txtCalFlow(1).Text)
                     End Sub)
        Finally
            App.OnUi(Sub()
                         ' Pump2's total is cleared and the main screen shown again whether or not
                         ' the asserts passed, so later tests start from frmMain.
                         ChangePumpTotalTo0(0, iLp, 0)
                         AppFixture.Tap(App.Main.btnMain)
                     End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub ManualAndSetpointDriveThePumpAtTheStandInAndOffStopsIt()
        Dim frm As frmPump = OpenPumps()
        ' Row 0's name label carries its loop index in Tag, so the test follows Pump1 without a
        ' fixed index.
        Dim iLp As Integer = App.OnUi(Function() CInt(frm.lblName(0).Tag))
        Dim sOut As String = App.OnUi(Function() " SPWM" & goLoops(0, iLp).OutputADevice & "=")
        Try
            ' Manual is chosen before the setpoint is entered, so ControlMode is 2 when the value
            ' arrives.
            App.OnUi(Sub() AppFixture.Tap(frm.cmdManual(0)))
            App.Pad(frm.txtSetpoint(0), "40")
            Assert.Equal(2, CInt(App.OnUi(Function() goLoops(0, iLp).ControlMode)))
            Assert.Equal(40.0, App.OnUi(Function() goLoops(0, iLp).SetPoint), 3)
            ' App.Cfg reads the stored loop value, so these two checks show the change was saved
            ' as well as held in goLoops.
            Assert.Equal("2", App.Cfg(iLp, "ControlMode"))
            Assert.Equal("40", App.Cfg(iLp, "Setpoint"))
            ' 40 % of the 10 s period is 4000 ms, which the FS pump on device 6 sends as 3900.
            Assert.True(App.WaitFor(Function() frm.lblOut(0).Text = "40.0" And App.Unit.FindModule(0, 0).Describe().Contains(sOut & "3900/10000")), App.Unit.FindModule(0, 0).Describe())
            Assert.Equal(clrInnerButtonSelBack, App.OnUi(Function() frm.cmdManual(0).BackColor))

            ' Off sets mode 0, and the next control pass drops the output to 0 ms of the 10000
            ' period.
            App.OnUi(Sub() AppFixture.Tap(frm.cmdOff(0)))
            Assert.Equal("0", App.Cfg(iLp, "ControlMode"))
            Assert.True(App.WaitFor(Function() frm.lblOut(0).Text = "0.0" And App.Unit.FindModule(0, 0).Describe().Contains(sOut & "0/10000")))
        Finally
            ' Restore always runs, stopping Pump1 before its total is cleared.
            Restore(iLp)
        End Try
    End Sub

    <Fact>
    Public Sub CalibratedFlowRateReachesLoopFileAndBackupAndSetsTheFlowTotalled()
        Dim frm As frmPump = OpenPumps()
        Dim iLp As Integer = App.OnUi(Function() CInt(frm.lblName(0).Tag))
        Try
            ' Pad enters the value through the number pad the text box opens.
            App.Pad(frm.txtCalFlow(0), "1.2")
            Assert.Equal(1.2, App.OnUi(Function() goLoops(0, iLp).PumpCalFlowRate), 6)
            Assert.Equal("1.2", App.Cfg(iLp, "CalFlowRate"))
            Assert.Equal("1.2", App.OnUi(Function() frm.txtCalFlow(0).Text))
            ' The calibration backup gets the new rate under the pump's own section.
            Assert.Contains("[Pump1]" & vbCrLf & "CalFlowRate=1.2", IO.File.ReadAllText(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CalibrationBackup0.dat"))
            ' At 50 % output the pump moves 0.6 a second, and the totaliser adds that each tick.
            App.OnUi(Sub()
                         ' Mode 2 at setpoint 50 is set through the loop routines rather than the
                         ' screen: 50 % of 1.2 gives the 0.6 checked next.
                         ChangePumpControlMode(0, iLp, 2)
                         ChangePumpSetPoint(0, iLp, 50)
                     End Sub)
            Assert.True(App.WaitFor(Function() frm.lblFlow(0).Text = "0.6"))
            ' At 0.6 a tick, a total of at least 1.2 takes two or more ticks of the totaliser.
            Assert.True(App.WaitFor(Function() goLoops(0, iLp).PumpTotalFlowRate >= 1.2))
        Finally
            Restore(iLp)
        End Try
    End Sub

    <Fact>
    Public Sub ResetTotalClearsLoopFileAndScreen()
        Dim frm As frmPump = OpenPumps()
        Dim iLp As Integer = App.OnUi(Function() CInt(frm.lblName(0).Tag))
        Try
            App.OnUi(Sub()
                         ' The total is set in memory and in the stored value, so the reset can be
                         ' seen clearing both.
                         goLoops(0, iLp).PumpTotalFlowRate = 25
                         SaveDBValue(0, iLp, "TotalFlowRate", "25", True)
                     End Sub)
            Assert.True(App.WaitFor(Function() frm.lblTotal(0).Text = "25.00"))
            App.OnUi(Sub() AppFixture.Tap(frm.cmdRstTotal(0)))
            ' One tap clears memory, the stored value ("0") and the label ("0.00") together.
            Assert.Equal(0.0, App.OnUi(Function() goLoops(0, iLp).PumpTotalFlowRate))
            Assert.Equal("0", App.Cfg(iLp, "TotalFlowRate"))
            Assert.Equal("0.00", App.OnUi(Function() frm.lblTotal(0).Text))
        Finally
            Restore(iLp)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the pump screen from the toolbar at admin level and waits until it is the current
    ''' form.
    ''' </summary>
    Private Function OpenPumps() As frmPump
        App.OnUi(Sub()
                     CurrentPrivilegeLevel = PL_ADMIN
                     AppFixture.Tap(App.Main.btnPumps)
                 End Sub)
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmPump))
        Return App.OnUi(Function() CType(CurrentForm, frmPump))
    End Function

    ' The pump is stopped before its total is cleared: the totaliser goes on adding while the
    ' control pass still has the old output.
    Private Sub Restore(ByVal iLp As Integer)
        ' Mode, setpoint and calibration go back to the first test's defaults: off, 0, 0.016667.
        App.OnUi(Sub()
                     ChangePumpControlMode(0, iLp, 0)
                     ChangePumpSetPoint(0, iLp, 0)
                     ChangePumpCalibration(0, iLp, 0.016667)
                 End Sub)
        ' The wait for OutPercent 0 is what keeps the totaliser from adding again after the clear
        ' below.
        Assert.True(App.WaitFor(Function() goLoops(0, iLp).OutPercent = 0), "pump stopped")
        App.OnUi(Sub()
                     ChangePumpTotalTo0(0, iLp, 0)
                     ' The total is zeroed only now, then the main screen is shown for the next
                     ' test.
                     AppFixture.Tap(App.Main.btnMain)
                 End Sub)
    End Sub
End Class
