' Event handlers for the setup window: touchscreen calibration, gas-mix option buttons, tracking
' of date and time edits, loading and saving factory defaults, saving recipes, cycle and off-time
' entry, log filtering, program exit, and tab drawing that depends on privilege. Several flows
' change files on the system drive and then go through the same closing steps: open the C: volume
' through the EWF manager, commit the overlay, close the handle, ask for a reboot and end the
' process, so nothing placed after them ever runs. State is shared through module-level values
' such as miUnitNumber, UnitIni, bChanged, MaintModeState, MaintModeTimer and
' CurrentPrivilegeLevel. The numeric entry handlers set bChanged, and that flag is what makes the
' Closing handler offer to save.
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports B310CTRL
Namespace RalmeVo
Partial Public Class frmTabSetup
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Runs one of two calibration tools, chosen by whether the named USB device is found, then
    ''' commits the disk overlay and reboots. Shell is called with Wait set to True, so the handler
    ''' blocks until the tool exits. The main form is hidden while the tool runs and is shown again
    ''' even if the launch throws.
    ''' </summary>
    Private Sub cmdCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCal.Click
        If IsUSBDevicePresent("TouchKit") = True Then
            Try
                MainForm.Visible = False
                Shell("C:\Windows\System32\xAuto4PtsCal.exe", vbNormalFocus, True)
            Catch ex As Exception
                MsgBox("Error in TouchKit Cal: " & ex.ToString)
            End Try
            MainForm.Visible = True
        Else
            Try
                MainForm.Visible = False
                Shell("C:\Program Files\EloTouchSystems\EloVa.exe", vbNormalFocus, True)
                Dim a As Integer
                ' A Yes runs the same tool once more, again blocking until it exits; No, the
                ' default button, goes straight on to the commit.
                a = MsgBox(RM.Rs("CALTS"), vbYesNo + vbDefaultButton2, "Aux TouchScreen")
                If a = vbYes Then
                    Shell("C:\Program Files\EloTouchSystems\EloVa.exe", vbNormalFocus, True)
                End If
            Catch ex As Exception
                MsgBox("Error in ELO Cal: " & ex.ToString)
            End Try
            MainForm.Visible = True
        End If
        Try
            Dim oldfilename As String
            Dim fileNamePtr() As Byte
            Dim Ptr As Integer

            ''''commit changes to disk
            ReDim fileNamePtr(20 * 2)
            oldfilename = "\\.\C:"
            BuildUnicodeArray(oldfilename, fileNamePtr)

            Ptr = EwfMgrOpenProtected(fileNamePtr)

            ' A return of -1 means the protected volume could not be opened; the handler then
            ' leaves without committing or rebooting.
            If Ptr = -1 Then
                MsgBox("EwfMgrOpenProtected failed - make sure volume exists.")
                Exit Sub
            End If

            ' A failed commit is only reported; the handle is still closed and the reboot still
            ' happens.
            If EwfMgrCommit(Ptr) = True Then
            Else
                MsgBox("EWF Commit Failed.")
            End If
            ' close the handle returned by EwfMgrOpenProtected
            Dim BResult As Boolean = EwfMgrClose(Ptr)
            MsgBox(RM.Rs("CALRB"), vbOKOnly, "Touchscreen Calibration")
            ' End follows the reboot request and stops the process at once, so the catch below
            ' only sees failures from the steps before it.
            RebootComputer()
            End

        Catch ex As Exception
            MsgBox("Error in ELO Cal: " & ex.ToString)
        End Try
    End Sub

    Private Sub cmbMonth_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMonth.SelectedIndexChanged
		
	End Sub
	''' <summary>
	''' Each gas-mix option button stores its own fixed code in GasMixMd. The codes do not follow
	''' the order of the buttons: two-gas is 3, three-gas CCpH is 1, three-gas DO is 4 and four-gas
	''' is 5. Any code that reads GasMixMd must match these exact values.
	''' </summary>
	Private Sub opt2Gas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt2Gas.Click
		GasMixMd = 3
	End Sub

    Private Sub opt3GasCCpH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3GasCCpH.Click
        GasMixMd = 1
    End Sub
	
	Private Sub opt3GasDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt3GasDO.Click
		GasMixMd = 4
	End Sub
	
	Private Sub opt4Gas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt4Gas.Click
		GasMixMd = 5
	End Sub

    Private Sub cmbMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMode.SelectedIndexChanged
		
	End Sub

    ''' <summary>
    ''' Editing any of the day, year, hours, minutes or month fields sets TimeEditFlag; these
    ''' handlers only set it and never clear it.
    ''' </summary>
    Private Sub txtDay_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDay.TextChanged
		TimeEditFlag = True
	End Sub

    Private Sub txtYear_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtYear.TextChanged
		TimeEditFlag = True
	End Sub

    Private Sub txtHours_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHours.TextChanged
		TimeEditFlag = True
	End Sub

    Private Sub txtMins_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMins.TextChanged
		TimeEditFlag = True
	End Sub

    Private Sub cmbMonth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMonth.TextChanged
		TimeEditFlag = True
	End Sub


    ''' <summary>
    ''' Reloads every setting from the factory default file gsDefFile after a Yes/No prompt whose
    ''' default is No. The recipe label, the list selection and the unit's RecipeFile entry are
    ''' cleared first, so the loaded defaults are not shown as belonging to a recipe. If LoadFile
    ''' throws, ChangeUnitUpdate is skipped.
    ''' </summary>
    Private Sub cmdFactory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFactory.Click
        Dim Answer As Integer
        Answer = MsgBox(RM.Rs("CFDEF"), vbYesNo + vbDefaultButton2, "Load Factory Defaults")
        If Answer = vbNo Then Exit Sub
        ' Repaints the form so the area under the closed prompt is redrawn before loading starts.
        Me.Refresh()
        Try
            Dim RT As String

            RT = gsDefFile
            Me.lblRecipeFile.Text = ""
            Me.lstRecipes.SelectedIndex = -1
            UnitIni(miUnitNumber).RecipeFile = "None"

            ' The main timer is stopped while LoadFile replaces the settings and restarted
            ' afterwards. If LoadFile throws, it is restarted before the catch below logs it.
            MainForm.Timer1.Enabled = False
            Try
                LoadFile(RT)
            Finally
                MainForm.Timer1.Enabled = True
            End Try
            ChangeUnitUpdate(miUnitNumber)
        Catch ex As Exception
            ' Failures are logged only when the event logger exists; nothing is shown to the user.
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.EXCEPTION, clsQUAVOVEXEventLogger.LogTargets.BOTH, ex.Message & ex.StackTrace)
        End Try
    End Sub

    Private Sub lblType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblType.Click

    End Sub

    ''' <summary>
    ''' GroupBox9 and GroupBox8 clicks form a two-step sequence on MaintModeState. A GroupBox9 click
    ''' at 0 moves to 1 and zeroes ModeTimeout, and a GroupBox8 click at 1 moves to 2. Any other
    ''' click here resets the state to 0, including a GroupBox9 click when the state is not 0. For
    ''' example, clicking 9 then 8 gives 2, while 9 then 9 gives 0.
    ''' </summary>
    Private Sub GroupBox9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox9.Click
        If MaintModeState = 0 Then MaintModeState = 1 : ModeTimeout = 0 Else MaintModeState = 0
    End Sub

    Private Sub GroupBox8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox8.Click
        If MaintModeState = 1 Then MaintModeState = 2 Else MaintModeState = 0
    End Sub


    Private Sub GroupBox4_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox4.Enter

    End Sub

    ''' <summary>
    ''' A GroupBox4 click always breaks the sequence by resetting MaintModeState to 0.
    ''' </summary>
    Private Sub GroupBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox4.Click
        MaintModeState = 0
    End Sub

    Private Sub chkOvlTMFC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOvlTMFC.CheckedChanged
        Me.RefreshTMFC()
    End Sub

    ''' <summary>
    ''' Makes the unit's active configuration file the new factory default after a confirmation
    ''' whose default is No, then commits the overlay and reboots.
    ''' </summary>
    Private Sub cmdSvDef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSvDef.Click
        Dim Answer As Integer
        Answer = MsgBox("Are you sure you want to write the current configuration to the Controller Factory Default file?", vbYesNo + vbDefaultButton2, "Set Factory Default")
        If Answer = vbNo Then
            Exit Sub
        End If

        'take care of the default file 
        Dim oldfilename As String, newfilename As String
        oldfilename = gsDefFile
        newfilename = WRITEDRIVE & "Active\CONTROL" & CStr(miUnitNumber) & ".CFG"
        Try
            ' The active file is first copied to a .tmp file beside the default. If that copy
            ' throws, the existing default is left untouched and the handler returns.
            FileCopy(newfilename, oldfilename & ".tmp")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Set Factory Default")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.EXCEPTION, clsQUAVOVEXEventLogger.LogTargets.BOTH, ex.Message & ex.StackTrace)
            Exit Sub
        End Try
        ' Only after a good copy is the old default deleted and the temporary file renamed over
        ' it. The file is then flushed so its bytes reach the disk before the overlay commit.
        If Dir(oldfilename) <> "" Then DeleteFile(oldfilename) 'if the default file exists, destroy it
        Rename(oldfilename & ".tmp", oldfilename)
        FlushFileToDisk(oldfilename)

        ''''commit changes to disk
        Dim fileNamePtr() As Byte
        ReDim fileNamePtr(20 * 2)
        oldfilename = "\\.\C:"
        BuildUnicodeArray(oldfilename, fileNamePtr)

        Dim Ptr As Integer = -1
        ' ewfapi exists only on Windows Embedded; elsewhere the volume counts as not opened.
        Try
            Ptr = EwfMgrOpenProtected(fileNamePtr)
        Catch ex As Exception
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, "cmdSvDef: " & ex.Message)
        End Try

        ' A value of -1 here covers both an open that returned -1 and an open that threw. In
        ' either case the new default file stays written, but it is not committed and no reboot
        ' occurs.
        If Ptr = -1 Then
            MsgBox("EwfMgrOpenProtected failed - make sure volume exists.")
            Exit Sub
        End If

        If EwfMgrCommit(Ptr) = True Then
        Else
            MsgBox("EWF Commit Failed.")
        End If
        ' close the handle returnedd by EwfMgrOpenProtected
        Answer = EwfMgrClose(Ptr)

        ' The reboot request is followed by End, so the process stops here.
        MsgBox("The system will reboot to save the factory defaults.", vbOKOnly, "Touchscreen Calibration")
        RebootComputer()
        End
    End Sub


    ''' <summary>
    ''' Shuts the application down after a confirmation whose default is No.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Dim a As Long

        a = MsgBox("Do you really want to EXIT ?", MsgBoxStyle.Question + vbYesNo + vbDefaultButton2, "EXIT PROGRAM")
        If a = vbYes Then
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.SOFTWARE, clsQUAVOVEXEventLogger.LogTargets.BOTH, "frmSetup Exit Button")
            Try
                ' Launches the utility program without waiting; a launch failure is only logged,
                ' and shutdown continues.
                Shell(READDRIVE & "DORVONIA\QUAVOVEXUtility.exe", vbNormalFocus)
            Catch ex As Exception
                If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.File, "frmSetup Exit: " & ex.Message)
            End Try
            ' Order matters here. Both timers stop first, so no new tick starts while the bus
            ' thread is paused and the bus is disposed. The fixed waits separate each stage before
            ' the forms close, and End then terminates the process.
            MainForm.Timer1.Enabled = False ' Stop timer...
            Me.Timer1.Enabled = False
            Threading.Thread.Sleep(250)
            If Not objControlBus Is Nothing Then
                objControlBus.PauseBusCommThread = True
                objControlBus.Dispose()
            End If
            Threading.Thread.Sleep(3000)
            Me.Close()
            MainForm.Close()
            End ' Terminate application.

        End If
    End Sub

    ''' <summary>
    ''' Visibility of the maintenance controls depends on MaintModeTimer. Above 0, they are shown
    ''' and the module panel is widened to 354; otherwise they are hidden and the panel narrows to
    ''' 280. btnStatus, Label24 and txtCharSp are only hidden in this handler, never shown.
    ''' </summary>
    Private Sub tabSetup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabSetup.SelectedIndexChanged
        If MaintModeTimer > 0 Then
            Me.cmdExit.Visible = True
            Me.cmdSvDef.Visible = True
            Me.cmdVol.Visible = True
            Me.Button1.Visible = True
            Me.lblDLLRev.Visible = True
            Me.btnClrErrs.Visible = True
            Me.cmdSet1X.Visible = True
            Me.cmdReset1X.Visible = True
            Me.Unit1Modules.Width = 354
            cmdTMFCScan.Visible = True
            ' The scan button's caption follows the optBrooks option.
            If Me.optBrooks.Checked = True Then Me.cmdTMFCScan.Text = "Setup TMFCs" Else Me.cmdTMFCScan.Text = "Scan TMFCs"
            chkOptoLog.Visible = True
        Else
            Me.cmdExit.Visible = False
            Me.cmdSvDef.Visible = False
            Me.cmdVol.Visible = False
            Me.Button1.Visible = False
            Me.btnStatus.Visible = False
            Me.Label24.Visible = False
            Me.lblDLLRev.Visible = False
            Me.txtCharSp.Visible = False
            Me.btnClrErrs.Visible = False
            Me.cmdSet1X.Visible = False
            Me.cmdReset1X.Visible = False
            Me.Unit1Modules.Width = 280
            Me.cmdTMFCScan.Visible = False
            Me.chkOptoLog.Visible = False
            ' Outside maintenance mode, page 5 cannot stay selected. The selection jumps to page
            ' 3, which raises this event again before the rest of this call runs.
            If Me.tabSetup.SelectedIndex = 5 Then Me.tabSetup.SelectedIndex = 3
        End If
        tabSetup.ForeColor = System.Drawing.Color.Red
        ' Pages 2, 3 and 4 reload their contents each time they are selected; no other page is
        ' refreshed here.
        If tabSetup.SelectedIndex = 2 Then
            UpdateDriveList()
        ElseIf tabSetup.SelectedIndex = 3 Then
            RefreshScreen()
        ElseIf tabSetup.SelectedIndex = 4 Then
            RefreshAdminPage()
        End If
        Me.Refresh()
    End Sub

#Region "Recipes"
    ''' <summary>
    ''' Prompts for a name through the on-screen keyboard and forces the .rcp extension. It then
    ''' copies the unit's active configuration into the RECIPES folder under that name and records
    ''' the name as the unit's recipe.
    ''' </summary>
    Private Sub SaveRecipeAs()
        'keyboard window
        Dim Answer As Integer
        Dim DestPath As String, RcpPath As String
        Try
            Dim CS As New frmkbd
            CS.Visible = False
            ' The keyboard form writes the typed text straight into lblRecipeFile, so after
            ' ShowDialog returns the label holds the new name.
            CS.SetMasterCtl(lblRecipeFile)
            CS.SetExistingValue("Save Recipe As", lblRecipeFile.Text)

            CS.ShowDialog()
            If CS.Cancel Then
                Exit Sub
            End If
            ' InStr is 1-based and returns 0 when there is no dot. Examples: "batch.txt" gives 6
            ' and becomes "batch.rcp"; "batch" gives 0 and becomes "batch.rcp"; ".rcp" gives 1 and
            ' is cleared; an empty name is also cleared. A cleared name ends the save.
            Answer = InStr(lblRecipeFile.Text, ".")
            If Answer = 1 Then
                lblRecipeFile.Text = ""
            ElseIf Answer > 1 Then
                lblRecipeFile.Text = Microsoft.VisualBasic.Left(lblRecipeFile.Text, Answer - 1) + ".rcp"
            ElseIf Len(lblRecipeFile.Text) > 0 Then
                lblRecipeFile.Text = lblRecipeFile.Text + ".rcp"
            Else
                lblRecipeFile.Text = ""
            End If
            If lblRecipeFile.Text = "" Then Exit Sub
            DestPath = WRITEDRIVE & "RECIPES\" & lblRecipeFile.Text
            RcpPath = WRITEDRIVE & "Active\CONTROL" & CStr(miUnitNumber) & ".CFG"

            'take care of the recipe files
            If Dir(DestPath) <> "" Then
                ' An existing file is replaced only after a Yes; on No, the label and the list
                ' selection are cleared and nothing is written.
                Answer = MsgBox(RM.Rs("CFOVW"), vbYesNo + vbDefaultButton2, "Confirm Overwrite") 'Look for existing files
                If Answer = vbYes Then
                    UnitIni(miUnitNumber).RecipeFile = lblRecipeFile.Text
                    SaveControlIniValue(miUnitNumber, "RecipeFile", lblRecipeFile.Text)
                    DeleteFile(DestPath) 'if the recipe file exists, destroy it
                    FileCopy(RcpPath, DestPath)
                    ' On this overwrite path the name is only selected in the list, while the
                    ' new-file path below adds it.
                    lstRecipes.SelectedItem = lblRecipeFile.Text
                Else
                    lblRecipeFile.Text = ""
                    lstRecipes.SelectedIndex = -1
                End If
            Else
                UnitIni(miUnitNumber).RecipeFile = lblRecipeFile.Text
                SaveControlIniValue(miUnitNumber, "RecipeFile", lblRecipeFile.Text)
                FileCopy(RcpPath, DestPath)
                FlushFileToDisk(DestPath)
                ' Items.Add returns the new item's index, so assigning it to SelectedIndex selects
                ' the new entry at once.
                lstRecipes.SelectedIndex = lstRecipes.Items.Add(lblRecipeFile.Text)
                MsgBox(RM.Rs("RCPSV") & " " & DestPath, MsgBoxStyle.Information, Me.lblUnitType.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR:Setup-RecipeSave")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.EXCEPTION, clsQUAVOVEXEventLogger.LogTargets.BOTH, ex.Message & ex.StackTrace)
        Finally
        End Try

    End Sub
#End Region

    Private Sub txtCyTime_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCyTime.TextChanged

    End Sub

    ''' <summary>
    ''' Opens the numeric keypad with limits of 10 to 10000, then re-checks the text it wrote back.
    ''' Non-numeric text becomes 120, and values outside 10 to 10000 are clamped. Anything else is
    ''' normalized through CInt, so "0150" becomes "150" and "15.4" becomes "15".
    ''' </summary>
    Private Sub txtCyTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCyTime.Click
        'keyboard window
        Try
            Dim CS As New frmInNumber
            CS.Visible = False
            CS.SetMasterCtl(txtCyTime)
            CS.SetUnitLoop(miUnitNumber, -1)
            CS.SetExistingValue(RM.Rs("CCTM"), txtCyTime.Text)
            CS.SetLimits(10, 10000)
            CS.ShowDialog()
            CS.Dispose()
            ' bChanged is set whether or not the value changed, so closing the form afterwards
            ' always asks to save.
            bChanged = True
            If IsNumeric(txtCyTime.Text) = False Then
                txtCyTime.Text = "120"
            Else
                If CInt(txtCyTime.Text) > 10000 Then txtCyTime.Text = "10000" : Exit Sub
                If CInt(txtCyTime.Text) < 10 Then txtCyTime.Text = "10" : Exit Sub
                txtCyTime.Text = CStr(CInt(txtCyTime.Text))
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLp-Keybd")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.EXCEPTION, clsQUAVOVEXEventLogger.LogTargets.BOTH, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Off time is bounded by the current cycle time. The keypad limits are 0 to
    ''' CInt(txtCyTime.Text), and a value above that is replaced by the cycle time text: with a
    ''' cycle of 120 and an entry of 150, the result is 120. If the cycle time text is not numeric,
    ''' CInt throws and the catch below handles it.
    ''' </summary>
    Private Sub txtOffTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOffTime.Click
        'keyboard window
        Try
            Dim CS As New frmInNumber

            CS.Visible = False
            CS.SetMasterCtl(txtOffTime)
            CS.SetExistingValue(RM.Rs("CCOF"), txtOffTime.Text)
            CS.SetUnitLoop(miUnitNumber, -1)
            CS.SetLimits(0, CInt(txtCyTime.Text))
            CS.ShowDialog()
            CS.Dispose()
            bChanged = True
            If IsNumeric(txtOffTime.Text) = False Then
                txtOffTime.Text = "0"
            Else
                If CInt(txtOffTime.Text) > CInt(txtCyTime.Text) Then txtOffTime.Text = txtCyTime.Text : Exit Sub
                If CInt(txtOffTime.Text) < 0 Then txtOffTime.Text = "0" : Exit Sub
                txtOffTime.Text = CStr(CInt(txtOffTime.Text))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:AddLp-Keybd")
            If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.EXCEPTION, clsQUAVOVEXEventLogger.LogTargets.BOTH, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

    Private Sub cmbLogFilter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLogFilter.SelectedIndexChanged
        ' Maps list positions 0 to 5 onto the logger's filter levels in list order. Any other
        ' index, such as -1 when nothing is selected, leaves the filter unchanged, as does a
        ' missing logger.
        Dim idx As Integer = Me.cmbLogFilter.SelectedIndex
        If Not EvLogger Is Nothing Then
            Select Case idx
                Case 0
                    EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.NO_LOG
                Case 1
                    EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.USAGE
                Case 2
                    EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.EXCEPTION
                Case 3
                    EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.TRACE
                Case 4
                    EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.SOFTWARE
                Case 5
                    EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.INVALID
            End Select
        End If
    End Sub

    Private Sub cmbLogFilter_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLogFilter.BackColorChanged
    End Sub

    ''' <summary>
    ''' On close, changes flagged by bChanged are offered for saving; No skips the save but does not
    ''' cancel the close. Any open wait form is then closed and its reference cleared.
    ''' </summary>
    Private Sub frmTabSetup_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim bResult As Integer

        If bChanged Then
            bResult = MsgBox(RM.Rs("SVCHG"), vbYesNo, lblUnitType.Text) 'Changes have been made do you want to save them?
            If bResult = vbYes Then
                SaveSettings()
                bChanged = False
            End If
        End If
        If Not frmWait Is Nothing Then frmWait.Close() : frmWait = Nothing
    End Sub

    ''' <summary>
    ''' Owner-draws the first five tab headers and enforces privilege. A page whose Tag is at least
    ''' CurrentPrivilegeLevel is enabled; every other page is disabled and drawn as a blank gray
    ''' tab. Tag is compared late-bound, which Option Strict Off permits.
    ''' </summary>
    Private Sub tabSetup_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tabSetup.DrawItem
        Dim g As Graphics = e.Graphics
        Dim _TabRect As Rectangle
        Dim BlackLine As New Pen(Color.Black)
        Dim WhiteLine As New Pen(Color.White)
        Dim My24Font As New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Point)
        Dim tiBlack As New SolidBrush(Color.White)
        Dim tiWhite As New SolidBrush(Color.Black)
        Dim tiRed As New SolidBrush(Color.LimeGreen)
        Dim tiGray As New SolidBrush(System.Drawing.SystemColors.Control)

        _TabRect = tabSetup.GetTabRect(4)
        g.FillRectangle(tiGray, _TabRect)

        ' If the selected page's Tag is below the current level, the selection moves to page 1
        ' before any header is drawn.
        If tabSetup.TabPages(tabSetup.SelectedIndex).Tag < CurrentPrivilegeLevel Then
            tabSetup.SelectedIndex = 1
        End If

        For i As Integer = 0 To 4
            _TabRect = tabSetup.GetTabRect(i)
            If tabSetup.TabPages(i).Tag >= CurrentPrivilegeLevel Then
                tabSetup.TabPages(i).Enabled = True
                ' The selected tab gets a lime-green fill, white text and a white right edge.
                ' Other allowed tabs get a gray fill, black text and a black edge. The brush names
                ' do not match their colors: tiBlack paints white and tiWhite paints black.
                If tabSetup.SelectedIndex = i Then
                    g.FillRectangle(tiRed, _TabRect)
                    g.DrawLine(WhiteLine, _TabRect.Right - 1, _TabRect.Top, _TabRect.Right - 1, _TabRect.Bottom - 1)
                    g.DrawString(tabSetup.TabPages(i).Text, My24Font, tiBlack, _TabRect.Left, _TabRect.Top + 2)
                    tabSetup.TabPages(i).Visible = True
                Else
                    g.FillRectangle(tiGray, _TabRect)
                    g.DrawLine(BlackLine, _TabRect.Right - 1, _TabRect.Top - 1, _TabRect.Right - 1, _TabRect.Bottom - 1)
                    g.DrawString(tabSetup.TabPages(i).Text, My24Font, tiWhite, _TabRect.Left, _TabRect.Top + 2)
                    tabSetup.TabPages(i).Visible = False
                End If
            Else
                g.FillRectangle(tiGray, _TabRect)
                tabSetup.TabPages(i).Enabled = False
                tabSetup.TabPages(i).Visible = False
            End If
        Next

        ' The pens, brushes and font are created on every draw and released here.
        BlackLine.Dispose()
        WhiteLine.Dispose()
        tiBlack.Dispose()
        tiWhite.Dispose()
        tiRed.Dispose()
        tiGray.Dispose()
        My24Font.Dispose()
    End Sub

    Private Sub cmdVol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVol.Click
        Try
            ' Opens the Windows volume mixer without waiting; a launch failure shows a message.
            Shell("sndvol32.exe", vbNormalFocus)
        Catch ex As Exception
            MsgBox("Error in Volume Control: " & ex.Message)
        End Try
    End Sub

    Private Sub tabController_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabController.Click

    End Sub

    Private Sub GroupBox9_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox9.Enter

    End Sub
End Class
End Namespace
