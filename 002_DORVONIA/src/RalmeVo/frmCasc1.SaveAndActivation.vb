' Handles the cascade screen's field edits, saves, and reloads for five cascade rows. Each row has
' a dirty flag in bCascDirty, where index 0 to 4 stands for cascade 1 to 5. Edit handlers set
' these flags. Closing, hiding, or switching unit runs SaveAllCascades, which writes only the
' flagged rows and then clears every flag. Activation and a unit change both refill the screen and
' reselect the first loop in cboLpFrom. Every handler with a Catch shows the exception and its
' stack trace to the operator, and also logs it when EvLogger is set.
Imports System.ComponentModel
Imports DORVONIA.QUAVOVEXConfig.FileOperations
Imports DORVONIA.QUAVOVEXConfig
Imports B310CTRL

Imports DORVONIA.CGDispCTRL.CurveDisplay

Namespace RalmeVo
Partial Public Class frmCasc1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the minimal identity of one loop: its display name, its number, and a combo index.
    ''' </summary>
    Public Structure SimpleLpItems
        Public LoopName As String
        Public LoopNumber As Integer
        Public CboIdx As Integer

        ''' <summary>
        ''' List and combo controls display each item's ToString, so an item of this type appears by
        ''' its loop name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return LoopName
        End Function
    End Structure

    ''' <summary>
    ''' Holds one loop's settings: set-point and output limits, cascade offset and gain, and input
    ''' and output device numbers and types.
    ''' </summary>
    Public Structure LpItems
        Public LoopName As String
        Public LoopNumber As Integer
        Public LoopType As Integer
        Public LoopActive As Boolean
        Public CboIdx As Integer
        Public MinSet As Double
        Public MaxSet As Double
        Public MaxOut As Double
        Public MinOut As Double
        Public CascOffset As Double
        Public CascGain As Double
        Public casclinear As Integer
        Public ControlLoop As Integer
        Public Primary As Integer
        Public OutDevA As Integer
        Public InpDev As Integer
        Public InpType As clsB310Loop.InType
        Public OutAType As clsB310Loop.OutType

        ''' <summary>
        ''' As in SimpleLpItems, a list or combo holding these items shows only LoopName.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return LoopName
        End Function
    End Structure

#Region "If you see any text box not defined in this code comment it out and create a dummy"

    Private Sub txtMaxOut4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaxOut4.Click
        Try
            ' Hands the clicked box to CallNumber along with row number 4 and the MAXOUT constant.
            ' txtMaxOut5_Click repeats this call with row 5.
            CallNumber(txtMaxOut4, 4, MAXOUT)
        Catch ex As System.Exception

            ' An exception from CallNumber is not rethrown. The operator sees it in a critical
            ' message box whose title names this handler.
            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                   MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut4Clk")

            ' The logger is optional. When EvLogger is Nothing, the error is only shown and never
            ' logged.
            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    Private Sub txtMaxOut5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaxOut5.TextChanged
        Try
            Dim n As Integer
            ' The flag is set before the text is converted. A value that fails conversion still
            ' leaves cascade 5 marked as changed, so the next close or hide will run a save.
            bCascDirty(4) = True
            ' Searches AllCasc linearly from index 0 up to MINOUT for the entry whose LoopNumber
            ' equals ilp5. Only the first match is updated. If nothing matches, no value is
            ' stored, but FillRow(5) still runs.
            For n = 0 To MINOUT
                If ilp5 = AllCasc(n).LoopNumber Then
                    ' CDbl follows the current culture and throws on empty or non-numeric text.
                    ' Entering "12.5" stores 12.5. An empty box or "abc" jumps to the Catch, and
                    ' FillRow is skipped.
                    AllCasc(n).MaxOut = CDbl(txtMaxOut5.Text)
                    Exit For
                End If
            Next n
            FillRow(5)
        Catch ex As System.Exception
            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                    MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut5Chg")
            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    Private Sub txtMaxOut5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut5.Click
        Try
            CallNumber(txtMaxOut5, 5, MAXOUT)
        Catch ex As System.Exception

            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                     MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut5Clk")

            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)

        Finally
        End Try
    End Sub

    Private Sub Panel1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Leave
        Try
        Catch ex As System.Exception
            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                   MsgBoxStyle.Critical, "ERROR:Cascade-PanelLeave1")

            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)
        Finally
        End Try
    End Sub

    Private Sub Panel3_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.Leave
        Try
        Catch ex As System.Exception

            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                     MsgBoxStyle.Critical, "ERROR:Cascade-PanelLeave3")

            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)

        Finally
        End Try
    End Sub

    Private Sub Panel4_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel4.Leave
        Try
        Catch ex As System.Exception

            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                     MsgBoxStyle.Critical, "ERROR:Cascade-PanelLeave4")

            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)

        Finally
        End Try
    End Sub

    Private Sub Panel2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.Leave
        Try
        Catch ex As System.Exception

            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                     MsgBoxStyle.Critical, "ERROR:Cascade-PanelLeave2")

            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)

        Finally
        End Try
    End Sub

    Private Sub Panel5_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel5.Leave
        Try
        Catch ex As System.Exception

            MsgBox(ex.Message + vbNewLine + vbNewLine + ex.StackTrace, _
                  MsgBoxStyle.Critical, "ERROR:Cascade-PanelLeave5")

            If EvLogger IsNot Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err_Exception,
                                  clsQUAVOVEXEventLogger.LogTargets.QUAVOVEXErrors,
                                  ex.Message + ex.StackTrace)

        Finally
        End Try
    End Sub
