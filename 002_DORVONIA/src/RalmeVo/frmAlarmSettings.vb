Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Alarm limits of one loop, opened from the gauge's Alarm Settings button. Every change goes to
''' the loop and its CONTROL file at once through the ChangeAlarm routines, which also clamp the
''' limits; the boxes are filled again from the loop afterwards.
''' </summary>
Partial Public Class frmAlarmSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both indexes select the loop in goLoops for every read and every ChangeAlarm call. The
    ''' caller sets them through Unit and LoopNum before showing the form. If LoopNum is not set,
    ''' m_Loop stays 255.
    ''' </summary>
    Dim m_Unit As Integer = 0
    Dim m_Loop As Integer = 255

    Public Property Unit() As Integer
        Get
            Return m_Unit
        End Get
        Set(ByVal Value As Integer)
            m_Unit = Value
        End Set
    End Property

    Public Property LoopNum() As Integer
        Get
            Return m_Loop
        End Get
        Set(ByVal Value As Integer)
            m_Loop = Value
        End Set
    End Property

    Private Sub frmAlarmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The loop name goes on the label first, then FillAlarms loads all eight controls. An
            ' exception here is shown and logged, and the form stays open.
            lblLoop.Text = goLoops(m_Unit, m_Loop).LpName
            FillAlarms()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmSettings-Load")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub FillAlarms()
        ' The limits are read from the loop and not from the boxes. The limits are turned into
        ' strings with CStr and then passed through FormatDecimal, so the text has this loop's
        ' decimal format.
        With goLoops(m_Unit, m_Loop)
            chkABSEnable.Checked = .ABSEnable
            chkABSAudible.Checked = .ABSAudible
            txtABSLow.Text = FormatDecimal(m_Unit, m_Loop, CStr(.ABSLowLimit))
            txtABSHigh.Text = FormatDecimal(m_Unit, m_Loop, CStr(.ABSHighLimit))
            chkDEVEnable.Checked = .DEVEnable
            chkDEVAudible.Checked = .DEVAudible
            txtDEVLow.Text = FormatDecimal(m_Unit, m_Loop, CStr(.DEVLowLimit))
            txtDEVHigh.Text = FormatDecimal(m_Unit, m_Loop, CStr(.DEVHighLimit))
        End With
    End Sub

    ''' <summary>
    ''' Opens the number pad on a limit box and returns True when it holds a number afterwards.
    ''' </summary>
    Private Function EnterLimit(ByVal txtBox As System.Windows.Forms.TextBox, ByVal sTitle As String) As Boolean
        ' The number pad is told about the text box itself, so any entry is written straight into
        ' txtBox. The result is read back from the box after ShowDialog returns, not from the
        ' dialog.
        Dim frmT As New frmInNumber
        frmT.Visible = False
        frmT.SetMasterCtl(txtBox)
        frmT.SetUnitLoop(m_Unit, m_Loop)
        frmT.SetChangeItem(255)
        frmT.SetExistingValue(sTitle, txtBox.Text)
        ' ShowDialog blocks until the pad closes, and only then is the pad disposed. The Visible
        ' set to False is made before it is shown.
        frmT.ShowDialog()
        frmT.Dispose()
        ' This IsNumeric check guards the CDbl in each caller. Empty or non-numeric text returns
        ' False, and no limit is written. If the box still holds its earlier number, the function
        ' returns True and that same limit is written again.
        Return IsNumeric(txtBox.Text)
    End Function

    Private Sub txtABSLow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtABSLow.Click
        Try
            ' Text such as "12.5" becomes 12.5 and is passed on. FillAlarms runs whether or not a
            ' value was written, so any non-numeric text left in the box is replaced by the loop's
            ' stored limit.
            If EnterLimit(txtABSLow, lblABS.Text & " " & lblABSLow.Text) Then ChangeAlarmABSLowLimit(m_Unit, m_Loop, CDbl(txtABSLow.Text))
            FillAlarms()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmSettings-ABSLow")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub txtABSHigh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtABSHigh.Click
        Try
            If EnterLimit(txtABSHigh, lblABS.Text & " " & lblABSHigh.Text) Then ChangeAlarmABSHighLimit(m_Unit, m_Loop, CDbl(txtABSHigh.Text))
            FillAlarms()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmSettings-ABSHigh")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub txtDEVLow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDEVLow.Click
        Try
            ' The deviation limits follow the same pattern as the absolute ones, each through its
            ' own ChangeAlarm routine.
            If EnterLimit(txtDEVLow, lblDEV.Text & " " & lblDEVLow.Text) Then ChangeAlarmDEVLowLimit(m_Unit, m_Loop, CDbl(txtDEVLow.Text))
            FillAlarms()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmSettings-DEVLow")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub txtDEVHigh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDEVHigh.Click
        Try
            If EnterLimit(txtDEVHigh, lblDEV.Text & " " & lblDEVHigh.Text) Then ChangeAlarmDEVHighLimit(m_Unit, m_Loop, CDbl(txtDEVHigh.Text))
            FillAlarms()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmSettings-DEVHigh")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ' Click comes after the box has changed its check, and unlike CheckedChanged not when
    ' FillAlarms sets it.
    Private Sub chkABSEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkABSEnable.Click
        ' IIf turns the check into 1 or 0. These handlers have no Try block, and FillAlarms is not
        ' called afterwards, so the box keeps the state the user clicked.
        ChangeAlarmABSEnable(m_Unit, m_Loop, IIf(chkABSEnable.Checked, 1, 0))
    End Sub

    Private Sub chkABSAudible_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkABSAudible.Click
        ChangeAlarmABSAudible(m_Unit, m_Loop, IIf(chkABSAudible.Checked, 1, 0))
    End Sub

    Private Sub chkDEVEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDEVEnable.Click
        ChangeAlarmDEVEnable(m_Unit, m_Loop, IIf(chkDEVEnable.Checked, 1, 0))
    End Sub

    Private Sub chkDEVAudible_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDEVAudible.Click
        ChangeAlarmDEVAudible(m_Unit, m_Loop, IIf(chkDEVAudible.Checked, 1, 0))
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' All changes have already been written to the loop, so closing only dismisses the form.
        Me.Close()
    End Sub

End Class
End Namespace
