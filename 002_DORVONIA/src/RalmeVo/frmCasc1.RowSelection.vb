' Handles the per-row controls of a five-row cascade editor: five loop combo boxes, five Active
' buttons and the minimum-setpoint boxes, with row N tied to a held loop number (iLp1, ilp2 to
' ilp5) and to bCascDirty(N-1). Picking a loop puts the row's previous loop back into every combo
' through AddItem, passes the new pick to RemoveItem, calls ChangeCascFrom for the old loop,
' stores the new number, then either writes preset limits or calls FillRow. Editing a
' minimum-setpoint box copies its text into the matching AllCasc entry and redraws the row, and a
' preset written by a picker reaches that path too through TextChanged. MAXSET marks a row with no
' loop, and every event handler catches its own exceptions, shows them in a message box and logs
' them when EvLogger is set.
Option Strict Off
Option Explicit On
Imports DORVONIA.RalmeVoV40
Imports B310CTRL
Imports System.Diagnostics
Namespace RalmeVo
Partial Public Class frmCasc1
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Puts a loop back into all five row combo boxes. For cboLp1 to cboLp5 in turn it scans the
    ''' items, comparing only LoopNumber, and adds obj where no item has that number, so a differing
    ''' name never creates a second entry. The same obj instance is added to every combo that lacked
    ''' it.
    ''' </summary>
    Private Sub AddItem(ByVal obj As SimpleLpItems, ByVal idx As Integer)
        Try
            Dim lp As SimpleLpItems
            Dim bFound As Boolean = False
            ' Returns before any combo is touched, so the MAXSET value never appears in a list.
            If obj.LoopNumber = MAXSET Then Exit Sub 'No loop number

            bFound = False
            ' Example: if loop 4 is already in cboLp2 but not in cboLp1, it is added here to
            ' cboLp1 and skipped at the cboLp2 scan below.
            For Each objItem As SimpleLpItems In cboLp1.Items
                lp = objItem
                If (lp.LoopNumber = obj.LoopNumber) Then bFound = True : Exit For
            Next
            ' Only the Else branch acts; a match leaves this combo as it is.
            If bFound Then
            Else
                cboLp1.Items.Add(obj)
                cboLp1.Refresh()
            End If

            ' bFound is reset before each of the five scans, otherwise a match in the previous
            ' combo would block the add in this one.
            bFound = False
            For Each objItem As SimpleLpItems In cboLp2.Items
                lp = objItem
                If (lp.LoopNumber = obj.LoopNumber) Then bFound = True : Exit For
            Next
            If bFound Then
            Else
                cboLp2.Items.Add(obj)
                cboLp2.Refresh()
            End If

            bFound = False
            For Each objItem As SimpleLpItems In cboLp3.Items
                lp = objItem
                If (lp.LoopNumber = obj.LoopNumber) Then bFound = True : Exit For
            Next
            If bFound Then
            Else
                cboLp3.Items.Add(obj)
                cboLp3.Refresh()
            End If

            bFound = False
            For Each objItem As SimpleLpItems In cboLp4.Items
                lp = objItem
                If (lp.LoopNumber = obj.LoopNumber) Then bFound = True : Exit For
            Next
            If bFound Then
            Else
                cboLp4.Items.Add(obj)
                cboLp4.Refresh()
            End If

            bFound = False
            For Each objItem As SimpleLpItems In cboLp5.Items
                lp = objItem
                If (lp.LoopNumber = obj.LoopNumber) Then bFound = True : Exit For
            Next
            If bFound Then
            Else
                cboLp5.Items.Add(obj)
                cboLp5.Refresh()
            End If
        Catch excApp As System.Exception
            ' If a later combo fails, the earlier combos keep their additions; the error is
            ' reported here and not rethrown, so the calling handler carries on.
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-AddItem")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
	''' <summary>
	''' Picker for row 1. Order matters: the old loop in iLp1 goes back into the lists and is passed
	''' to ChangeCascFrom before iLp1 is overwritten, because both steps read the old value.
	''' Example: row 1 holds loop 7 and loop 3 is picked, so bCascDirty(0) becomes True, loop 7's
	''' AllCasc entries return to all combos, RemoveItem gets the loop 3 item with row 1,
	''' ChangeCascFrom runs for 7 with -1, and iLp1 becomes 3.
	''' </summary>
	Private Sub cboLp1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLp1.SelectedIndexChanged
        Try
            Dim SelectedIndex As Integer = 0
            Dim lp As SimpleLpItems
            ' With Option Strict Off the item is cast implicitly; a SelectedIndex of -1 makes
            ' Items(-1) throw, which ends in the Catch with iLp1 unchanged.
            lp = cboLp1.Items(cboLp1.SelectedIndex)
            ' Picking the loop already held skips the list changes and the dirty flag, but
            ' ChangeCascFrom and the value refresh below still run.
            If lp.LoopNumber <> iLp1 Then
                bCascDirty(0) = True
                ' Scans AllCasc over indexes 0 to MINOUT for every entry holding the old loop
                ' number; when the old value is MAXSET, AddItem ignores whatever matches.
                For SelectedIndex = 0 To MINOUT
                    If AllCasc(SelectedIndex).LoopNumber = iLp1 Then
                        ' A new SimpleLpItems that carries only the number and name is built, so
                        ' the lists never hold the AllCasc element itself.
                        Dim newLp As New SimpleLpItems
                        newLp.LoopNumber = AllCasc(SelectedIndex).LoopNumber
                        newLp.LoopName = AllCasc(SelectedIndex).LoopName
                        AddItem(newLp, 0)
                    End If
                Next SelectedIndex
                ' RemoveItem receives the newly chosen item together with row number 1.
                RemoveItem(lp, 1)
            End If

            ' Skipped when the row had no loop; otherwise ChangeCascFrom is called for the loop
            ' that is leaving this row, on WrkgUnit with -1.
            If iLp1 <> MAXSET Then Call ChangeCascFrom(WrkgUnit, iLp1, -1)
            iLp1 = lp.LoopNumber
            ' Presets are considered only when ComboInitFlag is False and the new number lies from
            ' 0 up to below MAXSET; any other case goes straight to FillRow.
            If ComboInitFlag = False And (iLp1 >= 0) And (iLp1 < MAXSET) Then
                '---- set initial values

                Dim iFromType, iLpType As Integer
                ' Both types come from goLoops for WrkgUnit: one for iLpFrom and one for the loop
                ' just picked for this row.
                iFromType = goLoops(WrkgUnit, iLpFrom).LoopType
                iLpType = goLoops(WrkgUnit, iLp1).LoopType
                ' The preset branch runs only when the iLpFrom loop is PID or cascade PID and the
                ' picked loop is MAN or AOUT; every other pairing reloads the row through FillRow.
                If (iFromType = LpTypes.lpPID Or iFromType = LpTypes.lpCascadePID) And (iLpType = LpTypes.lpMAN Or iLpType = LpTypes.lpAOUT) Then
                    'Changing from MAN/AOUT output to PID output
                    txtMaxOut1.Text = "100.0"
                    txtMinOut1.Text = "10.0"
                    txtMaxSet1.Text = "10.0"
                    ' Setting this text raises txtMinSet1_TextChanged when it differs, which
                    ' stores "0.0" into the matching AllCasc MinSet and calls FillRow(1) on its
                    ' own.
                    txtMinSet1.Text = "0.0"
                Else
                    FillRow(1)
                End If

            Else
                ' Reached during combo initialisation or when the new pick is MAXSET, so the row
                ' is redrawn without presets.
                FillRow(1)
            End If
        Catch excApp As System.Exception
            ' The caption names the handler so the message box shows which row's picker failed;
            ' the log entry goes to both targets only when EvLogger exists.
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cboLp1Select")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
	End Sub
    ''' <summary>
    ''' Row 5 form of the row 1 picker, bound to ilp5, bCascDirty(4), RemoveItem row 5 and the
    ''' txt...5 boxes.
    ''' </summary>
    Private Sub cboLp5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLp5.SelectedIndexChanged
        Try
            Dim SelectedIndex As Integer = 0
            Dim lp As SimpleLpItems
            lp = cboLp5.Items(cboLp5.SelectedIndex)
            If lp.LoopNumber <> ilp5 Then
                bCascDirty(4) = True
                For SelectedIndex = 0 To MINOUT
                    If AllCasc(SelectedIndex).LoopNumber = ilp5 Then
                        Dim newLp As New SimpleLpItems
                        newLp.LoopNumber = AllCasc(SelectedIndex).LoopNumber
                        newLp.LoopName = AllCasc(SelectedIndex).LoopName
                        AddItem(newLp, 0)
                    End If
                Next SelectedIndex
                RemoveItem(lp, 5)
            End If
            ' ChangeCascFrom reads the old ilp5, so this call must stay ahead of the assignment on
            ' the next line.
            If ilp5 <> MAXSET Then Call ChangeCascFrom(WrkgUnit, ilp5, -1)
            ilp5 = lp.LoopNumber
            If ComboInitFlag = False And (ilp5 >= 0) And (ilp5 < MAXSET) Then
                '---- set initial values

                Dim iFromType, iLpType As Integer
                iFromType = goLoops(WrkgUnit, iLpFrom).LoopType
                iLpType = goLoops(WrkgUnit, ilp5).LoopType
                ' Same test as row 1: a PID or cascade PID iLpFrom with a MAN or AOUT loop in row
                ' 5 takes the preset.
                If (iFromType = LpTypes.lpPID Or iFromType = LpTypes.lpCascadePID) And (iLpType = LpTypes.lpMAN Or iLpType = LpTypes.lpAOUT) Then
                    'Changing from MAN/AOUT output to PID output
                    txtMaxOut5.Text = "100.0"
                    txtMinOut5.Text = "10.0"
                    txtMaxSet5.Text = "10.0"
                    ' Writing txtMinSet5 raises its TextChanged handler when the value differs,
                    ' which updates AllCasc and calls FillRow(5).
                    txtMinSet5.Text = "0.0"
                Else
                    FillRow(5)
                End If
            Else
                FillRow(5)
            End If
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cboLp5Select")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
	''' <summary>
	''' Row 3 form of the picker, bound to ilp3, bCascDirty(2) and RemoveItem row 3.
	''' </summary>
	Private Sub cboLp3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLp3.SelectedIndexChanged
        Try
            Dim SelectedIndex As Integer = 0
            Dim lp As SimpleLpItems
            lp = cboLp3.Items(cboLp3.SelectedIndex)
            If lp.LoopNumber <> ilp3 Then
                bCascDirty(2) = True
                For SelectedIndex = 0 To MINOUT
                    If AllCasc(SelectedIndex).LoopNumber = ilp3 Then
                        Dim newLp As New SimpleLpItems
                        newLp.LoopNumber = AllCasc(SelectedIndex).LoopNumber
                        newLp.LoopName = AllCasc(SelectedIndex).LoopName
                        AddItem(newLp, 0)
                    End If
                Next SelectedIndex
                RemoveItem(lp, 3)
            End If
            ' Uses the old ilp3 before it is replaced on the next line.
            If ilp3 <> MAXSET Then Call ChangeCascFrom(WrkgUnit, ilp3, -1)
            ilp3 = lp.LoopNumber
            If ComboInitFlag = False And (ilp3 >= 0) And (ilp3 < MAXSET) Then
                '---- set initial values

                Dim iFromType, iLpType As Integer
                iFromType = goLoops(WrkgUnit, iLpFrom).LoopType
                iLpType = goLoops(WrkgUnit, ilp3).LoopType
                If (iFromType = LpTypes.lpPID Or iFromType = LpTypes.lpCascadePID) And (iLpType = LpTypes.lpMAN Or iLpType = LpTypes.lpAOUT) Then
                    'Changing from MAN/AOUT output to PID output
                    txtMaxOut3.Text = "100.0"
                    txtMinOut3.Text = "10.0"
                    txtMaxSet3.Text = "10.0"
                    ' Through txtMinSet3_TextChanged this preset also lands in AllCasc and
                    ' triggers FillRow(3).
                    txtMinSet3.Text = "0.0"
                Else
                    FillRow(3)
                End If
            Else
                FillRow(3)
            End If
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cboLp3Select")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
	End Sub
	''' <summary>
	''' Row 4 form of the picker, bound to ilp4, bCascDirty(3) and RemoveItem row 4.
	''' </summary>
	Private Sub cboLp4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLp4.SelectedIndexChanged
        Try
            Dim SelectedIndex As Integer = 0
            Dim lp As SimpleLpItems
            lp = cboLp4.Items(cboLp4.SelectedIndex)
            If lp.LoopNumber <> ilp4 Then
                bCascDirty(3) = True
                For SelectedIndex = 0 To MINOUT
                    If AllCasc(SelectedIndex).LoopNumber = ilp4 Then
                        Dim newLp As New SimpleLpItems
                        newLp.LoopNumber = AllCasc(SelectedIndex).LoopNumber
                        newLp.LoopName = AllCasc(SelectedIndex).LoopName
                        AddItem(newLp, 0)
                    End If
                Next SelectedIndex
                RemoveItem(lp, 4)
            End If
            ' Uses the old ilp4 before it is replaced on the next line.
            If ilp4 <> MAXSET Then Call ChangeCascFrom(WrkgUnit, ilp4, -1)
            ilp4 = lp.LoopNumber
            If ComboInitFlag = False And (ilp4 >= 0) And (ilp4 < MAXSET) Then
                '---- set initial values

                Dim iFromType, iLpType As Integer
                iFromType = goLoops(WrkgUnit, iLpFrom).LoopType
                iLpType = goLoops(WrkgUnit, ilp4).LoopType
                If (iFromType = LpTypes.lpPID Or iFromType = LpTypes.lpCascadePID) And (iLpType = LpTypes.lpMAN Or iLpType = LpTypes.lpAOUT) Then
                    'Changing from MAN/AOUT output to PID output
                    txtMaxOut4.Text = "100.0"
                    txtMinOut4.Text = "10.0"
                    txtMaxSet4.Text = "10.0"
                    ' Through txtMinSet4_TextChanged this preset also lands in AllCasc and
                    ' triggers FillRow(4).
                    txtMinSet4.Text = "0.0"
                Else
                    FillRow(4)
                End If
            Else
                FillRow(4)
            End If
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cboLp4Select")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
	End Sub
	''' <summary>
	''' Row 2 form of the picker, bound to ilp2, bCascDirty(1) and RemoveItem row 2.
	''' </summary>
	Private Sub cboLp2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLp2.SelectedIndexChanged
        Try
            Dim SelectedIndex As Integer = 0
            Dim lp As SimpleLpItems
            lp = cboLp2.Items(cboLp2.SelectedIndex)
            If lp.LoopNumber <> ilp2 Then
                bCascDirty(1) = True
                For SelectedIndex = 0 To MINOUT
                    If AllCasc(SelectedIndex).LoopNumber = ilp2 Then
                        Dim newLp As New SimpleLpItems
                        newLp.LoopNumber = AllCasc(SelectedIndex).LoopNumber
                        newLp.LoopName = AllCasc(SelectedIndex).LoopName
                        AddItem(newLp, 0)
                    End If
                Next SelectedIndex
                RemoveItem(lp, 2)
            End If
            ' Uses the old ilp2 before it is replaced on the next line.
            If ilp2 <> MAXSET Then Call ChangeCascFrom(WrkgUnit, ilp2, -1)
            ilp2 = lp.LoopNumber
            If ComboInitFlag = False And (ilp2 >= 0) And (ilp2 < MAXSET) Then
                '---- set initial values

                Dim iFromType, iLpType As Integer
                iFromType = goLoops(WrkgUnit, iLpFrom).LoopType
                iLpType = goLoops(WrkgUnit, ilp2).LoopType
                If (iFromType = LpTypes.lpPID Or iFromType = LpTypes.lpCascadePID) And (iLpType = LpTypes.lpMAN Or iLpType = LpTypes.lpAOUT) Then
                    'Changing from MAN/AOUT output to PID output
                    txtMaxOut2.Text = "100.0"
                    txtMinOut2.Text = "10.0"
                    txtMaxSet2.Text = "10.0"
                    ' Through txtMinSet2_TextChanged this preset also lands in AllCasc and
                    ' triggers FillRow(2).
                    txtMinSet2.Text = "0.0"
                Else
                    FillRow(2)
                End If

            Else
                FillRow(2)
            End If
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cboLp2Select")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
	End Sub
    ''' <summary>
    ''' Active button for row 1. Nothing happens and the row stays clean when no loop is set;
    ''' otherwise SetButton gets the button and iLp1, and the dirty flag is set only after it
    ''' returns, so an exception in SetButton leaves bCascDirty(0) unchanged.
    ''' </summary>
    Private Sub cmdActive1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActive1.Click
        Try
            If iLp1 = MAXSET Then Exit Sub
            SetButton(cmdActive1, iLp1)
            bCascDirty(0) = True
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdActive1")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
	''' <summary>
	''' Same pattern for row 2, using ilp2 and bCascDirty(1).
	''' </summary>
	Private Sub cmdActive2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActive2.Click
        Try
            If ilp2 = MAXSET Then Exit Sub
            SetButton(cmdActive2, ilp2)
            bCascDirty(1) = True
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdActive2")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
	End Sub
    ''' <summary>
    ''' Same pattern for row 3, using ilp3 and bCascDirty(2).
    ''' </summary>
    Private Sub cmdActive3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActive3.Click
        Try
            If ilp3 = MAXSET Then Exit Sub
            SetButton(cmdActive3, ilp3)
            bCascDirty(2) = True
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdActive3")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for row 4, using ilp4 and bCascDirty(3).
    ''' </summary>
    Private Sub cmdActive4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActive4.Click
        Try
            If ilp4 = MAXSET Then Exit Sub
            SetButton(cmdActive4, ilp4)
            bCascDirty(3) = True
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdActive4")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for row 5, using ilp5 and bCascDirty(4).
    ''' </summary>
    Private Sub cmdActive5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActive5.Click
        Try
            If ilp5 = MAXSET Then Exit Sub
            SetButton(cmdActive5, ilp5)
            bCascDirty(4) = True
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdActive5")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub

    Private Function GetMaxAllowedCascSP(ByVal LpNum As Integer) As Single
        Dim MaxAllowedSP As Single = 0.0
        Try
            Select Case goLoops(0, LpNum).InputModule
                Case 10

                Case 11
                    If goLoops(0, LpNum).InputDevice <> 0 Then
                    Else

                    End If

                Case 12
            End Select
        Catch excApp As System.Exception

        End Try

        Return MaxAllowedSP

    End Function


	''' <summary>
	''' Keeps AllCasc in step with the row 1 box: flags the row, writes the text into MinSet of the
	''' first AllCasc entry (index 0 to MINOUT) whose LoopNumber equals iLp1, then redraws the row.
	''' It also fires on code writes such as the preset from cboLp1_SelectedIndexChanged.
	''' </summary>
	Private Sub txtMinSet1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet1.TextChanged
        Try
            ' The flag is set before the lookup, so the row is marked dirty even when no AllCasc
            ' entry matches.
            bCascDirty(0) = True
            Dim SelectedIndex As Integer = 0
            For SelectedIndex = 0 To MINOUT
                If iLp1 = AllCasc(SelectedIndex).LoopNumber Then
                    ' With Option Strict Off the text is converted implicitly to MinSet's type; a
                    ' failed conversion skips FillRow and goes to the Catch.
                    AllCasc(SelectedIndex).MinSet = txtMinSet1.Text
                    ' Only the first entry with this loop number is updated, even if several share
                    ' it.
                    Exit For
                End If
            Next SelectedIndex
            ' Runs whether or not any entry matched.
            FillRow(1)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinSet1Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Hands the box to CallNumber with row 1 and MINSET; if CallNumber changes the text,
    ''' txtMinSet1_TextChanged runs as a result.
    ''' </summary>
    Private Sub txtMinSet1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet1.Click
        Try
            CallNumber(txtMinSet1, 1, MINSET)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdMinSet2Click")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Row 2 form of the sync, matching on ilp2 and flagging bCascDirty(1).
    ''' </summary>
    Private Sub txtMinSet2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet2.TextChanged
        Try
            bCascDirty(1) = True
            Dim SelectedIndex As Integer = 0
            For SelectedIndex = 0 To MINOUT
                If ilp2 = AllCasc(SelectedIndex).LoopNumber Then
                    ' The first AllCasc entry for ilp2 takes the text; none matching leaves
                    ' AllCasc untouched.
                    AllCasc(SelectedIndex).MinSet = txtMinSet2.Text
                    Exit For
                End If
            Next SelectedIndex
            FillRow(2)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinSet2Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Row 3 form of the sync, matching on ilp3 and flagging bCascDirty(2).
    ''' </summary>
    Private Sub txtMinSet3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet3.TextChanged
        Try
            bCascDirty(2) = True
            Dim SelectedIndex As Integer = 0
            For SelectedIndex = 0 To MINOUT
                If ilp3 = AllCasc(SelectedIndex).LoopNumber Then
                    AllCasc(SelectedIndex).MinSet = txtMinSet3.Text
                    Exit For
                End If
            Next SelectedIndex
            FillRow(3)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinSet3Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Row 4 form of the sync, matching on ilp4 and flagging bCascDirty(3).
    ''' </summary>
    Private Sub txtMinSet4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet4.TextChanged
        Try
            bCascDirty(3) = True
            Dim SelectedIndex As Integer = 0
            For SelectedIndex = 0 To MINOUT
                If ilp4 = AllCasc(SelectedIndex).LoopNumber Then
                    AllCasc(SelectedIndex).MinSet = txtMinSet4.Text
                    Exit For
                End If
            Next SelectedIndex
            FillRow(4)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinSet4Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Row 5 form of the sync, matching on ilp5 and flagging bCascDirty(4).
    ''' </summary>
    Private Sub txtMinSet5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet5.TextChanged
        Try
            bCascDirty(4) = True
            Dim SelectedIndex As Integer = 0
            For SelectedIndex = 0 To MINOUT
                If ilp5 = AllCasc(SelectedIndex).LoopNumber Then
                    AllCasc(SelectedIndex).MinSet = txtMinSet5.Text
                    Exit For
                End If
            Next SelectedIndex
            ' FillRow(5) runs after the AllCasc write, so the redrawn row sees the new MinSet.
            FillRow(5)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinSet5Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Hands the row 2 box to CallNumber with row 2 and MINSET.
    ''' </summary>
    Private Sub txtMinSet2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet2.Click
        Try
            CallNumber(txtMinSet2, 2, MINSET)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdMinSet2Click")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Hands the row 3 box to CallNumber with row 3 and MINSET.
    ''' </summary>
    Private Sub txtMinSet3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinSet3.Click
        Try
            CallNumber(txtMinSet3, 3, MINSET)
        Catch excApp As System.Exception
            MsgBox(excApp.Message & vbCrLf & vbCrLf & excApp.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdMinSet3Click")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.logERROR, clsQUAVOVEXEventLogger.LogTargets.logBOTH, excApp.Message & excApp.StackTrace)
            End If
        End Try
    End Sub
End Class
End Namespace
