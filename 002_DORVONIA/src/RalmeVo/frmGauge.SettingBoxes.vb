' Partial frmGauge code that fills a loop's settings boxes, lays out and highlights the
' decimal-place selector, opens a numeric entry dialog for each editable setting, scales the
' setpoint, CV and output bars, and switches the wet control mode. Every method works on the loop
' chosen by m_UnitNumber and m_LoopNumber, reading goLoops(0, m_LoopNumber) and
' objController(m_UnitNumber). A setting click configures a frmInNumber in a fixed order (master
' control, unit and loop, change item code, optional limits, existing value), shows it modally and
' disposes it. Most handlers report any exception in a message box and also log it when EvLogger
' exists.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Management

Namespace RalmeVo
Partial Public Class frmGauge


    ''' <summary>
    ''' Reads the PWM period in milliseconds, taken from the controller's GasMixPeriod for gas loops
    ''' and from the loop's own PWMPeriod for all other types, and shows it in seconds. It then
    ''' fills the flow limit boxes for analog and gas loops only.
    ''' </summary>
    Private Sub FillPWM()
        'Purpose:   Fill Pulse Width Modulation Period
        '              This is only done for heating and cooling type loops
        Dim sTemp As Double

        ' Without hardware this returns before touching any box, so txtPWM and both flow boxes
        ' keep whatever text they already had.
        If bHasHdw = False Then Return
        If goLoops(0, m_LoopNumber).LoopType = B310CTRL.clsB310Loop.LpType.LT_GAS Then
            sTemp = objController(m_UnitNumber).GasMixPeriod
        Else
            sTemp = goLoops(0, m_LoopNumber).PWMPeriod
        End If
        ' Example: a period of 2500 ms shows as 2.5; a zero or negative period shows as 0.
        If sTemp > 0 Then
            sTemp = sTemp / 1000 '(Msec conversion)
        Else
            sTemp = 0
        End If

        ' Option Strict Off lets the Double be assigned to Text with an implicit conversion to
        ' String.
        txtPWM.Text = sTemp

        'MFC Min and Max Flow displayed here
        Select Case goLoops(0, m_LoopNumber).LoopType
            Case B310CTRL.clsB310Loop.LpType.LT_ANALOG
                ' An analog loop named "GasFlo" shows its own cascade limits; any other analog
                ' loop shows the controller's mix total and minimum flows instead.
                If goLoops(0, m_LoopNumber).LpName = "GasFlo" Then
                    txtMixFlow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, goLoops(0, m_LoopNumber).CascadeHiLim)
                    txtMinFlow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, goLoops(0, m_LoopNumber).CascadeLoLim)
                Else
                    txtMixFlow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, objController(m_UnitNumber).MixTotalFlow)
                    txtMinFlow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, objController(m_UnitNumber).MixMinFlow)
                End If
            Case B310CTRL.clsB310Loop.LpType.LT_GAS
                Dim nGasLp As Integer = -1
                Dim jj As Integer
                ' A gas loop has no limits of its own here, so loops 0 to 31 are scanned for the
                ' first one named "GasFlo" and its cascade limits are shown. If none matches,
                ' nGasLp stays -1 and both boxes are left unchanged.
                For jj = 0 To 31
                    If goLoops(0, jj).LpName = "GasFlo" Then
                        nGasLp = jj
                        Exit For
                    End If
                Next
                If nGasLp >= 0 Then
                    ' The limits come from the GasFlo loop, but formatting still uses the current
                    ' loop's decimal setting because m_LoopNumber is passed to FormatDecimal.
                    txtMixFlow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, goLoops(0, nGasLp).CascadeHiLim)
                    txtMinFlow.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, goLoops(0, nGasLp).CascadeLoLim)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Places the decimal-place panel directly under opnlLimits and arranges four buttons in a
    ''' two-by-two grid: 0 and 1 decimals in the left column, 2 and 3 in the right. Each button is
    ''' 200 / 2 - 10 = 90 wide, with ht = 2 pixels between rows and columns.
    ''' </summary>
    Private Sub ShowDecPlaces()
        Dim sp As Integer = 0
        Dim ht As Integer = 2

        Me.opnlDecPl.Left = opnlLimits.Left
        Me.opnlDecPl.Top = opnlLimits.Top + opnlLimits.Height + 5
        Me.opnlDecPl.Width = 200
        Me.opnlDecPl.Height = 80
        Me.opnlDecPl.BorderStyle = BorderStyle.FixedSingle
        Me.opnlDecPl.Visible = True

        Me.lblDecPl.Width = opnlDecPl.Width - 10
        Me.lblDecPl.Height = 20
        Me.lblDecPl.Left = 10
        Me.lblDecPl.Top = 2
        Me.lblDecPl.TextAlign = ContentAlignment.MiddleCenter
        Me.lblDecPl.Font = sUdlFont
        Me.lblDecPl.Text = RM.Rs("DP")

        ' First row top is label top 2 + height 20 + gap 2 = 24; the second row (cmdDec1, cmdDec3)
        ' sits at 24 + 20 + 2 = 46.
        Me.cmdDec0.Top = lblDecPl.Top + lblDecPl.Height + ht
        Me.cmdDec0.Height = 20
        Me.cmdDec0.Width = CInt((opnlDecPl.Width / 2) - 10)
        Me.cmdDec0.Left = lblDecPl.Left
        Me.cmdDec0.TextAlign = ContentAlignment.MiddleCenter
        Me.cmdDec0.Font = stbFont
        Me.cmdDec0.ForeColor = clrCmdFore
        Me.cmdDec0.BackColor = clrCmdBack
        ' Each caption shows a sample number with the matching count of digits after the point.
        Me.cmdDec0.Text = "0000"

        Me.cmdDec1.Top = cmdDec0.Top + cmdDec0.Height + ht
        Me.cmdDec1.Height = 20
        Me.cmdDec1.Width = CInt((opnlDecPl.Width / 2) - 10)
        Me.cmdDec1.Left = lblDecPl.Left
        Me.cmdDec1.TextAlign = ContentAlignment.MiddleCenter
        Me.cmdDec1.Font = stbFont
        Me.cmdDec1.ForeColor = clrCmdFore
        Me.cmdDec1.BackColor = clrCmdBack
        Me.cmdDec1.Text = "000.0"

        Me.cmdDec2.Top = lblDecPl.Top + lblDecPl.Height + ht
        Me.cmdDec2.Height = 20
        Me.cmdDec2.Width = CInt((opnlDecPl.Width / 2) - 10)
        ' The right column starts at 10 + 90 + 2 = 102, one gap to the right of the left column.
        Me.cmdDec2.Left = cmdDec0.Left + cmdDec0.Width + ht
        Me.cmdDec2.TextAlign = ContentAlignment.MiddleCenter
        Me.cmdDec2.Font = stbFont
        Me.cmdDec2.ForeColor = clrCmdFore
        Me.cmdDec2.BackColor = clrCmdBack
        Me.cmdDec2.Text = "00.00"

        Me.cmdDec3.Top = cmdDec2.Top + cmdDec2.Height + ht
        Me.cmdDec3.Height = 20
        Me.cmdDec3.Width = CInt((opnlDecPl.Width / 2) - 10)
        Me.cmdDec3.Left = cmdDec2.Left
        Me.cmdDec3.TextAlign = ContentAlignment.MiddleCenter
        Me.cmdDec3.Font = stbFont
        Me.cmdDec3.ForeColor = clrCmdFore
        Me.cmdDec3.BackColor = clrCmdBack
        Me.cmdDec3.Text = "0.000"

    End Sub

    ''' <summary>
    ''' Each of the four decimal buttons passes its own count (0 to 3) to ChangeDecimalPlaces and
    ''' only then calls FillDecPlaces. Keeping that order makes the highlight reflect the newly
    ''' stored value rather than the old one.
    ''' </summary>
    Private Sub cmdDec0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDec0.Click
        Try
            ChangeDecimalPlaces(m_UnitNumber, m_LoopNumber, 0)
            FillDecPlaces()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Hardware-cmdDec0")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub cmdDec1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDec1.Click
        Try
            ChangeDecimalPlaces(m_UnitNumber, m_LoopNumber, 1)
            FillDecPlaces()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Hardware-cmdDec1")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub cmdDec2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDec2.Click
        Try
            ChangeDecimalPlaces(m_UnitNumber, m_LoopNumber, 2)
            FillDecPlaces()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Hardware-cmdDec2")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub cmdDec3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDec3.Click
        Try
            ChangeDecimalPlaces(m_UnitNumber, m_LoopNumber, 3)
            FillDecPlaces()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Hardware-cmdDec3")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Highlights the button matching the loop's stored decimal count. curDec starts at 255 so that
    ''' without hardware no case matches and every button is left in the normal colors.
    ''' </summary>
    Private Sub FillDecPlaces()
        Dim curDec As Integer = 255
        Try
            If bHasHdw = True Then
                curDec = goLoops(0, m_LoopNumber).DecimalPlaces
            End If

            ' All four buttons are reset first, so a previous selection is cleared before the
            ' current one is marked; a stored value outside 0 to 3 leaves none highlighted.
            cmdDec0.BackColor = clrCmdBack
            cmdDec0.ForeColor = clrCmdFore
            cmdDec1.BackColor = clrCmdBack
            cmdDec1.ForeColor = clrCmdFore
            cmdDec2.BackColor = clrCmdBack
            cmdDec2.ForeColor = clrCmdFore
            cmdDec3.BackColor = clrCmdBack
            cmdDec3.ForeColor = clrCmdFore

            Select Case curDec
                Case 0
                    cmdDec0.BackColor = clrCmdSelBack
                    cmdDec0.ForeColor = clrcmdSelFore
                Case 1
                    cmdDec1.BackColor = clrCmdSelBack
                    cmdDec1.ForeColor = clrcmdSelFore
                Case 2
                    cmdDec2.BackColor = clrCmdSelBack
                    cmdDec2.ForeColor = clrcmdSelFore
                Case 3
                    cmdDec3.BackColor = clrCmdSelBack
                    cmdDec3.ForeColor = clrcmdSelFore
            End Select


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Hardware-FillDecPlaces")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Opens the numeric entry dialog for the PWM period as change item 5, with entries limited to
    ''' 1 through 60000. The dialog is told which text box to update and is seeded with the caption
    ''' from lblPWM and the current text.
    ''' </summary>
    Private Sub txtPWM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPWM.Click
        Dim myValue As New frmInNumber()
        Dim prof As String = ""

        Try
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtPWM)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(5)
            myValue.SetLimits(1, 60000)
            prof = lblPWM.Text
            myValue.SetExistingValue(prof, txtPWM.Text)
            myValue.ShowDialog()
            myValue.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-TextPWMClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Only loop types 11, 12, 10, 0 and 4 open the dialog; for any other type the click does
    ''' nothing visible.
    ''' </summary>
    Private Sub txtNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNormal.Click
        Try
            Dim nType As Integer
            Dim prof As String = ""
            Dim myValue As New frmInNumber()

            'Normal Cooling Time
            nType = goLoops(0, m_LoopNumber).LoopType
            Select Case nType
                Case 11, 12, 10, 0, 4
                    myValue.Visible = False
                    ' Types 0 and 4 edit change item 22 in the range 0 to 100; types 10, 11 and 12
                    ' edit change item 8 in the range 1 to 10000.
                    If nType = 0 Or nType = 4 Then
                        myValue.SetChangeItem(22)
                        myValue.SetLimits(0.0, 100)
                    Else
                        myValue.SetChangeItem(8)
                        myValue.SetLimits(1, 10000)
                    End If

                    'setmastercontrol Points the change value to the calling events textchanged procedure
                    myValue.SetMasterCtl(txtNormal)
                    myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
                    prof = lblNormal.Text
                    myValue.SetExistingValue(prof, txtNormal.Text)
                    myValue.ShowDialog()
                    myValue.Dispose()

            End Select
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-NormalClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Deadband uses change item 71 for loop types 0 and 4 and item 9 for every other type. Unlike
    ''' the PWM and normal boxes, no limits are set on the dialog here.
    ''' </summary>
    Private Sub txtDeadband_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDeadband.Click
        Dim nType As Integer
        Dim prof As String = ""
        Dim myValue As New frmInNumber()

        Try
            nType = goLoops(0, m_LoopNumber).LoopType
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtDeadband)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            If nType = 0 Or nType = 4 Then
                myValue.SetChangeItem(71)
            Else
                myValue.SetChangeItem(9)
            End If
            prof = lblDeadBand.Text
            myValue.SetExistingValue(prof, txtDeadband.Text)
            myValue.ShowDialog()
            myValue.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Hardware")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub txtIntegral_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIntegral.TextChanged

    End Sub
    ''' <summary>
    ''' Integral term entry as change item 7, seeded with the lblIntegral caption and the current
    ''' text; no limits are set here.
    ''' </summary>
    Private Sub txtIntegral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIntegral.Click
        Dim prof As String = ""
        Dim myValue As New frmInNumber()
        Try
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtIntegral)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(7)
            prof = lblIntegral.Text

            myValue.SetExistingValue(prof, txtIntegral.Text)

            myValue.ShowDialog()
            myValue.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Integral Click")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub txtProportional_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProportional.TextChanged

    End Sub
    ''' <summary>
    ''' Proportional term entry as change item 6, following the same dialog sequence as the integral
    ''' box.
    ''' </summary>
    Private Sub txtProportional_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProportional.Click
        Try
            Dim prof As String = ""
            Dim myValue As New frmInNumber()
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtProportional)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(6)
            prof = lblProportional.Text
            myValue.SetExistingValue(prof, txtProportional.Text)
            myValue.ShowDialog()
            myValue.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-txtProportional-Click")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Setpoint low limit entry as change item 1.
    ''' </summary>
    Private Sub txtSetLow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSetLow.Click
        Dim prof As String = ""
        Dim myValue As New frmInNumber()
        Dim nRows As Integer = 3

        Try

            ' A LightGray background marks the box as not editable, so the click returns before
            ' the dialog is shown.
            If txtSetLow.BackColor.Equals(Color.LightGray) Then
                Return
            End If
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtSetLow)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(1)

            prof = lblSetLow.Text

            myValue.SetExistingValue(prof, txtSetLow.Text)
            myValue.ShowDialog()
            myValue.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-SetLowClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

    Private Sub txtSetHigh_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSetHigh.TextChanged

    End Sub

    ''' <summary>
    ''' Setpoint high limit entry as change item 2. After the dialog closes, the loop's SPHighLimit
    ''' as it then stands is pushed into the CO2 multiplier and, for matching loops, into the loop's
    ''' output multiplier.
    ''' </summary>
    Private Sub txtSetHigh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSetHigh.Click
        Dim prof As String = ""
        Dim myValue As New frmInNumber()

        Dim lpDevice As Integer = 0
        Dim nRows As Integer = 3
        Dim nType As Integer
        Dim lpGasType As Integer
        Dim nMixMode As Integer
        Dim nNumMFC As Integer

        Try

            ' Same rule as the low limit box: a LightGray box is treated as locked and the click
            ' is ignored.
            If txtSetHigh.BackColor.Equals(Color.LightGray) Then
                Return
            End If
            nType = goLoops(0, m_LoopNumber).LoopType
            ' The loop type and mix gas are read before the dialog opens; only SPHighLimit is read
            ' again after it closes.
            lpGasType = GetMixLoopGas(m_UnitNumber, m_LoopNumber)
            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtSetHigh)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(2)

            prof = lblSetHigh.Text
            myValue.SetExistingValue(prof, txtSetHigh.Text)

            myValue.ShowDialog()
            myValue.Dispose()

            ' The CO2 multiplier follows the new high limit when GetMixLoopGas returns 0, or when
            ' this is a gas loop whose output A device is 0. VB's Or and And evaluate every
            ' operand here, so all of the loop properties are read on each click.
            If lpGasType = 0 Or (goLoops(0, m_LoopNumber).LoopType = B310CTRL.clsB310Loop.LpType.LT_GAS And goLoops(0, m_LoopNumber).OutputADevice = 0) Then
                ChangeCO2Multiplier(m_UnitNumber, m_LoopNumber, goLoops(0, m_LoopNumber).SPHighLimit)
            End If

            'When changing setpoint the limit on the output of the MFC's should change too!
            'We are going to see if this is a primary mixed loop (gas)
            nMixMode = objController(m_UnitNumber).GasMixMode
            nNumMFC = UnitIni(m_UnitNumber).NumTMFCs

            'We need to see if anything on a AIO card has an output multiplier equal to this setpoint
            'if so we need to change the multiplier also.
            If (nType = B310CTRL.clsB310Loop.LpType.LT_GAS And goLoops(0, m_LoopNumber).OutputADevice = lpDevice) Or (nType = B310CTRL.clsB310Loop.LpType.LT_ANALOG And goLoops(0, m_LoopNumber).InputModule = 12) Then
                goLoops(0, m_LoopNumber).OutputMult = goLoops(0, m_LoopNumber).SPHighLimit
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-SetHighClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub txtDspHigh_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDspHigh.TextChanged

    End Sub
    ''' <summary>
    ''' Display high limit entry as change item 4.
    ''' </summary>
    Private Sub txtDspHigh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDspHigh.Click
        Try
            Dim prof As String = ""

            Dim myValue As New frmInNumber()

            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtDspHigh)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(4)

            prof = lblDspHigh.Text

            myValue.SetExistingValue(prof, txtDspHigh.Text)

            myValue.ShowDialog()
            myValue.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-DispHighClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    Private Sub txtDspLow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDspLow.TextChanged

    End Sub
    ''' <summary>
    ''' Display low limit entry as change item 3.
    ''' </summary>
    Private Sub txtDspLow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDspLow.Click
        Try
            Dim prof As String = ""

            Dim myValue As New frmInNumber()

            myValue.Visible = False
            'setmastercontrol Points the change value to the calling events textchanged procedure
            myValue.SetMasterCtl(txtDspLow)
            myValue.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            myValue.SetChangeItem(3)

            prof = lblDspLow.Text

            myValue.SetExistingValue(prof, txtDspLow.Text)

            myValue.ShowDialog()
            myValue.Dispose()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-DspLowClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

    Private Sub txtFocus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFocus.TextChanged
    End Sub
    ''' <summary>
    ''' Converts the setpoint, CV and output labels into bar percentages. Val reads the leading
    ''' number in each label and yields 0 for text that does not start with one.
    ''' </summary>
    Private Sub UpdateBarGraphs()
        Dim SetpointHighLimit As Double
        Dim SetpointLowLimit As Double
        Dim CVHighLimit As Double
        Dim CVLowLimit As Double
        Dim outpct As Double
        Dim nOutPct As Integer
        Dim digitalrange As Double
        Try

            SetpointHighLimit = Val(lblSetHighLim.Text)
            SetpointLowLimit = Val(lblSetLowLim.Text)
            ' Digital data loops always use a 0 to 100 scale, and the limit labels are rewritten
            ' to match so the display agrees with the bar.
            If goLoops(0, m_LoopNumber).LoopType = LpTypes.DigitalData Then  'make sure setpoints are 100
                SetpointHighLimit = 100
                SetpointLowLimit = 0
                lblSetHighLim.Text = "100.0"
                lblSetLowLim.Text = "0.0"
            End If

            ' Example: limits 0 and 50 with a setpoint of 25 give (25 - 0) / 50 * 100 = 50
            ' percent. A zero or negative span gives 0 instead of dividing by zero.
            digitalrange = SetpointHighLimit - SetpointLowLimit
            If digitalrange > 0 Then
                outpct = ((Val(lblSet2.Text) - SetpointLowLimit) / digitalrange) * 100
            Else
                outpct = 0
            End If
            UpdateBar(pnlSetpoint, outpct)

            CVHighLimit = Val(lblCVHighLim.Text)
            CVLowLimit = Val(lblCVLowLim.Text)
            If goLoops(0, m_LoopNumber).LoopType = LpTypes.DigitalData Then  'make sure setpoints are 100
                CVHighLimit = 100
                CVLowLimit = 0
                lblCVLowLim.Text = "0.0"
                lblCVHighLim.Text = "100.0"
            End If
            ' The CV bar uses the same scaling against the CV limit labels, with the same guard on
            ' a non-positive span.
            digitalrange = CVHighLimit - CVLowLimit
            If digitalrange > 0 Then
                outpct = ((Val(lblCV2.Text) - CVLowLimit) / digitalrange) * 100
            Else
                outpct = 0
            End If
            UpdateBar(pnlCV, outpct)
            'out bar graph - bidirectional output, changed to include pfc


            If goLoops(0, m_LoopNumber).LoopType = LpTypes.PFCloop And iCtlMode <> B310CTRL.clsB310Loop.OutLpMode.ManualCtl Then
                If Val(lblSetHighLim.Text) - Val(lblSetLowLim.Text) > 1 Then
                    nOutPct = CInt(100 * (Val(lblOut2.Text) - Val(lblSetLowLim.Text)) / (Val(lblSetHighLim.Text) - Val(lblSetLowLim.Text)))
                Else
                    nOutPct = 0
                End If
                lblOut.Text = "Out"
                lblSetptUnits.Text = "( " & lblUnits.Text & " )"
            Else
                lblOut.Text = RM.Rs("OUT")
                ' CInt throws on text that is not numeric; that exception goes to this method's
                ' handler and the output bar is not updated.
                nOutPct = CInt(lblOut2.Text)
                ' When iOutAction is above 2 the output is two-directional: -100 to 100 is clamped
                ' and then mapped onto 0 to 100 with 50 as the midpoint. Example: 40 gives 40 / 2
                ' + 50 = 70, -40 gives 50 - 20 = 30, 0 gives 50 and 150 is clamped to 100. CInt
                ' rounds halves to even, so 45 gives 72.5, which becomes 72.
                If iOutAction > 2 Then
                    If nOutPct = 0 Then
                        nOutPct += 50
                    ElseIf nOutPct > 0 Then
                        If nOutPct > 100 Then
                            nOutPct = 100
                        End If
                        nOutPct = CInt((nOutPct / 2) + 50)
                    ElseIf nOutPct < 0 Then
                        If nOutPct < -100 Then
                            nOutPct = -100
                        End If
                        nOutPct = CInt(50 - ((nOutPct * -1) / 2))
                    End If
                End If
            End If
            UpdateBar(pnlOut, nOutPct)


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-UpdateBarGraphs")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Asks ChangeCtlMode for mode 5; errors are shown and logged like the other handlers.
    ''' </summary>
    Private Sub cmdWetOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWetOff.Click
        Try
            ChangeCtlMode(5) 'off mode
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdOFF")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Asks ChangeCtlMode for mode 4, using the same error handling as the off button.
    ''' </summary>
    Private Sub cmdWetOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWetOn.Click
        Try
            ChangeCtlMode(4) 'on mode
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-cmdOFF")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

End Class
End Namespace
