' Handles the user events of the gauge form for one loop of one unit, chosen by m_UnitNumber and
' m_LoopNumber: control-mode buttons, factory tuning, loop removal, pump-total reset, mixed-flow
' entry and the four gas checkboxes. Loop settings are read from goLoops row 0 and unit settings
' from UnitIni, and changes go through shared helpers such as ChangePGain, ChangeControlMode,
' SaveControlIniValue and ConfigureGasFloCascade. The gas checkboxes take one of two paths. On an
' analog-type loop they act as mutually exclusive mix-mode selectors. Otherwise they find a
' matching analog loop, switch it between auto and off, and then SetTMFCMixMode chooses the three-
' or four-gas mode. Within this file, activation starts Timer1 and deactivation disables it.
Option Strict Off
Option Explicit On
Imports B310CTRL
Imports B310CTRL.clsB310Loop
Namespace RalmeVo
Partial Public Class frmGauge
	Inherits System.Windows.Forms.Form
#Region "Class Data Members"
#End Region

    'Foam Sensor Feature
    Private Sub cmdFoam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFoam.Click
        ' Any exception from the mode change is shown with its stack trace and, when an event
        ' logger exists, written to the log folder; the handler does not rethrow, so the form
        ' stays open.
        Try
            ChangeCtlMode(ContMode.CM_FOAM)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdOFF")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOGERROR, clsQUAVOVEXEventLogger.LogTargets.FOLDER, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub


