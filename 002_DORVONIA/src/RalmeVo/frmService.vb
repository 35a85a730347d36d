' Provides a manual service screen for one unit, chosen by Unit, that lets an operator force
' single hardware outputs on or off, switch control loops between modes and edit setpoints, while
' showing live values. On load and on every activation, ConfigureServiceScreen decides which
' groups to show from UnitIni. It then fills each row from the first matching entries among the
' unit's 32 goLoops. It stores in control Tags either a packed module*256+device address or a loop
' index, plus 100 when the loop is in an active mode. Click handlers decode those Tags and call
' OverrideSPWM/ReleaseSPWM on objController(mUnit).HdwModules or ChangeControlMode, while Timer1
' refreshes the value labels from the same Tags. Closing or hiding the form runs
' ReleaseAllOverrides, which hands the buzzer, pump and gas-mixer outputs back and clears
' OverlayServiceOverride.
Namespace RalmeVo
Public Class frmService

    ''' <summary>
    ''' Index of the unit this screen works on; it selects the objController, UnitIni and goLoops
    ''' entries, so it must be set before the form loads or is activated, because both events use it
    ''' at once.
    ''' </summary>
    Private mUnit As Integer

    Public Property Unit() As Integer
        Get
            Unit = mUnit

        End Get
        Set(ByVal Value As Integer)

            mUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' Serves every on/off button pair (FS pumps, S outputs, buzzer). A Flat style marks the
    ''' pressed button of a pair. Clicking an unpressed button presses it, forces its output and
    ''' un-presses its partner. Clicking the pressed button un-presses it and releases the override,
    ''' so the output goes back to its normal control.
    ''' </summary>
    Private Sub ProcessButtonClick(ByVal source As Object)

        ' Without a controller for this unit the click does nothing, not even change the button's
        ' look.
        If objController(mUnit) Is Nothing Then Exit Sub
        Dim nModI, nDevI As Integer
        Dim i As B310CTRL.clsB310HdwModule
        Dim tNextcontrol As Object
        '
        nModI = source.Tag \ 256
        nDevI = source.Tag Mod 256
        '
        If source.FlatStyle = Windows.Forms.FlatStyle.Standard Then

            source.FlatStyle = FlatStyle.Flat
            Dim nDevLine As Integer = source.tag
            ' Only a button whose Text is exactly "On" takes this path; any other text, including
            ' "Off", takes the off path.
            If source.Text = "On" Then
                source.BackColor = Color.LimeGreen


                ' The partner is found by tab order: for an On button it is the previous control,
                ' so each On button must directly follow its Off button in tab order.
                tNextcontrol = Me.GetNextControl(source, False)

                ' Module numbers below 80 are addressed directly; values 80 to 99 all go to module
                ' 0, device 4, the buzzer's output; 100 or more forces nothing.
                If nModI < 80 Then


                    i = objController(mUnit).HdwModules(nModI)

                    If i Is Nothing Then Exit Sub
                    ' On passes 2000 as the third argument, while Off passes 0, with 2000 as the
                    ' second argument in both cases.
                    i.OverrideSPWM(nDevI, 2000, 2000)

                ElseIf nModI < 100 Then
                    i = objController(mUnit).HdwModules(0)
                    If i Is Nothing Then Exit Sub
                    i.OverrideSPWM(4, 2000, 2000)
                End If

            Else

                source.BackColor = Color.Red
                ' For an Off button the partner is the next control in tab order.
                tNextcontrol = Me.GetNextControl(source, True)

                If nModI < 80 Then

                    i = objController(mUnit).HdwModules(nModI)

                    If i Is Nothing Then Exit Sub
                    i.OverrideSPWM(nDevI, 2000, 0)

                ElseIf nModI < 100 Then
                    i = objController(mUnit).HdwModules(0)
                    If i Is Nothing Then Exit Sub
                    i.OverrideSPWM(4, 2000, 0)
                End If

            End If


            ' Un-pressing the partner keeps at most one button of the pair looking active; the
            ' late-bound calls need the partner to have FlatStyle and BackColor.
            tNextcontrol.FlatStyle = FlatStyle.Standard
            tNextcontrol.BackColor = Color.MediumBlue

        Else

            ' A second click on the pressed button restores its neutral look and releases the
            ' forced output.
            source.FlatStyle = FlatStyle.Standard
            source.BackColor = Color.MediumBlue

            If nModI < 80 Then

                i = objController(mUnit).HdwModules(nModI)

                If i Is Nothing Then Exit Sub
                i.ReleaseSPWM(nDevI)

            ElseIf nModI < 100 Then
                i = objController(mUnit).HdwModules(0)
                If i Is Nothing Then Exit Sub
                i.ReleaseSPWM(4)
            End If

        End If

        lblFSP1Out.Select()  'clears focus from button

    End Sub

    ''' <summary>
    ''' Both this handler and frmService_Closing call ReleaseAllOverrides, so the releases run on
    ''' each of these events.
    ''' </summary>
    Private Sub frmService_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ReleaseAllOverrides()

    End Sub

    Private Sub frmService_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call PositionScreen(Me)

        ConfigureServiceScreen()

    End Sub
    ''' <summary>
    ''' Runs on Load and again on every Activated, so group visibility and row contents are rebuilt
    ''' from the current configuration and loop states each time. It ends by enabling Timer1, which
    ''' starts the periodic refresh only once the Tags the Update routines read have been set.
    ''' </summary>
    Private Sub ConfigureServiceScreen()

        Dim j As Integer

        FillBuzzerOutputs()

        FillFSPumps()


        j = UnitIni(mUnit).NumTMFCs

        ' The TMFC group shows when this unit has any TMFC or when unit 0's OvlyTMFC is 1; the
        ' second test always reads UnitIni(0), whatever mUnit is.
        If j > 0 Or UnitIni(0).OvlyTMFC = 1 Then
            grpTMFC.Visible = True
            FillTMFCs()
        Else
            grpTMFC.Visible = False
        End If

        ' With zero or one TMFC the gas mixer group is shown; with two or more it is hidden.
        If j <= 1 Then  'just give DK/SK sparge
            grpGasMix.Visible = True
        Else
            grpGasMix.Visible = False
        End If

        ' This only hides the group; nothing in this form makes grpOutput visible again, and
        ' UpdateSterOuts skips its refresh while it is hidden.
        If UnitIni(mUnit).UnitType <> 1 Then    'only prompt for final sterilize
            grpOutput.Visible = False
        End If

        If UnitIni(mUnit).OvlyMix > 0 Then
            grpOvlMix.Visible = True
        Else
            grpOvlMix.Visible = False
        End If


        FillVSPumps()

        Timer1.Enabled = True

    End Sub

    ''' <summary>
    ''' Scans loops 0 to 31 and binds the first three of type LT_FS_PUMP, in loop order, to rows 1
    ''' to 3. Each row's name label, Off and On buttons and output label all get the same packed
    ''' address OutputModuleA*256+OutputADevice, so module 1, device 3 gives 259. A row with no
    ''' matching loop keeps whatever Tag it had before.
    ''' </summary>
    Private Sub FillFSPumps()

        Dim i, j As Integer

        j = 0

        For i = 0 To 31

            If goLoops(mUnit, i).LoopType = B310CTRL.clsB310Loop.LpType.LT_FS_PUMP Then


                ' j counts pump loops found, not loop indexes, so row n holds the nth pump loop
                ' even if other loop types come between them.
                j += 1

                Select Case j

                    Case 1


                        lblFSP1.Text = goLoops(mUnit, i).LpName
                        lblFSP1.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice    'so can put setpoint
                        btnP1Off.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice
                        btnP1On.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice

                        lblFSP1Out.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice


                    Case 2

                        lblFSP2.Text = goLoops(mUnit, i).LpName
                        lblFSP2.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice    'so can put setpoint
                        btnP2Off.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice
                        btnP2On.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice
                        lblFSP2Out.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice


                    Case 3


                        lblFSP3.Text = goLoops(mUnit, i).LpName
                        lblFSP3.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice    'so can put setpoint
                        btnP3Off.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice
                        btnP3On.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice
                        lblFSP3Out.Tag = goLoops(mUnit, i).OutputModuleA * 256 + goLoops(mUnit, i).OutputADevice

                End Select

                ' Stops after the third pump; any later pump loops get no row.
                If j = 3 Then Exit For

            End If


        Next

    End Sub

    ''' <summary>
    ''' Tag 4 decodes to module 0, device 4, the same output ReleaseBuzzer releases.
    ''' </summary>
    Private Sub FillBuzzerOutputs()

        btnBuzzOff.Tag = 4
        btnBuzzOn.Tag = 4
    End Sub

    ''' <summary>
    ''' Shows or hides a label and the three controls after it in tab order, so each row's controls
    ''' must be consecutive in tab order. ShowVSPRow and ShowTMFCRow walk the same way over four and
    ''' six following controls.
    ''' </summary>
    Private Sub ShowRow(ByVal Lbl As Control, ByVal Show As Boolean)
        Dim X As Control

        If Lbl Is Nothing Then Exit Sub

        Lbl.Visible = Show

        X = Me.GetNextControl(Lbl, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show


    End Sub
    Private Sub ShowVSPRow(ByVal Lbl As Control, ByVal Show As Boolean)
        Dim X As Control

        If Lbl Is Nothing Then Exit Sub

        Lbl.Visible = Show

        X = Me.GetNextControl(Lbl, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

    End Sub
    Private Sub ShowTMFCRow(ByVal Lbl As Control, ByVal Show As Boolean)
        Dim X As Control

        If Lbl Is Nothing Then Exit Sub

        Lbl.Visible = Show

        X = Me.GetNextControl(Lbl, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

        X = Me.GetNextControl(X, True)
        X.Visible = Show

    End Sub

    ''' <summary>
    ''' Hides all five rows first, then binds the first five LT_ANALOG loops to rows 1 to 5 and
    ''' shows only those, so unused rows stay hidden. The button Tag is the loop index, plus 100
    ''' when ControlMode is not 0. The PV, SP and output labels get the plain index, which
    ''' UpdateTMFCs and ChangeTMFCSetpoint use directly. A loop 7 in mode 11 gives a green button
    ''' with Tag 107 and labels with Tag 7.
    ''' </summary>
    Private Sub FillTMFCs()

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim i, j As Integer

        j = 0

        ShowTMFCRow(btnGS1, False)
        ShowTMFCRow(btnGS2, False)
        ShowTMFCRow(btnGS3, False)
        ShowTMFCRow(btnGS4, False)
        ShowTMFCRow(btnGS5, False)


        For i = 0 To 31

            If goLoops(mUnit, i).LoopType = B310CTRL.clsB310Loop.LpType.LT_ANALOG Then


                j += 1

                Select Case j

                    Case 1


                        btnGS1.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnGS1.BackColor = Color.Red
                            btnGS1.Tag = i
                        Else
                            btnGS1.BackColor = Color.LimeGreen
                            ' The +100 flag is what ProcessTMFCClick tests to pick the next mode,
                            ' so it must match the colour set here.
                            btnGS1.Tag = i + 100
                        End If

                        lblG1PV.Tag = i
                        lblG1SP.Tag = i
                        lblG1OU.Tag = i

                        ShowTMFCRow(btnGS1, True)


                    Case 2

                        btnGS2.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnGS2.BackColor = Color.Red
                            btnGS2.Tag = i
                        Else
                            btnGS2.BackColor = Color.LimeGreen
                            btnGS2.Tag = i + 100
                        End If

                        lblG2PV.Tag = i
                        lblG2SP.Tag = i
                        lblG2OU.Tag = i

                        ShowTMFCRow(btnGS2, True)

                    Case 3

                        btnGS3.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnGS3.BackColor = Color.Red
                            btnGS3.Tag = i
                        Else
                            btnGS3.BackColor = Color.LimeGreen
                            btnGS3.Tag = i + 100
                        End If

                        lblG3PV.Tag = i
                        lblG3SP.Tag = i
                        lblG3OU.Tag = i

                        ShowTMFCRow(btnGS3, True)

                    Case 4

                        btnGS4.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnGS4.BackColor = Color.Red
                            btnGS4.Tag = i
                        Else
                            btnGS4.BackColor = Color.LimeGreen
                            btnGS4.Tag = i + 100
                        End If

                        lblG4PV.Tag = i
                        lblG4SP.Tag = i
                        lblG4OU.Tag = i

                        ShowTMFCRow(btnGS4, True)

                    Case 5

                        btnGS5.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnGS5.BackColor = Color.Red
                            btnGS5.Tag = i
                        Else
                            btnGS5.BackColor = Color.LimeGreen
                            btnGS5.Tag = i + 100
                        End If

                        lblG5PV.Tag = i
                        lblG5SP.Tag = i
                        lblG5OU.Tag = i

                        ShowTMFCRow(btnGS5, True)

                End Select

                ' Stops after the fifth analog loop; later ones are not shown.
                If j = 5 Then Exit For

            End If


        Next


    End Sub

    ''' <summary>
    ''' Same pattern for LT_VSPUMP loops with two rows: a non-zero ControlMode gives a green button
    ''' and Tag index+100. If no such loop exists the whole group is hidden, and nothing in this
    ''' form shows it again.
    ''' </summary>
    Private Sub FillVSPumps()


        If objController(mUnit) Is Nothing Then Exit Sub

        Dim i, j As Integer

        j = 0

        ShowVSPRow(btnVSP1, False)
        ShowVSPRow(btnVSP2, False)

        For i = 0 To 31 'all

            If goLoops(mUnit, i).LoopType = B310CTRL.clsB310Loop.LpType.LT_VSPUMP Then


                j += 1

                Select Case j

                    Case 1

                        btnVSP1.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnVSP1.BackColor = Color.Red
                            btnVSP1.Tag = i
                        Else
                            btnVSP1.BackColor = Color.LimeGreen
                            btnVSP1.Tag = i + 100
                        End If

                        lblVSSP1.Tag = i
                        lblVSOU1.Tag = i
                        ShowVSPRow(btnVSP1, True)


                    Case 2

                        btnVSP2.Text = goLoops(mUnit, i).LpName

                        If goLoops(mUnit, i).ControlMode = 0 Then   '0=local min
                            btnVSP2.BackColor = Color.Red
                            btnVSP2.Tag = i
                        Else
                            btnVSP2.BackColor = Color.LimeGreen
                            btnVSP2.Tag = i + 100
                        End If

                        lblVSSP2.Tag = i
                        lblVSOU2.Tag = i
                        ShowVSPRow(btnVSP2, True)


                End Select

                If j = 2 Then Exit For

            End If

        Next

        If j = 0 Then grpVSPumps.Visible = False

    End Sub

    ''' <summary>
    ''' Each pump, S output and buzzer handler only passes the sender to ProcessButtonClick; the
    ''' button's Tag and Text decide what is forced.
    ''' </summary>
    Private Sub btnP1Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP1Off.Click

        Call ProcessButtonClick(sender)

    End Sub

    Private Sub btnP1On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP1On.Click

        Call ProcessButtonClick(sender)

    End Sub

    ''' <summary>
    ''' Refreshes all four displays on each tick; each routine returns early when the unit has no
    ''' controller.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Call UpdateFSPumps()
        Call UpdateSterOuts()
        Call UpdateTMFCs()
        Call UpdateVSPumps()

    End Sub

    ''' <summary>
    ''' For each pump output label with a Tag above 0, decodes module and device, reads
    ''' GetSPWMOutPct and shows an adjusted percent. Rows 1 and 2 double values up to 5 and add 5
    ''' above that, while row 3 uses 1 as both threshold and offset; every row is capped at 100. So
    ''' 3 shows 6.0, 40 shows 45.0 and 97 shows 100.0, while on row 3, 0.5 shows 1.0 and 40 shows
    ''' 41.0.
    ''' </summary>
    Private Sub UpdateFSPumps()

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim i As B310CTRL.clsB310HdwModule
        Dim nDevI, nModI As Integer
        Dim sng As Single

        ' A Tag of 0 would be module 0, device 0 but is treated as unassigned and skipped.
        If lblFSP1Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblFSP1Out.Tag \ 256
            nDevI = lblFSP1Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            ' A missing module ends the whole refresh, so later rows are not updated on this tick.
            If i Is Nothing Then Exit Sub

            sng = i.GetSPWMOutPct(nDevI)
            If sng <= 5 Then
                sng *= 2
            Else : sng += 5
            End If
            If sng > 100 Then sng = 100
            lblFSP1Out.Text = Format(sng, "##0.0")

        End If

        If lblFSP2Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblFSP2Out.Tag \ 256
            nDevI = lblFSP2Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub

            sng = i.GetSPWMOutPct(nDevI)


            If sng <= 5 Then
                sng *= 2
            Else : sng += 5
            End If
            If sng > 100 Then sng = 100
            lblFSP2Out.Text = Format(sng, "##0.0")
        End If
        If lblFSP3Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblFSP3Out.Tag \ 256
            nDevI = lblFSP3Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub

            sng = i.GetSPWMOutPct(nDevI)


            If sng <= 1 Then
                sng *= 2
            Else : sng += 1
            End If
            If sng > 100 Then sng = 100
            lblFSP3Out.Text = Format(sng, "##0.0")

        End If

    End Sub

    ''' <summary>
    ''' Uses the same Tag decoding for eight output labels, showing the raw percent with one
    ''' decimal; returns at once while grpOutput is hidden.
    ''' </summary>
    Private Sub UpdateSterOuts()

        If grpOutput.Visible = False Then Exit Sub

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim i As B310CTRL.clsB310HdwModule
        Dim nDevI, nModI As Integer

        If lblSO1Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO1Out.Tag \ 256
            nDevI = lblSO1Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO1Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")

        End If

        If lblSO2Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO2Out.Tag \ 256
            nDevI = lblSO2Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO2Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")
        End If
        If lblSO3Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO3Out.Tag \ 256
            nDevI = lblSO3Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO3Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")

        End If
        If lblSO4Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO4Out.Tag \ 256
            nDevI = lblSO4Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO4Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")

        End If
        If lblSO5Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO5Out.Tag \ 256
            nDevI = lblSO5Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO5Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")

        End If
        If lblSO6Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO6Out.Tag \ 256
            nDevI = lblSO6Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO6Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")
        End If
        If lblSO7Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO7Out.Tag \ 256
            nDevI = lblSO7Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO7Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")
        End If
        If lblSO8Out.Tag > 0 Then  'good path , set pt, output module/device
            nModI = lblSO8Out.Tag \ 256
            nDevI = lblSO8Out.Tag Mod 256
            i = objController(mUnit).HdwModules(nModI)
            If i Is Nothing Then Exit Sub
            lblSO8Out.Text = Format(i.GetSPWMOutPct(nDevI), "##0.0")
        End If


    End Sub

    ''' <summary>
    ''' Refreshes only the rows FillTMFCs made visible. The loop index comes from the PV label's
    ''' Tag, which never carries the +100 flag, and is checked to lie in 0 to 31 before goLoops is
    ''' indexed. CurrValue and SetPoint are shown with two decimals, OutPercent with one.
    ''' </summary>
    Private Sub UpdateTMFCs()

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim l As Integer

        If btnGS1.Visible = True Then

            l = lblG1PV.Tag

            If l >= 0 And l < 32 Then
                lblG1PV.Text = Format(goLoops(mUnit, l).CurrValue, "##0.00")
                lblG1SP.Text = Format(goLoops(mUnit, l).SetPoint, "##0.00")
                lblG1OU.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If
        If btnGS2.Visible = True Then
            l = lblG2PV.Tag

            If l >= 0 And l < 32 Then
                lblG2PV.Text = Format(goLoops(mUnit, l).CurrValue, "##0.00")
                lblG2SP.Text = Format(goLoops(mUnit, l).SetPoint, "##0.00")
                lblG2OU.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If
        If btnGS3.Visible = True Then
            l = lblG3PV.Tag

            If l >= 0 And l < 32 Then
                lblG3PV.Text = Format(goLoops(mUnit, l).CurrValue, "##0.00")
                lblG3SP.Text = Format(goLoops(mUnit, l).SetPoint, "##0.00")
                lblG3OU.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If
        If btnGS4.Visible = True Then
            l = lblG4PV.Tag


            If l >= 0 And l < 32 Then
                lblG4PV.Text = Format(goLoops(mUnit, l).CurrValue, "##0.00")
                lblG4SP.Text = Format(goLoops(mUnit, l).SetPoint, "##0.00")
                lblG4OU.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If

        If btnGS5.Visible = True Then
            l = lblG5PV.Tag

            If l >= 0 And l < 32 Then
                lblG5PV.Text = Format(goLoops(mUnit, l).CurrValue, "##0.00")
                lblG5SP.Text = Format(goLoops(mUnit, l).SetPoint, "##0.00")
                lblG5OU.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as UpdateTMFCs for the two pump rows, showing setpoint and output percent with one
    ''' decimal each.
    ''' </summary>
    Private Sub UpdateVSPumps()

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim l As Integer

        If btnVSP1.Visible = True Then

            l = lblVSSP1.Tag

            If l >= 0 And l < 32 Then
                lblVSSP1.Text = Format(goLoops(mUnit, l).SetPoint, "##0.0")
                lblVSOU1.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If

        If btnVSP2.Visible = True Then
            l = lblVSSP2.Tag

            If l >= 0 And l < 32 Then
                lblVSSP2.Text = Format(goLoops(mUnit, l).SetPoint, "##0.0")
                lblVSOU2.Text = Format(goLoops(mUnit, l).OutPercent, "##0.0")
            End If
        End If


    End Sub

    Private Sub btnP2Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP2Off.Click

        Call ProcessButtonClick(sender)


    End Sub

    Private Sub btnP2On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP2On.Click

        Call ProcessButtonClick(sender)

    End Sub

    Private Sub btnP3Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP3Off.Click

        Call ProcessButtonClick(sender)

    End Sub

    Private Sub btnP3On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnP3On.Click

        Call ProcessButtonClick(sender)


    End Sub

    Private Sub btnS1Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS1Off.Click

        Call ProcessButtonClick(sender)


    End Sub

    Private Sub btnS1On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS1On.Click

        Call ProcessButtonClick(sender)


    End Sub

    Private Sub btnS2Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS2Off.Click


        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS2On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS2On.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS3Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS3Off.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS3On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS3On.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS4Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS4Off.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS4On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS4On.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS5Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS5Off.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS5On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS5On.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS6Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS6Off.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS6On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS6On.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS7Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS7Off.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS7On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS7On.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS8Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS8Off.Click

        Call ProcessButtonClick(sender)
    End Sub

    Private Sub btnS8On_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnS8On.Click

        Call ProcessButtonClick(sender)
    End Sub

    ''' <summary>
    ''' Also releases on this event, so ReleaseAllOverrides may run more than once when the form
    ''' closes.
    ''' </summary>
    Private Sub frmService_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Call ReleaseAllOverrides()

    End Sub

    ''' <summary>
    ''' Releases the buzzer, the three FS pump outputs and all eight gas-mixer devices on module 3,
    ''' then clears OverlayServiceOverride, which ProcessTMFCClick sets for the "OvlFlo" loop.
    ''' Control modes changed by the TMFC and VS pump buttons are left as they are.
    ''' </summary>
    Private Sub ReleaseAllOverrides()

        ReleaseBuzzer()

        ReleaseFSPumps()

        ReleaseSpargeGasOverrides()
        ReleaseOverlayGasOverrides()
        If Not objController(mUnit) Is Nothing Then objController(mUnit).OverlayServiceOverride = False

    End Sub
    ''' <summary>
    ''' Module 0, device 4 matches the address decoded from the buzzer Tag set in FillBuzzerOutputs.
    ''' </summary>
    Private Sub ReleaseBuzzer()

        If objController(mUnit) Is Nothing Then Exit Sub
        If Not (objController(mUnit).HdwModules(0) Is Nothing) Then objController(mUnit).HdwModules(0).ReleaseSPWM(4)

    End Sub
    ''' <summary>
    ''' Uses each row's Off button Tag; FillFSPumps gives Off and On the same address, so one
    ''' release per row covers both buttons.
    ''' </summary>
    Private Sub ReleaseFSPumps()

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim nDevI, nModI As Integer
        Dim j As B310CTRL.clsB310HdwModule

        nModI = btnP1Off.Tag \ 256
        nDevI = btnP1Off.Tag Mod 256
        j = objController(mUnit).HdwModules(nModI)
        If Not j Is Nothing Then j.ReleaseSPWM(nDevI)

        nModI = btnP2Off.Tag \ 256
        nDevI = btnP2Off.Tag Mod 256
        j = objController(mUnit).HdwModules(nModI)
        If Not j Is Nothing Then j.ReleaseSPWM(nDevI)

        nModI = btnP3Off.Tag \ 256
        nDevI = btnP3Off.Tag Mod 256
        j = objController(mUnit).HdwModules(nModI)
        If Not j Is Nothing Then j.ReleaseSPWM(nDevI)


    End Sub
    ''' <summary>
    ''' The clicked SP label's Tag is the loop index. The value is edited in a modal frmInNumber
    ''' bound to the label through SetMasterCtl, limited from 0 to the loop's SPHighLimit and
    ''' showing the label text as the existing value. After the dialog closes, the label's text is
    ''' read back as the setpoint.
    ''' </summary>
    Private Sub ChangeTMFCSetpoint(ByVal source As Control)

        If objController(mUnit) Is Nothing Then Exit Sub

        Dim tfrm As frmInNumber
        Dim nLp As Integer

        Dim SPLimLo, SPLimHi, Setpt As Single
        Dim strItem As String

        nLp = source.Tag

        SPLimLo = 0
        SPLimHi = goLoops(mUnit, nLp).SPHighLimit

        tfrm = New frmInNumber
        tfrm.Visible = False
        tfrm.SetMasterCtl(source)
        tfrm.SetUnitLoop(mUnit, nLp)
        tfrm.IsPump(False)

        '
        strItem = RM.Rs("SP") & " " & goLoops(mUnit, nLp).Units
        tfrm.SetExistingValue(strItem, source.Text)
        tfrm.SetChangeItem(0)
        tfrm.SetLimits(SPLimLo, SPLimHi)
        tfrm.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        tfrm.Dispose()
        '
        Setpt = source.Text
        ' With SPLimLo fixed at 0 this only fires for a negative value: -2.5 becomes a setpoint of
        ' 0 through Module1.ChangeSetPoint, while 0 itself is excluded by the <> 0 test.
        If Setpt < SPLimLo And Setpt <> 0 Then
            Module1.ChangeSetPoint(mUnit, nLp, SPLimLo)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Each SP label click passes the label to ChangeTMFCSetpoint, which takes the loop index from
    ''' its Tag.
    ''' </summary>
    Private Sub lblG1SP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblG1SP.Click

        Call ChangeTMFCSetpoint(sender)

    End Sub

    Private Sub lblG2SP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblG2SP.Click

        Call ChangeTMFCSetpoint(sender)
    End Sub

    Private Sub lblG3SP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblG3SP.Click

        Call ChangeTMFCSetpoint(sender)

    End Sub

    Private Sub lblG4SP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblG4SP.Click

        Call ChangeTMFCSetpoint(sender)

    End Sub

    ''' <summary>
    ''' Serves both gas mixers, told apart by TabIndex: below 200 is the sparge mixer on module 3,
    ''' devices 0 to 3, and 200 or more is the overlay mixer on devices 4 to 7. Pressing an
    ''' unpressed button un-presses all five buttons of its group and forces every device of the
    ''' group to 0 before turning the chosen one on, so at most one gas per mixer is forced on.
    ''' Pressing the pressed button releases the whole group.
    ''' </summary>
    Private Sub ProcessGasMixClick(ByVal source As Object)

        Dim i As B310CTRL.clsB310HdwModule

        If objController(mUnit) Is Nothing Then Exit Sub
        If source.FlatStyle = Windows.Forms.FlatStyle.Standard Then

            If source.TabIndex < 200 Then   'sparge gas mixer
                btnSGOff.FlatStyle = FlatStyle.Standard
                btnSGOff.BackColor = Color.MediumBlue
                btnSGO2.FlatStyle = FlatStyle.Standard
                btnSGO2.BackColor = Color.MediumBlue
                btnSGN2.FlatStyle = FlatStyle.Standard
                btnSGN2.BackColor = Color.MediumBlue
                btnSGCO2.FlatStyle = FlatStyle.Standard
                btnSGCO2.BackColor = Color.MediumBlue
                btnSGAir.FlatStyle = FlatStyle.Standard
                btnSGAir.BackColor = Color.MediumBlue
                i = objController(mUnit).HdwModules(3)
                If i Is Nothing Then Exit Sub
                i.OverrideSPWM(0, 2000, 0)
                i.OverrideSPWM(1, 2000, 0)
                i.OverrideSPWM(2, 2000, 0)
                i.OverrideSPWM(3, 2000, 0)

            Else    'ovl gas mixr
                btnOGOff.FlatStyle = FlatStyle.Standard
                btnOGOff.BackColor = Color.MediumBlue
                btnOGO2.FlatStyle = FlatStyle.Standard
                btnOGO2.BackColor = Color.MediumBlue
                btnOGN2.FlatStyle = FlatStyle.Standard
                btnOGN2.BackColor = Color.MediumBlue
                btnOGCO2.FlatStyle = FlatStyle.Standard
                btnOGCO2.BackColor = Color.MediumBlue
                btnOGAir.FlatStyle = FlatStyle.Standard
                btnOGAir.BackColor = Color.MediumBlue
                i = objController(mUnit).HdwModules(3)
                If i Is Nothing Then Exit Sub
                i.OverrideSPWM(4, 2000, 0)
                i.OverrideSPWM(5, 2000, 0)
                i.OverrideSPWM(6, 2000, 0)
                i.OverrideSPWM(7, 2000, 0)

            End If

            source.FlatStyle = FlatStyle.Flat

            ' Tags 124 and 128 belong to the Off buttons; they only turn red, leaving every device
            ' of the group forced to 0 from above.
            If source.Tag = 124 Then    'sp off
                source.BackColor = Color.Red
            ElseIf source.Tag = 128 Then 'off
                source.BackColor = Color.Red
            ElseIf (source.Tag >= 24 And source.Tag < 32) Then
                source.BackColor = Color.LimeGreen
                i = objController(mUnit).HdwModules(3)
                If i Is Nothing Then Exit Sub
                i.OverrideSPWM(source.Tag - 24, 2000, 2000)

            End If

        Else

            source.FlatStyle = Windows.Forms.FlatStyle.Standard
            source.BackColor = Color.MediumBlue

            ' The same TabIndex split picks which group's four devices go back to normal control.
            If source.TabIndex < 200 Then
                Call ReleaseSpargeGasOverrides()

            Else

                Call ReleaseOverlayGasOverrides()

            End If

        End If

    End Sub
    ''' <summary>
    ''' Releases devices 0 to 3 of module 3; ReleaseOverlayGasOverrides does the same for devices 4
    ''' to 7.
    ''' </summary>
    Private Sub ReleaseSpargeGasOverrides()

        If objController(mUnit) Is Nothing Then Exit Sub
        Dim j As B310CTRL.clsB310HdwModule

        j = objController(mUnit).HdwModules(3)
        If j Is Nothing Then Exit Sub

        j.ReleaseSPWM(0)
        j.ReleaseSPWM(1)
        j.ReleaseSPWM(2)
        j.ReleaseSPWM(3)

    End Sub
    Private Sub ReleaseOverlayGasOverrides()

        If objController(mUnit) Is Nothing Then Exit Sub
        Dim j As B310CTRL.clsB310HdwModule

        j = objController(mUnit).HdwModules(3)
        If j Is Nothing Then Exit Sub

        j.ReleaseSPWM(4)
        j.ReleaseSPWM(5)
        j.ReleaseSPWM(6)
        j.ReleaseSPWM(7)

    End Sub

    ''' <summary>
    ''' Every gas button handler only passes the sender on; its Tag and TabIndex decide the device
    ''' and group.
    ''' </summary>
    Private Sub btnSGAir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSGAir.Click

        Call ProcessGasMixClick(sender)

    End Sub

    Private Sub btnSGOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSGOff.Click

        Call ProcessGasMixClick(sender)

    End Sub

    Private Sub btnSGO2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSGO2.Click

        Call ProcessGasMixClick(sender)
    End Sub

    Private Sub btnSGN2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSGN2.Click

        Call ProcessGasMixClick(sender)
    End Sub

    Private Sub btnSGCO2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSGCO2.Click

        Call ProcessGasMixClick(sender)
    End Sub

    Private Sub btnOGOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOGOff.Click

        Call ProcessGasMixClick(sender)
    End Sub

    Private Sub btnOGO2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOGO2.Click

        Call ProcessGasMixClick(sender)
    End Sub

    Private Sub btnOGN2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOGN2.Click

        Call ProcessGasMixClick(sender)

    End Sub

    Private Sub btnOGCO2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOGCO2.Click

        Call ProcessGasMixClick(sender)

    End Sub

    Private Sub btnOGAir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOGAir.Click

        Call ProcessGasMixClick(sender)

    End Sub

    Private Sub lblTMFC1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnGS1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGS1.Click

        Call ProcessTMFCClick(sender)

    End Sub
    ''' <summary>
    ''' The button Tag toggles between the loop index and index+100, and the mode follows. From +100
    ''' (green) the loop goes to mode 0 and the button turns red; otherwise the loop goes to mode 11
    ''' and turns green. The Tag is lowered before ChangeControlMode and raised only after it, so
    ''' the call always gets the plain index. Tag 107 sets loop 7 to mode 0 and leaves Tag 7; the
    ''' next click sets mode 11 and Tag 107.
    ''' </summary>
    Private Sub ProcessTMFCClick(ByVal source As Object)


        If source.Tag >= 100 Then 'turn local min ctl off

            source.Tag -= 100   'puts to zero base from 100 base
            source.BackColor = Color.Red

            ' Either direction on the loop named "OvlFlo" sets OverlayServiceOverride; only
            ' ReleaseAllOverrides clears it.
            If goLoops(mUnit, source.Tag).LpName = "OvlFlo" Then objController(mUnit).OverlayServiceOverride = True

            Call ChangeControlMode(mUnit, source.Tag, 0)

        Else

            If goLoops(mUnit, source.Tag).LpName = "OvlFlo" Then objController(mUnit).OverlayServiceOverride = True

            Call ChangeControlMode(mUnit, source.Tag, 11)
            source.Tag += 100
            source.BackColor = Color.LimeGreen

        End If

    End Sub
    ''' <summary>
    ''' Same toggle as ProcessTMFCClick, but the active mode is 2 and no overlay flag is set.
    ''' </summary>
    Private Sub ProcessVSPumpClick(ByVal source As Object)

        If source.Tag >= 100 Then

            source.Tag -= 100
            source.BackColor = Color.Red
            Call ChangeControlMode(mUnit, source.Tag, 0)

        Else
            Call ChangeControlMode(mUnit, source.Tag, 2)
            source.Tag += 100
            source.BackColor = Color.LimeGreen

        End If

    End Sub

    Private Sub btnGS2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGS2.Click

        Call ProcessTMFCClick(sender)

    End Sub

    Private Sub btnGS3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGS3.Click

        Call ProcessTMFCClick(sender)

    End Sub

    Private Sub btnGS4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGS4.Click

        Call ProcessTMFCClick(sender)

    End Sub

    Private Sub btnVSP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVSP1.Click

        Call ProcessVSPumpClick(sender)

    End Sub

    Private Sub btnVSP2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVSP2.Click

        Call ProcessVSPumpClick(sender)


    End Sub

    Private Sub btnBuzzOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuzzOff.Click

        Call ProcessButtonClick(sender)

    End Sub

    Private Sub btnBuzzOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuzzOn.Click

        Call ProcessButtonClick(sender)

    End Sub


    ''' <summary>
    ''' Hiding the form releases the overrides just as closing does, so forced outputs do not stay
    ''' on behind a hidden screen.
    ''' </summary>
    Private Sub frmService_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        If Me.Visible = False Then
            ReleaseAllOverrides()
            Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the screen on each activation, so row bindings and the TMFC and VS pump button
    ''' colours match loop modes changed elsewhere while the form was inactive.
    ''' </summary>
    Private Sub frmService_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Call ConfigureServiceScreen()

    End Sub

    Private Sub btnGS5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGS5.Click
        Call ProcessTMFCClick(sender)
    End Sub
    Private Sub lblG5SP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblG5SP.Click
        Call ChangeTMFCSetpoint(sender)
    End Sub
End Class
End Namespace
