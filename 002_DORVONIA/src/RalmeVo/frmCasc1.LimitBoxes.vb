Imports B310CTRL

Namespace RalmeVo
Partial Public Class frmCasc1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Click handlers only open number entry for their box. The record is updated later by the
    ''' matching TextChanged handler, and only if the text actually changes.
    ''' </summary>
    Private Sub txtMinSet4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinSet4.Click
        ' CallNumber gets the box itself, not its current text, so the call can reach the control
        ' that later raises this box's TextChanged. Any exception it raises ends in the Catch
        ' below rather than closing the form.
        Try
            ' Arguments are the target box, the 1-based row number and the field code.
            CallNumber(txtMinSet4, 4, MINSET)
        Catch ex As Exception
            ' MsgBox is modal, so the handler waits until the operator closes the message. The
            ' exception is not rethrown, so the form stays open after any failure.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdMinSet4Click")
            ' Logging is skipped when no logger exists, and the message box still shows.
            If Not EvLogger Is Nothing Then
                ' The logged text joins message and stack trace with no separator. The message box
                ' above puts a blank line between them.
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 5 counterpart of txtMinSet4_Click: same error path, row number 5 and field code MINSET.
    ''' </summary>
    Private Sub txtMinSet5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinSet5.Click
        ' The click does no other work, so only failures raised inside CallNumber reach this
        ' Catch.
        Try
            CallNumber(txtMinSet5, 5, MINSET)
        Catch ex As Exception
            ' Each handler has its own caption, so a reported message shows which box and which
            ' event failed even though the text and trace are generic.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-cmdMinSet5Click")
            ' EvLogger is read only when a failure occurs, so a logger assigned after the form
            ' opened is still used by later failures.
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' TextChanged handlers copy an edited value into the loop record shown on that row. WinForms
    ''' raises TextChanged only when the text differs, so re-entering the same value leaves the
    ''' row's changed flag and record untouched.
    ''' </summary>
    Private Sub txtMinOut1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut1.TextChanged
        ' WinForms raises TextChanged for any change to the text, whether typed, pasted or set by
        ' code. Loading a different value into the box therefore also marks row 1 as changed.
        Try
            ' The flag is set before the lookup. It stays set even when no record matches or the
            ' scan throws.
            bCascDirty(0) = True
            ' i is the record index. Starting at 0 makes the scan begin at the first element of
            ' AllCasc.
            Dim i As Integer = 0
            ' Scans indices 0 through 31 and stops at the first record whose LoopNumber equals the
            ' row's loop number. With no match, no record is changed but the row is still redrawn.
            ' If the array is shorter than the scan reaches, the index exception goes to the Catch
            ' below.
            Do
                ' The match is on the loop number shown on row 1, not on the row position, so
                ' records need not sit in row order. Example: iLp1 = 12 with LoopNumber 4, 12, 12
                ' at indices 0 to 2 misses at 0, matches at 1 and leaves record 2 alone.
                If iLp1 = AllCasc(i).LoopNumber Then
                    ' The box text is stored as is, with no trimming or range check here. An empty
                    ' box stores an empty string, and any conversion error on this assignment goes
                    ' to the Catch.
                    AllCasc(i).MinOut = txtMinOut1.Text
                    Exit Do
                Else
                End If
                ' The increment comes before the Until test, so the body always runs at least once
                ' and index 0 is always read. With no match, the last index read is MINOUT.
                i = i + 1
            Loop Until i > MINOUT
            ' Redraws row 1 after the record update, so it reflects the value just stored.
            FillRow(1)
        Catch ex As Exception
            ' The flag was set before the failure, so bCascDirty(0) stays True even though the
            ' record may still hold its old value.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut1Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 1, field code MINOUT. The value reaches the record through txtMinOut1_TextChanged.
    ''' </summary>
    Private Sub txtMinOut1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut1.Click
        Try
            ' MINOUT has two roles in this file. Here it is the field code passed to CallNumber,
            ' while in the TextChanged scans it is the last index checked.
            CallNumber(txtMinOut1, 1, MINOUT)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut1Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as txtMinOut1_TextChanged for row 2: flag index 1, loop number ilp2.
    ''' </summary>
    Private Sub txtMinOut2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut2.TextChanged
        Try
            ' Row 2 uses flag index 1.
            bCascDirty(1) = True
            ' Each handler declares its own i, so one handler's scan position never affects
            ' another's.
            Dim i As Integer = 0
            Do
                ' ilp2 is compared independently of iLp1. If two rows show the same loop number,
                ' both rows update the same first matching record.
                If ilp2 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MinOut = txtMinOut2.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' Rows are numbered from 1 and flags from 0, so FillRow(2) goes with bCascDirty(1).
            FillRow(2)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut2Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Passes row 2, the same 1-based row that txtMinOut2_TextChanged redraws with FillRow(2).
    ''' </summary>
    Private Sub txtMinOut2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut2.Click
        Try
            CallNumber(txtMinOut2, 2, MINOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut2Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 3 MinOut: flag index 2, loop number ilp3, FillRow(3).
    ''' </summary>
    Private Sub txtMinOut3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut3.TextChanged
        ' The text can change from any source, so the flag records that the text changed, not that
        ' an operator edited it.
        Try
            bCascDirty(2) = True
            Dim i As Integer = 0
            Do
                ' Example: ilp3 = 7 with LoopNumber values 3, 9, 7 at indices 0 to 2 gives two
                ' misses, then a match at i = 2, the store and Exit Do.
                If ilp3 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MinOut = txtMinOut3.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' Only row 3 is passed to FillRow. Other rows that show the same loop are not asked to
            ' redraw here.
            FillRow(3)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut3Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 3 MinOut click. The caption ends in Clk, which tells it apart from the Chg caption of
    ''' the same box's TextChanged handler.
    ''' </summary>
    Private Sub txtMinOut3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut3.Click
        Try
            CallNumber(txtMinOut3, 3, MINOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut3Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 4 MinOut: flag index 3, loop number ilp4, FillRow(4).
    ''' </summary>
    Private Sub txtMinOut4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut4.TextChanged
        ' One Try covers the flag, the scan and the redraw, so an error in any step skips every
        ' step after it.
        Try
            bCascDirty(3) = True
            Dim i As Integer = 0
            Do
                ' Only LoopNumber is compared. No other field of the record plays a part in
                ' choosing which record receives the text.
                If ilp4 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MinOut = txtMinOut4.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' FillRow(4) is inside the Try, so an error while redrawing is reported under this
            ' handler's caption.
            FillRow(4)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut4Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Passes row 4 and MINOUT, the same row and field that txtMinOut4_TextChanged stores for loop
    ''' ilp4.
    ''' </summary>
    Private Sub txtMinOut4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut4.Click
        Try
            CallNumber(txtMinOut4, 4, MINOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut4Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 5 MinOut: flag index 4, loop number ilp5, FillRow(5).
    ''' </summary>
    Private Sub txtMinOut5_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut5.TextChanged
        ' Index 4 is the highest flag index used in this file, so bCascDirty needs at least five
        ' elements for these handlers to run.
        Try
            bCascDirty(4) = True
            Dim i As Integer = 0
            Do
                ' Only records at indices 0 through MINOUT can receive the value. A matching
                ' record past that index is not reached.
                If ilp5 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MinOut = txtMinOut5.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' The redraw targets row 5, the same row whose flag was set above.
            FillRow(5)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut5Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 5 MinOut click, the last row of the MinOut column.
    ''' </summary>
    Private Sub txtMinOut5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinOut5.Click
        Try
            CallNumber(txtMinOut5, 5, MINOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMinOut5Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' MaxSet edits follow the MinOut pattern. The scan limit is still MINOUT (index 31), not the
    ''' MAXSET code.
    ''' </summary>
    Private Sub txtMaxSet1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet1.TextChanged
        Try
            ' Every field on row 1 shares flag index 0, so the flag shows that the row changed,
            ' not which field changed.
            bCascDirty(0) = True
            ' The scan restarts at index 0 on every change. Typing a value digit by digit repeats
            ' the full search once per keystroke.
            Dim i As Integer = 0
            Do
                If iLp1 = AllCasc(i).LoopNumber Then
                    ' Only MaxSet is written, so MinOut and MaxOut on the same record keep their
                    ' values.
                    AllCasc(i).MaxSet = txtMaxSet1.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' The row 1 MinOut and MaxOut handlers also call FillRow(1), so an edit to any of the
            ' three fields leads to the same redraw.
            FillRow(1)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet1Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Field code MAXSET tells CallNumber this box holds the maximum setpoint for row 1.
    ''' </summary>
    Private Sub txtMaxSet1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet1.Click
        ' Errors from CallNumber are shown and logged here and are not passed on to WinForms.
        Try
            CallNumber(txtMaxSet1, 1, MAXSET)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet1Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 MaxSet: flag index 1, loop number ilp2.
    ''' </summary>
    Private Sub txtMaxSet2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet2.TextChanged
        ' Row 2 MaxSet shares flag index 1 with the row 2 MinOut and MaxOut handlers.
        Try
            bCascDirty(1) = True
            Dim i As Integer = 0
            Do
                If ilp2 = AllCasc(i).LoopNumber Then
                    ' Same copy as the row 2 MinOut handler, but into MaxSet of the first record
                    ' whose LoopNumber equals ilp2.
                    AllCasc(i).MaxSet = txtMaxSet2.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            FillRow(2)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet2Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 MaxSet click: CallNumber gets row 2 and MAXSET.
    ''' </summary>
    Private Sub txtMaxSet2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet2.Click
        Try
            CallNumber(txtMaxSet2, 2, MAXSET)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet2Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 3 MaxSet: flag index 2, loop number ilp3.
    ''' </summary>
    Private Sub txtMaxSet3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet3.TextChanged
        ' bCascDirty(2) is set first, so row 3 is marked even if AllCasc has no record for ilp3.
        Try
            bCascDirty(2) = True
            Dim i As Integer = 0
            Do
                If ilp3 = AllCasc(i).LoopNumber Then
                    ' Example: ilp3 = 5 and AllCasc(0).LoopNumber = 5 stores the text in record 0
                    ' on the first pass, and index 1 is never read.
                    AllCasc(i).MaxSet = txtMaxSet3.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            FillRow(3)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet3Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 3 MaxSet click: CallNumber gets row 3 and MAXSET.
    ''' </summary>
    Private Sub txtMaxSet3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet3.Click
        Try
            CallNumber(txtMaxSet3, 3, MAXSET)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet3Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 4 MaxSet: flag index 3, loop number ilp4.
    ''' </summary>
    Private Sub txtMaxSet4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet4.TextChanged
        ' If AllCasc is Nothing, the first index read throws after the flag is already set, and
        ' the Catch reports it.
        Try
            bCascDirty(3) = True
            Dim i As Integer = 0
            Do
                If ilp4 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MaxSet = txtMaxSet4.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            FillRow(4)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet4Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The modal message box holds this handler until it is closed, and then the Click event
    ''' returns normally.
    ''' </summary>
    Private Sub txtMaxSet4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet4.Click
        Try
            CallNumber(txtMaxSet4, 4, MAXSET)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet4Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 5 MaxSet: flag index 4, loop number ilp5.
    ''' </summary>
    Private Sub txtMaxSet5_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet5.TextChanged
        ' Row 5 MaxSet follows the same scan, writing MaxSet for loop ilp5 and marking flag index
        ' 4.
        Try
            bCascDirty(4) = True
            Dim i As Integer = 0
            Do
                If ilp5 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MaxSet = txtMaxSet5.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            FillRow(5)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxSet5Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Row 5 MaxSet click: CallNumber gets row 5 and MAXSET.
    ''' </summary>
    Private Sub txtMaxSet5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxSet5.Click
        Try
            CallNumber(txtMaxSet5, 5, MAXSET)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut5Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' MaxOut edits follow the same pattern. The first record with a matching LoopNumber gets the
    ''' text. A later duplicate LoopNumber is never reached.
    ''' </summary>
    Private Sub txtMaxOut1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut1.TextChanged
        ' Row 1 MaxOut is the third handler in this file to set flag index 0, after the row 1
        ' MinOut and MaxSet handlers.
        Try
            bCascDirty(0) = True
            Dim i As Integer = 0
            Do
                ' Example: records 0 and 3 both have LoopNumber equal to iLp1 = 8, so only record
                ' 0's MaxOut changes.
                If iLp1 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MaxOut = txtMaxOut1.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' Row 1 is redrawn after the MaxOut store, or after a scan that found no match.
            FillRow(1)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut1Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Field code MAXOUT, row 1.
    ''' </summary>
    Private Sub txtMaxOut1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut1.Click
        ' CallNumber gets row 1 and MAXOUT. The value reaches the record later through
        ' txtMaxOut1_TextChanged.
        Try
            CallNumber(txtMaxOut1, 1, MAXOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut1Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 MaxOut: flag index 1, loop number ilp2.
    ''' </summary>
    Private Sub txtMaxOut2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut2.TextChanged
        ' Row 2 MaxOut uses the same steps with flag index 1, the record chosen by ilp2 and
        ' FillRow(2).
        Try
            bCascDirty(1) = True
            Dim i As Integer = 0
            Do
                If ilp2 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MaxOut = txtMaxOut2.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            FillRow(2)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut2Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 2 MaxOut click: CallNumber gets row 2 and MAXOUT.
    ''' </summary>
    Private Sub txtMaxOut2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut2.Click
        Try
            CallNumber(txtMaxOut2, 2, MAXOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut2Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 3 MaxOut: flag index 2, loop number ilp3.
    ''' </summary>
    Private Sub txtMaxOut3_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut3.TextChanged
        ' Row 3 MaxOut uses flag index 2, the record chosen by ilp3 and FillRow(3).
        Try
            bCascDirty(2) = True
            Dim i As Integer = 0
            Do
                If ilp3 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MaxOut = txtMaxOut3.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            FillRow(3)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut3Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 3 MaxOut click: CallNumber gets row 3 and MAXOUT.
    ''' </summary>
    Private Sub txtMaxOut3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut3.Click
        Try
            CallNumber(txtMaxOut3, 3, MAXOUT)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut3Clk")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Row 4 MaxOut: flag index 3, loop number ilp4.
    ''' </summary>
    Private Sub txtMaxOut4_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxOut4.TextChanged
        ' Row 4 MaxOut uses flag index 3 and the record chosen by ilp4. It is the last handler in
        ' this file.
        Try
            bCascDirty(3) = True
            Dim i As Integer = 0
            Do
                ' The scan stops at the first record for ilp4, or after index MINOUT when none
                ' matches.
                If ilp4 = AllCasc(i).LoopNumber Then
                    AllCasc(i).MaxOut = txtMaxOut4.Text
                    Exit Do
                Else
                End If
                i = i + 1
            Loop Until i > MINOUT
            ' Row 4 is redrawn whether or not a record received the new MaxOut.
            FillRow(4)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Cascade-TextMaxOut4Chg")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, clsQUAVOVEXEventLogger.LogTargets.All, ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

End Class
End Namespace
