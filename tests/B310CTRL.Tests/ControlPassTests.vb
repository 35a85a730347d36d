' The control pass of one controller: module input → loop value → PID → module output,
' run by the controller's own 1 s timer once the controller is active.
Public Class ControlPassTests
    Implements IDisposable

    Private ReadOnly oBus As New clsB310ControlBus(1, 38400, "")
    Private ReadOnly oCtrl As clsB310Controller = oBus.Controllers(0)
    Private ReadOnly oBase As clsB310HdwModule = oCtrl.HdwModules(0)
    Private ReadOnly oLoop As clsB310Loop = oCtrl.Loops(0)

    Public Sub New()
        oBase.SetActive(True)
        ' Inputs are set before the controller is activated, so the very first pass already reads
        ' 30 °C.
        SetTemperatureCounts(46605) ' RTD counts of 30.0 °C with no ambient correction count
        oLoop.LoopType = clsB310Loop.LpType.LT_TEMP
        Assert.True(oLoop.AssignInputDev(0, 0, clsB310Loop.InType.IT_RTD))
        Assert.True(oLoop.AssignOutputDevA(0, 0, clsB310Loop.OutType.OT_FPWM))
        oLoop.OutputAction = clsB310Loop.Action.AC_DIRECT
        oLoop.SPLowLimit = 10
        oLoop.SPHighLimit = 50
        oLoop.NormConst = 10
        oLoop.Sensitivity = 100   ' PID over the whole band instead of on/off
        oLoop.PGain = 2
        oLoop.SetPoint = 35
        oLoop.Active = True
        ' The controller is activated last, so its 1 s timer only starts once the loop is fully
        ' configured.
        oCtrl.SetActive(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oBus.Dispose()
    End Sub

    Private Sub SetTemperatureCounts(ByVal iCounts As Integer)
        ' Only the first two input bytes carry the RTD counts, low byte first. For example, 46605
        ' = 14 + 182 × 256 gives the bytes {13, 182}.
        oBase.SetInputs(New Byte() {CByte(iCounts Mod 256), CByte(iCounts \ 256), 0, 0, 0, 0})
    End Sub

    Private ReadOnly Property HeaterDuty As Integer
        Get
            ' The output word is read low byte first, the same way the counts are written.
            Return oBase.Outputs(0) + oBase.Outputs(1) * 256
        End Get
    End Property

    ''' <summary>
    ''' Polls every 50 ms for up to 4 s, about four control passes. The final check lets a
    ''' last-moment success count.
    ''' </summary>
    Private Function WaitFor(ByVal Cond As Func(Of Boolean)) As Boolean
        Dim dEnd As Date = Now.AddSeconds(4)
        Do Until Cond() OrElse Now > dEnd
            Threading.Thread.Sleep(50)
        Loop
        Return Cond()
    End Function

    <Fact>
    Public Sub RtdInputGivesTheTemperatureAndAutoHeatsTowardsTheSetpoint()
        oLoop.ControlMode = clsB310Loop.ContMode.CM_AUTO
        Assert.True(WaitFor(Function() oLoop.CurrValue > 29.9 And oLoop.CurrValue < 30.1), "value " & oLoop.CurrValue)
        ' 5 °C below the setpoint with P 2 over a 10 °C band: 100 % heat
        Assert.True(WaitFor(Function() HeaterDuty = 1023), "duty " & HeaterDuty)
        SetTemperatureCounts(48222) ' 40 °C, above the setpoint
        ' The value only has to pass 39 rather than reach 40 exactly, while the duty must already
        ' be 0.
        Assert.True(WaitFor(Function() oLoop.CurrValue > 39 And HeaterDuty = 0), "duty " & HeaterDuty)
    End Sub

    <Fact>
    Public Sub ManualDrivesTheSetpointAsOutputAndOffDrivesNothing()
        oLoop.ControlMode = clsB310Loop.ContMode.CM_MANUAL
        oLoop.SetPoint = 40
        ' In manual mode the setpoint 40 is used as the output percent: 40 % of 1023 is 409.2,
        ' which shows up as 409.
        Assert.True(WaitFor(Function() HeaterDuty = 409), "duty " & HeaterDuty)
        oLoop.ControlMode = clsB310Loop.ContMode.CM_OFF
        ' In OFF mode both the module duty and the loop's own OutPercent must reach 0.
        Assert.True(WaitFor(Function() HeaterDuty = 0 And oLoop.OutPercent = 0), "duty " & HeaterDuty)
    End Sub

    <Fact>
    Public Sub GasValveClosesOnceTheLastLoopGoesInactive()
        Dim oMix As clsB310HdwModule = oCtrl.HdwModules(3)
        Dim oGas As clsB310Loop = oCtrl.Loops(1)
        oMix.SetActive(True)
        oGas.LoopType = clsB310Loop.LpType.LT_GAS
        ' Channel 0 of a slow PWM output on module 3. Its duty is read from output bytes 2 and 3.
        Assert.True(oGas.AssignOutputDevA(3, 0, clsB310Loop.OutType.OT_SPWM)) ' CO2 sparge valve
        oGas.SPHighLimit = 100
        oGas.ControlMode = clsB310Loop.ContMode.CM_MANUAL
        oGas.SetPoint = 50
        oGas.Active = True
        Dim fDuty As Func(Of Integer) = Function() oMix.Outputs(2) + oMix.Outputs(3) * 256
        Assert.True(WaitFor(Function() fDuty() > 0), "duty " & fDuty())
        oGas.Active = False
        ' Loop 0 is still active from the constructor. The duty is only expected to reach 0 once
        ' it too is made inactive, not when the gas loop alone stops.
        oLoop.Active = False
        Assert.True(WaitFor(Function() fDuty() = 0), "duty " & fDuty())
    End Sub

    <Fact>
    Public Sub IntervalSetOnAnInactiveControllerRunsNoPass()
        oCtrl.SetActive(False)
        Dim lPasses As Long = oCtrl.ControlPassCount
        ' With a 100 ms interval, about six passes would fit in the 600 ms wait. The count must
        ' not move, because setting the interval on an inactive controller must not start its
        ' timer.
        oCtrl.ControlTimerInterval = 100
        Threading.Thread.Sleep(600)
        Assert.Equal(lPasses, oCtrl.ControlPassCount)
    End Sub

    <Fact>
    Public Sub DeviceOnTheEmptyModuleSlotIsRefusedAndTheLoopKeepsItsOwn()
        ' Slot 9 never holds a module.
        Assert.False(oLoop.AssignInputDev(9, 0, clsB310Loop.InType.IT_ANALOG))
        Assert.False(oLoop.AssignOutputDevA(9, 0, clsB310Loop.OutType.OT_FPWM))
        ' Both refused assignments must leave the module 0 choices made in the constructor in
        ' place.
        Assert.Equal({0, 0}, {oLoop.InputModule, oLoop.OutputModuleA})
    End Sub

    <Fact>
    Public Sub SetpointIsHeldWithinItsLimits()
        oLoop.SetPoint = 80
        ' 80 is above SPHighLimit and is held to 50. Below, 2 is under SPLowLimit and is raised to
        ' 10.
        Assert.Equal(50.0F, oLoop.SetPoint)
        oLoop.SetPoint = 2
        Assert.Equal(10.0F, oLoop.SetPoint)
    End Sub

End Class
