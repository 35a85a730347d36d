Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Start picture shown by ShowSplash; it closes itself after two seconds or on a click.
''' </summary>
Public Class frmSplash
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This is a one-shot timer. Either its tick or a click on the label ends the splash.
    ''' </summary>
    Private WithEvents tmrClose As Timer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(400, 200)
        Me.BackColor = clrTitleBack
        Dim lblTitle As New Label With {.Dock = DockStyle.Fill, .Font = s20Font, .TextAlign = ContentAlignment.MiddleCenter, .Text = "Velrora" & vbCrLf & VERSION}
        ' The label fills the whole form, so a click anywhere on it closes the splash.
        AddHandler lblTitle.Click, Sub() Me.Close()
        Me.Controls.Add(lblTitle)
        ' The timer is enabled here, so the two seconds count from construction, not from when the
        ' form is shown.
        tmrClose = New Timer With {.Interval = 2000, .Enabled = True}
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        ' The timer is disabled before closing so the tick runs only once.
        tmrClose.Enabled = False
        Me.Close()
    End Sub
End Class
End Namespace
