Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Namespace RalmeVo
Partial Public Class frmGauge
	Inherits System.Windows.Forms.Form
	'###############################################################################
	'# Dialog box for setting up a gauge and the transducers                       #
	'###############################################################################

#Region "Panels"
    ''' <summary>
    ''' Shows the tuning panel (P, I, deadband, normalisation and the factory button) and fills it.
    ''' </summary>
    Private Sub ShowGains()
        Try
            Me.lblGains.Font = sUdlFont
            Me.cmdFactory.Font = stbFont
            Me.cmdFactory.ForeColor = clrCmdFore
            Me.cmdFactory.BackColor = clrCmdBack
            ' Temperature and DO loops use no deadband: that box edits their D gain (item 71), and
            ' the normal box their sensitivity band (item 22). Only those loops and the auxiliary
            ' ones (types 10 to 12) edit the normal box at all (txtNormal_Click).
            Select Case goLoops(0, m_LoopNumber).LoopType
                Case B310CTRL.clsB310Loop.LpType.LT_TEMP, B310CTRL.clsB310Loop.LpType.LT_DO
                    Me.lblDeadBand.Text = "D"
                    Me.lblNormal.Text = "Sensitivity"
                    Me.lblNormal.Visible = True
                    Me.txtNormal.Visible = True
                Case 10, 11, 12
                    Me.lblNormal.Visible = True
                    Me.txtNormal.Visible = True
                Case Else
                    Me.lblNormal.Visible = False
                    Me.txtNormal.Visible = False
            End Select
            Me.opnlGains.Visible = True
            FillGains()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-ShowGains")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the setpoint and display limits panel and fills it. The captions stay as they are,
    ''' because Load renames them for PSIP5 loops before this runs.
    ''' </summary>
    Private Sub ShowLimits()
        Try
            Me.lblLimits.Font = sUdlFont
            Me.opnlLimits.Visible = True
            FillLimits()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-ShowLimits")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The PWM period shows for loops that drive a pulse width output. Mix loops also show the gas
    ''' mix cycle: the on time (cycle less off time) and the off time, which the mix mode runs on.
    ''' </summary>
    Private Sub ShowPWM()
        Dim bPWM As Boolean
        Dim bCycle As Boolean
        Try
            With goLoops(0, m_LoopNumber)
                bPWM = .OutputTypeA = B310CTRL.clsB310Loop.OutType.OT_FPWM Or .OutputTypeA = B310CTRL.clsB310Loop.OutType.OT_SPWM _
                    Or .OutputTypeB = B310CTRL.clsB310Loop.OutType.OT_FPWM Or .OutputTypeB = B310CTRL.clsB310Loop.OutType.OT_SPWM
            End With
            Me.opnlPWM.Visible = bPWM

            bCycle = IsMixLoop()
            Me.lblCycle.Visible = bCycle
            Me.lblCyTime.Visible = bCycle
            Me.txtCyTime.Visible = bCycle
            Me.lblOffTime.Visible = bCycle
            Me.txtOffTime.Visible = bCycle
            If bCycle Then
                Me.txtCyTime.Text = CStr(UnitIni(m_UnitNumber).GasMixCycleTime - UnitIni(m_UnitNumber).GasMixOffTime)
                Me.txtOffTime.Text = CStr(UnitIni(m_UnitNumber).GasMixOffTime)
            End If
            FillPWM()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-ShowPWM")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the mode buttons the loop type offers, stacked from the top of Panel2, and enables
    ''' them again (a supervisory shutdown disables them). Gas loops offer Manual, O2 enrich, 4-Gas
    ''' and Sparge; foam and level loops Foam, Wet on and Wet off; every other loop Auto and
    ''' Manual. Off is always there. On a mix loop Manual is the mix mode (15).
    ''' </summary>
    Private Sub ShowCtlButtons(ByVal iType As Integer)
        Dim aBtn() As Button = {cmdOFF, cmdAuto, cmdManual, cmdFoam, cmdWetOn, cmdWetOff, cmdO2Enrh, cmd4Gas, cmdSparge}
        Dim bShow(8) As Boolean
        Dim iTop As Integer = 4
        Dim i As Integer
        Try
            bShow(0) = True
            Select Case iType
                Case B310CTRL.clsB310Loop.LpType.LT_GAS
                    bShow(2) = True
                    bShow(6) = True
                    bShow(7) = True
                    bShow(8) = True
                Case B310CTRL.clsB310Loop.LpType.LT_FOAM, B310CTRL.clsB310Loop.LpType.LT_LEVEL
                    bShow(3) = True
                    bShow(4) = True
                    bShow(5) = True
                Case Else
                    bShow(1) = True
                    bShow(2) = True
            End Select

            For i = 0 To aBtn.Length - 1
                aBtn(i).Visible = bShow(i)
                aBtn(i).Enabled = True
                If bShow(i) Then
                    aBtn(i).Top = iTop
                    iTop = iTop + aBtn(i).Height + 4
                End If
            Next

            If IsMixLoop() Then
                If UnitIni(m_UnitNumber).GasMixMode = 5 Then
                    cmdManual.Text = "4-Gas/Auto"
                Else
                    cmdManual.Text = "3-Gas/Auto"
                End If
            End If

            cmdTare.Visible = (iType = B310CTRL.clsB310Loop.LpType.LT_GSESCALE)
            cmdZero.Visible = (iType = B310CTRL.clsB310Loop.LpType.LT_GSESCALE)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-ShowCtlButtons")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' In manual mode the setpoint is an output percentage and the loop runs on 0..100 (or
    ''' -100..100) limits, so the setpoint limit boxes are locked (LightGray, which their Click
    ''' handlers test) while it lasts. The filter fields show only in maintenance mode.
    ''' </summary>
    Private Sub SetEditEnables()
        Dim bLock As Boolean
        Dim bMaint As Boolean
        Try
            bLock = (goLoops(0, m_LoopNumber).ControlMode = 2 And goLoops(0, m_LoopNumber).LoopType <> 7)
            If bLock Then
                txtSetLow.BackColor = Color.LightGray
                txtSetHigh.BackColor = Color.LightGray
            Else
                txtSetLow.BackColor = Color.White
                txtSetHigh.BackColor = Color.White
            End If

            bMaint = (MaintModeTimer > 0)
            lblFB.Visible = bMaint
            txtFBand.Visible = bMaint
            lblFG.Visible = bMaint
            txtFGain.Visible = bMaint
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-SetEditEnables")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "Loop values"
    ''' <summary>
    ''' Copies the loop's present state into the fields GaugeUpdate draws from. Without hardware
    ''' the fields keep what they had.
    ''' </summary>
    Private Sub FillLpValues()
        If bHasHdw = False Then Return
        With goLoops(0, m_LoopNumber)
            iCtlMode = .ControlMode
            fPV = .CurrValue
            fOut = .OutPercent
            fSet = .SetPoint
            sName = .LpName
            sUnits = .Units
            iOutAction = .OutputAction
            fDspLowLim = .DisplayLowLimit
            fDspHighLim = .DisplayHighLimit
        End With
    End Sub

    Private Sub FillGains()
        If bHasHdw = False Then Return
        With goLoops(0, m_LoopNumber)
            txtProportional.Text = Format(.PGain, "0.0##")
            txtIntegral.Text = Format(.IGain, "0.0##")
            If .LoopType = B310CTRL.clsB310Loop.LpType.LT_TEMP Or .LoopType = B310CTRL.clsB310Loop.LpType.LT_DO Then
                txtDeadband.Text = Format(.DGain, "0.0##")
                txtNormal.Text = Format(.Sensitivity, "0.0##")
            Else
                txtDeadband.Text = Format(.DeadBand, "0.0##")
                txtNormal.Text = Format(.NormConst, "0.0##")
            End If
        End With
    End Sub

    Private Sub FillLimits()
        If bHasHdw = False Then Return
        With goLoops(0, m_LoopNumber)
            txtSetLow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(.SPLowLimit))
            txtSetHigh.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(.SPHighLimit))
            txtDspLow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(.DisplayLowLimit))
            txtDspHigh.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(.DisplayHighLimit))
        End With
    End Sub
