' Handles the system-setup tabs of frmTabSetup: language choice, SCADA mode layout, manual date
' and time entry, and the periodic refresh. On load the form localizes all text, reads the
' computer name into txtCompName, picks the starting tab by privilege level and copies the Active
' flag of entry 13 of objController(0).HdwModules into two checkboxes. A language change is saved
' to the INI file and set on RM, and then LocalizeText rebuilds every caption and combo list while
' keeping each combo's selected position. Date and time fields are edited through modal
' frmInNumber dialogs, and cmdSetTime validates them and writes the system date and time. Timer1
' either advances a wait-form progress bar or, with no wait form, refreshes the controller views
' and leaves maintenance mode once its timer has run out.
Imports System.io

Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label4.Click

    End Sub

    ''' <summary>
    ''' Combo positions 0 to 3 map to English, German, French and Spanish, and any other index falls
    ''' back to English. Each branch acts only when MainIni.Language differs from the chosen name.
    ''' The order is fixed: store the name, persist it with SaveIniValue, switch RM, then call
    ''' LocalizeText so the new captions are read in the new language. Because of the guard,
    ''' choosing the language that is already active saves nothing and does not re-localize.
    ''' </summary>
    Private Sub cmbLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLanguage.SelectedIndexChanged
        Select Case cmbLanguage.SelectedIndex
            Case 0
                If MainIni.Language <> "English" Then
                    MainIni.Language = "English"
                    SaveIniValue("Language", MainIni.Language)
                    RM.Language = clsResMgr.Lang.English
                    LocalizeText()
                End If
            Case 1
                If MainIni.Language <> "German" Then
                    MainIni.Language = "German"
                    SaveIniValue("Language", MainIni.Language)
                    RM.Language = clsResMgr.Lang.German
                    LocalizeText()
                End If
            Case 2
                If MainIni.Language <> "French" Then
                    MainIni.Language = "French"
                    SaveIniValue("Language", MainIni.Language)
                    RM.Language = clsResMgr.Lang.French
                    LocalizeText()
                End If
            Case 3
                If MainIni.Language <> "Spanish" Then
                    MainIni.Language = "Spanish"
                    SaveIniValue("Language", MainIni.Language)
                    RM.Language = clsResMgr.Lang.Spanish
                    LocalizeText()
                End If
            Case Else
                If MainIni.Language <> "English" Then
                    MainIni.Language = "English"
                    SaveIniValue("Language", MainIni.Language)
                    RM.Language = clsResMgr.Lang.English
                    LocalizeText()
                End If
        End Select

    End Sub

    Private Sub cmbSCADAMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSCADAMode.SelectedIndexChanged
        RefreshSCADA()
        SetupSCADAInterface()
    End Sub
    ''' <summary>
    ''' Index below 1 (Modbus, or -1 when nothing is selected) shows the unit ID row and hides the
    ''' computer-name controls. Any higher index hides the unit ID row and shows the computer-name
    ''' row with its button disabled.
    ''' </summary>
    Private Sub RefreshSCADA()
        Dim CurrentSelection As Integer = cmbSCADAMode.SelectedIndex
        If CurrentSelection < 1 Then        'Modbus 
            'generic stuff.
            txtUnitID.Text = MainIni.SCADACommPort
            txtUnitID.Visible = False
            lblUID.Visible = True
            txtUnitID.Visible = True
            lblStName.Visible = False
            txtCompName.Visible = False
            btnSetCompName.Visible = False
            btnSetCompName.Enabled = False
            '''''''''''''''''''''''''''''''''''''''TCP
        Else
            txtUnitID.Visible = False
            lblUID.Visible = False
            txtUnitID.Visible = False
            txtUnitID.Text = MainIni.SCADATCPPort
            lblStName.Visible = True
            txtCompName.Visible = True
            btnSetCompName.Visible = True
            btnSetCompName.Enabled = False

        End If

        ' Only an actual selection of 0 or 1 replaces the text set above with the unit's Modbus
        ' address. Addresses outside 0 to 31 show as "Off". For example, ModbusAddress 32 or -1
        ' displays "Off", and 5 displays "5". With index -1 this block is skipped, so the
        ' comm-port text stays.
        If CurrentSelection = 0 Or CurrentSelection = 1 Then
            If UnitIni(miUnitNumber).ModbusAddress < 0 Or UnitIni(miUnitNumber).ModbusAddress > 31 Then
                txtUnitID.Text = "Off"
            Else
                txtUnitID.Text = UnitIni(miUnitNumber).ModbusAddress
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens a modal number pad bound to txtMonth and limited to 1 to 12. Of the date and time
    ''' editors, only this one raises TimeEditFlag, which cmdSetTime clears after a completed set.
    ''' Dispose is called after ShowDialog because a form shown modally is not disposed when it
    ''' closes.
    ''' </summary>
    Private Sub txtMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMonth.Click
        Dim iMin, iMax As Integer
        TimeEditFlag = True
        iMin = 1
        iMax = 12
        Dim InnerNumberForm As New frmInNumber
        InnerNumberForm.Visible = False
        InnerNumberForm.SetMasterCtl(txtMonth)
        InnerNumberForm.SetUnitLoop(0, 255)
        InnerNumberForm.IsPump(False)
        InnerNumberForm.SetExistingValue("Month", txtMonth.Text)
        InnerNumberForm.SetChangeItem(255)
        InnerNumberForm.SetLimits(iMin, iMax)
        InnerNumberForm.ShowDialog()
        InnerNumberForm.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same number-pad pattern as the month editor, limited to years 2005 to 3000.
    ''' cmdSetTime later accepts only years of one to four digits above 2004.
    ''' </summary>
    Private Sub txtYear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYear.Click
        Dim iMin, iMax As Integer
        iMin = 2005
        iMax = 3000
        Dim InnerNumberForm As New frmInNumber
        InnerNumberForm.Visible = False
        InnerNumberForm.SetMasterCtl(txtYear)
        InnerNumberForm.SetUnitLoop(0, 255)
        InnerNumberForm.IsPump(False)
        InnerNumberForm.SetExistingValue("Year", txtYear.Text)
        InnerNumberForm.SetChangeItem(255)
        InnerNumberForm.SetLimits(iMin, iMax)
        InnerNumberForm.ShowDialog()
        InnerNumberForm.Dispose()
    End Sub

    ''' <summary>
    ''' Hours use a 24-hour range of 0 to 23, which matches the check in cmdSetTime.
    ''' </summary>
    Private Sub txtHours_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHours.Click
        Dim iMin, iMax As Integer
        iMin = 0
        iMax = 23
        Dim InnerNumberForm As New frmInNumber
        InnerNumberForm.Visible = False
        InnerNumberForm.SetMasterCtl(txtHours)
        InnerNumberForm.SetUnitLoop(0, 255)
        InnerNumberForm.IsPump(False)
        InnerNumberForm.SetExistingValue("Hour", txtHours.Text)
        InnerNumberForm.SetChangeItem(255)
        InnerNumberForm.SetLimits(iMin, iMax)
        InnerNumberForm.ShowDialog()
        InnerNumberForm.Dispose()
    End Sub

    ''' <summary>
    ''' Minutes are limited to 0 to 59, and cmdSetTime checks the same range again before setting
    ''' the clock.
    ''' </summary>
    Private Sub txtMins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMins.Click
        Dim iMin, iMax As Integer
        iMin = 0
        iMax = 59
        Dim InnerNumberForm As New frmInNumber
        InnerNumberForm.Visible = False
        InnerNumberForm.SetMasterCtl(txtMins)
        InnerNumberForm.SetUnitLoop(0, 255)
        InnerNumberForm.IsPump(False)
        InnerNumberForm.SetExistingValue("Minutes", txtMins.Text)
        InnerNumberForm.SetChangeItem(255)
        InnerNumberForm.SetLimits(iMin, iMax)
        InnerNumberForm.ShowDialog()
        InnerNumberForm.Dispose()
    End Sub

    Private Sub txtAMPM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAMPM.Click
    End Sub

    ''' <summary>
    ''' The pad allows days 1 to 31 for every month. The per-month ceiling is applied only in
    ''' cmdSetTime.
    ''' </summary>
    Private Sub txtDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDay.Click
        Dim iMin, iMax As Integer
        iMin = 1
        iMax = 31
        Dim InnerNumberForm As New frmInNumber
        InnerNumberForm.Visible = False
        InnerNumberForm.SetMasterCtl(txtDay)
        InnerNumberForm.SetUnitLoop(0, 255)
        InnerNumberForm.IsPump(False)
        InnerNumberForm.SetExistingValue("Day", txtDay.Text)
        InnerNumberForm.SetChangeItem(255)
        InnerNumberForm.SetLimits(iMin, iMax)
        InnerNumberForm.ShowDialog()
        InnerNumberForm.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a date string of the form month/day/year and a time string of the form
    ''' hours:minutes:00, then assigns them to DateString and TimeString, which set the system
    ''' clock. For example, January, day 23, year 2024, 9 hours and 5 minutes give "1/23/2024" and
    ''' "9:5:00". Any check that fails ends the method early, leaving TimeEditFlag and the button
    ''' colour unchanged. Non-numeric text in a field fails its Integer conversion, and that
    ''' exception is reported by the Catch block.
    ''' </summary>
    Private Sub cmdSetTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetTime.Click
        'date string looks like "1/23/2004"
        'time string looks like "12:07:33"
        Dim iMaxDays, imonth, iday As Integer
        Dim strTime, strDate As String
        Dim tempstr As String
        Dim slash As String
        Dim colon As String
        Dim strTemp As String

        slash = "/"
        colon = ":"

        iday = 0
        iMaxDays = 31
        imonth = 0

        Try
            strTime = "" 'init this
            ' The month number comes from the combo position plus one, so the list must stay in
            ' calendar order from January.
            imonth = cmbMonth.SelectedIndex + 1
            tempstr = cmbMonth.SelectedIndex + 1
            strTime = strTime & tempstr & slash
            iday = txtDay.Text
            ' February is allowed 29 days in every year, because the year has not been read yet at
            ' this point.
            Select Case imonth
                Case 1, 3, 5, 7, 8, 10, 12
                    iMaxDays = 31
                Case 2
                    iMaxDays = 29
                Case Else
                    iMaxDays = 30
            End Select

            ' A day outside 1 to the month's maximum turns txtDay red and stops the method. For
            ' example, day 31 in April (maximum 30) is rejected.
            If iday > 0 And iday <= iMaxDays Then
                tempstr = iday
                txtDay.ForeColor = System.Drawing.Color.Black
            Else
                txtDay.ForeColor = System.Drawing.Color.Red
                Exit Sub
            End If
            strTime = strTime & tempstr & slash

            tempstr = txtYear.Text
            ' The year text must be one to four characters long and its value must be above 2004.
            ' Values of 2004 or below stop the method here.
            If Len(tempstr) > 0 And Len(tempstr) < 5 Then
                If CInt(tempstr) > 2004 Then  'got to be greater than 2004
                    txtYear.ForeColor = System.Drawing.Color.Black
                Else
                    Exit Sub
                End If
            Else
                txtYear.ForeColor = System.Drawing.Color.Red
                Exit Sub
            End If
            strTime = strTime & tempstr
            strDate = strTime

            'Cool. date is done. On to time.
            strTime = ""
            ' iday is reused here to hold the hour, and further down the minute. Each value is
            ' validated in turn and the field turns red when it is out of range.
            iday = txtHours.Text
            If iday >= 0 And iday < 24 Then
                tempstr = iday
                txtHours.ForeColor = System.Drawing.Color.Black
            Else
                txtHours.ForeColor = System.Drawing.Color.Red
                Exit Sub
            End If

            strTime = strTime & tempstr & colon

            iday = txtMins.Text
            If iday >= 0 And iday < 60 Then
                tempstr = iday
                txtMins.ForeColor = System.Drawing.Color.Black
            Else
                txtMins.ForeColor = System.Drawing.Color.Red
                Exit Sub
            End If

            strTime = strTime & tempstr & colon

            ' Seconds are always written as zero.
            strTime = strTime & "00"

            strTemp = strTime
            DateString = strDate
            TimeString = strTemp

        Catch Excep As System.Exception
            MsgBox(Excep.Message & vbCrLf & vbCrLf & Excep.StackTrace, MsgBoxStyle.Critical, "ERROR:SaveNewTime")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.File, Excep.Message & Excep.StackTrace)
        Finally
        End Try

        ' This step is reached after a completed set or after a handled exception, but not after
        ' an early exit from a failed field check.
        TimeEditFlag = False
        cmdSetTime.BackColor = System.Drawing.Color.MediumBlue

    End Sub

    ''' <summary>
    ''' Runs LocalizeText first so that captions and combo lists exist before the rest of the form
    ''' is filled.
    ''' </summary>
    Private Sub frmTabSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PositionScreen(Me)
        miUnitNumber = UnitNumber 'compromise

        TempType = UnitIni(miUnitNumber).UnitType

        LocalizeText()

        Dim nBufferSize As Integer
        Dim ipBuffer(0 To 255) As Byte
        Dim ComputerName As String
        Dim i As Integer
        Dim Result As Boolean

        nBufferSize = 256
        ' The name is read as single bytes up to the first zero byte, with at most 256 bytes
        ' scanned. Each byte becomes one character through Chr.
        ' The kernel32 call can't run off Windows; it then counts as failed (logged below).
        Try
            Result = GetComputerName(ipBuffer, nBufferSize)
        Catch ex As Exception
            Result = False
        End Try

        ' On success the byte buffer is copied up to the first zero byte. A name that fills all
        ' 256 bytes with no zero byte is copied in full.
        If Result = True Then
            ComputerName = ""
            For i = 0 To 255
                If (ipBuffer(i) <> 0) Then
                    ComputerName = ComputerName & Chr(ipBuffer(i))
                Else
                    Exit For
                End If
            Next i
            txtCompName.Text = ComputerName
        Else  'error getting computer name
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.File, "In frmTabSetup.Load: GetComputerName failed.")
        End If

        bNewLoad = True
        lblRecipeFile.Text = ""

        ' A privilege level above zero opens the second tab, and anything else opens the first.
        If CurrentPrivilegeLevel > 0 Then
            tabSetup.SelectedIndex = 1
        Else
            tabSetup.SelectedIndex = 0
        End If

        ' Load and Timer1 apply the same rule: both overlay checkboxes follow the Active flag of
        ' HdwModules entry 13 on the first controller.
        If objController(0).HdwModules(13).Active = True Then
            chkOvlTMFC.Checked = True
            chkOvlMix.Checked = True
        Else
            chkOvlTMFC.Checked = False
            chkOvlMix.Checked = False
        End If

        tabSetup.Refresh()
        ' bChanged is cleared only after the checkboxes are set, so the form begins with no change
        ' recorded.
        bChanged = False

        TimeEditFlag = False
    End Sub

    ''' <summary>
    ''' Sets every caption from RM.Rs resource keys under the current RM language. Any exception is
    ''' shown in a message box with its stack trace, and the remaining captions and lists in the Try
    ''' block are skipped.
    ''' </summary>
    Private Sub LocalizeText()
        Try
            tabController.Text = RM.Rs("CTSET")
            tabRecipe.Text = RM.Rs("RCP")
            tabHardware.Text = RM.Rs("HSET")
            tabRegional.Text = RM.Rs("SSET")
            'recipe tab
            lblType.Text = RM.Rs("UT")
            lblName.Text = RM.Rs("UN")
            lblSize.Text = RM.Rs("VS")
            Label12.Text = RM.Rs("NTMFC")
            Label26.Text = RM.Rs("OPMD")
            Label18.Text = RM.Rs("DOP")
            optDualpH.Text = RM.Rs("2DO")
            optRedox.Text = RM.Rs("RDX")
            cmdDone.Text = RM.Rs("SAVC")
            opt2Gas.Text = RM.Rs("CC2G")
            opt3GasDO.Text = RM.Rs("CC3G")
            opt3GasCCpH.Text = RM.Rs("CCPH")
            opt4Gas.Text = RM.Rs("C4G")
            optO2Enrh.Text = RM.Rs("FO2")
            opt3GasCO2.Text = RM.Rs("FCO2")
            opt3GasNH3.Text = RM.Rs("FNH3")

            Label20.Text = RM.Rs("SRCP")
            Label23.Text = RM.Rs("ARCP")
            cmdSave.Text = RM.Rs("SAV")
            cmdSvAs.Text = RM.Rs("SVAS")
            cmdLoad.Text = RM.Rs("LD")
            cmdFactory.Text = RM.Rs("DEF")
            cmdDelete.Text = RM.Rs("DEL")
            'setup tab          'language
            Label14.Text = RM.Rs("LANG")
            'regional settings tab
            grpUpdate.Text = RM.Rs("UPF")  'update
            cmdUpdate.Text = RM.Rs("UPD")
            cmdCal.Text = RM.Rs("CAL")
            cmdSetTime.Text = RM.Rs("SET")
            cmdRefresh.Text = RM.Rs("REF")
            GroupBox9.Text = RM.Rs("TS")
            GroupBox4.Text = RM.Rs("DATE")
            GroupBox8.Text = RM.Rs("SW")
            Label1.Text = RM.Rs("NHW")
            Label6.Text = RM.Rs("UNM") & "1"
            Label5.Text = RM.Rs("UNM") & "2"
            Label4.Text = RM.Rs("UNM") & "3"
            Label3.Text = RM.Rs("UNM") & "4"


            GroupBox3.Text = RM.Rs("SCADA") '"SCADA SETTINGS"
            Label13.Text = RM.Rs("SCMD") '"Scada Mode:"
            lblUID.Text = RM.Rs("UID") '"Unit ID:"
            cmdSetSCADA.Text = RM.Rs("SET") '"Set"
            cmdScan.Text = RM.Rs("SCAN")

            Dim iX As Integer

            ' Each combo's index is saved before Items.Clear drops the selection, and restored
            ' after the translated items are re-added. This keeps the same position selected in
            ' the new language, and a saved -1 stays as no selection.
            iX = cmbLanguage.SelectedIndex
            cmbLanguage.Items.Clear()
            cmbLanguage.Items.Add(RM.Rs("LAN1"))
            cmbLanguage.Items.Add(RM.Rs("LAN2"))
            cmbLanguage.Items.Add(RM.Rs("LAN3"))
            cmbLanguage.Items.Add(RM.Rs("LAN4"))
            cmbLanguage.SelectedIndex = iX

            iX = cmbMode.SelectedIndex
            cmbMode.Items.Clear()
            cmbMode.Items.Add(RM.Rs("FERM"))
            cmbMode.Items.Add(RM.Rs("CELL"))
            cmbMode.SelectedIndex = iX

            iX = cmbMonth.SelectedIndex
            cmbMonth.Items.Clear()
            cmbMonth.Items.Add(RM.Rs("JAN"))
            cmbMonth.Items.Add(RM.Rs("FEB"))
            cmbMonth.Items.Add(RM.Rs("MAR"))
            cmbMonth.Items.Add(RM.Rs("APR"))
            cmbMonth.Items.Add(RM.Rs("MAY"))
            cmbMonth.Items.Add(RM.Rs("JUN"))
            cmbMonth.Items.Add(RM.Rs("JUL"))
            cmbMonth.Items.Add(RM.Rs("AUG"))
            cmbMonth.Items.Add(RM.Rs("SEP"))
            cmbMonth.Items.Add(RM.Rs("OCT"))
            cmbMonth.Items.Add(RM.Rs("NOV"))
            cmbMonth.Items.Add(RM.Rs("DEC"))
            cmbMonth.SelectedIndex = iX

            iX = cmbSCADAMode.SelectedIndex
            cmbSCADAMode.Items.Clear()
            ' The first SCADA entry is a fixed literal and is not translated. Its position still
            ' matches index 0 as read by RefreshSCADA.
            cmbSCADAMode.Items.Add("Modbus")
            cmbSCADAMode.Items.Add(RM.Rs("MBSOCK"))
            cmbSCADAMode.SelectedIndex = iX

            RefreshIPAddr()

            FillVesselList()
            FillFlowList()

            lblCycle.Text = RM.Rs("CCMC")
            lblCyTime.Text = RM.Rs("CCTM")
            lblOffTime.Text = RM.Rs("CCOF")

        Catch ex As Exception
            MsgBox(ex.ToString & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the two vessel-size entries with the localized litre word and restores the previous
    ''' position. The order of the entries must stay the same, because code elsewhere reads them by
    ''' index.
    ''' </summary>
    Private Sub FillVesselList()

        Dim tempstr As String
        Dim iX As Integer

        iX = cmbVesselSize.SelectedIndex
        cmbVesselSize.Items.Clear()
        tempstr = "5 " & RM.Rs("LIT") & "/ 14 " & RM.Rs("LIT")
        cmbVesselSize.Items.Add(tempstr)
        tempstr = "50 " & RM.Rs("LIT")
        cmbVesselSize.Items.Add(tempstr)
        cmbVesselSize.SelectedIndex = iX

    End Sub

    ''' <summary>
    ''' Refills the flow list with fixed English strings while keeping the selected position.
    ''' </summary>
    Private Sub FillFlowList()
        Dim iX As Integer
        iX = cmbFlow.SelectedIndex
        cmbFlow.Items.Clear()
        cmbFlow.Items.Add("High Flow")
        cmbFlow.Items.Add("Low Flow")
        cmbFlow.SelectedIndex = iX
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick         'This will add the code here to fire when Screen Save is NOT the active screen.
        ' Nothing runs while bSSFlag is set.
        If Not bSSFlag Then

            If Not frmWait Is Nothing Then
                Dim iMax As Integer = 10
                ' \ is integer division and binds tighter than +, so each tick adds 20 \ 10 = 2.
                ' The bar shows 2, 4, 6, 8 and 10 on five ticks, and the following tick resets
                ' ScanWait, closes the wait form and re-enables the scale buttons.
                If ScanWait < iMax Then
                    ScanWait = ScanWait + 20 \ iMax
                    frmWait.pbProgress.Value = ScanWait
                    frmWait.Refresh()

                Else
                    ScanWait = 0
                    bAddingHdw = False
                    frmWait.Hide()
                    frmWait.Close()
                    frmWait = Nothing
                    cmdSet1X.Enabled = True
                    cmdReset1X.Enabled = True
                End If
                Me.Refresh()
            Else
                RefreshTMFC()
                RefreshAuxPh()
                RefreshController()
                ' When MaintModeTimer reaches 0 and CleanStartFlag is not set, maintenance mode is
                ' switched off. The engineering-only controls are hidden, chkScale is re-enabled
                ' and the module panel goes back to width 280.
                If MaintModeTimer = 0 And CleanStartFlag = False Then
                    EngMaintMode = False
                    btnStatus.Visible = False
                    cmdMaint.BackColor = Color.MediumBlue
                    cmdMaint.ForeColor = Color.White
                    cmdMaint.Text = "Maintenance"
                    cmdVol.Visible = False
                    cmdExit.Visible = False
                    Button1.Visible = False 'Unit 3
                    Label24.Visible = False 'characterize label
                    lblDLLRev.Visible = False   'Version Number label
                    txtCharSp.Visible = False
                    btnClrErrs.Visible = False
                    chkOvlMix.Enabled = False
                    chkOvlTMFC.Enabled = False
                    chkScale.Enabled = True
                    cmdSet1X.Visible = False
                    cmdReset1X.Visible = False
                    Unit1Modules.Width = 280 ' put 'er back.
                    cmdTMFCScan.Visible = False
                    lblTMFCType.Visible = False
                    optBrooks.Visible = False
                    optBurk.Visible = False
                End If
            End If
            ' RefreshScreen and the overlay checkbox update run on every tick while bSSFlag is
            ' clear, whether or not a wait form is open.
            RefreshScreen()
            If objController(0).HdwModules(13).Active = True Then

                chkOvlTMFC.Checked = True
                chkOvlMix.Checked = True
            Else
                chkOvlTMFC.Checked = False
                chkOvlMix.Checked = False
            End If


        End If

    End Sub

End Class
End Namespace
