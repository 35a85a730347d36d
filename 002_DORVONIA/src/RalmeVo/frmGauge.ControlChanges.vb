' Handles operator data entry on the gauge window for every PID loop type, using the shared
' globals Globals.UnitIni, Globals.objController and goLoops, indexed by this form's m_UnitNumber
' and m_LoopNumber. Most click handlers follow one path: build a hidden frmInNumber, bind it to
' the clicked textbox with SetMasterCtl, give it unit, loop, title, current text and sometimes
' limits, show it modally, dispose it, then reread the textbox and push a valid value to the loop
' or controller. Some handlers also save the value to the unit's control ini. The gas checkbox
' handlers divert to OverrideGasLps when the unit is in "Fermentation" mode with an analog loop.
' Errors in the editing handlers are shown in a message box and written to the event log file when
' EvLogger exists.
Option Strict Off
Option Explicit On

Imports B310CTRL
Imports B310CTRL.clsB310Loop
Imports CGDisp
Namespace RalmeVo
#Region "Main Code"

Partial Public Class frmGauge
	Inherits System.Windows.Forms.Form


	''**************************************************************************************
	''*  THIS CLASS IS USED FOR ALL LOOP PID TYPES
	''**************************************************************************************

#Region "Gauge Property Control"
#End Region


#Region "Control Changes"

	'****************************************************************************************
	'*  CONTROL CHANGES - DATA ENTRY HANDLED SAME WAY FOR ALL PID LOOPS
	'****************************************************************************************

	''' <summary>
	''' Filter (Band) Change
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks>
	''' </remarks>
	Private Sub txtFBand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFBand.Click
		' Any exception from building the keypad or converting the text lands in the Catch. The
		' Catch shows the message with its stack trace and logs it to file only when EvLogger is
		' set, so the form stays open.
		Try
			Dim frmT As frmInNumber
			Dim sTitle As String


			sTitle = ""
            frmT = New frmInNumber
			' The dialog is configured while hidden. SetMasterCtl names the textbox it edits, so
			' the handler can read the result from txtFBand once ShowDialog returns.
			frmT.Visible = False
			frmT.SetMasterCtl(Me.txtFBand)

            frmT.SetUnitLoop(Me.m_UnitNumber, Me.m_LoopNumber)
            sTitle = "Filter Band"

			frmT.SetExistingValue(sTitle, Me.txtFBand.Text)
			' ShowDialog blocks until the keypad closes. A WinForms form shown modally is not
			' disposed on close, so Dispose is called here explicitly.
			frmT.ShowDialog()
			frmT.Dispose()


            'TEST FOR CORRECT ENTRY FORMAT
            If IsNumeric(txtFBand.Text) Then
                ' IsNumeric guards the CSng conversion. Empty or non-numeric text sends nothing
                ' and leaves the textbox as it is, while text such as "0.5" sends 0.5 for this
                ' unit and loop.
                Call ChangeFilterBand(Me.m_UnitNumber, Me.m_LoopNumber, CSng(txtFBand.Text))
            End If

		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-txtFB_Click")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
		Finally

		End Try

	End Sub

	''' <summary>
	''' Works the same way as the filter band handler, but sets no limits on the keypad and sends
	''' the new value with ChangeFilterGain.
	''' </summary>
	Private Sub txtFGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFGain.Click
		Try
			Dim frmT As frmInNumber
			Dim sTitle As String

			sTitle = ""
            frmT = New frmInNumber
			frmT.Visible = False
			frmT.SetMasterCtl(Me.txtFGain)

            frmT.SetUnitLoop(Me.m_UnitNumber, Me.m_LoopNumber)
            sTitle = "Filter Gain"


			frmT.SetExistingValue(sTitle, Me.txtFGain.Text)
			frmT.ShowDialog()
			frmT.Dispose()

            ' ChangeFilterGain runs only for numeric text, so a cancelled or blank entry leaves
            ' the loop's gain unchanged.
            If IsNumeric(txtFGain.Text) Then
                Call ChangeFilterGain(Me.m_UnitNumber, Me.m_LoopNumber, CSng(txtFGain.Text))
            End If
		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-txtFG_Click")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
		Finally

		End Try
	End Sub

	''' <summary>
	''' Cycle Time change.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks>
	''' </remarks>
	Private Sub txtCyTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCyTime.Click
		' txtCyTime shows the PWM on time. The stored GasMixCycleTime is that on time plus the
		' stored off time.
		Try
			Dim frmT As frmInNumber

            frmT = New frmInNumber
			frmT.Visible = False
			frmT.SetMasterCtl(Me.txtCyTime)
			' A loop number of -1 marks this as a unit-level setting that does not belong to one
			' loop.
			frmT.SetUnitLoop(Me.UnitNumber, -1)
			' The dialog title comes from the resource lookup for the key "CCTM".
			frmT.SetExistingValue(Globals.RM.Rs("CCTM"), Me.txtCyTime.Text)
			' The keypad is limited to 10 through 10000, and the same range is enforced again
			' below on whatever text comes back.
			frmT.SetLimits(10, 10000)
			frmT.ShowDialog()
			frmT.Dispose()

            ' The text is clamped after the dialog closes. Non-numeric text becomes "120", values
            ' above 10000 become "10000" and values below 10 become "10". Other values are
            ' normalized through CInt, which rounds half to even, so "55.6" becomes "56" and
            ' "12.5" becomes "12".
            If Not (IsNumeric(txtCyTime.Text)) Then
                txtCyTime.Text = "120"
            ElseIf CInt(txtCyTime.Text) > 10000 Then
                txtCyTime.Text = "10000"
            ElseIf CInt(txtCyTime.Text) < 10 Then
                txtCyTime.Text = "10"
            Else
                txtCyTime.Text = CStr(CInt(txtCyTime.Text))
            End If

			'UPDATE Cycle time FOR THE PWM LOOP (BY SAVING)
			If IsNumeric(txtCyTime.Text) Then
				' The cycle time is rebuilt as on time plus off time, so an on time of 100 with an
				' off time of 20 stores 120. UnitIni is updated first because both the ini save
				' and the controller assignment read their value from it.
				Globals.UnitIni(m_UnitNumber).GasMixCycleTime = CInt(txtCyTime.Text) + Globals.UnitIni(m_UnitNumber).GasMixOffTime
				Call SaveControlIniValue(m_UnitNumber, "GasMixCycleTime", Globals.UnitIni(m_UnitNumber).GasMixCycleTime)

                Globals.objController(m_UnitNumber).GasMixCycleTime = Globals.UnitIni(m_UnitNumber).GasMixCycleTime
			End If

		Catch ex As Exception



			' The same error title is used by the off-time handler, so it alone does not tell
			' which one failed.
			MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLp-Keybd")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
		Finally

		End Try
	End Sub

	''' <summary>
	''' Handles changes to PWM period
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks>
	''' </remarks>
	Private Sub txtOffTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOffTime.Click
		Try
            Dim iTemp As Integer                            'for PWM On Time handline
			Dim frmT As frmInNumber

			' The on time is worked out next from the stored cycle and off times before any edit.
			' This lets the on time stay fixed while the off time changes.
			frmT = New frmInNumber

			'GET CURRENT PWM ON TIME
            iTemp = Globals.UnitIni(m_UnitNumber).GasMixCycleTime - Globals.UnitIni(m_UnitNumber).GasMixOffTime

            frmT.Visible = False
            frmT.SetMasterCtl(txtOffTime)
			frmT.SetExistingValue(Globals.RM.Rs("CCOF"), Me.txtOffTime.Text)
			frmT.SetUnitLoop(UnitNumber, -1)
            ' The off time may range from 0 up to the on time currently shown in txtCyTime.
            frmT.SetLimits(0, CInt(txtCyTime.Text))

            frmT.ShowDialog()
            frmT.Dispose()

            ' The returned text is clamped. Non-numeric or negative text becomes "0", a value
            ' above txtCyTime becomes that text, and anything else is rounded through CInt.
            If Not (IsNumeric(txtOffTime.Text)) Then
                txtOffTime.Text = "0"
            ElseIf CInt(txtOffTime.Text) > CInt(txtCyTime.Text) Then
                txtOffTime.Text = txtCyTime.Text
            ElseIf CInt(txtOffTime.Text) < 0 Then
                txtOffTime.Text = "0"
            Else
                txtOffTime.Text = CStr(CInt(txtOffTime.Text))
            End If

            ' The cycle time is re-derived from the new off time plus the earlier on time. For
            ' example, with a stored cycle of 120 and off of 20, iTemp is 100, so a new off time
            ' of 30 gives a cycle of 130 and the on time stays 100.
            If IsNumeric(txtOffTime.Text) Then
                Globals.UnitIni(m_UnitNumber).GasMixOffTime = CInt(txtOffTime.Text)
                Globals.UnitIni(m_UnitNumber).GasMixCycleTime = CInt(txtOffTime.Text) + iTemp

                ' Both values are saved to the ini. They are then sent to the controller, cycle
                ' time first and off time second.
                Call SaveControlIniValue(m_UnitNumber, "GasMixOffTime", Globals.UnitIni(m_UnitNumber).GasMixOffTime)
                Call SaveControlIniValue(m_UnitNumber, "GasMixCycleTime", Globals.UnitIni(m_UnitNumber).GasMixCycleTime)
                'SEND CHANGE TO CONTROLLER
                Globals.objController(m_UnitNumber).GasMixCycleTime = Globals.UnitIni(m_UnitNumber).GasMixCycleTime
                Globals.objController(m_UnitNumber).GasMixOffTime = Globals.UnitIni(m_UnitNumber).GasMixOffTime
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLp-Keybd")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub	'txtOffTime_Click

#End Region

#Region "Change Input Numbers"
    Private Sub txtOffTime_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOffTime.TextChanged

    End Sub


    ''' <summary>
    ''' Each MouseMove handler in this region sets SelectionLength to 0, so the text under the
    ''' pointer is not left highlighted while the mouse moves over the box.
    ''' </summary>
    Private Sub txtSetpoint_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSetpoint.MouseMove
		Me.txtSetpoint.SelectionLength = 0
	End Sub

	Private Sub txtCyTime_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtCyTime.MouseMove
		Me.txtCyTime.SelectionLength = 0
	End Sub
	Private Sub txtDeadband_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDeadband.MouseMove
		Me.txtDeadband.SelectionLength = 0
	End Sub

	Private Sub txtDspHigh_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDspHigh.MouseMove
		Me.txtDspHigh.SelectionLength = 0
	End Sub
	Private Sub txtDspLow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDspLow.MouseMove
		Me.txtDspLow.SelectionLength = 0
	End Sub
	Private Sub txtFBand_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFBand.MouseMove
		Me.txtFBand.SelectionLength = 0
	End Sub

	Private Sub txtFGain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFGain.MouseMove
		Me.txtFGain.SelectionLength = 0
	End Sub
	Private Sub txtFocus_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFocus.MouseMove
		Me.txtFocus.SelectionLength = 0
	End Sub
	Private Sub txtIntegral_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtIntegral.MouseMove
		Me.txtIntegral.SelectionLength = 0
	End Sub
	Private Sub txtMixFlow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMixFlow.MouseMove
		Me.txtMixFlow.SelectionLength = 0
	End Sub

	Private Sub txtNormal_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtNormal.MouseMove
		Me.txtNormal.SelectionLength = 0
	End Sub
	Private Sub txtOffTime_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOffTime.MouseMove
		Me.txtOffTime.SelectionLength = 0
	End Sub
	Private Sub txtProportional_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtProportional.MouseMove
		Me.txtProportional.SelectionLength = 0
	End Sub
	Private Sub txtPWM_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPWM.MouseMove
		Me.txtPWM.SelectionLength = 0
	End Sub

	Private Sub txtSetHigh_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSetHigh.MouseMove
		Me.txtSetHigh.SelectionLength = 0
	End Sub
	Private Sub txtSetLow_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSetLow.MouseMove
		Me.txtSetLow.SelectionLength = 0
	End Sub
	Private Sub txtTotal_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtTotal.MouseMove
		Me.txtTotal.SelectionLength = 0
	End Sub


	''' <summary>
	''' VB's And does not short-circuit, so both the ControlMode test and the goLoops lookup run
	''' every time. The mode must equal "Fermentation" exactly and the loop type must be analog
	''' before OverrideGasLps runs; otherwise a change to the O2 box does nothing here.
	''' </summary>
	Private Sub chkO2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkO2.CheckedChanged
		'this is the gasflo control for a batch control unit 
        If Globals.UnitIni(m_UnitNumber).ControlMode = "Fermentation" And _
        goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then

			Call OverrideGasLps()
		End If
	End Sub

	''' <summary>
	''' Unlike the other gas boxes, N2 has a fallback: outside the fermentation-with-analog-loop
	''' case it forwards the same sender and arguments to chkN2_Click.
	''' </summary>
	Private Sub chkN2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkN2.CheckedChanged
        'For fermentation
        If Globals.UnitIni(m_UnitNumber).ControlMode = "Fermentation" And _
        goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
            Call OverrideGasLps()
        Else
            Call chkN2_Click(sender, e)
        End If
    End Sub

	Private Sub chkCO2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCO2.CheckedChanged
        If Globals.UnitIni(m_UnitNumber).ControlMode = "Fermentation" And _
        goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
            Call OverrideGasLps()
        End If
    End Sub

	Private Sub chkAir_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAir.CheckedChanged
        If Globals.UnitIni(m_UnitNumber).ControlMode = "Fermentation" And _
            goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
            Call OverrideGasLps()
        End If

    End Sub

    ''' <summary>
    ''' Hiding the form stops Timer1 and disables it. Nothing in these handlers starts it again when
    ''' the form is shown.
    ''' </summary>
    Private Sub frmGauge_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then
            Timer1.Stop()
            Timer1.Enabled = False
        End If
    End Sub
