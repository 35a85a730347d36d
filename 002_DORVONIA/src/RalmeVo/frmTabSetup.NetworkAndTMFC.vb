' Event handlers for a setup form tab that covers change tracking, hardware counters, the computer
' name, the gas flow controller (TMFC) type and serial numbers, and the network address display.
' Most edit handlers set the shared bChanged flag, which the form checks when it is hidden so it
' can ask whether to save. Activation clears that flag after refreshing the unit. TMFC settings
' are written both to UnitIni(0) and to hardware modules 10 to 13 of objController(0). Text fields
' open the frmkbd on-screen keyboard as a modal dialog instead of taking typed input.
Option Strict Off
Option Explicit On
Imports B310CTRL

Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Acts only when the form is hidden. MsgBox returns 6 for Yes, and only then are settings
    ''' saved and the flag cleared. On No the flag stays set, but the next Activated clears it
    ''' anyway.
    ''' </summary>
    Private Sub frmTabSetup_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then
            If bChanged Then
                Dim Result As Integer = MsgBox(RM.Rs("SVCHG"), MsgBoxStyle.YesNo, lblUnitType.Text)
                If Result = 6 Then
                    SaveSettings()
                    bChanged = False
                End If
            End If
            ' A wait form that is still open when the tab hides is closed and released so it
            ' cannot outlive the tab.
            If Not frmWait Is Nothing Then
                frmWait.Close()
                frmWait = Nothing
            End If

            ' The timer runs only while the tab is shown; Activated restarts it.
            Timer1.Stop()
            Timer1.Enabled = False
        End If
    End Sub

    Private Sub frmTabSetup_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Me.Refresh()
        ' bChanged is cleared after the refresh and unit update, so any change handlers fired
        ' while the controls are reloaded are not counted as user edits.
        ChangeUnitUpdate(miUnitNumber)

        Timer1.Enabled = True
        Timer1.Start()
        bChanged = False
    End Sub

    ''' <summary>
    ''' Resets the good and error counters on hardware module slots 0 to 13 of the first controller.
    ''' Empty slots, or a missing controller, are skipped.
    ''' </summary>
    Private Sub btnClrErrs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClrErrs.Click

        Dim i As Integer

        If Not objController(0) Is Nothing Then
            For i = 0 To 13
                If Not objController(0).HdwModules(i) Is Nothing Then
                    objController(0).HdwModules(i).GoodCount = 0
                    objController(0).HdwModules(i).ErrorCount = 0
                End If
            Next
        End If

    End Sub

    Private Sub btnSetCompName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetCompName.Click

        'Change the Computer Name

        Dim rc As Boolean
        ' An empty name is ignored without any message.
        If Not (txtCompName.Text = "") Then
            ' The kernel32 call can't run off Windows; it then counts as failed.
            Try
                rc = SetComputerName(txtCompName.Text)
            Catch ex As Exception
                rc = False
            End Try
            ' Only a successful rename leads to the commit and restart below; a failed rename
            ' returns silently.
            If rc Then
                MsgBox("The Master Station name has been changed." &
                        "  The system will restart to complete the change.",
                        MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "QUAVOVEX Process Control")

                Dim NewVol As String
                ' Device path for volume C:, converted into the 41-byte buffer that the write
                ' filter open call takes.
                NewVol = "\\.\C:"
                Dim bytVolABC(40) As Byte
                BuildUnicodeArray(NewVol, bytVolABC)

                ' Get a file handle for the specified path/volume
                Dim hANY As Integer

                ' Make sure to check the return value to ensure that the handle
                ' was obtained.
                hANY = EwfMgrOpenProtected(bytVolABC)

                ' -1 is the invalid handle value. In that case the sub returns without committing
                ' or rebooting, and the control bus is left running.
                If hANY = -1 Then
                    ' Leaving here skips the commit, the reboot and the shutdown of the control
                    ' bus.
                    MsgBox("EwfMgrOpenProtected failed - make sure volume exists.")
                    Exit Sub
                Else
                    ' Bus communication is paused and the bus object disposed before the commit
                    ' and reboot, so no I/O is in progress while the volume is committed.
                    If Not objControlBus Is Nothing Then
                        objControlBus.PauseBusCommThread = True
                        objControlBus.Dispose()
                    End If
                    ' A failed commit is reported, but the code still goes on to close the handle
                    ' and reboot.
                    If EwfMgrCommit(hANY) Then
                    Else
                        MsgBox("EWF Commit Failed.")
                    End If
                End If

                ' Call EwfMgrClose(), passing in the file handle
                rc = EwfMgrClose(hANY)
                ' Waits one second after closing the write filter handle before asking for the
                ' reboot.
                System.Threading.Thread.Sleep(1000)
                RebootComputer()

                ' Both forms are closed and the End that follows stops the process at once,
                ' whether or not the reboot has begun.
                Me.Close()
                MainForm.Close()
                End
            End If
        End If


    End Sub

    ''' <summary>
    ''' Gas mix mode is 5 with the O2/N2 box checked and 1 otherwise. The dirty flag for this box is
    ''' set by its separate Click handler.
    ''' </summary>
    Private Sub chkO2N2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkO2N2.CheckedChanged
        If chkO2N2.Checked Then
            GasMixMd = 5
        Else
            GasMixMd = 1
        End If
    End Sub

    ''' <summary>
    ''' Owner-draws the NewHardware list, with each item stored as "unit|text". For "3|Analog In",
    ''' InStr gives 2, so the unit is "3" and only "Analog In" is drawn. With no "|" (InStr returns
    ''' 0) or a leading "|" (InStr returns 1), the whole string is drawn.
    ''' </summary>
    Private Sub NewHardware_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles NewHardware.DrawItem

        Dim sUnitNum As String
        Dim sItemText As String

        Dim index As Integer

        Dim itemBounds As Rectangle

        Dim backgroundBrush As Brush

        Dim foregroundBrush As Brush

        'check to see there are items that need to be drawn
        If e.Index < 0 Then Exit Sub
        ' The font and both brushes are created on every draw call and disposed at the end of it.
        Dim myFont As Font = New Font("Arial", 12, FontStyle.Bold)

        'You'll need to specify foreground and background brushes
        'if you want to retain the xp visual styles
        If NewHardware.GetSelected(e.Index) Then
            foregroundBrush = New SolidBrush(Color.White)
            backgroundBrush = New SolidBrush(Color.Blue)
        Else
            foregroundBrush = New SolidBrush(Color.Black)
            backgroundBrush = New SolidBrush(Color.Gainsboro)
        End If

        ' Draw the background and focus rectangle for the item. Each item uses the same area 
        'of the background.
        itemBounds = sender.GetItemRectangle(e.Index)
        ' The rectangle is fetched from the sender by a late-bound call, which Option Strict Off
        ' permits.
        e.Graphics.FillRectangle(backgroundBrush, itemBounds)

        ' Draw the current item text based on the current Font and the foreground brush.
        ' The foreground brush changes based on if the item is selected.
        ' Draw each string relative to the last.

        If e.Index < NewHardware.Items.Count Then
            sItemText = NewHardware.Items(e.Index)
            index = InStr(sItemText, "|")

            If index > 1 Then
                sUnitNum = Strings.Left(sItemText, index - 1)
                sItemText = Strings.Right(sItemText, Len(sItemText) - index)
            End If

            e.Graphics.DrawString(sItemText, myFont, foregroundBrush, itemBounds.Left + 2, itemBounds.Top)
        End If
        myFont.Dispose()
        foregroundBrush.Dispose()
        backgroundBrush.Dispose()

    End Sub

    ''' <summary>
    ''' With Burkert selected, the bus is flagged to run an expanded TMFC scan and the code waits
    ''' for it. With Brooks selected, the serial-number panel is shown instead.
    ''' </summary>
    Private Sub cmdTMFCScan_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTMFCScan.Click

        If optBurk.Checked = True Then
            If Not objControlBus Is Nothing Then
                objControlBus.ExpandedTMFCScanFlag = True
                objControlBus.ScanFlag = True
                WaitForScan()
            End If
        ElseIf optBrooks.Checked = True Then
            grpBrooks.Visible = True
            grpBrooks.BringToFront()

            ' All four status pictures are reset to the off image before the panel is used.
            picTMFC1.Image = picTMFCOff.Image
            picTMFC2.Image = picTMFCOff.Image
            picTMFC3.Image = picTMFCOff.Image
            picTMFC4.Image = picTMFCOff.Image
            ' In Brooks mode the TMFCCalGain slots hold serial numbers. Boxes 1 to 4 map to slots
            ' 1, 2, 4 and 0, the same mapping the txtTMFCSN click handlers write back to.
            txtTMFCSN1.Text = UnitIni(0).TMFCCalGain(1)
            txtTMFCSN2.Text = UnitIni(0).TMFCCalGain(2)
            txtTMFCSN3.Text = UnitIni(0).TMFCCalGain(4)
            txtTMFCSN4.Text = UnitIni(0).TMFCCalGain(0)
        End If

    End Sub

    Private Sub chkScale_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkScale.Click
        bChanged = True
    End Sub

    Private Sub chkOvlMix_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkOvlMix.Click
        bChanged = True
    End Sub

    Private Sub chkOvlTMFC_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkOvlTMFC.Click
        bChanged = True
    End Sub

    Private Sub chkO2N2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkO2N2.Click
        bChanged = True
    End Sub

    Private Sub cmbFlow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFlow.Click
        ' Opens the list on a single click, so a touch screen does not need the arrow.
        cmbFlow.DroppedDown = True
    End Sub

    Private Sub cmbFlow_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFlow.SelectedIndexChanged

        ' Index 0 selects range 20 and index 1 selects range 1. The flag is set only when the
        ' value actually changes, so picking the current range again does not mark the form as
        ' changed.
        If cmbFlow.SelectedIndex = 0 And TMFCRange <> 20 Then
            TMFCRange = 20
            bChanged = True
        ElseIf cmbFlow.SelectedIndex = 1 And TMFCRange <> 1 Then
            TMFCRange = 1
            bChanged = True
        End If

    End Sub

    ''' <summary>
    ''' Runs a WMI query for adapters with IP enabled and returns an array of IP address, default
    ''' gateway and subnet mask. Each entry is the first element of its property array.
    ''' </summary>
    Private Function GetMgmtTCPIPInfo() As String()
        Dim moSearcher As System.Management.ManagementObjectSearcher = Nothing
        Dim moCollection As System.Management.ManagementObjectCollection = Nothing
        Try
            Dim info(2) As String
            Dim moItem As System.Management.ManagementObject
            Dim sValues() As String
            moSearcher = New System.Management.ManagementObjectSearcher(
"root\CIMV2", "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = True")
            moCollection = moSearcher.Get()
            For Each moItem In moCollection
                ' A property with no value leaves its entry as Nothing. Callers replace such
                ' entries with placeholder text.
                If moItem("IPAddress") Is Nothing Then
                    info(0) = moItem("IPAddress")
                Else
                    sValues = CType(moItem("IPAddress"), String())
                    info(0) = sValues(0)
                End If

                If moItem("DefaultIPGateway") Is Nothing Then
                    info(1) = moItem("DefaultIPGateway")
                Else
                    sValues = CType(moItem("DefaultIPGateway"), String())
                    info(1) = sValues(0)
                End If

                If moItem("IPSubnet") Is Nothing Then
                    info(2) = moItem("IPSubnet")
                Else
                    sValues = CType(moItem("IPSubnet"), String())
                    info(2) = sValues(0)
                End If

                ' Returns from inside the loop, so only the first adapter listed is reported. The
                ' Finally block still disposes the searcher and the collection.
                Return info
            Next

        Catch err As System.Management.ManagementException
            MessageBox.Show("An error occurred while querying for WMI data: " & err.Message)
        Finally
            If Not moCollection Is Nothing Then moCollection.Dispose()
            If Not moSearcher Is Nothing Then moSearcher.Dispose()
        End Try
        ' Reached when no adapter matches or WMI raised a ManagementException.
        Return Nothing
    End Function


    Private Sub RefreshIPAddr()

        Try

            Dim sIPInfo As String()
            sIPInfo = GetMgmtTCPIPInfo()
            ' A Nothing result becomes three empty entries, so each field falls back to its
            ' placeholder.
            If sIPInfo Is Nothing Then sIPInfo = New String(2) {}

            If Not sIPInfo(0) Is Nothing Then
                txtIP.Text = sIPInfo(0)
            Else
                txtIP.Text = "000.000.000.000"
            End If

            If Not sIPInfo(1) Is Nothing Then
                txtDG.Text = sIPInfo(1)
            Else
                txtDG.Text = "000.000.000.000"
            End If

            If Not sIPInfo(2) Is Nothing Then
                txtSN.Text = sIPInfo(2)
            Else
                ' The subnet placeholder is all 255s, while the IP and gateway placeholders are
                ' all zeros.
                txtSN.Text = "255.255.255.255"
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Opens frmkbd modally, passing it this text box and its current value under an "IP Address"
    ''' caption. Any error is shown with its stack trace and written to the log file when a logger
    ''' exists.
    ''' </summary>
    Private Sub txtIP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtIP.Click
        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtIP)
            NewKeybrd.SetExistingValue("IP Address", txtIP.Text)
            NewKeybrd.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace,
             MsgBoxStyle.Critical, "ERROR:txtIP-Keybd")
            If Not EvLogger Is Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Logfile,
                                    ex.Message & ex.StackTrace)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Same keyboard pattern as the IP field, for the default gateway.
    ''' </summary>
    Private Sub txtDG_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDG.Click
        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtDG)
            NewKeybrd.SetExistingValue("Default Gateway", txtDG.Text)
            NewKeybrd.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace,
             MsgBoxStyle.Critical, "ERROR:txtDG-Keybd")
            If Not EvLogger Is Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Logfile,
                                    ex.Message & ex.StackTrace)

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Same keyboard pattern as the IP field, for the subnet mask.
    ''' </summary>
    Private Sub txtSN_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSN.Click
        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtSN)
            NewKeybrd.SetExistingValue("Subnet Mask", txtSN.Text)
            NewKeybrd.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & ex.StackTrace,
             MsgBoxStyle.Critical, "ERROR:txtSN-Keybd")
            If Not EvLogger Is Nothing Then _
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.Logfile,
                                    ex.Message & ex.StackTrace)

        Finally
        End Try

    End Sub

    Private Sub chkOptoLog_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkOptoLog.CheckedChanged

        ' The flag follows the checkbox. A new pH logger is created each time the box is checked,
        ' and unchecking only clears the flag.
        bOptoLogOn = chkOptoLog.Checked

        If bOptoLogOn Then
            'Begin OptoLog
            gobjPHLogger = New clsOptopHLogger
        End If

    End Sub

    ''' <summary>
    ''' Choosing Burkert resets TMFCCalGain slots 0 to 4 to 1, replacing any Brooks serial numbers
    ''' stored there. It also marks modules 10 to 13 as Burkert, which requires objController(0) and
    ''' those four modules to exist.
    ''' </summary>
    Private Sub optBurk_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBurk.CheckedChanged

        Dim i As Integer

        If optBurk.Checked Then
            bChanged = True
            UnitIni(0).TMFCType = "Burkert"

            For i = 0 To 4
                UnitIni(0).TMFCCalGain(i) = 1
            Next

            For i = 10 To 13
                objController(0).HdwModules(i).TMFCType = "Burkert"
            Next
            ' Switching between the two option buttons fires both handlers, and each one sets the
            ' button caption.
            cmdTMFCScan.Text = "Scan TMFCs"
        Else
            cmdTMFCScan.Text = "SetupTMFCs"
        End If

    End Sub

    ''' <summary>
    ''' Choosing Brooks leaves the TMFCCalGain slots as they are, because in this mode they hold the
    ''' serial numbers entered in the panel.
    ''' </summary>
    Private Sub optBrooks_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optBrooks.CheckedChanged
        Dim i As Integer

        If optBrooks.Checked Then
            UnitIni(0).TMFCType = "Brooks"
            For i = 10 To 13
                objController(0).HdwModules(i).TMFCType = "Brooks"
            Next
            cmdTMFCScan.Text = "Setup TMFCs"
            bChanged = True
        Else
            cmdTMFCScan.Text = "Scan TMFCs"
        End If

    End Sub

    Private Sub btnTMFCDone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnTMFCDone.Click
        ' Only hides the panel. The serial numbers have already been saved by each box's click
        ' handler.
        grpBrooks.Visible = False
    End Sub

    ''' <summary>
    ''' After the keyboard closes without Cancel, the box text is copied into slot 1 and the form is
    ''' marked changed. If cancelled, nothing is recorded. Exceptions are discarded without a
    ''' message.
    ''' </summary>
    Private Sub txtTMFCSN1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTMFCSN1.Click

        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtTMFCSN1)
            NewKeybrd.SetExistingValue(("Gas 1 TMFC Serial Number"), txtTMFCSN1.Text)
            NewKeybrd.ShowDialog()
            If NewKeybrd.Cancel = False Then
                UnitIni(0).TMFCCalGain(1) = txtTMFCSN1.Text
                bChanged = True
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Gas 2/3 serial number, stored in slot 2.
    ''' </summary>
    Private Sub txtTMFCSN2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTMFCSN2.Click

        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtTMFCSN2)
            NewKeybrd.SetExistingValue(("Gas 2/3 TMFC Serial Number"), txtTMFCSN2.Text)
            NewKeybrd.ShowDialog()
            If NewKeybrd.Cancel = False Then
                UnitIni(0).TMFCCalGain(2) = txtTMFCSN2.Text
                bChanged = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gas 4 serial number, stored in slot 4 rather than slot 3.
    ''' </summary>
    Private Sub txtTMFCSN3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTMFCSN3.Click

        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtTMFCSN3)
            NewKeybrd.SetExistingValue(("Gas 4 TMFC Serial Number"), txtTMFCSN3.Text)
            NewKeybrd.ShowDialog()
            If NewKeybrd.Cancel = False Then
                UnitIni(0).TMFCCalGain(4) = txtTMFCSN3.Text
                bChanged = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Overlay serial number, stored in slot 0.
    ''' </summary>
    Private Sub txtTMFCSN4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTMFCSN4.Click

        Try
            Dim NewKeybrd As New frmkbd
            NewKeybrd.Visible = False
            NewKeybrd.SetMasterCtl(txtTMFCSN4)
            NewKeybrd.SetExistingValue(("Overlay TMFC Serial Number"), txtTMFCSN4.Text)
            NewKeybrd.ShowDialog()
            If NewKeybrd.Cancel = False Then
                UnitIni(0).TMFCCalGain(0) = txtTMFCSN4.Text
                bChanged = True
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnChgIp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnChgIp.Click

    End Sub
End Class
End Namespace
