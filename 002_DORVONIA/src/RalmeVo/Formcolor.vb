Option Strict Off
Option Explicit On

Imports B310CTRL

Namespace RalmeVo
''' <summary>
''' Summary screen (screen 0): every active loop of the unit with its name, value, setpoint, units
''' and mode, refreshed every second. The first row shown is kept per unit in
''' MainForm.TopLoopNum; a click on a loop opens its gauge.
''' </summary>
Public Class Formcolor
    Inherits System.Windows.Forms.Form

    ' Off, Auto and Manual are the keys of their texts in the chosen language (RM.Rs).
    Private Shared ReadOnly ModeNames() As String = {"OFF", "AUTO", "MAN", "FOAM", "WET ON", "WET OFF", "O2 ENRH", "4GAS", "SPARGE", _
        "NOA", "COA", "ON", "LVL2 DRY", "LVL3 WET", "NH3OA", "MIX", "O2N2", "NOASPG", "COASPG", "VOLADD", "VOLHRV"}

    ''' <summary>
    ''' Each row stands for one active loop, and its Tag holds that loop's index into goLoops; the
    ''' row position does not.
    ''' </summary>
    Friend WithEvents lvLoops As ListView
    Private WithEvents tmrUpdate As Timer
    ''' <summary>
    ''' Picks the unit's row of goLoops and its entry in MainForm.TopLoopNum.
    ''' </summary>
    Private m_UnitNumber As Integer = 0

    Public Sub New()
        MyBase.New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        lvLoops = New ListView With {.Name = "lvLoops", .View = View.Details, .FullRowSelect = True, .MultiSelect = False, _
            .HeaderStyle = ColumnHeaderStyle.Nonclickable, .Font = s16Font, .Location = New Point(8, 8), .Size = New Size(780, 440)}
        lvLoops.Columns.Add("Loop", 220)
        lvLoops.Columns.Add("Value", 140, HorizontalAlignment.Right)
        lvLoops.Columns.Add("Setpoint", 140, HorizontalAlignment.Right)
        lvLoops.Columns.Add("Units", 120)
        lvLoops.Columns.Add("Mode", 136)
        Me.Controls.Add(lvLoops)
        ' The timer starts disabled; Load turns it on after the first fill and FormClosed turns it
        ' off.
        tmrUpdate = New Timer With {.Interval = 1000}
    End Sub

    Public Property UnitNumber() As Integer
        Get
            Return m_UnitNumber
        End Get
        Set(ByVal value As Integer)
            m_UnitNumber = value
        End Set
    End Property

    Private Sub Formcolor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        m_UnitNumber = UnitNumber
        UpdateForm()
        ' The stored top row is used only if it falls within the rows just built; a stored 12 with
        ' 10 rows leaves the list at its top.
        If Not MainForm Is Nothing AndAlso MainForm.TopLoopNum(m_UnitNumber) < lvLoops.Items.Count Then
            lvLoops.EnsureVisible(MainForm.TopLoopNum(m_UnitNumber))
        End If
        tmrUpdate.Enabled = True
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        m_UnitNumber = NewUnit
        ' Clearing drops the previous unit's rows so none of them stays behind when the new unit
        ' has fewer active loops.
        lvLoops.Items.Clear()
        UpdateForm()
    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpdate.Tick
        UpdateForm()
    End Sub

    ''' <summary>
    ''' One row per active loop, in loop order; rows are rewritten in place so the list keeps its
    ''' scroll position.
    ''' </summary>
    Public Sub UpdateForm()
        Dim iLp, iRow, iMode As Integer
        Dim oLoop As clsB310Loop
        Try
            iRow = 0
            ' Slots 0 to 31 are walked, and missing or inactive loops are skipped, so rows and
            ' loop numbers can drift apart: with loop 5 inactive, loop 6 lands in row 5 with Tag
            ' 6.
            For iLp = 0 To 31
                oLoop = goLoops(m_UnitNumber, iLp)
                If oLoop Is Nothing Then Continue For
                If Not oLoop.Active Then Continue For
                ' A blank five-column row is added only when the list is short; existing rows are
                ' overwritten, which keeps the scroll position.
                If iRow >= lvLoops.Items.Count Then lvLoops.Items.Add(New ListViewItem(New String() {"", "", "", "", ""}))
                With lvLoops.Items(iRow)
                    .Tag = iLp
                    .SubItems(0).Text = oLoop.LpName
                    .SubItems(1).Text = FormatDecimal(m_UnitNumber, iLp, oLoop.CurrValue)
                    .SubItems(2).Text = FormatDecimal(m_UnitNumber, iLp, oLoop.SetPoint)
                    .SubItems(3).Text = oLoop.Units
                    iMode = oLoop.ControlMode
                    ' Modes 0 to 2 are translated through RM.Rs, modes 3 to 20 show the raw name,
                    ' and anything else shows the number, so mode 1 gives the AUTO text and mode
                    ' 25 gives "25".
                    If iMode >= 0 And iMode <= UBound(ModeNames) Then .SubItems(4).Text = If(iMode <= 2, RM.Rs(ModeNames(iMode)), ModeNames(iMode)) Else .SubItems(4).Text = CStr(iMode)
                End With
                iRow += 1
            Next
            ' Surplus rows left from loops that have since gone inactive are removed from the end.
            Do While lvLoops.Items.Count > iRow
                lvLoops.Items.RemoveAt(lvLoops.Items.Count - 1)
            Loop
            ' This saves the top row index, not a loop number, so Load can scroll back to it.
            If Not MainForm Is Nothing AndAlso lvLoops.TopItem IsNot Nothing Then MainForm.TopLoopNum(m_UnitNumber) = lvLoops.TopItem.Index
        Catch ex As Exception
            ' The timer stops first so the error box is not raised again on every tick.
            tmrUpdate.Enabled = False
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Summary-UpdateForm")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub lvLoops_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lvLoops.Click
        If lvLoops.SelectedItems.Count = 0 Then Exit Sub
        ' The gauge is opened by the loop index from the Tag, not by the row index.
        If Not MainForm Is Nothing Then MainForm.CallGaugeScreen(CInt(lvLoops.SelectedItems(0).Tag))
    End Sub

    Private Sub Formcolor_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' This stops the timer so UpdateForm is not called after the form closes.
        tmrUpdate.Enabled = False
    End Sub
End Class
End Namespace