#End Region

#Region "Mass Flow Scale Control"
    'CHANGES BY MASS FLOW SCALE. THESE ARE FIXED BUTTONS
    Private Sub cmdTare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTare.Click
        ' Tare and Zero act only on unit 0 and only when that controller has a scale object.
        ' Clicks on any other unit's gauge are ignored.
        If m_UnitNumber = 0 Then
            If Not objController(0).GSEScaleObj Is Nothing Then
                objController(0).GSEScaleObj.Tare()
            End If
        End If
    End Sub

    Private Sub cmdZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZero.Click
        If m_UnitNumber = 0 Then
            If Not objController(0).GSEScaleObj Is Nothing Then
                objController(0).GSEScaleObj.Zero()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The selected index maps to a linearity factor: 0 gives 0.5, 1 gives 1 and 2 gives 1.5. Any
    ''' other index, including -1 when nothing is selected, falls back to 0.5, and the factor is
    ''' applied to the whole unit rather than one loop.
    ''' </summary>
    Private Sub cmbCascLin_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCascLin.SelectionChangeCommitted
        Dim fCascChange As Single

        Select Case cmbCascLin.SelectedIndex
            Case 0
                'low
                fCascChange = 0.5
            Case 1
                'med
                fCascChange = 1
            Case 2
                'high
                fCascChange = 1.5
            Case Else
                fCascChange = 0.5
        End Select

        'CALL THE CHANGE IN THE LOOPS
        Call ChangeDOCascadeLinearity(m_UnitNumber, fCascChange)

    End Sub


#End Region

#Region "Configuration Changes"
    'Change of mix min flow
    Private Sub txtMinFlow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinFlow.Click
        ' This handler only opens the keypad. Applying the new minimum flow happens in
        ' txtMinFlow_TextChanged whenever the keypad changes the textbox text.
        Dim frmF As frmInNumber
        Dim sText As String
        Dim fMix As Single
        Dim fMin As Single

        frmF = New frmInNumber
        sText = ""
        Try
            frmF.Visible = False
            frmF.SetMasterCtl(txtMinFlow)
            frmF.SetUnitLoop(Me.m_UnitNumber, Me.m_LoopNumber)
            sText = lblMixMin.Text
            frmF.SetExistingValue(sText, txtMinFlow.Text)
            ' The keypad's upper limit is read from txtMixFlow, so the minimum flow cannot be
            ' entered above the mix flow currently shown.
            fMix = CSng(txtMixFlow.Text)
            '2% of the mass flow controller range
            fMin = 0.02 * UnitIni(Me.m_UnitNumber).TMFCRange
            frmF.SetLimits(0, fMix)
            frmF.ShowDialog()
            frmF.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-TextPWMClick")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Every text change is checked. Only numeric text, on a gas or analog loop, that differs from
    ''' the stored MixMinFlow is applied, so an entry equal to the stored value causes no save and
    ''' no cascade reconfiguration.
    ''' </summary>
    Private Sub txtMinFlow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinFlow.TextChanged
		Dim fTemp As Single
		If IsNumeric(Me.txtMinFlow.Text) Then
			fTemp = CSng(Me.txtMinFlow.Text)
            If goLoops(0, Me.m_LoopNumber).LoopType = LpType.LT_GAS _
									Or goLoops(0, Me.m_LoopNumber).LoopType = LpType.LT_ANALOG Then



                ' The new value goes to the controller, then to UnitIni and the ini file, and the
                ' gas flow cascade is rebuilt from the stored mix flow and the new minimum.
                If fTemp <> Globals.UnitIni(m_UnitNumber).MixMinFlow Then
                    Globals.objController(Me.m_UnitNumber).MixMinFlow = fTemp
                    UnitIni(m_UnitNumber).MixMinFlow = fTemp
                    SaveControlIniValue(Me.m_UnitNumber, "MixMinFlow", fTemp)
                    ConfigureGasFloCascade(Me.m_UnitNumber, UnitIni(m_UnitNumber).MixFlow, UnitIni(m_UnitNumber).MixMinFlow)
                Else
                    'DO NOTHING, NO CHANGE
                End If

            Else
                'NOT A BATCH CONTROLLER
            End If

		Else
			'INVALID KEYSTROKE
		End If

	End Sub

	''' <summary>
	''' Integral boost can only be edited on Linearity or Fermentation loops. For any other type the
	''' handler returns before any keypad is created.
	''' </summary>
	Private Sub txtBoost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBoost.Click
		Try
			Dim frmT As frmInNumber
			Dim sTitle As String

            If Not goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.Linearity Then
                If Not goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.Fermentation Then
                    Exit Sub
                End If
            End If

			sTitle = ""
            frmT = New frmInNumber
			frmT.Visible = False
            ' No value is applied in this handler after the dialog closes; the change item
            ' CascLinBoost set here is what the keypad receives along with the 0 to 100 limits.
            frmT.SetChangeItem(ChgItem.CascLinBoost)
            frmT.SetLimits(0, 100)
			frmT.SetMasterCtl(Me.txtBoost)
			frmT.SetUnitLoop(Me.m_UnitNumber, Me.m_LoopNumber)

            ' The same field is titled "O2 Linearity" on Fermentation loops and "Integral Boost"
            ' on Linearity loops.
            If goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.Fermentation Then
                sTitle = "O2 Linearity"
            Else
                sTitle = "Integral Boost"
            End If

			frmT.SetExistingValue(sTitle, Me.txtBoost.Text)
			frmT.ShowDialog()
			frmT.Dispose()

		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-IntBoostClick")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
		Finally

		End Try

	End Sub

	''' <summary>
	''' The cutoff field accepts four loop types: Linearity, Fermentation, FlowCascade and
	''' OxygenCascade. Any other type returns without opening the keypad.
	''' </summary>
	Private Sub txtCutOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCutOff.Click
		Try
			Dim frmT As frmInNumber
			Dim sTitle As String

            If Not goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.Linearity Then
                If Not goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.Fermentation Then
                    If Not goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.FlowCascade Then
                        If Not goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.OxygenCascade Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

			sTitle = ""
            frmT = New frmInNumber
			frmT.Visible = False
            ' CascLinCutoff is the change item used for Linearity and Fermentation loops. For the
            ' two cascade types SetChangeItem is called a second time below with FermLinearity
            ' before the dialog is shown.
            frmT.SetChangeItem(ChgItem.CascLinCutoff)
            frmT.SetLimits(0, 100)
			frmT.SetMasterCtl(Me.txtCutOff)
			frmT.SetUnitLoop(Me.m_UnitNumber, Me.m_LoopNumber)

            ' Fermentation and both cascade types show the title "GasFlo Linearity", while
            ' Linearity loops show "CutOff Band".
            If goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.Fermentation Then
                sTitle = "GasFlo Linearity"
            ElseIf (goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.FlowCascade _
                     Or goLoops(0, Me.m_LoopNumber).LoopType = LpTypes.OxygenCascade) Then
                sTitle = "GasFlo Linearity"
                frmT.SetChangeItem(ChgItem.FermLinearity)
            Else
                sTitle = "CutOff Band"
            End If

			frmT.SetExistingValue(sTitle, Me.txtCutOff.Text)
			frmT.ShowDialog()
			frmT.Dispose()

		Catch ex As Exception
			MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-CutOffBand")
            If Not (EvLogger Is Nothing) Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
            End If
		Finally

		End Try
	End Sub


	''' <summary>
	''' When bReverseEnabled is set, the button flips the loop's Primary flag: a primary loop is
	''' passed 0 and a non-primary loop is passed 1. When it is not set, the click does nothing.
	''' </summary>
	Private Sub btnReverse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReverse.Click
		If bReverseEnabled Then
			If Globals.goLoops(0, Me.m_LoopNumber).Primary = True Then
				ChangePrimary(Me.m_UnitNumber, Me.m_LoopNumber, 0)
			Else
				ChangePrimary(Me.m_UnitNumber, Me.m_LoopNumber, 1)
			End If
        End If
	End Sub

    Private Sub picRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picRev.Click

    End Sub
#End Region

#Region "Properties"

#End Region

End Class
#End Region


#Region "Base Properites"

#End Region

#Region "Properties"

#End Region



End Namespace
