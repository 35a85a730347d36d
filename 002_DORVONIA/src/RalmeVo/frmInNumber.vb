Option Strict Off
Option Explicit On

Imports B310CTRL

Namespace RalmeVo
''' <summary>
''' Number pad. The caller names the control that gets the number (SetMasterCtl), the unit and loop,
''' the caption and the present value, the limits and the change item. On Enter the number is
''' checked against the limits, written into the master control, and the change item is stored
''' through its Change* routine:
''' 0 setpoint (ChangePumpSetPoint for pumps), 1/2 setpoint low/high limit, 3/4 display low/high
''' limit, 5 PWM period (shown in seconds, stored in ms), 6 P gain, 7 I gain, 8 normalisation
''' constant, 9 deadband, 22 sensitivity, 71 D gain, ChgItem.CascLinBoost boost start,
''' ChgItem.FermLinearity DO cascade linearity. Every other item (-1, 20, 21, 30-33, 255,
''' ChgItem.CascLinCutoff) only fills the master control; its caller stores it.
''' </summary>
Public Class frmInNumber
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblCaption As Label
    Friend WithEvents txtNumber As TextBox
    Friend WithEvents lblLimits As Label
    Friend WithEvents btnEnter As Button
    Friend WithEvents btnCancel As Button

    ''' <summary>
    ''' Set by SetMasterCtl; on a valid Enter it receives the typed text exactly as typed, not the
    ''' parsed number, so "5." stays "5.".
    ''' </summary>
    Private m_Master As Control
    Private m_Unit As Integer = 0
    ''' <summary>
    ''' Unit and loop are passed unchanged to the Change* routines in StoreItem.
    ''' </summary>
    Private m_Loop As Integer = 255
    Private m_IsPump As Boolean = False
    ''' <summary>
    ''' The default -1 matches no Case in StoreItem, so until SetChangeItem is called Enter only
    ''' fills the master control.
    ''' </summary>
    Private m_Item As Integer = -1
    ''' <summary>
    ''' Stays False until SetLimits is called, so without it any numeric entry is accepted.
    ''' </summary>
    Private m_HasLimits As Boolean = False
    Private m_Min As Double
    Private m_Max As Double

    Public Sub New()
        MyBase.New()
        ' The twelve keys fill a 3-wide grid in this order: i Mod 3 gives the column and i \ 3 the
        ' row, so "." (i = 10) lands at column 1, row 3, which is x = 88, y = 308.
        Dim sKeys() As String = {"7", "8", "9", "4", "5", "6", "1", "2", "3", "0", ".", "-"}
        Dim i As Integer
        Me.Text = ""
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        ' With no control box, the dialog can only be left through Enter, Cancel or the Escape
        ' key.
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(330, 420)
        Me.BackColor = clrFormBack
        lblCaption = New Label With {.Location = New Point(10, 8), .Size = New Size(310, 44), .Font = s16Font, .TextAlign = ContentAlignment.MiddleCenter}
        txtNumber = New TextBox With {.Location = New Point(10, 56), .Size = New Size(310, 36), .Font = sNumInFont, .TextAlign = HorizontalAlignment.Right}
        lblLimits = New Label With {.Location = New Point(10, 96), .Size = New Size(310, 20), .Font = stbFont, .TextAlign = ContentAlignment.MiddleCenter}
        Me.Controls.AddRange(New Control() {lblCaption, txtNumber, lblLimits})
        For i = 0 To sKeys.Length - 1
            Dim btnKey As New Button With {.Text = sKeys(i), .Name = "btnKey" & i, .Font = s20Font, .Size = New Size(70, 56), .BackColor = clrButtonDefaultBack}
            btnKey.Location = New Point(10 + (i Mod 3) * 78, 122 + (i \ 3) * 62)
            AddHandler btnKey.Click, AddressOf Key_Click
            Me.Controls.Add(btnKey)
        Next
        Dim btnBack As New Button With {.Text = "<-", .Name = "btnBack", .Font = s20Font, .Size = New Size(86, 56), .Location = New Point(244, 122), .BackColor = clrButtonDefaultBack}
        Dim btnClear As New Button With {.Text = "CLR", .Name = "btnClear", .Font = s20Font, .Size = New Size(86, 56), .Location = New Point(244, 184), .BackColor = clrButtonDefaultBack}
        ' Backspace drops the last character whatever is selected and does nothing on an empty
        ' box.
        AddHandler btnBack.Click, Sub() If txtNumber.Text.Length > 0 Then txtNumber.Text = txtNumber.Text.Substring(0, txtNumber.Text.Length - 1)
        AddHandler btnClear.Click, Sub() txtNumber.Text = ""
        btnEnter = New Button With {.Text = "Enter", .Name = "btnEnter", .Font = s16Font, .Size = New Size(86, 56), .Location = New Point(244, 246), .BackColor = clrButtonDefaultBack}
        btnCancel = New Button With {.Text = "Cancel", .Name = "btnCancel", .Font = s16Font, .Size = New Size(86, 56), .Location = New Point(244, 308), .BackColor = clrButtonDefaultBack}
        Me.Controls.AddRange(New Control() {btnBack, btnClear, btnEnter, btnCancel})
        ' These make the keyboard Enter and Escape keys click the Enter and Cancel buttons, so
        ' both paths run the same handlers.
        Me.AcceptButton = btnEnter
        Me.CancelButton = btnCancel
    End Sub

    Public Sub SetMasterCtl(ByVal oCtl As Control)
        m_Master = oCtl
    End Sub

    Public Sub SetUnitLoop(ByVal iUnit As Integer, ByVal iLoop As Integer)
        m_Unit = iUnit
        m_Loop = iLoop
    End Sub

    Public Sub IsPump(ByVal bPump As Boolean)
        m_IsPump = bPump
    End Sub

    Public Sub SetExistingValue(ByVal strLabel As String, ByVal strValue As String)
        lblCaption.Text = strLabel
        txtNumber.Text = strValue
        ' The whole present value is selected so that the first digit key replaces it (see
        ' Key_Click).
        txtNumber.SelectAll()
    End Sub

    Public Sub SetChangeItem(ByVal iItem As Integer)
        m_Item = iItem
    End Sub

    Public Sub SetLimits(ByVal dMin As Double, ByVal dMax As Double)
        m_HasLimits = True
        m_Min = dMin
        m_Max = dMax
        ' The same text is repeated in the out-of-range message. The check does not reorder the
        ' bounds, so a dMin above dMax lets no value through.
        lblLimits.Text = CStr(dMin) & " ... " & CStr(dMax)
    End Sub

    ''' <summary>
    ''' The cascade row's present start and end output (0, 0 for a setpoint item). The pad checks
    ''' nothing against them: a start output above the end output is allowed, the cascade save
    ''' turns it into a negative gain.
    ''' </summary>
    Public Sub SetCascOut(ByVal dMin As Double, ByVal dMax As Double)
    End Sub

    Public Sub Cascade(ByVal idx As Integer, ByVal sCaption As String)
        Me.Text = sCaption
    End Sub

    Private Sub Key_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sKey As String = CType(sender, Button).Text
        If sKey = "-" Then
            ' "-" toggles one leading sign instead of inserting it, so pressing it twice restores
            ' the original text.
            If txtNumber.Text.StartsWith("-") Then txtNumber.Text = txtNumber.Text.Substring(1) Else txtNumber.Text = "-" & txtNumber.Text
        ElseIf sKey = "." Then
            ' A second decimal point is ignored; InStr returns 0 only when none is present yet.
            If InStr(txtNumber.Text, ".") = 0 Then txtNumber.Text &= "."
        Else
            ' A digit replaces the text only while all of it is selected. For example, "12.5"
            ' after SetExistingValue becomes "7" when 7 is pressed. Every key then moves the caret
            ' to the end, so later digits append, and pressing "-" or "." first keeps the old
            ' value.
            If txtNumber.SelectionLength = txtNumber.Text.Length And txtNumber.Text <> "" Then txtNumber.Text = ""
            txtNumber.Text &= sKey
        End If
        txtNumber.SelectionStart = txtNumber.Text.Length
        txtNumber.SelectionLength = 0
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnEnter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnter.Click
        Dim dValue As Double
        Try
            ' IsNumeric rejects empty text, a lone "-" or ".", and other partial entries before
            ' CDbl can throw.
            If Not IsNumeric(txtNumber.Text) Then
                MsgBox("Please enter a number.", MsgBoxStyle.Exclamation, lblCaption.Text)
                Exit Sub
            End If
            dValue = CDbl(txtNumber.Text)
            ' Both bounds are inclusive: with limits 0 and 100, both 0 and 100 pass and 100.1 is
            ' refused.
            If m_HasLimits AndAlso (dValue < m_Min Or dValue > m_Max) Then
                MsgBox("Value out of range: " & lblLimits.Text, MsgBoxStyle.Exclamation, lblCaption.Text)
                Exit Sub
            End If
            ' The master control is filled before the value is stored. If StoreItem throws, the
            ' control already shows the new text, while the dialog stays open and the error is
            ' shown and logged.
            If m_Master IsNot Nothing Then m_Master.Text = txtNumber.Text
            StoreItem(dValue)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:InNumber-Enter")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' StoreItem is called only from Enter, after the value has passed the number and limit checks.
    ''' It picks the Change* routine from m_Item, and the routine receives the parsed Double.
    ''' </summary>
    Private Sub StoreItem(ByVal dValue As Double)
        Select Case m_Item
            Case 0
                If m_IsPump Then ChangePumpSetPoint(m_Unit, m_Loop, dValue) Else ChangeSetPoint(m_Unit, m_Loop, dValue)
            Case 1
                ChangeSetLowLimit(m_Unit, m_Loop, dValue)
            Case 2
                ChangeSetHighLimit(m_Unit, m_Loop, dValue)
            Case 3
                ChangeDspLowLimit(m_Unit, m_Loop, dValue)
            Case 4
                ChangeDspHighLimit(m_Unit, m_Loop, dValue)
            Case 5
                ' The pad shows the PWM period in seconds and the routine takes milliseconds, so
                ' 2.5 becomes 2500.
                ChangePWMPeriod(m_Unit, m_Loop, dValue * 1000)
            Case 6
                ChangePGain(m_Unit, m_Loop, dValue)
            Case 7
                ChangeIGain(m_Unit, m_Loop, dValue)
            Case 8
                ChangeNormConst(m_Unit, m_Loop, dValue)
            Case 9
                ChangeDeadBand(m_Unit, m_Loop, dValue)
            Case 22
                ChangeSensitivity(m_Unit, m_Loop, dValue)
            Case 71
                ChangeDGain(m_Unit, m_Loop, dValue)
            Case ChgItem.CascLinBoost
                ChangeAgitBoostStart(m_Unit, m_Loop, dValue)
            Case ChgItem.FermLinearity
                ' This routine takes no loop number and takes a Single, so the value is narrowed
                ' with CSng.
                ChangeDOCascadeLinearity(m_Unit, CSng(dValue))
        End Select
    End Sub
End Class
End Namespace
