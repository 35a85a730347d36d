Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' On-screen keyboard. Plain use: SetMasterCtl and SetExistingValue(caption, text); Enter writes
''' the text into the master control. SetPW asks for a new user's name and password (twice), ChgPW
''' for the old and the new password (twice) of the user named in SetExistingValue, and Logon for a
''' user name and password. Cancel is True unless Enter closed the form.
''' </summary>
Public Class frmkbd
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblCaption As Label
    Friend txtField(2) As TextBox
    Friend lblField(2) As Label
    Friend WithEvents btnEnter As Button
    Friend WithEvents btnCancel As Button

    Private m_Master As Control
    Private m_Active As TextBox
    ''' <summary>
    ''' The box that the letter keys, Space and backspace edit. Each field's Enter event makes that
    ''' field the active one, and it starts as field 0.
    ''' </summary>
    Private m_Shift As Boolean = True
    ''' <summary>
    ''' Starts True so that letters type in upper case. Shift only flips this flag and never changes
    ''' the key captions. Key_Click lower-cases letters when the flag is off, and digits and
    ''' punctuation type the same either way.
    ''' </summary>
    Private m_Cancel As Boolean = True
    ''' <summary>
    ''' Starts True and only btnEnter_Click clears it, so closing the form by Cancel, Escape or any
    ''' other path reports Cancel.
    ''' </summary>
    Private m_ChgPW As Boolean = False
    Private m_SetPW As Boolean = False
    Private m_Logon As Boolean = False
    Private m_UserName As String = ""
    Private m_Password As String = ""
    Private m_Confirm As String = ""

    Public Sub New()
        MyBase.New()
        ' Each row must be exactly ten characters long, since every row's keys are cut out with
        ' Substring(j, 1) for j from 0 to 9.
        Dim sRows() As String = {"1234567890", "QWERTYUIOP", "ASDFGHJKL-", "ZXCVBNM.,_"}
        Dim i, j As Integer
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(640, 470)
        Me.BackColor = clrFormBack
        lblCaption = New Label With {.Location = New Point(10, 6), .Size = New Size(620, 30), .Font = s16Font, .TextAlign = ContentAlignment.MiddleCenter}
        Me.Controls.Add(lblCaption)
        For i = 0 To 2
            lblField(i) = New Label With {.Location = New Point(10, 42 + i * 40), .Size = New Size(190, 32), .Font = sFont, .TextAlign = ContentAlignment.MiddleRight}
            txtField(i) = New TextBox With {.Name = "txtField" & i, .Location = New Point(206, 42 + i * 40), .Size = New Size(424, 32), .Font = s20Font}
            AddHandler txtField(i).Enter, Sub(sender As Object, e As EventArgs) m_Active = CType(sender, TextBox)
            Me.Controls.Add(lblField(i))
            Me.Controls.Add(txtField(i))
        Next
        m_Active = txtField(0)
        For i = 0 To 3
            For j = 0 To 9
                Dim btnKey As New Button With {.Text = sRows(i).Substring(j, 1), .Font = s20Font, .Size = New Size(58, 50), .BackColor = clrButtonDefaultBack}
                ' Odd rows are shifted 10 px right to stagger the keys. For example, row 1, key 2
                ' lands at x = 10 + 124 + 10 = 144 and y = 170 + 54 = 224.
                btnKey.Location = New Point(10 + j * 62 + (i Mod 2) * 10, 170 + i * 54)
                AddHandler btnKey.Click, AddressOf Key_Click
                Me.Controls.Add(btnKey)
            Next
        Next
        Dim btnShift As New Button With {.Text = "Shift", .Font = sFont, .Size = New Size(100, 50), .Location = New Point(10, 386), .BackColor = clrButtonDefaultBack}
        Dim btnSpace As New Button With {.Text = "Space", .Font = sFont, .Size = New Size(180, 50), .Location = New Point(114, 386), .BackColor = clrButtonDefaultBack}
        Dim btnBack As New Button With {.Text = "<-", .Font = sFont, .Size = New Size(80, 50), .Location = New Point(298, 386), .BackColor = clrButtonDefaultBack}
        AddHandler btnShift.Click, Sub() m_Shift = Not m_Shift
        AddHandler btnSpace.Click, Sub() TypeText(" ")
        ' Removes the last character of the active box and leaves an empty box unchanged.
        AddHandler btnBack.Click, Sub() If m_Active.Text.Length > 0 Then m_Active.Text = m_Active.Text.Substring(0, m_Active.Text.Length - 1)
        btnEnter = New Button With {.Text = "Enter", .Name = "btnEnter", .Font = sFont, .Size = New Size(120, 50), .Location = New Point(382, 386), .BackColor = clrButtonDefaultBack}
        btnCancel = New Button With {.Text = "Cancel", .Name = "btnCancel", .Font = sFont, .Size = New Size(120, 50), .Location = New Point(508, 386), .BackColor = clrButtonDefaultBack}
        Me.Controls.AddRange(New Control() {btnShift, btnSpace, btnBack, btnEnter, btnCancel})
        ' The Enter key fires btnEnter and the Escape key fires btnCancel, so the keyboard rules
        ' below apply to typed keys as well.
        Me.AcceptButton = btnEnter
        Me.CancelButton = btnCancel
        ' Shows only field 0, unmasked, for the plain one-value use.
        SetFields("", "", "")
    End Sub

    Private Sub SetFields(ByVal s0 As String, ByVal s1 As String, ByVal s2 As String)
        Dim sNames() As String = {s0, s1, s2}
        For i As Integer = 0 To 2
            lblField(i).Text = sNames(i)
            ' Field 0 stays visible even with an empty label, while fields 1 and 2 show only when
            ' they have a label.
            lblField(i).Visible = (i = 0 Or sNames(i) <> "")
            txtField(i).Visible = (i = 0 Or sNames(i) <> "")
            ' Clears all masking, so each mode setter must turn masking on after calling
            ' SetFields.
            txtField(i).UseSystemPasswordChar = False
        Next
    End Sub

    Public Property ChgPW() As Boolean
        Get
            Return m_ChgPW
        End Get
        Set(ByVal value As Boolean)
            m_ChgPW = value
            ' Setting a mode to False only clears the flag and leaves the labels and masking as
            ' they were.
            If value Then
                SetFields("Old Password", "New Password", "Confirm")
                For i As Integer = 0 To 2
                    ' All three boxes are masked here, the old password included.
                    txtField(i).UseSystemPasswordChar = True
                Next
            End If
        End Set
    End Property

    Public Property SetPW() As Boolean
        Get
            Return m_SetPW
        End Get
        Set(ByVal value As Boolean)
            m_SetPW = value
            If value Then
                SetFields("User Name", "Password", "Confirm")
                txtField(1).UseSystemPasswordChar = True
                txtField(2).UseSystemPasswordChar = True
            End If
        End Set
    End Property

    Public Property Logon() As Boolean
        Get
            Return m_Logon
        End Get
        Set(ByVal value As Boolean)
            m_Logon = value
            If value Then
                SetFields("User Name", "Password", "")
                txtField(1).UseSystemPasswordChar = True
            End If
        End Set
    End Property

    Public ReadOnly Property Cancel() As Boolean
        Get
            Return m_Cancel
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return m_UserName
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return m_Password
        End Get
    End Property

    Public ReadOnly Property ConfirmText() As String
        Get
            Return m_Confirm
        End Get
    End Property

    Public Sub SetMasterCtl(ByVal oCtl As Control)
        m_Master = oCtl
    End Sub

    ''' <summary>
    ''' Caption and present text; with ChgPW the caption is the user whose password changes.
    ''' </summary>
    Public Sub SetExistingValue(ByVal strLabel As String, ByVal strValue As String)
        ' ChgPW must be set before this call; otherwise the user name is taken as a plain caption
        ' and m_UserName stays empty.
        If m_ChgPW Then
            m_UserName = strLabel
            lblCaption.Text = "Change Password - " & strLabel
        Else
            lblCaption.Text = strLabel
            ' With SetPW or Logon the "User Name" label is kept, and strValue becomes the preset
            ' user name in field 0.
            If Not (m_SetPW Or m_Logon) Then lblField(0).Text = strLabel
            txtField(0).Text = strValue
        End If
    End Sub

    Private Sub TypeText(ByVal s As String)
        ' Always appends at the end whatever the caret position, then moves the caret to the end.
        m_Active.Text &= s
        m_Active.SelectionStart = m_Active.Text.Length
    End Sub

    Private Sub Key_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim s As String = CType(sender, Button).Text
        If Not m_Shift Then s = LCase(s)
        TypeText(s)
        ' Tapping a key button takes the focus, so it is handed back to the box being typed into.
        m_Active.Focus()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        m_Cancel = True
        Me.Close()
    End Sub

    Private Sub btnEnter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnter.Click
        If m_ChgPW Or m_SetPW Then
            ' When the two new passwords differ, both are cleared and the form stays open with
            ' Cancel still True.
            If txtField(1).Text <> txtField(2).Text Then
                MsgBox("The two passwords differ - please enter them again.", MsgBoxStyle.Exclamation, "Vessora Security System")
                txtField(1).Text = ""
                txtField(2).Text = ""
                Exit Sub
            End If
        End If
        If m_ChgPW Then
            ' When changing a password, Password returns the old one and ConfirmText the new one
            ' (fields 1 and 2 are equal here), while UserName comes from SetExistingValue.
            m_Password = txtField(0).Text
            m_Confirm = txtField(1).Text
        ElseIf m_SetPW Or m_Logon Then
            m_UserName = txtField(0).Text
            m_Password = txtField(1).Text
            ' In Logon mode field 2 is hidden, so ConfirmText gets its text, which is empty unless
            ' something put text there.
            m_Confirm = txtField(2).Text
        Else
            m_Confirm = txtField(0).Text
            ' Plain mode writes the text back only when a master control was set, but ConfirmText
            ' returns it either way.
            If m_Master IsNot Nothing Then m_Master.Text = txtField(0).Text
        End If
        ' The only place that marks the dialog as accepted.
        m_Cancel = False
        Me.Close()
    End Sub
End Class
End Namespace
