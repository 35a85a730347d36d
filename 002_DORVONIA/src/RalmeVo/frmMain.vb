' Main MDI window of the operator interface: the constructor reads settings, recreates the control
' bus, data logger and alarm files, and the Load handler binds controller 0 and its 32 loops
' before it shows the first screen and starts Timer1. Each Timer1 tick checks maintenance and
' log-off timeouts, the bus and SCADA state, and then calls MainUpdate1. MainUpdate1 refreshes
' controller status, the unit button, pump totals, the audible alarm and the rotating alarm
' message. Screen changes go through ChangeScreen, CallGauge or CallGaugeScreen. Each of these
' disposes the single CurrentForm child before it creates the next one, and records the choice in
' CurrentScreen and gCurrentScreen. Shared state lives in globals such as objController, goLoops,
' UnitIni, UnitNumber and CurrentPrivilegeLevel, so ChangeOperMode, ChangeUnit and the button
' handlers all act on the same per-unit arrays.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.VisualBasic ' for timesetting
Imports B310CTRL

Namespace RalmeVo
Public Class frmMain

    Private ierr As Integer = 0
    ''' <summary>
    ''' True while Timer1_Tick1 is running its body. A tick that arrives while it is set returns at
    ''' once, so the message boxes shown inside the update, which keep pumping window messages,
    ''' cannot start a second update on top of the first.
    ''' </summary>
    Dim TimerFlag As Boolean
    Public UpdateDelay As Integer = 0
    ''' <summary>
    ''' Set to the time the form finished loading. While it holds a time rather than Nothing,
    ''' MainUpdate1 paints the unit button in its alarm colours. When no alarm text is found,
    ''' MainUpdate1 shows a power-restored message with this timestamp instead.
    ''' </summary>
    Public RestartTime As Date = Nothing
    Public TopLoopNum(3) As Integer
    ''' <summary>
    ''' LastAlmUnit and LastAlmLoop remember where the rotating alarm message last stopped, so the
    ''' next scan begins at the following loop. LastAlmLoop starts at -1, so the first scan begins
    ''' at loop 0, and the value 32 marks the hardware-module position. LastAlmCnt counts
    ''' MainUpdate1 calls, and the message is rebuilt on every fifth call.
    ''' </summary>
    Private LastAlmUnit As Integer = 0
    Private LastAlmLoop As Integer = -1
    Private LastAlmCnt As Integer = 0

    ''' <summary>
    ''' The steps run in a fixed order: the main ini is read before the language is chosen, the
    ''' event logger exists before later steps log, and the control bus is created before the data
    ''' logger and alarm files. Any exception stops the rest of the setup, is shown in a message
    ''' box, and is logged only if the logger already exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim bIsVistaOrWin7 As Boolean
        Dim ii, jj As Integer
        Try

            'Add any initialization after the InitializeComponent() call

            gSBCType = GetSBCType()

            ' Synoptic view starts off for all four units, so the first visit to screen 0 shows
            ' the summary.
            For ii = 0 To 3
                SynopticOn(ii) = False
            Next

            FillMainIni()
            RM = New clsResMgr
            ' Any other language text in MainIni leaves RM.Language at the value clsResMgr starts
            ' with.
            Select Case MainIni.Language
                Case "English"
                    RM.Language = clsResMgr.Lang.English
                Case "German"
                    RM.Language = clsResMgr.Lang.German
                Case "French"
                    RM.Language = clsResMgr.Lang.French
                Case "Spanish"
                    RM.Language = clsResMgr.Lang.Spanish
            End Select

            bIsVistaOrWin7 = False
            ' When isProcessRunning returns True, the form closes itself during construction, and
            ' none of the hardware, logger or screen setup below runs.
            bIsVistaOrWin7 = isProcessRunning()

            If bIsVistaOrWin7 Then
                Me.Close()
                Exit Sub
            End If

            ' Only the first QUAVOVEXUtility process found is ended.
            Dim QUAVOVEXUtility() As Process
            QUAVOVEXUtility = Process.GetProcessesByName("QUAVOVEXUtility")
            ' GetLength(0) is the number of matching processes; when there are none, nothing is
            ' killed.
            If QUAVOVEXUtility.GetLength(0) > 0 Then
                QUAVOVEXUtility(0).Kill()
            End If

            If UCase("D:\") = "D:\" Then
                ' The pointer stays hidden until Control-A is pressed (see frmMain_KeyPress), and
                ' Control-Z hides it again.
                Cursor.Hide()
                CheckEWFStatus()
            End If

            ' CallGauge and CallGaugeScreen reach this window through MainForm, so the reference
            ' is published here before any screen can open.
            MainForm = Me
            For ii = 0 To 3
                TopLoopNum(ii) = 0
                ' Flags for 15 hardware modules per unit (0 to 14) start cleared. MainUpdate1
                ' later reads gHdwModuleAlarm and gHdwModuleAlmAck of unit 0 when it builds the
                ' rotating alarm message.
                For jj = 0 To 14
                    gHdwModuleActive(ii, jj) = False
                    gHdwModuleAlarm(ii, jj) = False
                    gHdwModuleAlmAck(ii, jj) = False
                Next
            Next

            ' The event log file is Active\EventLog.log under WRITEDRIVE, and ActivityLog shares
            ' the same logger. The filter level is set to LOG_INFO only after the creation trace
            ' entry has been written.
            EvLogger = New clsQUAVOVEXEventLogger(WRITEDRIVE & "Active\EventLog.log", "NORLATIA event log")
            ActivityLog.Logger = EvLogger
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_TRACE, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, "frmMain Created")
            End If
            EvLogger.FilterLevel = clsQUAVOVEXEventLogger.LogType.LOG_INFO
            ' Make sure that the control bus is turned off
            If Not objControlBus Is Nothing Then
                ' Any bus object still referenced from an earlier instance is disposed first, so
                ' only the one created next exists.
                objControlBus.Dispose()
                objControlBus = Nothing
            End If
            ' Start the control bus
            objControlBus = New clsB310ControlBus(1, 38400, gSBCType)
            objControlBus.MultiStation = False

            'create the datalogger
            gobjLogger = New clsDataLogger(goLoops)
            dLastTotalUpdate = DateAdd(DateInterval.Minute, -1, Now)

            SetMainDirectory()
            CreateAlarmFile(0)
            CreateHistoryAlarmFile(0)

            ' Blocks the UI thread for 10 seconds (10000 ms) before the default values and the
            ' unit 0 settings are loaded; the window is not shown yet at this point.
            Thread.Sleep(10000)
            SetDefaultValues()
            FillUnitIni(0)
            'Forms
            ' PANEL ONE - Default Screen label
            SetupPanel1()
            ' Panel Two - Process Informaiton
            SetupPanel2()
            ' Panel Three - Toolbar
            SetupPanel3()
            ' Set Up the Vap Panel
            SetupPanel5()


            ' For each of 4 units and 32 loops, the shutdown setting starts as the string "255",
            ' the resume mode starts at 0 and the loop starts not shut down. BuildShutDnMask is
            ' called for each entry once its gAlmShut value has been set.
            For ii = 0 To 3
                For jj = 0 To 31
                    gAlmShut(ii, jj) = "255"
                    BuildShutDnMask(ii, jj)
                    gAlmResumeMode(ii, jj) = 0
                    gIsShutDown(ii, jj) = False
                Next
            Next

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_TRACE, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, "frmMain Controls Setup")
            End If

        Catch excpt As Exception
            MsgBox("Error in frmMain.New: " & excpt.ToString)
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        End Try
    End Sub

#Region " Some Screen Changes "

    ''' <summary>
    ''' Screen numbers: 0 is summary or synoptic (chosen by SynopticOn), 1 calibration, 2 cascade, 3
    ''' trend, 4 pumps, 5 alarms and 8 setup. Screens 6 and 7 create no form, and -1 only resets the
    ''' state to screen 0 without touching the current form. Only one child form exists at a time:
    ''' the old CurrentForm is hidden, closed and disposed before the new one is created, shown and
    ''' stored back into CurrentForm.
    ''' </summary>
    Public Sub ChangeScreen(ByVal iScrn As Integer)
        Dim SDesc As String = ""
        Dim sTemp As String = ""
        Dim iTemp As Integer = 0
        Try
            ' Changes the screen and updates the screen description, and button text
            sTemp = ""
            ' When the controller is OIT locked, the title shows the lock text at once. The same
            ' suffix is appended again at the end, once the new screen's name is known.
            If objController(UnitNumber).OITLocked Then
                sTemp = RM.Rs("MAINS") & " - OIT Locked"
                ChangeScreenDisp(sTemp)
            End If
            ' Any screen change counts as user activity and restarts the automatic log-off count
            ' kept by Timer1_Tick1.
            LogOffTimer = 0
            ' Passing -1 records screen 0 and the summary title but leaves CurrentForm in place.
            ' ChangeOperMode calls it this way when an OIT lock ends, and then asks the existing
            ' form to refresh itself.
            If iScrn = -1 Then
                ' if screen is -1 then it is a temporary screen - reset it
                ' to command screen
                CurrentScreen = 0
                gCurrentScreen(UnitNumber) = 0
                SynopticOn(UnitNumber) = False
                ChangeScreenDisp(RM.Rs("SUMSC"))
                Exit Sub
            End If

            ' When the screen asked for is already shown: on screen 0 with an active controller,
            ' the synoptic flag flips and the form is rebuilt. With an inactive controller and
            ' synoptic on, the view drops back to summary and is rebuilt. In every other case
            ' nothing changes. When moving from screen 0 to another screen, the main button is
            ' first set from the current synoptic flag.
            If iScrn = CurrentScreen Then
                ' Toggle backbetween Synoptic and Summary page
                If CurrentScreen = 0 And objController(UnitNumber).Active Then
                    'Toggle backgournd and change back to Summary
                    SynopticOn(UnitNumber) = Not SynopticOn(UnitNumber)
                ElseIf iScrn = 0 And Not objController(UnitNumber).Active And SynopticOn(UnitNumber) Then
                    SynopticOn(UnitNumber) = False
                    SetMainButtonText(False)
                    picScrLbl.Image = picSummary.Image
                Else
                    Exit Sub
                End If
            ElseIf CurrentScreen = 0 Then
                ' changing screens set on to false if it was on
                SetMainButtonText(SynopticOn(UnitNumber))
            End If

            ' Go to the new screen - it should fill in the default description text 
            CurrentScreen = iScrn
            ' gCurrentScreen for the unit is stored as 0 here whatever iScrn is. Only the gauge
            ' routines store other values: 5 for the overlay, or 32 plus the loop number.
            gCurrentScreen(UnitNumber) = 0
            ierr = ierr + 10
            ' GC.Collect runs right after the dispose so that the previous form's memory is
            ' reclaimed before the next form is built.
            If CurrentForm IsNot Nothing Then
                CurrentForm.Visible = False
                CurrentForm.Close()
                CurrentForm.Dispose()
                CurrentForm = Nothing
                GC.Collect()
            End If

            ' All eight toolbar buttons go back to their default colours; the case below then
            ' paints only the button for the new screen.
            btnMain.BackColor = clrButtonDefaultBack
            btnMain.ForeColor = clrButtonDefaultFore
            btnCal.BackColor = clrButtonDefaultBack
            btnCal.ForeColor = clrButtonDefaultFore
            btnCasc.BackColor = clrButtonDefaultBack
            btnCasc.ForeColor = clrButtonDefaultFore
            btnTrend.BackColor = clrButtonDefaultBack
            btnTrend.ForeColor = clrButtonDefaultFore
            btnPumps.BackColor = clrButtonDefaultBack
            btnPumps.ForeColor = clrButtonDefaultFore
            btnAlarm.BackColor = clrButtonDefaultBack
            btnAlarm.ForeColor = clrButtonDefaultFore
            btnSetup.BackColor = clrButtonDefaultBack
            btnSetup.ForeColor = clrButtonDefaultFore
            btnSteril.BackColor = clrButtonDefaultBack
            btnSteril.ForeColor = clrButtonDefaultFore

            ' Make sure that the Button Backs are no longer selected
            Me.Refresh()


            Select Case iScrn
                Case 0

                    ' SynopticOn picks which view screen 0 shows. The main button is then given
                    ' the other view's caption and icon, which is what pressing it again toggles
                    ' to.
                    If Not SynopticOn(UnitNumber) Then


                        Dim objForm0 As New Formcolor
                        objForm0.MdiParent = Me
                        objForm0.Visible = False

                        objForm0.Show()
                        CurrentForm = objForm0
                        sTemp = RM.Rs("SUMSC")
                        'set main button on
                        btnMain.BackColor = clrButtonSelectBack
                        btnMain.ForeColor = clrButtonSelectFore
                        picScrLbl.Image = picSummary.Image
                        SetMainButtonText(True)
                        btnMain.Select()
                    Else
                        Dim objForm0 As New frmCGSynoptic
                        objForm0.MdiParent = Me
                        objForm0.Visible = False
                        objForm0.Show()
                        CurrentForm = objForm0
                        sTemp = RM.Rs("SYN")
                        'set main button on
                        btnMain.BackColor = clrButtonSelectBack
                        btnMain.ForeColor = clrButtonSelectFore
                        picScrLbl.Image = picSynoptic.Image
                        SetMainButtonText(False)
                        btnMain.Select()
                    End If

                Case 1
                    ' Screens 1 to 5 need an active controller. When it is inactive, the method
                    ' returns here, so no new form is shown and the title is not updated.
                    If Not objController(UnitNumber).Active Then Exit Sub
                    Dim objForm1 As New frmCalib
                    objForm1.MdiParent = Me

                    objForm1.Visible = False
                    objForm1.UnitNumber(UnitNumber)
                    objForm1.Show()
                    CurrentForm = objForm1
                    sTemp = RM.Rs("CALS")
                    btnCal.BackColor = Globals.clrButtonSelectBack
                    btnCal.ForeColor = Globals.clrButtonSelectFore
                Case 2
                    If Not objController(UnitNumber).Active Then Exit Sub
                    Dim objForm2 As New frmCasc1
                    objForm2.MdiParent = Me
                    objForm2.Visible = False
                    objForm2.Show()
                    CurrentForm = objForm2
                    sTemp = RM.Rs("CASCS")
                    btnCasc.BackColor = clrButtonSelectBack
                    btnCasc.ForeColor = clrButtonSelectFore
                Case 3
                    If Not objController(UnitNumber).Active Then Exit Sub
                    Dim objForm3 As New frmTrend
                    objForm3.MdiParent = Me
                    objForm3.UnitNumber = UnitNumber
                    ' The logger check comes after frmTrend is created; returning here leaves that
                    ' form unshown and CurrentForm empty.
                    If gobjLogger Is Nothing Then
                        MsgBox("Cannot show a trend form until a datalogger is started.")
                        Exit Sub
                    End If
                    objForm3.Logger = gobjLogger
                    objForm3.Show()
                    CurrentForm = objForm3
                    sTemp = RM.Rs("TRENDS")
                    btnTrend.BackColor = clrButtonSelectBack
                    btnTrend.ForeColor = clrButtonSelectFore
                Case 4
                    If Not objController(UnitNumber).Active Then Exit Sub
                    Dim objForm4 As New frmPump
                    objForm4.MdiParent = Me
                    objForm4.UnitNumber = UnitNumber
                    objForm4.Visible = False
                    objForm4.Show()
                    CurrentForm = objForm4
                    sTemp = RM.Rs("PUMPS")
                    btnPumps.BackColor = clrButtonSelectBack
                    btnPumps.ForeColor = clrButtonSelectFore
                Case 5
                    If Not objController(UnitNumber).Active Then Exit Sub
                    Dim objForm5 As New FrmAlarmMain
                    objForm5.MdiParent = Me
                    objForm5.Visible = False
                    objForm5.UnitNumber = UnitNumber
                    objForm5.Show()
                    CurrentForm = objForm5
                    sTemp = RM.Rs("ALSUM")
                    btnAlarm.BackColor = clrButtonSelectBack
                    btnAlarm.ForeColor = clrButtonSelectFore
                ' Screen 6 (opened by btnSteril) and screen 7 build no form. The MDI area is left
                ' empty, and the title is blank apart from any lock suffix.
                Case 6
                Case 7
                    ' Not Used
                Case 8
                    Dim objForm8 As New frmTabSetup
                    objForm8.MdiParent = Me
                    objForm8.Visible = False
                    objForm8.Show()
                    CurrentForm = objForm8
                    sTemp = RM.Rs("SETUPS")
                    btnSetup.BackColor = clrButtonSelectBack
                    btnSetup.ForeColor = clrButtonSelectFore
                Case Else

            End Select
            If objController(UnitNumber).OITLocked Then sTemp += " - OIT Locked"
            ChangeScreenDisp(sTemp)
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ChangeScreen")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Reopens a loop screen for the selected unit; ChangeUnit uses it when gCurrentScreen holds a
    ''' gauge. The loop is looked up in goLoops(0, ilp). Type 13 opens the alarm overlay and records
    ''' screen 5; any other type opens frmGauge and records 32 plus the loop, so loop 9 gives 41,
    ''' which ChangeUnit turns back into 9. An ilp of 255 closes the current form and opens nothing.
    ''' Unlike CallGaugeScreen, it makes no privilege, active or lock checks.
    ''' </summary>
    Public Sub CallGauge(ByVal ilp As Integer)
        Dim iSpc As Integer = 0
        Try
            LogOffTimer = 0
            iSpc = 0
            If CurrentForm IsNot Nothing Then
                CurrentForm.Close()
                CurrentForm.Dispose()
                CurrentForm = Nothing
            End If

            If ilp <> 255 Then
                Select Case goLoops(0, ilp).LoopType
                    Case 13
                        If CurrentForm IsNot Nothing Then
                            CurrentForm.Close()
                            CurrentForm.Dispose()
                            CurrentForm = Nothing
                        End If
                        gCurrentScreen(UnitNumber) = 5 ' Alarm Overlay Screen
                        Dim NewGauge As New frmOvrly
                        NewGauge.MdiParent = MainForm
                        NewGauge.Visible = False
                        NewGauge.UnitNum = UnitNumber
                        NewGauge.LoopNum = ilp
                        NewGauge.Show()
                        CurrentForm = NewGauge
                        ChangeScreenDisp(RM.Rs("OVLS"))
                        SetMainButtonText(False)
                    Case Else
                        Dim NewGauge As New frmGauge
                        NewGauge.MdiParent = MainForm
                        NewGauge.Visible = False
                        NewGauge.UnitNumber = UnitNumber
                        NewGauge.LoopNumber = ilp
                        NewGauge.Show()
                        CurrentForm = NewGauge
                        ChangeScreenDisp(RM.Rs("GAUGE"))
                        SetMainButtonText(False)
                        picScrLbl.Image = MainForm.picGauge.Image

                        ' CurrentScreen -1 matches no toolbar screen, so the next toolbar press is
                        ' never taken as a repeat of the screen already shown.
                        gCurrentScreen(UnitNumber) = 32 + ilp
                        CurrentScreen = -1
                End Select
            End If
        Catch excpt As Exception
            MsgBox(excpt.Message, MsgBoxStyle.Critical, "INNUMBER_Button")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for opening a loop from another screen. A privilege level above 20, an inactive
    ''' controller or an OIT lock stops it before anything is closed. Loop types 2 and 10 go to the
    ''' pump screen through ChangeScreen(4), type 13 goes to the alarm overlay, and any other type
    ''' opens frmGauge with gCurrentScreen set to 32 plus the loop number.
    ''' </summary>
    Public Sub CallGaugeScreen(ByVal iLp As Integer)
        Try
            LogOffTimer = 0
            If CurrentPrivilegeLevel > 20 Then Exit Sub ' can view gauge screen at high security
            If Not objController(UnitNumber).Active Or objController(UnitNumber).OITLocked Then Exit Sub
            ' Set before the switch so that ChangeScreen(4) for pump loops is not treated as a
            ' repeat when the pump screen was the last one recorded.
            CurrentScreen = -1
            If iLp <> 255 Then
                If CurrentForm IsNot Nothing Then
                    CurrentForm.Visible = False
                    CurrentForm.Close()
                    CurrentForm.Dispose()
                    CurrentForm = Nothing
                    GC.Collect()
                End If
                Select Case goLoops(0, iLp).LoopType
                    Case 13
                        gCurrentScreen(UnitNumber) = 5 ' Alarm Overlay Screen
                        Dim NewOvrly As New frmOvrly
                        NewOvrly.MdiParent = MainForm
                        NewOvrly.Visible = False
                        NewOvrly.UnitNum = UnitNumber
                        NewOvrly.LoopNum = iLp
                        NewOvrly.Show()
                        CurrentForm = NewOvrly
                        MainForm.ChangeScreenDisp(RM.Rs("OVLS"))
                    Case 2, 10 'Jump to pump setup
                        ' No form is created in this case. ChangeScreen(4) builds frmPump and,
                        ' because CurrentForm was already disposed above, finds nothing left to
                        ' close.
                        MainForm.picScrLbl.Image = MainForm.btnPumps.Image
                        MainForm.ChangeScreen(4)
                    Case Else

                        Dim NewGauge As New frmGauge
                        NewGauge.MdiParent = MainForm
                        NewGauge.Visible = False
                        NewGauge.UnitNumber = UnitNumber
                        NewGauge.LoopNumber = iLp
                        NewGauge.Show()
                        CurrentForm = NewGauge
                        MainForm.ChangeScreenDisp(RM.Rs("GAUGE"))
                        MainForm.picScrLbl.Image = MainForm.picGauge.Image
                        picScrLbl.Image = MainForm.picGauge.Image

                        gCurrentScreen(UnitNumber) = 32 + iLp
                        CurrentScreen = -1
                End Select

                ' All three cases end with the synoptic caption and icon on the main button.
                MainForm.SetMainButtonText(True)
            End If
        Catch excpt As Exception
            MsgBox(excpt.Message, MsgBoxStyle.Critical, "INNUMBER_Button")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the message bar in red; passing an empty string clears it, as frmMain_Load does.
    ''' MainUpdate1 rewrites the bar with the rotating alarm text on every fifth update, so messages
    ''' from UpdateControllerStatus stay visible only until then.
    ''' </summary>
    Public Sub ChangeErrorMsg(ByVal sdesc As String)

        Try
            P2LabelErrMsg.Text = sdesc
            P2LabelErrMsg.ForeColor = Color.Red

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ChangeErrorMsg")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the constructor. It binds controller 0 and its 32 loops from the control bus into
    ''' objController and goLoops, runs UpdateControllerStatus, sets up security, and shows the
    ''' first screen. Timer1 is enabled last, so no tick touches controller or loop objects before
    ''' they are bound.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ii, iHdwNumPar, iCtrlNumPar As Integer
        Dim iController As Integer
        Try
            iHdwNumPar = 0
            iCtrlNumPar = 0
            iController = 0
            ' Fixed 800 by 600 window at the top-left corner; the panel widths of 798 and 796 set
            ' elsewhere in this form fit inside this width.
            Me.Top = 0
            Me.Left = 0
            Me.Width = 800
            Me.Height = 600

            For ii = 0 To 3
                ' 0 marks a unit that has not been seen yet. UpdateControllerStatus moves it to 1
                ' while the controller is active, and to 2 when communication is lost after that.
                ControllerStatus(ii) = 0
            Next
            LoadIcons()
            UnitNumber = 0
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_TRACE, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, "frmMain Load")
            End If
            ' size of Screen
            iCtrlNumPar = Screen.PrimaryScreen.Bounds.Height
            iHdwNumPar = Screen.PrimaryScreen.Bounds.Width

            ' In this inner Try, a missing or inactive bus is reported and the rest of Load still
            ' runs, so objController(0) can remain Nothing; the step after UpdateControllerStatus
            ' checks for that.
            Try
                If Not objControlBus Is Nothing Then
                    If objControlBus.Status = "Inactive" Then
                        MsgBox("NO ControlBus Active", MsgBoxStyle.Critical, "ERROR-Main Form Load")
                        Exit Try
                    End If
                    ' Only controller 0 is bound: loop k of that controller becomes goLoops(0, k)
                    ' for k = 0 to 31.
                    objController(0) = objControlBus.Controllers(iController)

                    For ii = 0 To 31
                        goLoops(0, ii) = objController(iController).Loops(ii)
                    Next
                Else
                    MsgBox("NO ControlBus Object", MsgBoxStyle.Critical, "ERROR-Main Form Load")
                    Exit Try
                End If
            Catch e1 As Exception
                MsgBox(e1.Message, MsgBoxStyle.Critical, "ERROR-Main Form Load")
                If EvLogger IsNot Nothing Then
                    EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, e1.Message & e1.StackTrace)
                End If
            End Try

            ' Called once before the timer starts. If the controller is active, this sends the
            ' unit ini and the loop databases now and sets ControllerStatus to 1, so later ticks
            ' do not send them again.
            UpdateControllerStatus()

            If objController(0) IsNot Nothing Then
                objController(0).UnitName = UnitIni(0).UnitName
                objController(0).MainVersion = "Rev CGBLU50  02.02.0005"
                ' The toolbar is laid out only when the controller is already active; ChangeUnit
                ' lays it out again on a unit change.
                If objController(0).Active Then ConfigureMainButtons()

            End If

            ' Errors while the security object is created are ignored, and CurrentPrivilegeLevel
            ' keeps whatever value it already had.
            Try
                gSecurityObj = New clsSecurity()
                If gSecurityObj IsNot Nothing Then
                    Dim cui As clsUserInfo = gSecurityObj.CurrentUser
                    If cui IsNot Nothing Then
                        CurrentPrivilegeLevel = cui.PrivilegeLevel
                    Else
                        ' With no user logged on, the logon dialog is shown before the first
                        ' screen appears.
                        DoLogonDialog()
                    End If

                    If gSecurityObj.Enabled Then
                        btnSec.Visible = True
                    End If
                End If
            Catch excp As Exception
            End Try

            ' ChangeScreen(0) builds the summary form as the first child. RestartTime is taken
            ' after that; MainUpdate1 uses it for the unit button colour and the power-restored
            ' message.
            ChangeScreen(0)
            RestartTime = Now
            ChangeErrorMsg("")
            Timer1.Enabled = True
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-Load")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Sets up the title bar: the screen label on the left, later rewritten by ChangeScreenDisp; a
    ''' fixed text in the middle; and the operating mode on the right, which ChangeOperMode rewrites
    ''' on every update.
    ''' </summary>
    Private Sub SetupPanel1()
        Try
            ' Set up Panel
            Panel1.Top = 1
            Panel1.Left = 1
            Panel1.Width = 798

            Panel1.BackColor = clrTitleBack
            P1LabelForm.TextAlign = ContentAlignment.MiddleLeft
            P1LabelForm.Font = sFont
            P1LabelForm.ForeColor = clrTitleFore
            P1LabelForm.BackColor = clrTitleBack
            picScrLbl.BackColor = clrTitleBack
            picScrLbl.Image = picSummary.Image
            P1LabelForm.Text = RM.Rs("MAINS")

            ' Set Up the Label
            P1LabelQUAVOVEX.Text = "Velrora"
            P1LabelQUAVOVEX.TextAlign = ContentAlignment.MiddleCenter
            P1LabelQUAVOVEX.Font = sFont
            P1LabelQUAVOVEX.ForeColor = clrTitleFore
            P1LabelQUAVOVEX.BackColor = clrTitleBack
            P1LabelMode.Text = RM.Rs("CELL")
            P1LabelMode.TextAlign = ContentAlignment.MiddleRight
            P1LabelMode.Font = sFont
            P1LabelMode.ForeColor = clrTitleFore
            P1LabelMode.BackColor = clrTitleBack
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-SetPanel1")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Sets up the status bar, which holds the red message label written by ChangeErrorMsg and the
    ''' clock label that GetTime fills on each tick.
    ''' </summary>
    Private Sub SetupPanel2()
        Try
            ' Set up Panel
            Panel2.Left = 1
            Panel2.Width = 798
            Panel2.Height = 40
            Panel2.BackColor = clrTextDefaultBack


            ' Set Up the Label
            P2LabelErrMsg.TextAlign = ContentAlignment.MiddleLeft
            P2LabelErrMsg.Font = sFont
            P2LabelErrMsg.ForeColor = Color.Red
            P2LabelErrMsg.BackColor = Color.White

            P2LabelTime.Text = ""
            P2LabelTime.BorderStyle = BorderStyle.None
            P2LabelTime.TextAlign = ContentAlignment.MiddleRight
            P2LabelTime.Font = sFont
            P2LabelTime.BackColor = clrTextDefaultBack
            P2LabelTime.ForeColor = clrTextDefaultFore
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-SetPanel2")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Only colours and fonts are set here; positions and widths depend on the unit type and are
    ''' set by ConfigureMainButtons once a controller is active. ForeColor is written twice for each
    ''' button, and the second value is the one that stays.
    ''' </summary>
    Private Sub SetupPanel3()
        ' panel3 includes the screen selection buttons
        Try
            Dim iNumButtons As Integer = 0
            Dim iLastButton As Integer = 0

            Panel3.Left = 2
            Panel3.Width = 796
            Panel3.BackColor = clrFormBack

            btnMain.ForeColor = Color.Black
            btnMain.BackColor = clrButtonDefaultBack
            btnMain.ForeColor = clrButtonDefaultFore
            btnMain.Font = sFont
            btnCal.ForeColor = Color.Black
            btnCal.BackColor = clrButtonDefaultBack
            btnCal.ForeColor = clrButtonDefaultFore
            btnCal.Font = sFont
            btnCasc.ForeColor = Color.Black
            btnCasc.BackColor = clrButtonDefaultBack
            btnCasc.ForeColor = clrButtonDefaultFore
            btnCasc.Font = sFont
            btnTrend.ForeColor = Color.Black
            btnTrend.BackColor = clrButtonDefaultBack
            btnTrend.ForeColor = clrButtonDefaultFore
            btnTrend.Font = sFont
            btnPumps.ForeColor = Color.Black
            btnPumps.BackColor = clrButtonDefaultBack
            btnPumps.ForeColor = clrButtonDefaultFore
            btnPumps.Font = sFont
            btnAlarm.ForeColor = Color.Black
            btnAlarm.BackColor = clrButtonDefaultBack
            btnAlarm.ForeColor = clrButtonDefaultFore
            btnAlarm.Font = sFont
            btnSetup.ForeColor = Color.Black
            btnSetup.BackColor = clrButtonDefaultBack
            btnSetup.ForeColor = clrButtonDefaultFore
            btnSetup.Font = sFont
            btnSteril.ForeColor = Color.Black
            btnSteril.BackColor = clrButtonDefaultBack
            btnSteril.ForeColor = clrButtonDefaultFore
            btnSteril.Font = sFont
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-SetPanel3")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Lays the toolbar out in one row: every button gets the same width and sits at 2 + index ×
    ''' (width + 1), with btnSteril inserted before btnSetup only for unit type 1. Type 1 uses 8
    ''' buttons of 98, so btnSetup at index 7 sits at 2 + 7 × 99 = 695 and ends at 793. Other types
    ''' use 7 buttons of 112, so btnSetup at index 6 sits at 2 + 6 × 113 = 680 and ends at 792. Both
    ''' layouts fit inside the 796-wide Panel3.
    ''' </summary>
    Sub ConfigureMainButtons()
        ' Important: set the current unit first, otherwise button 
        ' error checking will raise the alarm
        Try
            Dim iWidth As Integer
            Dim iNumButtons As Integer
            Dim iLastButton As Integer = 0

            ' On screen 0 the main button names the view that is not shown; on other screens it
            ' names the view that screen 0 would open.
            If CurrentScreen = 0 Then
                SetMainButtonText(Not SynopticOn(UnitNumber))
            Else
                SetMainButtonText(SynopticOn(UnitNumber))
            End If

            btnCal.Text = RM.Rs("CAL")
            btnCasc.Text = RM.Rs("CASC")
            btnTrend.Text = RM.Rs("TREND")
            btnPumps.Text = RM.Rs("PUMP")
            btnAlarm.Text = RM.Rs("ALM")
            btnSetup.Text = RM.Rs("SETUP")
            btnSteril.Text = RM.Rs("STER")

            If UnitIni(UnitNumber).UnitType = 1 Then
                btnSteril.Visible = True
                iNumButtons = 8
                iWidth = 98
            Else
                btnSteril.Visible = False
                iNumButtons = 7
                iWidth = 16 * 7
            End If
            btnMain.Left = 2 + iLastButton * (iWidth + 1)
            btnMain.Width = iWidth
            iLastButton += 1
            btnCal.Left = 2 + iLastButton * (iWidth + 1)
            btnCal.Width = iWidth
            iLastButton += 1
            btnCasc.Left = 2 + iLastButton * (iWidth + 1)
            btnCasc.Width = iWidth
            iLastButton += 1
            btnTrend.Left = 2 + iLastButton * (iWidth + 1)
            btnTrend.Width = iWidth
            iLastButton += 1
            btnPumps.Left = 2 + iLastButton * (iWidth + 1)
            btnPumps.Width = iWidth
            iLastButton += 1
            btnAlarm.Left = 2 + iLastButton * (iWidth + 1)
            btnAlarm.Width = iWidth
            iLastButton += 1
            If iNumButtons > 7 Then
                btnSteril.Left = 2 + iLastButton * (iWidth + 1)
                btnSteril.Width = iWidth
                iLastButton += 1
            End If
            btnSetup.Left = 2 + iLastButton * (iWidth + 1)
            btnSetup.Width = iWidth

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ConfigureMainButtons")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally

        End Try


    End Sub
    ''' <summary>
    ''' All four unit buttons start hidden and carry the unit names from UnitIni. MainUpdate1 later
    ''' decides the visibility and colour, and rewrites the names on every update.
    ''' </summary>
    Public Sub SetupPanel5()
        Try

            Dim iWidth As Integer = 0
            Dim iLastButton As Integer = 0
            Dim iii As Integer = 0
            ' Set up Panel
            Panel5.BackColor = clrFormBack

            ' Set up label

            btnUnit1.Visible = False
            btnUnit1.TextAlign = ContentAlignment.MiddleCenter
            btnUnit1.BackColor = clrButtonDefaultBack
            btnUnit1.ForeColor = clrButtonDefaultFore
            btnUnit1.Font = sFont
            btnUnit1.Text = UnitIni(0).UnitName

            btnUnit2.Visible = False
            btnUnit2.TextAlign = ContentAlignment.MiddleCenter
            btnUnit2.BackColor = clrButtonDefaultBack
            btnUnit2.ForeColor = clrButtonDefaultFore
            btnUnit2.Font = sFont
            btnUnit2.Text = UnitIni(1).UnitName

            btnUnit3.Visible = False
            btnUnit3.TextAlign = ContentAlignment.MiddleCenter
            btnUnit3.BackColor = clrButtonDefaultBack
            btnUnit3.ForeColor = clrButtonDefaultFore
            btnUnit3.Font = sFont
            btnUnit3.Text = UnitIni(2).UnitName

            btnUnit4.Visible = False
            btnUnit4.TextAlign = ContentAlignment.MiddleCenter
            btnUnit4.BackColor = clrButtonDefaultBack
            btnUnit4.ForeColor = clrButtonDefaultFore
            btnUnit4.Font = sFont
            btnUnit4.Text = UnitIni(3).UnitName
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-SetPanel5")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Callers pass an already translated title, including any OIT lock suffix.
    ''' </summary>
    Public Sub ChangeScreenDisp(ByVal stemp As String)
        ' Changes the screen label 
        Try

            P1LabelForm.Text = stemp

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ChgScreenDisp")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' InvariantInfo keeps English month abbreviations whatever the interface language. The pattern
    ''' gives a two-digit day, a three-letter month, a four-digit year, three spaces, and 24-hour
    ''' hours and minutes.
    ''' </summary>
    Private Sub GetTime()
        ' changes the time on the timer label
        Try
            Dim time As Date = Date.Now
            Dim str As String = time.ToString("dd MMM yyyy   HH:mm", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            P2LabelTime.Text = str

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-GetTime")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Tear-down order: Timer1 stops first so no tick runs against objects being released. Then go
    ''' the data logger, the 32 loops of unit 0, the controller reference and finally the control
    ''' bus. nWhere records the last step reached and is shown in the error box if a step fails.
    ''' EndProgram runs after the Try whether or not a step failed.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim nWhere As Integer = 0
        Try
            Dim iUnit As Integer = 0
            Dim iLp As Integer = 0
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_TRACE, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, "frmMain Closing")
            End If

            If Timer1.Enabled Then Timer1.Enabled = False
            nWhere = 10
            If gobjLogger IsNot Nothing Then
                gobjLogger.Dispose()
                gobjLogger = Nothing
            End If

            nWhere = 2

            ' Make sure that the loops and the coil objects are deactivated
            For iLp = 0 To 31
                If goLoops(0, iLp) IsNot Nothing Then
                    ' Each loop is marked inactive before its reference is dropped.
                    goLoops(0, iLp).Active = False
                    goLoops(0, iLp) = Nothing
                End If
            Next
            nWhere = 3
            ' Deactivate the controller and destroy the objects

            nWhere = 4
            objController(0) = Nothing

            ' Make sure that the comm port has been closed

            nWhere = 5
            If Not objControlBus Is Nothing Then
                objControlBus.Dispose()
                objControlBus = Nothing
            End If
            nWhere = 6
        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & nWhere & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-Closing")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
        EndProgram()
    End Sub

#End Region
#Region " Change Module "


    ''' <summary>
    ''' Choosing the unit already selected does nothing. Otherwise UnitNumber is set to 0 whatever
    ''' iTemp is, and the screen stored in gCurrentScreen for it is restored. Values of 32 and above
    ''' reopen the gauge for that value minus 32 through CallGauge; another screen number goes
    ''' through ChangeScreen; the same screen only asks CurrentForm to refresh for iTemp. An OIT
    ''' lock on unit 0 forces screen 0, and a lock on the previously selected unit calls
    ''' ChangeScreen(-1). Both cases return before the operating mode and toolbar are updated.
    ''' </summary>
    Public Sub ChangeUnit(ByVal iTemp As Integer)
        ' iTemp is the desired active controller
        ' unitnum ius ithe old number, unit num is teh new one
        ' It first checks to see whether active changed.  If so, it updates 
        ' the panel5 buttons, and then moves on to screen order
        Dim iTemp1 As Integer
        Try
            LogOffTimer = 0
            Dim iSpc As Integer = 0

            ' set unit number to 0 11/9/11 to correspond with Windows SCADA page

            If UnitNumber = iTemp Then Exit Sub
            iTemp1 = UnitNumber
            UnitNumber = 0
            'change the places
            If objController(UnitNumber).OITLocked Then
                ChangeScreen(0)
                Exit Sub
            End If
            If objController(iTemp1).OITLocked Then
                ChangeScreen(-1)
                Exit Sub
            End If

            If gCurrentScreen(UnitNumber) >= 32 Then
                CallGauge(gCurrentScreen(UnitNumber) - 32)
            ElseIf gCurrentScreen(UnitNumber) <> CurrentScreen Then
                ChangeScreen(gCurrentScreen(UnitNumber))
            Else
                If CurrentForm IsNot Nothing Then
                    ' The cast to Object makes this a late-bound call, which Option Strict Off at
                    ' the top of the file allows. A form without a ChangeUnitUpdate method raises
                    ' a runtime error, which is caught below.
                    CType(CurrentForm, Object).ChangeUnitUpdate(iTemp)
                End If
            End If
            ChangeOperMode(UnitNumber)
            ConfigureMainButtons()

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ChangeUnit")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub

#End Region
#Region " General Function"


    ''' <summary>
    ''' Diagnostic button: shows the settings and live values of loop 9 of unit 0, plus controller
    ''' 0's gas mix period, in one message box. A missing loop or controller raises an error, which
    ''' is shown and logged.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' show the values of a loop
        Try
            Dim ii As Integer
            ii = 9
            MsgBox(goLoops(0, ii).LpName & vbNewLine & _
                    "LPNumber = " & goLoops(0, ii).LpNumber & vbNewLine & _
                    "Active = " & goLoops(0, ii).Active & vbNewLine & _
                    "PV = " & goLoops(0, ii).CurrValue & vbNewLine & _
                    "Setpthilim   = " & goLoops(0, ii).SPHighLimit & vbNewLine & _
                    "Setptlowlim  = " & goLoops(0, ii).SPLowLimit & vbNewLine & _
                    "Setpt  = " & goLoops(0, ii).SetPoint & vbNewLine & _
                    "P Gain = " & goLoops(0, ii).PGain & vbNewLine & _
                    "I Gain = " & goLoops(0, ii).IGain & vbNewLine & _
                    "D Gain = " & goLoops(0, ii).DGain & vbNewLine & _
                    "InputDevice = " & goLoops(0, ii).InputDevice & vbNewLine & _
                    "InputModule = " & goLoops(0, ii).InputModule & vbNewLine & _
                    "InputType = " & goLoops(0, ii).InputType & vbNewLine & _
                    "mAmp0To20 = " & goLoops(0, ii).mAmp0To20 & vbNewLine & _
                    "LoopType = " & goLoops(0, ii).LoopType & vbNewLine & _
                    "Norm Const = " & goLoops(0, ii).NormConst & vbNewLine & _
                    "PWM Period = " & goLoops(0, ii).PWMPeriod & vbNewLine & _
                    "InputOffset = " & goLoops(0, ii).InputOffset & vbNewLine & _
                    "OutputDeviceA = " & goLoops(0, ii).OutputADevice & vbNewLine & _
                    "OutputModule = " & goLoops(0, ii).OutputModuleA & vbNewLine & _
                    "OutputType = " & goLoops(0, ii).OutputTypeA & vbNewLine & _
                    "OutputAction = " & goLoops(0, ii).OutputAction & vbNewLine & _
                    "Control Mode = " & goLoops(0, ii).ControlMode & vbNewLine & _
                    "CalGain    = " & goLoops(0, ii).CalSpanGain & vbNewLine & _
                    "ZeroStd    = " & goLoops(0, ii).ZeroStandard & vbNewLine & _
                    "Sensitivity= " & goLoops(0, ii).Sensitivity & vbNewLine & _
                    "Raw Input  = " & goLoops(0, ii).RawInput & vbNewLine & vbNewLine & _
                    "Gas Mix Period" & objController(0).GasMixPeriod)


        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-Button1")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Per-tick refresh, called by Timer1_Tick1 whenever UpdateDelay is 0. It evaluates only unit 0
    ''' (unitIndx stays 0, so btnUnit1 is the button used). Operating mode, controller status,
    ''' heater icon, unit button colour, pump totals and TestAlarm run on every call; the audible
    ''' alarm runs on every third call and the rotating message on every fifth. Any exception
    ''' disables Timer1, so updates stop until something enables it again.
    ''' </summary>
    Private Sub MainUpdate1()
        Dim bisAlm As Boolean
        Dim ichar As Double
        Dim itime As Date
        Dim iii As Integer
        Dim unitIndx As Integer = 0
        Dim jjj As Integer = 0
        Dim kkk As Integer = 0

        Dim strAlarm As String
        itime = Now
        ichar = 0
        iii = 0

        Try
            Dim objButton As Button
            Dim iLp, iRet, Ichk As Integer

            ' Runs on every update, so a change in the controller's OIT lock is acted on at the
            ' next tick.
            ChangeOperMode(UnitNumber)
            If gSecurityObj IsNot Nothing Then
                btnSec.Visible = gSecurityObj.Enabled
            End If

            btnUnit1.Text = UnitIni(0).UnitName
            btnUnit2.Text = UnitIni(1).UnitName
            btnUnit3.Text = UnitIni(2).UnitName
            btnUnit4.Text = UnitIni(3).UnitName

            objButton = Nothing
            ' Get the status of all of the Controllers

            UpdateControllerStatus()
            unitIndx = 0

            If unitIndx = 0 Then
                objButton = btnUnit1
            ElseIf unitIndx = 1 Then
                objButton = btnUnit2
            ElseIf unitIndx = 2 Then
                objButton = btnUnit3
            ElseIf unitIndx = 3 Then
                objButton = btnUnit4
            End If

            If objController(unitIndx).Active Then
                ' Update the buttons with the appropriate label, and change color if there are alarms
                ' no alarm: dim blue
                ' Unacknoewledged Alarm, bright red
                ' Acknoewledged Alarm, dim red
                If objController(unitIndx).ExHtrOn Then
                    ' The Is checks compare image references and assign only when the state
                    ' changed, so the button is not reassigned every tick. btnHeater_Click uses
                    ' the same reference test to learn the current state.
                    If Not btnHeater.Image Is picHtrOn.Image Then btnHeater.Image = picHtrOn.Image
                Else
                    If Not btnHeater.Image Is picHtrOff.Image Then btnHeater.Image = picHtrOff.Image
                End If

                bisAlm = False
                ' bisAlm becomes True at the first active loop with an unacknowledged alarm;
                ' inactive loops are skipped.
                For iii = 0 To 31
                    If goLoops(unitIndx, iii).Active And gAlmActive(unitIndx, iii).UnAckAlarm Then
                        bisAlm = True
                        Exit For
                    End If
                Next

                objButton.Visible = True
                objButton.ForeColor = clrButtonSelectFore
                ' The selected unit shows the select colour, and any other unit the default
                ' colour, only when there is no unacknowledged alarm and RestartTime is Nothing.
                ' Otherwise they show clrcmdOffBack and dark red respectively.
                If unitIndx = UnitNumber Then
                    If Not bisAlm And RestartTime = Nothing Then
                        objButton.BackColor = clrButtonSelectBack
                    Else
                        objButton.BackColor = clrcmdOffBack
                    End If
                Else
                    If Not bisAlm And RestartTime = Nothing Then
                        objButton.BackColor = clrButtonDefaultBack
                    Else
                        objButton.BackColor = Drawing.Color.DarkRed
                    End If
                End If
            Else
                ' An inactive controller sends the selected unit back to screen 0 on every tick,
                ' except while the setup screen (8) is open; when the summary is already shown,
                ' that call returns without rebuilding. A unit that has lost communication (status
                ' 2) keeps its button visible in the off colour, and a unit never seen is hidden.
                If UnitNumber = unitIndx And Not CurrentScreen = 8 Then ChangeScreen(0)
                If ControllerStatus(unitIndx) = 2 Then
                    objButton.ForeColor = clrButtonSelectFore
                    objButton.BackColor = clrcmdOffBack
                Else
                    objButton.Visible = False
                End If
            End If
            objButton = Nothing

            ' Flow totals are computed for each active loop of the unit, unless bNewCfgUnit equals
            ' this unit index.
            If Not bNewCfgUnit = unitIndx Then
                If objController(unitIndx).Active Then
                    jjj = 0
                    Do Until jjj > 31
                        If goLoops(unitIndx, jjj).Active Then
                            Call PumpCalcTotalFlowRate(unitIndx, jjj)
                        End If
                        jjj = jjj + 1
                    Loop
                End If
            End If

            TestAlarm(unitIndx)

            ' gAlm5Sec counts updates. When it reaches 3 it is reset, and the 32 loops of unit 0
            ' are searched for an audible alarm, so the sound is started at most once every three
            ' updates.
            gAlm5Sec = gAlm5Sec + 1
            If gAlm5Sec >= 3 Then
                gAlm5Sec = 0
                unitIndx = 0
                jjj = 0
                Do
                    If gAlmActive(unitIndx, jjj).AudAlarm = True Then
                        Try

                            iRet = auxSetVolume(0, -1)         'maximum volume on AUX (sound card stereo) 
                            iRet = waveOutSetVolume(0, -1)        'maximum volume on WAVE (sound card wav) 
                            ' &H20001 combines SND_FILENAME (&H20000), which makes the string a
                            ' file path, with SND_ASYNC (1), which makes PlaySound return without
                            ' waiting for the sound to finish.
                            iRet = PlaySound(READDRIVE & "DORVONIA\Locked\Alarm.wav", 0, &H20001)
                        Catch excpt As Exception
                            MsgBox("Error Playing alarm sound file.")
                        End Try
                        ' Setting unitIndx to 4 and leaving the loop means at most one sound is
                        ' started per check, even when several loops are audible.
                        unitIndx = 4
                        Exit Do
                    End If
                    jjj = jjj + 1
                Loop Until jjj > 31
            End If

            Dim ick As Integer = 0
            LastAlmCnt = LastAlmCnt + 1
            ' Every fifth update, the message bar shows the next alarm after the one shown last,
            ' so several alarms take turns on the single bar.
            If LastAlmCnt >= 5 Then
                LastAlmCnt = 0
                strAlarm = ""
                unitIndx = 0
                ' The scan starts one past LastAlmLoop and takes at most 33 steps. With
                ' LastAlmLoop = 5, it checks loops 6 to 31, then the hardware modules at position
                ' 32, then wraps to loop 0 and continues. The first loop found in an alarm state
                ' ends the scan and becomes LastAlmLoop, so the next rotation begins after it.
                jjj = LastAlmLoop
                iLp = 0
                Do
                    jjj += 1
                    ' Position 32 stands for hardware modules 0 to 14, with module 9 excluded. An
                    ' alarmed, unacknowledged module sets the message text, but the scan then
                    ' continues from loop 0, and any loop alarm found afterwards replaces that
                    ' text.
                    If jjj >= 32 Then
                        ' Check to see if a hardware module has an alarma
                        jjj = 32
                        For Ichk = 0 To 14
                            If gHdwModuleAlarm(unitIndx, Ichk) And Not gHdwModuleAlmAck(unitIndx, Ichk) And Not Ichk = 9 Then
                                ' Update the Alarm string
                                strAlarm = "Unit " & unitIndx + 1 & ", " & objController(unitIndx).HdwModules(Ichk).ModuleName & " not Active."
                                LastAlmUnit = unitIndx
                                LastAlmLoop = jjj
                            End If
                        Next
                    End If

                    ' Check for next active alarm - aah, aal, adh, adl, cm
                    ' Loop through all of the aarms to find the next alarm
                    If jjj > 31 Then jjj = 0

                    ' Each loop's states are tested in a fixed order: ABHiState, ABLoState,
                    ' DvHiState, DvLoState, then CommState. Only the first one in the ALARM state
                    ' is reported for that loop.
                    If gAlmActive(unitIndx, jjj).ABHiState = AlarmCodes.ALARM Then
                        strAlarm = "Unit " & unitIndx + 1 & ", " & goLoops(unitIndx, jjj).LpName & " --- " & RM.Rs("AAH")
                        LastAlmUnit = unitIndx
                        LastAlmLoop = jjj
                        Exit Do
                    ElseIf gAlmActive(unitIndx, jjj).ABLoState = AlarmCodes.ALARM Then
                        strAlarm = "Unit " & unitIndx + 1 & ", " & goLoops(unitIndx, jjj).LpName & " --- " & RM.Rs("AAL")
                        LastAlmUnit = unitIndx
                        LastAlmLoop = jjj
                        Exit Do
                    ElseIf gAlmActive(unitIndx, jjj).DvHiState = AlarmCodes.ALARM Then
                        strAlarm = "Unit " & unitIndx + 1 & ", " & goLoops(unitIndx, jjj).LpName & " --- " & RM.Rs("ADH")
                        LastAlmUnit = unitIndx
                        LastAlmLoop = jjj
                        Exit Do
                    ElseIf gAlmActive(unitIndx, jjj).DvLoState = AlarmCodes.ALARM Then
                        strAlarm = "Unit " & unitIndx + 1 & ", " & goLoops(unitIndx, jjj).LpName & " --- " & RM.Rs("ADL")
                        LastAlmUnit = unitIndx
                        LastAlmLoop = jjj
                        Exit Do
                    ElseIf gAlmActive(unitIndx, jjj).CommState = AlarmCodes.ALARM Then
                        strAlarm = "Unit " & unitIndx + 1 & ", " & goLoops(unitIndx, jjj).LpName & " --- " & RM.Rs("ACM")
                        LastAlmUnit = unitIndx
                        LastAlmLoop = jjj
                        Exit Do
                    End If

                    iLp += 1
                Loop Until iLp > 32

                ' With no alarm text and a RestartTime set, the bar shows the power-restored time
                ' instead, formatted with the invariant culture and including seconds.
                If strAlarm = "" And Not RestartTime = Nothing Then strAlarm = "Power Restored " & RestartTime.ToString("dd MMM yyyy   HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                ' For unit type 1 the first seven characters ("Unit 1,") are dropped, so "Unit 1,
                ' Temp --- text" becomes " Temp --- text".
                If Strings.Left(strAlarm, 4) = "Unit" And UnitIni(0).UnitType = 1 Then strAlarm = Strings.Right(strAlarm, Len(strAlarm) - 7)

                ' An empty string here clears the bar, which also removes any communications
                ' message left by UpdateControllerStatus.
                MainForm.ChangeErrorMsg(strAlarm)


            End If
        Catch excpt As Exception
            Timer1.Enabled = False
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-MainUpdate1")
            If EvLogger IsNot Nothing Then

                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Switches the screen buttons that need a logged-on user. btnMain and btnTrend are not
    ''' touched, so the summary and trend screens stay reachable after LogOff.
    ''' </summary>
    Public Sub SetMainButtonEnable(ByVal En As Boolean)
        btnCasc.Enabled = En
        btnPumps.Enabled = En
        btnSteril.Enabled = En
        btnCal.Enabled = En
        btnSetup.Enabled = En
        btnAlarm.Enabled = En
    End Sub


    ''' <summary>
    ''' Sets the mode label and the controller's OperatingMode from UnitIni: "Fermentation" gives 1
    ''' and any other text gives 0. UnitIni(iunit).OITLocked holds the last lock state seen, so each
    ''' lock branch below acts only once per change: it saves the new value to the control ini,
    ''' switches screens and asks CurrentForm to refresh. Later calls with the same state only
    ''' repeat the button enabling.
    ''' </summary>
    Sub ChangeOperMode(ByVal iunit As Integer)

        Try
            If UnitIni(iunit).ControlMode <> "Fermentation" Then
                P1LabelMode.Text = RM.Rs("CELL")
                objController(iunit).OperatingMode = 0
            Else
                P1LabelMode.Text = RM.Rs("FERM")
                objController(iunit).OperatingMode = 1
            End If

            ' btnSetup is not disabled here; while the unit is locked, btnSetup_Click shows the
            ' lock information dialog instead of the setup screen.
            If objController(iunit).OITLocked Then
                btnAlarm.Enabled = False
                btnCal.Enabled = False
                btnCasc.Enabled = False
                btnTrend.Enabled = False
                btnPumps.Enabled = False
                btnSteril.Enabled = False
                If UnitIni(iunit).OITLocked = 0 Then
                    UnitIni(iunit).OITLocked = 1
                    SaveControlIniValue(iunit, "OITLocked", "1")
                    ' On the change to locked, screen 0 is shown and the current form is then
                    ' asked to refresh for the selected unit.
                    ChangeScreen(0)
                    If CurrentForm IsNot Nothing Then CType(CurrentForm, Object).ChangeUnitUpdate(UnitNumber)
                    Exit Sub
                End If
            Else
                btnAlarm.Enabled = True
                btnCal.Enabled = True
                btnCasc.Enabled = True
                btnTrend.Enabled = True
                btnPumps.Enabled = True
                btnSteril.Enabled = True
                btnSetup.Enabled = True
                If Not gSecurityObj Is Nothing Then
                    ' With security enabled and no user logged on, the buttons just enabled are
                    ' disabled again; btnTrend stays enabled.
                    If gSecurityObj.Enabled And gSecurityObj.CurrentUser Is Nothing Then SetMainButtonEnable(False)
                End If
                If UnitIni(iunit).OITLocked = 1 Then
                    UnitIni(iunit).OITLocked = 0
                    SaveControlIniValue(iunit, "OITLocked", "0")
                    ' On the change to unlocked, ChangeScreen(-1) only resets the screen state to
                    ' summary. The existing form is kept and refreshed through ChangeUnitUpdate.
                    ChangeScreen(-1)
                    If CurrentForm IsNot Nothing Then CType(CurrentForm, Object).ChangeUnitUpdate(UnitNumber)
                End If
            End If

        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-ChangeOperatingMode")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub TimeLabel_Click()

    End Sub


    ''' <summary>
    ''' Test button: writes UseMouse=1 into section [Mouse] of a fixed test ini file through the
    ''' Win32 WritePrivateProfileString call, which returns nonzero on success.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        'Window data collection tryout DVD 2
        Dim iRet As Long
        Dim strIniFile As String
        Dim TempSection As String
        Dim TempVal As String
        Dim KeyValue As String
        strIniFile = "C:\INITest.txt"
        TempSection = "Mouse"
        KeyValue = "UseMouse"
        TempVal = "1"
        iRet = WritePrivateProfileString(TempSection, KeyValue, TempVal, strIniFile)
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Test button: assigns values to LpName and ControlMode of loop 3. The number 34 is passed
    ''' without a compile-time type check, and any error raised by the loop object is shown and
    ''' logged.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            goLoops(0, 3).LpName = 34
            goLoops(0, 3).ControlMode = "Help"
        Catch excpt As Exception
            MsgBox("Sam Send wrong data type")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Test button: walks the 32 loops of unit 0 when controller 0 is active. An exception during
    ''' the walk shows the failure message and is logged.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Try
            If objController(0).Active Then
                Dim ii As Integer
                For ii = 0 To 31
                    If goLoops(0, ii).Active Then
                    End If
                Next
            End If
        Catch excpt As Exception
            MsgBox("Testing Controller Failed")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Test button: reads UseMouse from [Mouse] in the test file that Button9 writes, with an empty
    ''' default. It shows the return value of GetPrivateProfileString, which is the number of
    ''' characters copied into TempVal.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim lResult As Long
        Dim TempSection As String
        Dim TempVal As String
        Dim [Default] As String
        Dim KeyValue As String
        Dim Size As Integer
        Dim strIniFile As String
        TempVal = New String(" "c, 4)
        Size = 5
        strIniFile = "C:\INITest.txt"
        Try
            TempSection = "Mouse"
            KeyValue = "UseMouse"
            [Default] = ""
            lResult = GetPrivateProfileString(TempSection, KeyValue, [Default], TempVal, Size, strIniFile)
            MsgBox(lResult)
        Catch excpt As Exception
            MsgBox(excpt.Message)
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Per-tick housekeeping in a fixed order: maintenance-mode expiry, automatic log-off, a trace
    ''' entry, the clock, checks that the bus and its four controllers still exist, the SCADA check,
    ''' optional data logging, and finally MainUpdate1. TimerFlag is cleared on every path out,
    ''' including the early exits and after a caught exception.
    ''' </summary>
    Private Sub Timer1_Tick1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Update the screen components every second
        Try
            ' update time

            If TimerFlag Then Exit Sub
            ' Maintenance mode lasts only while the file named in MaintKeyFile exists; an empty
            ' name or a missing file ends it on the next tick.
            If MaintModeTimer > 0 Then
                If (MaintKeyFile = "" Or Not IO.File.Exists(MaintKeyFile)) Then
                    MaintModeTimer = 0
                    EngMaintMode = False
                    objController(0).MaintenanceMode = False
                    SetNormalMode()
                End If
            End If

            ' gLogOffTime is counted in ticks, and 0 turns automatic log-off off. LogOffTimer is
            ' reset by screen changes and logon, so with gLogOffTime = 300 the user is logged off
            ' on the 301st tick without such activity.
            If gLogOffTime > 0 Then
                LogOffTimer += 1
                If LogOffTimer > gLogOffTime Then
                    LogOffTimer = 0
                    LogOff()
                End If
            End If

            ' The guard is raised only after the maintenance and log-off checks; the re-entry test
            ' at the top still skips them for a tick that arrives while an update is running.
            TimerFlag = True


            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_TRACE, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, "frmMain Timer Tick")
            End If
            GetTime()

            ' Do checks for main form
            If objControlBus Is Nothing Then
                ' Without the bus, this box is shown and the tick ends on each tick until the bus
                ' exists again.
                MsgBox(" frmMain: Lost reference to control bus object.")
                TimerFlag = False
                Exit Sub
            End If

            Dim iUnit As Integer
            ' All four controller slots must exist on the bus, even though the update uses only
            ' controller 0; a missing slot ends this tick before MainUpdate1 runs.
            For iUnit = 0 To 3
                If objControlBus.Controllers(iUnit) Is Nothing Then
                    MsgBox(" frmMain: Lost reference to controller " & iUnit & ".")
                    TimerFlag = False
                    Exit Sub
                End If
            Next

            'check for an SCADA client
            ScadaTimeout -= 1
            ' ScadaTimeout drops by one per tick. Every 60 ticks, the SCADA port state is read,
            ' the port is reassigned from MainIni when SCADA is not active, and expired alarms are
            ' purged.
            If ScadaTimeout <= 0 Then
                ScadaTimeout = 60
                ScadaPortActive = objControlBus.Controllers(0).SCADAPortObj.SCADA_Active
                If Not ScadaPortActive Then
                    objControlBus.Controllers(0).SCADAPortObj.SCADACommPort = MainIni.SCADACommPort
                End If
                PurgeExpiredAlarms()
            End If
            ' With bOptoLogOn set, module 8 data is written when the countdown stands at 60 or 30,
            ' which is twice per 60-tick cycle.
            If bOptoLogOn And (ScadaTimeout = 60 Or ScadaTimeout = 30) Then
                If Not objController(0) Is Nothing AndAlso Not objController(0).HdwModules(8) Is Nothing Then gobjPHLogger.WriteLogData(objController(0).HdwModules(8))
            End If
            ' If it is time to update all controller information, do so;
            ' If it is time to update the current screen, do so; 

            If UpdateDelay > 0 Then
                UpdateDelay = UpdateDelay - 1
            Else
                ' Update the main form
                MainUpdate1()
            End If


        Catch excpt As Exception
            MsgBox(excpt.Message & vbNewLine & vbNewLine & excpt.StackTrace, MsgBoxStyle.Critical, "ERROR:MainMDI-Timer1")
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_ERROR, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, excpt.Message & excpt.StackTrace)
            End If

        Finally
        End Try
        TimerFlag = False
    End Sub

    Private Sub P2LabelTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2LabelTime.Click

    End Sub

    Private Sub btnMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMain.Click
        picScrLbl.Image = btnMain.Image
        ChangeScreen(0)
    End Sub

    ''' <summary>
    ''' A lower CurrentPrivilegeLevel means stronger rights. Calibration, cascade, pumps, alarms and
    ''' btnSteril need 20 or less, and setup needs 10 or less. LogOff sets the level to 100, which
    ''' blocks all of these; btnMain and btnTrend have no check.
    ''' </summary>
    Private Sub btnCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCal.Click
        If CurrentPrivilegeLevel > 20 Then Exit Sub ' can only view screen at high security
        picScrLbl.Image = btnCal.Image
        ChangeScreen(1)
    End Sub

    Private Sub btnCasc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCasc.Click
        If CurrentPrivilegeLevel > 20 Then Exit Sub
        picScrLbl.Image = btnCasc.Image
        ChangeScreen(2)
    End Sub

    Private Sub btnTrend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTrend.Click
        picScrLbl.Image = btnTrend.Image
        ChangeScreen(3)
    End Sub

    Private Sub btnPumps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPumps.Click
        If CurrentPrivilegeLevel > 20 Then Exit Sub ' can view screen at high security
        picScrLbl.Image = btnPumps.Image
        ChangeScreen(4)
    End Sub

    Private Sub btnAlarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlarm.Click
        If CurrentPrivilegeLevel > 20 Then Exit Sub ' can only view screen at high security
        picScrLbl.Image = btnAlarm.Image
        ChangeScreen(5)
    End Sub

    Private Sub btnSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetup.Click
        If CurrentPrivilegeLevel > 10 Then Exit Sub ' can only view screen at medium security
        ' When the unit is OIT locked, the setup screen is replaced by a modal dialog that is
        ' given the SCADA port's mode.
        If objController(UnitNumber).OITLocked Then
            Dim flk As New frmLockInfo
            flk.SetLabel(objController(UnitNumber).SCADAPortObj.SCADAMode)
            flk.ShowDialog()
        Else
            picScrLbl.Image = btnSetup.Image
            ChangeScreen(8)
        End If
    End Sub

    Private Sub btnUnit1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnit1.Click
        ChangeUnit(0)
    End Sub

    Private Sub btnUnit2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnit2.Click
        ChangeUnit(1)
    End Sub

    Private Sub btnUnit3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnit3.Click
        ChangeUnit(2)
    End Sub

    Private Sub btnUnit4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnit4.Click
        ChangeUnit(3)
    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' edited 16.6.04
        If EvLogger IsNot Nothing Then
            EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.LOG_TRACE, clsQUAVOVEXEventLogger.LogTargets.LOG_FILE, "frmMain Activated")
        End If

    End Sub

    Private Sub btnSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeScreen(9)
    End Sub


    ''' <summary>
    ''' Tracks communication with controller 0 only (ii stays 0) through ControllerStatus: 1 while
    ''' active, and 2 once it was 1 and is no longer active. On each move to active from any other
    ''' state, the unit ini and all 32 loop databases are sent, and the first LT_SSPH loop gets its
    ''' calibration parameters. On every call while active, the AuxPhModule flag, NumTMFCs and the
    ''' scale interface are refreshed. Errors are shown in a message box but not logged.
    ''' </summary>
    Private Sub UpdateControllerStatus()
        ' Toggle falg every 5 seconds, if Main Form does not hear from a unit
        ' it knocks off all communications
        Dim hmModule As clsB310HdwModule
        Try
            Dim iiCount As Byte
            Dim ii As Integer = 0

            If Not objController(ii) Is Nothing Then
                If objController(ii).Active Then

                    bHasHdw = True
                    ' if comm restored, send the unit db to the dll
                    hmModule = objController(ii).HdwModules(6)
                    If Not hmModule Is Nothing Then
                        ' Hardware module 6 present and active sets AuxPhModule to 1; an absent or
                        ' inactive module gives 0.
                        If hmModule.Active Then UnitIni(ii).AuxPhModule = 1 Else UnitIni(ii).AuxPhModule = 0
                    Else
                        UnitIni(ii).AuxPhModule = 0
                    End If

                    Dim iDb, iLp As Integer
                    If ControllerStatus(ii) <> 1 Then
                        ' This is to avoid it sending it on power cycle when main unitini
                        ' gets sent
                        SendUnitIniToDLL(ii)
                        ' Blocks the UI thread for 5 seconds between sending the unit ini and the
                        ' 32 database sends.
                        Thread.Sleep(5000)

                        For iDb = 0 To 31
                            SendFileDBtoDLL(ii, iDb)
                        Next

                        ' Only the first LT_SSPH loop is handled. Its percentage settings are
                        ' divided by 100 before sending, so a Sensitivity of 50 is sent as 0.5.
                        ' Its PWMPeriod is then set to 370 and saved.
                        For iLp = 0 To 31
                            If goLoops(0, iLp).LoopType = clsB310Loop.LpType.LT_SSPH Then
                                goLoops(0, iLp).SendSSpHCalParams(goLoops(0, iLp).AgitBoostInc / 100, goLoops(0, iLp).AgitBoostStart / 100, goLoops(0, iLp).Sensitivity / 100, CSng(goLoops(0, iLp).OnModeScale) / 100.0, goLoops(0, iLp).PumpMode / 1, 37)
                                goLoops(0, iLp).PWMPeriod = 370
                                SaveDBValue(0, iLp, "PWMPeriod", "370", True)
                                Exit For
                            End If
                        Next

                        ' DefaultStart limits the three register writes to hardware module 8 to
                        ' one occurrence; it is cleared before the writes.
                        If Not objController(0).HdwModules(8) Is Nothing And DefaultStart Then
                            DefaultStart = False

                            objController(0).HdwModules(8).WriteOptopHRegister(3, 30)
                            objController(0).HdwModules(8).WriteOptopHRegister(4, 1)
                            objController(0).HdwModules(8).WriteOptopHRegister(0, 50)
                        End If
                    End If

                    Dim iincr As Integer
                    Dim bScaleLoop As Boolean = False
                    ' iiCount is a Byte that starts at 0 on every call. It counts loops with
                    ' IT_DTMFC input on device 0 and a module number below 13, and the result
                    ' replaces NumTMFCs each time. bScaleLoop records whether any loop uses
                    ' IT_GSESCALE input.
                    For iincr = 0 To 31
                        If goLoops(0, iincr).InputType = clsB310Loop.InType.IT_DTMFC And goLoops(0, iincr).InputDevice = 0 And goLoops(0, iincr).InputModule < 13 Then
                            iiCount += 1
                        End If
                        If goLoops(0, iincr).InputType = clsB310Loop.InType.IT_GSESCALE Then bScaleLoop = True
                    Next
                    UnitIni(0).NumTMFCs = iiCount

                    ' The restored message appears only for a move from 2 to 1; the first contact
                    ' after start, moving from 0, shows nothing.
                    If ControllerStatus(ii) = 2 Then
                        ChangeErrorMsg("Communications Restored with Unit " & ii + 1)
                    End If
                    ControllerStatus(ii) = 1
                    If bScaleLoop Then
                        ' The scale interface is (re)started on every call while it is missing or
                        ' its status is neither Active nor MenuMode. The argument is 2 on a PCM-9562 board and 4
                        ' otherwise.
                        If objController(0).GSEScaleObj Is Nothing OrElse (Not objController(0).GSEScaleObj.Status = "Active" And Not objController(0).GSEScaleObj.Status = "MenuMode") Then
                            If gSBCType = "PCM-9562" Then
                                objController(0).StartGSEScaleIF(2)
                            Else
                                objController(0).StartGSEScaleIF(4)
                            End If
                        End If
                    End If
                Else
                    ' Loss is reported once: only a move from 1 to 2 writes the message, and a
                    ' unit that was never active stays at 0.
                    If ControllerStatus(ii) = 1 Then
                        ControllerStatus(ii) = 2
                        ChangeErrorMsg("Communications Lost with Unit " & ii + 1)

                    End If
                End If

            Else
                MsgBox("Controller Object " & ii & " is nothing.")
            End If ' Controller Is Nothing
        Catch excpt As Exception
            MsgBox("Error in UpdateController Status.  " & excpt.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens screen 6, for which ChangeScreen builds no form.
    ''' </summary>
    Private Sub btnSteril_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSteril.Click
        If CurrentPrivilegeLevel > 20 Then Exit Sub ' can view screen
        picScrLbl.Image = btnSteril.Image
        ChangeScreen(6)
    End Sub

    Private Sub frmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim keyascii As Char = e.KeyChar

        If Asc(keyascii) = 1 Then  ' Control-A pushed
            Cursor.Show()
        ElseIf Asc(keyascii) = 26 Then  ' Control-Z pushed
            Cursor.Hide()
        End If
    End Sub


    ''' <summary>
    ''' True gives the main button the synoptic caption and icon, False the summary ones.
    ''' ChangeScreen passes the view not currently shown, so the button names what a second press
    ''' toggles to.
    ''' </summary>
    Public Sub SetMainButtonText(ByVal Synoptic As Boolean)
        If Synoptic Then
            btnMain.Text = RM.Rs("SYNB")
            btnMain.Image = picSynoptic.Image
        Else
            btnMain.Text = RM.Rs("SUM")
            btnMain.Image = picSummary.Image
        End If
    End Sub

    Private Sub picGauge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picGauge.Click

    End Sub

    ''' <summary>
    ''' Each icon is loaded in its own Try, so a missing or unreadable file leaves only that control
    ''' without a new image while the rest still load. These errors are neither shown nor logged.
    ''' </summary>
    Private Sub LoadIcons()
        Try
            picSummary.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Summary.Ico")
        Catch excp As Exception
        End Try

        Try
            picSynoptic.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Synoptic.Ico")
        Catch excp As Exception
        End Try
        Try
            btnCal.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Calib.Ico")
        Catch excp As Exception
        End Try
        Try
            btnCasc.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Cascade.Ico")
        Catch excp As Exception
        End Try
        Try
            btnTrend.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Trend.Ico")
        Catch excp As Exception
        End Try
        Try
            btnPumps.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Pump.Ico")
        Catch excp As Exception
        End Try
        Try
            btnAlarm.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Alarm.Ico")
        Catch excp As Exception
        End Try
        Try
            btnSteril.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Ster.Ico")
        Catch excp As Exception
        End Try
        Try
            btnSetup.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Setup.Ico")
        Catch excp As Exception
        End Try
        Try
            btnSec.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\User.Ico")
        Catch excp As Exception
        End Try
        Try
            picGauge.Image = Image.FromFile(READDRIVE & "DORVONIA\Icons\Gauge.Ico")
        Catch excp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the three security buttons together, using btnLogOff's visibility as the
    ''' current state.
    ''' </summary>
    Private Sub btnSec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSec.Click
        If btnLogOff.Visible Then
            btnLogOff.Visible = False
            btnLogOn.Visible = False
            btnChgPW.Visible = False
        Else
            btnLogOff.Visible = True
            btnLogOn.Visible = True
            btnChgPW.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' When focus leaves btnSec, the three buttons are hidden unless the pointer is inside X ≤ 152
    ''' and 80 ≤ Y ≤ 200 in screen coordinates. This keeps a click on one of those buttons from
    ''' being lost because the button was hidden first.
    ''' </summary>
    Private Sub btnSec_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSec.LostFocus
        Dim MousePos As System.Drawing.Point = MousePosition
        If MousePos.X > 152 Or MousePos.Y < 80 Or MousePos.Y > 200 Then
            btnLogOn.Visible = False
            btnLogOff.Visible = False
            btnChgPW.Visible = False
            Me.Refresh()
        End If
    End Sub

    Private Sub btnLogOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogOff.Click
        LogOff()
        btnLogOn.Visible = False
        btnLogOff.Visible = False
        btnChgPW.Visible = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Does nothing unless a security object exists and is enabled. Otherwise it logs the user off,
    ''' sets the privilege to 100, returns to screen 0 and disables the guarded buttons. From screen
    ''' 0, SynopticOn is set to True and ChangeScreen(0) then flips it back to False, or clears it
    ''' for an inactive controller. From any other screen it is set to False. Either way the summary
    ''' is shown.
    ''' </summary>
    Public Sub LogOff()
        If gSecurityObj IsNot Nothing AndAlso gSecurityObj.Enabled Then
            gSecurityObj.LogOff()
            CurrentPrivilegeLevel = 100
            If CurrentScreen = 0 Then
                SynopticOn(UnitNumber) = True
            Else
                SynopticOn(UnitNumber) = False
            End If
            picScrLbl.Image = picSummary.Image
            ChangeScreen(0)
            SetMainButtonEnable(False)
        End If
    End Sub

    ''' <summary>
    ''' Logon runs only when a security object exists; the popup buttons are hidden and the log-off
    ''' count restarts either way.
    ''' </summary>
    Private Sub btnLogOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogOn.Click
        If gSecurityObj IsNot Nothing Then
            DoLogonDialog()
        End If
        btnLogOn.Visible = False
        btnLogOff.Visible = False
        btnChgPW.Visible = False
        LogOffTimer = 0
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The keyboard form returns the old password in Password and the new one in ConfirmText. The
    ''' new password is stored by calling AddUser with the same user name and privilege level, and
    ''' only when the old password matches. Exit Sub inside the Try still runs Finally, so the
    ''' keyboard form is disposed on every path; any exception is dropped.
    ''' </summary>
    Private Sub btnChgPW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChgPW.Click
        btnLogOn.Visible = False
        btnLogOff.Visible = False
        btnChgPW.Visible = False
        Me.Refresh()

        Dim kbdForm As frmkbd = Nothing
        Try
            kbdForm = New frmkbd
            Dim sOldPW As String
            Dim sNewPW As String

            If gSecurityObj Is Nothing Then Exit Sub

            Dim oldUser As clsUserInfo = gSecurityObj.CurrentUser
            If oldUser Is Nothing Then
                MsgBox("Cannot change password - no user is currently logged on.", MsgBoxStyle.OkOnly, "Vessora Security System")
                Exit Sub
            End If

            kbdForm.Visible = False
            kbdForm.ChgPW = True
            kbdForm.SetExistingValue(oldUser.UserName, "")
            kbdForm.ShowDialog()
            If kbdForm.Cancel Then
                Exit Sub
            Else
                sOldPW = kbdForm.Password
                sNewPW = kbdForm.ConfirmText
            End If

            'Verify Old Password
            If oldUser.Password = sOldPW Then
                gSecurityObj.AddUser(oldUser.UserName, sNewPW, oldUser.PrivilegeLevel)
            Else
                MsgBox("Old Password is Incorrect - Password not changed", MsgBoxStyle.OkOnly, "Vessora Security SDystem")
            End If
        Catch
            'Do nothing
        Finally
            If kbdForm IsNot Nothing Then kbdForm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Holds a form only between ShowStatus and HideStatus; StatusOn reports exactly that.
    ''' </summary>
    Private frmStat As frmStatus

    ''' <summary>
    ''' Each call creates a new status form wired to the current control bus and data logger, and
    ''' replaces the reference to any earlier one.
    ''' </summary>
    Public Sub ShowStatus()
        frmStat = New frmStatus
        frmStat.CtrlBus = objControlBus
        frmStat.DLogger = gobjLogger
        frmStat.Show()
    End Sub

    Public Sub HideStatus()
        frmStat.Close()
        frmStat = Nothing
    End Sub

    Public ReadOnly Property StatusOn() As Boolean
        Get
            If frmStat IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' The button image is the state: the picHtrOn reference means on. A click flips the image and,
    ''' when controller 0 exists, also sets ExHtrOn and saves ExhaustHtrOn as 0 or 1 to the control
    ''' ini. MainUpdate1 resets the image from ExHtrOn on each update while the controller is
    ''' active.
    ''' </summary>
    Private Sub btnHeater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHeater.Click
        If btnHeater.Image Is picHtrOn.Image Then
            btnHeater.Image = picHtrOff.Image
            If Not objController(0) Is Nothing Then
                objController(0).ExHtrOn = False
                UnitIni(0).ExhaustHtrOn = 0
                SaveControlIniValue(0, "ExhaustHtrOn", "0")
            End If
        Else
            btnHeater.Image = picHtrOn.Image
            If Not objController(0) Is Nothing Then
                objController(0).ExHtrOn = True
                UnitIni(0).ExhaustHtrOn = 1
                SaveControlIniValue(0, "ExhaustHtrOn", "1")
            End If
        End If

    End Sub
End Class
End Namespace
