Option Strict Off
Option Explicit On

Imports B310CTRL

Namespace RalmeVo
''' <summary>
''' Status window of the maintenance page: the control bus (status, version, controllers and their
''' communication) and the data logger (samples logged, last log time), refreshed every second.
''' </summary>
Public Class frmStatus
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The caller sets these fields. Either may stay Nothing, and ShowStatus then shows "none" for
    ''' it.
    ''' </summary>
    Public CtrlBus As clsB310ControlBus
    Public DLogger As clsDataLogger
    Friend lblInfo As Label
    Private WithEvents tmrUpdate As Timer

    Public Sub New()
        MyBase.New()
        Me.Text = "Status"
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(500, 80)
        Me.ClientSize = New Size(290, 220)
        Me.TopMost = True
        lblInfo = New Label With {.Dock = DockStyle.Fill, .Font = stbFont}
        Me.Controls.Add(lblInfo)
        ' The timer is created disabled. Load starts it after the first ShowStatus, and FormClosed
        ' stops it.
        tmrUpdate = New Timer With {.Interval = 1000}
    End Sub

    Private Sub frmStatus_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ShowStatus()
        tmrUpdate.Enabled = True
    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpdate.Tick
        ShowStatus()
    End Sub

    Private Sub ShowStatus()
        ' The whole text is built in s and written to the label in one step at the end.
        Dim s As String = ""
        Dim i As Integer
        Try
            If CtrlBus Is Nothing Then
                s = "Control bus: none" & vbCrLf
            Else
                s = "Control bus: " & CtrlBus.Status & "  (version " & CtrlBus.Version & ")" & vbCrLf
                ' Controller slots 0 to 3 are shown as units 1 to 4. An empty slot gets no line.
                For i = 0 To 3
                    If Not CtrlBus.Controllers(i) Is Nothing Then
                        ' IIf evaluates both of its texts, and only the choice between them
                        ' depends on Active.
                        s &= "Unit " & (i + 1) & ": " & IIf(CtrlBus.Controllers(i).Active, "communicating", "no communication") & vbCrLf
                    End If
                Next
            End If
            If DLogger Is Nothing Then
                s &= "Data logger: none" & vbCrLf
            Else
                s &= "Data logger: " & DLogger.GetLoggedTime(0, 0) & " s logged" & vbCrLf
                s &= "Last log: " & Format(gLastLogDate, "dd MMM yyyy HH:mm:ss") & vbCrLf
            End If
        Catch ex As Exception
            ' On an error, its message is appended to the text built so far, so the lines already
            ' made are still shown.
            s &= ex.Message
        End Try
        lblInfo.Text = s
    End Sub

    Private Sub frmStatus_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stopping the timer keeps ShowStatus from running after the form has closed.
        tmrUpdate.Enabled = False
    End Sub
End Class
End Namespace