#Region "Form Events"
    'Event Handlers
  
    
	Private Sub frmGauge_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.JUSTLOG, clsQUAVOVEXEventLogger.LogTargets.FOLDER, "frmGauge Activate")
		' Setting Enabled and calling Start runs on every activation, so the timer resumes each
		' time the form regains focus after Deactivate has stopped it.
		Timer1.Enabled = True
		Timer1.Start()
	End Sub
	
	''' <summary>
	''' Only Enabled is cleared here; the timer is restarted by the next Activated event.
	''' </summary>
	Private Sub frmGauge_Deactivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Deactivate
		Timer1.Enabled = False
	End Sub
	
	Private Sub Panel3_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles Panel3.Paint
		
	End Sub
	
	''' <summary>
	''' Clicking this panel shows a diagnostic dump of the current loop's settings and the unit's
	''' gas mix period in one OK-only message box; an exception while reading any of these values is
	''' caught and logged instead.
	''' </summary>
	Private Sub Panel3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Panel3.Click
		
        Dim nLoop As Integer
        Try
            ' Reads row 0 of goLoops and objController(m_UnitNumber). The rest of the form also reads loops
            ' at row 0, while UnitIni and objController elsewhere are indexed by m_UnitNumber.
            nLoop = m_LoopNumber
            MsgBox(goLoops(0, nLoop).LpName & vbCrLf _
            & "LPNumber = " & goLoops(0, nLoop).LpNumber & vbCrLf _
            & "Active = " & goLoops(0, nLoop).Active & vbCrLf _
            & "PV = " & goLoops(0, nLoop).CurrValue & vbCrLf _
            & "Setpthilim   = " & goLoops(0, nLoop).SPHighLimit & vbCrLf _
            & "Setptlowlim  = " & goLoops(0, nLoop).SPLowLimit & vbCrLf _
            & "Setpt  = " & goLoops(0, nLoop).SetPoint & vbCrLf _
            & "P Gain = " & goLoops(0, nLoop).PGain & vbCrLf _
            & "I Gain = " & goLoops(0, nLoop).IGain & vbCrLf _
            & "D Gain = " & goLoops(0, nLoop).DGain & vbCrLf _
            & "InputDevice = " & goLoops(0, nLoop).InputDevice & vbCrLf _
            & "InputModule = " & goLoops(0, nLoop).InputModule & vbCrLf _
            & "InputType = " & goLoops(0, nLoop).InputType & vbCrLf _
            & "mAmp0To20 = " & goLoops(0, nLoop).mAmp0To20 & vbCrLf _
            & "LoopType = " & goLoops(0, nLoop).LoopType & vbCrLf _
            & "Norm Const = " & goLoops(0, nLoop).NormConst & vbCrLf _
            & "PWM Period = " & goLoops(0, nLoop).PWMPeriod & vbCrLf _
            & "InputOffset = " & goLoops(0, nLoop).InputOffset & vbCrLf _
            & "OutputDeviceA = " & goLoops(0, nLoop).OutputADevice & vbCrLf _
            & "OutputDeviceb = " & goLoops(0, nLoop).OutputBDevice & vbCrLf _
            & "OutputModuleA = " & goLoops(0, nLoop).OutputModuleA & vbCrLf _
            & "OutputModuleB = " & goLoops(0, nLoop).OutputModuleB & vbCrLf _
            & "OutputType = " & goLoops(0, nLoop).OutputTypeA & vbCrLf _
            & "OutputAction = " & goLoops(0, nLoop).OutputAction & vbCrLf _
            & "Control Mode = " & goLoops(0, nLoop).ControlMode & vbCrLf _
            & "CalGain    = " & goLoops(0, nLoop).CalSpanGain & vbCrLf _
            & "ZeroStd    = " & goLoops(0, nLoop).ZeroStandard & vbCrLf _
            & "Sensitivity= " & goLoops(0, nLoop).Sensitivity & vbCrLf _
            & "Raw Input  = " & goLoops(0, nLoop).RawInput & vbCrLf _
                & vbCrLf & "Gas Mix Period" & objController(m_UnitNumber).GasMixPeriod _
            , MsgBoxStyle.OkOnly)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Test")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOGERROR, clsQUAVOVEXEventLogger.LogTargets.FOLDER, ex.Message & ex.StackTrace)
        Finally
        End Try
        
		
	End Sub
	
	Private Sub txtSetpoint_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSetpoint.TextChanged
		

	End Sub
	
	Private Sub Panel4_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles Panel4.Paint
		
	End Sub
	
	''' <summary>
	''' Restores default tuning for the current loop. Four loop types reopen the add-loop dialog,
	''' four others get fixed PID constants written here, and any other type takes its defaults from
	''' GetFSValue.
	''' </summary>
	Private Sub cmdFactory_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFactory.Click
		
		Dim UseValue As String
		
		
		' Zero bleed, perfusion, filtration and fermentation loops are reconfigured through a
		' modal frmAddLoop that has been preset with this unit and loop before it is shown.
		If goLoops(0, m_LoopNumber).LoopType = LpTypes.ZERO_BLEED Or goLoops(0, m_LoopNumber).LoopType = LpTypes.PERFUSION Or goLoops(0, m_LoopNumber).LoopType = LpTypes.FILTRATION Or goLoops(0, m_LoopNumber).LoopType = LpTypes.FERMENTATION Then 
            Dim AddLoopWin As New frmAddLoop
            AddLoopWin.Visible = False
			AddLoopWin.Unit = m_UnitNumber
			AddLoopWin.LoopNum = m_LoopNumber
            ' The main screen's display is switched before the dialog opens. It is switched back
            ' to the gauge display only on the refresh path below.
            MainForm.ChangeScreenDisp(RM.Rs("USRSC"))
			AddLoopWin.ShowDialog()
			' The loop type is read again after the dialog closes, because the dialog may have
			' changed it. When the type is -1 or fermentation the gauge panels are left as they
			' are; otherwise buttons, add/delete, PWM, limits and gains are redrawn for the
			' current type.
			If goLoops(0, m_LoopNumber).LoopType <> - 1 And goLoops(0, m_LoopNumber).LoopType <> LpTypes.FERMENTATION Then
				MainForm.ChangeScreenDisp(RM.Rs("GAUGE"))
				ShowCtlButtons(goLoops(0, m_LoopNumber).LoopType)
				ShowAddDelButton()
				ShowPWM()
				ShowLimits()
				ShowGains()
			End If
		ElseIf goLoops(0, m_LoopNumber).LoopType = LpType.LT_DO Then 
			' DO loops get P 1.25, I 15, D 0, normalisation constant 100 and dead band 0.
			' FillGains runs once, after all five values are set.
			ChangePGain(m_UnitNumber, m_LoopNumber, 1.25)
			ChangeIGain(m_UnitNumber, m_LoopNumber, 15)
			ChangeDGain(m_UnitNumber, m_LoopNumber, 0)
			ChangeNormConst(m_UnitNumber, m_LoopNumber, 100)
			ChangeDeadBand(m_UnitNumber, m_LoopNumber, 0)
			FillGains()
		ElseIf goLoops(0, m_LoopNumber).LoopType = LpType.LT_AGIT Then 
			' Agitation loops get P 0.01, I 6, D 0, normalisation constant 1200 and dead band 0.
			ChangePGain(m_UnitNumber, m_LoopNumber, 0.01)
			ChangeIGain(m_UnitNumber, m_LoopNumber, 6)
			ChangeDGain(m_UnitNumber, m_LoopNumber, 0)
			ChangeNormConst(m_UnitNumber, m_LoopNumber, 1200)
			ChangeDeadBand(m_UnitNumber, m_LoopNumber, 0)
			FillGains()
		ElseIf goLoops(0, m_LoopNumber).LoopType = LpType.LT_TEMP Then 
			' Temperature loops and the PWM thermocouple temperature branch below use the same
			' constants: P 20, I 3, D 0, normalisation constant 14, dead band 0.
			ChangePGain(m_UnitNumber, m_LoopNumber, 20)
			ChangeIGain(m_UnitNumber, m_LoopNumber, 3)
			ChangeDGain(m_UnitNumber, m_LoopNumber, 0)
			ChangeNormConst(m_UnitNumber, m_LoopNumber, 14)
			ChangeDeadBand(m_UnitNumber, m_LoopNumber, 0)
			FillGains()
		ElseIf goLoops(0, m_LoopNumber).LoopType = LpTypes.PWM_TC_TEMPERATURE Then 
			ChangePGain(m_UnitNumber, m_LoopNumber, 20)
			ChangeIGain(m_UnitNumber, m_LoopNumber, 3)
			ChangeDGain(m_UnitNumber, m_LoopNumber, 0)
			ChangeNormConst(m_UnitNumber, m_LoopNumber, 14)
			ChangeDeadBand(m_UnitNumber, m_LoopNumber, 0)
			FillGains()
		ElseIf goLoops(0, m_LoopNumber).LoopType = LpType.LT_PH Then 
			' pH loops get P 2, I 0.09, D 0, normalisation constant 100 and dead band 0.
			ChangePGain(m_UnitNumber, m_LoopNumber, 2)
			ChangeIGain(m_UnitNumber, m_LoopNumber, 0.09)
			ChangeDGain(m_UnitNumber, m_LoopNumber, 0)
			ChangeNormConst(m_UnitNumber, m_LoopNumber, 100)
			ChangeDeadBand(m_UnitNumber, m_LoopNumber, 0)
			FillGains()
		Else

            ' Every other type reads each value by key from GetFSValue, in the order P, D, I,
            ' normalisation constant, dead band. A non-numeric result falls back to a default: if
            ' "PGain" comes back as "abc", P gain becomes 0.
            UseValue = GetFSValue(m_UnitNumber, m_LoopNumber, "PGain")
            If IsNumeric(UseValue) Then
                ChangePGain(m_UnitNumber, m_LoopNumber, CDbl(UseValue))
            Else
                ChangePGain(m_UnitNumber, m_LoopNumber, CDbl(0))
            End If

            UseValue = GetFSValue(m_UnitNumber, m_LoopNumber, "DGain")
            If IsNumeric(UseValue) Then
                ChangeDGain(m_UnitNumber, m_LoopNumber, CDbl(UseValue))
            Else
                ChangeDGain(m_UnitNumber, m_LoopNumber, CDbl(0))
            End If

            UseValue = GetFSValue(m_UnitNumber, m_LoopNumber, "IGain")
            If IsNumeric(UseValue) Then
                ChangeIGain(m_UnitNumber, m_LoopNumber, CDbl(UseValue))
            Else
                ChangeIGain(m_UnitNumber, m_LoopNumber, CDbl(0))
            End If

            UseValue = GetFSValue(m_UnitNumber, m_LoopNumber, "NormConst")
            If IsNumeric(UseValue) Then
                ChangeNormConst(m_UnitNumber, m_LoopNumber, CDbl(UseValue))
            Else
                ' NormConst falls back to 100 instead of 0, matching the constant used for the DO
                ' and pH loops above.
                ChangeNormConst(m_UnitNumber, m_LoopNumber, 100)
            End If

            UseValue = GetFSValue(m_UnitNumber, m_LoopNumber, "Deadband")
            If IsNumeric(UseValue) Then
                ChangeDeadBand(m_UnitNumber, m_LoopNumber, CDbl(UseValue))
            Else
                ChangeDeadBand(m_UnitNumber, m_LoopNumber, CDbl(0))
            End If

            FillGains()

        End If
		
	End Sub
	
	Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
		
		
		' The form is closed before the main form is told to change to screen 0.
		Me.Close()
        MainForm.ChangeScreen(0)
	End Sub

	Private Sub txtSetLow_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSetLow.TextChanged
		
	End Sub
	
	Private Sub txtPWM_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPWM.TextChanged
		
	End Sub
	
	Private Sub cmdDel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDel.Click
		
		Dim Reply As MsgBoxResult
		
		' The confirmation prompt names the loop using its LpName from goLoops row 0.
		Reply = MsgBox("Are you sure you want to remove the " & goLoops(0, m_LoopNumber).LpName & " loop?", MsgBoxStyle.YesNo, "Remove Loop")
		If Reply = MsgBoxResult.Yes Then
			' RemoveLoop runs only on Yes. The form is then hidden rather than closed, so the form
			' instance is not disposed.
			Call RemoveLoop(m_UnitNumber, m_LoopNumber, True)
			Me.Hide()
		End If
		
	End Sub
	
    Private Sub cmdRstTotal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRstTotal.Click
        ' Resets this loop's pump total to 0 through ChangePumpTotalTo0.
        ChangePumpTotalTo0(m_UnitNumber, m_LoopNumber, 0)
    End Sub

    Private Sub txtMixFlow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMixFlow.Click

        Dim TMFCMax As Single
        Dim TMFCMin As Single

        ' A new numeric-entry form is created for each click and disposed after its dialog closes.
        Dim frmInNumGauge As New frmInNumber
        Dim DisplayStr As String = ""

        Try
            frmInNumGauge.Visible = False
            ' The entry form is tied to txtMixFlow. The value is applied in
            ' txtMixFlow_TextChanged, not in this handler.
            frmInNumGauge.SetMasterCtl(txtMixFlow)
            frmInNumGauge.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            DisplayStr = lblMixFlow.Text
            frmInNumGauge.SetExistingValue(DisplayStr, txtMixFlow.Text)

            ' The entry range comes from the unit's TMFC range. The maximum is the full range
            ' capped at 7.5, and the minimum is 0.2% of the range raised to txtMinFlow if that is
            ' larger. Example: range 10 and txtMinFlow "0.5" give a maximum of 7.5 and a minimum
            ' of 0.5. Range 5 and txtMinFlow "0" give 5 and 0.01.
            TMFCMax = UnitIni(m_UnitNumber).TMFCRange * 1.0F
            If TMFCMax > 7.5F Then TMFCMax = 7.5F

            TMFCMin = UnitIni(m_UnitNumber).TMFCRange * 0.002
            ' CSng throws if txtMinFlow holds non-numeric text; the catch below reports and logs
            ' that exception.
            If TMFCMin < CSng(txtMinFlow.Text) Then TMFCMin = CSng(txtMinFlow.Text)

            frmInNumGauge.SetLimits(CSng(TMFCMin), CSng(TMFCMax))

            frmInNumGauge.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frmInNumGauge.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-TextPWMClick")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOGERROR, clsQUAVOVEXEventLogger.LogTargets.FOLDER, ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

	''' <summary>
	''' Applies a new mixed total flow whenever the text is numeric. Non-numeric text is ignored.
	''' </summary>
	Private Sub txtMixFlow_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMixFlow.TextChanged
        Dim NewTot As Single
        If IsNumeric(txtMixFlow.Text) Then
            ' Example with a TMFC range of 10: an entry of 0.01 is raised to 0.02, and 40 is
            ' lowered to 30. The clipped value is applied, but the text box keeps what was typed.
            NewTot = CSng(txtMixFlow.Text)
            'clip the new total between the limits
            'minimum cannot be set below 0.2% of FS
            If NewTot < UnitIni(m_UnitNumber).TMFCRange * 0.002 Then NewTot = UnitIni(m_UnitNumber).TMFCRange * 0.002
            'maximum cannot be set above 3 x FS
            If NewTot > UnitIni(m_UnitNumber).TMFCRange * 3.0F Then NewTot = UnitIni(m_UnitNumber).TMFCRange * 3.0F
            ' The value is applied only for analog-type loops. For other types the change is
            ' dropped after clipping.
            If goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Or goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
                ' The comparison with the stored MixFlow stops repeat saves and cascade rebuilds
                ' when the same value is set again.
                If NewTot <> UnitIni(m_UnitNumber).MixFlow Then
                    objController(m_UnitNumber).MixTotalFlow = NewTot
                    ' UnitIni is updated before ConfigureGasFloCascade because the cascade call
                    ' reads MixFlow and MixMinFlow from UnitIni.
                    UnitIni(m_UnitNumber).MixFlow = NewTot 'update the initial value array
                    SaveControlIniValue(m_UnitNumber, "MixFlow", NewTot)
                    Call ConfigureGasFloCascade(m_UnitNumber, UnitIni(m_UnitNumber).MixFlow, UnitIni(m_UnitNumber).MixMinFlow)
                End If
            End If
        End If
	End Sub
	
	
	Private Sub cmdConfiguration_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConfiguration.Click
		
	End Sub
	
	''' <summary>
	''' Drives the gas module's four gas channels directly from the four checkboxes. If the unit has
	''' no controller, objGasMod stays Nothing and neither branch acts.
	''' </summary>
	Private Sub OverrideGasLps()
		
		Dim objGasMod As clsB310HdwModule
		Dim MyIndex As Integer
		
		

        objGasMod = Nothing
        If (objController(m_UnitNumber) IsNot Nothing) Then
            objGasMod = objController(m_UnitNumber).HdwModules(clsB310Controller.MODULES.GASMODULE)
        End If

        ' When no gas box is checked, channel indexes 0 to 3 are released instead of being
        ' overridden.
        If Not (chkAir.Checked Or chkO2.Checked Or chkN2.Checked Or chkCO2.Checked) Then
            If objGasMod IsNot Nothing Then
                'Set all to OFF
                For MyIndex = 0 To 3
                    objGasMod.ReleaseSPWM(MyIndex)
                Next
            End If
        Else
            If (objGasMod IsNot Nothing) Then
                'Set lp SPWM for any selected
                If chkAir.Checked Then
                    ' Each checked gas is overridden with 2000, 2000 and each unchecked gas with
                    ' 2000, 0, so all four channels are set on every call.
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_AIR.MUX_NUM, 2000, 2000)
                Else
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_AIR.MUX_NUM, 2000, 0)
                End If
                '3-GAS
                If chkN2.Checked Then
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_N2.MUX_NUM, 2000, 2000)
                Else
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_N2.MUX_NUM, 2000, 0)
                End If
                If chkO2.Checked Then
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_O2.MUX_NUM, 2000, 2000)
                Else
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_O2.MUX_NUM, 2000, 0)
                End If
                '4-GAS
                If chkCO2.Checked Then
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_CO2.MUX_NUM, 2000, 2000)
                Else
                    objGasMod.OverrideSPWM(clsB310HdwModule.MUX_CO2.MUX_NUM, 2000, 0)
                End If

            End If
        End If
		
		
	End Sub
	
	Private Sub chkAir_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAir.Click
        Dim MyMuxAir As Integer
        Dim MyMuxGasFlo As Integer

		
		MyMuxAir = - 1
        MyMuxGasFlo = -1

        ' On an analog-type loop the gas boxes behave as radio buttons: the other three are
        ' cleared first.
        If goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then '17 June 2008 was bug 1272
            chkO2.Checked = False
            chkN2.Checked = False
            chkCO2.Checked = False
            'UPGRADE_ISSUE: (1) Literal strings cannot be compared reliably in VB6 when using the equals comparison operator (=). Use the String.Equals() function instead. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?iid="B4BFF9E0-8631-45CF-910E-62AB3970F27B"'
            If UnitIni(m_UnitNumber).ControlMode = "Fermentation" Then
                Exit Sub
            End If
            chkAir.Checked = True
            UnitIni(m_UnitNumber).GasMixMode = MIX_MODE.AIR_MODE
            ' Air mode is saved as "1". The cascade is then rebuilt from the stored MixFlow and
            ' MixMinFlow.
            SaveControlIniValue(m_UnitNumber, "GasMixMode", "1")
            Call ConfigureGasFloCascade(m_UnitNumber, UnitIni(m_UnitNumber).MixFlow, UnitIni(m_UnitNumber).MixMinFlow)
            'change control buttons only if gas lps are present
            ShowCtlButtons(LpType.LT_ANALOG)
            ' SetGasMixMode is skipped while this loop is off. SetGasFlowLabels runs either way.
            If goLoops(0, m_LoopNumber).ControlMode <> ContMode.CM_OFF Then SetGasMixMode()
            SetGasFlowLabels()
        Else
            ' On other loop types nothing happens when the unit has no TMFCs. Otherwise the first
            ' analog loop in slots 0 to 31 with InputModule 10 is the one controlled.
            If UnitIni(m_UnitNumber).NumTMFCs = 0 Then Exit Sub
            'Find Air Muxid
            MyMuxAir = -1
            Dim W As Integer
            For W = 0 To 31
                If goLoops(0, W).LoopType = LpType.LT_ANALOG And goLoops(0, W).InputModule = 10 Then
                    MyMuxAir = W
                    Exit For
                End If
            Next
            'Set loop type to Manual if checked otherwise to LOOPOFF
            If (MyMuxAir >= 0) Then
                If chkAir.Checked Then
                    ChangeControlMode(m_UnitNumber, MyMuxAir, ContMode.CM_AUTO)
                    If (MyMuxAir = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = System.Drawing.Color.LimeGreen
                        cmdManual.ForeColor = clrCmdFore
                    End If
                Else
                    ChangeControlMode(m_UnitNumber, MyMuxAir, ContMode.CM_OFF)
                    If (MyMuxAir = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = System.Drawing.Color.Red
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                    End If
                End If
                ' Each time a matching loop is found, the three- or four-gas choice is recomputed
                ' from the current checkboxes.
                Call SetTMFCMixMode()
            End If
        End If
	End Sub
	
    Private Sub chkCO2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkCO2.Click


        Dim MyMuxCO2 As Integer
        Dim MyMuxGasFlo As Integer
        Dim W As Integer


        MyMuxCO2 = -1

        ' The analog path works like the air handler but saves "5". Instead of rebuilding the
        ' cascade, it calls ChangeCascEnable with -1 and 0 on the first loop named exactly
        ' "GasFlo".
        If goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
            chkAir.Checked = False
            chkO2.Checked = False
            chkN2.Checked = False
            'UPGRADE_ISSUE: (1) Literal strings cannot be compared reliably in VB6 when using the equals comparison operator (=). Use the String.Equals() function instead. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?iid="B4BFF9E0-8631-45CF-910E-62AB3970F27B"'
            If UnitIni(m_UnitNumber).ControlMode = "Fermentation" Then
                Exit Sub
            End If
            chkCO2.Checked = True
            UnitIni(m_UnitNumber).GasMixMode = MIX_MODE.CO2_MODE

            MyMuxGasFlo = -1
            For W = 0 To 31
                If goLoops(0, W).LpName = "GasFlo" Then
                    ChangeCascEnable(m_UnitNumber, W, -1, 0)
                    MyMuxGasFlo = W
                    Exit For
                End If
            Next

            SaveControlIniValue(m_UnitNumber, "GasMixMode", "5")
            'change control buttons only if gas lps are present
            ShowCtlButtons(LpType.LT_ANALOG)
            ' As with air, SetGasMixMode is skipped while this loop is off.
            If goLoops(0, m_LoopNumber).ControlMode <> ContMode.CM_OFF Then SetGasMixMode()
            SetGasFlowLabels()
        Else
            MyMuxCO2 = -1
            For W = 0 To 31
                ' The CO2 loop is the first analog loop with InputModule 12, and it is matched
                ' only when the unit has exactly three TMFCs. With any other count, MyMuxCO2 stays
                ' -1 and nothing further happens.
                If goLoops(0, W).LoopType = LpType.LT_ANALOG And goLoops(0, W).InputModule = 12 And UnitIni(m_UnitNumber).NumTMFCs = 3 Then
                    MyMuxCO2 = W
                    Exit For
                End If
            Next
            'Set loop type to Manual if checked otherwise to LOOPOFF
            If (MyMuxCO2 >= 0) Then
                If chkCO2.Checked Then
                    ChangeControlMode(m_UnitNumber, MyMuxCO2, ContMode.CM_AUTO)
                    If (MyMuxCO2 = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = System.Drawing.Color.LimeGreen
                        cmdManual.ForeColor = clrCmdFore
                    End If
                Else
                    ChangeControlMode(m_UnitNumber, MyMuxCO2, ContMode.CM_OFF)
                    If (MyMuxCO2 = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = System.Drawing.Color.Red
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                    End If
                End If
                SetTMFCMixMode()
            End If

        End If


    End Sub
	
	Private Sub chkN2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkN2.Click
		Dim MyMuxN2 As Integer
		
		
		
		MyMuxN2 = -1
		
		' The analog path saves N2 mode as "4". Unlike the air and CO2 handlers, it calls
		' SetGasMixMode regardless of the loop's control mode and does not refresh the gas flow
		' labels.
		If goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
			chkAir.Checked = False
			chkO2.Checked = False
			chkCO2.Checked = False
            'UPGRADE_ISSUE: (1) Literal strings cannot be compared reliably in VB6 when using the equals comparison operator (=). Use the String.Equals() function instead. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?iid="B4BFF9E0-8631-45CF-910E-62AB3970F27B"'
            If UnitIni(m_UnitNumber).ControlMode = "Fermentation" Then
                Exit Sub
            End If
            chkN2.Checked = True
            UnitIni(m_UnitNumber).GasMixMode = MIX_MODE.N2_MODE
            SaveControlIniValue(m_UnitNumber, "GasMixMode", "4")
            'change control buttons only if gas lps are present
            ShowCtlButtons(LpType.LT_ANALOG)
            SetGasMixMode()
        Else
            MyMuxN2 = -1
            ' The N2 path needs at least three TMFCs and a unit SSDOPort above 0. It matches the
            ' first analog loop with InputModule 11 and InputDevice 1.
            If UnitIni(m_UnitNumber).NumTMFCs < 3 Then Exit Sub
            Dim W As Integer
            For W = 0 To 31
                If (goLoops(0, W).LoopType = LpType.LT_ANALOG And goLoops(0, W).InputModule = 11 And goLoops(0, W).InputDevice = 1 And UnitIni(m_UnitNumber).SSDOPort > 0) Then
                    MyMuxN2 = W
                    Exit For
                End If
            Next

            'Set loop type to Manual if checked otherwise to LOOPOFF
            If (MyMuxN2 >= 0) Then
                If chkN2.Checked Then
                    ChangeControlMode(m_UnitNumber, MyMuxN2, ContMode.CM_AUTO)
                    If (MyMuxN2 = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = System.Drawing.Color.LimeGreen
                        cmdManual.ForeColor = clrCmdFore
                    End If
                Else
                    ChangeControlMode(m_UnitNumber, MyMuxN2, ContMode.CM_OFF)
                    If (MyMuxN2 = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = System.Drawing.Color.Red
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                    End If
                End If
            Else
                ' When no N2 loop matches, the box is unchecked again. This keeps the four-gas
                ' test in SetTMFCMixMode from seeing a gas that cannot be controlled.
                chkN2.Checked = False
            End If
            ' Unlike the other handlers, this path calls SetTMFCMixMode even when no loop was
            ' found.
            Call SetTMFCMixMode()
        End If
	End Sub
	
	Private Sub chkO2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkO2.Click
		Dim MyMuxO2 As Integer
		
		
		MyMuxO2 = -1
		
		' The analog path saves O2 mode as "3" and, like N2, calls SetGasMixMode regardless of the
		' loop's control mode.
		If goLoops(0, m_LoopNumber).LoopType = LpType.LT_ANALOG Then
			chkAir.Checked = False
			chkN2.Checked = False
			chkCO2.Checked = False
            'UPGRADE_ISSUE: (1) Literal strings cannot be compared reliably in VB6 when using the equals comparison operator (=). Use the String.Equals() function instead. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?iid="B4BFF9E0-8631-45CF-910E-62AB3970F27B"'
            If UnitIni(m_UnitNumber).ControlMode = "Fermentation" Then
                Exit Sub
            End If
            chkO2.Checked = True
            UnitIni(m_UnitNumber).GasMixMode = MIX_MODE.O2_MODE
            SaveControlIniValue(m_UnitNumber, "GasMixMode", "3")
            'change control buttons only if gas lps are present
            ShowCtlButtons(LpType.LT_ANALOG)
            SetGasMixMode()
        Else
            ' The O2 path needs at least two TMFCs. It matches the first analog loop with
            ' InputModule 11 and InputDevice 0, so it shares module 11 with N2 and is told apart
            ' by the device number.
            If UnitIni(m_UnitNumber).NumTMFCs < 2 Then Exit Sub
            MyMuxO2 = -1
            Dim W As Integer
            For W = 0 To 31
                If goLoops(0, W).LoopType = LpType.LT_ANALOG And goLoops(0, W).InputModule = 11 And goLoops(0, W).InputDevice = 0 Then
                    MyMuxO2 = W
                    Exit For
                End If
            Next
            
            'Set loop type to Manual if checked otherwise to LOOPOFF
            If (MyMuxO2 >= 0) Then
                If chkO2.Checked Then
                    ChangeControlMode(m_UnitNumber, MyMuxO2, ContMode.CM_AUTO)
                    If (MyMuxO2 = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = System.Drawing.Color.LimeGreen
                        cmdManual.ForeColor = clrCmdFore
                    End If
                Else
                    ChangeControlMode(m_UnitNumber, MyMuxO2, ContMode.CM_OFF)
                    If (MyMuxO2 = m_LoopNumber) Then
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = System.Drawing.Color.Red
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                    End If
                End If
                SetTMFCMixMode()
            End If

        End If
	End Sub
    ''' <summary>
    ''' Four-gas mode is chosen only when chkN2 is checked and the unit has an SSDOPort above 0. For
    ''' example, with N2 checked and SSDOPort 2, mode "5" is saved and Manual reads "4-Gas/Auto".
    ''' With N2 unchecked, air mode "1" and "3-Gas/Auto" are used no matter how O2 or CO2 are set.
    ''' </summary>
    Private Sub SetTMFCMixMode()
        If chkN2.Checked And UnitIni(m_UnitNumber).SSDOPort > 0 Then
            UnitIni(m_UnitNumber).GasMixMode = MIX_MODE.N2GAS 'bug 970
            ' The mode is written to both the in-memory UnitIni and the unit's controller object
            ' before it is saved, so all three agree.
            objController(m_UnitNumber).GasMixMode = MIX_MODE.N2GAS
            SaveControlIniValue(m_UnitNumber, "GasMixMode", "5")
            cmdManual.Text = "4-Gas/Auto"
        Else
            UnitIni(m_UnitNumber).GasMixMode = MIX_MODE.AIR_MODE
            objController(m_UnitNumber).GasMixMode = MIX_MODE.AIR_MODE
            SaveControlIniValue(m_UnitNumber, "GasMixMode", "1")
            cmdManual.Text = "3-Gas/Auto"
        End If
        ' Labels are refreshed after either choice.
        SetGasFlowLabels()
    End Sub
    Private Sub txtFBand_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFBand.TextChanged

    End Sub
#End Region
End Class
End Namespace
