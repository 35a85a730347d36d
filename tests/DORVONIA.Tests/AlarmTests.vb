''' <summary>
''' The alarm jobs in the program AppFixture starts: the scan (frmMain's timer → TestAlarm) on the
''' Temp loop (1), whose value is the stand-in's rtd_c, the alarm screen and the alarm files.
''' </summary>
<Collection("App")>
Public Class AlarmTests
    ''' <summary>
    ''' This is the shared program fixture of the "App" collection, so every setting a test changes
    ''' is put back at its end.
    ''' </summary>
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        SetTemp("37.0")
        ' The loop value must settle at 37 before any test starts changing alarm limits.
        Assert.True(App.WaitFor(Function() Math.Abs(goLoops(0, 1).CurrValue - 37) < 0.2))
        ' One scan, so that the alarm states of a loop whose alarms are off start again from 0.
        App.OnUi(Sub() TestAlarm(0))
    End Sub

    Private Sub SetTemp(ByVal sValue As String)
        App.SetInput("rtd_c", sValue)
    End Sub

    ' The lines of an alarm file, read on the UI thread that writes it.
    Private Function Lines(ByVal sName As String) As String()
        Return App.OnUi(Function() IO.File.ReadAllLines(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & sName))
    End Function

    <Fact>
    Public Sub LimitPassedOnTheStandInRaisesBannerAudibleOutputAndFileLineAndNormalClearsThem()
        App.OnUi(Sub()
                     ChangeAlarmABSHighLimit(0, 1, 40)
                     ChangeAlarmABSAudible(0, 1, 1)
                     ChangeAlarmABSEnable(0, 1, 1)
                 End Sub)
        ' The line count is taken first, so that only lines added by this alarm are matched below.
        Dim iLines = Lines("NBSALM00.txt").Length
        SetTemp("42.0")
        Assert.True(App.WaitFor(Function() App.Main.P2LabelErrMsg.Text = "Unit 1, Temp --- Absolute High Error", 20))
        ' The pattern expects unit 1, loop Temp and the alarm text, with an empty last field.
        Assert.Contains(Lines("NBSALM00.txt").Skip(iLines), Function(s) s Like "*|1|Temp|*|1|Absolute High Error||")
        ' The controller's audible alarm reaches the stand-in as base power slow PWM 4 fully on; the
        ' sound itself (winmm) fails inside its Try with the program's own notice.
        Assert.True(App.WaitFor(Function() App.Unit.FindModule(0, 0).Word(14) = 2000))
        Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.EndsWith("Error Playing alarm sound file."))))
        ' The scan goes on: back inside the limit the alarm and its audible output clear.
        SetTemp("37.0")
        ' The alarm flag, its state and the controller's audible alarm must all clear, not just
        ' the banner.
        Assert.True(App.WaitFor(Function() Not gAlmActive(0, 1).ABSHigh And gAlmActive(0, 1).ABHiState = 0 And Not objController(0).AudibleAlarm))
        Assert.True(App.WaitFor(Function() App.Unit.FindModule(0, 0).Word(14) = 0))
        ' Audible output and enable are switched off again so that later tests start with this
        ' alarm off.
        App.OnUi(Sub()
                     ChangeAlarmABSAudible(0, 1, 0)
                     ChangeAlarmABSEnable(0, 1, 0)
                 End Sub)
    End Sub

    <Fact>
    Public Sub AlarmScreenListsTheAlarmAndAcknowledgeMovesItToHistory()
        App.OnUi(Sub()
                     CurrentPrivilegeLevel = PL_ADMIN
                     ChangeAlarmABSHighLimit(0, 1, 30)
                     ChangeAlarmABSEnable(0, 1, 1)
                 End Sub)
        ' A limit of 30 is below the value of 37, so the scan raises the alarm.
        Assert.True(App.WaitFor(Function() gAlmActive(0, 1).ABHiState = AlarmCodes.ALARM))
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnAlarm))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is FrmAlarmMain))
        Dim f = App.OnUi(Function() CType(CurrentForm, FrmAlarmMain))
        ' Last picks the most recent Temp row if older ones are still listed.
        Dim oRow = App.OnUi(Function() f.lvCurrent.Items.Cast(Of ListViewItem).Last(Function(i) i.SubItems(1).Text = "Temp"))
        ' The row's texts, with its Tag appended at the end. asRow(4) is used below as the leading
        ' field of the alarm file line.
        Dim asRow = App.OnUi(Function() oRow.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).Concat({CStr(oRow.Tag)}).ToArray())
        Assert.Equal({"Temp", "Absolute High Error", "Active"}, asRow.Skip(1).Take(3))
        App.OnUi(Sub()
                     oRow.Selected = True
                     AppFixture.Tap(f.btnAck)
                 End Sub)
        ' It leaves the current alarms for the history with the time it was acknowledged, and
        ' the loop's alarm counts as acknowledged (no banner, no sound while it stands).
        Assert.DoesNotContain(Lines("NBSALM00.txt"), Function(s) s.StartsWith(asRow(4) & "|"))
        ' The history row must match the same first column and alarm text, and have a non-empty
        ' fourth column.
        Assert.True(App.OnUi(Function() f.lvHistory.Items.Cast(Of ListViewItem).Any(Function(i) i.Text = asRow(0) And i.SubItems(2).Text = asRow(2) And i.SubItems(3).Text <> "")))
        Assert.Equal(48, App.OnUi(Function() gAlmActive(0, 1).ABHiState))
        App.OnUi(Sub() AppFixture.Tap(f.btnAckAll))
        ' Acknowledge all must empty both the current alarms file and the list.
        Assert.Empty(Lines("NBSALM00.txt"))
        Assert.Equal(0, App.OnUi(Function() f.lvCurrent.Items.Count))
        App.OnUi(Sub()
                     ChangeAlarmABSEnable(0, 1, 0)
                     ' Returns to the main screen so the next test does not start on the alarm
                     ' screen.
                     AppFixture.Tap(App.Main.btnMain)
                 End Sub)
    End Sub

    <Fact>
    Public Sub LoopSetToShutDownOnAnotherLoopsAlarmShutsDownAndResumes()
        ' Temp's ShutDown list (loop 0, Agit) in the CONTROL file, read as the start or a recipe
        ' load reads it.
        Dim iMode = App.OnUi(Function() goLoops(0, 0).ControlMode)
        App.OnUi(Sub()
                     ChangeControlMode(0, 0, 1)
                     ChangeAlmShutDown(0, 1, "0|")
                     ' The changed ShutDown list only takes effect once it has been sent on.
                     SendFileDBtoDLL(0, 1)
                     ChangeAlarmABSHighLimit(0, 1, 40)
                     ChangeAlarmABSEnable(0, 1, 1)
                 End Sub)
        SetTemp("42.0")
        ' An alarm on Temp must switch loop 0 to mode 0 and mark it as shut down.
        Assert.True(App.WaitFor(Function() goLoops(0, 0).ControlMode = 0 And gIsShutDown(0, 0)))
        SetTemp("37.0")
        ' Once Temp is back inside its limit, loop 0 must resume its earlier mode 1 by itself.
        Assert.True(App.WaitFor(Function() goLoops(0, 0).ControlMode = 1 And Not gIsShutDown(0, 0)))
        App.OnUi(Sub()
                     ChangeAlarmABSEnable(0, 1, 0)
                     ChangeAlmShutDown(0, 1, "255")
                     SendFileDBtoDLL(0, 1)
                     ChangeControlMode(0, 0, iMode)
                 End Sub)
    End Sub

    <Fact>
    Public Sub OneScanPastTheLimitRaisesNothingTwoInARowRaiseTheAlarm()
        ' Everything runs in one UI-thread call, so the timer-driven scan cannot run between these
        ' steps.
        Dim r = App.OnUi(Function()
                             Dim iLines = IO.File.ReadAllLines(gsAlmFile00).Length
                             ChangeAlarmABSHighLimit(0, 1, 30)
                             ChangeAlarmABSEnable(0, 1, 1)
                             ' Scan 1 is past the limit. Scan 2, with the limit at 40, is back
                             ' inside and ends that run. Scan 3 is past again, but only once in a
                             ' row, so bBlip must be False. Scan 4 is the second in a row and must
                             ' raise exactly one file line.
                             TestAlarm(0)
                             ChangeAlarmABSHighLimit(0, 1, 40)
                             TestAlarm(0)
                             ChangeAlarmABSHighLimit(0, 1, 30)
                             TestAlarm(0)
                             Dim bBlip = gAlmActive(0, 1).ABSHigh Or IO.File.ReadAllLines(gsAlmFile00).Length > iLines
                             TestAlarm(0)
                             Return {bBlip, gAlmActive(0, 1).ABSHigh, IO.File.ReadAllLines(gsAlmFile00).Length = iLines + 1}
                         End Function)
        App.OnUi(Sub() ChangeAlarmABSEnable(0, 1, 0))
        Assert.Equal({False, True, True}, r)
    End Sub

    <Fact>
    Public Sub DeviationIsTheDistanceFromTheSetpointOnTheSideTheValueIsOn()
        ' The value is 37: 2 above a setpoint of 35, then 2 below one of 39.
        Dim fSP = App.OnUi(Function() goLoops(0, 1).SetPoint)
        Dim r = App.OnUi(Function()
                             Dim ab As New List(Of Boolean)
                             ChangeAlarmDEVEnable(0, 1, 1)
                             ' Each row is setpoint, low limit, high limit. 37 is 2 above 35,
                             ' which trips only a high limit of 1.5. 37 is 2 below 39, which trips
                             ' only a low limit of 1.5. The limit on the other side is never
                             ' checked.
                             For Each f In New Double()() {({35.0, 1, 3}), ({35.0, 3, 1.5}), ({39.0, 3, 1}), ({39.0, 1.5, 3})}
                                 ChangeSetPoint(0, 1, f(0))
                                 ChangeAlarmDEVLowLimit(0, 1, f(1))
                                 ChangeAlarmDEVHighLimit(0, 1, f(2))
                                 TestAlarm(0)
                                 ' Two scans per row, because an alarm needs two past the limit in
                                 ' a row.
                                 TestAlarm(0)
                                 ab.Add(gAlmActive(0, 1).DEVHigh)
                                 ab.Add(gAlmActive(0, 1).DEVLow)
                             Next
                             ChangeAlarmDEVEnable(0, 1, 0)
                             ChangeSetPoint(0, 1, fSP)
                             Return ab.ToArray()
                         End Function)
        Assert.Equal({False, False, True, False, False, False, False, True}, r)
    End Sub

    <Fact>
    Public Sub AlarmsMovedToAHistoryOfFiftyGetIndexesOfTheirOwn()
        Dim asIdx = App.OnUi(Function()
                                 Dim sHis = IO.File.ReadAllText(gsAlmHisFile00)
                                 Dim sCur = IO.File.ReadAllText(gsAlmFile00)
                                 Dim sNow = Now.ToString("dd MMM yyyy   HH:mm:ss", Globalization.DateTimeFormatInfo.InvariantInfo)
                                 ' The history is prefilled with entries 1 to 50 and the current
                                 ' alarms are emptied. The two moved alarms must then get 51 and
                                 ' 52.
                                 IO.File.WriteAllLines(gsAlmHisFile00, Enumerable.Range(1, 50).Select(Function(i) i & "|1|Temp|" & sNow & "|1|x|" & sNow & "|"))
                                 IO.File.WriteAllText(gsAlmFile00, "")
                                 SetNewFileAlarm(0, 1, "a")
                                 SetNewFileAlarm(0, 1, "b")
                                 MoveCurrentToHistory(0, 1)
                                 MoveCurrentToHistory(0, 2)
                                 Dim asResult = IO.File.ReadAllLines(gsAlmHisFile00).Skip(50).Select(Function(s) s.Split("|"c)(0)).ToArray()
                                 ' Both files are restored to their contents from before the test.
                                 IO.File.WriteAllText(gsAlmHisFile00, sHis)
                                 IO.File.WriteAllText(gsAlmFile00, sCur)
                                 Return asResult
                             End Function)
        Assert.Equal({"51", "52"}, asIdx)
    End Sub
End Class
