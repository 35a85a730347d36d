Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Pump screen (screen 4): the unit's pumps.
''' This plain form only carries what frmMain sets and calls; the screen's own issue fills it in.
''' </summary>
Public Class frmPump
    Inherits System.Windows.Forms.Form
    Public UnitNumber As Integer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        Me.Controls.Add(New Label With {.Text = "Pumps", .Font = s20Font, .Location = New Point(8, 8), .AutoSize = True})
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        UnitNumber = NewUnit
    End Sub
End Class
End Namespace
