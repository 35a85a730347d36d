''' <summary>
''' The service screen (frmService) as the maintenance page opens it, against the bus stand-in:
''' forced pump, buzzer and gas valve outputs, TMFC and VS pump loops switched on and off, a TMFC
''' setpoint, the live read-back, and every override released when the screen closes.
''' </summary>
<Collection("App")>
Public Class ServiceTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
    End Sub

    ' The service button of Setup's maintenance page opens the screen (the button shows in
    ' maintenance mode, see SetupSystemTests).
    Private Function OpenService() As frmService
        App.OnUi(Sub()
                     CurrentPrivilegeLevel = PL_ADMIN
                     AppFixture.Tap(App.Main.btnMain)
                     AppFixture.Tap(App.Main.btnSetup)
                 End Sub)
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmTabSetup))
        App.OnUi(Sub() AppFixture.Tap(CType(CurrentForm, frmTabSetup).Button1))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmService))
        Return App.OnUi(Function() CType(CurrentForm, frmService))
    End Function

    Private Sub CloseService()
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnMain))
    End Sub

    Private Function Outputs(ByVal iSlot As Integer) As String
        Return App.Unit.FindModule(0, iSlot).Describe()
    End Function

    <Fact>
    Public Sub PumpAndBuzzerAreForcedAtTheStandInShownAndReleasedOnClose()
        Dim frm = OpenService()
        Try
            App.OnUi(Sub() AppFixture.Tap(frm.btnP1On))
            Assert.True(App.WaitFor(Function() Outputs(0).Contains(" SPWM6=2000/2000") And frm.lblFSP1Out.Text = "100.0"), Outputs(0))
            App.OnUi(Sub() AppFixture.Tap(frm.btnBuzzOn))
            Assert.True(App.WaitFor(Function() Outputs(0).Contains(" SPWM4=2000/2000")), Outputs(0))
            App.OnUi(Sub() AppFixture.Tap(frm.btnBuzzOff))
            Assert.True(App.WaitFor(Function() Outputs(0).Contains(" SPWM4=0/2000")), Outputs(0))
            App.OnUi(Sub() AppFixture.Tap(frm.btnBuzzOn))
        Finally
            CloseService()
        End Try
        ' Released: the pump loop (off) and the alarm scan (no alarm) write their outputs again.
        Assert.True(App.WaitFor(Function() Outputs(0).Contains(" SPWM6=0/10000") And Outputs(0).Contains(" SPWM4=0/2000")), Outputs(0))
    End Sub

    <Fact>
    Public Sub SpargeGasButtonOpensOneValveAndClosesTheOthers()
        Dim frm = OpenService()
        Try
            App.OnUi(Sub() AppFixture.Tap(frm.btnSGO2))
            Assert.True(App.WaitFor(Function() Outputs(3).Contains("SPWM0=0/2000 SPWM1=0/2000 SPWM2=2000/2000 SPWM3=0/2000")), Outputs(3))
            App.OnUi(Sub() AppFixture.Tap(frm.btnSGOff))
            Assert.True(App.WaitFor(Function() Outputs(3).Contains("SPWM0=0/2000 SPWM1=0/2000 SPWM2=0/2000 SPWM3=0/2000")), Outputs(3))
            Assert.Equal(System.Drawing.Color.Red, App.OnUi(Function() frm.btnSGOff.BackColor))
            ' Without the unit's controller a gas button does nothing, as the other buttons.
            App.OnUi(Sub()
                         Dim oCtrl = objController(0)
                         objController(0) = Nothing
                         Try
                             AppFixture.Tap(frm.btnSGCO2)
                         Finally
                             objController(0) = oCtrl
                         End Try
                     End Sub)
        Finally
            CloseService()
        End Try
    End Sub

    <Fact>
    Public Sub TmfcLoopIsSwitchedOnTakesASetpointAndIsSwitchedOff()
        Dim iLp As Integer = App.OnUi(Function() Enumerable.Range(0, 32).First(Function(i) goLoops(0, i).LpName = "GasFlo"))
        Dim fSP As Single = App.OnUi(Function() goLoops(0, iLp).SetPoint)
        Dim frm = OpenService()
        Try
            App.OnUi(Sub() AppFixture.Tap(frm.btnGS1))
            Assert.Equal(11, CInt(App.OnUi(Function() goLoops(0, iLp).ControlMode)))
            Assert.Equal("11", App.Cfg(iLp, "ControlMode"))
            App.Pad(frm.lblG1SP, "0.5")
            ' Stored for the loop; the row shows the loop's setpoint (a cascade may set it anew).
            Assert.True(App.WaitFor(Function() App.Cfg(iLp, "Setpoint") = "0.5"))
            Assert.True(App.WaitFor(Function() frm.lblG1SP.Text = Format(goLoops(0, iLp).SetPoint, "##0.00")))
            App.OnUi(Sub() AppFixture.Tap(frm.btnGS1))
            Assert.Equal(0, CInt(App.OnUi(Function() goLoops(0, iLp).ControlMode)))
        Finally
            CloseService()
            App.OnUi(Sub()
                         ChangeControlMode(0, iLp, 0)
                         ChangeSetPoint(0, iLp, fSP)
                     End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub TmfcAndVsPumpLoopsInSlot0AreSwitchedOnAndOff()
        ' Slot 0 holds the agitation loop; for this test it is taken as a TMFC and then as a VS pump.
        Try
            For Each t In {Tuple.Create(B310CTRL.clsB310Loop.LpType.LT_ANALOG, 11), Tuple.Create(B310CTRL.clsB310Loop.LpType.LT_VSPUMP, 2)}
                App.OnUi(Sub() goLoops(0, 0).LoopType = t.Item1)
                Dim frm = OpenService()
                Dim oBtn As Button = If(t.Item2 = 11, frm.btnGS1, frm.btnVSP1)
                App.OnUi(Sub() AppFixture.Tap(oBtn))
                Assert.Equal(t.Item2, CInt(App.OnUi(Function() goLoops(0, 0).ControlMode)))
                App.OnUi(Sub() AppFixture.Tap(oBtn))
                Assert.Equal(0, CInt(App.OnUi(Function() goLoops(0, 0).ControlMode)))
                Assert.Equal(System.Drawing.Color.Red, App.OnUi(Function() oBtn.BackColor))
                CloseService()
            Next
            Assert.DoesNotContain(App.BoxesSeen(), Function(s) s.StartsWith("Unhandled") Or s.Contains("ChgControlMode"))
        Finally
            CloseService()
            App.OnUi(Sub()
                         goLoops(0, 0).LoopType = B310CTRL.clsB310Loop.LpType.LT_AGIT
                         ChangeControlMode(0, 0, 0)
                     End Sub)
        End Try
    End Sub
End Class
