Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Trend screen (screen 3): the logged values of the unit's loops.
''' This plain form only carries what frmMain sets and calls; the screen's own issue fills it in.
''' </summary>
Public Class frmTrend
    Inherits System.Windows.Forms.Form
    Public UnitNumber As Integer
    Public Logger As clsDataLogger

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        Me.Controls.Add(New Label With {.Text = "Trend", .Font = s20Font, .Location = New Point(8, 8), .AutoSize = True})
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        UnitNumber = NewUnit
    End Sub
End Class
End Namespace
