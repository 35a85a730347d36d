' The control bus against the module stand-in (stubs/B310Modules), over a loopback TCP link.
Public Class BusTests
    Implements IDisposable

    Private ReadOnly sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "bustests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly sInputs As String = IO.Path.Combine(sDir, "inputs.txt")
    Private oUnit As B310Modules.clsSimUnit
    Private ReadOnly oBus As clsB310ControlBus

    Public Sub New()
        IO.Directory.CreateDirectory(sDir)
        WriteInputs(30, 1)
        ' Port 0 lets the system pick a free port. The bus below is then pointed at whatever
        ' oUnit.Port reports after Start.
        oUnit = New B310Modules.clsSimUnit("127.0.0.1:0", sInputs, IO.Path.Combine(sDir, "outputs.txt"))
        oUnit.Start()
        oBus = New clsB310ControlBus(1, 38400, "", "127.0.0.1:" & oUnit.Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oBus.Dispose()
        oUnit.Stop()
        IO.Directory.Delete(sDir, True)
    End Sub

    ''' <summary>
    ''' The whole file is rewritten each time. The tests never expect a new value at once; they wait
    ''' in WaitFor until the bus has polled it through. Passing iOnline 0 makes the unit fall
    ''' silent.
    ''' </summary>
    Private Sub WriteInputs(ByVal fTemp As Single, ByVal iOnline As Integer)
        IO.File.WriteAllText(sInputs, "unit0=0,4" & vbLf & "unit8=7" & vbLf & "online=" & iOnline & vbLf &
                             "rtd_c=" & fTemp.ToString(Globalization.CultureInfo.InvariantCulture) & vbLf & "ambient_c=25" & vbLf & "din=1,1" & vbLf)
    End Sub

    ''' <summary>
    ''' Polls every 50 ms for up to 5 s. Cond is checked once more after the loop, so a condition
    ''' that turns true right at the deadline still counts. On a timeout it returns False and
    ''' Assert.True fails with the message.
    ''' </summary>
    Private Function WaitFor(ByVal Cond As Func(Of Boolean)) As Boolean
        Dim dEnd As Date = Now.AddSeconds(5)
        Do Until Cond() OrElse Now > dEnd
            Threading.Thread.Sleep(50)
        Loop
        Return Cond()
    End Function

    ' Heater duty (fast PWM 0 of base power) as the stand-in received it
    Private ReadOnly Property HeaterAtUnit As Integer
        Get
            Return oUnit.FindModule(0, 0).Word(0)
        End Get
    End Property

    <Fact>
    Public Sub StandInTemperatureDrivesTheLoopAndItsHeaterOutputReachesTheStandIn()
        Dim oCtrl As clsB310Controller = oBus.Controllers(0)
        Dim oLoop As clsB310Loop = oCtrl.Loops(0)
        Assert.Equal("Active", oBus.Status)
        Assert.True(oCtrl.Active)
        Assert.Equal(3, oCtrl.UnitType)
        oLoop.LoopType = clsB310Loop.LpType.LT_TEMP
        Assert.True(oLoop.AssignInputDev(0, 0, clsB310Loop.InType.IT_RTD))
        Assert.True(oLoop.AssignOutputDevA(0, 0, clsB310Loop.OutType.OT_FPWM))
        oLoop.SPLowLimit = 10
        oLoop.SPHighLimit = 50
        oLoop.NormConst = 10
        oLoop.Sensitivity = 100
        oLoop.PGain = 2
        oLoop.SetPoint = 35
        oLoop.ControlMode = clsB310Loop.ContMode.CM_AUTO
        oLoop.Active = True
        Assert.True(WaitFor(Function() Math.Abs(oLoop.CurrValue - 30) < 0.1 And HeaterAtUnit = 1023), "value " & oLoop.CurrValue & " heater " & HeaterAtUnit)
        WriteInputs(40, 1)
        ' At 40 °C the value is above the setpoint and the duty must fall to 0.
        Assert.True(WaitFor(Function() Math.Abs(oLoop.CurrValue - 40) < 0.1 And HeaterAtUnit = 0), "value " & oLoop.CurrValue & " heater " & HeaterAtUnit)
    End Sub

    <Fact>
    Public Sub ScanFindsAModuleInstalledFromUnit8AndRemovedBack()
        Dim oNew As clsB310HdwModule = oBus.NewHardware.HdwModules(7)
        Dim oInUnit As clsB310HdwModule = oBus.Controllers(0).HdwModules(7)
        Assert.True(oNew.Active)
        Assert.False(oInUnit.Active)
        ' Judging by the assertions that follow, this moves module 7 from unit 8 to unit 0.
        ' Nothing changes until a scan runs, which ScanFlag requests.
        oBus.ChangeUnitNumber(8, 0, 7)
        oBus.ScanFlag = True
        ' ReConfigBusy must be clear too, so the test only passes once the rescan has finished
        ' rather than partway through it.
        Assert.True(WaitFor(Function() Not oBus.ReConfigBusy And oInUnit.Active And Not oNew.Active))
        Assert.NotNull(oUnit.FindModule(0, 7))
        oBus.ChangeUnitNumber(0, 8, 7)
        oBus.ScanFlag = True
        Assert.True(WaitFor(Function() Not oBus.ReConfigBusy And oNew.Active And Not oInUnit.Active))
        Assert.NotNull(oUnit.FindModule(8, 7))
    End Sub

    <Fact>
    Public Sub UnitThatFallsSilentOrOffTheLinkIsLostAndComesBack()
        Dim oCtrl As clsB310Controller = oBus.Controllers(0)
        Dim iPort As Integer = oUnit.Port
        ' With online=0 the unit stops answering. The controller and its modules are expected to
        ' go inactive while the link stays up.
        WriteInputs(30, 0)
        Assert.True(WaitFor(Function() Not oCtrl.Active And Not oCtrl.HdwModules(0).Active))
        WriteInputs(30, 1)
        Assert.True(WaitFor(Function() oCtrl.Active And oCtrl.HdwModules(4).Active))
        oUnit.Stop()
        Assert.True(WaitFor(Function() Not oCtrl.Active And oBus.Status = "Inactive"))
        oUnit = New B310Modules.clsSimUnit("127.0.0.1:" & iPort, sInputs, IO.Path.Combine(sDir, "outputs.txt"))
        oUnit.Start()
        Assert.True(WaitFor(Function() oCtrl.Active And oBus.Status = "Active"))
    End Sub

End Class
