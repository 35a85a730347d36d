''' <summary>
''' The cascade screen (frmCasc1, toolbar Cascade) in the started program: a cascade set with the
''' number pad is stored in CONTROL0.CFG and moves the follower's setpoint in the control pass; it
''' is shown again, disabled and unlinked; no source, and the O2/N2 overlap rule of the save.
''' </summary>
<Collection("App")>
Public Class CascadeTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
    End Sub

    <Fact>
    Public Sub CascadeSetOnTheScreenIsStoredAndMovesTheFollowerSetpointWithTheMastersOutput()
        Dim f As frmCasc1 = OpenCascade("Temp")
        PickRow(f.cboLp1, "Pump1")
        Pad(f.txtMinSet1, "5") : Pad(f.txtMaxSet1, "40") : Pad(f.txtMinOut1, "20") : Pad(f.txtMaxOut1, "70")
        App.OnUi(Sub() AppFixture.Tap(f.cmdActive1))
        LeaveScreen()
        Dim sSect As String = App.OnUi(Function() GetLoopSection(ReadTextFile(App.WriteDrive & "Active\CONTROL0.CFG"), 2))
        Assert.Equal({"1", "5", "40", "20", "2", "1", "1"}, {"CascadeFrom", "CascadeLowLimit", "CascadeHighLimit", "CascadeOffset", "CascadeGain", "CascadeLinear", "CascadeEnable"}.Select(Function(k) GetString(sSect, k)))
        Try
            ' Temperature in Auto: below its setpoint (37) it heats at 100 %, above it the output is 0.
            App.OnUi(Sub() ChangeControlMode(0, 1, 1))
            SetRtd("30.0")
            Assert.True(App.WaitFor(Function() goLoops(0, 2).SetPoint = 40, 30), "end setpoint")
            SetRtd("40.0")
            Assert.True(App.WaitFor(Function() goLoops(0, 2).SetPoint = 5, 30), "start setpoint")
        Finally
            App.OnUi(Sub() ChangeControlMode(0, 1, 0))
            SetRtd("37.0")
            Unlink(2, 0, 100, 0)
        End Try
    End Sub

    <Fact>
    Public Sub StoredCascadeIsShownAgainThenDisabledAndUnlinked()
        App.OnUi(Sub()
                     ChangeCascFrom(0, 0, 1) : ChangeCascMinSet(0, 0, 50) : ChangeCascMaxSet(0, 0, 150)
                     ChangeCascOffset(0, 0, 10) : ChangeCascGain(0, 0, 2) : ChangeCascEnable(0, 0, 1, 1)
                 End Sub)
        Dim f As frmCasc1 = OpenCascade("Temp")
        Assert.Equal({"Agit", "50", "150", "10.0", "60.0", RM.Rs("YES")}, App.OnUi(Function() {f.cboLp1.Text, f.txtMinSet1.Text, f.txtMaxSet1.Text, f.txtMinOut1.Text, f.txtMaxOut1.Text, f.cmdActive1.Text}))
        App.OnUi(Sub() AppFixture.Tap(f.cmdActive1))
        LeaveScreen()
        Assert.False(App.OnUi(Function() goLoops(0, 0).CascadeEnable))
        Assert.Contains("CascadeEnable=0", App.OnUi(Function() GetLoopSection(ReadTextFile(App.WriteDrive & "Active\CONTROL0.CFG"), 0)))
        ' Choosing None takes the loop out of the cascade at once.
        f = OpenCascade("Temp")
        PickRow(f.cboLp1, RM.Rs("NONE"))
        LeaveScreen()
        Assert.Equal(-1, App.OnUi(Function() goLoops(0, 0).CascadeFrom))
        Assert.Contains("CascadeFrom=-1", App.OnUi(Function() GetLoopSection(ReadTextFile(App.WriteDrive & "Active\CONTROL0.CFG"), 0)))
        Unlink(0, 25, 200, 25)
    End Sub

    <Fact>
    Public Sub ScreenOpensEmptyWhenNoLoopCanBeACascadeSource()
        Dim aTypes() As clsB310Loop.LpType = App.OnUi(Function() Enumerable.Range(0, 32).Select(Function(i) goLoops(0, i).LoopType).ToArray())
        Dim iBoxes As Integer = App.BoxesSeen().Count
        Try
            App.OnUi(Sub()
                         For i As Integer = 0 To 31
                             If aTypes(i) <> clsB310Loop.LpType.LT_NONE Then goLoops(0, i).LoopType = clsB310Loop.LpType.LT_FS_PUMP
                         Next
                     End Sub)
            Dim f As frmCasc1 = OpenCascade(Nothing)
            Assert.Equal(0, App.OnUi(Function() f.cboLpFrom.Items.Count))
            LeaveScreen()
            Assert.Equal(iBoxes, App.BoxesSeen().Count)
        Finally
            App.OnUi(Sub()
                         For i As Integer = 0 To 31
                             goLoops(0, i).LoopType = aTypes(i)
                         Next
                     End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub O2CascadeWhoseSetpointOverlapsTheN2CascadeIsRefusedAndCleared()
        Dim iTmfcs As Integer = App.OnUi(Function() UnitIni(0).NumTMFCs)
        Try
            ' Three TMFCs: GasFlo stands as the O2 loop and Pump2 as the N2 loop, N2 already cascaded
            ' from the temperature with a setpoint above 0 for every output above 0.
            App.OnUi(Sub()
                         UnitIni(0).NumTMFCs = 3
                         goLoops(0, 7).LpName = "O2Flo  (2)"
                         goLoops(0, 3).LpName = "N2Flo  (3)"
                         ChangeCascFrom(0, 3, 1) : ChangeCascMaxSet(0, 3, 5)
                     End Sub)
            Dim f As frmCasc1 = OpenCascade("Temp")
            Assert.Equal("N2Flo  (3)", App.OnUi(Function() f.cboLp1.Text))
            PickRow(f.cboLp2, "O2Flo  (2)")
            LeaveScreen()
            Assert.Contains(App.BoxesSeen(), Function(s) s.EndsWith(": O2 and N2 setpoints cannot be non-zero at the same time."))
            Assert.Equal(-1, App.OnUi(Function() goLoops(0, 7).CascadeFrom))
        Finally
            App.OnUi(Sub()
                         UnitIni(0).NumTMFCs = iTmfcs
                         goLoops(0, 7).LpName = "GasFlo"
                         goLoops(0, 3).LpName = "Pump2"
                     End Sub)
            Unlink(3, 0, 100, 0)
            Unlink(7, 0, 1, 0)
        End Try
    End Sub

    ' Opens the screen with the toolbar button and chooses the master (none: leave the first).
    Private Function OpenCascade(ByVal sMaster As String) As frmCasc1
        If App.OnUi(Function() TypeOf CurrentForm Is frmCasc1) Then LeaveScreen()
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnCasc))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmCasc1), "cascade screen")
        Dim f As frmCasc1 = App.OnUi(Function() CType(CurrentForm, frmCasc1))
        If sMaster IsNot Nothing Then PickRow(f.cboLpFrom, sMaster)
        Return f
    End Function

    Private Sub PickRow(ByVal cbo As ComboBox, ByVal sName As String)
        App.OnUi(Sub() cbo.SelectedIndex = cbo.Items.Cast(Of Object).ToList().FindIndex(Function(o) o.ToString() = sName))
        Assert.Equal(sName, App.OnUi(Function() cbo.Text))
    End Sub

    ' Taps a box, types the value on the number pad and presses Enter.
    Private Sub Pad(ByVal txt As TextBox, ByVal sValue As String)
        Dim oPad As frmInNumber = App.Pad(txt, sValue)
        Assert.True(App.WaitFor(Function() Not oPad.Visible And Val(txt.Text) = Val(sValue)), txt.Name)
    End Sub

    ' Back to the summary: hiding the screen saves the changed cascades.
    Private Sub LeaveScreen()
        App.OnUiLater(Sub() AppFixture.Tap(App.Main.btnMain))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is Formcolor), "summary")
    End Sub

    Private Sub SetRtd(ByVal sCelsius As String)
        App.SetInput("rtd_c", sCelsius)
    End Sub

    ' Puts a loop's cascade and setpoint back as the unit's default file has them.
    Private Sub Unlink(ByVal iLoop As Integer, ByVal fLo As Double, ByVal fHi As Double, ByVal fSetPt As Single)
        App.OnUi(Sub()
                     ChangeCascFrom(0, iLoop, -1) : ChangeCascMinSet(0, iLoop, fLo) : ChangeCascMaxSet(0, iLoop, fHi)
                     ChangeCascOffset(0, iLoop, 0) : ChangeCascGain(0, iLoop, 1) : ChangeCascLinear(0, iLoop, 0) : ChangeCascEnable(0, iLoop, -1, 0)
                     goLoops(0, iLoop).SetPoint = fSetPt
                 End Sub)
    End Sub
End Class
