Imports System.IO
Imports CGDispCTRL

Namespace RalmeVo
    Partial Public Class frmTabSetup
        Inherits System.Windows.Forms.Form


        ''' <summary>
        ''' Owner-draws each row of Unit4Modules. Row 0 is a header with fixed column titles. Every
        ''' other row is a string of fields, each ended by a pipe character. The fields are drawn as
        ''' columns at x offsets 2, 122, 182 and 242 from the row's left edge.
        ''' </summary>
        Private Sub Unit4Modules_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Unit4Modules.DrawItem
            Dim sText As String
            Dim sTemp As String
            Dim nLoc As Integer
            Dim f2 As Font
            Dim br As Brush
            Dim bg As Brush
            Dim r As Rectangle
            ' The font and both brushes are created on every draw call and disposed at the end of
            ' the method, so each repaint of a row allocates and releases its own GDI objects.
            f2 = New Font("Arial", 9, FontStyle.Bold)

            ' A selected row is drawn white on blue and an unselected row black on gainsboro. This
            ' includes the header row, although the MouseDown handler deselects row 0 whenever it
            ' is clicked.
            If Unit4Modules.GetSelected(e.Index) Then
                br = New SolidBrush(Color.White)
                bg = New SolidBrush(Color.Blue)
            Else
                br = New SolidBrush(Color.Black)
                bg = New SolidBrush(Color.Gainsboro)
            End If

            ' sender is used late-bound here, so this handler relies on being wired only to a
            ' ListBox, which provides GetItemRectangle.
            r = sender.GetItemRectangle(e.Index)
            e.Graphics.FillRectangle(bg, r)
            If e.Index = 0 Then
                e.Graphics.DrawString("Module", f2, br, r.Left + 2, r.Top)
                e.Graphics.DrawString("Status", f2, br, r.Left + 122, r.Top)
                e.Graphics.DrawString("Good", f2, br, r.Left + 182, r.Top)
                e.Graphics.DrawString("Errors", f2, br, r.Left + 232, r.Top)
            Else
                ' Only rows that exist in Items are parsed, so a draw request for an index past
                ' the end paints just the background.
                If e.Index < Unit4Modules.Items.Count Then
                    sText = Unit4Modules.Items.Item(e.Index)
                    ' Chr(124) is the pipe separator. For example, with "Pump A|OK|12|0|", nLoc is
                    ' 7, "Pump A" is drawn and sText becomes "OK|12|0|". The next steps draw "OK",
                    ' then "12", then "0". A field is drawn only when a pipe follows it, so text
                    ' after the last pipe is never shown.
                    nLoc = InStr(sText, Chr(124))

                    ' nLoc > 1 skips an empty field. A pipe at position 1 leaves sText unchanged,
                    ' so each later step also finds nLoc = 1 and nothing more is drawn on that
                    ' row.
                    If nLoc > 1 Then
                        sTemp = Strings.Left(sText, nLoc - 1)
                        e.Graphics.DrawString(sTemp, f2, br, r.Left + 2, r.Top)
                        sText = Strings.Right(sText, Len(sText) - nLoc)
                    End If

                    nLoc = InStr(sText, Chr(124))
                    If nLoc > 1 Then
                        sTemp = Strings.Left(sText, nLoc - 1)
                        e.Graphics.DrawString(sTemp, f2, br, r.Left + 122, r.Top)
                        sText = Strings.Right(sText, Len(sText) - nLoc)
                    End If

                    nLoc = InStr(sText, Chr(124))
                    If nLoc > 1 Then
                        sTemp = Strings.Left(sText, nLoc - 1)
                        e.Graphics.DrawString(sTemp, f2, br, r.Left + 182, r.Top)
                        sText = Strings.Right(sText, Len(sText) - nLoc)
                    End If

                    nLoc = InStr(sText, Chr(124))
                    If nLoc > 1 Then
                        sTemp = Strings.Left(sText, nLoc - 1)
                        e.Graphics.DrawString(sTemp, f2, br, r.Left + 242, r.Top)
                    End If
                End If
            End If
            ' Releases the per-call font and brushes created at the top of the handler.
            f2.Dispose()
            br.Dispose()
            bg.Dispose()

        End Sub

        ''' <summary>
        ''' Any click on NewHardware selects every item in it, so this list always acts as
        ''' all-or-nothing.
        ''' </summary>
        Private Sub NewHardware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewHardware.Click
            Dim i As Integer
            If NewHardware.Items.Count > 0 Then
                For i = 0 To NewHardware.Items.Count - 1
                    NewHardware.SetSelected(i, True)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Clicking the ports list clears every NewHardware selection, so the two lists are not
        ''' both left with a selection.
        ''' </summary>
        Private Sub lstSSPorts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSSPorts.Click
            Dim i As Integer
            If NewHardware.Items.Count > 0 Then
                For i = 0 To NewHardware.Items.Count - 1
                    NewHardware.SetSelected(i, False)
                Next i
            End If

        End Sub

        Private Sub lstSSPorts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSSPorts.SelectedIndexChanged

        End Sub

        ''' <summary>
        ''' Switches the panel to backup mode. The update group is hidden and its button disabled.
        ''' Recipes is forced on, which chkRecipes_CheckedChanged also enforces.
        ''' </summary>
        Private Sub cmdBkup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBkup.Click
            grpBackup.Visible = True
            grpUpdate.Visible = False
            chkRecipes.Checked = True
            cmdUpdate.Enabled = False
        End Sub

        ''' <summary>
        ''' Checking "all" checks Config, and chkConfig_CheckedChanged then checks Recipes, so the
        ''' selection cascades down. Unchecking "all" changes nothing here.
        ''' </summary>
        Private Sub chkBkupAll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBkupAll.CheckStateChanged
            If chkBkupAll.Checked = True Then
                chkConfig.Checked = True
            End If
        End Sub

        ''' <summary>
        ''' Returns the index of the first item whose first four characters are "SSpH", or -1 when
        ''' there is none or the list is empty. The MouseDown handlers use this row as one of the
        ''' boundaries of the group they toggle.
        ''' </summary>
        Private Function GetSSpHItem(ByVal LB As ListBox) As Integer
            Dim i As Integer

            GetSSpHItem = -1
            If LB.Items.Count > 0 Then
                For i = 0 To LB.Items.Count - 1
                    If Strings.Left(LB.Items.Item(i), 4) = "SSpH" Then
                        GetSSpHItem = i
                        Exit Function
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Same scan as GetSSpHItem but for the "SSDO" prefix. It returns the first match or -1.
        ''' </summary>
        Private Function GetSSDOItem(ByVal LB As ListBox) As Integer
            Dim i As Integer

            GetSSDOItem = -1
            If LB.Items.Count > 0 Then
                For i = 0 To LB.Items.Count - 1
                    If Strings.Left(LB.Items.Item(i), 4) = "SSDO" Then
                        GetSSDOItem = i
                        Exit Function
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Deselects every item and then sets SelectedIndex to -1, which also clears the
        ''' single-selection marker. An empty list is left untouched.
        ''' </summary>
        Private Sub UnSelectAll(ByVal LB As ListBox)
            Dim i As Integer
            If LB.Items.Count > 0 Then
                For i = 0 To LB.Items.Count - 1
                    Call LB.SetSelected(i, False)
                Next i
                LB.SelectedIndex = -1
            End If

        End Sub


        ''' <summary>
        ''' IndexFromPoint gives -1 when the click is not on an item. Clicking header row 0 removes
        ''' its selection. Unit1 has no group toggling, unlike the other unit lists.
        ''' </summary>
        Private Sub Unit1Modules_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Unit1Modules.MouseDown
            'Check if clicked on item in listbox
            Dim Item As Integer = Unit1Modules.IndexFromPoint(e.X, e.Y)
            If Item = 0 Then
                Unit1Modules.SetSelected(0, False)
            End If

            ' Clearing the other three unit lists keeps the selection confined to the unit list
            ' that was clicked last.
            Call UnSelectAll(Unit2Modules)
            Call UnSelectAll(Unit3Modules)
            Call UnSelectAll(Unit4Modules)

        End Sub

        Private Sub Unit2Modules_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Unit2Modules.MouseDown

            ' IndexFromPoint returns -1 when the point is below the last item or on no item.
            Dim Item As Integer = Unit2Modules.IndexFromPoint(e.X, e.Y)
            Dim bSelect As Boolean
            If Item = 0 Then
                Unit2Modules.SetSelected(0, False)
            Else
                ' Only the SSpH and SSDO marker rows themselves are excluded from toggling. A
                ' click on any other row, including rows after a marker, starts the group copy.
                If Item <> GetSSpHItem(Unit2Modules) And Item <> GetSSDOItem(Unit2Modules) Then
                    ' Needed when both markers exist: a -1 index would otherwise pass the test
                    ' above and drive the loop.
                    If Item <> -1 Then
                        ' The clicked row's current selection state is read, then copied to every
                        ' row from 1 up to the first SSpH or SSDO row. For example, with items
                        ' header, A, B, SSpH, C and SSpH at 3, rows 1 and 2 are set and row 3
                        ' stops the loop. When neither marker exists, both lookups give -1 and the
                        ' loop runs to the end of the list.
                        bSelect = Unit2Modules.GetSelected(Item)
                        Item = 1

                        ' Both marker lookups rescan the whole list on each pass, and the loop
                        ' stops at whichever marker it reaches first.
                        While Item <> GetSSpHItem(Unit2Modules) And Item <> GetSSDOItem(Unit2Modules) And Item < Unit2Modules.Items.Count
                            Unit2Modules.SetSelected(Item, bSelect)
                            Item = Item + 1
                        End While
                    End If
                End If

            End If

            ' Keeps the selection confined to Unit2 by clearing the other three unit lists.
            Call UnSelectAll(Unit1Modules)
            Call UnSelectAll(Unit3Modules)
            Call UnSelectAll(Unit4Modules)

        End Sub

        ''' <summary>
        ''' Same rules as Unit2Modules_MouseDown: row 0 is deselected, and a click on any non-marker
        ''' row copies that row's selection state to rows 1 up to the first SSpH or SSDO row.
        ''' </summary>
        Private Sub Unit3Modules_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Unit3Modules.MouseDown

            Dim Item As Integer = Unit3Modules.IndexFromPoint(e.X, e.Y)
            Dim bSelect As Boolean
            If Item = 0 Then
                Unit3Modules.SetSelected(0, False)
            Else
                If Item <> GetSSpHItem(Unit3Modules) And Item <> GetSSDOItem(Unit3Modules) Then
                    If Item <> -1 Then
                        bSelect = Unit3Modules.GetSelected(Item)
                        Item = 1

                        While Item <> GetSSpHItem(Unit3Modules) And Item <> GetSSDOItem(Unit3Modules) And Item < Unit3Modules.Items.Count
                            Unit3Modules.SetSelected(Item, bSelect)
                            Item = Item + 1
                        End While
                    End If
                End If
            End If

            ' Keeps the selection confined to Unit3 by clearing the other unit lists.
            Call UnSelectAll(Unit1Modules)
            Call UnSelectAll(Unit2Modules)
            Call UnSelectAll(Unit4Modules)

        End Sub

        ''' <summary>
        ''' Same rules as Unit2Modules_MouseDown, applied to the list that DrawItem renders as
        ''' columns.
        ''' </summary>
        Private Sub Unit4Modules_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Unit4Modules.MouseDown

            Dim Item As Integer = Unit4Modules.IndexFromPoint(e.X, e.Y)
            Dim bSelect As Boolean
            If Item = 0 Then
                Unit4Modules.SetSelected(0, False)
            Else
                If Item <> GetSSpHItem(Unit4Modules) And Item <> GetSSDOItem(Unit4Modules) Then
                    If Item <> -1 Then
                        bSelect = Unit4Modules.GetSelected(Item)
                        Item = 1

                        While Item <> GetSSpHItem(Unit4Modules) And Item <> GetSSDOItem(Unit4Modules) And Item < Unit4Modules.Items.Count
                            Unit4Modules.SetSelected(Item, bSelect)
                            Item = Item + 1
                        End While
                    End If
                End If
            End If

            ' Keeps the selection confined to Unit4 by clearing the other unit lists.
            Call UnSelectAll(Unit1Modules)
            Call UnSelectAll(Unit2Modules)
            Call UnSelectAll(Unit3Modules)

        End Sub

        ''' <summary>
        ''' Opens the number-entry dialog bound to txtCharSp with limits 10 to 10000. The dialog
        ''' writes its result straight into the text box. ShowDialog blocks until it closes, so the
        ''' checks below see the final text.
        ''' </summary>
        Private Sub txtCharSp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCharSp.Click
            Try
                Dim frmInNumber As New frmInNumber
                frmInNumber.Visible = False
                Call frmInNumber.SetMasterCtl(Me.txtCharSp)
                Call frmInNumber.SetUnitLoop(miUnitNumber, -1)
                Call frmInNumber.SetExistingValue("SS Probe Char Space (mSec)", Me.txtCharSp.Text)
                Call frmInNumber.SetLimits(10, 10000)
                Call frmInNumber.ShowDialog()
                frmInNumber.Dispose()
                ' The result is re-checked after the dialog. Non-numeric text becomes 300, values
                ' above 10000 become 10000 and values below 10 become 10. Anything else is
                ' normalised through CInt, so "0450" becomes "450".
                If IsNumeric(Me.txtCharSp.Text) = False Then
                    Me.txtCharSp.Text = "300"
                ElseIf CInt(Me.txtCharSp.Text) > 10000 Then
                    Me.txtCharSp.Text = "10000"
                ElseIf CInt(Me.txtCharSp.Text) < 10 Then
                    Me.txtCharSp.Text = "10"
                Else
                    Me.txtCharSp.Text = CStr(CInt(Me.txtCharSp.Text))
                End If
            Catch ex As Exception
            Finally
            End Try

        End Sub

        Private Sub txtCharSp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCharSp.TextChanged

        End Sub

        Private Sub cmbMode_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMode.DropDown

        End Sub

        ''' <summary>
        ''' The branch is chosen by the button caption. Only the exact text "Exit Maint. Mode" takes
        ''' the exit path, and any other caption attempts to enter maintenance mode.
        ''' </summary>
        Private Sub cmdMaint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMaint.Click
            ' This routine handles the Maintenance Mode definitions.
            ' As of March, 2012 a special license key is required for
            ' engineering access to go into maint mode.
            If cmdMaint.Text = "Exit Maint. Mode" Then
                ' Exiting resets the mode state, the countdown and the controller's maintenance
                ' flag before hiding the maintenance-only controls.
                MaintModeState = 0
                MaintModeTimer = 0
                objController(0).MaintenanceMode = False
                ' I clear EngMaintMode flag so something else cant turn on withoutLic key.
                ' as of 3/29/2012
                EngMaintMode = False
                cmdExit.Visible = False
                cmdSvDef.Visible = False
                cmdVol.Visible = False
                Button1.Visible = False
                btnStatus.Visible = False
                Label24.Visible = False
                txtCharSp.Visible = False
                btnClrErrs.Visible = False
                lblErLog.Visible = False
                cmbLogFilter.Visible = False
                lblDLLRev.Visible = False
                cmdSet1X.Visible = False
                cmdReset1X.Visible = False
                ' Unit1Modules is narrowed back to 280, and entering maintenance mode widens it to
                ' 354.
                Unit1Modules.Width = 280
                cmdTMFCScan.Visible = False
                chkOptoLog.Visible = False
                ' The opto log is unchecked as well as hidden, so logging does not continue after
                ' leaving maintenance mode.
                chkOptoLog.Checked = False

                SetNormalMode()

                ' Only when CleanStartFlag is 0 are these check boxes put back to their normal
                ' enabled states. Otherwise they keep whatever SetNormalMode and earlier code
                ' left.
                If CleanStartFlag = 0 Then
                    chkOvlMix.Enabled = False
                    chkOvlTMFC.Enabled = False
                    chkScale.Enabled = True
                    chkO2N2.Enabled = False
                End If

            Else
                ' The engineering key is tested before the ordinary key. Both tests read the same
                ' file path, so a file that passes the engineering pattern enters with
                ' EngMaintMode True. The ordinary key is tried only if that fails.
                If EngKeyPresent() Then
                    EngMaintMode = True
                    ' 300 seconds is 5 minutes
                    MaintModeTimer = 300
                    ' Both key paths set the same controller flag and controls. They differ only
                    ' in EngMaintMode.
                    objController(0).MaintenanceMode = True
                    cmdExit.Visible = True
                    cmdVol.Visible = True

                    Button1.Visible = True
                    btnClrErrs.Visible = True
                    chkOvlMix.Enabled = False
                    chkOvlTMFC.Enabled = False

                    chkScale.Enabled = True
                    lblDLLRev.Visible = True
                    chkO2N2.Enabled = True
                    cmdSet1X.Visible = True
                    cmdReset1X.Visible = True
                    Unit1Modules.Width = 354
                    cmdTMFCScan.Visible = True
                    chkOptoLog.Visible = True
                Else
                    ' Accepted key file: MaintKeyPresent stores its path in MaintKeyFile, as
                    ' EngKeyPresent did before this check.
                    If MaintKeyPresent() Then
                        EngMaintMode = False
                        ' 300 seconds is 5 minutes
                        MaintModeTimer = 300
                        objController(0).MaintenanceMode = True
                        cmdExit.Visible = True
                        cmdVol.Visible = True

                        Button1.Visible = True
                        btnClrErrs.Visible = True
                        chkOvlMix.Enabled = False
                        chkOvlTMFC.Enabled = False
                        chkScale.Enabled = True
                        lblDLLRev.Visible = True
                        chkO2N2.Enabled = True
                        cmdSet1X.Visible = True
                        cmdReset1X.Visible = True
                        Unit1Modules.Width = 354
                        cmdTMFCScan.Visible = True
                        chkOptoLog.Visible = True

                    Else
                        ' With no valid key, no controls or controller flags change. Only
                        ' EngMaintMode is cleared and the user is told a key is needed.
                        EngMaintMode = False
                        MsgBox("A USB Maintenance key is required to activate this feature.", MsgBoxStyle.OkOnly, "QUAVOVEX Maintenance Mode")
                    End If
                End If
            End If

            ' Runs on every path, including a refused entry, so the log filter and the form
            ' repaint always reflect the current mode.
            RefreshLogFilter()
            Me.Refresh()

        End Sub
        ''' <summary>
        ''' Scans every logical drive and stops at the first acceptable key file. Only drives that
        ''' GetDriveType reports as 2 are checked, and C:, D: and A: are skipped. Returns True and
        ''' sets MaintKeyFile to the file's path. Otherwise it returns False with MaintKeyFile left
        ''' empty.
        ''' </summary>
        Private Function MaintKeyPresent() As Boolean
            ' This routine searches for the USB maint key.  You must have a special QUAVOVEX USB
            ' memory device with test binary info file in the folder \MaintFolder on the device
            ' FileSearch doesn't work on USB memory sticks (at least 1 gig used)
            ' Remember to detect if this thing is present, we make sure we skip over HD drives
            ' that are reported as removable media and we skip C:\ D:\ and A:\

            Try

                ' Try to open the special bit file on a USB drive (any one we can find)

                Dim FileTest As FileStream
                ' The buffer holds 513 bytes, but only the first 256 are read and tested.
                Dim LicBuf(512) As Byte
                Dim j As Integer
                Dim nLen As Integer
                ' Get a string array of names to drive letters
                Dim drives() As String

                ' re init the var to null for use over and over here.
                MaintKeyFile = ""

                ' Get the drive information
                drives = Directory.GetLogicalDrives()

                ' Each drive is handled independently. A missing file, an open failure or a
                ' pattern mismatch only moves the scan on to the next drive.
                For Each strDrive In drives

                    ' if not fixed then is maint key stick or other USB type device
                    ' skip Floppys and CD Drive
                    If GetDriveType(strDrive) = 2 Then
                        ' From the GetDriveType file in module 1, 2 is the type Removeable

                        ' Test for specific drives to skip
                        If strDrive = "C:\" = False And strDrive = "D:\" = False And strDrive = "A:\" = False Then

                            ' If this bit file can't be found on the drive or we get bad data in the file
                            ' then just skip over this one to a next removable physical drive to check

                            Try
                                ' FileMode.Open throws when the folder or file does not exist. The
                                ' inner Catch absorbs that and the loop continues.
                                FileTest = File.Open(strDrive & "MaintFolder\MaintKey.lic", FileMode.Open)

                                ' Requests up to 256 bytes from the start of the file.
                                nLen = FileTest.Read(LicBuf, 0, 256)
                                ' Each of the 256 bytes must equal 255 minus its index. For
                                ' example, byte 0 must be 255, byte 1 must be 254 and byte 255
                                ' must be 0. The first mismatch closes the file and abandons this
                                ' drive.
                                For j = 0 To 255
                                    'do the complement test 
                                    If LicBuf(j) <> 255 - j Then
                                        FileTest.Close()
                                        ' Jumps past the inner Try to the label at the end of this
                                        ' drive's checks, so the For Each moves on to the next
                                        ' drive.
                                        GoTo SkipFromError
                                    End If ' LicBuf
                                Next

                                ' If we get here the file is OK
                                FileTest.Close()
                                ' The path is recorded only after all 256 bytes match, so
                                ' MaintKeyFile is non-empty only on success.
                                MaintKeyFile = strDrive & "MaintFolder\MaintKey.lic"
                                MaintKeyPresent = True

                                Exit Function

                            Catch ex As Exception

                            End Try ' try trap and check file contents
