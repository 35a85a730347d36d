Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Small progress window for long setup steps: a status line and a progress bar that the caller
''' sets and refreshes.
''' </summary>
Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Friend lblStatus As Label
    Friend pbProgress As ProgressBar

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(420, 110)
        Me.BackColor = clrFormBack
        Me.TopMost = True
        lblStatus = New Label With {.Location = New Point(10, 10), .Size = New Size(400, 40), .Font = sFont, .TextAlign = ContentAlignment.MiddleCenter}
        pbProgress = New ProgressBar With {.Location = New Point(10, 60), .Size = New Size(400, 30)}
        Me.Controls.Add(lblStatus)
        Me.Controls.Add(pbProgress)
    End Sub
End Class
End Namespace