#End Region

#Region "Gas mixing"
    ''' <summary>
    ''' Hands the gas mix mode just chosen for the unit to its controller. Gas loops running in a
    ''' sparge mode are moved to the sparge mode that goes with it, as ChangeCtlMode(8) chooses it.
    ''' </summary>
    Private Sub SetGasMixMode()
        Dim i As Integer
        Dim iMode As Integer
        objController(m_UnitNumber).GasMixMode = UnitIni(m_UnitNumber).GasMixMode
        Select Case goLoops(0, m_LoopNumber).ControlMode
            Case 8, 17, 18
                Select Case UnitIni(m_UnitNumber).GasMixMode
                    Case 5
                        iMode = 8
                    Case 1
                        iMode = 18
                    Case 4
                        iMode = 17
                    Case Else
                        Exit Sub
                End Select
                For i = 0 To 31
                    If goLoops(0, i).LoopType = 5 And goLoops(0, i).ControlMode <> iMode Then ChangeControlMode(m_UnitNumber, i, iMode)
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Puts this loop and every other gas mixing loop of the unit in iMode. Going off (0), their
    ''' setpoints go back to 0 first.
    ''' </summary>
    Private Sub ChangeMixLpsMode(ByVal iMode As Integer)
        Dim i As Integer
        For i = 0 To 31
            If i = m_LoopNumber OrElse goLoops(0, i).GetMixLoopGas(i) >= 0 Then
                If iMode = 0 Then ChangeSetPoint(m_UnitNumber, i, 0)
                ChangeControlMode(m_UnitNumber, i, iMode)
            End If
        Next
    End Sub
