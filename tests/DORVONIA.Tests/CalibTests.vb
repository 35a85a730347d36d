''' <summary>
''' The jobs of the calibration screen (frmCalib), opened with the toolbar's Cal button, and the
''' scale and serial loops on it and on the gauge, in the program AppFixture starts. A loop the
''' default unit lacks (optical pH, scale, serial instrument) is put into a spare slot of
''' CONTROL0.CFG and loaded as the program loads its loops (SendFileDBtoDLL); the slot is put back
''' after the test.
''' </summary>
<Collection("App")>
Public Class CalibTests
    Implements IDisposable
    Private ReadOnly App As AppFixture
    Private ReadOnly sCfgFile As String
    ''' <summary>
    ''' The SERIALCFG folder under the build's read-only drive folder; the serial test rewrites
    ''' Instrument.txt in it and restores the old text afterwards.
    ''' </summary>
    Private ReadOnly sSerialDir As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "drive", "DORVONIA", "SERIALCFG") & IO.Path.DirectorySeparatorChar

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test; setting the
    ''' variables again gives the same values.
    ''' </summary>
    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        sCfgFile = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG"
        ' The scale stand-in reads its load cell from here (set before any scale is opened).
        Environment.SetEnvironmentVariable("GSESCALE_WEIGHTFILE", App.WriteDrive & "scale.txt")
        Environment.SetEnvironmentVariable("GSESCALE_SETTINGS", App.WriteDrive & "scale.ini")
        ' The toolbar's Cal button only opens a screen for a high enough privilege, so every test
        ' starts as administrator.
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)
    End Sub

    ' Back to the summary screen after each test.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Also called by Open and by the Finally blocks. It taps Main only from the calibration or
        ' gauge screen, so any other screen an earlier test left is not touched.
        App.OnUi(Sub() If TypeOf CurrentForm Is frmCalib Or TypeOf CurrentForm Is frmGauge Then AppFixture.Tap(App.Main.btnMain))
    End Sub

    Private Function Open() As frmCalib
        ' Leaves a calibration or gauge screen first, so the Cal tap always starts from another
        ' screen and the form found below is freshly shown.
        Dispose()
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnCal))
        ' Also waits for the loop list to fill, because Pick looks loops up by name in it.
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmCalib AndAlso CurrentForm.Visible AndAlso CType(CurrentForm, frmCalib).ListBox1.Items.Count > 0))
        Return App.OnUi(Function() CType(CurrentForm, frmCalib))
    End Function

    ' Taps the loop named sName in the list, as the operator does.
    Private Sub Pick(ByVal c As frmCalib, ByVal sName As String)
        ' If no item has that name, FindIndex gives -1, the selection is cleared and the label
        ' check below fails.
        App.OnUi(Sub() c.ListBox1.SelectedIndex = c.ListBox1.Items.Cast(Of frmCalib.LpItems).ToList().FindIndex(Function(i) i.LoopName = sName))
        Assert.Equal(sName, App.OnUi(Function() c.lblLoop.Text))
    End Sub

    ' Taps a button that asks OK/Cancel and answers OK.
    Private Sub TapOk(ByVal oButton As Control)
        ' The auto-closer would answer the OK/Cancel box itself, so it is taken off the list. The
        ' Finally block puts it back even when an assertion fails.
        App.CloseDialogs.Remove("MessageBoxForm")
        Try
            ' OnUiLater is used because the tap blocks inside ShowDialog until the box is
            ' answered; Invoke would wait forever.
            App.OnUiLater(Sub() AppFixture.Tap(oButton))
            Dim oBox As Form = Nothing
            Assert.True(App.WaitFor(Function()
                                        oBox = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" And f.Visible)
                                        Return oBox IsNot Nothing
                                    End Function))
            ' Setting DialogResult on a modal form closes it, so the button's ShowDialog returns
            ' OK.
            App.OnUi(Sub() oBox.DialogResult = DialogResult.OK)
            Assert.True(App.WaitFor(Function() Not oBox.Visible))
        Finally
            App.CloseDialogs.Add("MessageBoxForm")
        End Try
    End Sub

    Private Function Cfg(ByVal iLp As Integer, ByVal sKey As String) As String
        ' Unlike AppFixture.Cfg, which parses the file's text, this asks the program's own
        ' GetDBValue for unit 0.
        Return App.OnUi(Function() GetDBValue(0, iLp, sKey))
    End Function

    ' Puts sBody into loop iLp's section of CONTROL0.CFG and loads the loop as the program does;
    ' returns the section's old body.
    Private Function Swap(ByVal iLp As Integer, ByVal sBody As String) As String
        ' Runs on the UI thread, so no timer tick uses the loop between the file write and the
        ' reload.
        Return App.OnUi(Function()
                            Dim sFile = ReadTextFile(sCfgFile)
                            ' The +6 skips the four-character header and its CR LF. For loop 20
                            ' the header is "[20]", so the body starts right after "[20]" and its
                            ' line break.
                            Dim iStart = sFile.IndexOf("[" & iLp.ToString("00") & "]") + 6
                            ' The body runs up to the next section's "[", and only that text is
                            ' replaced.
                            Dim iEnd = sFile.IndexOf("[", iStart)
                            SaveIniFile(sCfgFile, sFile.Substring(0, iStart) & sBody & sFile.Substring(iEnd))
                            ' The old configuration's input device is released, and the serial
                            ' file name cleared, before SendFileDBtoDLL loads the loop from the
                            ' new body.
                            goLoops(0, iLp).ReleaseInputDevice()
                            goLoops(0, iLp).SerialConfigFile = ""
                            SendFileDBtoDLL(0, iLp)
                            ' The old body, with its trailing line break, goes back into Swap in a
                            ' Finally block to restore the slot.
                            Return sFile.Substring(iStart, iEnd - iStart)
                        End Function)
    End Function

    Private Shared Function OptopH() As clsLoopConfig
        ' The optical pH loop as BuildCfgInfo makes it when the opto pH module (slot 8) is there.
        Return New clsLoopConfig("pH-Opt") With {.Units = "pH", .Active = 1, .DecimalPlaces = 2, .EnableCalibration = 1,
            .LoopType = clsB310Loop.LpType.LT_SSPH, .InputModule = 8, .InputDevice = 0, .InputType = clsB310Loop.InType.IT_SSPH,
            .InputOffset = 700, .ZeroStandard = 7, .AgitBoostInc = 1500, .AgitBoostStart = 200, .Sensitivity = 100, .OnModeScale = 700, .PumpMode = 20, .PWMPeriod = 370}
    End Function

    Private Shared Function ScaleLoop() As clsLoopConfig
        ' The volume loop BuildCfgInfo adds when the setup page's Scale option is ticked.
        Return New clsLoopConfig("Volume") With {.Units = "L", .Active = 1, .DecimalPlaces = 2, .EnableCalibration = 1,
            .LoopType = clsB310Loop.LpType.LT_GSESCALE, .InputType = clsB310Loop.InType.IT_GSESCALE}
    End Function

    ' Maintenance mode as a maintenance key on a USB stick gives it, begun behind the key check (the
    ' main window only asks that the key file it was given still exists; its folder takes the
    ' exports). The file written is not a key. The stick is the fixture's USB folder: a second
    ' folder named in other letter case would take the program's own USB files under MONO_IOMAP.
    Private Function MaintKey() As String
        Dim sDir = App.WriteDrive & "USB" & IO.Path.DirectorySeparatorChar & "MaintFolder"
        IO.Directory.CreateDirectory(sDir)
        IO.File.WriteAllText(sDir & IO.Path.DirectorySeparatorChar & "MaintKey.lic", "")
        App.OnUi(Sub()
                     ' This sets the same key file as the one written above, which EndMaint later
                     ' deletes.
                     MaintKeyFile = App.WriteDrive & "USB\MaintFolder\MaintKey.lic"
                     EngMaintMode = True
                     MaintModeTimer = 300
                 End Sub)
        ' The USB folder with its trailing separator; the export test looks for its file directly
        ' in it.
        Return App.WriteDrive & "USB" & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Undoes MaintKey. The Exists check lets it run in a Finally block even if the folder was
    ''' never made.
    ''' </summary>
    Private Sub EndMaint()
        App.OnUi(Sub()
                     MaintModeTimer = 0
                     EngMaintMode = False
                     MaintKeyFile = ""
                 End Sub)
        Dim sDir = App.WriteDrive & "USB" & IO.Path.DirectorySeparatorChar & "MaintFolder"
        If IO.Directory.Exists(sDir) Then IO.Directory.Delete(sDir, True)
    End Sub

    ' The scale stand-in's load cell reads sRaw. With bFresh a scale an earlier test left is opened
    ' again uncalibrated; the first one the program opens itself for the unit's scale loop.
    Private Sub ScaleReads(ByVal sRaw As String, Optional ByVal bFresh As Boolean = False)
        IO.File.WriteAllText(App.WriteDrive & "scale.txt", sRaw)
        ' The settings file is deleted before the restart below, so the restarted scale finds no
        ' settings from an earlier test.
        If bFresh Then IO.File.Delete(App.WriteDrive & "scale.ini")
        If bFresh Then App.OnUi(Sub() If objController(0).GSEScaleObj IsNot Nothing Then objController(0).StartGSEScaleIF(4))
    End Sub

    Private Function Gauge(ByVal iLp As Integer) As frmGauge
        ' The gauge is opened through CallGaugeScreen with the loop index, not from a toolbar
        ' button.
        App.OnUi(Sub() App.Main.CallGaugeScreen(iLp))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmGauge AndAlso CurrentForm.Visible))
        Return App.OnUi(Function() CType(CurrentForm, frmGauge))
    End Function

    <Fact>
    Public Sub PickedLoopShowsItsLiveValueRawCountsOffsetZeroStandardAndSlope()
        Dim c = Open()
        ' Of the unit's eight loops, only these two are listed, in loop order.
        Assert.Equal({"DO", "pH-Std"}, App.OnUi(Function() c.ListBox1.Items.Cast(Of frmCalib.LpItems).Select(Function(i) i.LoopName).ToArray()))
        Pick(c, "pH-Std")
        ' The asserted values fit zero standard + (raw − offset) × slope: 7 + (400 − 5100) ×
        ' −0.00175 = 15.225, shown to two places as 15.23.
        App.SetInput("ph_freq", "400")
        Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "400" And c.txtOffset.Text = "5100" And c.txtZStd.Text = "7" And c.txtSlope.Text = "-0.00175" And
                                    c.txtCV.Text = "15.23" And Math.Abs(goLoops(0, 6).CurrValue - 15.225) < 0.001))
        App.SetInput("ph_freq", Nothing)
    End Sub

    <Fact>
    Public Sub SetZeroOrSpanBeforeALoopIsPickedIsAnsweredAndTheScreenGoesOn()
        Dim c = Open()
        App.OnUi(Sub()
                     AppFixture.Tap(c.cmdZero)
                     AppFixture.Tap(c.cmdSpan)
                 End Sub)
        ' With no loop picked, each button answers with its own error box instead of failing.
        Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.StartsWith("ERROR:Calib-cmdZero")) And App.BoxesSeen().Any(Function(s) s.StartsWith("ERROR:Calib-cmdSpan"))))
        SyncLock App.Boxes
            ' These boxes are taken out of the shared list, so later tests that look at boxes do
            ' not see them.
            App.Boxes.RemoveAll(Function(s) s.StartsWith("ERROR:Calib-cmd"))
        End SyncLock
        Pick(c, "DO")
        ' DO is loop 5 in the unit's loop order (Agit is 0), so the offset shown must be that
        ' loop's InputOffset.
        Assert.True(App.WaitFor(Function() c.Panel3.Visible And c.txtOffset.Text = CStr(goLoops(0, 5).InputOffset)))
    End Sub

    <Fact>
    Public Sub ZeroAndSpanReachTheLoopTheFileAndTheBackupAndAreRestoredAtStart()
        ' The backup values are kept so the Finally block can write them back.
        Dim sBackup = App.OnUi(Function() {GetCalibrationItem(0, "DO", "InputOffset"), GetCalibrationItem(0, "DO", "ZeroStandard"), GetCalibrationItem(0, "DO", "CalSpanGain")})
        Dim c = Open()
        Pick(c, "DO")
        Try
            App.SetInput("do_freq", "5200")
            Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "5200"))
            ' Zero at raw 5200 with a zero value of 0 gives offset 5200.
            App.Pad(c.txtZero, "0")
            App.OnUi(Sub() AppFixture.Tap(c.cmdZero))
            App.SetInput("do_freq", "7200")
            Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "7200"))
            ' Span at raw 7200 with a value of 100 gives slope 100 / (7200 − 5200) = 0.05.
            App.Pad(c.txtSpan, "100")
            App.OnUi(Sub() AppFixture.Tap(c.cmdSpan))
            Assert.True(App.WaitFor(Function() c.txtCV.Text = "100.0" And c.txtOffset.Text = "5200" And c.txtSlope.Text = "0.05"))
            ' Only four characters of CalSpanGain are compared, because the stored value may carry
            ' more digits.
            Assert.Equal({"5200", "0", "0.05"}, {Cfg(5, "InputOffset"), Cfg(5, "ZeroStandard"), Cfg(5, "CalSpanGain").Substring(0, 4)})
            Assert.Equal("5200", App.OnUi(Function() GetCalibrationItem(0, "DO", "InputOffset")))
            ' A start: the unit's file is read again (calibration from the backup) and the loop loaded.
            App.OnUi(Sub()
                         ' The value 880 goes into the file and the loop, so reading 5200
                         ' afterwards shows that FillUnitIni took it from the calibration backup.
                         SaveDBValue(0, 5, "InputOffset", "880", True)
                         goLoops(0, 5).InputOffset = 880
                         FillUnitIni(0)
                         SendFileDBtoDLL(0, 5)
                     End Sub)
            Assert.Equal(5200, App.OnUi(Function() goLoops(0, 5).InputOffset))
            ' The last argument is the precision: four decimal places.
            Assert.Equal(0.05F, App.OnUi(Function() goLoops(0, 5).CalSpanGain), 4)
        Finally
            App.OnUi(Sub()
                         SaveCalibrationValue(0, "DO", "InputOffset", sBackup(0))
                         SaveCalibrationValue(0, "DO", "ZeroStandard", sBackup(1))
                         SaveCalibrationValue(0, "DO", "CalSpanGain", sBackup(2))
                         ' The backup is restored first, then FillUnitIni and the reload bring
                         ' loop 5 back to its old calibration.
                         FillUnitIni(0)
                         SendFileDBtoDLL(0, 5)
                     End Sub)
            App.SetInput("do_freq", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TMFCZeroCalibrationIsKeptInItsOwnTMFCSlot()
        MaintKey()
        Dim c = Open()
        Try
            Pick(c, "GasFlo")
            App.SetInput("tmfc1", "0.5")
            Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "5"))
            App.Pad(c.txtZero, "0")
            App.OnUi(Sub() AppFixture.Tap(c.cmdZero))
            ' Index 1 gets the offset and index 0 stays 0, so this loop's zero goes to its own
            ' slot.
            Assert.Equal({5, 0}, App.OnUi(Function() {UnitIni(0).TMFCOffset(1), UnitIni(0).TMFCOffset(0)}))
            Assert.Equal("5", App.OnUi(Function() GetCalibrationItem(0, "CONTROLLER", "TMFC1Offset")))
        Finally
            EndMaint()
            App.OnUi(Sub()
                         ' The offset is reset in every place it went: the backup, the unit's
                         ' CONTROL file, UnitIni, and loop 7's InputOffset, which is then
                         ' reloaded.
                         SaveCalibrationValue(0, "CONTROLLER", "TMFC1Offset", "0")
                         SaveControlIniValue(0, "TMFC1Offset", "0")
                         UnitIni(0).TMFCOffset(1) = 0
                         SaveDBValue(0, 7, "InputOffset", "0", True)
                         SendFileDBtoDLL(0, 7)
                     End Sub)
            App.SetInput("tmfc1", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub BackupItemNewToItsSectionButInALaterOneLeavesTheLineBeforeWhole()
        Dim sFile As String = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CalibrationBackup3.dat"
        ' Temp comes before DO, so the item added to Temp is missing from its own section but
        ' present in the later DO section.
        IO.File.WriteAllText(sFile, "[Temp]" & vbCrLf & "InputOffset=768" & vbCrLf & "[DO]" & vbCrLf & "CalSpanGain=0.05" & vbCrLf)
        Try
            App.OnUi(Sub() SaveCalibrationValue(3, "Temp", "CalSpanGain", "0.002"))
            ' After the save, Temp holds both 768 and 0.002, and DO still holds 0.05.
            Assert.Equal({"768", "0.002", "0.05"}, App.OnUi(Function() {GetCalibrationItem(3, "Temp", "InputOffset"), GetCalibrationItem(3, "Temp", "CalSpanGain"), GetCalibrationItem(3, "DO", "CalSpanGain")}))
        Finally
            IO.File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub ProbeDataIsCheckedSavedAndSentToTheOptopHModule()
        ' Slot 20 is a spare loop; its old body comes back in the Finally block.
        Dim sOld = Swap(20, OptopH().LpCfgString())
        Try
            Dim c = Open()
            Pick(c, "pH-Opt")
            Assert.Equal("Probe Data", App.OnUi(Function() c.cmdSpan.Text))
            App.OnUi(Sub() AppFixture.Tap(c.cmdSpan))
            ' The fields start from the loop's stored values: 1500 / 100, 700 / 100 and 370 / 10.
            Assert.True(App.WaitFor(Function() c.Panel4.Visible And c.txtIMax.Text = "15.00" And c.txtpH0.Text = "7.00" And c.txtCompT.Text = "37.0"))
            App.Pad(c.txtIMax, "12.5")
            App.Pad(c.txtpH0, "7.1")
            App.Pad(c.txtCompT, "90")
            App.OnUi(Sub() AppFixture.Tap(c.cmdPrbSet))
            Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(b) b.Contains("CompT value must be between 0 and 80"))))
            ' After the refused Comp T, AgitBoostInc still holds 1500, so none of the three values
            ' was stored.
            Assert.Equal(1500.0F, App.OnUi(Function() goLoops(0, 20).AgitBoostInc))
            App.Pad(c.txtCompT, "36.5")
            App.OnUi(Sub() AppFixture.Tap(c.cmdPrbSet))
            ' 12.5 × 100 = 1250, 7.1 × 100 = 710 and 36.5 × 10 = 365.
            Assert.Equal({1250.0F, 710.0F, 365.0F}, App.OnUi(Function() {goLoops(0, 20).AgitBoostInc, goLoops(0, 20).OnModeScale, CSng(goLoops(0, 20).PWMPeriod)}))
            Assert.Equal({"1250", "710", "365"}, {Cfg(20, "AgitBoostInc"), Cfg(20, "OnModeScale"), Cfg(20, "PWMPeriod")})
            Assert.Equal("710", App.OnUi(Function() GetCalibrationItem(0, "pH-Opt", "OnModeScale")))
            ' The six values reach the opto pH module (IMax, IMin, dpH, pH0 x100, Cal T, Comp T x10).
            Dim oMod = App.Unit.FindModule(0, 8)
            ' Each value is read as two bytes, low byte first: low + 256 × high.
            Assert.True(App.WaitFor(Function() oMod.CalBytes IsNot Nothing AndAlso Enumerable.Range(0, 6).Select(Function(i) oMod.CalBytes(2 * i) + 256 * oMod.CalBytes(2 * i + 1)).SequenceEqual({1250, 200, 100, 710, 20, 365})))
            ' The module keeps them: its registers read back (register panel, configuration save) give the six.
            Dim oHdw = App.OnUi(Function() objController(0).HdwModules(8))
            Assert.True(App.WaitFor(Function() {oHdw.OptopHCalParam1, oHdw.OptopHCalParam2, oHdw.OptopHCalParam3, oHdw.OptopHCalParam4, oHdw.OptopHCalParam5, oHdw.OptopHCalParam6}.SequenceEqual({1250, 200, 100, 710, 20, 365})), "registers")
        Finally
            SyncLock App.Boxes
                App.Boxes.RemoveAll(Function(b) b.Contains("CompT value"))
            End SyncLock
            ' The screen is left before the slot's old body is loaded back.
            Dispose()
            Swap(20, sOld)
        End Try
    End Sub

    <Fact>
    Public Sub OptopHPanelReadsAndWritesTheModuleRegistersAndExportsThem()
        Dim sKeyDrive = MaintKey()
        Dim sOld = Swap(20, OptopH().LpCfgString())
        Try
            Dim c = Open()
            Pick(c, "pH-Opt")
            Assert.True(App.WaitFor(Function() c.btnPSMaint.Visible))
            App.OnUi(Sub() AppFixture.Tap(c.btnPSMaint))
            Assert.True(App.WaitFor(Function() c.Panel6.Visible And c.txtSCur.Text = "50" And c.txtModF.Text = "40" And Not c.txtSCur.ReadOnly))
            App.Pad(c.txtSCur, "60")
            Assert.True(App.WaitFor(Function() App.Unit.FindModule(0, 8).Regs(0) = 60 And c.txtSCur.Text = "60"))
            ' Keyboard fills the dialog itself, so the auto-closer must not close it.
            App.CloseDialogs.Remove("frmkbd")
            App.Keyboard(Sub() AppFixture.Tap(c.btnExport), "optoph")
            Assert.True(App.WaitFor(Function() IO.File.Exists(sKeyDrive & "optoph.txt")))
            Assert.Contains("Sensor Current: 60" & vbCrLf & "Reference Current: 30" & vbCrLf & "Modulation Freq: 40", IO.File.ReadAllText(sKeyDrive & "optoph.txt"))
        Finally
            App.OnUi(Sub() objController(0).HdwModules(8).WriteOptopHRegister(0, 50))
            EndMaint()
            Dispose()
            Swap(20, sOld)
        End Try
    End Sub

    <Fact>
    Public Sub ScaleZeroSpanMenuKeysAndDefaultsOnTheCalibrationScreen()
        ' The scale is reset before the loop is swapped in, so the loop load opens an uncalibrated
        ' scale reading 2.0.
        ScaleReads("2.0", True)
        Dim sOld = Swap(21, ScaleLoop().LpCfgString())
        Try
            Assert.True(App.WaitFor(Function() goLoops(0, 21).CurrValue = 2.0F, 15))
            MaintKey()
            Dim c = Open()
            Pick(c, "Volume")
            ' A scale loop shows the scale's own setup and defaults buttons and hides the typed
            ' zero value.
            Assert.True(App.OnUi(Function() c.cmdGSESetup.Visible And c.cmdGSEDef.Visible And Not c.txtZero.Visible))
            TapOk(c.cmdZero)
            Assert.True(App.WaitFor(Function() c.txtCV.Text = "0"))
            ScaleReads("7.0")
            App.Pad(c.txtSpan, "10")
            ' Zero was taken at 2.0 and span at 7.0, so the 5.0 between them is scaled to read 10.
            TapOk(c.cmdSpan)
            Assert.True(App.WaitFor(Function() c.txtCV.Text = "10" And goLoops(0, 21).CurrValue = 10.0F))
            ' The scale's own menu: CONFIG, item UNITS, edit, next value (g), OK, exit.
            App.OnUi(Sub() AppFixture.Tap(c.cmdGSESetup))
            Assert.True(App.WaitFor(Function() c.pnlGSESetup.Visible And Not c.Panel3.Visible And c.lblRawDisp.Text = "CONFIG DEC PL 3"))
            App.OnUi(Sub()
                         ' From "DEC PL", three Item taps reach UNITS; Edit and Select then step
                         ' the value to g.
                         For Each b In {c.btnItm, c.btnItm, c.btnItm, c.btnEdt, c.btnSel}
                             AppFixture.Tap(b)
                         Next
                     End Sub)
            Assert.True(App.WaitFor(Function() c.lblRawDisp.Text = "CONFIG UNITS [g]"))
            App.OnUi(Sub()
                         AppFixture.Tap(c.btnOK)
                         AppFixture.Tap(c.btnExit)
                     End Sub)
            ' The same weight reads 10000 once the scale's units change.
            Assert.True(App.WaitFor(Function() c.txtCV.Text = "10000" And Not c.pnlGSESetup.Visible And c.Panel3.Visible))
            App.OnUi(Sub() AppFixture.Tap(c.cmdGSEDef))
            ' The defaults button brings the reading back to 10.
            Assert.True(App.WaitFor(Function() c.txtCV.Text = "10"))
            Assert.Contains("Units=2", IO.File.ReadAllText(App.WriteDrive & "scale.ini"))
        Finally
            EndMaint()
            Dispose()
            Swap(21, sOld)
        End Try
    End Sub

    <Fact>
    Public Sub ScaleLoopShowsTheWeightOnTheGaugeAndTareAndZeroActOnIt()
        ScaleReads("2.5", True)
        Dim sOld = Swap(21, ScaleLoop().LpCfgString())
        Try
            Dim g = Gauge(21)
            ' The gauge shows the raw 2.5 to two places before any tare.
            Assert.True(App.WaitFor(Function() g.cmdTare.Visible And g.cmdZero.Visible And g.lblCV2.Text = "2.50"))
            App.OnUi(Sub() AppFixture.Tap(g.cmdTare))
            Assert.True(App.WaitFor(Function() g.lblCV2.Text = "0.00"))
            ScaleReads("3.25")
            ' After the tare at 2.5, the reading 3.25 shows 3.25 − 2.5 = 0.75.
            Assert.True(App.WaitFor(Function() g.lblCV2.Text = "0.75"))
            App.OnUi(Sub() AppFixture.Tap(g.cmdZero))
            Assert.True(App.WaitFor(Function() g.lblCV2.Text = "0.00"))
        Finally
            Dispose()
            Swap(21, sOld)
        End Try
    End Sub

    <Fact>
    Public Sub SerialLoopShowsThePVItsInstrumentGives()
        Dim sReading = sSerialDir & "Instrument.txt"
        ' The instrument's reading file lives in the build folder, so its text is kept and written
        ' back in the Finally block.
        Dim sWas = IO.File.ReadAllText(sReading)
        Dim sOld = Swap(22, New clsLoopConfig("Serial") With {.Units = "pH", .Active = 1, .DecimalPlaces = 2, .LoopType = clsB310Loop.LpType.LT_SERIAL,
                                                              .InputModule = 0, .InputDevice = 0, .InputType = clsB310Loop.InType.IT_SERIAL, .SerialConfigFile = "Instrument.cfg"}.LpCfgString())
        Try
            Dim g = Gauge(22)
            Assert.True(App.WaitFor(Function() g.lblCV2.Text = "7.25"))
            IO.File.WriteAllText(sReading, "6.8")
            ' With DecimalPlaces 2, the instrument's 6.8 is shown as 6.80.
            Assert.True(App.WaitFor(Function() g.lblCV2.Text = "6.80"))
        Finally
            IO.File.WriteAllText(sReading, sWas)
            Dispose()
            Swap(22, sOld)
        End Try
    End Sub
End Class
