' Shows a live overview of unit 0's control loops: sixteen SynLoop gauges, a heater, a mixer motor
' picture and three pump icons. Load puts the gauges into colGauges and calls SetupGauges, which
' gives each gauge the index of the first goLoops entry whose name starts with the gauge's Tag.
' UpdateForm runs on Activated and then on every Timer1 tick. It chooses the gas gauge tags, runs
' the mapping again when they change, and copies setpoint, value and mode into each mapped gauge.
' Activated needs Load to have built colGauges first, and FormClosing stops the timer and releases
' the gauges. Clicking a gauge or a pump opens the gauge screen for that loop index.
Namespace RalmeVo
Public Class frmCGSynoptic
    Dim Style As Integer = 0
    Dim Toggle As Integer = 0
    ''' <summary>
    ''' The sixteen SynLoop gauges in the order Load adds them. It is Nothing before Load and after
    ''' FormClosing, and SetupGauges and UpdateForm walk it.
    ''' </summary>
    Private colGauges As Collection

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Uses the same one-or-fewer TMFC test that makes UpdateForm choose the volume-flow tags.
        If UnitIni(0).NumTMFCs <= 1 Then
            picGasMix.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The unit is ignored because every lookup on this form is fixed to unit 0.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        'NOOP
    End Sub

    ''' <summary>
    ''' LpNum is only set here. This runs from Load, and again from UpdateForm when it changes
    ''' the gas gauge tags.
    ''' </summary>
    Private Sub SetupGauges()
        'Goes through all gauges and sets the loop number
        Dim Gauge As SynLoop
        Dim LoopName As String, Index As Integer
        Dim TempName As String
        Try
            For Each Gauge In colGauges
                ' Starts at -1 so a gauge whose tag matches no loop keeps an out-of-range index,
                ' and UpdateForm then hides it.
                Gauge.LpNum = -1
                LoopName = UCase(Gauge.Tag)
                ' The OvlMix gauge is matched to the OvlAir loop, and UpdateForm shows that loop
                ' under the name OvlMix.
                If LoopName = "OVLMIX" Then
                    LoopName = "OVLAIR"
                End If
                ' Both names are uppercased and InStr must return 1, so this is a case-insensitive
                ' prefix match. The lowest index wins: a tag "Gas" with loops GasTemp at 2 and
                ' GasFlo at 4 gives LpNum 2.
                For Index = 0 To 31
                    TempName = UCase(goLoops(0, Index).LpName)
                    If InStr(TempName, LoopName) = 1 Then
                        'This is necessary as many loop names could start with the same string
                        'ie:gastemp and gasflo; FMO3L3 && FMO3L31
                        Gauge.LpNum = Index
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            ' An exception ends the pass. The current gauge keeps -1, and gauges not yet reached
            ' keep their earlier LpNum.
            MsgBox(ex.ToString())
        End Try
    End Sub

    Public Sub UpdateForm()
        Dim Gauge As SynLoop, Index As Integer, GaugeIndex As Integer
        Dim TempName As String, Changed As Boolean = False
        ' The old tag is kept so the mapping reruns only when the flow mode actually switches.
        ' SynLoop4 stands for all four gas gauges because they are always retagged together, and
        ' Object.Equals compares the string values.
        Dim OldTag As Object = SynLoop4.Tag

        ' With more than one TMFC the gas gauges follow the mass-flow loops ending in Flo.
        ' Otherwise they use the bare volume-flow names.
        If UnitIni(0).NumTMFCs > 1 Then
            SynLoop4.Tag = "AirFlo" 'Mass Flow
            SynLoop5.Tag = "O2Flo"
            SynLoop6.Tag = "N2Flo"
            SynLoop7.Tag = "CO2Flo"
        Else
            SynLoop4.Tag = "Air" 'Volume Flow
            SynLoop5.Tag = "O2"
            SynLoop6.Tag = "N2"
            SynLoop7.Tag = "CO2"
        End If
        If Not colGauges Is Nothing AndAlso Not Object.Equals(OldTag, SynLoop4.Tag) Then
            SetupGauges()
        End If

        ' Raises the four gas gauges in z-order so they draw above any sibling controls they
        ' overlap.
        SynLoop4.BringToFront()
        SynLoop5.BringToFront()
        SynLoop6.BringToFront()
        SynLoop7.BringToFront()

        GaugeIndex = -1
        ' The heater follows the first loop whose name starts with TEMP. An output of 0.1 or
        ' below, such as 0.05, or no such loop at all shows it as off (Mode 0).
        For Index = 0 To 31
            TempName = UCase(goLoops(0, Index).LpName)
            If InStr(TempName, "TEMP") = 1 Then
                'This is necessary as many loop names could start with the same string
                'ie:gastemp and gasflo; FMO3L3 && FMO3L31
                GaugeIndex = Index
                Exit For
            End If
        Next
        If GaugeIndex >= 0 Then
            If goLoops(0, GaugeIndex).OutPercent > 0.1 Then 'If there is actual output then we are heating
                SynHeater1.Mode = 1
            Else
                SynHeater1.Mode = 0
            End If
        Else
            SynHeater1.Mode = 0
        End If
        SynHeater1.Refresh()

        'Now set mixer mode
        GaugeIndex = -1
        ' The mixer uses the same test on the first AGIT loop. The picture is swapped from the
        ' picMtrOn and picMtrOff boxes.
        For Index = 0 To 31
            TempName = UCase(goLoops(0, Index).LpName)
            If InStr(TempName, "AGIT") = 1 Then
                'This is necessary as many loop names could start with the same string
                'ie:gastemp and gasflo; FMO3L3 && FMO3L31
                GaugeIndex = Index
                Exit For
            End If
        Next
        If GaugeIndex >= 0 Then
            If goLoops(0, GaugeIndex).OutPercent > 0.1 Then
                picMotor.Image = picMtrOn.Image
            Else
                picMotor.Image = picMtrOff.Image
            End If
        Else
            picMotor.Image = picMtrOff.Image
        End If

        If Not colGauges Is Nothing Then
            For Each Gauge In colGauges
                GaugeIndex = Gauge.LpNum
                ' Only indices 0 to 31 address goLoops. The -1 left by SetupGauges takes the Else
                ' branch, which blanks and hides the gauge.
                If GaugeIndex >= 0 And GaugeIndex < 32 Then
                    ' This is an exact, case-sensitive compare, unlike the uppercased prefix match
                    ' in SetupGauges.
                    If goLoops(0, GaugeIndex).LpName = "OvlAir" Then  'So OvlMix and Air appear under the same button.
                        Gauge.LpName = "OvlMix"
                    Else
                        Gauge.LpName = goLoops(0, GaugeIndex).LpName
                    End If
                    ' FormatDecimal gets the unit (0) and the loop index as well as the raw value.
                    Gauge.SP = FormatDecimal(0, GaugeIndex, goLoops(0, GaugeIndex).SetPoint)
                    Gauge.PV = FormatDecimal(0, GaugeIndex, goLoops(0, GaugeIndex).CurrValue)
                    Gauge.Mode = CInt(goLoops(0, GaugeIndex).ControlMode)

                    'Added a patch so pH will appear with a manual control.
                    If (goLoops(0, GaugeIndex).LoopType = B310CTRL.clsB310Loop.LpType.LT_PH) And (goLoops(0, GaugeIndex).OutputADevice = 1) And UnitIni(0).GasMixMode = 1 Then
                        Gauge.Mode = 0
                    End If

                    If Gauge.Visible = False Then
                        Gauge.Visible = True
                        Changed = True
                    End If
                    ' Gauges tagged Pump1 to Pump3 also drive the matching pump icon. The icon is
                    ' on while the loop output is above 0.1.
                    If Gauge.Tag = "Pump1" Then
                        If goLoops(0, GaugeIndex).OutPercent > 0.1 Then
                            SynPump1.Mode = 1
                        Else
                            SynPump1.Mode = 0
                        End If
                        SynPump1.Refresh()
                    ElseIf Gauge.Tag = "Pump2" Then
                        If goLoops(0, GaugeIndex).OutPercent > 0.1 Then
                            SynPump2.Mode = 1
                        Else
                            SynPump2.Mode = 0
                        End If
                        SynPump2.Refresh()
                    ElseIf Gauge.Tag = "Pump3" Then
                        If goLoops(0, GaugeIndex).OutPercent > 0.1 Then
                            SynPump3.Mode = 1
                        Else
                            SynPump3.Mode = 0
                        End If
                        SynPump3.Refresh()
                    End If
                Else
                    Gauge.LpName = ""
                    Gauge.SP = ""
                    Gauge.PV = ""
                    If Gauge.Visible = True Then
                        Gauge.Visible = False
                        Changed = True
                    End If
                End If
            Next
        End If
        ' Repaints the whole form after all gauges and icons are updated.
        Me.Refresh()
    End Sub

    Private Sub frmCGSynoptic_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim Ctrl As Control

        'This Sub Makes sure all objects are reset on screen
        'if they are set to invisible
        For Each Ctrl In colGauges
            Ctrl.Visible = True
        Next
        SynPump1.Visible = True
        SynPump2.Visible = True
        SynPump3.Visible = True
        UpdateForm()
        Timer1.Enabled = True
    End Sub


    Private Sub frmCGSynoptic_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Dim Gauge As Control

        ' When FormClosing has already run, colGauges is Nothing and this block is skipped.
        ' Otherwise it releases the gauges and every named control on the form.
        If Not colGauges Is Nothing Then
            For Each Gauge In colGauges
                Gauge.Dispose()
            Next
            colGauges.Clear()
            colGauges = Nothing

            Timer1.Dispose()
            picGasMix.Dispose()
            picMtrOff.Dispose()
            picMtrOn.Dispose()
            picMotor.Dispose()
            SynLoop16.Dispose()
            SynLoop15.Dispose()
            SynLoop14.Dispose()
            SynHeater1.Dispose()
            SynPump3.Dispose()
            SynPump2.Dispose()
            SynPump1.Dispose()
            SynLoop13.Dispose()
            SynLoop12.Dispose()
            SynLoop11.Dispose()
            SynLoop10.Dispose()
            SynLoop9.Dispose()
            SynLoop8.Dispose()
            SynLoop7.Dispose()
            SynLoop6.Dispose()
            SynLoop5.Dispose()
            SynLoop4.Dispose()
            SynLoop3.Dispose()
            SynLoop2.Dispose()
            SynLoop1.Dispose()
            components.Dispose()

        End If

    End Sub

    Private Sub frmCGSynoptic_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Gauge As Control

        ' Hides the form before its gauges are disposed.
        Me.Visible = False
        ' The Disposed handler finds colGauges cleared below and leaves Timer1 as it is, so the
        ' refresh is stopped here; otherwise each visit left a timer updating a closed screen.
        Timer1.Enabled = False

        ' Releases the gauges and drops the collection, so the next Load builds it again.
        If Not colGauges Is Nothing Then
            For Each Gauge In colGauges
                Gauge.Dispose()
            Next
            colGauges.Clear()
            colGauges = Nothing
        End If

    End Sub

    Private Sub frmCGSynoptic_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Gauge As Control

        PositionScreen(Me)
        ' Double buffering cuts flicker from the repaints that UpdateForm forces on each tick.
        Me.DoubleBuffered = True

        ' Any collection left from an earlier Load is released before a new one is made.
        If Not colGauges Is Nothing Then
            For Each Gauge In colGauges
                Gauge.Dispose()
            Next
            colGauges.Clear()
            colGauges = Nothing
        End If
        ' Only the SynLoop gauges go in. The heater, motor and pump icons are handled by name in
        ' UpdateForm.
        colGauges = New Collection
        colGauges.Add(Me.SynLoop1)
        colGauges.Add(Me.SynLoop2)
        colGauges.Add(Me.SynLoop3)
        colGauges.Add(Me.SynLoop4)
        colGauges.Add(Me.SynLoop5)
        colGauges.Add(Me.SynLoop6)
        colGauges.Add(Me.SynLoop7)
        colGauges.Add(Me.SynLoop8)
        colGauges.Add(Me.SynLoop9)
        colGauges.Add(Me.SynLoop10)
        colGauges.Add(Me.SynLoop11)
        colGauges.Add(Me.SynLoop12)
        colGauges.Add(Me.SynLoop13)
        colGauges.Add(Me.SynLoop14)
        colGauges.Add(Me.SynLoop15)
        colGauges.Add(Me.SynLoop16)
        ' The mapping must exist before Activated calls UpdateForm, because UpdateForm reads
        ' LpNum.
        SetupGauges()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Each tick reads goLoops again so the displayed values track the live loop data.
        UpdateForm()
    End Sub

    Private Sub SynLoop1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop1.Click
        ' LpNum is passed as is, which is -1 when SetupGauges found no matching loop.
        MainForm.CallGaugeScreen(SynLoop1.LpNum)
    End Sub

    Private Sub SynLoop2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop2.Click
        MainForm.CallGaugeScreen(SynLoop2.LpNum)
    End Sub

    Private Sub SynLoop3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop3.Click
        MainForm.CallGaugeScreen(SynLoop3.LpNum)
    End Sub

    Private Sub SynLoop4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop4.Click
        MainForm.CallGaugeScreen(SynLoop4.LpNum)
    End Sub

    Private Sub SynLoop5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop5.Click
        MainForm.CallGaugeScreen(SynLoop5.LpNum)
    End Sub

    Private Sub SynLoop6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop6.Click
        MainForm.CallGaugeScreen(SynLoop6.LpNum)
    End Sub

    Private Sub SynLoop7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop7.Click
        MainForm.CallGaugeScreen(SynLoop7.LpNum)
    End Sub

    Private Sub SynLoop8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop8.Click
        MainForm.CallGaugeScreen(SynLoop8.LpNum)
    End Sub

    Private Sub SynLoop9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop9.Click
        MainForm.CallGaugeScreen(SynLoop9.LpNum)
    End Sub

    Private Sub SynLoop10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop10.Click
        MainForm.CallGaugeScreen(SynLoop10.LpNum)
    End Sub

    Private Sub SynLoop11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop11.Click
        MainForm.CallGaugeScreen(SynLoop11.LpNum)
    End Sub

    Private Sub SynLoop12_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop12.Click
        MainForm.CallGaugeScreen(SynLoop12.LpNum)
    End Sub

    Private Sub SynLoop13_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop13.Click
        MainForm.CallGaugeScreen(SynLoop13.LpNum)
    End Sub

    Private Sub SynLoop14_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop14.Click
        MainForm.CallGaugeScreen(SynLoop14.LpNum)
    End Sub

    Private Sub SynLoop15_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynLoop15.Click
        MainForm.CallGaugeScreen(SynLoop15.LpNum)
    End Sub

    Private Sub SynPump1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynPump1.Click
        ' The pump icons have no loop of their own. Each one opens the loop of SynLoop1, SynLoop2
        ' or SynLoop3.
        MainForm.CallGaugeScreen(SynLoop1.LpNum)
    End Sub

    Private Sub SynPump2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynPump2.Click
        MainForm.CallGaugeScreen(SynLoop2.LpNum)
    End Sub

    Private Sub SynPump3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SynPump3.Click
        MainForm.CallGaugeScreen(SynLoop3.LpNum)
    End Sub

    Private Sub SynLoop16_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SynLoop16.Click
        MainForm.CallGaugeScreen(SynLoop16.LpNum)
    End Sub
End Class
End Namespace