' Target of the mismatch jump; falls through to the next drive.
SkipFromError:
                        End If ' end loop Check for last for Fix Drives

                    End If ' end of loop to check from removable Only

                    ' No Exit here as to continue to go through rest of list for possble
                Next strDrive
                ' We get here if the file binary is not there or bad on the usb drives
                MaintKeyPresent = False

            Catch ex As Exception

                ' Any failure outside the per-drive checks, such as enumerating the drives,
                ' reports no key.
                MaintKeyPresent = False
            Finally


            End Try


        End Function

        ''' <summary>
        ''' Same drive scan and file path as MaintKeyPresent, but with a different byte pattern. On
        ''' success it sets MaintKeyFile and returns True, and otherwise returns False with
        ''' MaintKeyFile empty.
        ''' </summary>
        Private Function EngKeyPresent() As Boolean
            ' This routine searches for the USB maint key.  You must have a special QUAVOVEX USB
            ' memory device with test binary info file in the folder \MaintFolder on the device
            ' FileSearch doesn't work on USB memory sticks (at least 1 gig used)
            ' Remember to detect if this thing is present, we make sure we skip over HD drives
            ' that are reported as removable media and we skip C:\ D:\ and A:\

            Try

                ' Try to open the special bit file on a USB drive (any one we can find)

                Dim FileTest As FileStream
                ' Only the first 256 of these 513 bytes are read and compared.
                Dim LicBuf(512) As Byte
                Dim j As Integer
                Dim nLen As Integer
                ' Get a string array of names to drive letters
                Dim drives() As String

                ' re init the var to null for use over and over here.
                MaintKeyFile = ""

                ' Get the drive information
                drives = Directory.GetLogicalDrives()

                For Each strDrive In drives

                    ' if not fixed then is maint key stick or other USB type device
                    ' skip Floppys and CD Drive
                    If GetDriveType(strDrive) = 2 Then
                        ' From the GetDriveType file in module 1, 2 is the type Removeable

                        ' Test for specific drives to skip
                        If strDrive = "C:\" = False And strDrive = "D:\" = False And strDrive = "A:\" = False Then

                            ' If this bit file can't be found on the drive or we get bad data in the file
                            ' then just skip over this one to a next removable physical drive to check

                            Try
                                FileTest = File.Open(strDrive & "MaintFolder\MaintKey.lic", FileMode.Open)

                                ' Requests up to 256 bytes from the start of the file.
                                nLen = FileTest.Read(LicBuf, 0, 256)
                                For j = 0 To 255
                                    ' Byte j must equal j Xor 85. For example, byte 0 must be 85,
                                    ' byte 1 must be 84 and byte 255 must be 170. At byte 0 this
                                    ' pattern needs 85 where MaintKeyPresent needs 255, so one
                                    ' file cannot pass both checks.
                                    If LicBuf(j) <> (j Xor 85) Then
                                        FileTest.Close()
                                        GoTo SkipFromError
                                    End If ' LicBuf
                                Next

                                ' If we get here the file is OK
                                FileTest.Close()
                                ' The path is recorded only after all 256 bytes match.
                                MaintKeyFile = strDrive & "MaintFolder\MaintKey.lic"
                                EngKeyPresent = True

                                Exit Function

                            Catch ex As Exception

                            End Try ' try trap and check file contents
' Target of the mismatch jump; the scan continues with the next drive.
SkipFromError:
                        End If ' end loop Check for last for Fix Drives

                    End If ' end of loop to check from removable Only

                    ' No Exit here as to continue to go through rest of list for possble
                Next strDrive
                ' We get here if the file binary is not there or bad on the usb drives
                EngKeyPresent = False

            Catch ex As Exception

                ' Any failure outside the per-drive checks reports no key.
                EngKeyPresent = False
            Finally


            End Try


        End Function

        Private Sub lblBios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblBios.Click

        End Sub

        ''' <summary>
        ''' Checking Config also checks Recipes. Unchecking Config unchecks "all", which keeps "all"
        ''' from staying checked without Config.
        ''' </summary>
        Private Sub chkConfig_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkConfig.CheckedChanged
            If chkConfig.Checked = True Then
                chkRecipes.Checked = True
            Else
                chkBkupAll.Checked = False
            End If

        End Sub

        Private Sub chkRecipes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRecipes.CheckedChanged
            ' Recipes is forced back on whenever it changes. Unchecking raises this event, which
            ' re-checks the box. That raises the event once more with no further change, so the
            ' box cannot stay unchecked.
            chkRecipes.Checked = True
        End Sub

        Private Sub cmdBkSav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBkSav.Click
            ' All backup work is done by BackupSelectedFiles using the current check box states.
            BackupSelectedFiles()
        End Sub

        ''' <summary>
        ''' Replaces the current MDI child with a new service form for this unit. The old form is
        ''' closed, disposed and cleared first, so CurrentForm only ever holds the form on screen.
        ''' </summary>
        Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
            Try

                If Not CurrentForm Is Nothing Then
                    CurrentForm.Close()
                    CurrentForm.Dispose()
                    CurrentForm = Nothing
                End If

                Dim frmService As New frmService
                frmService.MdiParent = MainForm
                ' Adding next to set to be invisible...
                frmService.Visible = False
                frmService.Unit = miUnitNumber
                CurrentForm = frmService
                frmService.Show()
                ' The main form's screen caption is updated through the resource lookup. The
                ' screen number 10 is recorded both globally and for this unit.
                MainForm.ChangeScreenDisp(RM.Rs("Service Screen"))
                CurrentScreen = 10
                gCurrentScreen(miUnitNumber) = 10
            Catch ex As Exception

                ' Any failure while switching screens is reported with the exception message and
                ' stack trace.
                MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AlarmMain-cmdCurrent")
            Finally

            End Try
        End Sub

        Private Sub frmTabSetup_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        End Sub



        ''' <summary>
        ''' Adds a user through the keyboard dialog in password mode. Cancel, an empty name or an
        ''' existing name abort before anything is stored. Exit Sub inside the Using block still
        ''' disposes the dialog.
        ''' </summary>
        Private Sub btnAddUsr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddUsr.Click
            Try
                Using sNewUser As New frmkbd
                    sNewUser.Visible = False
                    sNewUser.SetPW = True
                    sNewUser.ShowDialog()
                    If sNewUser.Cancel = True Then Exit Sub

                    If sNewUser.UserName = "" Then
                        MsgBox("Please enter a non-empty user name.", MsgBoxStyle.OkOnly, "QUAVOVEX Security System")
                        Exit Sub
                    End If

                    If Not gSecurityObj Is Nothing Then
                        Dim sUserInfo As clsUserInfo
                        ' GetUserByName returning an object means the name is taken, so the add is
                        ' refused.
                        sUserInfo = gSecurityObj.GetUserByName(sNewUser.UserName)
                        If Not sUserInfo Is Nothing Then
                            MsgBox("This user name already exists.", MsgBoxStyle.OkOnly, "QUAVOVEX Security System")
                            Exit Sub
                        End If

                        ' The list shows the name upper-cased, while AddUser receives the name as
                        ' typed.
                        lstOper.Items.Add(UCase$(sNewUser.UserName))
                        ' Selects the new entry and clears the other two lists' selections, so
                        ' Remove would act on this user.
                        lstOper.SelectedIndex = lstOper.Items.Count - 1
                        lstSupv.SelectedIndex = -1
                        lstAdmins.SelectedIndex = -1

                        ' Every new user starts at operator level. Promotion goes through the
                        ' transfer buttons.
                        gSecurityObj.AddUser(sNewUser.UserName, sNewUser.Password, clsUserInfo.gePermissionLevel.ePLOperator)
                    End If
                End Using

            Catch ex As Exception


            End Try
        End Sub

        Private Sub lstOper_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOper.LostFocus
        End Sub

        ''' <summary>
        ''' Promotes the selected operator to supervisor. The currently logged-on user cannot be
        ''' moved, and the name match ignores case.
        ''' </summary>
        Private Sub btnOtoS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOtoS.Click
            If gSecurityObj Is Nothing Then Exit Sub

            If lstOper.SelectedIndex >= 0 Then
                Dim nm As String
                nm = lstOper.SelectedItem
                If UCase$(gSecurityObj.CurrentUser.UserName) = UCase$(nm) Then
                    Call CantChangeMsg()
                    Exit Sub
                End If

                ' The on-screen lists are updated before the security object, and the moved name
                ' is left selected in its new list.
                lstOper.Items.Remove(nm)
                lstOper.SelectedIndex = -1
                lstSupv.Items.Add(nm)
                lstSupv.SelectedIndex = lstSupv.Items.Count - 1
                gSecurityObj.ChangePermissionLevel(nm, clsUserInfo.gePermissionLevel.ePLSupervisor)
            End If
        End Sub
        ''' <summary>
        ''' Shared refusal message for every attempt to move or remove the user who is logged on.
        ''' </summary>
        Private Sub CantChangeMsg()
            Dim mg As String
            mg = "Changing the attributes of the currently logged on user is not permitted."
            mg = mg & " Log Off and Log On as a different administrator."
            MsgBox(mg, MsgBoxStyle.OkOnly, "QUAVOVEX Security System")

        End Sub
        ''' <summary>
        ''' Promotes a supervisor to administrator. Levels move one step at a time, and there is no
        ''' direct operator-to-administrator move.
        ''' </summary>
        Private Sub btnStoA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStoA.Click
            If gSecurityObj Is Nothing Then Exit Sub

            If lstSupv.SelectedIndex >= 0 Then
                Dim nm As String
                nm = lstSupv.SelectedItem
                If UCase$(gSecurityObj.CurrentUser.UserName) = UCase$(nm) Then
                    Call CantChangeMsg()
                    Exit Sub
                End If

                lstSupv.Items.Remove(nm)
                lstSupv.SelectedIndex = -1
                lstAdmins.Items.Add(nm)
                lstAdmins.SelectedIndex = lstAdmins.Items.Count - 1
                gSecurityObj.ChangePermissionLevel(nm, clsUserInfo.gePermissionLevel.ePLAdministrator)
            End If
        End Sub

        ''' <summary>
        ''' Demotes a supervisor to operator, with the same logged-on-user guard as the other
        ''' transfers.
        ''' </summary>
        Private Sub btnStoO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStoO.Click
            If gSecurityObj Is Nothing Then Exit Sub

            If lstSupv.SelectedIndex >= 0 Then
                Dim nm As String
                nm = lstSupv.SelectedItem
                If UCase$(gSecurityObj.CurrentUser.UserName) = UCase$(nm) Then
                    Call CantChangeMsg()
                    Exit Sub
                End If

                lstSupv.Items.Remove(nm)
                lstSupv.SelectedIndex = -1
                lstOper.Items.Add(nm)
                lstOper.SelectedIndex = lstOper.Items.Count - 1
                gSecurityObj.ChangePermissionLevel(nm, clsUserInfo.gePermissionLevel.ePLOperator)
            End If
        End Sub

        ''' <summary>
        ''' Demotes an administrator to supervisor. The logged-on administrator cannot demote
        ''' themselves, so they must log on as another administrator.
        ''' </summary>
        Private Sub btnAtoS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAtoS.Click
            If gSecurityObj Is Nothing Then Exit Sub

            If lstAdmins.SelectedIndex >= 0 Then
                Dim nm As String
                nm = lstAdmins.SelectedItem
                If UCase$(gSecurityObj.CurrentUser.UserName) = UCase$(nm) Then
                    Call CantChangeMsg()
                    Exit Sub
                End If

                lstAdmins.Items.Remove(nm)
                lstAdmins.SelectedIndex = -1
                lstSupv.Items.Add(nm)
                lstSupv.SelectedIndex = lstSupv.Items.Count - 1
                gSecurityObj.ChangePermissionLevel(nm, clsUserInfo.gePermissionLevel.ePLSupervisor)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the user management page from the security object. When security is on, the
        ''' three lists are refilled by privilege level and the log-off choice is matched to
        ''' gLogOffTime. When it is off, the lists are emptied and the controls disabled.
        ''' </summary>
        Private Sub RefreshAdminPage()
            If gSecurityObj Is Nothing Then Exit Sub

            Dim sUser As clsUserInfo

            ' Setting Checked raises chkEnSec_CheckedChanged when the value differs. That writes
            ' the same value back to Enabled and calls this method again, so one refresh can
            ' re-enter once.
            chkEnSec.Checked = gSecurityObj.Enabled

            If chkEnSec.Checked Then
                lstOper.Enabled = True
                lstOper.Items.Clear()

                lstSupv.Enabled = True
                lstSupv.Items.Clear()

                lstAdmins.Enabled = True
                lstAdmins.Items.Clear()

                btnAddUsr.Enabled = True
                btnRmvUsr.Enabled = True

                ' Users with a level other than these three are not listed anywhere.
                For Each sUser In gSecurityObj.Users
                    If sUser.PrivilegeLevel = clsUserInfo.gePermissionLevel.ePLOperator Then
                        lstOper.Items.Add(sUser.UserName)
                    ElseIf sUser.PrivilegeLevel = clsUserInfo.gePermissionLevel.ePLSupervisor Then
                        lstSupv.Items.Add(sUser.UserName)
                    ElseIf sUser.PrivilegeLevel = clsUserInfo.gePermissionLevel.ePLAdministrator Then
                        lstAdmins.Items.Add(sUser.UserName)
                    End If
                Next

                Me.ComboBox1.Enabled = True

                ' gLogOffTime is in seconds. For example, 900 selects index 2 (15 minutes) and
                ' 14400 selects index 6 (4 hours). A value outside the seven choices leaves the
                ' combo selection unchanged.
                If gLogOffTime = 0 Then
                    ' Changing SelectedIndex raises ComboBox1_SelectedIndexChanged, which writes
                    ' the same seconds back and resets LogOffTimer to 0.
                    Me.ComboBox1.SelectedIndex = 0
                ElseIf gLogOffTime = 5 * 60 Then
                    Me.ComboBox1.SelectedIndex = 1
                ElseIf gLogOffTime = 15 * 60 Then
                    Me.ComboBox1.SelectedIndex = 2
                ElseIf gLogOffTime = 30 * 60 Then
                    Me.ComboBox1.SelectedIndex = 3
                ElseIf gLogOffTime = 60 * 60 Then
                    Me.ComboBox1.SelectedIndex = 4
                ElseIf gLogOffTime = 2 * 60 * 60 Then
                    Me.ComboBox1.SelectedIndex = 5
                ElseIf gLogOffTime = 4 * 60 * 60 Then
                    Me.ComboBox1.SelectedIndex = 6
                End If

            Else
                lstOper.Items.Clear()
                lstOper.Enabled = False

                lstSupv.Items.Clear()
                lstSupv.Enabled = False

                lstAdmins.Items.Clear()
                lstAdmins.Enabled = False

                btnAddUsr.Enabled = False
                btnRmvUsr.Enabled = False

                Me.ComboBox1.Enabled = False

            End If
        End Sub

        ''' <summary>
        ''' Pushes the check box state into the security object, then rebuilds the page from it.
        ''' Without a security object the box change has no effect.
        ''' </summary>
        Private Sub chkEnSec_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnSec.CheckedChanged
            If gSecurityObj Is Nothing Then Exit Sub
            gSecurityObj.Enabled = chkEnSec.Checked
            RefreshAdminPage()
        End Sub

        ''' <summary>
        ''' Clicking one user list clears the selection in the other two, so only one user is
        ''' selected across all three.
        ''' </summary>
        Private Sub lstAdmins_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAdmins.Click
            lstSupv.SelectedIndex = -1
            lstOper.SelectedIndex = -1
        End Sub

        Private Sub lstOper_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOper.Click
            lstAdmins.SelectedIndex = -1
            lstSupv.SelectedIndex = -1
        End Sub

        Private Sub lstSupv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSupv.Click
            lstAdmins.SelectedIndex = -1
            lstOper.SelectedIndex = -1
        End Sub

        ''' <summary>
        ''' Removes the one selected user. Lists are checked in the order administrators,
        ''' supervisors, operators, and the first list with a selection supplies the name.
        ''' </summary>
        Private Sub btnRmvUsr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRmvUsr.Click
            Dim sUserNm As String
            Dim nOKToRemove As Long

            sUserNm = ""
            If lstAdmins.SelectedIndex >= 0 Then
                sUserNm = lstAdmins.SelectedItem
            ElseIf lstSupv.SelectedIndex >= 0 Then
                sUserNm = lstSupv.SelectedItem
            ElseIf lstOper.SelectedIndex >= 0 Then
                sUserNm = lstOper.SelectedItem
            End If

            ' No selection in any list stops with a prompt.
            If sUserNm = "" Then
                MsgBox("Select a user from one of the lists before pressing Remove", MsgBoxStyle.OkOnly, "QUAVOVEX Security System")
                Exit Sub
            End If

            If Not gSecurityObj Is Nothing Then
                ' The logged-on user cannot remove themselves, and the name comparison ignores
                ' case.
                If UCase$(gSecurityObj.CurrentUser.UserName) = UCase$(sUserNm) Then
                    Call CantChangeMsg()
                    Exit Sub
                End If

                ' The MsgBox result is compared with MsgBoxResult.No, so only an explicit No
                ' cancels.
                nOKToRemove = MsgBox("Are you sure you want to remove user " & sUserNm & " from the security system?", MsgBoxStyle.YesNo, "QUAVOVEX Security System")
                If nOKToRemove = MsgBoxResult.No Then Exit Sub

                ' After removal the page is rebuilt from the security object rather than edited in
                ' place.
                gSecurityObj.RemoveUser(sUserNm)
                RefreshAdminPage()

            End If
        End Sub

        ''' <summary>
        ''' Maps the combo index to a log-off time in seconds. For example, index 3 gives 30 * 60 =
        ''' 1800. Index 0 stores 0, and no time is stored for an index outside 0 to 6.
        ''' </summary>
        Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

            Select Case Me.ComboBox1.SelectedIndex
                Case 0
                    gLogOffTime = 0
                Case 1
                    gLogOffTime = 5 * 60
                Case 2
                    gLogOffTime = 15 * 60
                Case 3
                    gLogOffTime = 30 * 60
                Case 4
                    gLogOffTime = 60 * 60
                Case 5
                    gLogOffTime = 2 * 60 * 60
                Case 6
                    gLogOffTime = 4 * 60 * 60
            End Select
            ' LogOffTimer is reset to 0 on every selection change, including one made by
            ' RefreshAdminPage.
            LogOffTimer = 0
        End Sub

        Private Sub btnStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStatus.Click
            ' The caption decides the action. "Show Status" shows the status display and flips the
            ' caption, and any other caption hides it.
            If btnStatus.Text = "Show Status" Then
                MainForm.ShowStatus()
                btnStatus.Text = "Hide Status"
            Else
                MainForm.HideStatus()
                btnStatus.Text = "Show Status"
            End If

        End Sub

    End Class

End Namespace
