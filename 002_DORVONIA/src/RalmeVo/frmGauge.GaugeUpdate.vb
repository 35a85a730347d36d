' Refreshes the gauge form from the current loop's record, goLoops(0, m_LoopNumber), and from form
' fields such as iCtlMode, iOutAction, fPV, fSet and fOut. GaugeUpdate first refreshes edit
' enables and loop values. It then colors the mode buttons and sets the setpoint, current-value
' and output limit labels. Next it writes the readouts, or blanks them when there is no hardware,
' and finally hands off to the bar graph, gain, limit, decimal-place and PWM fill routines. A
' progress counter records the last checkpoint reached, so a failure can be reported with that
' number before Timer1 is stopped and the form is closed. UpdateForm is a public wrapper around
' GaugeUpdate, and the Closing handler disables Timer1 whenever the form goes away.
Option Strict Off
Option Explicit On 
Namespace RalmeVo
Partial Public Class frmGauge
    Inherits System.Windows.Forms.Form
#Region "Declarations Section Local Variables"
#End Region

    ''' <summary>
    ''' Rebuilds the whole display on each call. It keeps no result of its own and works only by
    ''' writing control properties and a few form fields (bWasShutDn, bReverseEnabled, fPV). Any
    ''' exception is handled inside: the method reports it, logs it, and closes the form rather than
    ''' passing it to the caller.
    ''' </summary>
    Public Sub GaugeUpdate()

        ' Checkpoint counter. Each "blah = n" assignment marks how far the method has got, and the
        ' catch block puts the value in its message. For example, "Error Number = 19" means the
        ' failure happened inside FillLimits or after that checkpoint.
        Dim blah As Integer = 0
        Try
            Dim iDevice As Integer
            Dim iModule As Integer
            Dim fRate As Single
            Dim fRange As Single
            Dim fSOR As Single
            Dim fSPR As Single
            Dim fMaxOutSpan As Single
            Dim iNbrChan As Integer
            Dim iInputType As Integer
            iNbrChan = 0
            fRate = 0
            fRange = 0
            fSPR = 0
            fSOR = 0
            fMaxOutSpan = 0
            'Make sure edit status is up to date
            SetEditEnables()

            ' Checkpoint 1 is set after SetEditEnables, so an error number of 0 points at that
            ' call or at the local setup above it.
            blah = 1
            'display some fields on frmMaint for loop tuning
            'as the user updates values
            If MaintModeTimer > 0 Then
                ' The filter band goes through FormatDecimal with the unit and loop numbers, so it
                ' follows that loop's decimal formatting. The gain below always uses two decimals,
                ' e.g. a FilterGain of 1.5 shows as "1.50".
                txtFBand.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(goLoops(0, m_LoopNumber).FilterBand))
                txtFGain.Text = Format(goLoops(0, m_LoopNumber).FilterGain, "0.00")
            End If
            ' FillLpValues runs on every pass, not only while MaintModeTimer is positive, and it
            ' runs before the button and label logic below.
            FillLpValues()

            blah = 2

            'display the reverse acting button output state if this is a P loop
            If goLoops(0, m_LoopNumber).LoopType = 1 Then
                ' A Primary loop shows the picFwd image and any other shows picRev. These button
                ' settings are touched only for LoopType 1; other loop types leave the button as
                ' it was.
                If goLoops(0, m_LoopNumber).Primary Then
                    btnReverse.Image = picFwd.Image
                Else
                    btnReverse.Image = picRev.Image
                End If
                ' Only ControlMode 0 makes the reverse button active (white text, bReverseEnabled
                ' True). Every other mode grays it and clears the flag.
                If goLoops(0, m_LoopNumber).ControlMode = 0 Then
                    btnReverse.ForeColor = Color.White
                    bReverseEnabled = True
                Else
                    btnReverse.ForeColor = Color.Gray
                    bReverseEnabled = False
                End If
            End If
            ' Any nonzero SupvShutDown switches to the shutdown display. OFF is shown red with the
            ' text "ShutDn", and it and all eight other command buttons are disabled with neutral
            ' colors. bWasShutDn remembers this so a later pass can restore the buttons once the
            ' shutdown clears.
            If goLoops(0, m_LoopNumber).SupvShutDown <> 0 Then
                bWasShutDn = True
                cmdOFF.ForeColor = clrCmdFore
                cmdOFF.BackColor = System.Drawing.Color.Red
                cmdOFF.Text = "ShutDn"
                cmdOFF.Enabled = False

                cmdAuto.BackColor = clrCmdBack
                cmdAuto.ForeColor = clrCmdFore
                cmdAuto.Enabled = False
                cmdManual.BackColor = clrCmdBack
                cmdManual.ForeColor = clrCmdFore
                cmdManual.Enabled = False

                cmdFoam.ForeColor = clrCmdFore
                cmdFoam.BackColor = clrCmdBack
                cmdFoam.Enabled = False
                cmdWetOn.BackColor = clrCmdBack
                cmdWetOn.ForeColor = clrCmdFore
                cmdWetOn.Enabled = False
                cmdWetOff.BackColor = clrCmdBack
                cmdWetOff.ForeColor = clrCmdFore
                cmdWetOff.Enabled = False
                cmdO2Enrh.ForeColor = clrCmdFore
                cmdO2Enrh.BackColor = clrCmdBack
                cmdO2Enrh.Enabled = False
                cmd4Gas.BackColor = clrCmdBack
                cmd4Gas.ForeColor = clrCmdFore
                cmd4Gas.Enabled = False
                cmdSparge.BackColor = clrCmdBack
                cmdSparge.ForeColor = clrCmdFore
                cmdSparge.Enabled = False

            Else
                ' The "Off" caption is restored on every pass outside shutdown, undoing the
                ' "ShutDn" text set above.
                cmdOFF.Text = "Off"
                ' This is the first pass after a shutdown has cleared. The branch below never
                ' re-enables buttons itself, so ShowCtlButtons is relied on to rebuild them for
                ' the loop type.
                If bWasShutDn Then
                    'must have just unshutdown instrument
                    'reset command buttons based on ctlmode
                    bWasShutDn = False
                    ShowCtlButtons(CInt(goLoops(0, m_LoopNumber).LoopType))
                End If
                ' Each case first resets all nine buttons to clrCmdBack/clrCmdFore and then
                ' highlights one. Mode 0 turns OFF red, and the other listed modes turn their
                ' button LimeGreen. A mode value with no case here, e.g. 9, leaves the colors from
                ' the previous pass unchanged. Enabled states are not changed in this block.
                Select Case iCtlMode
                    Case 0 'off
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = System.Drawing.Color.Red
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    ' Codes 1 and 11 both light the Auto button.
                    Case 1, 11 'Automatic
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = System.Drawing.Color.LimeGreen
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    Case 2 'Manual
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = System.Drawing.Color.LimeGreen
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    Case 3 'Foam Control
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = System.Drawing.Color.LimeGreen
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    Case 4 'Wetting ON
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = System.Drawing.Color.LimeGreen
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    Case 5  'Wetting OFF
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = System.Drawing.Color.LimeGreen
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    ' The three codes 8, 17 and 18 all light the Sparge button; no other button
                    ' marks them.
                    Case 8, 17, 18 '8 = Deadband;  17 = On/Off Control; 18=Burst Fire
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack
                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore

                        cmdSparge.BackColor = System.Drawing.Color.LimeGreen
                        cmdSparge.ForeColor = clrCmdFore
                    Case 7 '4 Gas
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore
                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = clrCmdBack

                        cmd4Gas.BackColor = System.Drawing.Color.LimeGreen
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                    Case 6 'O2 Enrichment Active
                        cmdOFF.ForeColor = clrCmdFore
                        cmdOFF.BackColor = clrCmdBack
                        cmdAuto.BackColor = clrCmdBack
                        cmdAuto.ForeColor = clrCmdFore
                        cmdManual.BackColor = clrCmdBack
                        cmdManual.ForeColor = clrCmdFore
                        cmdFoam.ForeColor = clrCmdFore
                        cmdFoam.BackColor = clrCmdBack
                        cmdWetOn.BackColor = clrCmdBack
                        cmdWetOn.ForeColor = clrCmdFore
                        cmdWetOff.BackColor = clrCmdBack
                        cmdWetOff.ForeColor = clrCmdFore

                        cmdO2Enrh.ForeColor = clrCmdFore
                        cmdO2Enrh.BackColor = System.Drawing.Color.LimeGreen

                        cmd4Gas.BackColor = clrCmdBack
                        cmd4Gas.ForeColor = clrCmdFore
                        cmdSparge.BackColor = clrCmdBack
                        cmdSparge.ForeColor = clrCmdFore
                End Select
            End If

            'set limits display based on loop type:
            If iCtlMode = 2 And goLoops(0, m_LoopNumber).LoopType <> 7 Then 'disp manual range of 0 to 100%
                ' In manual mode on any loop type except 7, the setpoint limits show a percent
                ' range. When iOutAction is above 2 the range is -100 to 100, built by prefixing
                ' "-" to the formatted 100. Otherwise the range is 0 to 100. The CV limit labels
                ' are not set in this branch.
                If iOutAction > 2 Then
                    blah = 3
                    lblSetHighLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, "100")
                    lblSetLowLim.Text = "-" & FormatDecimal(m_UnitNumber, m_LoopNumber, "100")
                Else
                    blah = 4
                    lblSetHighLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, "100")
                    lblSetLowLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, "0")
                End If
            Else
                ' Outside manual mode, or for loop type 7, both the setpoint and CV limit labels
                ' take the display limits fDspLowLim and fDspHighLim.
                blah = 5
                lblSetHighLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fDspHighLim))
                lblCVHighLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fDspHighLim))
                lblSetLowLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fDspLowLim))
                lblCVLowLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fDspLowLim))
            End If
            ' This runs after either branch. In the manual branch the CV labels still hold text
            ' from an earlier pass, so their existing text is reformatted rather than replaced.
            lblCVHighLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, lblCVHighLim.Text)
            lblCVLowLim.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, lblCVLowLim.Text)

            blah = 6
            ' For loop type 7 in any mode other than 1, the output limits copy the setpoint limit
            ' text just set above, so this must follow that block. Otherwise the output limits are
            ' fixed strings: "-100.0"/"100.0" when iOutAction is above 2, else "0.0"/"100.0".
            If goLoops(0, m_LoopNumber).LoopType = 7 And iCtlMode <> 1 Then
                lblOutLowLim.Text = lblSetLowLim.Text
                lblOutHighLim.Text = lblSetHighLim.Text
            ElseIf iOutAction > 2 Then
                blah = 7
                lblOutLowLim.Text = "-100.0"
                lblOutHighLim.Text = "100.0"
            Else
                blah = 8
                lblOutLowLim.Text = "0.0"
                lblOutHighLim.Text = "100.0"
            End If

            blah = 9
            ' Without hardware every readout is zeroed or blanked, and the units label is cleared.
            If bHasHdw Then
                blah = 10

                iInputType = CInt(goLoops(0, m_LoopNumber).InputType)
                iModule = goLoops(0, m_LoopNumber).InputModule
                iDevice = goLoops(0, m_LoopNumber).InputDevice
                blah = 11
                ' Units are chosen in order. Loop type 6 shows "SLPM". Input type 0 with both
                ' module and device at -1, on any loop type other than 7, shows "%". Everything
                ' else shows sUnits.
                If goLoops(0, m_LoopNumber).LoopType = 6 Then
                    lblUnits.Text = "SLPM"
                ElseIf iInputType = 0 And iModule = -1 And iDevice = -1 And goLoops(0, m_LoopNumber).LoopType <> 7 Then
                    lblUnits.Text = "%"
                Else
                    lblUnits.Text = sUnits
                End If

                blah = 12

                ' For loop type 111 the process value is scaled before display. With controller
                ' OperatingMode 0, slpmHigh is 5, so the factor is 0.05 and an fPV of 50 shows as
                ' 2.5. With any other mode the factor is 20/100 = 0.2, so 50 shows as 10.
                If iLpType = 111 Then   'totalizer - invert totalizer
                    blah = 13
                    Dim slpmHigh As Double
                    Dim fSF As Double
                    If objController(m_UnitNumber).OperatingMode = 0 Then  '1 device
                        slpmHigh = 5
                        fSF = slpmHigh / 100
                    Else
                        slpmHigh = 20
                        fSF = slpmHigh / 100
                    End If
                    ' fPV itself is overwritten with the scaled value, so a second pass without a
                    ' new fPV would scale it again.
                    fPV = fPV * fSF
                    lblCurrVal.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fPV))
                    ' lblCV2 is built from the already formatted lblCurrVal text rather than from
                    ' fPV. It therefore shows the same, possibly scaled, value.
                    lblCV2.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, lblCurrVal.Text)
                    ' The output always uses one fixed decimal, e.g. an fOut of 42.36 shows as
                    ' "42.4", whatever the loop's decimal setting.
                    lblOut2.Text = Format(fOut, "####0.0")
                    lblLpName.Text = sName
                    lblSet2.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fSet))
                    txtSetpoint.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fSet))
                Else
                    blah = 14
                    ' For all other loop types the same labels are filled from fPV unscaled.
                    lblCurrVal.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fPV))
                    lblCV2.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, lblCurrVal.Text)
                    lblOut2.Text = Format(fOut, "####0.0")
                    lblLpName.Text = sName
                    lblSet2.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fSet))
                    txtSetpoint.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(fSet))
                End If
            Else
                blah = 15
                ' With no hardware the current value still goes through FormatDecimal, so the zero
                ' carries the loop's decimal formatting, while the output label is the fixed text
                ' "0.0".
                lblCurrVal.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, "0")
                lblCV2.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, "0")
                lblOut2.Text = "0.0"
                lblLpName.Text = ""
                lblSet2.Text = ""
                txtSetpoint.Text = ""
                lblUnits.Text = ""
            End If

            blah = 17
            ' The remaining fill routines run whether or not hardware is present. Each has its own
            ' checkpoint so that a failure inside one can be told apart in the error number.
            UpdateBarGraphs()

            blah = 18
            FillGains()

            blah = 19
            FillLimits()

            blah = 20
            FillDecPlaces()

            blah = 21
            FillPWM()
            blah = 22
            ' The pump total is written only while txtTotal is visible, with one decimal, e.g.
            ' 123.45 shows as "123.5".
            If txtTotal.Visible Then
                txtTotal.Text = Format(goLoops(0, m_LoopNumber).PumpTotalFlowRate, "####0.0")
            End If
        Catch ex As Exception
            ' Timer1 is disabled before the modal message box is shown.
            Timer1.Enabled = False
            ' The message carries the checkpoint value together with the exception text and stack
            ' trace, so it shows which step failed.
            MsgBox("Error Number = " & blah & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Update")
            ' The event is logged to the Windows log only when an EvLogger exists. Otherwise the
            ' message box is the only record.
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error_Recovered, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.WinLog, ex.Message & ex.StackTrace)
            End If
            ' After an error the gauge form closes itself. That raises the Closing handler below,
            ' which disables Timer1 again. Exit Sub still lets the empty Finally run.
            Me.Close()
            Exit Sub
        Finally
            'clean up
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every close of the form, including the one forced by GaugeUpdate's error handler. It
    ''' disables Timer1, and any failure while doing so is shown and logged but does not cancel the
    ''' close.
    ''' </summary>
    Private Sub frmGauge_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Timer1.Enabled = False
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Closing")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error_Recovered, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.WinLog, ex.Message & ex.StackTrace)
            End If
        Finally
            'clean up
        End Try
    End Sub
    ''' <summary>
    ''' Public entry point for a refresh. GaugeUpdate handles its own exceptions, so this outer
    ''' handler only sees errors that escape that handler, such as a failure in its message box,
    ''' logging or Close call.
    ''' </summary>
    Public Sub UpdateForm()
        Try
            GaugeUpdate()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-UpdateForm")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error_Recovered, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.WinLog, ex.Message & ex.StackTrace)
            End If
        Finally
            'clean up
        End Try

    End Sub

End Class
End Namespace
