' Drives a loop calibration screen that lists the loops open to calibration, refreshes live
' readings for the chosen loop on a timer, and applies zero and span values or runs a scale's own
' zero and span sequence. FillControls fills ListBox1 from goLoops. Choosing an item sets
' m_LoopNumber and reshapes the panels for that loop's type, and Timer1_Tick then calls CalUpdate
' to refresh the readings. Zero and span values are typed through a modal frmInNumber dialog and
' passed with m_UnitNumber and m_LoopNumber to ChangeZeroCalib or ChangeSpanCalib.
#Region " Option Statements "


#End Region

#Region " Imports Statements "

Imports QUAVOVEXSerialControl
Imports B310CTRL
Imports B310CTRL.clsB310Loop
Imports System.ComponentModel

#End Region


Namespace RalmeVo
Partial Public Class frmCalib
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The close is not cancelled, so the form hides itself and then closes. Timer1 is stopped
    ''' separately in frmCalib_Closing.
    ''' </summary>
    Private Sub frmCalib_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Visible = False
    End Sub


    ''' <summary>
    ''' Only applies colour and position here. Labels and the loop list are filled by FillCAL and
    ''' FillControls, which are not called from this handler.
    ''' </summary>
    Private Sub frmCalib_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.All, clsQUAVOVEXEventLogger.LogTargets.File, "frmCalib Load")

            Me.BackColor = clrFormBack

            PositionScreen(Me)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-Load")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets fonts, captions and colours for the fixed labels and buttons. The nitrogen on/off
    ''' buttons and lblN2 start hidden, and nothing in this file makes them visible again.
    ''' </summary>
    Private Sub FillCAL()
        Try

            lblLoops.Font = sNumInUdlFont
            lblLoops.Text = (RM.Rs("LPS"))

            lblCalLoop.Font = s16Font
            lblCalLoop.Text = (RM.Rs("CALLP"))

            lblRawCounts.Font = s16Font
            lblRawCounts.Text = (RM.Rs("RAW"))

            lblCV.Font = s16Font
            lblCV.Text = (RM.Rs("CV"))

            cmdZero.Font = s16Font
            cmdZero.Text = (RM.Rs("SETZ"))
            cmdZero.BackColor = clrCmdBack
            cmdZero.ForeColor = clrCmdFore

            cmdSpan.Font = s16Font
            cmdSpan.Text = (RM.Rs("SETS"))
            cmdSpan.BackColor = clrCmdBack
            cmdSpan.ForeColor = clrCmdFore

            btnPSMaint.Font = s16Font
            btnPSMaint.Text = "Details"
            btnPSMaint.BackColor = clrCmdBack
            btnPSMaint.ForeColor = clrCmdFore

            cmdGSESetup.Font = s16Font
            cmdGSESetup.BackColor = clrCmdBack
            cmdGSESetup.ForeColor = clrCmdFore

            cmdGSEDef.Font = s16Font
            cmdGSEDef.BackColor = clrCmdBack
            cmdGSEDef.ForeColor = clrCmdFore

            cmdPrbSet.Font = s16Font
            cmdPrbSet.Text = "Apply"
            cmdPrbSet.BackColor = clrCmdBack
            cmdPrbSet.ForeColor = clrCmdFore


            cmdClose.Font = s16Font
            cmdClose.Text = "Close"
            cmdClose.BackColor = clrCmdBack
            cmdClose.ForeColor = clrCmdFore

            cmdN2ON.Font = s16Font
            cmdN2ON.Text = (RM.Rs("N2ON"))
            cmdN2ON.BackColor = clrCmdBack
            cmdN2ON.ForeColor = clrCmdFore
            cmdN2ON.Visible = False

            cmdN2Off.Font = s16Font
            cmdN2Off.Text = (RM.Rs("N2OFF"))
            cmdN2Off.BackColor = clrCmdBack
            cmdN2Off.ForeColor = clrCmdFore
            cmdN2Off.Visible = False

            lblN2.Visible = False


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-FillCal")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ListBox1 from the 32 loop slots of unit 0, adding only loops that pass every filter
    ''' below. Each entry keeps the loop's name and its slot index, so the selection handler can
    ''' recover the loop number.
    ''' </summary>
    Private Sub FillControls()
        Try
            Dim [sTop] As String

            ListBox1.Items.Clear()

            Dim bActive As Boolean
            Dim bEnCal As Boolean
            Dim iLoopType As Integer

            ' Loop slots run from 0 to 31. Numbers 32 and above are treated elsewhere as hardware
            ' module inputs, so they never come from this list.
            For i As Integer = 0 To 31
                bActive = goLoops(0, i).Active
                bEnCal = goLoops(0, i).EnableCalibration
                [sTop] = goLoops(0, i).LpName

                ' The numeric loop type is compared against the raw codes 6 and 7 in the filter
                ' below.
                iLoopType = CInt(goLoops(0, i).LoopType)

                ' A loop is listed only if it is active, has calibration enabled, is not type 7
                ' and is not a low-alarm ethylene input. A type 6 loop is also listed only when
                ' mbEnCalTMFC is set and its output device on the current unit is 0. For example,
                ' an active type 6 loop with mbEnCalTMFC False is skipped.
                If ((bActive) _
                           And (bEnCal) _
                           And (iLoopType <> 7) _
                           And (goLoops(0, i).InputType <> InTypes.ChkEthLowAlm) _
                           And ((iLoopType <> 6) Or (mbEnCalTMFC)) _
                           And ((iLoopType <> 6) Or (goLoops(m_UnitNumber, i).OutputADevice = 0))) Then

                    'Populate control
                    Dim L As LpItems

                    ' L is reset to its default before its fields are filled, so no values carry
                    ' over from the previous pass of the loop.
                    L = Nothing
                    L.LoopName = [sTop]
                    L.LPNum = i

                    ListBox1.Items.Add(L)
                End If
            Next

            ' Leaves nothing selected. If this raises SelectedIndexChanged, the handler exits at
            ' once on a negative index, so no loop is configured until the user picks one.
            ListBox1.SelectedIndex = -1

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-FillControls")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Centres Panel1 horizontally and places its top at one quarter of the spare height. For
    ''' example, a form 1025 wide with a panel 800 wide gives Left = CInt(112.5) = 112, because CInt
    ''' rounds halves to the even number.
    ''' </summary>
    Private Sub frmCalib_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            Panel1.Left = CInt((Me.Width - Panel1.Width) / 2)
            Panel1.Top = CInt((Me.Height - Panel1.Height) / 4)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-Resize")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stores the unit index that CalUpdate and the calibration calls use as the first index into
    ''' goLoops and objController. A value of 255 makes CalUpdate blank the raw count.
    ''' </summary>
    Public Sub UnitNumber(ByVal iValue As Integer)
        Try
            m_UnitNumber = iValue

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-UnitNumber")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stops the refresh timer so CalUpdate does not run against a closing form.
    ''' </summary>
    Private Sub frmCalib_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Timer1.Enabled = False


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-Closing")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the readings for the selected unit and loop, and only when bHasHdw is True. The
    ''' branches are tried in order: unit 255 blanks the raw count, loop 255 clears the display,
    ''' loop 32 or above reads a hardware module input, and any other loop reads its goLoops entry.
    ''' </summary>
    Public Sub CalUpdate()
        Try

            If (bHasHdw = True) Then
                ' 255 in either field selects a branch that shows blank readings instead of
                ' indexing goLoops.
                If (m_UnitNumber = 255) Then
                    lblRawCnt.Text = ""
                ElseIf (m_LoopNumber = 255) Then
                    lblRawCnt.Text = ""
                    lblCV.Text = RM.Rs("CV")
                    lblLoop.Text = ""
                    txtCV.Text = ""
                    Panel3.Visible = False
                ElseIf (m_LoopNumber >= 32) Then
                    lblCV.Text = RM.Rs("SENS")
                    Panel2.Visible = True
                    Panel3.Visible = False

                    Dim oCont As clsB310Controller
                    Dim oHDW As clsB310HdwModule
                    Dim iDigIn As Integer
                    Dim fSensitivity As Single

                    oCont = objController(m_UnitNumber)
                    ' When module 2 is missing, the reading falls back to 0 input and 0.0
                    ' sensitivity. The display then shows "0.0" and the dry caption instead of
                    ' raising an error.
                    oHDW = oCont.HdwModules(2)

                    If (oHDW IsNot Nothing) Then
                        iDigIn = oHDW.DigitalIn(m_LoopNumber - 32)
                        fSensitivity = oHDW.ProbeSensitivity(m_LoopNumber - 32)
                    Else
                        iDigIn = 0
                        fSensitivity = 0.0F
                    End If

                    ' "##0.0" keeps one decimal and at least one integer digit. For example, 12.34
                    ' becomes "12.3" and 0 becomes "0.0".
                    txtCV.Text = Format(fSensitivity, "##0.0")

                    If (iDigIn > 0) Then
                        lblRawCnt.Text = RM.Rs("WET")
                    Else
                        lblRawCnt.Text = RM.Rs("DRY")
                    End If
                Else
                    lblCV.Text = RM.Rs("CV")

                    ' Scale loops never show a raw count or Panel3 from this branch. Their value
                    ' is written to txtCV unformatted from CurrValue.
                    If (goLoops(m_UnitNumber, m_LoopNumber).LoopType <> (clsB310Loop.LpType.LT_GSESCALE)) Then
                        Panel3.Visible = True
                        lblRawCnt.Text = goLoops(m_UnitNumber, m_LoopNumber).RawInput
                    End If

                    ' Only loops that are neither scale nor SuperZero go through FormatDecimal,
                    ' which receives the unit and loop so it can format for that loop.
                    If (goLoops(m_UnitNumber, m_LoopNumber).LoopType = (clsB310Loop.LpType.LT_GSESCALE)) Then
                        txtCV.Text = goLoops(m_UnitNumber, m_LoopNumber).CurrValue

                        lblPresensAmp.Visible = False
                    ElseIf (goLoops(m_UnitNumber, m_LoopNumber).LoopType = (LpTypes.SuperZero)) Then
                        txtCV.Text = goLoops(m_UnitNumber, m_LoopNumber).CurrValue
                    Else
                        lblPresensAmp.Visible = False
                        txtCV.Text = FormatDecimal(m_UnitNumber, m_LoopNumber, CStr(goLoops(m_UnitNumber, m_LoopNumber).CurrValue))
                    End If

                    ' Offset, zero standard and span gain are copied straight from the loop on
                    ' every tick. They therefore show the stored values rather than anything being
                    ' typed.
                    txtOffset.Text = goLoops(m_UnitNumber, m_LoopNumber).InputOffset
                    txtZStd.Text = goLoops(m_UnitNumber, m_LoopNumber).ZeroStandard
                    txtSlope.Text = goLoops(m_UnitNumber, m_LoopNumber).CalSpanGain

                    'For TMFCs make sure the N2 loop is OFF.
                    If ((goLoops(m_UnitNumber, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_ANALOG) Or (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_ANALOG)) Then
                        ' Scans the 32 loops of unit 0 for an N2CAL loop whose output device is 1
                        ' and shows its output percentage in lblN2. If several match, the last one
                        ' found wins.
                        For i As Integer = 0 To 31
                            If (goLoops(0, i).LoopType = LpTypes.N2CAL) Then
                                If (goLoops(0, i).OutputADevice = 1) Then
                                    lblN2.Text = Format(goLoops(0, i).OutPercent, "##0.0")
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-Update")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs on each Timer1 tick. The countdown, the scale menu-mode panel switching and CalUpdate
    ''' all happen here, guarded against re-entry.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' TimerFlag blocks a second tick from running while one is still in progress, for
            ' example while a message box from the Catch block is open.
            If (TimerFlag = True) Then Exit Sub

            TimerFlag = True

            ' miEnTimer counts down once per tick, and miEnState is cleared on the tick that
            ' reaches zero. For example, a value of 3 clears the state on the third tick.
            If (miEnTimer > 0) Then
                miEnTimer -= 1
                If (miEnTimer = 0) Then miEnState = 0
            End If

            ' The Optop parameters are refreshed only while Panel6 is showing.
            If (Me.Panel6.Visible = True) Then
                RefreshOptopHparams()
            End If

            'Make sure a valid setting on the screen.
            If ((m_UnitNumber = 0) And (m_LoopNumber >= 0) And (m_LoopNumber < 32)) Then
                ' When unit 0 has a scale loop selected and the scale object is loaded, the panels
                ' follow the scale's status on each tick. "MenuMode" shows the raw menu display
                ' and hides the reading panels, and any other status restores them.
                If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_GSESCALE) Then
                    'Check the Scale "CALMODE" type.
                    If (Not (mobjScale Is Nothing)) Then
                        If (mobjScale.Status = "MenuMode") Then
                            'Enable/disable zero/span button.
                            cmdGSESetup.Enabled = False

                            pnlGSESetup.Visible = True
                            lblRawDisp.Text = mobjScale.RawMenuDisplay

                            Panel2.Visible = False
                            Panel3.Visible = False
                        Else
                            cmdGSESetup.Enabled = True
                            Panel2.Visible = True
                            Panel3.Visible = True
                            pnlGSESetup.Visible = False
                        End If
                    End If
                End If
            End If

            ' These log lines bracket CalUpdate in the file log, making a tick that fails or hangs
            ' visible.
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.All, clsQUAVOVEXEventLogger.LogTargets.File, "frmCalib Timer Tick")

            CalUpdate()

            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.All, clsQUAVOVEXEventLogger.LogTargets.File, "frmCalib Timer Tick Exit")

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-Timer1")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
        ' Cleared after End Try, so the guard is released even when the body raised an exception
        ' that the Catch handled.
        TimerFlag = False
    End Sub

    Private Sub cmdZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZero.Click
        'ZERO FUNCTION:When the ZERO button is clicked, the lp header
        'row is read from the B310 for the selected loop.  The "sched_avg_multstrm" count
        'in the lp hdr row is then written to the GAS1 location.  To
        'determine the gas1 location, the lp hdr is read first to get
        'the gas1 gasnum, then the gas1 row is read to get the gas1
        'stream number. 
        'The stream number is then used to locate the GAS1 location
        'in RAM.  The first long word at that location gets set to the
        'lp hdr avgmultstrm count, and the 2nd long word gets set to
        '2*the avgmultstrm count.
        Try
            ' For scale loops, the scale zero sequence runs first. The code then still continues
            ' to the typed zero value below.
            If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_GSESCALE) Then
                'Must scale:
                ZeroGSEScale()
            End If

            ' Nothing is written when no zero value has been entered. A non-numeric value makes
            ' CSng throw, and the Catch block reports it.
            If (txtZero.Text = "") Then Exit Sub

            ' The typed value goes to the selected unit and loop. The box is then emptied so the
            ' same value is not applied twice.
            ChangeZeroCalib(m_UnitNumber, m_LoopNumber, CSng(txtZero.Text))
            txtZero.Text = ""

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-cmdZero")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Zeroes the scale on unit 0 after the user confirms. Only unit 0 is handled, and any other
    ''' unit does nothing.
    ''' </summary>
    Private Sub ZeroGSEScale()
        'Show message and zero the scale.

        If (m_UnitNumber = 0) Then
            ' The scale object is fetched from controller 0 on first use. The selection handler
            ' sets it back to Nothing when a non-scale loop is chosen.
            If (mobjScale Is Nothing) Then mobjScale = objController(0).GSEScaleObj
            If Not (mobjScale Is Nothing) Then
                Dim iResp As Long

                ' DefaultButton2 makes Cancel the default, so pressing Enter does not zero the
                ' scale. A result of 1 is MsgBoxResult.Ok.
                iResp = CType(MsgBox(RM.Rs("GSEZ"), MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "Zero Scale"), Long)
                ' A confirmed zero enables span entry and sets mbScaleCalFlag. The selection
                ' handler uses that flag to call SaveSettings when the user moves to another loop.
                If (iResp = 1) Then
                    mobjScale.CalZero()
                    cmdSpan.Enabled = True
                    txtSpan.Enabled = True
                    txtSpan.BackColor = Color.White
                    mbScaleCalFlag = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Spans the scale with the typed value after confirmation. An empty span box stops here with a
    ''' message before the scale object is touched.
    ''' </summary>
    Private Sub SpanGSEScale()
        'Show message and span the scale.
        If (txtSpan.Text = "") Then
            MsgBox("You must enter a span value.")
            Exit Sub
        End If

        ' As with zeroing, only unit 0 is handled, and the scale object is fetched lazily from
        ' controller 0.
        If (m_UnitNumber = 0) Then
            If (mobjScale Is Nothing) Then mobjScale = objController(0).GSEScaleObj
            If Not (mobjScale Is Nothing) Then
                Dim iResp As Long

                iResp = CType(MsgBox(RM.Rs("GSES"), MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "Calibrate Scale"), Long)
                If (iResp = 1) Then
                    mobjScale.CalSpan(CSng(txtSpan.Text))
                    mbScaleCalFlag = True
                End If
                ' Span entry is disabled whether the user confirmed or cancelled. It becomes
                ' available again after the next confirmed zero or a new list selection.
                cmdSpan.Enabled = False
                txtSpan.Enabled = False
                txtSpan.BackColor = Color.Gainsboro
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sends the span action by loop type: scale loops go to SpanGSEScale, pressure system loops
    ''' open Panel4, and every other loop applies the typed span value.
    ''' </summary>
    Private Sub cmdSpan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpan.Click
        'SPAN FUNCTION:When the span button is clicked, then the user
        'is asked to enter a span value. Once entered, the value is written
        'to the freq reading value raw counts location for the calibration loop
        Try

            ' Scale loops use their own confirm-and-span sequence and skip ChangeSpanCalib.
            If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_GSESCALE) Then
                SpanGSEScale()
                Return
            End If

            ' For pressure system loops this button is captioned "Probe Data" by the selection
            ' handler and opens Panel4 instead of applying a span.
            If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_SSPH) Then

                '------ PRESSURE SYSTEM CALIBRATION FUNCTION ------

                ShowPanel4()
                Exit Sub
            End If

            ' An empty box writes nothing. As with zero, a non-numeric value throws in CSng and is
            ' reported by the Catch block.
            If (txtSpan.Text = "") Then Exit Sub

            ' The span value is applied to the selected unit and loop, and the box is cleared.
            ChangeSpanCalib(m_UnitNumber, m_LoopNumber, CSng(txtSpan.Text))
            txtSpan.Text = ""

            If (txtSpan.Text = "") Then Exit Sub

            ChangeSpanCalib(m_UnitNumber, m_LoopNumber, CSng(txtSpan.Text))
            txtSpan.Text = ""

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-cmdSpan")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Opens the numeric entry dialog for the zero value, bound to txtZero and the current unit and
    ''' loop, with iZERO as the item being changed.
    ''' </summary>
    Private Sub txtZero_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtZero.Click
        Try
            Dim frmInNum As frmInNumber
            Dim sTemp As String

            ' A new dialog is created on each click and disposed after it closes, so no entry
            ' state is kept between clicks.
            frmInNum = New frmInNumber

            'Initialize
            frmInNum.Visible = False

            'Load pointers
            frmInNum.SetMasterCtl(txtZero)
            frmInNum.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            frmInNum.IsPump(False)


            sTemp = RM.Rs("CALZ")
            ' The dialog is given the caption text and the current contents of txtZero as the
            ' existing value.
            frmInNum.SetExistingValue(sTemp, txtZero.Text)

            frmInNum.SetChangeItem(iZERO)

            'SET NUMBER DESIRED
            frmInNum.ShowDialog()
            ' ShowDialog blocks until the dialog closes, and a form shown modally is not disposed
            ' automatically, so it is disposed here.
            frmInNum.Dispose()

            ' Moves focus off the text box once entry is finished.
            lblFocus.Select()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textZero")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Works like txtZero_Click but is bound to txtSpan and marks iSPAN as the item being changed.
    ''' </summary>
    Private Sub txtSpan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSpan.Click
        Try
            Dim frmInNum As frmInNumber
            Dim sTemp As String

            frmInNum = New frmInNumber

            'Initialize
            frmInNum.Visible = False

            'Load pointers
            frmInNum.SetMasterCtl(txtSpan)
            frmInNum.SetUnitLoop(m_UnitNumber, m_LoopNumber)
            frmInNum.IsPump(False)


            'NOW.. LOAD THE PROBE DATA
            sTemp = RM.Rs("CALSP")
            frmInNum.SetExistingValue(sTemp, txtSpan.Text)

            ' iSPAN tells the dialog which value is being changed, as iZERO does for the zero box.
            frmInNum.SetChangeItem(iSPAN)

            'SET NUMBER DESIRED
            frmInNum.ShowDialog()
            frmInNum.Dispose()
            lblFocus.Select()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-textSpan")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Stores the chosen loop in m_LoopNumber, clears the typed zero and span values, and resets
    ''' the scale controls. It then shows or hides fields for the loop's type. A scale object still
    ''' held from a previous scale loop is finished here when a non-scale loop is chosen.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        'SELECTION FUNCTION:When the user makes a selection from the
        'list box, the selected loop name is shown in lblLoop and the
        'screen is set up for the type of the selected loop

        Try
            ' A negative index means nothing is selected, for example after FillControls clears
            ' the selection, so nothing is changed.
            If (ListBox1.SelectedIndex < 0) Then Exit Sub

            ' The list holds LpItems entries, and the cast recovers the name and slot number
            ' stored by FillControls.
            Dim ListItem As LpItems = CType(ListBox1.Items(ListBox1.SelectedIndex), LpItems)

            lblLoop.Text = ListItem.LoopName
            ' Every later reading and calibration call uses this loop number with m_UnitNumber.
            m_LoopNumber = ListItem.LPNum
            txtZero.Text = ""
            txtSpan.Text = ""

            lblRawCnt.Visible = True

            cmdGSESetup.Visible = False
            cmdGSEDef.Visible = False
            cmdSpan.Enabled = True
            txtSpan.Enabled = True
            txtSpan.BackColor = Color.White

            txtZero.Visible = True

            pnlGSESetup.Visible = False

            ' Slots 0 to 31 are goLoops entries. Numbers of 32 and above skip all type-specific
            ' layout and use the simpler branch at the end.
            If (m_LoopNumber < 32) Then

                ' Analog loops on a unit with fewer than two TMFCs get the nitrogen button
                ' colours, with off shown as selected. This block does not make those buttons
                ' visible.
                If (((goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_ANALOG) Or _
                    (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_ANALOG)) And UnitIni(m_UnitNumber).NumTMFCs < 2) Then
                    cmdN2ON.BackColor = clrInnerButtonBack
                    cmdN2ON.ForeColor = clrInnerButtonFore
                    cmdN2Off.BackColor = clrInnerButtonSelBack
                    cmdN2Off.ForeColor = clrInnerButtonSelFore
                    If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_ANALOG) Then cmdSpan.Visible = True
                Else
                    cmdN2ON.Visible = False
                    cmdN2Off.Visible = False
                    lblN2.Visible = False
                End If

                ' The four ElseIf branches set which calibration fields are visible: pressure
                ' system loops, scale loops, ethylene moisture inputs, and every other loop.
                If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_SSPH) Then
                    '------ FOR PRESSURE SYSTEM LOOPS - NEED TO CHANGE THE SCREEN A BIT ------

                    txtSpan.Visible = False
                    cmdSpan.Visible = True
                    cmdSpan.Text = "Probe Data"

                    ' The maintenance controls for pressure system loops appear only while
                    ' MaintModeTimer is still running.
                    If (Globals.MaintModeTimer > 0) Then
                        btnPSMaint.Visible = True
                        GroupBox2.Visible = True
                    Else
                        btnPSMaint.Visible = False
                        GroupBox2.Visible = False
                    End If

                    txtSlope.Visible = False
                    txtZStd.Visible = True
                    txtOffset.Visible = True
                    Label8.Visible = True
                    Label11.Visible = True
                    Label9.Visible = False
                ElseIf (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_GSESCALE) Then
                    '------ FOR GRAVIMETRIC LOOPS - NEED TO CHANGE THE SCREEN A BIT ------

                    txtSlope.Visible = False
                    txtZStd.Visible = False
                    txtOffset.Visible = False
                    Label8.Visible = False
                    Label11.Visible = False
                    Label9.Visible = False
                    btnPSMaint.Visible = False
                    GroupBox2.Visible = False

                ElseIf (goLoops(0, m_LoopNumber).InputType = InTypes.ChkEthMoist) Then
                    '------ FOR CHECK ETHYLENE MOISTURE - NEED TO CHANGE THE SCREEN A BIT ------

                    txtSlope.Visible = False
                    txtZStd.Visible = True
                    txtOffset.Visible = True
                    Label8.Visible = True
                    Label11.Visible = True
                    Label9.Visible = False
                    txtSpan.Visible = False
                    btnPSMaint.Visible = False
                    GroupBox2.Visible = False
                    cmdSpan.Visible = False
                Else
                    ' Standard loops show all fields and restore the span caption, which the
                    ' pressure system branch changes to "Probe Data".
                    txtSlope.Visible = True
                    txtZStd.Visible = True
                    txtOffset.Visible = True
                    Label8.Visible = True
                    Label11.Visible = True
                    Label9.Visible = True
                    txtSpan.Visible = True
                    btnPSMaint.Visible = False
                    GroupBox2.Visible = False
                    cmdSpan.Visible = True
                    cmdSpan.Text = RM.Rs("SETS")
                End If

                ' Both reading boxes are greyed for goLoops entries. Hardware input loops get a
                ' white value box in the final branch instead.
                txtCV.BackColor = Color.Gainsboro
                lblRawCnt.BackColor = Color.Gainsboro

                ' For scale loops, the statements in this block run in order and the last ones set
                ' the final state. Zero and span entry end up enabled and visible, the raw count
                ' and zero box are hidden, and the reading panels are shown.
                If (goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_GSESCALE) Then
                    'Need to check if we have scale change to scale zero mode.
                    If (CurrentPrivilegeLevel = 0) Then
                        cmdZero.Enabled = True
                    Else
                        cmdZero.Enabled = False
                    End If
                    cmdSpan.Enabled = False
                    txtSpan.Enabled = False
                    txtSpan.Visible = False
                    cmdSpan.Visible = False
                    cmdSpan.Text = RM.Rs("SETS")
                    txtSpan.BackColor = Color.Gainsboro


                    'Allow calibration of scale.
                    If (MaintModeTimer > 0) Then
                        ' The scale setup and default buttons are offered only during maintenance
                        ' mode.
                        cmdGSESetup.Visible = True
                        cmdGSEDef.Visible = True
                    Else
                        cmdGSESetup.Visible = False
                        cmdGSEDef.Visible = False
                    End If

                    'Added above.
                    cmdZero.Enabled = True
                    ' These assignments run after the privilege and span settings above, so they
                    ' decide the final state of the zero and span controls for scale loops.
                    cmdSpan.Enabled = True
                    cmdSpan.Visible = True
                    txtSpan.Visible = True
                    txtSpan.Enabled = True
                    txtSpan.BackColor = Color.White
                    lblRawCounts.Visible = False
                    lblRawCnt.Visible = False
                    txtZero.Visible = False

                    pnlGSESetup.Visible = False
                    Panel2.Visible = True
                    Panel3.Visible = True
                Else
                    ' Leaving a scale loop finishes with the scale. If it is still in menu mode,
                    ' Setup is called. Otherwise, settings are saved only when a zero or span was
                    ' confirmed. The reference is then dropped so the next scale action fetches it
                    ' again.
                    If Not (mobjScale Is Nothing) Then
                        If (mobjScale.Status = "MenuMode") Then
                            mobjScale.Setup()
                        Else
                            If (mbScaleCalFlag = True) Then
                                mbScaleCalFlag = False
                                mobjScale.SaveSettings()
                            End If
                        End If
                        mobjScale = Nothing
                    End If
                End If
            Else
                ' Hardware input loops have no nitrogen controls. Their value box is shown white,
                ' while the raw count stays grey.
                cmdN2ON.Visible = False
                cmdN2Off.Visible = False
                lblN2.Visible = False

                txtCV.BackColor = Color.White
                lblRawCnt.BackColor = Color.Gainsboro
            End If

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Calib-ListboxSelect")
            If (EvLogger IsNot Nothing) Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)

        Finally

        End Try
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    ''' <summary>
    ''' The refresh timer stops whenever the form loses activation, as it does when the form closes.
    ''' </summary>
    Private Sub frmCalib_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Timer1.Enabled = False
    End Sub

End Class
End Namespace
