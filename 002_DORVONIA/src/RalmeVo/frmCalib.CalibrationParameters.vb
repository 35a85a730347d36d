Option Strict Off
Option Explicit On 
Imports B310CTRL
Namespace RalmeVo
Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form
    ' This form provides the user with the ability to calibrate
    'the selected CG loop by adjusting various controls

    Const iSENS As Integer = 22

    Private Sub frmCalib_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If EvLogger IsNot Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Debug, clsQUAVOVEXEventLogger.LogTargets.File, "frmCalib Activate")

        ' 255 lies outside the 0 to 31 loop range scanned elsewhere and marks that no loop is
        ' selected. It is reset on every activation and unit change.
        m_LoopNumber = 255

        lblLoop.Text = ""
        txtCV.Text = ""

        ' This only ever sets the flag. It is cleared when the form is hidden.
        If MaintModeTimer > 0 Then mbEnCalTMFC = True ' Enable CalT and N2 if is in maint mode (Maint Timer greater than zero)

        FillCAL()

        FillControls()
        Panel1.Visible = True

        lblRawCnt.BackColor = Color.Gainsboro

        'GSE GSE Button
        cmdGSESetup.Visible = False
        ' The scale buttons start hidden on every activation.
        cmdGSEDef.Visible = False

        lblFocus.Select()

        'Dont start the timer till after fillcal because of defaulted lblcv text value

        Timer1.Enabled = True
        Timer1.Start()
    End Sub

