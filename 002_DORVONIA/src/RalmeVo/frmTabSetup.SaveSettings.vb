' Saves the setup tab of one unit and rebuilds that unit's loop configuration, and custom-draws
' the module status lists. SaveSettings asks for confirmation, then writes each setting both into
' the in-memory UnitIni(miUnitNumber) record and to the unit ini through SaveControlIniValue. It
' then copies the qualifying loops of goLoops into UserLoops, removes all 32 loop slots of the
' unit, and calls BuildCfgInfo to create the new configuration while a progress form shows each
' step. The three DrawItem handlers split pipe-delimited list items into fixed columns. The
' remaining handlers clear text selection on mouse move or open a number pad for the unit address.
Option Strict Off
Option Explicit On

Imports DORVONIA.RalmeVo
Imports B310CTRL

Namespace RalmeVo
Partial Public Class frmTabSetup
	Inherits System.Windows.Forms.Form
	
	' Hold the current number of TMFC channels, to detect changes
	
	' Holds the gas mixture mode, to detect changes
	
	' Holds the class variable Vessel Size integer, to detect changes
	
	' Holds the USB Temp Type (0=Thermistor, 1=4-20mA, 2=RTD
	
	' Holds the Port Assignments for the Single Source pH, CO2 and NH3
	
    ' Holds the unit ini array index for this tab

    Private Sub SaveSettings()

        Dim Answer As Short
        Dim StatBox As frmProgress
        Dim UC As Short
        Dim jx As Integer

        ' DefaultButton2 makes No the default button, so pressing Enter by accident cancels.
        ' Refresh repaints the form after the dialog closes and before the long rebuild starts.
        Answer = MsgBox(RM.Rs("CFSAV"), MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "Confirm Save Configuration")
        Refresh()
        If Answer = MsgBoxResult.No Then Exit Sub

        ' Each setting is set twice, once on the in-memory UnitIni entry and once in the ini
        ' through SaveControlIniValue, so the running program and the saved file agree.
        UnitIni(miUnitNumber).UnitType = TempType
        SaveControlIniValue(miUnitNumber, "UnitType", TempType)
        UnitIni(miUnitNumber).UnitName = txtUnitName.Text
        SaveControlIniValue(miUnitNumber, "UnitName", txtUnitName.Text)
        UnitIni(miUnitNumber).TMFCRange = TMFCRange
        SaveControlIniValue(miUnitNumber, "SSpHPort", TMFCRange)
        ' VesselSize stores the combo box index, not its text, so the order of the combo items
        ' sets the meaning of the saved number; it is -1 when nothing is selected.
        UnitIni(miUnitNumber).VesselSize = cmbVesselSize.SelectedIndex
        SaveControlIniValue(miUnitNumber, "VesselSize", cmbVesselSize.SelectedIndex)
        ' Unlike the fields around them, these three values are only set on the in-memory UnitIni
        ' record in this method. CInt raises an exception on empty or non-numeric text and rounds
        ' decimals to the nearest even integer, so "2.5" becomes 2 and "3.5" becomes 4.
        UnitIni(miUnitNumber).NumTMFCs = NumTMFC
        UnitIni(miUnitNumber).GasMixCycleTime = CInt(txtCyTime.Text)
        UnitIni(miUnitNumber).GasMixOffTime = CInt(txtOffTime.Text)
        ' ControlMode is set to "Cell Culture" whatever the form shows.
        UnitIni(miUnitNumber).ControlMode = "Cell Culture"
        SaveControlIniValue(miUnitNumber, "ControlMode", UnitIni(miUnitNumber).ControlMode)
        UnitIni(miUnitNumber).GasMixMode = GasMixMd
        ' The same GasMixMd value goes into both GasMixMode and SSDOPort, in memory and in the
        ' ini.
        UnitIni(miUnitNumber).SSDOPort = GasMixMd

        SaveControlIniValue(miUnitNumber, "GasMixMode", GasMixMd)
        SaveControlIniValue(miUnitNumber, "SSDOPort", GasMixMd)

        ' ScaleOption is kept as the number 1 or 0 in memory and written as the string "1" or "0".
        ' The same check box is passed to BuildCfgInfo at the end.
        If chkScale.Checked = True Then
            UnitIni(miUnitNumber).ScaleOption = 1
            SaveControlIniValue(miUnitNumber, "ScaleOption", "1")
        Else
            UnitIni(miUnitNumber).ScaleOption = 0
            SaveControlIniValue(miUnitNumber, "ScaleOption", "0")
        End If

        ' AuxpHMode is not changed on this tab; its current UnitIni value is only written back to
        ' the ini.
        SaveControlIniValue(miUnitNumber, "AuxpHMode", UnitIni(miUnitNumber).AuxpHMode)

        ' OvlyTMFC follows the check box, while OvlyMix is set to 1 whatever the form shows.
        If chkOvlTMFC.Checked = True Then
            UnitIni(miUnitNumber).OvlyTMFC = 1
        Else
            UnitIni(miUnitNumber).OvlyTMFC = 0
        End If
        UnitIni(miUnitNumber).OvlyMix = 1

        SaveControlIniValue(miUnitNumber, "OverlayTMFC", UnitIni(miUnitNumber).OvlyTMFC)
        SaveControlIniValue(miUnitNumber, "OverlayMix", UnitIni(miUnitNumber).OvlyMix)

        '**************New code for saving settings*************

        ' There are three distinct steps to configuring a controller after a user
        ' changes a setting on the setup tab.  First, save all current loop configuration
        ' settings in the appropriate data file based on the control loop's modules
        ' state (probe, maint, alarm, skipped).  Second, remove existing loops from
        ' the system.  Third, build a new config file from the appropriate ini values
        ' based on all the setup tabs.  A Work In Progress form is displayed, defined
        ' with a maximum step count of 32.  During the command to remove a specific
        ' loop, the progress bar value increments.

        StatBox = New frmProgress()
        ' The progress maximum of 32 matches the 32 loop slots removed below, so the bar moves one
        ' step per slot. The dialog text comes from RM.Rs by key.
        StatBox.Text = RM.Rs("NWCFG")
        StatBox.lblStatus.Text = RM.Rs("RMVLP") & " " & "0"
        StatBox.pbProgress.Minimum = 0
        StatBox.pbProgress.Maximum = 32
        StatBox.pbProgress.Value = 0
        StatBox.Show()
        StatBox.Refresh()

        ' The count restarts at zero, so UserLoops is refilled from index 0. Entries above the new
        ' count that are left over from an earlier save are not cleared here.
        UserLpCount = 0

        ' By looking only in goLoops, we are ignoring skipped loops that may be present
        ' in the config file.  Skipped loops are not loaded into the controller's
        ' collection!  Therefore, we are guaranteed to only resave active loops.
        For UC = 0 To 32 - 1
            '1. Save loop configuration settings to a control file based on the
            'loop type.

            If (goLoops(miUnitNumber, UC).LoopType = LpTypes.Probe_Gas And goLoops(miUnitNumber, UC).LpName <> "ExhstHtr") Or goLoops(miUnitNumber, UC).LoopType = LpTypes.Main_Heater Or goLoops(miUnitNumber, UC).LoopType = LpTypes.Skin_Heater Or goLoops(miUnitNumber, UC).LoopType = clsB310Loop.LpType.LT_SERIAL Then
                ' Only probe or gas loops other than "ExhstHtr", main heater, skin heater and
                ' serial instrument loops are copied into UserLoops. Every other loop type is still removed
                ' below without being saved.
                UserLoops(UserLpCount) = New clsLoopConfig(goLoops(miUnitNumber, UC).LpName)
                ' Field by field copy of the live loop's settings into the clsLoopConfig. Several
                ' property names differ between the two classes, for example ABSHighLimit becomes
                ' ABSHigh and PumpAssign becomes PumpAsgn, so check both sides when adding a
                ' field.
                UserLoops(UserLpCount).ABSAudible = goLoops(miUnitNumber, UC).ABSAudible
                UserLoops(UserLpCount).ABSEnable = goLoops(miUnitNumber, UC).ABSEnable
                UserLoops(UserLpCount).ABSHigh = goLoops(miUnitNumber, UC).ABSHighLimit
                UserLoops(UserLpCount).ABSLow = goLoops(miUnitNumber, UC).ABSLowLimit
                UserLoops(UserLpCount).AgitBoostInc = goLoops(miUnitNumber, UC).AgitBoostInc
                UserLoops(UserLpCount).AgitBoostStart = goLoops(miUnitNumber, UC).AgitBoostStart
                UserLoops(UserLpCount).CalFlowRate = goLoops(miUnitNumber, UC).PumpCalFlowRate
                UserLoops(UserLpCount).CalSpanGain = goLoops(miUnitNumber, UC).CalSpanGain
                UserLoops(UserLpCount).CascadeEnable = goLoops(miUnitNumber, UC).CascadeEnable
                UserLoops(UserLpCount).CascadeFrom = goLoops(miUnitNumber, UC).CascadeFrom
                UserLoops(UserLpCount).CascadeGain = goLoops(miUnitNumber, UC).CascadeGain
                UserLoops(UserLpCount).CascadeHighLimit = goLoops(miUnitNumber, UC).CascadeHiLim
                UserLoops(UserLpCount).CascadeLinear = goLoops(miUnitNumber, UC).CascLinear
                UserLoops(UserLpCount).CascadeLowLimit = goLoops(miUnitNumber, UC).CascadeLoLim
                UserLoops(UserLpCount).CascadeOffset = goLoops(miUnitNumber, UC).CascadeOffset
                UserLoops(UserLpCount).Deadband = goLoops(miUnitNumber, UC).DeadBand
                UserLoops(UserLpCount).DecimalPlaces = goLoops(miUnitNumber, UC).DecimalPlaces
                UserLoops(UserLpCount).DEVAudible = goLoops(miUnitNumber, UC).DEVAudible
                UserLoops(UserLpCount).DEVEnable = goLoops(miUnitNumber, UC).DEVEnable
                UserLoops(UserLpCount).DEVHigh = goLoops(miUnitNumber, UC).DEVHighLimit
                UserLoops(UserLpCount).DEVLow = goLoops(miUnitNumber, UC).DEVLowLimit
                UserLoops(UserLpCount).DisplayHighLimit = goLoops(miUnitNumber, UC).DisplayHighLimit
                UserLoops(UserLpCount).DisplayLowLimit = goLoops(miUnitNumber, UC).DisplayLowLimit
                UserLoops(UserLpCount).EnableCalibration = goLoops(miUnitNumber, UC).EnableCalibration
                UserLoops(UserLpCount).IGain = goLoops(miUnitNumber, UC).IGain
                UserLoops(UserLpCount).InputDevice = goLoops(miUnitNumber, UC).InputDevice
                UserLoops(UserLpCount).InputModule = goLoops(miUnitNumber, UC).InputModule
                UserLoops(UserLpCount).InputOffset = goLoops(miUnitNumber, UC).InputOffset
                UserLoops(UserLpCount).InputType = goLoops(miUnitNumber, UC).InputType
                UserLoops(UserLpCount).LoopType = goLoops(miUnitNumber, UC).LoopType
                UserLoops(UserLpCount).mAmp0To20 = goLoops(miUnitNumber, UC).mAmp0To20
                UserLoops(UserLpCount).NormConst = goLoops(miUnitNumber, UC).NormConst
                UserLoops(UserLpCount).OutputAction = goLoops(miUnitNumber, UC).OutputAction
                UserLoops(UserLpCount).OutputADevice = goLoops(miUnitNumber, UC).OutputADevice
                UserLoops(UserLpCount).OutputModuleA = goLoops(miUnitNumber, UC).OutputModuleA
                UserLoops(UserLpCount).OutputTypeA = goLoops(miUnitNumber, UC).OutputTypeA
                UserLoops(UserLpCount).PGain = goLoops(miUnitNumber, UC).PGain
                UserLoops(UserLpCount).PumpAsgn = goLoops(miUnitNumber, UC).PumpAssign
                UserLoops(UserLpCount).PumpMode = goLoops(miUnitNumber, UC).PumpMode
                UserLoops(UserLpCount).PWMPeriod = goLoops(miUnitNumber, UC).PWMPeriod

                Dim FileNameStr As String

                ' Only the file name part of SerialConfigFile is kept. Each pass drops everything
                ' up to and including the first backslash. For example, "C:\cfg\pump.ser" becomes
                ' "cfg\pump.ser" and then "pump.ser"; the loop stops when InStr returns 0.
                FileNameStr = goLoops(miUnitNumber, UC).SerialConfigFile

                ' An empty string or a name with no backslash leaves the loop after one pass
                ' unchanged. A path ending in a backslash ends up as an empty string.
                Do
                    jx = InStr(FileNameStr, "\")
                    If jx > 0 Then
                        FileNameStr = Microsoft.VisualBasic.Right(FileNameStr, Len(FileNameStr) - jx)
                    End If
                Loop Until jx = 0
                UserLoops(UserLpCount).SerialConfigFile = FileNameStr

                UserLoops(UserLpCount).Setpoint = goLoops(miUnitNumber, UC).SetPoint
                UserLoops(UserLpCount).SetpointHighLimit = goLoops(miUnitNumber, UC).SPHighLimit
                UserLoops(UserLpCount).SetpointLowLimit = goLoops(miUnitNumber, UC).SPLowLimit
                ' ShutDown is taken from the gAlmShut array by unit and slot, not from the loop
                ' object.
                UserLoops(UserLpCount).ShutDown = gAlmShut(miUnitNumber, UC)
                UserLoops(UserLpCount).TotalFlowRate = goLoops(miUnitNumber, UC).PumpTotalFlowRate
                UserLoops(UserLpCount).TrendColor = goLoops(miUnitNumber, UC).TrendColor
                UserLoops(UserLpCount).TrendHigh = goLoops(miUnitNumber, UC).TrendHighLimit
                UserLoops(UserLpCount).TrendLow = goLoops(miUnitNumber, UC).TrendLowLimit
                UserLoops(UserLpCount).Units = goLoops(miUnitNumber, UC).Units
                UserLoops(UserLpCount).ZeroStandard = goLoops(miUnitNumber, UC).ZeroStandard
                ' UserLpCount is advanced only for saved loops, so with 5 qualifying slots among
                ' 32, UserLoops holds entries 0 to 4 and UserLpCount ends at 5.
                UserLpCount = UserLpCount + 1

            End If

            '2.  Remove the existing loops from the system.
            If UC < 31 Then
                ' Every slot 0 to 31 is removed, whether or not it was saved above. The third
                ' argument is False for slots 0 to 30 and True only for the final slot 31.
                RemoveLoop(miUnitNumber, UC, False)
            Else
                RemoveLoop(miUnitNumber, UC, True)
            End If
            StatBox.lblStatus.Text = RM.Rs("RMVLP") & " " & UC
            ' The bar shows UC + 1, so after slot 31 it reaches 32, the maximum set above.
            StatBox.pbProgress.Value = UC + 1
            StatBox.Refresh()
        Next UC

        '3.  Build a new config file from the data in the INI and user
        'config files.
        StatBox.lblStatus.Text = "Building new config file."
        StatBox.Refresh()
        ' BuildCfgInfo runs only after all 32 slots are removed and UserLoops is filled. It gets
        ' the scale check box state directly, not the saved ScaleOption.
        StatBox.pbProgress.Value = 32
        BuildCfgInfo(miUnitNumber, chkScale.Checked)

        ' The progress form is closed and its reference cleared before the main form is updated.
        StatBox.Close()
        StatBox = Nothing

        'Forces screen switching code to start in a new mode in case
        'the system was in calibration when the setup screen
        'was used to change the system configuration
        CleanStartFlag = False

        ' The main window buttons are rebuilt after the new configuration exists. SynopticOn for
        ' this unit decides which button text is set.
        MainForm.ConfigureMainButtons()
        MainForm.SetMainButtonText(SynopticOn(miUnitNumber))

    End Sub


    ''' <summary>
    ''' These handlers have empty bodies, so changing these options or the off time does nothing
    ''' until SaveSettings reads the form.
    ''' </summary>
    Private Sub opt2Gas_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles opt2Gas.CheckedChanged
    End Sub

    Private Sub opt3GasCCpH_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles opt3GasCCpH.CheckedChanged
    End Sub
    Private Sub opt3GasCO2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles opt3GasCO2.CheckedChanged
    End Sub
    Private Sub opt3GasDO_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles opt3GasDO.CheckedChanged
    End Sub
    Private Sub opt3GasNH3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles opt3GasNH3.CheckedChanged
    End Sub
    Private Sub opt4Gas_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles opt4Gas.CheckedChanged
    End Sub

    Private Sub optDualpH_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDualpH.CheckedChanged
    End Sub

    Private Sub optO2Enrh_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optO2Enrh.CheckedChanged
    End Sub

    Private Sub optRedox_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optRedox.CheckedChanged
    End Sub

    Private Sub txtOffTime_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtOffTime.TextChanged
    End Sub

    ''' <summary>
    ''' Setting SelectionLength to 0 on every mouse move clears any highlighted text in the box
    ''' while the pointer moves over it. The other MouseMove handlers below do the same for their
    ''' own boxes.
    ''' </summary>
    Private Sub txtAMPM_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtAMPM.MouseMove
        txtAMPM.SelectionLength = 0
    End Sub

    Private Sub txtCyTime_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtCyTime.MouseMove
        txtCyTime.SelectionLength = 0
    End Sub

    Private Sub txtDay_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtDay.MouseMove
        txtDay.SelectionLength = 0
    End Sub

    Private Sub txtHours_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtHours.MouseMove
        txtHours.SelectionLength = 0
    End Sub

    Private Sub txtMins_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtMins.MouseMove
        txtMins.SelectionLength = 0
    End Sub

    Private Sub txtMonth_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtMonth.MouseMove
        txtMonth.SelectionLength = 0
    End Sub

    Private Sub txtOffTime_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtOffTime.MouseMove
        txtOffTime.SelectionLength = 0
    End Sub

    Private Sub txtUnitID_Click1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUnitID.Click
        Dim NumberForm As frmInNumber

        ' The number pad is hidden while it is set up, then shown modally, so this handler waits
        ' until the user closes it. SetLimits allows addresses 0 to 31. SetMasterCtl points the
        ' pad at txtUnitID, and SetExistingValue seeds it with the current text.
        NumberForm = New frmInNumber()
        NumberForm.Visible = False
        NumberForm.SetMasterCtl(txtUnitID)
        NumberForm.SetUnitLoop(0, 255)
        NumberForm.SetLimits(0, 31)
        NumberForm.IsPump(False)
        NumberForm.SetExistingValue("Unit Multidrop Address", txtUnitID.Text)
        NumberForm.SetChangeItem(255)
        NumberForm.ShowDialog()
        ' The pad is disposed after ShowDialog returns. SetupSCADAInterface then runs every time,
        ' whether or not the address changed.
        NumberForm.Dispose()
        SetupSCADAInterface()
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is wired to txtUnitID, and the one below is wired to
    ''' txtCompName.
    ''' </summary>
    Private Sub txtPort_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtUnitID.MouseMove
        txtUnitID.SelectionLength = 0
    End Sub

    Private Sub txtUnitID_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtCompName.MouseMove
        txtCompName.SelectionLength = 0
    End Sub

    Private Sub txtUnitName_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtUnitName.MouseMove
        txtUnitName.SelectionLength = 0
    End Sub

    Private Sub txtYear_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles txtYear.MouseMove
        txtYear.SelectionLength = 0
    End Sub

    Private Sub Unit1Modules_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Unit1Modules.DrawItem
        Dim Pos As Integer
        Dim MyFont As String
        Dim FontObj As Font
        Dim BrushObj, BackBrushObj As Brush
        Dim TextRect As Rectangle
        Dim DispStr As String

        ' A font and two brushes are created on every draw call and disposed at the end. Selected
        ' rows get white text on blue, other rows black text on gainsboro.
        FontObj = New Font("Arial", 11, FontStyle.Bold)
        If Unit1Modules.GetSelected(e.Index) = True Then
            BrushObj = New SolidBrush(Color.White)
            BackBrushObj = New SolidBrush(Color.Blue)
        Else
            BrushObj = New SolidBrush(Color.Black)
            BackBrushObj = New SolidBrush(Color.Gainsboro)
        End If

        ' sender is declared as Object, so GetItemRectangle is late bound, which Option Strict Off
        ' allows.
        TextRect = sender.GetItemRectangle(e.Index)

        ' Paint the background
        e.Graphics.FillRectangle(BackBrushObj, TextRect)

        ' Item 0 is a header row. The Good and Errors headings appear only while MaintModeTimer is
        ' above zero, matching the data columns drawn further down.
        If e.Index = 0 Then
            e.Graphics.DrawString("Module", FontObj, BrushObj, TextRect.Left + 2, TextRect.Top)
            e.Graphics.DrawString("Status", FontObj, BrushObj, TextRect.Left + 142, TextRect.Top)
            If MaintModeTimer > 0 Then
                e.Graphics.DrawString("Good", FontObj, BrushObj, TextRect.Left + 210, TextRect.Top)
                e.Graphics.DrawString("Errors", FontObj, BrushObj, TextRect.Left + 280, TextRect.Top)
            End If
        ElseIf e.Index < Unit1Modules.Items.Count Then
            ' Items are parsed as pipe-delimited fields, each ending in "|". In this list the
            ' first field is skipped and never drawn. For example, "X|Pump|OK|10|0|" draws Pump at
            ' x+2, OK at x+142, and, while MaintModeTimer is above zero, 10 at x+210 and 0 at
            ' x+280.
            DispStr = Unit1Modules.Items(e.Index)
            Pos = InStr(DispStr, "|")
            ' Pos > 1 requires a non-empty field. An empty field, a leading "|", leaves DispStr
            ' unchanged, so every later check also sees Pos = 1 and nothing more is drawn on that
            ' row.
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If

            ' Get the first field...the Module Name
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 2, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If

            ' Get the status
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                ' A status containing "UC" starts at x+100 instead of x+142.
                If InStr(MyFont, "UC") > 0 Then
                    e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 100, TextRect.Top)
                Else
                    e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 142, TextRect.Top)
                End If
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If


            ' A field is drawn only if a "|" follows it, so an errors value without a trailing
            ' pipe is not shown.
            If MaintModeTimer > 0 Then
                ' Get the number of good reads
                Pos = InStr(DispStr, "|")
                If Pos > 1 Then
                    MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                    e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 210, TextRect.Top)
                    DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
                End If

                ' Get the number of errors
                Pos = InStr(DispStr, "|")
                If Pos > 1 Then
                    MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                    e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 280, TextRect.Top)
                End If
            End If

        End If

        ' Font and brushes are released on every path through the handler, including the header
        ' row and rows that draw nothing.
        FontObj.Dispose()
        BrushObj.Dispose()
        BackBrushObj.Dispose()


    End Sub

    ''' <summary>
    ''' This handler draws Unit2Modules. It uses a 9 point font, and its items have no leading
    ''' field, so the module name is the first field. The Good and Errors columns are always drawn
    ''' here, not only while MaintModeTimer is above zero.
    ''' </summary>
    Private Sub Unit2Modules_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Unit2Modules.DrawItem
        Dim Pos As Integer
        Dim MyFont As String
        Dim FontObj As Font
        Dim BrushObj, BackBrushObj As Brush
        Dim TextRect As Rectangle
        Dim DispStr As String

        FontObj = New Font("Arial", 9, FontStyle.Bold)
        If Unit2Modules.GetSelected(e.Index) = True Then
            BrushObj = New SolidBrush(Color.White)
            BackBrushObj = New SolidBrush(Color.Blue)
        Else
            BrushObj = New SolidBrush(Color.Black)
            BackBrushObj = New SolidBrush(Color.Gainsboro)
        End If

        TextRect = sender.GetItemRectangle(e.Index)

        ' Paint the background
        e.Graphics.FillRectangle(BackBrushObj, TextRect)

        If e.Index = 0 Then
            e.Graphics.DrawString("Module", FontObj, BrushObj, TextRect.Left + 2, TextRect.Top)
            e.Graphics.DrawString("Status", FontObj, BrushObj, TextRect.Left + 122, TextRect.Top)
            e.Graphics.DrawString("Good", FontObj, BrushObj, TextRect.Left + 182, TextRect.Top)
            e.Graphics.DrawString("Errors", FontObj, BrushObj, TextRect.Left + 232, TextRect.Top)
        ElseIf e.Index < Unit2Modules.Items.Count Then
            ' Example: "Pump|OK|10|0|" draws Pump at x+2, OK at x+122, 10 at x+182 and 0 at x+242.
            ' As in Unit1, an empty field stops all later columns on that row.
            DispStr = Unit2Modules.Items(e.Index)
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 2, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If

            ' Get the status
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 122, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If

            ' Get the number of good reads
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 182, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If


            ' Get the number of errors
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 242, TextRect.Top)
            End If
        End If

        FontObj.Dispose()
        BrushObj.Dispose()
        BackBrushObj.Dispose()

    End Sub

    ''' <summary>
    ''' This handler draws Unit3Modules with the same parsing, fonts and column positions as the
    ''' Unit2Modules handler, so layout changes should be made in both.
    ''' </summary>
    Private Sub Unit3Modules_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Unit3Modules.DrawItem
        Dim Pos As Integer
        Dim MyFont As String
        Dim FontObj As Font
        Dim BrushObj, BackBrushObj As Brush
        Dim TextRect As Rectangle
        Dim DispStr As String

        FontObj = New Font("Arial", 9, FontStyle.Bold)
        If Unit3Modules.GetSelected(e.Index) = True Then
            BrushObj = New SolidBrush(Color.White)
            BackBrushObj = New SolidBrush(Color.Blue)
        Else
            BrushObj = New SolidBrush(Color.Black)
            BackBrushObj = New SolidBrush(Color.Gainsboro)
        End If

        TextRect = sender.GetItemRectangle(e.Index)

        ' Paint the background
        e.Graphics.FillRectangle(BackBrushObj, TextRect)

        If e.Index = 0 Then
            e.Graphics.DrawString("Module", FontObj, BrushObj, TextRect.Left + 2, TextRect.Top)
            e.Graphics.DrawString("Status", FontObj, BrushObj, TextRect.Left + 122, TextRect.Top)
            e.Graphics.DrawString("Good", FontObj, BrushObj, TextRect.Left + 182, TextRect.Top)
            e.Graphics.DrawString("Errors", FontObj, BrushObj, TextRect.Left + 232, TextRect.Top)
        ElseIf e.Index < Unit3Modules.Items.Count Then
            ' Each field needs a trailing "|" and a non-empty value to be drawn, so "Pump||10|0|"
            ' shows only Pump.
            DispStr = Unit3Modules.Items(e.Index)
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 2, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If

            ' Get the status
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 122, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If

            ' Get the number of good reads
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 182, TextRect.Top)
                DispStr = Microsoft.VisualBasic.Right(DispStr, Len(DispStr) - Pos)
            End If


            ' Get the number of errors
            Pos = InStr(DispStr, "|")
            If Pos > 1 Then
                MyFont = Microsoft.VisualBasic.Left(DispStr, Pos - 1)
                e.Graphics.DrawString(MyFont, FontObj, BrushObj, TextRect.Left + 242, TextRect.Top)
            End If
        End If

        ' These objects are created fresh on every redraw, so they must be disposed here on every
        ' call.
        FontObj.Dispose()
        BrushObj.Dispose()
        BackBrushObj.Dispose()

    End Sub
End Class
End Namespace
