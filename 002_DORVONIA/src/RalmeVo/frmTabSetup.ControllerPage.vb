' Refreshes and drives the controller setup page of the setup form. RefreshScreen rebuilds two
' lists. Unit1Modules holds the active modules on controller 0, and NewHardware holds the active
' modules on the control bus's NewHardware board, with the TMFC gas assignment choices added when
' a TMFC is among them. The smaller Refresh routines sync TMFC, gas-mix, overlay and cycle
' controls from the unit's ini values and hardware modules. The set and reset buttons parse the
' leading slot number out of the "slot|..." list rows, move modules between unit 0 and unit 8
' through ChangeUnitNumber, and raise the bus ScanFlag. They then call WaitForScan, which shows a
' progress form and sets ScanWait to 1. Form-level state such as bChanged, GasMixMd, NumTMFC and
' TempName is shared by these routines.
Imports System.Management
Imports B310CTRL

Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the whole page in one pass: the DLL and BIOS labels, the Unit1Modules list for
    ''' controller 0, the NewHardware list and TMFC assignment list, the clock fields and the
    ''' controls shown only in maintenance mode.
    ''' </summary>
    Private Sub RefreshScreen()
        Dim objControlBoard As clsB310Controller
        Dim objModule As clsB310HdwModule
        Dim sInfo As String
        Dim item As ManagementObject
        Dim col As ManagementObjectCollection
        Dim search As ManagementObjectSearcher
        Dim nPrevItem As Integer
        Dim mHdwHeader As String

        ' CalTanks and ErrTanks hold GoodCount and ErrorCount for module slots 0 to 14. A slot
        ' with no module stays at zero, so it adds nothing to the totals built below.
        Dim CalTanks(14) As Integer
        Dim ErrTanks(14) As Integer
        Dim TotCalTanks As Integer
        Dim TotErrTanks As Integer
        Dim I As Integer

        '****** Purpose: Refresh Values displayed on the Set Up Control Screen

        'Refresh Screen Values

        mHdwHeader = RM.Rs("HDR") 'Retrieve Default values

        lblSoftwareRev.Text = "Rev CGBLU50  02.02.0005"
        If Not objControlBus Is Nothing Then lblDLLRev.Text = objControlBus.Version

        sInfo = ""
        Try
            ' Queries WMI for Win32_Bios, and sInfo ends as the Caption of the last instance
            ' returned. Any failure is swallowed, so the BIOS label then shows an empty string.
            search = New ManagementObjectSearcher("Select * from Win32_Bios")
            col = search.Get
            For Each item In col
                sInfo = item("Caption")
            Next item
        Catch ex As Exception

        End Try
        lblBios.Text = sInfo

        objControlBoard = objController(0) 'Get the Control Board status
        ' The selection is captured before Items.Clear, because clearing the list resets
        ' SelectedIndex.
        nPrevItem = Unit1Modules.SelectedIndex

        With objControlBoard
            Unit1Modules.BeginUpdate()
            Unit1Modules.Items.Clear()
            ' The header row sits at index 0 of Unit1Modules, which is why cmdReset1X only acts
            ' when the selected index is 1 or more.
            Unit1Modules.Items.Add(mHdwHeader)

            If Not objControlBoard Is Nothing Then
                ' The first pass collects counts for all 15 slots, including slots 2 to 4, because
                ' the second pass folds those three slots into the row for slot 0.
                For i = 0 To 14 'Build the Controller Modules Listbox
                    objModule = objControlBoard.HdwModules(i)

                    If Not objModule Is Nothing Then
                        CalTanks(i) = objModule.GoodCount
                        ErrTanks(i) = objModule.ErrorCount
                    End If

                Next i

                For i = 0 To 14
                    ' Slots 2, 3 and 4 get no row of their own. Their counts are added into slot
                    ' 0's totals. For example, CalTanks 0 to 4 of 10, 0, 5, 6 and 7 give slot 0 a
                    ' good count of 10+5+6+7 = 28.
                    If i < 2 Or i > 4 Then 'dont show TMFC's
                        objModule = objControlBoard.HdwModules(i)

                        If Not objModule Is Nothing Then
                            If objModule.Active Then
                                If i = 0 Then
                                    TotCalTanks = CalTanks(0) + CalTanks(2) + CalTanks(3) + CalTanks(4)
                                    TotErrTanks = ErrTanks(0) + ErrTanks(2) + ErrTanks(3) + ErrTanks(4)
                                Else
                                    TotCalTanks = CalTanks(i)
                                    TotErrTanks = ErrTanks(i)
                                End If

                                ' Counted rows take the form "slot|name|Active|good count to six
                                ' digits|error count|". For example, slot 0 with totals of 28 and
                                ' 3 becomes "0|Main DO|Active|000028|3|".
                                If objModule.ModuleName = "Main ph/DO" Then
                                    sInfo = "Main DO" & "|"
                                    sInfo = CStr(i) & "|" & sInfo
                                    sInfo &= "Active" & "|"
                                    sInfo &= (Format(TotCalTanks, "000000")) & "|" & (TotErrTanks) & "|"

                                ElseIf Microsoft.VisualBasic.Left(objModule.ModuleName, 4) = "TMFC" Then
                                    ' Slots 10 to 13 map to the labels Gas1, Gas2/3, Gas4 and
                                    ' Ovly. Those labels are the text the TMFC assignment list
                                    ' later searches for to decide which gases are already taken.
                                    If i = 10 Then
                                        sInfo = "Gas1TMFC|"
                                    ElseIf i = 11 Then
                                        sInfo = "Gas2/3TMFC|"
                                    ElseIf i = 12 Then
                                        sInfo = "Gas4TMFC|"
                                    ElseIf i = 13 Then
                                        sInfo = "OvlyTMFC|"
                                    End If
                                    sInfo = CStr(i) & "|" & sInfo
                                    ' Mid(ModInfo, n) returns the text from character n onward,
                                    ' and Asc takes its first character code. The four fields are
                                    ' therefore the codes of characters 5 to 8 of ModInfo. ModInfo
                                    ' must be at least 8 characters long, because Asc of an empty
                                    ' string throws. TMFC rows carry no counts.
                                    sInfo &= " UC:" & Asc(Mid(objModule.ModInfo, 5))
                                    sInfo &= " DS:" & Asc(Mid(objModule.ModInfo, 6))
                                    sInfo &= " SW:" & Asc(Mid(objModule.ModInfo, 7))
                                    sInfo &= " HW:" & Asc(Mid(objModule.ModInfo, 8)) & "|"

                                Else
                                    sInfo = objModule.ModuleName & "|"
                                    sInfo = CStr(i) & "|" & sInfo
                                    sInfo &= "Active" & "|"
                                    sInfo &= (Format(TotCalTanks, "000000")) & "|" & (TotErrTanks) & "|"
                                End If
                                Unit1Modules.Items.Add(sInfo)
                            End If
                        End If
                    End If
                Next i
            End If
            ' The selection is restored by position, not by content, so after a rescan it can
            ' point at a different module, or at none when the list is now shorter.
            If nPrevItem < Unit1Modules.Items.Count Then Unit1Modules.SelectedIndex = nPrevItem
            ' Ends the BeginUpdate block, so the list is redrawn once instead of once per item
            ' added.
            Unit1Modules.EndUpdate()
        End With

        'Hide Stuff
        Unit2Modules.Visible = False 'hide unit selection
        Unit3Modules.Visible = False
        Unit4Modules.Visible = False
        cmdSet2X.Visible = False
        cmdSet3X.Visible = False
        cmdSet4X.Visible = False
        cmdReset2X.Visible = False
        cmdReset3X.Visible = False
        cmdReset4X.Visible = False
        Label3.Visible = False
        Label4.Visible = False
        Label5.Visible = False
        lstSSPorts.SelectedIndex = -1
        lstSSPorts.Visible = False
        Label19.Visible = False
        ' Only the unit 1 list and its buttons are used, so they are moved up into the space left
        ' by the hidden unit 2 to 4 controls.
        Unit1Modules.Top = 32
        Label6.Top = 40
        cmdSet1X.Top = 56
        cmdReset1X.Top = 92


        'Load Listboxes with existing hardware to be deleted.
        nPrevItem = lstTMFCAsgn.SelectedIndex

        ' NewHardware is rebuilt on every refresh. MultiSimple lets every item be selected at once
        ' below.
        NewHardware.Items.Clear()
        NewHardware.SelectionMode = SelectionMode.MultiSimple


        ' Records whether any TMFC was found, so the assignment label and list can be hidden after
        ' the loop when none was.
        Dim bTMFC As Boolean = False

        If Not objControlBus Is Nothing Then
            ' objControlBoard is reused to point at the bus's NewHardware board. The rows listed
            ' from it are the ones cmdSet1X moves from unit 8 into unit 0.
            objControlBoard = objControlBus.NewHardware

            'Load List of Available Modules
            For i = 0 To 14
                If i < 2 Or i > 4 Then 'dont include TMFC's
                    objModule = objControlBoard.HdwModules(i)

                    If Not objModule Is Nothing Then

                        If objModule.Active Then
                            If objModule.ModuleName = "Main ph/DO" Then
                                NewHardware.Items.Add(CStr(i) & "|Main DO")

                            ElseIf Microsoft.VisualBasic.Left(objModule.ModuleName, 4) = "TMFC" Then
                                'for TMFC use ID of 10 always, assign gases later based on qty installed

                                bTMFC = True
                                ' Every TMFC is listed under ID 10, whatever slot it sits in.
                                ' cmdSet1X maps ID 10 to slot 10, 11, 12 or 13 from the gas picked
                                ' in lstTMFCAsgn. If several TMFCs are active, one "10|TMFC" row
                                ' is added for each, and the assignment list is rebuilt each time.
                                NewHardware.Items.Add("10|TMFC")

                                lstTMFCAsgn.Items.Clear() 'Fill in TMFC assignement list box
                                lstTMFCAsgn.SelectedIndex = -1

                                ' bStop holds an InStr position, and each loop stops at the first
                                ' Unit1Modules row that contains the label. A gas whose label
                                ' already appears there is not offered again. For example, an
                                ' existing "10|Gas1TMFC|..." row leaves Gas1 out of the list.
                                Dim bStop As Integer = -1
                                For Each sTemp As String In Unit1Modules.Items
                                    bStop = InStr(sTemp, "Gas1")
                                    If bStop > 0 Then Exit For
                                Next
                                If bStop <= 0 Then lstTMFCAsgn.Items.Add("Gas1")

                                bStop = -1
                                For Each sTemp As String In Unit1Modules.Items
                                    bStop = InStr(sTemp, "Gas2/3")
                                    If bStop > 0 Then Exit For
                                Next
                                If bStop <= 0 Then lstTMFCAsgn.Items.Add("Gas2/3")

                                bStop = -1
                                For Each sTemp As String In Unit1Modules.Items
                                    bStop = InStr(sTemp, "Gas4")
                                    If bStop > 0 Then Exit For
                                Next
                                If bStop <= 0 Then lstTMFCAsgn.Items.Add("Gas4")

                                bStop = -1
                                For Each sTemp As String In Unit1Modules.Items
                                    bStop = InStr(sTemp, "Ovly")
                                    If bStop > 0 Then Exit For
                                Next
                                If bStop <= 0 Then lstTMFCAsgn.Items.Add("Ovly")

                                lstTMFCAsgn.Visible = True
                                lblTMFCAsgn.Visible = True

                                ' nPrevItem was read from lstTMFCAsgn before the list was cleared,
                                ' and it is restored by position only when it still fits.
                                If nPrevItem < lstTMFCAsgn.Items.Count Then lstTMFCAsgn.SelectedIndex = nPrevItem

                            Else
                                NewHardware.Items.Add(CStr(i) & "|" & objModule.ModuleName)
                            End If
                        End If
                    End If
                End If
            Next i
        End If

        If bTMFC = False Then
            lblTMFCAsgn.Visible = False
            lstTMFCAsgn.Visible = False
        End If

        ' Every new-hardware row is preselected. cmdSet1X walks NewHardware.Items in full, not
        ' SelectedItems.
        If NewHardware.Items.Count > 0 Then
            For i = 0 To NewHardware.Items.Count - 1
                NewHardware.SetSelected(i, True)
            Next
        End If


        ' The date and time fields are reloaded from Now only while no edit is in progress, so a
        ' user's edit is not overwritten. cmbMonth is indexed by month minus one, so March gives
        ' index 2. Hours are shown on a 24-hour clock with two digits.
        If TimeEditFlag = False Then 'Only update if not editing it
            Dim dDate As Date = New Date
            dDate = Now
            'Set Time Display
            cmbMonth.SelectedIndex = dDate.Month - 1
            txtDay.Text = dDate.Day
            txtYear.Text = dDate.Year

            Dim nHours As Integer

            nHours = dDate.Hour
            txtHours.Text = Format((nHours), "00")
            txtMins.Text = Format((dDate.Minute), "00")
            cmdSetTime.BackColor = Color.MediumBlue
            TimeEditFlag = False
        Else
            cmdSetTime.BackColor = Color.Red 'Setting Time not allowed if Cal Solenoid is open
        End If


        ' A positive MaintModeTimer shows the TMFC type options and the SCADA status label.
        ' Otherwise all four are hidden.
        If MaintModeTimer > 0 Then
            lblTMFCType.Visible = True
            optBrooks.Visible = True
            optBurk.Visible = True
            lblScadaActive.Visible = True
            If ScadaPortActive Then
                lblScadaActive.Text = "Active"
                lblScadaActive.BackColor = Color.Lime
            Else
                lblScadaActive.Text = "InActive"
                lblScadaActive.BackColor = Color.LightGray
            End If
        Else
            lblTMFCType.Visible = False
            optBrooks.Visible = False
            optBurk.Visible = False
            lblScadaActive.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Maps MainIni.Language to the combo order English 0, German 1, French 2, Spanish 3. Any other
    ''' or empty value falls back to index 0.
    ''' </summary>
    Private Sub SetLanguage()

        If MainIni.Language = "English" Then
            cmbLanguage.SelectedIndex = 0
        ElseIf MainIni.Language = "French" Then
            cmbLanguage.SelectedIndex = 2
        ElseIf MainIni.Language = "German" Then
            cmbLanguage.SelectedIndex = 1
        ElseIf MainIni.Language = "Spanish" Then
            cmbLanguage.SelectedIndex = 3
        Else
            cmbLanguage.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Syncs the TMFC type option, the per-slot TMFC pictures, the NumTMFC count, and the gas-mix
    ''' and O2/N2 checkboxes from the unit's ini values and hardware modules.
    ''' </summary>
    Private Sub RefreshTMFC()
        Dim mHdwModule As clsB310HdwModule

        Dim nTMFCCount As Byte = 0

        ' Only this TMFCType value drives the four pictures. When the group is visible, slots 10
        ' to 13 each show the on image if TMFCID is set and the off image otherwise. Any other
        ' type checks optBurk and leaves the pictures untouched.
        If UnitIni(miUnitNumber).TMFCType = "Brooks" Then
            optBrooks.Checked = True
            If grpBrooks.Visible = True And Not objController(miUnitNumber) Is Nothing Then

                ' This reads as (TMFCID Is Nothing) = False, which means the TMFCID is set.
                If objController(miUnitNumber).HdwModules(10).TMFCID Is Nothing = False Then
                    picTMFC1.Image = picTMFCOn.Image
                Else
                    picTMFC1.Image = picTMFCOff.Image
                End If

                If objController(miUnitNumber).HdwModules(11).TMFCID Is Nothing = False Then
                    picTMFC2.Image = picTMFCOn.Image
                Else
                    picTMFC2.Image = picTMFCOff.Image
                End If


                If objController(miUnitNumber).HdwModules(12).TMFCID Is Nothing = False Then
                    picTMFC3.Image = picTMFCOn.Image
                Else
                    picTMFC3.Image = picTMFCOff.Image
                End If

                If objController(miUnitNumber).HdwModules(13).TMFCID Is Nothing = False Then
                    picTMFC4.Image = picTMFCOn.Image
                Else
                    picTMFC4.Image = picTMFCOff.Image
                End If
            End If
        Else
            optBurk.Checked = True
        End If
        optBrooks.Enabled = True 'can change types with a New load

        If Not objController(miUnitNumber) Is Nothing Then
            ' Counts the active modules in slots 10 to 12 only, so NumTMFC ranges from 0 to 3. For
            ' example, active modules in slots 10 and 12 give 2.
            For i As Integer = 10 To 12
                mHdwModule = objController(miUnitNumber).HdwModules(i)
                If Not (mHdwModule Is Nothing) Then
                    If mHdwModule.Active = True Then
                        nTMFCCount += CByte(1)
                    End If
                End If
            Next
            NumTMFC = nTMFCCount
            lblNumTMFC.Text = NumTMFC
        End If
        ' With fewer than two TMFCs counted, chkGasMix is checked. With two or more, it is
        ' cleared.
        If NumTMFC < 2 Then
            chkGasMix.Checked = True
        Else
            chkGasMix.Checked = False
        End If

        ' GasMixMd 5 is the mode that SetCell pairs with opt4Gas. Any other mode clears chkO2N2.
        If GasMixMd = 5 Then
            chkO2N2.Checked = True
        Else
            chkO2N2.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the unit's gas-mix cycle time and off time from its ini entry into the two text
    ''' boxes.
    ''' </summary>
    Private Sub RefreshCycle()

        txtCyTime.Text = UnitIni(miUnitNumber).GasMixCycleTime
        txtOffTime.Text = UnitIni(miUnitNumber).GasMixOffTime

    End Sub

    ''' <summary>
    ''' Both branches disable the overlay mix and overlay TMFC boxes and enable chkScale. Only
    ''' chkO2N2 differs. Maintenance mode enables it, and otherwise it is disabled and forced on. If
    ''' this runs after RefreshTMFC, that forced check replaces the value RefreshTMFC took from
    ''' GasMixMd.
    ''' </summary>
    Private Sub RefreshOvly()

        If UnitIni(miUnitNumber).ScaleOption > 0 Then
            chkScale.Checked = True
        Else
            chkScale.Checked = False
        End If

        chkGasMix.Enabled = False

        If MaintModeTimer > 0 Then 'bypass restrictions
            chkOvlMix.Enabled = False
            chkOvlTMFC.Enabled = False
            chkScale.Enabled = True
            chkO2N2.Enabled = True
        Else
            chkOvlMix.Enabled = False
            chkOvlTMFC.Enabled = False
            chkScale.Enabled = True
            chkO2N2.Enabled = False
            chkO2N2.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Disabling both options and hiding GroupBox5 leaves the optDualpH and optRedox click handlers
    ''' unreachable from this page.
    ''' </summary>
    Private Sub RefreshAuxPh()

        optDualpH.Enabled = False
        optRedox.Enabled = False

        GroupBox5.Visible = False

    End Sub

    ''' <summary>
    ''' Sets Ferm to False and selects mode index 1. The O2 enrichment option and the CO2 and NH3
    ''' three-gas options are cleared, disabled and hidden. The remaining gas-mode options are then
    ''' arranged by NumTMFC.
    ''' </summary>
    Private Sub SetCell() 'set for Cellident
        'make sure it is on Fermentation configuration
        Ferm = False
        cmbMode.SelectedIndex = 1
        optO2Enrh.Checked = False 'for now this is toggling
        optO2Enrh.Enabled = False
        optO2Enrh.Visible = False
        opt3GasCO2.Checked = False
        opt3GasCO2.Enabled = False
        opt3GasCO2.Visible = False
        opt3GasNH3.Checked = False
        opt3GasNH3.Enabled = False
        opt3GasNH3.Visible = False


        opt2Gas.Visible = False
        opt4Gas.Visible = True
        opt3GasCCpH.Visible = True

        ' Cases 0, 1 and 4 behave alike. GasMixMd 1 keeps opt3GasCCpH checked, and any other mode
        ' checks opt4Gas and forces GasMixMd to 5. For example, NumTMFC 1 with GasMixMd 0 ends
        ' with GasMixMd 5. Case 2 keeps the defaults set above, and case 3 forces opt3GasCCpH and
        ' disables opt4Gas.
        Select Case NumTMFC
            Case Is = 0, 1
                opt2Gas.Visible = False
                opt3GasDO.Visible = False
                opt3GasCCpH.Visible = True  'dont ask for 3 gas mode gasmixmd = 1
                opt4Gas.Enabled = True  'not happy with this change
                opt4Gas.Top = 44
                opt4Gas.Visible = True
                opt3GasCCpH.Enabled = True
                If GasMixMd = 1 Then
                    opt3GasCCpH.Checked = True
                Else
                    opt4Gas.Checked = True
                    GasMixMd = 5
                End If
            Case Is = 2


            Case Is = 3
                opt3GasCCpH.Visible = True
                opt3GasCCpH.Enabled = True
                opt3GasCCpH.Checked = True
                opt4Gas.Top = 44
                opt4Gas.Checked = False
                opt4Gas.Enabled = False 'CelliGen can not do o2n2 mix
                opt3GasDO.Enabled = False
                If GasMixMd = 1 Then
                    opt3GasCCpH.Checked = True  'dont ask for Air enr/o2n2dilute mode gasmixmd = 0
                End If

            Case Is = 4
                opt3GasCCpH.Visible = True
                opt4Gas.Visible = True
                opt4Gas.Top = 44
                opt4Gas.Enabled = True  'not happy with this change
                opt3GasCCpH.Enabled = True
                If GasMixMd = 1 Then
                    opt3GasCCpH.Checked = True
                Else
                    opt4Gas.Checked = True
                    GasMixMd = 5
                End If
        End Select

    End Sub

    ''' <summary>
    ''' TempName buffers the typed name, and RefreshController writes it back into txtUnitName.
    ''' </summary>
    Private Sub txtUnitName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUnitName.TextChanged
        'update value to be used later for change.
        TempName = txtUnitName.Text
    End Sub

    ''' <summary>
    ''' Opens the on-screen keyboard bound to txtUnitName through SetMasterCtl. After the dialog
    ''' closes, the text is copied to the controller's UnitName and bChanged is set, even if the
    ''' name did not change. Errors are shown in a message box and logged when EvLogger exists.
    ''' </summary>
    Private Sub txtUnitName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUnitName.Click
        Try
            Dim frmkbd As New frmkbd
            frmkbd.Visible = False
            frmkbd.SetMasterCtl(txtUnitName)
            frmkbd.SetExistingValue("Unit Name", txtUnitName.Text)
            frmkbd.ShowDialog()
            If Not objController(miUnitNumber) Is Nothing Then
                objController(miUnitNumber).UnitName = txtUnitName.Text 'display only - this case will be handled elsewhere
            End If

            bChanged = True
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), "ERROR:AddLp-Keybd")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.AppLogFile, ex.Message + ex.StackTrace)
            End If

        Finally

        End Try
    End Sub

    Private Sub txtCompName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCompName.Click
        Try
            Dim frmkbd As New frmkbd
            ' The previous name is kept so btnSetCompName turns red and is enabled only when the
            ' dialog actually changed the text.
            Dim sPrevCompName As String = txtCompName.Text
            frmkbd.Visible = False
            frmkbd.SetMasterCtl(txtCompName)
            frmkbd.SetExistingValue("Master Station Name", txtCompName.Text)
            frmkbd.ShowDialog()
            frmkbd.Dispose()

            If txtCompName.Text <> sPrevCompName Then
                btnSetCompName.BackColor = Color.Red
                btnSetCompName.Enabled = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, CType(MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, MsgBoxStyle), "ERROR:ChgCompName")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.AppLogFile, ex.Message + ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    Private Sub cmdSetSCADA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSetSCADA.Click
        'This is on the setup screen
    End Sub

    ''' <summary>
    ''' When the combo index plus one matches the stored SCADAMode, only this unit's address
    ''' changes. A numeric ID of 31 or less is stored and saved, and SetBioCmd is sent. A value over
    ''' 31 exits without sending. Non-numeric text such as "Off" skips the save but still sends
    ''' SetBioCmd. Any exception is swallowed.
    ''' </summary>
    Private Sub SetupSCADAInterface()
        Try
            If MainIni.SCADAMode = cmbSCADAMode.SelectedIndex + 1 Then
                'SCADA Address for this unit
                If IsNumeric(txtUnitID.Text) Then
                    Dim iAddress As Integer = CInt(txtUnitID.Text)
                    If iAddress > 31 Then Exit Sub
                    UnitIni(miUnitNumber).ModbusAddress = CInt(txtUnitID.Text)
                    SaveControlIniValue(miUnitNumber, "ModbusAddress", txtUnitID.Text)
                End If
                SetBioCmd(miUnitNumber)

            Else 'if the scada type changes
                ' A different mode is saved, and unit 0 gets address 32 with txtUnitID showing
                ' "Off". In mode 2, TCP port 3590 and a unit 0 ini address of 1 are saved and
                ' sent, while objController(0) keeps 32.
                MainIni.SCADAMode = cmbSCADAMode.SelectedIndex + 1
                SaveIniValue("SCADAMode", CStr(MainIni.SCADAMode))
                UnitIni(0).ModbusAddress = 32
                objController(0).ModbusAddress = 32

                txtUnitID.Text = "Off"
                If MainIni.SCADAMode = 2 Then
                    MainIni.SCADATCPPort = 3590 'default
                    SaveIniValue("SCADATCPPort", "3590")
                    UnitIni(0).ModbusAddress = 1
                    SaveControlIniValue(0, "ModbusAddress", CStr(1))
                    SetBioCmd(0)
                End If

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the page settings, then clears bChanged so the page counts as unchanged again.
    ''' </summary>
    Private Sub cmdDone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDone.Click
        SaveSettings()
        bChanged = False
    End Sub

    ''' <summary>
    ''' DualpH is True for the dual pH option and False for the redox option in the next handler.
    ''' </summary>
    Private Sub optDualpH_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDualpH.Click
        DualpH = True
    End Sub

    Private Sub optRedox_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optRedox.Click
        DualpH = False
    End Sub

    ''' <summary>
    ''' Reloads the unit name from TempName, derives the unit type from module slot 4's digital
    ''' inputs, and fills the vessel size and flow range combos.
    ''' </summary>
    Private Sub RefreshController()
        'this gets the current values of the display controls
        Dim mHdwModule As clsB310HdwModule

        txtUnitName.Text = TempName

        If Not objController(miUnitNumber) Is Nothing Then
            mHdwModule = objController(miUnitNumber).HdwModules(4)
            ' TempType is DigitalIn(0) + 2 × DigitalIn(1), so inputs of 0 and 1 give values 0 to
            ' 3. For example, both inputs at 1 give 3, which sets the unit type label, hides
            ' GroupBox5, runs SetCell and locks cmbMode.
            TempType = mHdwModule.DigitalIn(0) + (2 * mHdwModule.DigitalIn(1))
            If TempType = 3 Then
                lblUnitType.Text = "CelliGen BLU"
                GroupBox5.Visible = False
                SetCell()
                cmbMode.Enabled = False
            End If
            lblSize.Visible = True
            cmbVesselSize.Visible = True
            cmbVesselSize.SelectedIndex = VesselSize
            ' Only a TMFCRange of exactly 1.0 selects flow index 1. Every other value selects
            ' index 0.
            If TMFCRange = 1.0 Then
                cmbFlow.SelectedIndex = 1
            Else
                cmbFlow.SelectedIndex = 0
            End If
        End If


    End Sub

    ''' <summary>
    ''' GasMixMd 0 is the mode tied to the O2 enrichment option.
    ''' </summary>
    Private Sub optO2Enrh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optO2Enrh.Click
        GasMixMd = 0
    End Sub

    ''' <summary>
    ''' Raises the bus ScanFlag and shows the scanning progress form. Nothing happens when there is
    ''' no control bus.
    ''' </summary>
    Private Sub cmdScanX_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdScanX.Click
        If Not objControlBus Is Nothing Then
            objControlBus.ScanFlag = True
            WaitForScan()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected Unit1Modules row and sends its module back through ChangeUnitNumber(0,
    ''' 8, slot). A rescan follows, with ControllerStatus(0) reset and MainForm.UpdateDelay set to
    ''' 3.
    ''' </summary>
    Private Sub cmdReset1X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset1X.Click
        Dim nPort As Integer
        Dim bReturn As Boolean = False
        Dim nSel As Integer
        Dim nPos As Integer
        Dim sItem As String

        'Removal of any not found hardware
        nSel = Unit1Modules.SelectedIndex
        If Not objControlBus Is Nothing And nSel >= 1 Then
            sItem = Unit1Modules.Items(nSel) & ""
            nPos = InStr(sItem, "|")
            If nPos > 1 Then
                ' The slot number is the text before the first "|". For example,
                ' "7|Name|Active|000012|0|" gives 7. A row whose first character is "|" or that
                ' has no "|" is ignored.
                sItem = Microsoft.VisualBasic.Left(sItem, (nPos - 1)) 'trim off all but the first number
                If IsNumeric(sItem) Then
                    Unit1Modules.SelectedIndex = -1
                    Unit1Modules.Items.RemoveAt(nSel)

                    nPort = CInt(sItem)
                    MainForm.UpdateDelay = 3
                    objControlBus.ChangeUnitNumber(0, 8, nPort) 'swap with new available
                    objControlBus.ScanFlag = True 'attempt to resolve if not found hardware
                    ControllerStatus(0) = 0
                    WaitForScan()
                    bChanged = True
                End If
            End If
        End If

        Me.Refresh()
    End Sub

    Private Sub cmdReset2X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset2X.Click

    End Sub

    Private Sub cmdReset3X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset3X.Click

    End Sub

    Private Sub cmdReset4X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset4X.Click

    End Sub

    ''' <summary>
    ''' Moves every NewHardware row from unit 8 into unit 0. When the assignment list is visible, a
    ''' gas must be picked first.
    ''' </summary>
    Private Sub cmdSet1X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSet1X.Click

        If lblTMFCAsgn.Visible = True AndAlso lstTMFCAsgn.SelectedIndex < 0 Then
            MsgBox("Please select a TMFC assignment before proceding.", MsgBoxStyle.OkOnly, "QUAVOVEX Process Control")
            Exit Sub
        End If

        If Not objControlBus Is Nothing Then

            For Each MyItem As String In NewHardware.Items
                Dim nPos As Integer = InStr(MyItem, "|")
                If nPos > 1 Then
                    Dim sNumber As String = Microsoft.VisualBasic.Left(MyItem, (nPos - 1))
                    If IsNumeric(sNumber) Then
                        Dim nModule As Integer = CInt(sNumber)

                        'wait here in case control bus is busy
                        While objControlBus.ReConfigBusy
                            ' Polls ReConfigBusy once a second on the UI thread with no time
                            ' limit, so the form stays frozen while the bus is busy.
                            System.Threading.Thread.Sleep(1000)
                        End While

                        ' ID 10 goes to the slot matching the picked gas: Gas1 to 10, Gas2/3 to
                        ' 11, Gas4 to 12 and Ovly to 13. These are the same slots RefreshScreen
                        ' labels in Unit1Modules.
                        If nModule = 10 Then 'TMFC features
                            If lstTMFCAsgn.SelectedItem = "Gas1" Then
                                objControlBus.ChangeUnitNumber(8, 0, 10)
                            ElseIf lstTMFCAsgn.SelectedItem = "Gas2/3" Then
                                objControlBus.ChangeUnitNumber(8, 0, 11)
                            ElseIf lstTMFCAsgn.SelectedItem = "Gas4" Then
                                objControlBus.ChangeUnitNumber(8, 0, 12)
                            ElseIf lstTMFCAsgn.SelectedItem = "Ovly" Then
                                objControlBus.ChangeUnitNumber(8, 0, 13)
                            End If
                        Else
                            objControlBus.ChangeUnitNumber(8, 0, nModule) '****** put in new hdw  from unit8
                        End If
                    End If
                End If
            Next

            MainForm.UpdateDelay = 3
            NewHardware.Items.Clear()
            ' The list is cleared and a full scan is requested. bAddingHdw and bChanged mark that
            ' hardware was added during this visit.
            objControlBus.ScanFlag = True 'This new method does a fullscan for first time boot of new hardware
            bAddingHdw = True
            WaitForScan()
            bChanged = True
        End If
    End Sub

    Private Sub cmdSet2X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSet2X.Click

    End Sub

    Private Sub cmdSet3X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSet3X.Click

    End Sub

    Private Sub cmdSet4X_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSet4X.Click

    End Sub

    ''' <summary>
    ''' Closes any earlier progress form, then disables the set and reset buttons, which stay
    ''' disabled here. A modeless progress form with range 0 to 20 starting at 1 is shown, and
    ''' ScanWait is set to 1. Show returns at once, so the caller does not wait for the scan.
    ''' </summary>
    Private Sub WaitForScan()

        If Not frmWait Is Nothing Then
            frmWait.Close()
            frmWait = Nothing
        End If
        cmdSet1X.Enabled = False
        cmdReset1X.Enabled = False

        frmWait = New frmProgress()

        frmWait.Text = "Scanning Hardware"
        frmWait.lblStatus.Text = "Scanning Control Bus"

        frmWait.pbProgress.Minimum = 0
        frmWait.pbProgress.Maximum = 20
        frmWait.pbProgress.Value = 1
        frmWait.Show()
        frmWait.Refresh()

        ScanWait = 1
    End Sub

End Class
End Namespace
