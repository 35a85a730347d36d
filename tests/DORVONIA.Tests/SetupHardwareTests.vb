''' <summary>
''' The setup screen's controller, recipes and hardware pages (frmTabSetup), opened from the toolbar
''' as a user does. Tests that change the unit's configuration put it back: the calibration backup
''' as it was, then the factory defaults, which is the configuration the program started with.
''' </summary>
<Collection("App")>
Public Class SetupHardwareTests
    ''' <summary>
    ''' Shared "App" collection fixture, used for UI-thread calls, waits, the number pad and
    ''' keyboard, and the stored loop values.
    ''' </summary>
    Private ReadOnly App As AppFixture
    ''' <summary>
    ''' The Active configuration folder under the fixture's write drive, ending in the platform's
    ''' separator so file names can be appended.
    ''' </summary>
    Private ReadOnly sActive As String

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        sActive = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar
    End Sub

    <Fact>
    Public Sub SaveRebuildsTheLoopsAndWritesTheUnitFileWithCycleAndOffTime()
        Dim f = OpenSetup()
        ' The backup text is kept so RestoreUnit can write it back before the factory reset.
        Dim sBackup As String = IO.File.ReadAllText(sActive & "CalibrationBackup0.dat")
        Try
            App.OnUi(Sub()
                         ' Name and scale option are set on the controls directly, and the two
                         ' times through the pad below.
                         f.txtUnitName.Text = "R7"
                         AppFixture.Tap(f.chkScale)
                     End Sub)
            ' KeyIn waits until each box shows its value, so the Done tap sees both entries.
            KeyIn(f.txtCyTime, "300")
            KeyIn(f.txtOffTime, "60")
            ' Done is queued without waiting for it, and the test then polls up to 30 s for the
            ' rebuilt loops.
            App.OnUiLater(Sub() AppFixture.Tap(f.cmdDone))
            ' Turning the scale option on adds an active Volume loop.
            Assert.True(App.WaitFor(Function() UnitLoops().Contains("Volume"), 30), "scale loop")
            Dim sCfg As String = IO.File.ReadAllText(sActive & "CONTROL0.CFG")
            ' The unit file must hold the new values and loop sections through [31] and its
            ' closing [END].
            For Each sLine In {"UnitName=R7", "ScaleOption=1", "GasMixCycleTime=300", "GasMixOffTime=60", "[31]", "[END]"}
                Assert.Contains(sLine, sCfg)
            Next
            Assert.Contains("ScaleOption=1", IO.File.ReadAllText(sActive & "CalibrationBackup0.dat"))
            ' A loop whose output the save doesn't scale (DO) passes it on whole and has no flow to total.
            Assert.Equal({"100", "100", "0"}, {App.Cfg(5, "OutputMult"), CStr(App.OnUi(Function() goLoops(0, 5).OutputMult)), App.Cfg(5, "CalFlowRate")})
            ' The controller object must take the new times as well as the file.
            Assert.Equal(300, App.OnUi(Function() objController(0).GasMixCycleTime))
            Assert.Equal(60, App.OnUi(Function() objController(0).GasMixOffTime))
        Finally
            ' RestoreUnit puts back the backup and the factory configuration even if an assert
            ' failed.
            RestoreUnit(f, sBackup)
        End Try
    End Sub

    <Fact>
    Public Sub RecipeIsSavedLoadedAndDeletedAndABadNameIsRefused()
        Dim f = OpenSetup()
        Dim sBackup As String = IO.File.ReadAllText(sActive & "CalibrationBackup0.dat")
        ' Expected path of the recipe saved as T1 below.
        Dim sRecipe As String = App.WriteDrive & "RECIPES" & IO.Path.DirectorySeparatorChar & "T1.rcp"
        Try
            ' Temp's setpoint becomes 30.5, a value the factory reset (37.0) does not give, so the
            ' load below is what brings it back.
            App.OnUi(Sub() ChangeSetPoint(0, 1, 30.5))
            ' Keyboard taps Save As and types T1 into the on-screen keyboard; the file appears as
            ' T1.rcp.
            App.Keyboard(Sub() AppFixture.Tap(f.cmdSvAs), "T1")
            Assert.True(App.WaitFor(Function() IO.File.Exists(sRecipe)))
            Assert.Contains("Setpoint=30.5", IO.File.ReadAllText(sRecipe))
            ' A name that is only an extension is refused: nothing is written.
            App.Keyboard(Sub() AppFixture.Tap(f.cmdSvAs), ".rcp")
            ' The refused name leaves the recipe label empty and the folder still holding only
            ' T1.rcp.
            Assert.True(App.WaitFor(Function() f.lblRecipeFile.Text = ""))
            Assert.Single(IO.Directory.GetFiles(App.WriteDrive & "RECIPES"))

            ' The factory reset is queued and awaited up to 30 s, until the setpoint is 37.0.
            App.OnUiLater(Sub() AppFixture.Tap(f.cmdFactory))
            Assert.True(App.WaitFor(Function() goLoops(0, 1).SetPoint = 37.0, 30), "factory set point")
            App.OnUi(Sub()
                         f.lstRecipes.SelectedItem = "T1.rcp"
                         AppFixture.Tap(f.cmdLoad)
                     End Sub)
            Assert.True(App.WaitFor(Function() goLoops(0, 1).SetPoint = 30.5, 30), "recipe set point")
            ' Loading also records the recipe as the unit's recipe file.
            Assert.Equal("T1.rcp", App.OnUi(Function() UnitIni(0).RecipeFile))

            ' Deleting asks first; AnswerYes taps Yes on that box.
            AnswerYes(Sub()
                          f.lstRecipes.SelectedItem = "T1.rcp"
                          AppFixture.Tap(f.cmdDelete)
                      End Sub)
            ' The file goes and the recipe list empties.
            Assert.True(App.WaitFor(Function() Not IO.File.Exists(sRecipe) And f.lstRecipes.Items.Count = 0))
        Finally
            RestoreUnit(f, sBackup)
        End Try
    End Sub

    <Fact>
    Public Sub NewModuleIsInstalledIntoTheUnitAndRemovedAndCountsAreCleared()
        Dim f = OpenSetup()
        ' The hardware list is filled from unit 8 (the stand-in's new aux analog module in slot 7).
        Assert.True(App.WaitFor(Function() f.NewHardware.Items.Contains("7|Aux Analog I/O")))
        App.OnUi(Sub() AppFixture.Tap(f.cmdSet1X))
        Assert.True(App.WaitFor(Function() App.Unit.FindModule(0, 7) IsNot Nothing AndAlso objController(0).HdwModules(7).Active, 20), "installed")
        Assert.True(App.WaitFor(Function() f.Unit1Modules.Items.Cast(Of String).Any(Function(s) s.StartsWith("7|Aux Analog I/O|Active|"))))

        App.OnUi(Sub()
                     ' The installed module's row is found by its "7|" slot prefix, not by a fixed
                     ' position.
                     f.Unit1Modules.SelectedIndex = f.Unit1Modules.Items.Cast(Of String).ToList().FindIndex(Function(s) s.StartsWith("7|"))
                     AppFixture.Tap(f.cmdReset1X)
                 End Sub)
        ' Removing puts the module back in unit 8 slot 7 and makes the controller's slot 7
        ' inactive.
        Assert.True(App.WaitFor(Function() App.Unit.FindModule(8, 7) IsNot Nothing AndAlso Not objController(0).HdwModules(7).Active, 20), "removed")

        ' The good count must first be above zero, so the clear is seen to change it.
        Assert.True(App.WaitFor(Function() objController(0).HdwModules(0).GoodCount > 0, 20))
        Assert.Equal(0, App.OnUi(Function()
                                     ' After the clear, good and error counts add to 0.
                                     AppFixture.Tap(f.btnClrErrs)
                                     Return objController(0).HdwModules(0).GoodCount + objController(0).HdwModules(0).ErrorCount
                                 End Function))
        ' The last row selected, and the next listing is one module shorter.
        Assert.Equal(-1, App.OnUi(Function()
                                      ' Items.Add returns the new row's index, so the fake slot 15
                                      ' row is selected as the last row; leaving page 3 and coming
                                      ' back refills the list without it, and the selection ends
                                      ' at -1.
                                      f.Unit1Modules.SelectedIndex = f.Unit1Modules.Items.Add("15|Gone|Active|000000|0|")
                                      f.tabSetup.SelectedIndex = 0
                                      f.tabSetup.SelectedIndex = 3
                                      Return f.Unit1Modules.SelectedIndex
                                  End Function))
    End Sub

    <Fact>
    Public Sub OptoPhLogOnTheRemovableDriveGetsALineEveryHalfMinute()
        Dim f = OpenSetup()
        ' The OptoPH log is written to the USB folder under the fixture's write drive.
        Dim sLog As String = App.WriteDrive & "USB" & IO.Path.DirectorySeparatorChar & "OptoPHLog.csv"
        Try
            ' Checking the box creates the log with its header line.
            App.OnUi(Sub() f.chkOptoLog.Checked = True)
            Assert.StartsWith("Timestamp,Sens Cur.", IO.File.ReadAllText(sLog))
            ' frmMain writes at 60 and 30 of its 60 s count; let it get there now.
            App.OnUi(Sub() ScadaTimeout = 32)
            ' Header plus one data line makes 2 lines, awaited up to 10 s.
            Assert.True(App.WaitFor(Function() IO.File.ReadAllLines(sLog).Length = 2, 10))
            ' 24 commas, so 25 fields, on the data line.
            Assert.Equal(24, Split(IO.File.ReadAllLines(sLog)(1), ",").Length - 1)
        Finally
            ' Unchecked in Finally so the log is not written on into other tests.
            App.OnUi(Sub() f.chkOptoLog.Checked = False)
        End Try
    End Sub

    <Fact>
    Public Sub BrooksSerialNumberEnteredOnTheHardwarePageIsKeptForTheTMFC()
        Dim f = OpenSetup()
        Try
            App.OnUi(Sub()
                         ' Brooks is chosen on the hardware page and a TMFC scan is run.
                         f.tabSetup.SelectedTab = f.tabHardware
                         AppFixture.Tap(f.optBrooks)
                         AppFixture.Tap(f.cmdTMFCScan)
                     End Sub)
            ' The Brooks group shows and hardware module 10 reports the TMFC type "Brooks".
            Assert.True(App.OnUi(Function() f.grpBrooks.Visible And objController(0).HdwModules(10).TMFCType = "Brooks"))
            App.Keyboard(Sub() AppFixture.Tap(f.txtTMFCSN1), "12345678")
            ' The serial number is kept as text in TMFCCalGain(1) of unit 0's settings.
            Assert.True(App.WaitFor(Function() UnitIni(0).TMFCCalGain(1) = "12345678"))
            ' A TMFC refresh while the unit's controller is absent leaves the lamps as they are.
            App.OnUi(Sub()
                         ' The controller is taken out only for the toggle and put back in
                         ' Finally, so the shared array is whole even if the toggle throws.
                         Dim oCtrl = objController(0)
                         objController(0) = Nothing
                         Try
                             f.chkOvlTMFC.Checked = Not f.chkOvlTMFC.Checked
                         Finally
                             objController(0) = oCtrl
                         End Try
                     End Sub)
        Finally
            ' Choosing optBurk again is checked after Finally: TMFCCalGain(1) is back to "1".
            App.OnUi(Sub() AppFixture.Tap(f.optBurk))
        End Try
        Assert.Equal("1", App.OnUi(Function() CStr(UnitIni(0).TMFCCalGain(1))))
    End Sub

    Private Function OpenSetup() As frmTabSetup
        ' Setup is tapped only when it isn't already current, and the wait also requires the form
        ' to be visible.
        App.OnUi(Sub() If Not TypeOf CurrentForm Is frmTabSetup Then AppFixture.Tap(App.Main.btnSetup))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmTabSetup AndAlso CurrentForm.Visible))
        Return App.OnUi(Function() CType(CurrentForm, frmTabSetup))
    End Function

    ''' <summary>
    ''' Names of unit 0's active loops in slot order 0 to 31, skipping empty slots, so RestoreUnit
    ''' can compare order as well as content.
    ''' </summary>
    Private Function UnitLoops() As List(Of String)
        Dim names As New List(Of String)
        For i As Integer = 0 To 31
            If goLoops(0, i) IsNot Nothing AndAlso goLoops(0, i).Active Then names.Add(goLoops(0, i).LpName)
        Next
        Return names
    End Function

    ' A number entered on the pad that a text box of the page opens.
    Private Sub KeyIn(ByVal oBox As Control, ByVal sValue As String)
        App.Pad(oBox, sValue)
        Assert.True(App.WaitFor(Function() oBox.Text = sValue))
    End Sub

    ' Answers Yes to the question box the tap opens.
    Private Sub AnswerYes(ByVal aTap As Action)
        Dim oBox As Form = Nothing
        ' MessageBoxForm is taken off the fixture's auto-close list so the question stays open for
        ' the Yes tap; Finally puts it back for other tests.
        App.CloseDialogs.Remove("MessageBoxForm")
        Try
            ' The tap is queued, so the test thread is not held while the box waits for an answer.
            App.OnUiLater(aTap)
            Assert.True(App.WaitFor(Function()
                                        ' The box is found among the open forms by its type name
                                        ' and must be visible.
                                        oBox = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.GetType().Name = "MessageBoxForm" AndAlso o.Visible)
                                        Return oBox IsNot Nothing
                                    End Function))
            ' "&" is removed because it marks the access key in the button's text, so "&Yes"
            ' matches.
            App.OnUi(Sub() AppFixture.Tap(oBox.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes")))
        Finally
            App.CloseDialogs.Add("MessageBoxForm")
        End Try
    End Sub

    ' The configuration the program started with: its calibration backup, then the factory defaults.
    Private Sub RestoreUnit(ByVal f As frmTabSetup, ByVal sBackup As String)
        ' The backup is written back before the factory tap.
        IO.File.WriteAllText(sActive & "CalibrationBackup0.dat", sBackup)
        App.OnUiLater(Sub() AppFixture.Tap(f.cmdFactory))
        ' Factory state means exactly these eight loops in this order and Temp's setpoint 37.0,
        ' with up to 30 s allowed.
        Assert.True(App.WaitFor(Function() UnitLoops().SequenceEqual({"Agit", "Temp", "Pump1", "Pump2", "Pump3", "DO", "pH-Std", "GasFlo"}) And goLoops(0, 1).SetPoint = 37.0, 30), "factory loops")
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnMain))
    End Sub
End Class
