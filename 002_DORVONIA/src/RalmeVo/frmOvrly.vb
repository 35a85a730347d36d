Option Strict Off
Option Explicit On

Imports B310CTRL

Namespace RalmeVo
''' <summary>
''' Gas overlay screen, opened by frmMain (CallGaugeScreen, CallGauge) for an overlay gas loop (loop
''' type 13, LT_GASOVLY). It lists the unit's overlay gas loops (OvlAir, OvlO2, OvlN2, OvlCO2: the
''' shares of the overlay mix, in %) with value and setpoint, refreshed every second. The
''' setpoint box edits the loop LoopNum (a tap on a row picks another overlay loop) through the
''' number pad, as the gauge does. The mode buttons set the mode of every overlay gas loop, as the
''' gauge does for the sparge gas loops, since they share the overlay TMFC: Off, Manual (each share
''' is its setpoint), 4-Gas (the shares follow the pH and DO outputs) and Sparge.
''' </summary>
Public Class frmOvrly
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' UpdateForm reads goLoops(UnitNum, LoopNum) with no Nothing check, so LoopNum must name an
    ''' existing loop of UnitNum before the form loads. It is also the loop whose setpoint box and
    ''' mode buttons are shown, and a tap on a row replaces it.
    ''' </summary>
    Public UnitNum As Integer
    Public LoopNum As Integer

    Friend WithEvents lvLoops As ListView
    Friend WithEvents lblSetpoint As Label
    Friend WithEvents txtSetpoint As TextBox
    Friend WithEvents lblControlMode As Label
    Friend WithEvents cmdOFF As Button
    Friend WithEvents cmdManual As Button
    Friend WithEvents cmd4Gas As Button
    Friend WithEvents cmdSparge As Button
    ''' <summary>
    ''' The timer is created disabled. Load enables it after the first fill, and it is turned off
    ''' again on close or on any error in UpdateForm.
    ''' </summary>
    Private WithEvents tmrUpdate As Timer

    Public Sub New()
        MyBase.New()
        ' i counts the mode buttons so each one is placed below the last.
        Dim i As Integer
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        lvLoops = New ListView With {.Name = "lvLoops", .View = View.Details, .FullRowSelect = True, .MultiSelect = False, _
            .HeaderStyle = ColumnHeaderStyle.Nonclickable, .Font = s16Font, .Location = New Point(8, 8), .Size = New Size(480, 250)}
        lvLoops.Columns.Add(RM.Rs("LPS"), 160)
        lvLoops.Columns.Add(RM.Rs("PV"), 160, HorizontalAlignment.Right)
        lvLoops.Columns.Add(RM.Rs("SP"), 150, HorizontalAlignment.Right)
        lblSetpoint = New Label With {.Text = RM.Rs("SP"), .Font = s16Font, .Location = New Point(510, 8), .Size = New Size(270, 24)}
        txtSetpoint = New TextBox With {.Name = "txtSetpoint", .ReadOnly = True, .BackColor = Color.White, .Font = sNumInFont, _
            .TextAlign = HorizontalAlignment.Right, .Location = New Point(510, 34), .Size = New Size(270, 36)}
        lblControlMode = New Label With {.Text = RM.Rs("CM"), .Font = s16Font, .Location = New Point(510, 90), .Size = New Size(270, 24)}
        ' Each mode button's Tag holds its ContMode value as an Integer. cmdMode_Click passes that
        ' value to ChangeControlMode, and UpdateForm compares it with the loop's ControlMode to
        ' choose which button is lit.
        cmdOFF = New Button With {.Name = "cmdOFF", .Text = RM.Rs("OFF"), .Tag = CInt(clsB310Loop.ContMode.CM_OFF)}
        cmdManual = New Button With {.Name = "cmdManual", .Text = RM.Rs("MAN"), .Tag = CInt(clsB310Loop.ContMode.CM_MANUAL)}
        cmd4Gas = New Button With {.Name = "cmd4Gas", .Text = RM.Rs("4GAS"), .Tag = CInt(clsB310Loop.ContMode.CM_4GAS)}
        cmdSparge = New Button With {.Name = "cmdSparge", .Text = RM.Rs("SPRG"), .Tag = CInt(clsB310Loop.ContMode.CM_SPARGE)}
        For Each oBtn As Button In {cmdOFF, cmdManual, cmd4Gas, cmdSparge}
            oBtn.Font = s16Font
            ' The buttons' tops are 118, 172, 226 and 280. Each is 46 high, which leaves an 8
            ' pixel gap between buttons.
            oBtn.Location = New Point(510, 118 + i * 54)
            oBtn.Size = New Size(270, 46)
            i += 1
        Next
        Me.Controls.AddRange(New Control() {lvLoops, lblSetpoint, txtSetpoint, lblControlMode, cmdOFF, cmdManual, cmd4Gas, cmdSparge})
        tmrUpdate = New Timer With {.Interval = 1000}
    End Sub

    Private Sub frmOvrly_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The form is filled once before the timer starts, so the screen is not blank for the
        ' first second.
        UpdateForm()
        tmrUpdate.Enabled = True
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        UnitNum = NewUnit
        ' Clearing the rows lets UpdateForm rebuild them for the new unit. LoopNum is kept, so the
        ' same loop number is then read on the new unit.
        lvLoops.Items.Clear()
        UpdateForm()
    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpdate.Tick
        UpdateForm()
    End Sub

    Public Sub UpdateForm()
        Dim iLp, iRow, iMode As Integer
        Dim oLoop As clsB310Loop
        Try
            iRow = 0
            ' Every loop slot 0 to 31 of the unit is scanned. Only active overlay gas loops get a
            ' row, in slot order.
            For iLp = 0 To 31
                oLoop = goLoops(UnitNum, iLp)
                If oLoop Is Nothing Then Continue For
                If Not oLoop.Active Or oLoop.LoopType <> clsB310Loop.LpType.LT_GASOVLY Then Continue For
                ' Rows are reused from tick to tick. A new row is added only when there are more
                ' overlay loops than rows.
                If iRow >= lvLoops.Items.Count Then lvLoops.Items.Add(New ListViewItem(New String() {"", "", ""}))
                With lvLoops.Items(iRow)
                    ' The row's Tag keeps the loop number so that lvLoops_Click can select this
                    ' loop.
                    .Tag = iLp
                    .SubItems(0).Text = oLoop.LpName
                    .SubItems(1).Text = FormatDecimal(UnitNum, iLp, oLoop.CurrValue)
                    .SubItems(2).Text = FormatDecimal(UnitNum, iLp, oLoop.SetPoint)
                    ' The loop being edited is highlighted. Every other row is reset to white,
                    ' which clears the highlight left over from a previous choice.
                    If iLp = LoopNum Then .BackColor = clrButtonDefaultBack Else .BackColor = Color.White
                End With
                iRow += 1
            Next
            ' Leftover rows at the end are dropped. For example, 3 rows with only 2 overlay loops
            ' found gives iRow 2, and one row is removed.
            Do While lvLoops.Items.Count > iRow
                lvLoops.Items.RemoveAt(lvLoops.Items.Count - 1)
            Loop

            oLoop = goLoops(UnitNum, LoopNum)
            lblSetpoint.Text = RM.Rs("SP") & " " & oLoop.LpName
            txtSetpoint.Text = FormatDecimal(UnitNum, LoopNum, oLoop.SetPoint)
            ' The button of the loop's mode is lit as on the gauge: red for Off, green otherwise.
            iMode = oLoop.ControlMode
            For Each oBtn As Button In {cmdOFF, cmdManual, cmd4Gas, cmdSparge}
                ' A button is lit only when its Tag equals the loop's mode. If the mode matches
                ' none of the four buttons, all four stay unlit.
                If CInt(oBtn.Tag) <> iMode Then
                    oBtn.BackColor = clrInnerButtonBack
                    oBtn.ForeColor = clrInnerButtonFore
                ElseIf iMode = clsB310Loop.ContMode.CM_OFF Then
                    oBtn.BackColor = Color.Red
                    oBtn.ForeColor = Color.White
                Else
                    oBtn.BackColor = clrInnerButtonSelBack
                    oBtn.ForeColor = clrInnerButtonSelFore
                End If
            Next
        Catch ex As Exception
            ' The timer is stopped first so the one-second ticks do not open further message boxes
            ' while this one is shown. Only Load turns it back on.
            tmrUpdate.Enabled = False
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Overlay-UpdateForm")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub lvLoops_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lvLoops.Click
        ' A click that leaves no row selected does nothing.
        If lvLoops.SelectedItems.Count = 0 Then Exit Sub
        ' UpdateForm stored the loop number in the row's Tag.
        LoopNum = CInt(lvLoops.SelectedItems(0).Tag)
        ' The form is refreshed at once to move the highlight and to show the new loop in the
        ' setpoint box.
        UpdateForm()
    End Sub

    ''' <summary>
    ''' The setpoint pad (item 0) takes only values inside the loop's setpoint limits.
    ''' </summary>
    Private Sub txtSetpoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSetpoint.Click
        Dim myValue As New frmInNumber()
        Try
            myValue.Visible = False
            myValue.SetMasterCtl(txtSetpoint)
            myValue.SetUnitLoop(UnitNum, LoopNum)
            myValue.SetChangeItem(0)
            ' The limits are read from the loop being edited, LoopNum.
            myValue.SetLimits(goLoops(UnitNum, LoopNum).SPLowLimit, goLoops(UnitNum, LoopNum).SPHighLimit)
            myValue.SetExistingValue(lblSetpoint.Text, txtSetpoint.Text)
            myValue.ShowDialog()
            ' After the pad closes, the setpoint box is filled again from the loop, not from the
            ' text the pad left behind.
            UpdateForm()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Overlay-SetpointClick")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.MinorError, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        Finally
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' in every case.
            myValue.Dispose()
        End Try
    End Sub

    Private Sub cmdMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOFF.Click, cmdManual.Click, cmd4Gas.Click, cmdSparge.Click
        Dim iLp As Integer
        Try
            ' The chosen mode is written to every active overlay loop of the unit, not only to
            ' LoopNum. This keeps all the shares in one mode.
            For iLp = 0 To 31
                If goLoops(UnitNum, iLp).Active And goLoops(UnitNum, iLp).LoopType = clsB310Loop.LpType.LT_GASOVLY Then
                    ' sender.Tag is read late-bound, which Option Strict Off allows. It holds the
                    ' ContMode value set in New.
                    ChangeControlMode(UnitNum, iLp, CInt(sender.Tag))
                End If
            Next
            ' The buttons are lit again from the loop's mode as read back.
            UpdateForm()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Overlay-cmdMode")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.MinorError, clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub frmOvrly_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The timer is stopped so that no tick runs UpdateForm on a closed form.
        tmrUpdate.Enabled = False
    End Sub
End Class
End Namespace
