Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Pump screen (screen 4): one row per active pump loop of the unit (loop types 2 and 10, the
''' ones CallGaugeScreen sends here) with its mode, setpoint, output, flow, calibrated flow rate
''' and running total, refreshed every second. Off and Manual set the mode, a tap on the setpoint
''' or on the calibrated flow rate opens the number pad, and Reset Total clears the total. Each
''' change goes through the Module1 pump routines, which set the loop and CONTROL&lt;n&gt;.CFG.
''' The flow is the calibrated rate times the output fraction, the step PumpCalcTotalFlowRate
''' adds to the total on each tick.
''' </summary>
Partial Public Class frmPump
    Inherits System.Windows.Forms.Form

    Public UnitNumber As Integer

    Dim clrCmdBack As Color = Globals.clrInnerButtonBack
    Dim clrCmdFore As Color = Globals.clrInnerButtonFore
    Dim clrCmdSelBack As Color = Globals.clrInnerButtonSelBack
    Dim clrcmdSelFore As Color = Globals.clrInnerButtonSelFore

    ' One entry per row; the Tag of every control in a row is its loop number.
    Dim iPumpLoop() As Integer = {}
    Friend lblName() As Label = {}
    Friend cmdOff() As Button = {}
    Friend cmdManual() As Button = {}
    Friend txtSetpoint() As TextBox = {}
    Friend lblOut() As Label = {}
    Friend lblFlow() As Label = {}
    Friend txtCalFlow() As TextBox = {}
    Friend lblTotal() As Label = {}
    Friend cmdRstTotal() As Button = {}

    Private Sub frmPump_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.InformationEvent, clsQUAVOVEXEventLogger.LogTargets.File, "frmPump Load")
            Me.BackColor = clrFormBack
            PositionScreen(Me)

            lblHdrLoop.Font = s16Font
            lblHdrLoop.Text = RM.Rs("LPS")
            lblHdrMode.Font = s16Font
            lblHdrMode.Text = RM.Rs("CM")
            lblHdrSP.Font = s16Font
            lblHdrSP.Text = RM.Rs("SP")
            lblHdrOut.Font = s16Font
            lblHdrOut.Text = RM.Rs("OUT")
            lblHdrFlow.Font = s16Font
            lblHdrFlow.Text = RM.Rs("FLOW")
            lblHdrCal.Font = s16Font
            lblHdrCal.Text = RM.Rs("CALFL")
            lblHdrTotal.Font = s16Font
            lblHdrTotal.Text = RM.Rs("TOTCC")

            FillPumps()
            UpdatePumps()
            Timer1.Enabled = True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Pump-Load")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub frmPump_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes. A locked unit closes the screen, as on the
    ''' calibration screen.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        If objController(NewUnit).OITLocked Then
            Close()
            MainForm.ChangeScreen(0)
            Exit Sub
        End If
        UnitNumber = NewUnit
        FillPumps()
        UpdatePumps()
    End Sub

    ''' <summary>
    ''' Builds one row of controls for each active loop of type 2 (FS pump) or 10 (VS pump).
    ''' </summary>
    Private Sub FillPumps()
        Dim i, iRow, iTop As Integer
        Try
            pnlPumps.Controls.Clear()
            iRow = 0
            For i = 0 To 31
                If goLoops(UnitNumber, i) IsNot Nothing AndAlso goLoops(UnitNumber, i).Active AndAlso _
                    (goLoops(UnitNumber, i).LoopType = 2 Or goLoops(UnitNumber, i).LoopType = 10) Then iRow += 1
            Next
            ReDim iPumpLoop(iRow - 1), lblName(iRow - 1), cmdOff(iRow - 1), cmdManual(iRow - 1), txtSetpoint(iRow - 1), _
                lblOut(iRow - 1), lblFlow(iRow - 1), txtCalFlow(iRow - 1), lblTotal(iRow - 1), cmdRstTotal(iRow - 1)

            iRow = 0
            For i = 0 To 31
                If goLoops(UnitNumber, i) Is Nothing OrElse Not goLoops(UnitNumber, i).Active Then Continue For
                If Not (goLoops(UnitNumber, i).LoopType = 2 Or goLoops(UnitNumber, i).LoopType = 10) Then Continue For
                iTop = 4 + iRow * 46
                iPumpLoop(iRow) = i
                lblName(iRow) = New Label With {.Text = goLoops(UnitNumber, i).LpName, .Font = s16Font, .Location = New Point(4, iTop), .Size = New Size(100, 36), .TextAlign = ContentAlignment.MiddleLeft, .Tag = i}
                cmdOff(iRow) = New Button With {.Text = RM.Rs("OFF"), .Font = s16Font, .Location = New Point(106, iTop), .Size = New Size(60, 36), .Tag = i}
                cmdManual(iRow) = New Button With {.Text = RM.Rs("MAN"), .Font = s16Font, .Location = New Point(170, iTop), .Size = New Size(78, 36), .Tag = i}
                txtSetpoint(iRow) = New TextBox With {.Font = s16Font, .Location = New Point(254, iTop + 4), .Size = New Size(80, 28), .TextAlign = HorizontalAlignment.Right, .ReadOnly = True, .BackColor = Color.White, .Tag = i}
                lblOut(iRow) = New Label With {.Font = s16Font, .Location = New Point(340, iTop + 4), .Size = New Size(72, 28), .TextAlign = ContentAlignment.MiddleRight, .BorderStyle = BorderStyle.Fixed3D, .BackColor = Color.White, .Tag = i}
                lblFlow(iRow) = New Label With {.Font = s16Font, .Location = New Point(418, iTop + 4), .Size = New Size(84, 28), .TextAlign = ContentAlignment.MiddleRight, .BorderStyle = BorderStyle.Fixed3D, .BackColor = Color.White, .Tag = i}
                txtCalFlow(iRow) = New TextBox With {.Font = s16Font, .Location = New Point(508, iTop + 4), .Size = New Size(84, 28), .TextAlign = HorizontalAlignment.Right, .ReadOnly = True, .BackColor = Color.White, .Tag = i}
                lblTotal(iRow) = New Label With {.Font = s16Font, .Location = New Point(598, iTop + 4), .Size = New Size(84, 28), .TextAlign = ContentAlignment.MiddleRight, .BorderStyle = BorderStyle.Fixed3D, .BackColor = Color.White, .Tag = i}
                cmdRstTotal(iRow) = New Button With {.Text = RM.Rs("RSTT"), .Font = sFont, .Location = New Point(688, iTop), .Size = New Size(92, 36), .BackColor = clrCmdBack, .ForeColor = clrCmdFore, .Tag = i}
                txtCalFlow(iRow).Text = GetPumpCalibration(UnitNumber, i)

                AddHandler cmdOff(iRow).Click, AddressOf cmdOff_Click
                AddHandler cmdManual(iRow).Click, AddressOf cmdManual_Click
                AddHandler txtSetpoint(iRow).Click, AddressOf txtSetpoint_Click
                AddHandler txtCalFlow(iRow).Click, AddressOf txtCalFlow_Click
                AddHandler cmdRstTotal(iRow).Click, AddressOf cmdRstTotal_Click
                pnlPumps.Controls.AddRange(New Control() {lblName(iRow), cmdOff(iRow), cmdManual(iRow), txtSetpoint(iRow), lblOut(iRow), _
                    lblFlow(iRow), txtCalFlow(iRow), lblTotal(iRow), cmdRstTotal(iRow)})
                iRow += 1
            Next
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Pump-FillPumps")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes every row from its loop: the mode button (Off red, Manual green, both blue in
    ''' any other mode), setpoint, output, flow and total.
    ''' </summary>
    Private Sub UpdatePumps()
        Dim iRow, iLp As Integer
        Try
            For iRow = 0 To iPumpLoop.Length - 1
                iLp = iPumpLoop(iRow)
                cmdOff(iRow).BackColor = clrCmdBack
                cmdOff(iRow).ForeColor = clrCmdFore
                cmdManual(iRow).BackColor = clrCmdBack
                cmdManual(iRow).ForeColor = clrCmdFore
                Select Case goLoops(UnitNumber, iLp).ControlMode
                    Case CM_OFF
                        cmdOff(iRow).BackColor = clrcmdOffBack
                        cmdOff(iRow).ForeColor = clrcmdOffFore
                    Case CM_MANUAL
                        cmdManual(iRow).BackColor = clrCmdSelBack
                        cmdManual(iRow).ForeColor = clrcmdSelFore
                End Select
                txtSetpoint(iRow).Text = FormatDecimal(UnitNumber, iLp, goLoops(UnitNumber, iLp).SetPoint)
                lblOut(iRow).Text = Format(goLoops(UnitNumber, iLp).OutPercent, "##0.0")
                lblFlow(iRow).Text = Format(goLoops(UnitNumber, iLp).PumpCalFlowRate * goLoops(UnitNumber, iLp).OutPercent / 100, "0.0#####")
                lblTotal(iRow).Text = Format(GetPumpTotalFlowRate(UnitNumber, iLp), "####0.00")
            Next
        Catch ex As Exception
            Timer1.Enabled = False
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Pump-Update")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        UpdatePumps()
    End Sub

    Private Sub cmdOff_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangePumpControlMode(UnitNumber, CInt(sender.Tag), CM_OFF)
        UpdatePumps()
        lblFocus.Select()
    End Sub

    Private Sub cmdManual_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangePumpControlMode(UnitNumber, CInt(sender.Tag), CM_MANUAL)
        UpdatePumps()
        lblFocus.Select()
    End Sub

    ''' <summary>
    ''' The number pad stores the setpoint itself (change item 0 of a pump: ChangePumpSetPoint),
    ''' held to the loop's setpoint limits.
    ''' </summary>
    Private Sub txtSetpoint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iLp As Integer = CInt(sender.Tag)
        Dim frmInNum As New frmInNumber
        Try
            frmInNum.Visible = False
            frmInNum.SetMasterCtl(sender)
            frmInNum.SetUnitLoop(UnitNumber, iLp)
            frmInNum.IsPump(True)
            frmInNum.SetChangeItem(0)
            frmInNum.SetLimits(goLoops(UnitNumber, iLp).SPLowLimit, goLoops(UnitNumber, iLp).SPHighLimit)
            frmInNum.SetExistingValue(goLoops(UnitNumber, iLp).LpName & " " & RM.Rs("SP"), sender.Text)
            frmInNum.ShowDialog()
            UpdatePumps()
            lblFocus.Select()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Pump-SetpointClick")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        Finally
            frmInNum.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The number pad only fills the box; the entered rate is then stored through
    ''' ChangePumpCalibration and read back from the unit's CONTROL file.
    ''' </summary>
    Private Sub txtCalFlow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iLp As Integer = CInt(sender.Tag)
        Dim frmInNum As New frmInNumber
        Try
            frmInNum.Visible = False
            frmInNum.SetMasterCtl(sender)
            frmInNum.SetUnitLoop(UnitNumber, iLp)
            frmInNum.IsPump(True)
            frmInNum.SetChangeItem(-1)
            frmInNum.SetExistingValue(goLoops(UnitNumber, iLp).LpName & " " & RM.Rs("CALFL"), sender.Text)
            If frmInNum.ShowDialog() = DialogResult.OK Then
                ChangePumpCalibration(UnitNumber, iLp, CDbl(sender.Text))
            End If
            sender.Text = GetPumpCalibration(UnitNumber, iLp)
            lblFocus.Select()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Pump-CalFlowClick")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        Finally
            frmInNum.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Resets the pump total with no confirmation, as the gauge does.
    ''' </summary>
    Private Sub cmdRstTotal_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangePumpTotalTo0(UnitNumber, CInt(sender.Tag), 0)
        UpdatePumps()
        lblFocus.Select()
    End Sub
End Class
End Namespace
