Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Set-up of a loop that has no fixed factory gains, opened from the gauge's Factory button. It
''' can put the loop's gains back to the defaults in CONTROL.DEF, or remove the loop (its type is
''' then -1, which the gauge checks when this closes).
''' </summary>
Partial Public Class frmAddLoop
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every handler indexes goLoops with m_Unit and m_Loop, so the caller sets Unit and LoopNum
    ''' before the form is shown. If LoopNum is not set, m_Loop stays 255.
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

    Private Sub frmAddLoop_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If the lookup fails, the message box and log entry report it and the form stays open
            ' with the label unset. The log entry is written only when EvLogger exists.
            lblLoop.Text = goLoops(m_Unit, m_Loop).LpName
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLoop-Load")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' A value that CONTROL.DEF lacks counts as 0, NormConst as 100, as the gauge does for its
    ''' other loops.
    ''' </summary>
    Private Sub cmdFactory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFactory.Click
        Dim UseValue As String
        Try
            ' Each value is read and applied on its own. If a later Change call throws, the gains
            ' already changed stay changed. A stored "2.5" is passed as 2.5. A missing or
            ' non-numeric value fails IsNumeric and falls back to the default.
            UseValue = GetFSValue(m_Unit, m_Loop, "PGain")
            ChangePGain(m_Unit, m_Loop, IIf(IsNumeric(UseValue), Val(UseValue), 0))
            UseValue = GetFSValue(m_Unit, m_Loop, "IGain")
            ChangeIGain(m_Unit, m_Loop, IIf(IsNumeric(UseValue), Val(UseValue), 0))
            UseValue = GetFSValue(m_Unit, m_Loop, "DGain")
            ChangeDGain(m_Unit, m_Loop, IIf(IsNumeric(UseValue), Val(UseValue), 0))
            UseValue = GetFSValue(m_Unit, m_Loop, "NormConst")
            ' NormConst is the one value whose fallback is 100 rather than 0. A value such as
            ' "abc" gives 100.
            ChangeNormConst(m_Unit, m_Loop, IIf(IsNumeric(UseValue), Val(UseValue), 100))
            UseValue = GetFSValue(m_Unit, m_Loop, "Deadband")
            ChangeDeadBand(m_Unit, m_Loop, IIf(IsNumeric(UseValue), Val(UseValue), 0))
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLoop-Factory")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Try
            ' The loop is removed only when the answer is Yes. With No, the form stays open for
            ' another choice.
            If MsgBox("Are you sure you want to remove the " & goLoops(m_Unit, m_Loop).LpName & " loop?", MsgBoxStyle.YesNo, "Remove Loop") = MsgBoxResult.Yes Then
                ' The form closes only after RemoveLoop returns, so the check made when this
                ' closes sees the loop already removed. If RemoveLoop throws, the form stays open
                ' and the error is reported.
                Call RemoveLoop(m_Unit, m_Loop, True)
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLoop-Remove")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.MinorError, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.EventLog, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Nothing is undone on close, because Factory applies each value as soon as it is pressed.
        Me.Close()
    End Sub

End Class
End Namespace
