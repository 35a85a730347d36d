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
    Private ReadOnly sSerialDir As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "drive", "DORVONIA", "SERIALCFG") & IO.Path.DirectorySeparatorChar

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        sCfgFile = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG"
        ' The scale stand-in reads its load cell from here (set before any scale is opened).
        Environment.SetEnvironmentVariable("GSESCALE_WEIGHTFILE", App.WriteDrive & "scale.txt")
        Environment.SetEnvironmentVariable("GSESCALE_SETTINGS", App.WriteDrive & "scale.ini")
        App.OnUi(Sub() CurrentPrivilegeLevel = PL_ADMIN)
    End Sub

    ' Back to the summary screen after each test.
    Public Sub Dispose() Implements IDisposable.Dispose
        App.OnUi(Sub() If TypeOf CurrentForm Is frmCalib Or TypeOf CurrentForm Is frmGauge Then AppFixture.Tap(App.Main.btnMain))
    End Sub

    Private Function Open() As frmCalib
        Dispose()
        App.OnUi(Sub() AppFixture.Tap(App.Main.btnCal))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmCalib AndAlso CurrentForm.Visible AndAlso CType(CurrentForm, frmCalib).ListBox1.Items.Count > 0))
        Return App.OnUi(Function() CType(CurrentForm, frmCalib))
    End Function

    ' Taps the loop named sName in the list, as the operator does.
    Private Sub Pick(ByVal c As frmCalib, ByVal sName As String)
        App.OnUi(Sub() c.ListBox1.SelectedIndex = c.ListBox1.Items.Cast(Of frmCalib.LpItems).ToList().FindIndex(Function(i) i.LoopName = sName))
        Assert.Equal(sName, App.OnUi(Function() c.lblLoop.Text))
    End Sub

    ' Taps a field, enters sValue on the number pad it opens.
    Private Sub Pad(ByVal oField As Control, ByVal sValue As String)
        App.OnUiLater(Sub() AppFixture.Tap(oField))
        Dim oPad = App.WaitForForm(Of frmInNumber)()
        App.OnUi(Sub()
                     oPad.txtNumber.Text = sValue
                     AppFixture.Tap(oPad.btnEnter)
                 End Sub)
        Assert.True(App.WaitFor(Function() Not oPad.Visible))
    End Sub

    ' Taps a button that asks OK/Cancel and answers OK.
    Private Sub TapOk(ByVal oButton As Control)
        App.CloseDialogs.Remove("MessageBoxForm")
        Try
            App.OnUiLater(Sub() AppFixture.Tap(oButton))
            Dim oBox = App.WaitForForm(Of Form)()
            Assert.True(App.WaitFor(Function()
                                        oBox = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" And f.Visible)
                                        Return oBox IsNot Nothing
                                    End Function))
            App.OnUi(Sub() oBox.DialogResult = DialogResult.OK)
            Assert.True(App.WaitFor(Function() Not oBox.Visible))
        Finally
            App.CloseDialogs.Add("MessageBoxForm")
        End Try
    End Sub

    Private Sub SetInput(ByVal sKey As String, ByVal sValue As String)
        Dim lines = IO.File.ReadAllLines(App.Inputs).Where(Function(s) Not s.StartsWith(sKey & "=")).ToList()
        If sValue IsNot Nothing Then lines.Add(sKey & "=" & sValue)
        IO.File.WriteAllLines(App.Inputs, lines)
    End Sub

    Private Function Cfg(ByVal iLp As Integer, ByVal sKey As String) As String
        Return App.OnUi(Function() GetDBValue(0, iLp, sKey))
    End Function

    ' Puts a loop into slot iLp of CONTROL0.CFG and loads it; returns the slot's old section.
    Private Function Place(ByVal iLp As Integer, ByVal oLoop As clsLoopConfig) As String
        Return App.OnUi(Function()
                            Dim sFile = ReadTextFile(sCfgFile)
                            Dim sOld = GetLoopSection(sFile, iLp)
                            SaveIniFile(sCfgFile, sFile.Replace(sOld, "[" & iLp & "]" & vbCrLf & oLoop.LpCfgString()))
                            SendFileDBtoDLL(0, iLp)
                            Return sOld
                        End Function)
    End Function

    Private Sub Restore(ByVal iLp As Integer, ByVal sOld As String)
        App.OnUi(Sub()
                     goLoops(0, iLp).ReleaseInputDevice()
                     goLoops(0, iLp).SerialConfigFile = ""
                     SaveIniFile(sCfgFile, ReadTextFile(sCfgFile).Replace(GetLoopSection(ReadTextFile(sCfgFile), iLp), sOld))
                     SendFileDBtoDLL(0, iLp)
                 End Sub)
    End Sub

    Private Shared Function OptopH() As clsLoopConfig
        ' The optical pH loop as BuildCfgInfo makes it when the opto pH module (slot 8) is there.
        Return New clsLoopConfig("pH-Opt") With {.Units = "pH", .Active = 1, .DecimalPlaces = 2, .EnableCalibration = 1,
            .LoopType = clsB310Loop.LpType.LT_SSPH, .InputModule = 8, .InputDevice = 0, .InputType = clsB310Loop.InType.IT_SSPH,
            .InputOffset = 700, .ZeroStandard = 7, .AgitBoostInc = 1500, .AgitBoostStart = 200, .Sensitivity = 100, .OnModeScale = 700, .PumpMode = 20, .PWMPeriod = 370}
    End Function

    Private Shared Function ScaleLoop() As clsLoopConfig
        Return New clsLoopConfig("Scale") With {.Units = "kg", .Active = 1, .DecimalPlaces = 3, .EnableCalibration = 1,
            .LoopType = clsB310Loop.LpType.LT_GSESCALE, .InputModule = 0, .InputDevice = 0, .InputType = clsB310Loop.InType.IT_GSESCALE}
    End Function

    ' Maintenance mode as a maintenance key on a USB stick gives it (the key file's folder takes
    ' the exports).
    Private Function MaintKey() As String
        Dim sDir = App.WriteDrive & "usb" & IO.Path.DirectorySeparatorChar & "MaintFolder"
        IO.Directory.CreateDirectory(sDir)
        IO.File.WriteAllBytes(sDir & IO.Path.DirectorySeparatorChar & "MaintKey.lic", Enumerable.Range(0, 256).Select(Function(j) CByte(j Xor 85)).ToArray())
        App.OnUi(Sub()
                     MaintKeyFile = App.WriteDrive & "usb\MaintFolder\MaintKey.lic"
                     EngMaintMode = True
                     MaintModeTimer = 300
                 End Sub)
        Return App.WriteDrive & "usb" & IO.Path.DirectorySeparatorChar
    End Function

    Private Sub EndMaint()
        App.OnUi(Sub()
                     MaintModeTimer = 0
                     EngMaintMode = False
                     MaintKeyFile = ""
                 End Sub)
    End Sub

    <Fact>
    Public Sub PickedLoopShowsItsLiveValueRawCountsOffsetZeroStandardAndSlope()
        Dim c = Open()
        Assert.Equal({"DO", "pH-Std"}, App.OnUi(Function() c.ListBox1.Items.Cast(Of frmCalib.LpItems).Select(Function(i) i.LoopName).ToArray()))
        Pick(c, "pH-Std")
        SetInput("ph_freq", "400")
        Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "400" And c.txtOffset.Text = "5100" And c.txtZStd.Text = "7" And c.txtSlope.Text = "-0.00175" And
                                    c.txtCV.Text = "15.23" And Math.Abs(goLoops(0, 6).CurrValue - 15.225) < 0.001))
        SetInput("ph_freq", Nothing)
    End Sub

    <Fact>
    Public Sub SetZeroOrSpanBeforeALoopIsPickedIsAnsweredAndTheScreenGoesOn()
        Dim c = Open()
        App.OnUi(Sub()
                     AppFixture.Tap(c.cmdZero)
                     AppFixture.Tap(c.cmdSpan)
                 End Sub)
        Assert.True(App.WaitFor(Function() App.BoxesSeen().Any(Function(s) s.StartsWith("ERROR:Calib-cmdZero")) And App.BoxesSeen().Any(Function(s) s.StartsWith("ERROR:Calib-cmdSpan"))))
        SyncLock App.Boxes
            App.Boxes.RemoveAll(Function(s) s.StartsWith("ERROR:Calib-cmd"))
        End SyncLock
        Pick(c, "DO")
        Assert.True(App.WaitFor(Function() c.Panel3.Visible And c.txtOffset.Text = CStr(goLoops(0, 5).InputOffset)))
    End Sub

    <Fact>
    Public Sub ZeroAndSpanReachTheLoopTheFileAndTheBackupAndAreRestoredAtStart()
        Dim sBackup = App.OnUi(Function() {GetCalibrationItem(0, "DO", "InputOffset"), GetCalibrationItem(0, "DO", "ZeroStandard"), GetCalibrationItem(0, "DO", "CalSpanGain")})
        Dim c = Open()
        Pick(c, "DO")
        Try
            SetInput("do_freq", "5200")
            Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "5200"))
            Pad(c.txtZero, "0")
            App.OnUi(Sub() AppFixture.Tap(c.cmdZero))
            SetInput("do_freq", "7200")
            Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "7200"))
            Pad(c.txtSpan, "100")
            App.OnUi(Sub() AppFixture.Tap(c.cmdSpan))
            Assert.True(App.WaitFor(Function() c.txtCV.Text = "100.0" And c.txtOffset.Text = "5200" And c.txtSlope.Text = "0.05"))
            Assert.Equal({"5200", "0", "0.05"}, {Cfg(5, "InputOffset"), Cfg(5, "ZeroStandard"), Cfg(5, "CalSpanGain").Substring(0, 4)})
            Assert.Equal("5200", App.OnUi(Function() GetCalibrationItem(0, "DO", "InputOffset")))
            ' A start: the unit's file is read again (calibration from the backup) and the loop loaded.
            App.OnUi(Sub()
                         SaveDBValue(0, 5, "InputOffset", "880", True)
                         goLoops(0, 5).InputOffset = 880
                         FillUnitIni(0)
                         SendFileDBtoDLL(0, 5)
                     End Sub)
            Assert.Equal(5200, App.OnUi(Function() goLoops(0, 5).InputOffset))
            Assert.Equal(0.05F, App.OnUi(Function() goLoops(0, 5).CalSpanGain), 4)
        Finally
            App.OnUi(Sub()
                         SaveCalibrationValue(0, "DO", "InputOffset", sBackup(0))
                         SaveCalibrationValue(0, "DO", "ZeroStandard", sBackup(1))
                         SaveCalibrationValue(0, "DO", "CalSpanGain", sBackup(2))
                         FillUnitIni(0)
                         SendFileDBtoDLL(0, 5)
                     End Sub)
            SetInput("do_freq", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TMFCZeroCalibrationIsKeptInItsOwnTMFCSlot()
        MaintKey()
        Dim c = Open()
        Try
            Pick(c, "GasFlo")
            SetInput("tmfc1", "0.5")
            Assert.True(App.WaitFor(Function() c.lblRawCnt.Text = "5"))
            Pad(c.txtZero, "0")
            App.OnUi(Sub() AppFixture.Tap(c.cmdZero))
            Assert.Equal({5, 0}, App.OnUi(Function() {UnitIni(0).TMFCOffset(1), UnitIni(0).TMFCOffset(0)}))
            Assert.Equal("5", App.OnUi(Function() GetCalibrationItem(0, "CONTROLLER", "TMFC1Offset")))
        Finally
            EndMaint()
            App.OnUi(Sub()
                             SaveCalibrationValue(0, "CONTROLLER", "TMFC1Offset", "0")
                         SaveControlIniValue(0, "TMFC1Offset", "0")
                         UnitIni(0).TMFCOffset(1) = 0
                         SaveDBValue(0, 7, "InputOffset", "0", True)
                         SendFileDBtoDLL(0, 7)
                     End Sub)
            SetInput("tmfc1", Nothing)
        End Try
    End Sub
End Class