#Region " Calibration parameters "
    'the following procedures handle enabling the CalT switch and CalN2 setting when the CV text box is clicked
    Private Sub txtCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCV.Click
        Dim frm As frmInNumber
        Dim sBuf As String

        Try
            ' A Gainsboro background marks the field as read-only, so the click only moves focus
            ' away and no entry dialog opens.
            If txtCV.BackColor.ToString = Color.Gainsboro.ToString Then
                lblFocus.Select()
                Exit Sub
            End If

            'disable this text box if calibration has not been done yet.
            If m_LoopNumber < 32 Or m_LoopNumber = 255 Then
                Exit Sub
            End If

            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

            frm.SetMasterCtl(txtCV)                          'Control to put input number into
            frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
            frm.IsPump(False)

            sBuf = lblLoop.Text
            frm.SetExistingValue(sBuf, txtCV.Text)           'caption, current contents
            frm.SetChangeItem(iSENS)                         'item is one of those verified in ValidateChange()
            frm.ShowDialog()
            frm.Dispose()
            lblFocus.Select()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textZero")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub cmdN2Off_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdN2Off.Click
        Dim N As Integer

        ' The button colours record only which button was pressed last. They are not read back
        ' from the loops.
        cmdN2ON.BackColor = clrInnerButtonBack
        cmdN2ON.ForeColor = clrInnerButtonFore
        cmdN2Off.BackColor = clrInnerButtonSelBack
        cmdN2Off.ForeColor = clrInnerButtonSelFore

        'close all N2 valves thats in CAL-n2 mode
        For N = 0 To 31
            If Globals.goLoops(0, N).LoopType = LpTypes.CapLoop Then
                Module1.ChangeControlMode(m_UnitNumber, N, 0)
                If Globals.goLoops(0, N).OutputADevice = 1 Then
                    Module1.ChangeSetPoint(m_UnitNumber, N, 0)
                End If
            End If
        Next
    End Sub

    Private Sub cmdN2ON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdN2ON.Click
        Dim N As Integer

        cmdN2ON.BackColor = clrInnerButtonSelBack
        cmdN2ON.ForeColor = clrInnerButtonSelFore
        cmdN2Off.BackColor = clrInnerButtonBack
        cmdN2Off.ForeColor = clrInnerButtonFore

        'open all N2 valves thats in CAL-n2 mode
        For N = 0 To 31
            If Globals.goLoops(0, N).LoopType = LpTypes.CapLoop Then
                If Globals.goLoops(0, N).OutputADevice = 1 Then
                    Module1.ChangeControlMode(m_UnitNumber, N, 2)
                    Module1.ChangeSetPoint(m_UnitNumber, N, 100)
                Else
                    Module1.ChangeControlMode(m_UnitNumber, N, 0)
                End If
            End If
        Next
    End Sub

    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        ' NewUnit is the CG unit number

        If objController(NewUnit).OITLocked Then  ' is OIT showing?
            Close()
            MainForm.ChangeScreen(0)
            Exit Sub
        Else
            m_UnitNumber = NewUnit

            FillControls()

            ' Clears the loop selection and the span and zero text so values from the previous
            ' unit are not shown against the new one.
            lblLoop.Text = ""
            m_LoopNumber = 255

            txtSpan.Text = ""
            txtZero.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' First step of a two-click sequence: arms state 1 and loads 14 into miEnTimer. Clicking again
    ''' restarts the sequence at state 1.
    ''' </summary>
    Private Sub lblCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCV.Click
        miEnState = 1
        miEnTimer = 14
    End Sub

    Private Sub lblRawCounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRawCounts.Click
        ' Advances only when lblCV was clicked first. Out of order, the click does nothing.
        If miEnState = 1 Then miEnState = 2
    End Sub

    Private Sub lblCalLoop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCalLoop.Click
    End Sub

    Private Sub txtCV_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCV.TextChanged

    End Sub

    Private Sub txtCV_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtCV.MouseMove
        ' Clears any highlight while the mouse moves over the field, since values are entered
        ' through the number dialog and not typed.
        txtCV.SelectionLength = 0
    End Sub

    Private Sub txtSpan_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSpan.MouseMove
        txtSpan.SelectionLength = 0
    End Sub

    Private Sub txtZero_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtZero.MouseMove
        txtZero.SelectionLength = 0
    End Sub

    'Panel4 showing digital value selections for STR/V
    '            Row 708 - ' Panel 4 controls
    Private Sub ShowPanel4()
        ' Shows stored loop values unscaled for editing. For example, AgitBoostInc 1250 shows as
        ' 12.50 and PWMPeriod 370 shows as 37.0. The factors must match those used in cmdPrbSet.
        Dim iLoop, PmpMode, pH0, sens, imin, imax As Single
        iLoop = m_LoopNumber
        imax = CSng(Globals.goLoops(0, iLoop).AgitBoostInc / 100)
        txtIMax.Text = Format(imax, "#0.00")
        imin = CSng(Globals.goLoops(0, iLoop).AgitBoostStart / 100)
        txtIMin.Text = Format(imin, "#0.00")
        sens = CSng(Globals.goLoops(0, iLoop).Sensitivity / 100)
        txtdpH.Text = Format(sens, "#0.00")
        pH0 = CSng(Globals.goLoops(0, iLoop).OnModeScale / 100)
        txtpH0.Text = Format(pH0, "#0.00")
                '            Row 720 - Cal T
        PmpMode = CSng(Globals.goLoops(0, iLoop).PumpMode / 1)
        txtCalT.Text = Format(PmpMode, "##0.0")
                '            Row 721 - Comp T
        If MaintModeTimer > 0 Then
          txtCompT.Text = Format(CSng(Globals.goLoops(0, iLoop).PWMPeriod / 10#), "##0.0")
        Else
          txtCompT.Text = "37.0"
        End If
        Panel4.Visible = True
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Only hides the panel. Edits not sent with cmdPrbSet stay in the text boxes and are
        ' reloaded by the next ShowPanel4.
        Panel4.Visible = False
    End Sub

    'Panel 4 textbox controls
    Private Sub txtIMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIMax.Click
        Dim frm As frmInNumber
        Dim sBuf As String
        Try
            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

            frm.SetMasterCtl(txtIMax)                        'Control to put input number into
            frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
            frm.IsPump(False)
            sBuf = "I max"
      frm.SetExistingValue(sBuf, txtIMax.Text)           'caption, current contents
      frm.SetChangeItem(-1)              'item is put in LoopScreen DB
      ' The entry dialog clips to 0 to 100, the same range cmdPrbSet checks.
      frm.SetLimits(0, 100)             'values clipped to range
      frm.ShowDialog()
      frm.Dispose()
      lblFocus.Select()
    Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textIMax")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub txtIMin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIMin.Click
        Dim frm As frmInNumber
        Dim sBuf As String
        Try
            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

      frm.SetMasterCtl(txtIMin)                        'Control to put input number into
      frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
      frm.IsPump(False)
      sBuf = "I min"
      frm.SetExistingValue(sBuf, txtIMin.Text)           'caption, current contents
      frm.SetChangeItem(-1)              'item is put in LoopScreen DB
      frm.SetLimits(0, 100)             'values clipped to range
      frm.ShowDialog()
      frm.Dispose()
      lblFocus.Select()
    Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textIMin")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub txtdpH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtdpH.Click
        Dim frm As frmInNumber
        Dim sBuf As String
        Try
            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

      frm.SetMasterCtl(txtdpH)                        'Control to put input number into
      frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
      frm.IsPump(False)
      sBuf = "dpH"
      frm.SetExistingValue(sBuf, txtdpH.Text)           'caption, current contents
      frm.SetChangeItem(-1)              'item is put in LoopScreen DB
      frm.SetLimits(0, 100)             'values clipped to range
      frm.ShowDialog()
      frm.Dispose()
      lblFocus.Select()
    Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textdpH")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub txtpH0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtpH0.Click
        Dim frm As frmInNumber
        Dim sBuf As String
        Try
            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

      frm.SetMasterCtl(txtpH0)                        'Control to put input number into
      frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
      frm.IsPump(False)
      sBuf = "pH0"
      frm.SetExistingValue(sBuf, txtpH0.Text)           'caption, current contents
      frm.SetChangeItem(-1)              'item is put in LoopScreen DB
      ' The pH0 range 0 to 14 here matches the check in cmdPrbSet.
      frm.SetLimits(0, 14)             'values clipped to range
      frm.ShowDialog()
      frm.Dispose()
      lblFocus.Select()
    Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textpH0")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

  Private Sub cmdPrbSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrbSet.Click

    Dim value As Single
    Dim text As String
    Dim kLoop As Int32 = m_LoopNumber
    If kLoop < 0 Or kLoop > 31 Then Exit Sub
    ' The loop name is read once here and used as the key for every calibration record below.
    Dim Name As String = goLoops(0, kLoop).LpName

    ' All six fields are checked before anything is written, so one bad field aborts with nothing
    ' stored. Keep the checks ahead of the stores.
    If IsNumeric(txtIMax.Text) = True Then
      value = CSng(txtIMax.Text)
      If (value < 0) Or (value > 100) Then
        MsgBox("I-Max value must be between 0 and 100", MsgBoxStyle.OkOnly)
        Exit Sub
      End If
    Else
      MsgBox("I-Max value is not numeric - operation aborted.", MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    If IsNumeric(txtIMin.Text) = True Then
      value = CSng(txtIMin.Text)
      If (value < 0) Or (value > 100) Then
        MsgBox("I-Min value must be between 0 and 100", MsgBoxStyle.OkOnly)
        Exit Sub
      End If
    Else
      MsgBox("I-Min value is not numeric - operation aborted.", MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    If IsNumeric(txtdpH.Text) = True Then
      value = CSng(txtdpH.Text)
      If (value < 0) Or (value > 100) Then
        MsgBox("dpH value must be between 0 and 100", MsgBoxStyle.OkOnly)
        Exit Sub
      End If
    Else
      MsgBox("dpH value is not numeric - operation aborted.", MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    If IsNumeric(txtpH0.Text) = True Then
      value = CSng(txtpH0.Text)
      If (value < 0) Or (value > 14) Then
        MsgBox("pH0 value must be between 0 and 14", MsgBoxStyle.OkOnly)
        Exit Sub
      End If
    Else
      MsgBox("pH0 value is not numeric - operation aborted.", MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    If IsNumeric(txtCalT.Text) = True Then
      value = CSng(txtCalT.Text)
      If (value < 0) Or (value > 80) Then
        MsgBox("CalT value must be between 0 and 80", MsgBoxStyle.OkOnly)
        Exit Sub
      End If
    Else
      MsgBox("Cal T value is not numeric - operation aborted.", MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    ' Comp T is range-checked only here, since txtCompT_Click sets no limits on the entry dialog.
    If IsNumeric(txtCompT.Text) = True Then
      value = CSng(txtCompT.Text)
      If (value < 0) Or (value > 80) Then
        MsgBox("CompT value must be between 0 and 80", MsgBoxStyle.OkOnly)
        Exit Sub
      End If
    Else
      MsgBox("Comp T value is not numeric - operation aborted.", MsgBoxStyle.OkOnly)
      Exit Sub
    End If

    ' store I-Max value in db
    value = CSng(txtIMax.Text)
    goLoops(0, kLoop).AgitBoostInc = CInt(100 * value)
    text = CStr(CInt(100 * value))
    SaveDBValue(m_UnitNumber, kLoop, "AgitBoostInc", text, False)
    SaveCalibrationValue(m_UnitNumber, Name, "AgitBoostInc", text)

    ' store I-Min value in db
    value = CSng(txtIMin.Text)
    goLoops(0, kLoop).AgitBoostStart = CInt(100 * value)
    text = CStr(CInt(100 * value))
    SaveDBValue(m_UnitNumber, kLoop, "AgitBoostStart", text, False)
    SaveCalibrationValue(m_UnitNumber, Name, "AgitBoostStart", text)

    ' store dpH value in db
    value = CSng(txtdpH.Text)
    goLoops(0, kLoop).Sensitivity = CInt(100 * value)
    text = CStr(CInt(100 * value))
    SaveDBValue(m_UnitNumber, kLoop, "Sensitivity", CStr(CInt(100 * value)), False)
    SaveCalibrationValue(m_UnitNumber, Name, "Sensitivity", text)

    ' store pH0 value in db
    value = CSng(txtpH0.Text)
    goLoops(0, kLoop).OnModeScale = CInt(100 * value)
    text = CStr(CInt(100 * value))
    ' Only OnModeScale, PumpMode and PWMPeriod are broadcast. The other three pass False.
    SaveDBValue(m_UnitNumber, kLoop, "OnModeScale", CStr(CInt(100 * value)), True)     ' broadcast this one
    SaveCalibrationValue(m_UnitNumber, Name, "OnModeScale", text)

    ' store Cal T value in db
    value = CSng(txtCalT.Text)
    ' Cal T is kept in whole units: 36.5 becomes 36 and 37.5 becomes 38, yet ShowPanel4 shows it
    ' with one decimal.
    goLoops(0, kLoop).PumpMode = CInt(1 * value)
    text = CStr(CInt(1 * value))
    SaveDBValue(m_UnitNumber, kLoop, "PumpMode", CStr(CInt(1 * value)), True)          ' broadcast this one
    SaveCalibrationValue(m_UnitNumber, Name, "PumpMode", text)

    ' store Comp T value in db
    value = CSng(txtCompT.Text)
    ' Comp T keeps one decimal: 36.75 becomes 367.5, stored as 368, and shown again as 36.8.
    goLoops(0, kLoop).PWMPeriod = CInt(10 * value)
    text = CStr(CInt(10 * value))
    SaveDBValue(m_UnitNumber, kLoop, "PWMPeriod", CStr(CInt(10 * value)), True)        ' broadcast this one
    SaveCalibrationValue(m_UnitNumber, Name, "PWMPeriod", text)

    ' send parms to StrV!
    goLoops(0, kLoop).SendSSpHCalParams(CSng(txtIMax.Text), _
                                        CSng(txtIMin.Text), _
                                        CSng(txtdpH.Text), _
                                        CSng(txtpH0.Text), _
                                        CSng(txtCalT.Text), _
                                        CSng(txtCompT.Text))

  End Sub


    Private Sub frmCalib_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Hiding the form stops the timer and clears the maintenance flag, so the next Activated
        ' must find MaintModeTimer above zero again before CalT and N2 are enabled.
        If Not Me.Visible Then
            Timer1.Stop()

            Timer1.Enabled = False
            mbEnCalTMFC = False

            'GSE GSE Button
            If Not mobjScale Is Nothing Then

                'GSE For *Menu Mode windows, restore to status mode
                If mobjScale.Status = "MenuMode" Then
                    mobjScale.Setup() 'turn off Toledo Menu Mode
                ElseIf mbScaleCalFlag Then 'if a calibration was made, save it
                    mobjScale.SaveSettings()
                    mbScaleCalFlag = False
                End If
                ' Dropping the reference makes the menu key buttons do nothing until cmdGSESetup
                ' or the defaults button fetches the scale again.
                mobjScale = Nothing
            End If
            'GSE GSE Button
        End If
    End Sub

    'GSE
    ' Toledo GSE Scale 
    Private Sub cmdGSESetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGSESetup.Click
        'send Toledo AP901 Setup command
        mobjScale = objController(0).GSEScaleObj
        ' Setup is also the call used to leave menu mode, so pressing this twice sends the same
        ' command twice.
        If Not mobjScale Is Nothing Then
            mobjScale.Setup()
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        'close Toledo AP901 Menu Mode
        If Not mobjScale Is Nothing Then
            mobjScale.Setup()
        End If
    End Sub

    Private Sub btnGrp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrp.Click
        'Enter Group key
        If Not mobjScale Is Nothing Then
            ' Each menu key does nothing until the scale object has been fetched.
            mobjScale.MenuKey(2)
        End If
    End Sub

    Private Sub btnItm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnItm.Click
        'Enter Item key
        If Not mobjScale Is Nothing Then
            mobjScale.MenuKey(3)
        End If
    End Sub

    Private Sub btnSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSel.Click
        'Enter Sel key
        If Not mobjScale Is Nothing Then
            mobjScale.MenuKey(4)
        End If
    End Sub

    Private Sub btnEdt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdt.Click
        'Enter Edit key
        If Not mobjScale Is Nothing Then
            mobjScale.MenuKey(5)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Enter OK key
        If Not mobjScale Is Nothing Then
            mobjScale.MenuKey(6)
        End If
    End Sub

   Private Sub cmdGSEDef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGSEDef.Click
     SetQUAVOVEXScaleDefaults()
  End Sub

  Private Sub SetQUAVOVEXScaleDefaults()
    ' set values to the default for QUAVOVEX scale

    mobjScale = objController(0).GSEScaleObj
    If Not mobjScale Is Nothing Then

      ' The progress maximum of 6 matches the six setting calls below. Keep it in step if a
      ' setting is added or removed.
      Dim frmprog As New frmProgress()
      frmprog.Text = "Setup Scale"
      frmprog.lblStatus.Text = "Sending scale configuration..."
      frmprog.pbProgress.Maximum = 6 'set progress 
      frmprog.pbProgress.Value = 0
      frmprog.Show()
      ' The settings run on the UI thread without pumping messages, so the status text and the
      ' form are repainted by hand between steps.
      frmprog.lblStatus.Refresh()

      mobjScale.SetDecimalPlaces(3)
      frmprog.pbProgress.Value = 1
      frmprog.BringToFront()
      Refresh()

      'Toledo scale limit is 50 kg
      mobjScale.SetFullScale(25) 'kilograms
      frmprog.pbProgress.Value = 2
      frmprog.BringToFront()

      mobjScale.SetResolution(2)
      frmprog.pbProgress.Value = 3
      frmprog.BringToFront()
      Refresh()

      mobjScale.SetUnits(2) 'kg
      frmprog.pbProgress.Value = 4
      frmprog.BringToFront()
      Refresh()

      mobjScale.SetHiResMode(0) 'OFF
      frmprog.pbProgress.Value = 5
      frmprog.BringToFront()
      Refresh()

      mobjScale.SetCableMode(1) '500 ft
      frmprog.pbProgress.Value = 6
      frmprog.BringToFront()
      Refresh()

      ' Settings are saved only after all six have been sent.
      mobjScale.SaveSettings()

      frmprog.Hide()
      frmprog.Visible = False
      ' The progress form is modeless and is disposed here once the sequence finishes.
      frmprog.Dispose()
      frmprog = Nothing

    End If
  End Sub


    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click

    End Sub

    Private Sub txtCalT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCalT.Click
        Dim frm As frmInNumber
        Dim sBuf As String
        Try
            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

            frm.SetMasterCtl(txtCalT)                        'Control to put input number into
            frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
            frm.IsPump(False)
            sBuf = "Calibration Temp"
            frm.SetExistingValue(sBuf, txtCalT.Text)           'caption, current contents
            frm.SetChangeItem(-1)              'item is put in LoopScreen DB
            ' The Cal T range 0 to 80 here matches the check in cmdPrbSet.
            frm.SetLimits(0, 80)             'values clipped to range
            frm.ShowDialog()
            frm.Dispose()
            lblFocus.Select()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textCalT")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try

    End Sub

    Private Sub txtCompT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCompT.Click
        Dim frm As frmInNumber
        Dim sBuf As String
        Try
            frm = New frmInNumber
            frm.Visible = False 'make invisible to avoid flicker during AutoPromote 

            frm.SetMasterCtl(txtCompT)                        'Control to put input number into
            frm.SetUnitLoop(m_UnitNumber, m_LoopNumber)      'set Unit and Loop indexes
            frm.IsPump(False)
            sBuf = "Compensation Temp"
            frm.SetExistingValue(sBuf, txtCompT.Text)           'caption, current contents
            frm.SetChangeItem(-1)              'item is put in LoopScreen DB
            frm.ShowDialog()
            frm.Dispose()
            lblFocus.Select()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textCompT")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Error, _
                          clsQUAVOVEXEventLogger.LogTargets.File,
                          ex.Message & ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub txtOffset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOffset.Click
        lblFocus.Select()
    End Sub

    Private Sub txtZStd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtZStd.Click
        lblFocus.Select()
    End Sub

    Private Sub txtSlope_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSlope.Click
        lblFocus.Select()
    End Sub

    Private Sub txtOffset_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOffset.MouseMove
        txtOffset.SelectionLength = 0
    End Sub

    Private Sub txtZStd_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtZStd.MouseMove
        txtZStd.SelectionLength = 0
    End Sub

    Private Sub txtSlope_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSlope.MouseMove
        txtSlope.SelectionLength = 0
    End Sub

    Private Sub btnPSMaint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPSMaint.Click
        Panel6.Visible = True
        Panel6.BringToFront()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'close Power supply maint panel

        Panel6.SendToBack()
        Panel6.Visible = False


    End Sub
#End Region
End Class
End Namespace