#End Region

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
    End Sub

    ''' <summary>
    ''' Runs on every close, including the Me.Close in ChangeUnitUpdate. Exit For keeps this to one
    ''' save pass even when several flags are set, since SaveAllCascades checks all five flags on
    ''' its own.
    ''' </summary>
    Private Sub frmCasc1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Did the operator change anything?
        '
        Dim iLp As Integer
        For iLp = 0 To 4
            If bCascDirty(iLp) Then
                SaveAllCascades()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only changed cascades are written, one after another, from 1 to 5. The flags are cleared
    ''' only after all five checks return. An exception from SaveCasc therefore leaves every flag
    ''' set, though the progress window is still closed.
    ''' </summary>
    Private Sub SaveAllCascades()
        ' Show opens the progress window modelessly, so this method keeps running while it is
        ' visible. Everything runs on the UI thread, so each Refresh call is what repaints the
        ' window between saves.
        Dim frm As New frmProgress

        frm.Text = "Saving Cascade Settings"
        frm.lblStatus.Text = ""

        frm.pbProgress.Minimum = 0
        ' The bar is sized for five steps but only advances to 4 before the window closes. It
        ' moves one step per cascade whether or not that cascade needed saving.
        frm.pbProgress.Maximum = 5
        frm.pbProgress.Value = 0

        frm.Show()
        frm.Refresh()

        Dim iLp As Integer
        Try
            ' Flag index k pairs with SaveCasc(k + 1). For example, bCascDirty(0) decides whether
            ' cascade 1 is written.
            If bCascDirty(0) Then
                SaveCasc(1)
            End If
            frm.pbProgress.Value = 1
            frm.Refresh()

            If bCascDirty(1) Then
                SaveCasc(2)
            End If
            frm.pbProgress.Value = 2
            frm.Refresh()

            If bCascDirty(2) Then
                SaveCasc(3)
            End If
            frm.pbProgress.Value = 3
            frm.Refresh()

            If bCascDirty(3) Then
                SaveCasc(4)
            End If
            frm.pbProgress.Value = 4
            frm.Refresh()

            If bCascDirty(4) Then
                SaveCasc(5)
            End If

        Finally
            frm.Close()
        End Try
        ' Repaints this form after the progress window closes, because that window may have
        ' covered part of it.
        Me.Refresh()
        For iLp = 0 To 4
            bCascDirty(iLp) = False
        Next
    End Sub

    Private Sub Pnlcasc_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Pnlcasc.Paint

    End Sub

    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        ' On a locked unit the form closes without switching. Me.Close raises Closing, which saves
        ' any dirty cascades while WrkgUnit still holds the old unit. WrkgUnit is never set to
        ' NewUnit on this path.
        If objController(NewUnit).OITLocked Then
            Me.Close()
            MainForm.ChangeScreen(0)
            Return
        End If
        Dim iLp As Integer

        ' Did the operator change anything?
        ' Save the data entered by the user
        ' for the current unit.
        '
        SaveAllCascades()

        ' The save above runs before WrkgUnit changes, so pending edits belong to the unit being
        ' left. Unlike Closing, that call is unconditional: the progress window appears even when
        ' no flag is set, though nothing is written.
        WrkgUnit = NewUnit
        FillAllcasc1()
        FillLpFrom()
        ' Setting SelectedIndex to 0 on an empty combo would throw, which is why the item count is
        ' checked first.
        If cboLpFrom.Items.Count > 0 Then cboLpFrom.SelectedIndex = 0

        ' The flags are cleared after the refill. If refilling the boxes fires TextChanged
        ' handlers such as txtMaxOut5_TextChanged, the flags they set are dropped, so a plain
        ' reload never counts as an operator edit.
        For iLp = 0 To 4
            bCascDirty(iLp) = False
        Next

    End Sub

    ''' <summary>
    ''' Each mouse move collapses any selection to the caret. This stops drag-selection in the limit
    ''' boxes, and every txtMaxSet, txtMinOut and txtMinSet handler below does the same.
    ''' </summary>
    Private Sub txtMaxOut1_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxOut1.MouseMove
        txtMaxOut1.SelectionLength = 0
    End Sub

    Private Sub txtMaxOut2_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxOut2.MouseMove
        txtMaxOut2.SelectionLength = 0
    End Sub

    Private Sub txtMaxOut3_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxOut3.MouseMove
        txtMaxOut3.SelectionLength = 0
    End Sub

    Private Sub txtMaxOut4_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxOut4.MouseMove
        txtMaxOut4.SelectionLength = 0
    End Sub

    Private Sub txtMaxOut5_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxOut5.MouseMove
        txtMaxOut5.SelectionLength = 0
    End Sub

    Private Sub txtMaxSet1_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSet1.MouseMove
        txtMaxSet1.SelectionLength = 0
    End Sub

    Private Sub txtMaxSet2_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSet2.MouseMove
        txtMaxSet2.SelectionLength = 0
    End Sub

    Private Sub txtMaxSet3_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSet3.MouseMove
        txtMaxSet3.SelectionLength = 0
    End Sub

    Private Sub txtMaxSet4_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSet4.MouseMove
        txtMaxSet4.SelectionLength = 0
    End Sub

    Private Sub txtMaxSet5_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSet5.MouseMove
        txtMaxSet5.SelectionLength = 0
    End Sub

    Private Sub txtMinOut1_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinOut1.MouseMove
        txtMinOut1.SelectionLength = 0
    End Sub

    Private Sub txtMinOut2_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinOut2.MouseMove
        txtMinOut2.SelectionLength = 0
    End Sub

    Private Sub txtMinOut3_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinOut3.MouseMove
        txtMinOut3.SelectionLength = 0
    End Sub

    Private Sub txtMinOut4_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinOut4.MouseMove
        txtMinOut4.SelectionLength = 0
    End Sub

    Private Sub txtMinOut5_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinOut5.MouseMove
        txtMinOut5.SelectionLength = 0
    End Sub

    Private Sub txtMinSet1_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinSet1.MouseMove
        txtMinSet1.SelectionLength = 0
    End Sub

    Private Sub txtMinSet2_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinSet2.MouseMove
        txtMinSet2.SelectionLength = 0
    End Sub

    Private Sub txtMinSet3_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinSet3.MouseMove
        txtMinSet3.SelectionLength = 0
    End Sub

    Private Sub txtMinSet4_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinSet4.MouseMove
        txtMinSet4.SelectionLength = 0
    End Sub

    Private Sub txtMinSet5_MouseMove(ByVal sender As Object, 
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinSet5.MouseMove
        txtMinSet5.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Only hiding triggers a save. When a close raises both Closing and this event, the first save
    ''' clears the flags, so this check normally finds nothing left to write. The exception is when
    ''' SaveCasc threw and left the flags set.
    ''' </summary>
    Private Sub frmCasc1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then
            ' Did the operator change anything?
            '
            Dim iLp As Integer
            For iLp = 0 To 4
                If bCascDirty(iLp) Then
                    SaveAllCascades()
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Activated fires every time the form becomes active again, for example after a message box or
    ''' the progress window closes. Each activation refills the controls and cascades and resets
    ''' cboLpFrom to its first loop. Unlike ChangeUnitUpdate, it does not clear bCascDirty.
    ''' </summary>
    Private Sub frmCasc1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        FillControls()

        FillAllcasc1()

        ' Force cascade 1 settings to appear.
        '
        FillLpFrom()
        ' Forces cascade 1's loop to appear, and is guarded the same way as in ChangeUnitUpdate
        ' against an empty list.
        If cboLpFrom.Items.Count > 0 Then cboLpFrom.SelectedIndex = 0
    End Sub

End Class
End Namespace
