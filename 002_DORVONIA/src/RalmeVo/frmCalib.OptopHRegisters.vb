' Lets an engineer view and, in EngMaintMode, edit the registers and calibration values of the
' AUX_OP_H hardware module on this calibration form. RefreshOptopHparams decides which boxes are
' editable and fills them from the module on controller 0 and from the unit ini. Each box's Click
' handler exits while the box is ReadOnly, so that refresh decides whether clicking does anything.
' Byte registers go through EditByteRegister, which writes one module register. The six
' calibration boxes go through EditWordRegister, which resends all six scaled values to the
' current loop, after which the handler stores the raw number on the loop and persists it;
' btnExport writes every shown value to a text file.
Imports System.IO

Namespace RalmeVo
Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds a loop's name and number together with CalibEnable and DisplayString; ToString returns
    ''' only LoopName, so a list or combo box holding these items shows just the loop name.
    ''' </summary>
    Public Structure LpItems
        Public LoopName As String
        Public LPNum As Integer
        Public CalibEnable As Integer
        Public DisplayString As String
        Public Overrides Function ToString() As String
            Return LoopName
        End Function
    End Structure

#Region "Form-wide declarations"

#End Region

    ''' <summary>
    ''' Sets editability before loading values: in EngMaintMode the 18 register and calibration
    ''' boxes become writable on white, otherwise read-only on Gainsboro. Because every click
    ''' handler exits on ReadOnly, this is what gates editing. txtRAmpLo, txtRAmpHi, txtFWRev,
    ''' txtPhase and txtAmp are not touched here and keep their designer state.
    ''' </summary>
    Private Sub RefreshOptopHparams()

        ' Present Optop H parameters for editing
        If EngMaintMode = True Then

            txtSCur.ReadOnly = False
            txtSCur.BackColor = Color.White
            txtRCur.ReadOnly = False
            txtRCur.BackColor = Color.White
            txtModF.ReadOnly = False
            txtModF.BackColor = Color.White
            txtSamp.ReadOnly = False
            txtSamp.BackColor = Color.White
            txtAvg.ReadOnly = False
            txtAvg.BackColor = Color.White
            txtWDT.ReadOnly = False
            txtWDT.BackColor = Color.White
            txtSelfT.ReadOnly = False
            txtSelfT.BackColor = Color.White
            txtAPL.ReadOnly = False
            txtAPL.BackColor = Color.White
            txtSType.ReadOnly = False
            txtSType.BackColor = Color.White
            txtEcho.ReadOnly = False
            txtEcho.BackColor = Color.White
            txtMode.ReadOnly = False
            txtMode.BackColor = Color.White
            txtUID.ReadOnly = False
            txtUID.BackColor = Color.White
            txtCal1.ReadOnly = False
            txtCal1.BackColor = Color.White
            txtCal2.ReadOnly = False
            txtCal2.BackColor = Color.White
            txtCal3.ReadOnly = False
            txtCal3.BackColor = Color.White
            txtCal4.ReadOnly = False
            txtCal4.BackColor = Color.White
            txtCal5.ReadOnly = False
            txtCal5.BackColor = Color.White
            txtCal6.ReadOnly = False
            txtCal6.BackColor = Color.White

        Else

            txtSCur.ReadOnly = True
            txtSCur.BackColor = Color.Gainsboro
            txtRCur.ReadOnly = True
            txtRCur.BackColor = Color.Gainsboro
            txtModF.ReadOnly = True
            txtModF.BackColor = Color.Gainsboro
            txtSamp.ReadOnly = True
            txtSamp.BackColor = Color.Gainsboro
            txtAvg.ReadOnly = True
            txtAvg.BackColor = Color.Gainsboro
            txtWDT.ReadOnly = True
            txtWDT.BackColor = Color.Gainsboro
            txtSelfT.ReadOnly = True
            txtSelfT.BackColor = Color.Gainsboro
            txtAPL.ReadOnly = True
            txtAPL.BackColor = Color.Gainsboro
            txtSType.ReadOnly = True
            txtSType.BackColor = Color.Gainsboro
            txtEcho.ReadOnly = True
            txtEcho.BackColor = Color.Gainsboro
            txtMode.ReadOnly = True
            txtMode.BackColor = Color.Gainsboro
            txtUID.ReadOnly = True
            txtUID.BackColor = Color.Gainsboro
            txtCal1.ReadOnly = True
            txtCal1.BackColor = Color.Gainsboro
            txtCal2.ReadOnly = True
            txtCal2.BackColor = Color.Gainsboro
            txtCal3.ReadOnly = True
            txtCal3.BackColor = Color.Gainsboro
            txtCal4.ReadOnly = True
            txtCal4.BackColor = Color.Gainsboro
            txtCal5.ReadOnly = True
            txtCal5.BackColor = Color.Gainsboro
            txtCal6.ReadOnly = True
            txtCal6.BackColor = Color.Gainsboro

        End If

        ' When controller 0 has no AUX_OP_H module, every box keeps its previous text, but the
        ' editability set above still applies.
        Dim oHdwMod As B310CTRL.clsB310HdwModule = objController(0).HdwModules(B310CTRL.clsQUAVOVEXConst.UnitHardware.AUX_OP_H)

        If Not oHdwMod Is Nothing Then

            txtSCur.Text = oHdwMod.OptopHSensorCurrent
            txtRCur.Text = oHdwMod.OptopHReferenceCurrent
            txtModF.Text = oHdwMod.OptopHModulationFreq
            ' Unlike the other boxes, the sampling value comes from the unit ini rather than the
            ' module; txtSamp_Click saves it back to the same AuxpHMode key.
            txtSamp.Text = UnitIni(0).AuxpHMode
            txtAvg.Text = oHdwMod.OptopHAveraging
            txtWDT.Text = oHdwMod.OptopHWDTConfig
            txtSelfT.Text = oHdwMod.OptopHSelfTestConfig
            txtAPL.Text = oHdwMod.OptopHAPLConfig
            txtSType.Text = oHdwMod.OptopHSensorType
            txtEcho.Text = oHdwMod.OptopHEchoStatus
            txtMode.Text = oHdwMod.OptopHOperMode
            txtUID.Text = oHdwMod.OptopHUnitID
            txtRAmpLo.Text = oHdwMod.OptopHRefAmplitudeLow
            txtRAmpHi.Text = oHdwMod.OptopHRefAmplitudeHigh
            txtCal1.Text = oHdwMod.OptopHCalParam1
            txtCal2.Text = oHdwMod.OptopHCalParam2
            txtCal3.Text = oHdwMod.OptopHCalParam3
            txtCal4.Text = oHdwMod.OptopHCalParam4
            txtCal5.Text = oHdwMod.OptopHCalParam5
            txtCal6.Text = oHdwMod.OptopHCalParam6
            txtFWRev.Text = oHdwMod.OptopHFirmwareRev
            txtPhase.Text = oHdwMod.Raw_Phase
            txtAmp.Text = oHdwMod.Raw_Amp

        End If

    End Sub

    ''' <summary>
    ''' Besides the register write, the box text is copied into UnitIni(0) and saved to the ini
    ''' file. This runs whether or not the edit changed anything, so an unchanged or failed edit
    ''' saves the old value again.
    ''' </summary>
    Private Sub txtSamp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSamp.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)
        UnitIni(0).AuxpHMode = txtSamp.Text
        Call SaveControlIniValue(0, "AuxpHMode", txtSamp.Text)

    End Sub

    ''' <summary>
    ''' Edits one byte-wide module register named by the sender's Tag, which holds "address,label",
    ''' for example "12,Sensor Current" gives register 12 and the prompt label "Sensor Current". Any
    ''' exception, such as a non-numeric address or a failed write, is swallowed and the box is set
    ''' back to its old value.
    ''' </summary>
    Private Sub EditByteRegister(ByVal sender As Object)

        ' Captured before the Try, so the Catch always has the original text to put back.
        Dim stmp As String = sender.Text

        Try

            Dim s As String
            Dim I As Integer
            Dim RegNumb As Integer

            ' Obtain the register Tag and Old Value
            s = sender.Tag
            stmp = sender.Text      ' Old value

            ' Separate register address from its name
            I = InStr(s, ",")
            ' InStr is 1-based: 0 means the Tag has no comma and 1 means the address before it is
            ' empty. Both cases leave without showing the dialog or changing anything.
            If I <= 1 Then Exit Sub

            ' Implicit string-to-Integer conversion; a non-numeric address throws here and ends in
            ' the Catch. Example: Tag "5,Mode" gives I = 2, RegNumb 5 and label Right(s, 6 - 2) =
            ' "Mode".
            RegNumb = Strings.Left(s, I - 1)
            s = Strings.Right(s, Len(s) - I)

            ' Prompt user for input
            Dim frm As New frmInNumber
            frm.Visible = False
            ' The dialog is handed the box itself, and the comparison below relies on the dialog
            ' having updated sender.Text by the time it closes.
            frm.SetMasterCtl(sender)
            frm.SetUnitLoop(-1, -1)
            frm.IsPump(False)
            frm.SetExistingValue(strLabel:=s, strValue:=stmp)
            ' Limits the entry to one byte, 0 to 255.
            frm.SetLimits(0, 255)

            frm.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frm.Dispose()
            ' Only text that differs from the old value is written; an identical entry causes no
            ' hardware write.
            If Not sender.Text = stmp Then
                Globals.objController(0).HdwModules(B310CTRL.clsQUAVOVEXConst.UnitHardware.AUX_OP_H).WriteOptopHRegister(RegNumb, sender.Text)
            End If

        Catch ex As Exception
            ' Restore the old value
            sender.Text = stmp
        End Try

    End Sub

    ''' <summary>
    ''' Each byte-register box from here to txtUID follows the same pattern: it ignores clicks while
    ''' read-only, otherwise it edits the register whose address is in the box's Tag.
    ''' </summary>
    Private Sub txtSCur_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSCur.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtRCur_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRCur.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtModF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtModF.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtAvg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAvg.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtWDT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWDT.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtSelfT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSelfT.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtSType_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSType.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtAPL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAPL.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtEcho_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEcho.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMode.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    Private Sub txtUID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUID.Click

        If sender.ReadOnly Then Exit Sub
        Call EditByteRegister(sender)

    End Sub

    ''' <summary>
    ''' Same prompt flow as EditByteRegister, but with a 0 to 65535 limit. A changed value is not
    ''' written to a single register: all six calibration boxes are converted and sent together to
    ''' loop m_LoopNumber of unit 0, so the other five boxes must also hold numbers.
    ''' </summary>
    Private Sub EditWordRegister(ByVal sender As Object)

        Dim stmp As String = sender.Text

        Try

            Dim s As String
            Dim I As Integer
            Dim RegNumb As Integer

            ' Obtain the register Tag and Old Value
            s = sender.Tag
            stmp = sender.Text      ' Old value

            ' Separate register address from its name
            I = InStr(s, ",")
            ' As in EditByteRegister, a Tag without an address before its comma ends the edit with
            ' no dialog.
            If I <= 1 Then Exit Sub

            RegNumb = Strings.Left(s, I - 1)
            s = Strings.Right(s, Len(s) - I)

            ' Prompt user for input
            Dim frm As New frmInNumber
            frm.Visible = False
            frm.SetMasterCtl(sender)
            frm.SetUnitLoop(-1, -1)
            frm.IsPump(False)
            frm.SetExistingValue(strLabel:=s, strValue:=stmp)
            frm.SetLimits(0, 65535)

            frm.ShowDialog()
            frm.Dispose()
            If Not sender.Text = stmp Then
                ' The boxes hold scaled integers: Cal1 to Cal4 are divided by 100, Cal5 by 1 and
                ' Cal6 by 10, so "250" in txtCal1 sends 2.5 and "50" in txtCal6 sends 5.0. If any
                ' box is not numeric, CSng throws and only the edited box is restored.
                Globals.goLoops(0, m_LoopNumber).SendSSpHCalParams(CSng(txtCal1.Text) / 100, CSng(txtCal2.Text) / 100, CSng(txtCal3.Text) / 100, CSng(txtCal4.Text) / 100, CSng(txtCal5.Text) / 1, CSng(txtCal6.Text) / 10)
            End If


        Catch ex As Exception
            ' Restore the old value
            sender.Text = stmp
        End Try

    End Sub

    ''' <summary>
    ''' After the edit, the raw unscaled integer is stored on the loop and persisted twice: to the
    ''' database under the loop number, and to the calibration store under the loop's LpName. These
    ''' steps run even when the value did not change. txtCal2 to txtCal6 repeat this with their own
    ''' property and key names.
    ''' </summary>
    Private Sub txtCal1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCal1.Click

        If sender.ReadOnly Then Exit Sub
        Call EditWordRegister(sender)
        Globals.goLoops(0, m_LoopNumber).AgitBoostInc = CInt(txtCal1.Text)
        Call SaveDBValue(m_UnitNumber, m_LoopNumber, "AgitBoostInc", txtCal1.Text, False)
        Call SaveCalibrationValue(m_UnitNumber, Globals.goLoops(0, m_LoopNumber).LpName, "AgitBoostInc", txtCal1.Text)

    End Sub

    Private Sub txtCal2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCal2.Click

        If sender.ReadOnly Then Exit Sub
        Call EditWordRegister(sender)
        Globals.goLoops(0, m_LoopNumber).AgitBoostStart = CInt(txtCal2.Text)
        Call SaveDBValue(m_UnitNumber, m_LoopNumber, "AgitBoostStart", txtCal2.Text, False)
        Call SaveCalibrationValue(m_UnitNumber, Globals.goLoops(0, m_LoopNumber).LpName, "AgitBoostStart", txtCal2.Text)

    End Sub

    Private Sub txtCal3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCal3.Click

        If sender.ReadOnly Then Exit Sub
        Call EditWordRegister(sender)
        Globals.goLoops(0, m_LoopNumber).Sensitivity = CInt(txtCal3.Text)
        Call SaveDBValue(m_UnitNumber, m_LoopNumber, "Sensitivity", txtCal3.Text, False)
        Call SaveCalibrationValue(m_UnitNumber, Globals.goLoops(0, m_LoopNumber).LpName, "Sensitivity", txtCal3.Text)

    End Sub

    Private Sub txtCal4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCal4.Click

        If sender.ReadOnly Then Exit Sub
        Call EditWordRegister(sender)
        Globals.goLoops(0, m_LoopNumber).OnModeScale = CInt(txtCal4.Text)
        Call SaveDBValue(m_UnitNumber, m_LoopNumber, "OnModeScale", txtCal4.Text, False)
        Call SaveCalibrationValue(m_UnitNumber, Globals.goLoops(0, m_LoopNumber).LpName, "OnModeScale", txtCal4.Text)

    End Sub

    ''' <summary>
    ''' CInt rounds to a whole number before widening to Single, with halves going to even, so "7.5"
    ''' is stored as 8.
    ''' </summary>
    Private Sub txtCal5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCal5.Click

        If sender.ReadOnly Then Exit Sub
        Call EditWordRegister(sender)
        Globals.goLoops(0, m_LoopNumber).PumpMode = CSng(CInt(txtCal5.Text))
        Call SaveDBValue(m_UnitNumber, m_LoopNumber, "PumpMode", txtCal5.Text, False)
        Call SaveCalibrationValue(m_UnitNumber, Globals.goLoops(0, m_LoopNumber).LpName, "PumpMode", txtCal5.Text)

    End Sub

    ''' <summary>
    ''' As with PumpMode, a rounded whole number is stored on the loop, while the hardware received
    ''' this value divided by 10.
    ''' </summary>
    Private Sub txtCal6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCal6.Click

        If sender.ReadOnly Then Exit Sub
        Call EditWordRegister(sender)
        Globals.goLoops(0, m_LoopNumber).PWMPeriod = CSng(CInt(txtCal6.Text))
        Call SaveDBValue(m_UnitNumber, m_LoopNumber, "PWMPeriod", txtCal6.Text, False)
        Call SaveCalibrationValue(m_UnitNumber, Globals.goLoops(0, m_LoopNumber).LpName, "PWMPeriod", txtCal6.Text)

    End Sub

    ''' <summary>
    ''' Builds a plain-text report with a timestamped header and one "label: value" line per
    ''' displayed box, including the read-only ones, then asks for a file name and writes the
    ''' report.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click

        Dim sAll As String = "Presens Params Report - " & Now & ControlChars.CrLf & ControlChars.CrLf
        sAll &= "Sensor Current: " & txtSCur.Text & ControlChars.CrLf
        sAll &= "Reference Current: " & txtRCur.Text & ControlChars.CrLf
        sAll &= "Modulation Freq: " & txtModF.Text & ControlChars.CrLf
        sAll &= "Sampling Rate: " & txtSamp.Text & ControlChars.CrLf
        sAll &= "Averaging: " & txtAvg.Text & ControlChars.CrLf
        sAll &= "WDT Config: " & txtWDT.Text & ControlChars.CrLf
        sAll &= "Self-Test Config: " & txtSelfT.Text & ControlChars.CrLf
        sAll &= "APL Config: " & txtAPL.Text & ControlChars.CrLf
        sAll &= "Sensor Type: " & txtSType.Text & ControlChars.CrLf
        sAll &= "Echo Status: " & txtEcho.Text & ControlChars.CrLf
        sAll &= "Operating Mode: " & txtMode.Text & ControlChars.CrLf
        sAll &= "Unit ID: " & txtUID.Text & ControlChars.CrLf
        sAll &= "Reference Amp. Lo: " & txtRAmpLo.Text & ControlChars.CrLf
        sAll &= "Reference Amp. Hi: " & txtRAmpHi.Text & ControlChars.CrLf
        sAll &= "Cal Param 1: " & txtCal1.Text & ControlChars.CrLf
        sAll &= "Cal Param 2: " & txtCal2.Text & ControlChars.CrLf
        sAll &= "Cal Param 3: " & txtCal3.Text & ControlChars.CrLf
        sAll &= "Cal Param 4: " & txtCal4.Text & ControlChars.CrLf
        sAll &= "Cal Param 5: " & txtCal5.Text & ControlChars.CrLf
        sAll &= "Cal Param 6: " & txtCal6.Text & ControlChars.CrLf
        sAll &= "Firmware Rev: " & txtFWRev.Text & ControlChars.CrLf
        sAll &= "Amplitude: " & txtAmp.Text & ControlChars.CrLf
        sAll &= "Phase: " & txtPhase.Text & ControlChars.CrLf

        ' Prompt user for Filename
        Dim frm As New frmkbd
        ' frmkbd is bound to txtFName, and that box's text becomes the file name below.
        frm.SetExistingValue("Presens Params Filename", "")
        frm.SetMasterCtl(txtFName)
        frm.ShowDialog()

        Dim s As String = MaintKeyFile
        ' The output folder is the part of MaintKeyFile before "MaintFolder\MaintKey.lic". For
        ' "C:\Data\MaintFolder\MaintKey.lic", I = 9 and the file becomes "C:\Data\" & name &
        ' ".txt". If the marker is absent, nothing is written and no message is shown.
        Dim I As Integer = InStr(s, "MaintFolder\MaintKey.lic")
        If I > 0 Then
            s = Strings.Left(s, I - 1) & txtFName.Text & ".txt"
            ' Passing False overwrites, so an existing file with the same name is replaced rather
            ' than appended to.
            Dim oFile As New System.IO.StreamWriter(s, False)
            oFile.Write(sAll)
            oFile.Flush()
            oFile.Close()
        End If

    End Sub

End Class
End Namespace
