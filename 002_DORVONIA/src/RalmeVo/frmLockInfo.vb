Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Tells the operator that the operator terminal is locked by the SCADA master and that setup
''' stays closed until the master releases it.
''' </summary>
Public Class frmLockInfo
    Inherits System.Windows.Forms.Form

    Friend lblInfo As Label
    Friend WithEvents btnOK As Button

    Public Sub New()
        MyBase.New()
        Me.Text = "OIT Locked"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(420, 180)
        Me.BackColor = clrFormBack
        lblInfo = New Label With {.Location = New Point(10, 10), .Size = New Size(400, 100), .Font = sFont, .TextAlign = ContentAlignment.MiddleCenter}
        btnOK = New Button With {.Text = "OK", .Name = "btnOK", .Font = sFont, .Size = New Size(120, 50), .Location = New Point(150, 120), .BackColor = clrButtonDefaultBack}
        Me.Controls.Add(lblInfo)
        Me.Controls.Add(btnOK)
        Me.AcceptButton = btnOK
    End Sub

    ''' <summary>
    ''' sMode is the SCADA mode of the master that holds the lock.
    ''' </summary>
    Public Sub SetLabel(ByVal sMode As String)
        lblInfo.Text = "The operator terminal is locked by the SCADA master (" & sMode & ")." & vbCrLf & "Setup is available again when the master unlocks it."
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
End Namespace
