''' <summary>
''' Drives a scale loop from a weight file named by GSESCALE_WEIGHTFILE, with GSESCALE_SETTINGS
''' cleared so that each test starts without saved calibration. StartScaleLoop writes the weight
''' before it starts the interface, then activates the loop and finally the controller, and Shown
''' waits out the 1 s control pass. Tare and zero are checked on the loop value. Calibrating 1000 as
''' zero and 3000 as 10 means 2000 reads 5 after a restart. Menu keys switching kg to g turn 1.5
''' into 1500. A serial loop must show its reading file's 7.25 and write the manual output 40 to its
''' command file.
''' </summary>
Public Class ScaleTests
    Implements IDisposable

    Private ReadOnly msDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "b310scale" & Guid.NewGuid().ToString("N"))
    Private ReadOnly moBus As New clsB310ControlBus(1, 38400, "")
    Private ReadOnly moCtrl As clsB310Controller = moBus.Controllers(0)
    Private ReadOnly moLoop As clsB310Loop = moCtrl.Loops(0)

    Public Sub New()
        IO.Directory.CreateDirectory(msDir)
        Environment.SetEnvironmentVariable("GSESCALE_WEIGHTFILE", IO.Path.Combine(msDir, "GSEScale.txt"))
        Environment.SetEnvironmentVariable("GSESCALE_SETTINGS", Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moBus.Dispose()
    End Sub

    Private Sub PutOnScale(ByVal sRaw As String)
        IO.File.WriteAllText(IO.Path.Combine(msDir, "GSEScale.txt"), sRaw)
    End Sub

    ' The control pass runs once a second; waits up to 5 s for the loop to show fValue
    Private Function Shown(ByVal fValue As Single) As Single
        Dim dEnd As Date = Now.AddSeconds(5)
        Do While moLoop.CurrValue <> fValue And Now < dEnd
            Threading.Thread.Sleep(100)
        Loop
        Return moLoop.CurrValue
    End Function

    ' A scale loop as the program sets it up: unit 0 with the scale interface and an IT_GSESCALE input
    Private Function StartScaleLoop(ByVal sRaw As String) As clsGSEScale
        PutOnScale(sRaw)
        moCtrl.StartGSEScaleIF(4)
        moLoop.LoopType = clsB310Loop.LpType.LT_GSESCALE
        moLoop.AssignInputDev(0, 0, clsB310Loop.InType.IT_GSESCALE)
        moLoop.Active = True
        moCtrl.SetActive(True)
        Return moCtrl.GSEScaleObj
    End Function

    <Fact>
    Public Sub ScaleLoopShowsTheScaleWeight()
        Assert.Equal("Active", StartScaleLoop("12.5").Status)
        Assert.Equal(12.5F, Shown(12.5F))
        PutOnScale("13.25")
        Assert.Equal(13.25F, Shown(13.25F))
    End Sub

    <Fact>
    Public Sub GaugeTareAndZeroActOnTheLoopValue()
        Dim oScale As clsGSEScale = StartScaleLoop("12.5")
        Assert.Equal(12.5F, Shown(12.5F))
        oScale.Tare()
        Assert.Equal(0.0F, Shown(0.0F))
        PutOnScale("15")
        Assert.Equal(2.5F, Shown(2.5F))
        ' Zero makes the gross 0 and drops the tare
        oScale.Zero()
        PutOnScale("16")
        Assert.Equal(1.0F, Shown(1.0F))
    End Sub

    <Fact>
    Public Sub ZeroAndSpanCalibrationLastsOverARestartOnceSaved()
        Dim oScale As clsGSEScale = StartScaleLoop("1000")
        oScale.CalZero()
        PutOnScale("3000")
        oScale.CalSpan(10)
        Assert.Equal(10.0F, Shown(10.0F))
        oScale.SaveSettings()
        ' The program restarts the interface whenever the scale is not active
        moCtrl.StartGSEScaleIF(4)
        PutOnScale("2000")
        Assert.Equal(5.0F, Shown(5.0F))
    End Sub

    <Fact>
    Public Sub MenuKeysChangeTheUnitsTheLoopShows()
        Dim oScale As clsGSEScale = StartScaleLoop("1.5")
        oScale.Setup()
        Assert.Equal("MenuMode", oScale.Status)
        For Each iKey As Integer In {3, 3, 3, 5, 4, 6}  ' Item to UNITS, Edit, Sel (kg to g), OK
            oScale.MenuKey(iKey)
        Next
        Assert.Equal("CONFIG UNITS g", oScale.RawMenuDisplay)
        oScale.Setup()
        Assert.Equal(1500.0F, Shown(1500.0F))
    End Sub

    <Fact>
    Public Sub SerialLoopShowsItsInstrumentAndSendsItTheOutput()
        Dim sCfg As String = IO.Path.Combine(msDir, "Instrument.cfg")
        IO.File.WriteAllText(sCfg, "Reading=Instrument.txt" & vbCrLf & "Command=Instrument.cmd" & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(msDir, "Instrument.txt"), "7.25")
        moCtrl.HdwModules(4).SetActive(True)
        moLoop.LoopType = clsB310Loop.LpType.LT_SERIAL
        moLoop.AssignInputDev(4, 0, clsB310Loop.InType.IT_SERIAL)
        moLoop.AssignOutputDevA(4, 0, clsB310Loop.OutType.OT_SERIAL)
        moLoop.SerialConfigFile = sCfg
        moLoop.SPHighLimit = 100
        moLoop.ControlMode = clsB310Loop.ContMode.CM_MANUAL
        moLoop.SetPoint = 40
        moLoop.Active = True
        moCtrl.SetActive(True)
        Assert.Equal(7.25F, Shown(7.25F))
        Assert.Equal(0, moLoop.SerialDriverStatus)
        Assert.Equal("40", IO.File.ReadAllText(IO.Path.Combine(msDir, "Instrument.cmd")).Trim())
    End Sub

End Class