#End Region

#Region "Handlers"
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' A tick that comes while the last one is still busy (a message box is up) is skipped.
        If TimerFlag Then Exit Sub
        TimerFlag = True
        Try
            UpdateForm()
        Finally
            TimerFlag = False
        End Try
    End Sub

    Private Sub cmdOFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOFF.Click
        Try
            ChangeCtlMode(0)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdOFF")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Mix loops, mass flow controller outputs and the GasFlo loop run on their setpoint in mode
    ''' 11; every other loop runs its PID in mode 1.
    ''' </summary>
    Private Sub cmdAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAuto.Click
        Try
            If IsMixLoop() Or goLoops(0, m_LoopNumber).OutputTypeA = B310CTRL.clsB310Loop.OutType.OT_DTMFC _
                Or goLoops(0, m_LoopNumber).LpName = "GasFlo" Then
                ChangeCtlMode(11)
            Else
                ChangeCtlMode(1)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdAuto")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdManual.Click
        Try
            If IsMixLoop() Then
                ChangeCtlMode(15)
            Else
                ChangeCtlMode(2)
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdManual")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdO2Enrh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdO2Enrh.Click
        Try
            ChangeCtlMode(6)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdO2Enrh")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmd4Gas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4Gas.Click
        Try
            ChangeCtlMode(7)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmd4Gas")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdSparge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSparge.Click
        Try
            ChangeCtlMode(8)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdSparge")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The setpoint pad (item 0) takes only values inside the loop's setpoint limits, which in
    ''' manual mode are the output range.
    ''' </summary>
    Private Sub txtSetpoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSetpoint.Click
        Dim prof As String = ""
        Dim myValue As New frmInNumber()
        Try
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtSetpoint)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(0)
            myValue.SetLimits(goLoops(0, m_LoopNumber).SPLowLimit, goLoops(0, m_LoopNumber).SPHighLimit)
            prof = lblSetpoint.Text
            myValue.SetExistingValue(prof, txtSetpoint.Text)
            myValue.ShowDialog()
            myValue.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-SetpointClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdAlarmSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlarmSettings.Click
        Dim AlarmWin As New frmAlarmSettings
        Try
            AlarmWin.Visible = False
            AlarmWin.Unit = m_UnitNumber
            AlarmWin.LoopNum = m_LoopNumber
            AlarmWin.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-AlarmSettings")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
            AlarmWin.Dispose()
        End Try
    End Sub

    Private Sub lblLpName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLpName.Click

    End Sub

    Private Sub lblLpName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblLpName.TextChanged

    End Sub

    Private Sub lblUnits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblUnits.Click

    End Sub

    Private Sub lblUnits_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblUnits.TextChanged

    End Sub
#End Region

End Class
End Namespace
