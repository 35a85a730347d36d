Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Gas overlay screen of an overlay loop (loop type 13).
''' This plain form only carries what frmMain sets and calls; the screen's own issue fills it in.
''' </summary>
Public Class frmOvrly
    Inherits System.Windows.Forms.Form
    Public UnitNum As Integer
    Public LoopNum As Integer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        Me.Controls.Add(New Label With {.Text = "Overlay", .Font = s20Font, .Location = New Point(8, 8), .AutoSize = True})
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        UnitNum = NewUnit
    End Sub
End Class
End Namespace
