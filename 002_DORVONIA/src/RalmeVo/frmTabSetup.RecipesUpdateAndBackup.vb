Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Threading
Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set False at the start of LoadFile and True only after every load step has finished.
    ''' cmdLoad_Click reads it afterwards to decide whether to put back the previous recipe name.
    ''' </summary>
    Private mbRecipeLoadOk As Boolean

    ''' <summary>
    ''' Rebuilds the log filter list with six levels in a fixed order, so each index matches the
    ''' LogType case that selects it. With no logger the list shows NONE. A FilterLevel outside
    ''' these six cases leaves no item selected, because Items.Clear removes the old selection. The
    ''' same call also switches the maintenance controls on or off.
    ''' </summary>
    Private Sub RefreshLogFilter()
        With cmbLogFilter
            .Items.Clear()
            .Items.Add("NONE")
            .Items.Add("CRITICAL")
            .Items.Add("ERROR")
            .Items.Add("WARNING")
            .Items.Add("INFO")
            .Items.Add("DEBUG")

            If EvLogger Is Nothing Then
                .SelectedIndex = 0
            Else
                Select Case EvLogger.FilterLevel
                    Case B310CTRL.clsQUAVOVEXEventLogger.LogType.None
                        .SelectedIndex = 0
                    Case B310CTRL.clsQUAVOVEXEventLogger.LogType.Critical
                        .SelectedIndex = 1
                    Case B310CTRL.clsQUAVOVEXEventLogger.LogType.Error
                        .SelectedIndex = 2
                    Case B310CTRL.clsQUAVOVEXEventLogger.LogType.Warning
                        .SelectedIndex = 3
                    Case B310CTRL.clsQUAVOVEXEventLogger.LogType.Info
                        .SelectedIndex = 4
                    Case B310CTRL.clsQUAVOVEXEventLogger.LogType.Debug
                        .SelectedIndex = 5
                End Select
            End If

            ' A positive MaintModeTimer shows the log filter, DLL revision and status button and
            ' turns the maintenance button yellow with exit text. Zero or less hides them and
            ' restores the blue "Maintenance" button.
            If MaintModeTimer > 0 Then
                .Visible = True
                lblErLog.Visible = True
                cmdMaint.BackColor = System.Drawing.Color.Yellow
                cmdMaint.ForeColor = System.Drawing.Color.Black
                cmdMaint.Text = "Exit Maint. Mode"
                lblDLLRev.Visible = True
                btnStatus.Visible = True
                ' The button text names the action the next click takes, so it reads "Hide Status"
                ' while MainForm.StatusOn is True.
                If MainForm.StatusOn Then
                    btnStatus.Text = "Hide Status"
                Else
                    btnStatus.Text = "Show Status"
                End If
            Else
                .Visible = False
                lblErLog.Visible = False
                lblDLLRev.Visible = False
                cmdMaint.BackColor = System.Drawing.Color.MediumBlue
                cmdMaint.ForeColor = System.Drawing.Color.White
                cmdMaint.Text = "Maintenance"
                btnStatus.Visible = False
            End If
        End With
    End Sub


    ''' <summary>
    ''' Switches the screen to another unit. Pending edits can be saved first, and a locked
    ''' controller sends the user back to the status screen. Otherwise the unit's UnitIni values are
    ''' copied into the form's working fields and every section is redrawn from them.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        If bChanged Then

            ' Answering No keeps the pending edits unsaved, and the working fields below are then
            ' overwritten with the new unit's values.
            If MsgBox(RM.Rs("SVCHG"), MsgBoxStyle.YesNo, lblUnitType.Text) = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                SaveSettings()
                bChanged = False
            End If
        End If

        ' For a locked controller the form closes and the status screen is shown; none of the
        ' refresh steps below run.
        If objController(NewUnit).OITLocked Then
            Me.Close()
            MainForm.ChangeScreen(CurScreen.Status)
            Exit Sub
        End If

        'Get unit number and change unit configuration on screen
        GasMixMd = UnitIni(NewUnit).SSDOPort
        ' These fields, with GasMixMd just above, hold the working copy that the refresh routines
        ' below put into the controls.
        TMFCRange = UnitIni(NewUnit).TMFCRange
        TempName = UnitIni(NewUnit).UnitName
        TempType = UnitIni(NewUnit).UnitType
        VesselSize = UnitIni(NewUnit).VesselSize

        'Display setup data on screen
        If UnitIni(NewUnit).ControlMode = "Fermentation" Then
            ' Ferm is True only when ControlMode equals the text "Fermentation". Any other mode
            ' counts as non-fermentation.
            Ferm = True

        Else
            Ferm = False
        End If

        'Recipe update file

        FillRecipeLst()

        ' A stored RecipeFile of "None" is shown as a blank label. cmdSave_Click treats a blank
        ' label as no recipe loaded and asks for a new name.
        lblRecipeFile.Text = UnitIni(NewUnit).RecipeFile
        If lblRecipeFile.Text = "None" Then
            lblRecipeFile.Text = ""
        End If
        ' FillRecipeLst has just rebuilt the list, which SetSelectedRecipe needs in order to find
        ' the name. "None" is normally not in the *.rcp list, so nothing is selected.
        SetSelectedRecipe(UnitIni(NewUnit).RecipeFile)

        'Recipe update file end

        RefreshCycle()
        ' Each refresh call redraws one section of the setup screen from the fields set above.
        RefreshTMFC()
        RefreshOvly()
        RefreshAuxPh()
        RefreshController()
        RefreshLogFilter()
        FillVesselList()

        If Not Ferm Then
            RefreshCycle()

        End If

        SetLanguage()

        ' SCADAMode is stored starting at 1 while the list index starts at 0. For example,
        ' SCADAMode 2 selects index 1, and 0 or below selects the first entry.
        If MainIni.SCADAMode > 0 Then
            cmbSCADAMode.SelectedIndex = MainIni.SCADAMode - 1
        Else
            cmbSCADAMode.SelectedIndex = 0
        End If

        cmdSetTime.BackColor = Drawing.Color.MediumBlue

        ' Cleared last, so values written into controls during the refresh calls are not counted
        ' as user edits. Those writes can fire change handlers such as
        ' cmbVesselSize_SelectedIndexChanged.
        bChanged = False


    End Sub

    ''' <summary>
    ''' Each gas option button writes its eGasMix value straight into GasMixMd, the same field
    ''' ChangeUnitUpdate fills from the unit's SSDOPort setting.
    ''' </summary>
    Private Sub opt3GasCO2_Click(sender As Object, e As EventArgs) Handles opt3GasCO2.Click
        GasMixMd = eGasMix.GasCO2
    End Sub

    Private Sub opt3GasNH3_Click(sender As Object, e As EventArgs) Handles opt3GasNH3.Click
        GasMixMd = eGasMix.GasNH3
    End Sub

    ''' <summary>
    ''' Loads the selected .rcp file from the RECIPES folder as the unit's active configuration. The
    ''' new name is recorded first and put back if the load fails. The screen is then redrawn for
    ''' the same unit.
    ''' </summary>
    Private Sub cmdLoad_Click(sender As Object, e As EventArgs) Handles cmdLoad.Click
        '-------------------------------------------------------------------
        'Purpose:   Load recipe onto control module
        '-------------------------------------------------------------------
        'Arguments: None
        '-------------------------------------------------------------------
        Dim sFile As String
        Dim SelectedRecipe As String

        ' With no recipe selected, only the NOLD message is shown.
        If lstRecipes.SelectedIndex < 0 Then
            MsgBox(RM.Rs("NOLD"))
            Exit Sub
        End If

        SelectedRecipe = CStr(lstRecipes.SelectedItem)

        Try


            sFile = WRITEDRIVE & "RECIPES\" & SelectedRecipe

            ' The previous name is kept so it can be restored when LoadFile leaves mbRecipeLoadOk
            ' False.
            Dim sOldRecipe As String = UnitIni(miUnitNumber).RecipeFile
            lblRecipeFile.Text = SelectedRecipe
            UnitIni(miUnitNumber).RecipeFile = SelectedRecipe

            'Disable active vessel timer to avoid multi-threaded croscall issues
            MainForm.Timer1.Enabled = False
            ' LoadFile catches its own exceptions, so control returns here and the vessel timer is
            ' turned back on even after a failed load.
            LoadFile(sFile)
            If Not mbRecipeLoadOk Then UnitIni(miUnitNumber).RecipeFile = sOldRecipe

            'Re-enable the active vessel timer
            MainForm.Timer1.Enabled = True

            ' Redraws the screen from UnitIni. After a failed load this puts the label and list
            ' selection back to the restored old recipe name.
            ChangeUnitUpdate(miUnitNumber)

        Catch ex As Exception
            ' Errors here are written only to the memory log, with no message box.
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                              B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                              ex.Message & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the unit's active CONTROL file over the recipe file named on the label. With no name
    ''' on the label it goes to SaveRecipeAs instead.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        '-------------------------------------------------------------------
        'Purpose:   Save Recipe in memory to a file on hard drive
        '-------------------------------------------------------------------
        'Arguments: None
        '-------------------------------------------------------------------

        Dim sTarget As String
        Dim sSource As String

        Try

            If lblRecipeFile.Text = "" Then
                'Request name of Recipe if there is no loaded recipe
                SaveRecipeAs()
            Else
                'Save recipe in memory with existing file name at current directory

                sTarget = WRITEDRIVE & "RECIPES\" & lblRecipeFile.Text

                ' For unit 2, for example, the source is WRITEDRIVE & "Active\CONTROL2.CFG", the
                ' same file LoadFile overwrites when a recipe is loaded.
                sSource = ((WRITEDRIVE & "Active\CONTROL") & CStr(miUnitNumber) & ".CFG")

                ' Dir returns an empty string when the target is absent. An existing recipe file
                ' is deleted before the copy.
                If Dir(sTarget) <> "" Then
                    DeleteFile(sTarget)
                End If

                FileCopy(sSource, sTarget)

                ' The copy is flushed to disk before the confirmation message is shown.
                FlushFileToDisk(sTarget)

                MsgBox(RM.Rs("RCPSV") & " " & sTarget, MsgBoxStyle.Information, lblUnitType.Text)

            End If
        Catch ex As Exception
            ' A failed save is both shown to the user and written to the memory log.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR:Setup-RecipeSave")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                              B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                              ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the drop-down on a single click anywhere on the box.
    ''' </summary>
    Private Sub cmbVesselSize_Click(sender As Object, e As EventArgs) Handles cmbVesselSize.Click
        cmbVesselSize.DroppedDown = True
    End Sub

    Private Sub cmbVesselSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbVesselSize.SelectedIndexChanged
        ' Only a real change of index updates VesselSize and marks the screen changed. Setting the
        ' same index again leaves bChanged alone.
        If VesselSize <> cmbVesselSize.SelectedIndex() Then
            VesselSize = cmbVesselSize.SelectedIndex()
            bChanged = True
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected recipe file after confirmation, then rebuilds the list and restores the
    ''' selection.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        '-------------------------------------------------------------------
        'Purpose:   Delete recipe from file
        '-------------------------------------------------------------------
        'Arguments: None
        '-------------------------------------------------------------------
        Dim sFile As String
        Dim iAns As Long
        Dim SelectedRecipe As String

        If lstRecipes.SelectedIndex < 0 Then
            MsgBox(RM.Rs("NODEL"))
            Exit Sub
        End If

        SelectedRecipe = CStr(lstRecipes.SelectedItem)

        ' DefaultButton2 makes No the default answer, so pressing Enter does not delete.
        iAns = MsgBox(RM.Rs("CFDEL") & " " & SelectedRecipe & "?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Confirm Delete")
        Try
            If iAns = MsgBoxResult.Yes Then
                sFile = WRITEDRIVE & "RECIPES\" & SelectedRecipe
                DeleteFile(sFile)
                FillRecipeLst()
                ' If the deleted file was the one named on the label, the label is cleared, so a
                ' later Save asks for a new name. Otherwise the label's recipe is reselected,
                ' because FillRecipeLst cleared the selection.
                If lblRecipeFile.Text = SelectedRecipe Then
                    lblRecipeFile.Text = ""
                    lstRecipes.SelectedIndex = -1
                Else
                    SetSelectedRecipe(lblRecipeFile.Text)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR:Setup-RecipeDelete")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                              B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                              ex.Message & ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Lists the *.rcp files in WRITEDRIVE\RECIPES. The first Dir call starts the search with the
    ''' pattern, and each Dir() call without arguments returns the next match. An empty string ends
    ''' the search.
    ''' </summary>
    Private Sub FillRecipeLst()
        '-------------------------------------------------------------------
        'Purpose:   Fill list with recipe files
        '-------------------------------------------------------------------
        'Arguments: None
        '-------------------------------------------------------------------

        Dim FileExists As Boolean = True
        Dim FileName As String = ""
        Dim Directory As String
        Dim FilePath As String = ""

        Try
            lstRecipes.Items.Clear()

            Directory = WRITEDRIVE & "RECIPES\"

            FilePath = Directory & "*.rcp"

            FileName = Dir(FilePath, FileAttribute.Normal)

            ' An empty folder leaves the list empty and the loop never runs.
            If Len(FileName) = 0 Then
                FileExists = False
            Else
                lstRecipes.Items.Add(FileName)
            End If

            Do While FileExists
                FileName = Dir()
                If Len(FileName) = 0 Then
                    FileExists = False
                Else
                    lstRecipes.Items.Add(FileName)
                End If

            Loop
        Catch ex As Exception
            ' On an error the list keeps whatever names were added before it, and the error is
            ' shown and logged.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "ERROR:Directory")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                             B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                             ex.Message & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the selection first, so an empty name, an empty list or a name not found all leave
    ''' nothing selected. Otherwise the first exact match is selected.
    ''' </summary>
    Public Sub SetSelectedRecipe(ByVal FileName As String)

        Dim i As Integer

        lstRecipes.SelectedIndex = -1

        If FileName = "" Then Exit Sub
        If lstRecipes.Items.Count = 0 Then Exit Sub

        For i = 0 To lstRecipes.Items.Count - 1
            If lstRecipes.Items(i) = FileName Then
                lstRecipes.SelectedIndex = i
                Exit For
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Replaces the unit's active configuration with the given file. Files other than gsDefFile are
    ''' checked against the active file first. All 32 loops are removed, the file is copied over the
    ''' active CONTROL file, and UnitIni and the DLL are filled from it loop by loop.
    ''' </summary>
    Private Sub LoadFile(ByVal sFileName As String)
        '-------------------------------------------------------------------
        'Purpose:   Load control file from hard drive to memory
        '-------------------------------------------------------------------
        'Arguments: Name of file to load
        '-------------------------------------------------------------------
        Dim sBuffer As String
        Dim sActiveBuffer As String
        Dim pos As Integer
        Dim LoadWait As frmProgress = Nothing
        Dim i As Integer
        Dim FileAddress As String

        ' Any return before the end, including the compatibility checks, leaves this False for
        ' cmdLoad_Click.
        mbRecipeLoadOk = False
        Try

            If sFileName <> gsDefFile Then
                'Read and check new file to be loaded for
                'compatibility with the current unit type
                sBuffer = ReadTextFile(sFileName)

                'Look for unit name in new file
                FileAddress = WRITEDRIVE & "Active\CONTROL" & CStr(miUnitNumber) & ".CFG"

                sActiveBuffer = ReadTextFile(FileAddress)

                'Look for position of unit name
                pos = InStr(sBuffer, "UnitName")

                'Look for unit name at same position in active file
                If pos > 10 Then

                    ' Keeps the first pos characters: the text before "UnitName" plus its "U". For
                    ' example, with "UnitName" at position 25, the first 25 characters must appear
                    ' somewhere in the active file for the recipe to be accepted.
                    sBuffer = Microsoft.VisualBasic.Left(sBuffer, pos)
                    pos = InStr(sActiveBuffer, sBuffer)
                    If pos <= 0 Then
                        MsgBox("This recipe file does not match the current unit type.  The recipe cannot be loaded.")
                        Exit Sub
                    End If
                Else
                    ' Reached when "UnitName" is missing or starts within the first 10 characters.
                    MsgBox("This is not a valid recipe file.  The recipe cannot be loaded.")
                    Exit Sub
                End If
            End If


            'Begin Loading Process and set wait form during loading
            bNewCfgUnit = miUnitNumber

            'Remove existing recipe from active configuration
            LoadWait = New frmProgress
            LoadWait.Text = RM.Rs("LDRCP") & " " & sFileName
            LoadWait.lblStatus.Text = RM.Rs("RMVLP") & " " & "0"

            LoadWait.pbProgress.Minimum = 0
            ' Removal shows progress values 0 to 31 and sending shows 32 to 63, inside the range 0
            ' to 64.
            LoadWait.pbProgress.Maximum = 64
            LoadWait.pbProgress.Value = 0
            LoadWait.Show()
            LoadWait.Refresh()
            ' Removes loops 0 to 31 in order. Only the last call, for loop 31, passes True.
            For i = 0 To 31
                If (i < 31) Then
                    RemoveLoop(miUnitNumber, i, False)
                Else
                    RemoveLoop(miUnitNumber, i, True)
                End If
                LoadWait.pbProgress.Value = i
                LoadWait.lblStatus.Text = RM.Rs("RMVLP") & " " & CStr(i)
                LoadWait.Refresh()
            Next i

            'Remove trend data
            gobjLogger.InitializeTrendSettings(miUnitNumber)

            'Copy file to memory and fill process data from file
            FileAddress = WRITEDRIVE & "Active\CONTROL" & CStr(miUnitNumber) & ".CFG"

            ' The active file is replaced before ValidateConfigFile and FillUnitIni read it. These
            ' steps must stay in this order so UnitIni and the DLL get the new contents.
            DeleteFile(FileAddress)
            FileCopy(sFileName, FileAddress)
            ValidateConfigFile(miUnitNumber)

            FillUnitIni(miUnitNumber)

            SendUnitIniToDLL(miUnitNumber)

            'Send file data to DLL

            For i = 0 To 31
                ' Each of the 32 loops is sent in turn. The progress value is set to i and then to
                ' i + 32, and the second value is the one shown.
                SendFileDBtoDLL(miUnitNumber, i)
                LoadWait.pbProgress.Value = i

                LoadWait.lblStatus.Text = RM.Rs("LDLP") & " " & CStr(i)
                LoadWait.pbProgress.Value = i + 32
                LoadWait.Refresh()

            Next i


            ' bNewCfgUnit goes back to 255 here and in the catch block, so it holds miUnitNumber
            ' only while a load is running.
            bNewCfgUnit = 255
            mbRecipeLoadOk = True
        Catch ex As Exception
            bNewCfgUnit = 255
            ' Failures show the message with the stack trace and log it. mbRecipeLoadOk stays
            ' False.
            MsgBox(ex.Message & vbNewLine & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Recipe-LoadFile")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                              B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                              ex.Message & ex.StackTrace)
        Finally
            ' Closes the progress form on every path. On the early returns before it is created it
            ' is still Nothing.
            If Not LoadWait Is Nothing Then
                LoadWait.Close()
                LoadWait = Nothing
            End If
        End Try

    End Sub

    Private Sub cmdSvAs_Click(sender As Object, e As EventArgs) Handles cmdSvAs.Click
        '-------------------------------------------------------------------
        'Purpose:   Save recipe in memory with a user named file
        '-------------------------------------------------------------------
        'Arguments: None
        '-------------------------------------------------------------------

        SaveRecipeAs()

    End Sub


    Private Sub lblDLLRev_Click(sender As Object, e As EventArgs) Handles lblDLLRev.Click

    End Sub

    ''' <summary>
    ''' Installs a software update from a removable-drive folder. After confirmation it stops the
    ''' timers and the control bus, copies the folder into WRITEDRIVE\UPDATE and copies an updater
    ''' program to WRITEDRIVE. It then starts that program and ends this process.
    ''' </summary>
    Private Sub cmdUpdate_Click(sender As Object, e As EventArgs) Handles cmdUpdate.Click
        Dim FileName As String
        Dim Ans As Integer
        Dim FileSource As String
        Dim iVend As Integer
        Dim ExeTarget As String
        Dim iVersion As Integer
        Dim UpdateMessage As String

        If lstUpdateFiles.SelectedIndex < 0 Then Exit Sub

        'Check if updates folder exists
        If InStr(CStr(lstUpdateFiles.SelectedItem), "UPDATE_") <= 0 Then
            ' Only folders whose path contains "UPDATE_", as FillUpdateFilesList lists them, are
            ' accepted.
            MsgBox(RM.Rs("NOUPD"))
            Exit Sub
        End If

        Dim RevMsg As String = "Rev CGBLU50  02.02.0005"

        'Find the path to the new update files
        iVend = InStr(CStr(lstUpdateFiles.SelectedItem), "_V")
        If iVend > 0 Then
            FileName = Microsoft.VisualBasic.Right(lstUpdateFiles.SelectedItem, Len(lstUpdateFiles.SelectedItem) - iVend - 1)
        End If

        UpdateMessage = RM.Rs("CFUPD")

        UpdateMessage = UpdateMessage & vbNewLine & vbNewLine & RM.Rs("CFUP3") & "  " & RM.Rs("CFUP4")
        ' DefaultButton2 makes No the default answer.
        Ans = MsgBox(UpdateMessage, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question, "QUAVOVEX Software Update")
        If Ans <> MsgBoxResult.Yes Then Exit Sub

        Me.Refresh()

        'Disable other live threads
        bChanged = False
        ' Both the main form's timer and this form's timer are stopped, with short pauses around
        ' them, before the bus is paused and disposed.
        Thread.Sleep(100)
        MainForm.Timer1.Enabled = False
        Timer1.Enabled = False
        Thread.Sleep(300)

        If Not objControlBus Is Nothing Then
            objControlBus.PauseBusCommThread = True
            objControlBus.Dispose()
        End If

        frmWait = New frmProgress
        frmWait.Text = "QUAVOVEX Software Update"
        frmWait.lblStatus.Text = "Copying files - Please Wait..."
        frmWait.pbProgress.Minimum = 0
        frmWait.pbProgress.Maximum = 20
        frmWait.pbProgress.Value = 1
        frmWait.Show()
        frmWait.Refresh()

        ' The bus is closed by now, so a failed copy is shown and the program ends as it does
        ' after an update.
        Try
            ' The trailing backslash is needed because CopyFilesRecursive cuts the source path
            ' length off each full file path to get relative names.
            FileSource = CStr(lstUpdateFiles.SelectedItem) & "\"
            System.IO.Directory.CreateDirectory(WRITEDRIVE & "UPDATE\")
            frmWait.pbProgress.Value = 2
            frmWait.Refresh()

            CopyFilesRecursive(FileSource, WRITEDRIVE & "UPDATE\")


            'Copy the file to load to root directory of D drive
            ExeTarget = WRITEDRIVE & "NBSSOFTUPDATE.EXE"

            If System.IO.File.Exists(ExeTarget) Then System.IO.File.Delete(ExeTarget)
            With frmWait
                .pbProgress.Value = 20
                .Refresh()
            End With

            ' The updater from the copied package is used first. Otherwise the program looks in
            ' READDRIVE\DORVONIA for the highest unbroken NBSSOFTUPDATE<n>.EXE. For example, with
            ' files 1 and 2 present but not 3, NBSSOFTUPDATE2.EXE is used; with no numbered file,
            ' the plain NBSSOFTUPDATE.EXE is used.
            If System.IO.File.Exists(WRITEDRIVE & "UPDATE\DRIVE_C\DORVONIA\NBSSOFTUPDATE.EXE") Then
                FileSource = WRITEDRIVE & "UPDATE\DRIVE_C\DORVONIA\NBSSOFTUPDATE.EXE"
            Else
                'Look for a file in the base directory
                FileSource = READDRIVE & "DORVONIA\NBSSOFTUPDATE.EXE"
                iVersion = 1
                Do While System.IO.File.Exists(READDRIVE & "DORVONIA\NBSSOFTUPDATE" & CStr(iVersion) & ".EXE")
                    FileSource = READDRIVE & "DORVONIA\NBSSOFTUPDATE" & CStr(iVersion) & ".EXE"
                    iVersion = iVersion + 1
                Loop

            End If

            FileCopy(FileSource, ExeTarget)
        Catch ex As Exception
            ' The catch path shows the error, closes both forms and ends the process, so no path
            ' after the bus is disposed returns to normal operation.
            frmWait.Hide()
            MsgBox(ex.Message, MsgBoxStyle.Critical, "QUAVOVEX Software Update")
            Me.Close()
            MainForm.Close()
            End
        End Try

        'Launch new application
        frmWait.Hide()
        frmWait = Nothing

        ' Both forms are hidden before Shell starts the copied updater. Shell returns without
        ' waiting, after which the forms close and End terminates this process.
        Me.Visible = False
        MainForm.Visible = False

        'UPGRADE_WARNING: Shell has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DA25D95CB75"'
        Shell(ExeTarget, AppWinStyle.NormalFocus)

        'Exit now to restart with new software
        Me.Close()
        MainForm.Close()

        End
    End Sub

    ''' <summary>
    ''' Copies every file and subfolder from sSourcePath into sDestPath, deleting existing target
    ''' files first. Both paths must end with a backslash and sDestPath must already exist. Example:
    ''' source "E:\UPDATE_V2\" with file "E:\UPDATE_V2\A.DLL" gives the relative name "A.DLL".
    ''' Inside this method the local array Dir hides the VB Dir function.
    ''' </summary>
    Private Sub CopyFilesRecursive(ByVal sSourcePath As String, ByVal sDestPath As String)

        Dim Files() As String
        Dim iFile As Integer
        Dim sFileName As String
        Dim Dir() As String

        Files = System.IO.Directory.GetFiles(sSourcePath)
        If Files.GetLength(0) > 0 Then
            For iFile = 0 To Files.GetUpperBound(0)
                sFileName = Microsoft.VisualBasic.Right(Files(iFile), Len(Files(iFile)) - Len(sSourcePath))
                If System.IO.File.Exists(sDestPath & sFileName) Then System.IO.File.Delete(sDestPath & sFileName)
                FileCopy(Files(iFile), sDestPath & sFileName)
            Next
        End If

        Dir = System.IO.Directory.GetDirectories(sSourcePath)
        If Dir.GetLength(0) > 0 Then
            For iFile = 0 To Dir.GetUpperBound(0)
                ' Subfolder names get a trailing backslash, and each target folder is created
                ' before the recursive call needs it.
                sFileName = Microsoft.VisualBasic.Right(Dir(iFile), Len(Dir(iFile)) - Len(sSourcePath)) & "\"
                If Not System.IO.Directory.Exists(sDestPath & sFileName) Then
                    System.IO.Directory.CreateDirectory(sDestPath & sFileName)
                End If
                CopyFilesRecursive(Dir(iFile) & "\", sDestPath & sFileName)
            Next iFile
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the update folder list from removable drives other than A:, C: and D:. The update
    ''' button stays disabled unless FillUpdateFilesList finds a matching folder.
    ''' </summary>
    Private Sub UpdateDriveList()
        Dim Drive As String
        Dim Drives() As String
        Try
            lstUpdateFiles.SelectedIndex = -1
            lstUpdateFiles.Items.Clear()
            cmdUpdate.Enabled = False

            Drives = GetDriveList()
            For Each Drive In Drives
                If RemovableDriveType(Drive) = DRIVE_REMOVABLE AndAlso _
                (Drive <> "C:\" And Drive <> "D:\" And Drive <> "A:\") Then
                    FillUpdateFilesList(Drive)
                End If
            Next
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                              B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                              ex.Message & ex.StackTrace)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Walks the root entries of one drive with Dir and adds every entry whose uppercased name
    ''' contains "UPDATE_". The drive prefix is included, giving for example "E:\UPDATE_V2". Errors
    ''' such as a drive that is not ready are swallowed, so that drive adds nothing.
    ''' </summary>
    Private Sub FillUpdateFilesList(ByVal Drive As String)
        Dim Directory As String

        Try
            Directory = UCase(Dir(Drive, FileAttribute.Directory))

            Do While Directory <> ""
                If InStr(Directory, "UPDATE_") > 0 Then
                    lstUpdateFiles.Items.Add(Drive & Directory)
                    cmdUpdate.Enabled = True
                End If
                Directory = UCase(Dir())
            Loop
        Catch ex As Exception
            Directory = ""
        End Try


    End Sub

    ''' <summary>
    ''' Copies the checked sets to each existing removable drive other than A:, C: and D:. Recipes
    ''' go to RECIPES, the Active folder to ACTIVECFG and READDRIVE\DORVONIA to NBSCTLDIR. Progress
    ''' steps 1 to 3 are shown out of 4.
    ''' </summary>
    Private Sub BackupSelectedFiles()
        Dim Drive As String
        Dim Drives() As String

        Try
            Dim SaveOccured As Boolean = False
            Drives = GetDriveList()
            For Each Drive In Drives
                ' And is evaluated before AndAlso, so Directory.Exists runs only when all the
                ' drive tests pass.
                If RemovableDriveType(Drive) = DRIVE_REMOVABLE And _
                Drive <> "C:\" And Drive <> "D:\" And Drive <> "A:\" AndAlso _
                System.IO.Directory.Exists(Drive) Then
                    ' Any progress form still open is closed before a new one is made for this
                    ' drive.
                    If Not frmWait Is Nothing Then
                        frmWait.Close()
                        frmWait = Nothing
                    End If
                    frmWait = New frmProgress
                    frmWait.lblStatus.Text = "Saving Recipes"
                    frmWait.Text = "Saving Backup Files - Please Wait ..."
                    frmWait.pbProgress.Minimum = 0
                    frmWait.pbProgress.Maximum = 4
                    frmWait.pbProgress.Value = 1
                    frmWait.Show()
                    frmWait.Refresh()
                    If chkRecipes.Checked Then
                        If Not Directory.Exists(Drive & "RECIPES") Then
                            Directory.CreateDirectory(Drive & "RECIPES")
                        End If
                        CopyFilesRecursive(WRITEDRIVE & "RECIPES\", Drive & "RECIPES\")
                    End If
                    If chkConfig.Checked Then
                        frmWait.lblStatus.Text = "Saving Active Configuration"
                        frmWait.pbProgress.Value = 2
                        frmWait.Refresh()
                        If Not Directory.Exists(Drive & "ACTIVECFG") Then
                            Directory.CreateDirectory(Drive & "ACTIVECFG")
                        End If
                        CopyFilesRecursive(WRITEDRIVE & "Active\", Drive & "ACTIVECFG\")
                    End If
                    If chkBkupAll.Checked Then
                        frmWait.lblStatus.Text = "Saving Complete System Image"
                        frmWait.pbProgress.Value = 3
                        frmWait.Refresh()
                        If Not Directory.Exists(Drive & "NBSCTLDIR") Then
                            Directory.CreateDirectory(Drive & "NBSCTLDIR")
                        End If
                        CopyFilesRecursive(READDRIVE & "DORVONIA\", Drive & "NBSCTLDIR\")
                    End If
                    ' Set for each drive that qualifies, even when no box is checked, so the
                    ' insert-device message appears only when no drive qualifies.
                    SaveOccured = True
                    frmWait.Hide()
                    frmWait = Nothing
                End If
            Next
            If Not SaveOccured Then MsgBox("Insert the USB backup device before clicking Save.", MsgBoxStyle.OkOnly, "QUAVOVEX System Backup")
        Catch ex As Exception
            ' On an error the progress form is closed, and the error is shown and logged; any
            ' remaining drives are skipped.
            If Not frmWait Is Nothing Then
                frmWait.Close()
                frmWait = Nothing
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical, "QUAVOVEX System Backup")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.Error, _
                                                              B310CTRL.clsQUAVOVEXEventLogger.LogTargets.Memory, _
                                                              ex.Message & ex.StackTrace)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Shows the update group in place of the backup group and rescans the drives for update
    ''' folders.
    ''' </summary>
    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        grpBackup.Visible = False
        grpUpdate.Visible = True
        UpdateDriveList()

    End Sub
    Private Sub tabRegional_Click(sender As Object, e As EventArgs) Handles tabRegional.Click

    End Sub
End Class
End Namespace
