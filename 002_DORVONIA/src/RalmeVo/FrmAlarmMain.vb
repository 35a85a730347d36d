Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Alarm screen (screen 5): the unit's current alarms (NBSALM0n.txt) with time, loop, description
''' and whether the alarm still stands, and its alarm history (NBSHIS0n.txt) with the time each
''' was acknowledged. Acknowledge moves the selected current alarm to the history, Acknowledge All
''' every current alarm. Both lists are read again every second.
''' </summary>
Public Class FrmAlarmMain
    Inherits System.Windows.Forms.Form
    Public UnitNumber As Integer

    Friend WithEvents lvCurrent As ListView
    Friend WithEvents lvHistory As ListView
    Friend WithEvents btnAck As Button
    Friend WithEvents btnAckAll As Button
    Private WithEvents tmrUpdate As Timer

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        Me.Controls.Add(New Label With {.Text = RM.Rs("ALCUR"), .Font = s16Font, .Location = New Point(8, 4), .AutoSize = True})
        lvCurrent = NewList(28, 150, RM.Rs("STAT"))
        btnAck = New Button With {.Text = RM.Rs("ACK"), .Font = sFont, .Location = New Point(8, 184), .Size = New Size(200, 40), _
            .BackColor = clrButtonDefaultBack, .ForeColor = clrButtonDefaultFore}
        btnAckAll = New Button With {.Text = RM.Rs("ACKAL"), .Font = sFont, .Location = New Point(216, 184), .Size = New Size(200, 40), _
            .BackColor = clrButtonDefaultBack, .ForeColor = clrButtonDefaultFore}
        Me.Controls.Add(btnAck)
        Me.Controls.Add(btnAckAll)
        Me.Controls.Add(New Label With {.Text = RM.Rs("ALHIS"), .Font = s16Font, .Location = New Point(8, 230), .AutoSize = True})
        lvHistory = NewList(254, 180, RM.Rs("ACKD"))
        tmrUpdate = New Timer With {.Interval = 1000}
    End Sub

    Private Function NewList(ByVal iTop As Integer, ByVal iHeight As Integer, ByVal sLast As String) As ListView
        Dim lv As New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False, _
            .HeaderStyle = ColumnHeaderStyle.Nonclickable, .Font = sFont, .Location = New Point(8, iTop), .Size = New Size(780, iHeight)}
        lv.Columns.Add(RM.Rs("DATE"), 200)
        lv.Columns.Add(RM.Rs("LPS"), 130)
        lv.Columns.Add(RM.Rs("DESC"), 250)
        lv.Columns.Add(sLast, 176)
        Me.Controls.Add(lv)
        Return lv
    End Function

    Private Sub FrmAlarmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        UpdateForm()
        tmrUpdate.Enabled = True
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        UnitNumber = NewUnit
        UpdateForm()
    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpdate.Tick
        UpdateForm()
    End Sub

    ''' <summary>
    ''' Rewrites both lists in place (so a selected row stays selected) from the alarm files.
    ''' </summary>
    Public Sub UpdateForm()
        Dim aryCur(0) As AlarmStruct
        Dim aryHis(0) As AlarmStruct
        Dim iCount As Integer
        Try
            ' The routines ReDim the array they are given, so each is read after the call.
            iCount = GetFileCurAlarms(UnitNumber, 200, aryCur)
            ShowAlarms(lvCurrent, aryCur, iCount, True)
            iCount = GetFileHisAlarms(UnitNumber, 200, aryHis)
            ShowAlarms(lvHistory, aryHis, iCount, False)
        Catch ex As Exception
            tmrUpdate.Enabled = False
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmMain-UpdateForm")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub ShowAlarms(ByVal lv As ListView, ByVal aryAlm() As AlarmStruct, ByVal iCount As Integer, ByVal bCurrent As Boolean)
        Dim i As Integer
        For i = 0 To iCount - 1
            If i >= lv.Items.Count Then lv.Items.Add(New ListViewItem(New String() {"", "", "", ""}))
            With lv.Items(i)
                .Tag = aryAlm(i).idx
                .SubItems(0).Text = aryAlm(i).TimeOfAlarm
                .SubItems(1).Text = aryAlm(i).LpName
                .SubItems(2).Text = aryAlm(i).Description
                If bCurrent Then
                    If AlarmStands(aryAlm(i)) Then .SubItems(3).Text = RM.Rs("ALACT") Else .SubItems(3).Text = RM.Rs("ALNRM")
                Else
                    .SubItems(3).Text = aryAlm(i).TimeOfAck
                End If
            End With
        Next
        Do While lv.Items.Count > iCount And lv.Items.Count > 0
            lv.Items.RemoveAt(lv.Items.Count - 1)
        Loop
    End Sub

    ''' <summary>
    ''' Whether the alarm of a current record still stands: the loop's flag for its kind (told
    ''' apart by its text, as MoveCurrentToHistory does), or for a module alarm any module in alarm.
    ''' </summary>
    Private Function AlarmStands(ByVal oAlm As AlarmStruct) As Boolean
        Dim k As Integer
        If oAlm.Lpnum >= 0 And oAlm.Lpnum < 32 Then
            Select Case oAlm.Description
                Case RM.Rs("AAH") : Return gAlmActive(UnitNumber, oAlm.Lpnum).ABSHigh
                Case RM.Rs("AAL") : Return gAlmActive(UnitNumber, oAlm.Lpnum).ABSLow
                Case RM.Rs("ADH") : Return gAlmActive(UnitNumber, oAlm.Lpnum).DEVHigh
                Case RM.Rs("ADL") : Return gAlmActive(UnitNumber, oAlm.Lpnum).DEVLow
                Case RM.Rs("ACM") : Return gAlmActive(UnitNumber, oAlm.Lpnum).CommFail
            End Select
        Else
            For k = 0 To 14
                If gHdwModuleAlarm(UnitNumber, k) Then Return True
            Next
        End If
        Return False
    End Function

    Private Sub btnAck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAck.Click
        LogOffTimer = 0
        If lvCurrent.SelectedItems.Count = 0 Then Exit Sub
        MoveCurrentToHistory(UnitNumber, CInt(lvCurrent.SelectedItems(0).Tag))
        UpdateForm()
    End Sub

    Private Sub btnAckAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAckAll.Click
        LogOffTimer = 0
        For Each oItem As ListViewItem In lvCurrent.Items
            MoveCurrentToHistory(UnitNumber, CInt(oItem.Tag))
        Next
        UpdateForm()
    End Sub

    Private Sub FrmAlarmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        tmrUpdate.Enabled = False
    End Sub
End Class
End Namespace
