Public Class clsB310Controller
    Implements IDisposable

    ' Hardware module slots by function, as indexes of HdwModules
    Public Enum MODULES
        GASMODULE = 3
    End Enum

    Private moCtrlBus As clsB310ControlBus  ' Copy of reference to clsB310ControlBus object for this object

    ' Reference to the configuration object for the total assy.  This controller is 0 of the assembly
    Private moSeqCtrlr As Object = Nothing ' clsB310Control    Must declare Public in clsB310Control.vb

    ' Required if NV memory used to keep copies of configuration.  Possible that moSeqCtrlr object could be used instead.
    Private miControlNumber As Integer  ' For indexing into NV memory and identifying which objB310Controller instance
    Private moSCADAPort As clsSCADAPort
    Private mbActive As Boolean
    Private mbAudAlarm As Boolean
    Private miNumModules As Integer
    Private miNumLoops As Integer
    Private miOvlyTMFC As Integer
    Private mbOvlSvcOverride As Boolean = False
    ''' <summary>
    ''' 32 control loops, indexed 0 to 31.
    ''' </summary>
    Private objLoop(31) As clsB310Loop
    ''' <summary>
    ''' 15 hardware module slots, indexed 0 to 14.
    ''' </summary>
    Private objHdwModule(14) As clsB310HdwModule
    Private objModSlave As clsB310ModbusSlv
    Private objControlTmr As Threading.Timer
    Private mbContTmrFlag As Boolean
    Private mCtrlMutex As Threading.Mutex

    ' Mix gas total flow rate
    Private mfPHOut As Single
    Private mfDOOut As Single
    Private mfO2ENOut As Single
    Private mfO2ENOvlyOut As Single
    Private mfAirOut As Single
    Private mfO2Out As Single
    Private mfN2Out As Single
    Private mfCO2Out As Single
    Private mfCO2Mult As Single '000006
    Private miGasMixPer As Integer
    Private miCO2Duty As Integer
    Private miN2Duty As Integer
    Private miO2Duty As Integer
    Private miAirDuty As Integer
    Private miGasOvlyMixPer As Integer
    Private miCO2OvlyDuty As Integer
    Private miN2OvlyDuty As Integer
    Private miO2OvlyDuty As Integer
    Private miAirOvlyDuty As Integer
    Private mfOvlCO2Max As Single '000006
    Private miTrendPer As Integer
    Private miOperMode As Integer
    Private msUnitName As String
    Private miUnitType As Integer = -1
    Private msMainVersion As String
    Private mbControlFlag As Boolean
    Private moStateObj As StateObject
    Private mfMixTotalFlow As Single
    Private mfMixMinFlow As Single
    Private miGasMixMode As Integer
    Private miGasMixCycleTime As Integer
    Private miGasMixOffTime As Integer
    Private miGasMixTimer As Integer
    Private msControllerMode As String
    Private mbOITLocked As Boolean = False
    Private mbVesselLight As Boolean = False
    Private mbPauseControlThread As Boolean = False  ' Set to pause Control Thread
    Private mControlPassCount As Long = 0    ' Incremented at the start of the control thread
    Private mControlInterval As Integer = 1000       ' current setting for timers period
    Private mModMsgCount As Long = 0         ' Incremented each time ProcMod called.
    Private mAFSMsgCount As Long = 0         ' Incremented each time ProcAFS called
    Private mScadaPriority As String
    Private mProcModMsg As Boolean      ' True when thread is processing a message
    Private mProcAFSMsg As Boolean      ' True when thread is processing a message

    Private moGSEScale As clsGSEScale ' This component is only in controller number 0
    Private mModThreadCount As Integer
    Private mbExHtrOn As Boolean = False
    Private mbMaintMode As Boolean = False
    Private msConfigFilePath As String

    Public Property ConfigFilePath As String
        Get
            Return msConfigFilePath
        End Get
        Set(value As String)
            msConfigFilePath = value
        End Set
    End Property

    Public Property ModThreadCount As Integer
        Get
            Return mModThreadCount
        End Get
        Set(value As Integer)
            mModThreadCount = value
        End Set
    End Property

    ' Note OITLocked may no longer work with other than "A" control in alp310 but is a good way to test the transfer function with a loop
    Public Property OITLocked() As Boolean
        Get
            Return mbOITLocked
        End Get
        Set(ByVal value As Boolean)
            mbOITLocked = value
        End Set
    End Property

    ' Overlay TMFC
    Public Property OverlayTMFC As Integer
        Get
            Return miOvlyTMFC
        End Get
        Set(value As Integer)
            miOvlyTMFC = value
        End Set
    End Property

    ' VB Property accessor Number of modules available Read Only
    Public ReadOnly Property NumModules As Integer
        Get
            Return miNumModules
        End Get
    End Property

    ' Return a HdwModule based on the index
    Default ReadOnly Property HdwModules(ByVal index As Integer) As clsB310HdwModule
        Get
            ' Values of index from 0 to NumModules
            If index < 0 Or index > UBound(objHdwModule) Then
                Return Nothing
            Else
                Return objHdwModule(index)
            End If
        End Get
    End Property

    ' Maintenance mode enable flag
    Public Property MaintenanceMode As Boolean
        Get
            Return mbMaintMode
        End Get
        Set(value As Boolean)
            mbMaintMode = value
        End Set
    End Property

    ' Force TMFC closed - NO service override
    Public Property OverlayServiceOverride As Boolean
        Get
            Return mbOvlSvcOverride
        End Get
        Set(value As Boolean)
            mbOvlSvcOverride = value
        End Set
    End Property

    ' Return & Set the audible alarm status
    Public Property AudibleAlarm() As Boolean
        Get
            Return mbAudAlarm
        End Get
        Set(value As Boolean)
            Dim Obj As clsB310HdwModule
            mbAudAlarm = value
            Obj = objHdwModule(0)
            If Not Obj Is Nothing Then  ' Alarm out is module 0
                If mbAudAlarm Then
                    ' Channel 4 of module 0 carries the alarm. A duty equal to the 2000 period
                    ' keeps it on continuously, and a duty of 0 keeps it off.
                    objHdwModule(0).SetSPWM(4, 2000, 2000)
                Else
                    objHdwModule(0).SetSPWM(4, 2000, 0)
                End If
            End If
        End Set
    End Property

    ' Return & Set the state of the Extend Heater output to the iCCB
    Public Property ExHtrOn() As Boolean
        Get
            Return mbExHtrOn
        End Get
        Set(value As Boolean)
            Dim Obj As clsB310HdwModule
            mbExHtrOn = value
            Obj = objHdwModule(0)   ' Must be module 0 for alarm output is available in the controllers iCCB.
            If Not Obj Is Nothing Then
                If mbExHtrOn Then
                    ' Channel 3 of module 0 carries the heater output. A duty equal to the 1000
                    ' period means on, and 0 means off.
                    objHdwModule(0).SetSPWM(3, 1000, 1000)
                Else
                    objHdwModule(0).SetSPWM(3, 1000, 0)
                End If
            End If
        End Set
    End Property

    ' Return controller number
    Public ReadOnly Property ControllerNumber() As Integer
        Get
            Return miControlNumber
        End Get
    End Property

    ' Determine if the parameter set has been read and are usable, must be called before locating a ctrlConfig object
    Public ReadOnly Property Active() As Boolean
        Get
            Return Me.mbActive
        End Get
    End Property

    ' Return the number of configured loops.  Loops are only defined for configuration controller number 0
    Public ReadOnly Property NumLoops() As Integer
        Get
            Return miNumLoops
        End Get
    End Property

    Public ReadOnly Property Loops(ByVal Index As Integer) As clsB310Loop
        Get
            ' Valid indexes are 0 to 31. Anything outside that range returns Nothing.
            If Index < 0 Or Index > UBound(objLoop) Then
                Return Nothing
            Else
                Return objLoop(Index)
            End If
        End Get
    End Property

    ' Return flow values after BS & GN2 mix
    Public ReadOnly Property pHOut() As Single
        Get
            Return mfPHOut
        End Get
    End Property

    Public ReadOnly Property DOOut() As Single
        Get
            Return mfDOOut
        End Get
    End Property

    Public ReadOnly Property O2ENOut() As Single
        Get
            Return mfO2ENOut
        End Get
    End Property

    ' Value used in controlling gas mix solenoids
    Public ReadOnly Property CO2Mult() As Single
        Get
            Return mfCO2Mult
        End Get
    End Property

    Public ReadOnly Property OvlCO2Max() As Single
        Get
            Return mfOvlCO2Max
        End Get
    End Property

    ' Return Air, O2, N2 & CO2 flow from their respective mix control valves
    Public ReadOnly Property AirOut() As Single
        Get
            Return mfAirOut
        End Get
    End Property

    Public ReadOnly Property O2Out() As Single
        Get
            Return mfO2Out
        End Get
    End Property

    Public ReadOnly Property N2Out() As Single
        Get
            Return mfN2Out
        End Get
    End Property

    Public ReadOnly Property CO2Out() As Single
        Get
            Return mfCO2Out
        End Get
    End Property

    ' Gas mix period
    Public Property GasMixPeriod() As Integer
        Get
            Return miGasMixPer
        End Get
        Set(value As Integer)
            miGasMixPer = value
        End Set
    End Property

    ' Gas Overlay mix period
    Public Property GasOvlyMixPeriod() As Integer
        Get
            Return miGasOvlyMixPer
        End Get
        Set(value As Integer)
            miGasOvlyMixPer = value
        End Set
    End Property

    ' Mix MFC minimum flow allowed
    Public Property MixMinFlow As Single
        Get
            Return mfMixMinFlow
        End Get
        Set(ByVal value As Single)
            mfMixMinFlow = value
        End Set
    End Property

    ' Mix MFC total flow allowed
    Public Property MixTotalFlow As Single
        Get
            Return mfMixTotalFlow
        End Get
        Set(ByVal value As Single)
            mfMixTotalFlow = value
        End Set
    End Property

    ' Controller mode:  Fill Phase or Growth (Fermentation) Phase
    Public Property ControllerMode() As String
        Get
            Return msControllerMode
        End Get
        Set(value As String)
            msControllerMode = value
        End Set
    End Property

    ' Gas Mix Mode:  CO2 singular or if both CO2 & O2; consider obsolete
    Public Property GasMixMode() As Integer
        Get
            Return miGasMixMode
        End Get
        Set(value As Integer)
            miGasMixMode = value
        End Set
    End Property

    ' Period of time to perform gas mix
    Public Property GasMixCycleTime() As Integer
        Get
            Return miGasMixCycleTime
        End Get
        Set(value As Integer)
            miGasMixCycleTime = value
            ' Changing the cycle time restarts the mix timer at the off time.
            miGasMixTimer = miGasMixOffTime
        End Set
    End Property

    ' Length of time gas mix off
    Public Property GasMixOffTime() As Integer
        Get
            Return miGasMixOffTime
        End Get
        Set(value As Integer)
            miGasMixOffTime = value
            ' Changing the off time also restarts the mix timer from the new off time.
            miGasMixTimer = miGasMixOffTime
        End Set
    End Property

    ' Trend time period in seconds
    Public Property TrendTimePeriod() As Integer
        Get
            Return miTrendPer
        End Get
        Set(value As Integer)
            miTrendPer = value
        End Set
    End Property

    Public Property PauseControlThread() As Boolean
        Get
            Return mbPauseControlThread
        End Get

        Set(value As Boolean)
            mbPauseControlThread = value
        End Set
    End Property

    Public Property OperatingMode() As Integer
        Get
            Return miOperMode
        End Get
        Set(value As Integer)
            miOperMode = value
        End Set
    End Property

    ' Store in Modbus file and NV memory for module failure determination ... and to identify which board UnitType was read from.
    Public ReadOnly Property UnitType() As Integer
        Get
            Return miUnitType
        End Get
    End Property

    Friend Sub SetUnitType(ByVal UType As Integer)
        miUnitType = UType
    End Sub

    ' Unit Name name configured form Modbus file or iCCB
    Public Property UnitName() As String
        Get
            Return msUnitName
        End Get
        Set(value As String)
            msUnitName = value
        End Set
    End Property

    ' Main version string
    Public Property MainVersion() As String
        Get
            Return msMainVersion
        End Get
        Set(value As String)
            msMainVersion = value
        End Set
    End Property

    Public Property ModbusAddress As Integer
        Get
            Return objModSlave.SlaveAddress
        End Get
        Set(value As Integer)
            ' The new address is kept only if the shared SCADA port accepts it, and a rejected
            ' address throws. With no shared port, the value is dropped silently.
            If ScadaPort.mSCADAPort IsNot Nothing Then
                If ScadaPort.mSCADAPort.SetModAddress(Me, value) Then
                    objModSlave.SlaveAddress = value
                Else
                    Throw New ApplicationException("Improper or duplicate Modbus Address")
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property SCADAPortObj As clsSCADAPort
        Get
            Return ScadaPort.mSCADAPort
        End Get
    End Property

    Public Property SCADAPriority As String
        Get
            Return mScadaPriority
        End Get
        Set(ByVal value As String)
            mScadaPriority = value
            ' The priority is also pushed to the shared port's thread, so the last controller to
            ' set it decides that thread's priority.
            If ScadaPort.mSCADAPort IsNot Nothing Then
                ScadaPort.mSCADAPort.ThreadPriority = value
            End If
        End Set
    End Property

    Public ReadOnly Property CycleMixTimer As Integer
        Get
            Return miGasMixTimer
        End Get
    End Property

    Public Property SeqCtrlr As Object
        Get
            Return moSeqCtrlr
        End Get
        Set(value As Object)
            moSeqCtrlr = value
        End Set
    End Property

    Public ReadOnly Property CO2SPHiLim As Single
        Get
            Dim i As Integer
            ' The first gas loop driving the CO2 output supplies the limit. If there is none, 0 is
            ' returned.
            For i = 0 To 31
                Dim Loo = objLoop(i)
                If Loo.LoopType = clsB310Loop.LpType.LT_GAS And Loo.OutputADevice = clsB310Loop.OutDevices.OD_CO2Out Then
                    Return Loo.SPHighLimit
                End If
            Next
            Return 0.0
        End Get
    End Property

    Public ReadOnly Property O2SPHiLim As Single
        Get
            Dim i As Integer
            ' The first gas loop driving the O2 output supplies the limit. If there is none, 0 is
            ' returned.
            For i = 0 To 31
                Dim Loo = objLoop(i)
                If Loo.LoopType = clsB310Loop.LpType.LT_GAS And Loo.OutputADevice = clsB310Loop.OutDevices.OD_O2Out Then
                    Return Loo.SPHighLimit
                End If
            Next
            Return 0.0
        End Get
    End Property

    Public ReadOnly Property N2SPHiLim As Single
        Get
            Dim i As Integer
            ' The first gas loop driving the N2 output supplies the limit. If there is none, 0 is
            ' returned.
            For i = 0 To 31
                Dim Loo = objLoop(i)
                If Loo.LoopType = clsB310Loop.LpType.LT_GAS And Loo.OutputADevice = clsB310Loop.OutDevices.OD_N2Out Then
                    Return Loo.SPHighLimit
                End If
            Next
            Return 0.0
        End Get
    End Property

    ' Access to the ControlBus object such as SCADAPortData.
    Public ReadOnly Property ControlBus() As clsB310ControlBus
        Get
            Return moCtrlBus
        End Get
    End Property

    Friend Sub New(ByVal ControlNum As Integer, ByVal CtrlBus As clsB310ControlBus)
        Try
            moCtrlBus = CtrlBus
            moGSEScale = Nothing
            mScadaPriority = "Above Normal"

            ' Only controllers numbered below 4 get a state object, a registration on the shared
            ' SCADA port, loops, a control timer and a Modbus slave. The first such controller
            ' creates the shared port with these defaults, and every one registers with
            ' AddController.
            If ControlNum < 4 Then
                moStateObj = New StateObject
                If ScadaPort.mSCADAPort Is Nothing Then
                    ScadaPort.mSCADAPort = New clsSCADAPort
                    ScadaPort.mSCADAPort.SCADAMode = ""
                    ScadaPort.mSCADAPort.SCADAConnection = ""
                    ScadaPort.mSCADAPort.SCADACommPort = 0
                    ScadaPort.mSCADAPort.SCADATCPPort = 1024
                    ScadaPort.mSCADAPort.SoftRTS = True
                    ScadaPort.mSCADAPort.ThreadPriority = "Above Normal"
                End If
                ScadaPort.mSCADAPort.AddController()
            End If
            mbPauseControlThread = False
            mControlInterval = 1000
            miControlNumber = ControlNum
            mbActive = False
            mbAudAlarm = False
            miNumLoops = 0
            miNumModules = 14
            miGasMixPer = 2000
            miCO2Duty = 0
            miN2Duty = 0
            miO2Duty = 0
            miAirDuty = 0
            msUnitName = "Name"
            miUnitType = -1
            miOperMode = 0
            miTrendPer = 60

            Dim i As Integer
            ' Slot 9 is never filled, so HdwModules(9) returns Nothing.
            For i = 0 To 14
                If i <> 9 Then
                    objHdwModule(i) = New clsB310HdwModule(i, Me)
                End If
            Next
            Dim OutT As clsB310Loop.OutType
            ' Assign loops if this is configuration 0 one time.
            If miControlNumber < 4 Then
                For i = 0 To 31
                    If objLoop(i) Is Nothing Then
                        objLoop(i) = New clsB310Loop(i, Me)
                    End If
                Next
                miNumLoops = 32
                ' ControlThread, completely independent of the threads that are monitoring the serial, SCADA & modbus event ports
                mCtrlMutex = New Threading.Mutex
                Dim TmrCB As Threading.TimerCallback = New Threading.TimerCallback(AddressOf ControlTimer)
                ' The timer is created stopped. Control passes only begin once SetActive(True)
                ' sets a period.
                objControlTmr = New Threading.Timer(TmrCB, moStateObj, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                moStateObj.TmrRef = objControlTmr
                ' If the alarm output cannot be assigned, a message box is shown and construction
                ' carries on.
                OutT = objHdwModule(0).AssignOutputDevice(9, 32, "AlarmOut")
                If OutT <> clsB310Loop.OutType.OT_SPWM Then
                    MsgBox("Unable to assign alarm output device.")
                End If

                ' Support for Modbus Interface 910396
                objModSlave = New clsB310ModbusSlv(Me)
                ' The default slave address is set directly on the slave, without the duplicate
                ' check that the ModbusAddress setter makes.
                objModSlave.SlaveAddress = 250
            End If
            mbControlFlag = False
        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
            End If
            Return
        End Try
    End Sub

    Friend Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Dim i As Integer
        Try
            ' The timer is stopped and disposed first so no new pass can start while the loops and
            ' modules below are torn down.
            If objControlTmr IsNot Nothing Then
                ' Stop the control timer
                objControlTmr.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)

                objControlTmr.Dispose()
                objControlTmr = Nothing
            End If
            ' Shut down the scale inteface and scadaport thread
            If miControlNumber = 0 Then
                If moGSEScale IsNot Nothing Then
                    moGSEScale.Dispose()
                End If
                moGSEScale = Nothing
            End If
            ' RmvController undoes the AddController made in New. The port clears the shared
            ' reference after its last controller, so a controller created afterwards builds a new port.
            If ScadaPort.mSCADAPort IsNot Nothing And miControlNumber < 4 Then
                ScadaPort.mSCADAPort.RmvController()
            End If
            If objModSlave IsNot Nothing Then
                objModSlave.Dispose()
                objModSlave = Nothing
            End If
            ' SetActive(False) runs after the timer is gone. It still waits on the mutex and
            ' zeroes every loop, but only if the controller was active.
            SetActive(False)
            For i = 0 To 31
                If objLoop(i) IsNot Nothing Then
                    objLoop(i).Dispose()
                    objLoop(i) = Nothing
                End If
            Next
            For i = 0 To 7
                If objHdwModule IsNot Nothing Then
                    objHdwModule(i).Dispose()
                    objHdwModule(i) = Nothing
                End If
            Next
            mCtrlMutex = Nothing    ' ? Order here is important as the mutex was probably in use
        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
            End If
            Return
        End Try

    End Sub

    ' Write config data to NV memory, NOT YET SUPPORTED BY THE IMP UNIT
    Public Function WriteConfigBlock(ByVal BlockNum As Integer, ByVal Data() As Byte) As Boolean
        ' Block numbers 0 to 62 are accepted and anything else returns False without a bus call.
        ' With no bus, the function ends without a Return, so it yields False.
        If BlockNum < 0 Or BlockNum > 62 Then
            Return False
        End If
        If Not moCtrlBus Is Nothing Then
            Return moCtrlBus.WriteConfig(miControlNumber, BlockNum, Data)
        End If
    End Function

    ' Return configuration block from NV memory
    Public Function ReadConfigBlock(ByVal BlockNum As Integer) As Byte()
        ' Returns Nothing for a block outside 0 to 62 or when there is no bus.
        If BlockNum < 0 Or BlockNum > 62 Then
            Return Nothing
        End If
        If Not moCtrlBus Is Nothing Then
            Return moCtrlBus.ReadConfig(miControlNumber, BlockNum)
        End If
        Return Nothing
    End Function

    Friend Sub SetActive(ByVal Active As Boolean)
        Try
            ' Setting the same state again does nothing, so repeated calls neither restart the
            ' timer phase nor repeat the loop shutdown.
            If mbActive = Active Then
                Return
            End If
            mbActive = Active

            If mbActive Then
                If objControlTmr IsNot Nothing Then
                    ' The first pass runs one full interval after activation, then once per
                    ' interval.
                    objControlTmr.Change(mControlInterval, mControlInterval)
                End If
            Else
                If objControlTmr IsNot Nothing Then
                    objControlTmr.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                End If

                ' Give the modbus and SCADA port threads a chance to run
                mCtrlMutex.WaitOne()
                mCtrlMutex.ReleaseMutex()       ' May cause controller timer interval to be occasionally exceeded

                Dim i As Integer
                For i = 0 To 31
                    ' Every loop's serial driver is closed and its output forced to 0 when the
                    ' controller goes inactive.
                    objLoop(i).CloseSerialPortDriver()
                    objLoop(i).OverideCV(0.0)
                Next
            End If
        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
            End If
            Return
        End Try
    End Sub

    ' Timer event for the Control thread ... perform control once each time this timer is called
    Private Sub ControlTimer(ByVal State As Object)

        ' The pass count wraps to 0 after 30000. It is counted even while the thread is paused.
        mControlPassCount = mControlPassCount + 1
        If mControlPassCount > 30000 Then mControlPassCount = 0

        Dim i As Integer
        ' While paused, no loop runs and no output is written, but the pass count above still
        ' advances.
        If Not mbPauseControlThread Then

            Try
                Dim Buff(15) As Byte

                ' The timer can fire again while an earlier pass is still running. The later call
                ' beeps and returns without touching any output, and the flag stays set until the
                ' earlier pass clears it at the end or in the outer Catch.
                If mbControlFlag Then
                    Beep()
                    Return
                End If
                mbControlFlag = True
                ' Control each loop
                If msControllerMode <> "Fermentation" Then
                    ' Gas mix timer done, here to ensure only done every so many passes
                    miGasMixTimer += mControlInterval \ 1000
                    ' Once the timer reaches the cycle time it restarts at 0. With a 60 s cycle
                    ' and a 1000 ms interval, that happens every 60th pass.
                    If miGasMixTimer >= miGasMixCycleTime Then
                        ' Start a new period
                        miGasMixTimer = 0
                    End If
                Else
                    ' No gas mixing during fermentation
                    miGasMixTimer = miGasMixOffTime
                End If

                ' This mutex is also taken by SetActive and by the ControlTimerInterval setter.
                ' Loop control, valve output and the sequence tick therefore never overlap a
                ' shutdown or an interval change. It is released on this same thread, either below
                ' or in the outer Catch.
                mCtrlMutex.WaitOne()
                Try

                    ' Duties start each pass at zero. A valve only gets a nonzero duty if an
                    ' active loop sets it again during this pass through the SetxxxDuty calls.
                    miAirDuty = 0
                    miO2Duty = 0
                    miN2Duty = 0
                    miCO2Duty = 0
                    For i = 0 To 31
                        If objLoop(i).Active Then
                            If ActivityLog.Logger IsNot Nothing Then
                                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Running control function for loop " & i & ".")
                            End If

                            objLoop(i).RunControl()
                            ' Sleep(0) gives up the rest of the time slice between loops so other
                            ' ready threads can run.
                            Threading.Thread.Sleep(0)
                            If ActivityLog.Logger IsNot Nothing Then
                                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, ("Running control complete for lop " & i & "."))
                            End If
                        End If
                    Next
                Catch ex As Exception
                    If ActivityLog.Logger IsNot Nothing Then
                        ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
                    End If
                End Try

                Try
                    If ActivityLog.Logger IsNot Nothing Then
                        ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Updating GasMix Outputs")
                    End If

                    ' Turn off gas mix valves if no control on currently or gas mix cycle never run yet
                    If objHdwModule(3) IsNot Nothing Then
                        objHdwModule(3).SetSPWM(clsB310HdwModule.OutDevIdxs.CO2_PrimOut, miGasMixPer, miCO2Duty)
                        objHdwModule(3).SetSPWM(clsB310HdwModule.OutDevIdxs.N2_PrimOut, miGasMixPer, miN2Duty)
                        ' The overlay outputs are only written when module 3 reports a firmware
                        ' revision above 1.5. On older firmware the overlay duties are ignored.
                        If objHdwModule(3).FWRev > 1.5 Then
                            objHdwModule(3).SetSPWM(clsB310HdwModule.OutDevIdxs.CO2_OverlayOut, miGasOvlyMixPer, miCO2OvlyDuty)
                            objHdwModule(3).SetSPWM(clsB310HdwModule.OutDevIdxs.N2_OverlayOut, miGasOvlyMixPer, miN2OvlyDuty)
                            objHdwModule(3).SetSPWM(clsB310HdwModule.OutDevIdxs.O2_OverlayOut, miGasOvlyMixPer, miO2OvlyDuty)
                            objHdwModule(3).SetSPWM(clsB310HdwModule.OutDevIdxs.Air_OverlayOut, miGasOvlyMixPer, miAirOvlyDuty)
                        End If
                    End If
                    If ActivityLog.Logger IsNot Nothing Then
                        ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.FILE, "Updating GasMix Outputs Complete")
                    End If
                Catch ex As Exception
                    If ActivityLog.Logger IsNot Nothing Then
                        ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
                    End If
                End Try

                ' Tick the seq ctrl engine
                If moSeqCtrlr IsNot Nothing Then
                    ' This is a late-bound call on an Object, resolved at run time. It receives
                    ' the same whole-second count as the gas mix timer.
                    moSeqCtrlr.TickNSecond(mControlInterval \ 1000)
                End If
                mCtrlMutex.ReleaseMutex()
                mbControlFlag = False
            Catch ex As Exception
                If ActivityLog.Logger IsNot Nothing Then
                    ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
                End If

                ' Releasing the mutex and clearing the flag here lets the next timer pass run
                ' after an error instead of beeping and returning forever.
                mCtrlMutex.ReleaseMutex()
                mbControlFlag = False
                Return
            End Try
        End If

    End Sub


    ' Duty cycle which controls CO2 for each control
    Friend Sub SetCO2Duty(ByVal Duty As Integer)
        miCO2Duty = Duty
    End Sub

    Friend Sub SetCO2OvlyDuty(ByVal Duty As Integer)
        miCO2OvlyDuty = Duty
    End Sub

    Friend Sub SetN2OvlyDuty(ByVal Duty As Integer)
        miN2OvlyDuty = Duty
    End Sub

    ' Duty cycle which controls N2 for each control
    Friend Sub SetN2Duty(ByVal Duty As Integer)
        miN2Duty = Duty
    End Sub

    ' Duty cycle which controls O2 for each control
    Friend Sub SetO2Duty(ByVal Duty As Integer)
        miO2Duty = Duty
    End Sub

    Friend Sub SetO2OvlyDuty(ByVal Duty As Integer)
        miO2OvlyDuty = Duty
    End Sub

    ' Duty cycle which controls Air for each control
    Friend Sub SetAirDuty(ByVal Duty As Integer)
        miAirDuty = Duty
    End Sub

    Friend Sub SetAirOvlyDuty(ByVal Duty As Integer)
        miAirOvlyDuty = Duty
    End Sub

    Friend Sub SetpHOut(ByVal Value As Single)
        mfPHOut = Value
    End Sub

    Friend Sub SetO2ENOut(ByVal Value As Single)
        mfO2ENOut = Value
    End Sub

    Friend Sub SetO2ENOvlyOut(ByVal Value As Single)
        mfO2ENOvlyOut = Value
    End Sub

    Friend Sub SetDOOut(ByVal Value As Single)
        mfDOOut = Value
    End Sub

    Friend Sub SetCO2Mult(ByVal Value As Single)
        mfCO2Mult = Value
    End Sub

    Friend Sub SetOvlCO2Max(ByVal Value As Single)
        mfOvlCO2Max = Value
    End Sub

    ' ---- Gas Overlay Control ----------------------------
    Friend Sub SetOvlTMFC(ByVal State As Boolean)
        Dim i As Integer
        ' While the service override is set, overlay requests are ignored entirely.
        If mbOvlSvcOverride Then
            ' Do not operate during maintenance mode
            Return
        End If
        ' Only the first loop named "OvlFlo" is switched. If no loop has that name, nothing
        ' changes.
        For i = 0 To 31
            ' Locate the gas overlay control
            If objLoop(i).LpName = "OvlFlo" Then
                ' If a gas overlay control then set it's state
                If State Then
                    objLoop(i).ControlMode = clsB310Loop.ContMode.CM_ON   ' Set the control on
                Else
                    objLoop(i).ControlMode = clsB310Loop.ContMode.CM_OFF   ' Set the control off
                End If
                Return
            End If
        Next

    End Sub

    Friend Sub SetAirOut(ByVal Value As Single)
        mfAirOut = Value
    End Sub

    Friend Sub SetO2Out(ByVal Value As Single)
        mfO2Out = Value
    End Sub

    Friend Sub SetN2Out(ByVal Value As Single)
        mfN2Out = Value
    End Sub

    Friend Sub SetCO2Out(ByVal Value As Single)
        mfCO2Out = Value
    End Sub

    Friend Function ProcessModMsg(ByVal Msg() As Byte) As Byte()
        Try
            ' The busy flag is true only while the slave handles the message and is cleared on
            ' both paths. On an error the caller gets Nothing instead of a reply.
            mProcModMsg = True
            Dim Rply() As Byte = objModSlave.ProcessMessage(Msg)
            mProcModMsg = False
            mModMsgCount += 1
            ' Wraps to 0 after 30000 messages.
            If mModMsgCount > 30000 Then mModMsgCount = 0
            Return Rply

        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
            End If
            mProcModMsg = False

            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only controller 0 opens the scale. Any existing scale object is disposed before the new one
    ''' is made, so two never exist together.
    ''' </summary>
    Public Sub StartGSEScaleIF(ByVal CommPort As Integer)
        If miControlNumber = 0 Then
            If moGSEScale IsNot Nothing Then
                moGSEScale.Dispose()
            End If
            moGSEScale = Nothing
            moGSEScale = New clsGSEScale(CommPort, 9600, 0)
        End If
    End Sub

    Public ReadOnly Property GSEScaleObj() As clsGSEScale
        Get
            Return moGSEScale
        End Get
    End Property

    Public Property ControlTimerInterval As Integer
        Get
            Return mControlInterval
        End Get
        Set(ByVal value As Integer)
            ' The interval is changed under the control mutex so it never takes effect in the
            ' middle of a pass. Change restarts the period from now; an inactive controller's timer
            ' stays stopped, and SetActive starts it with the new interval.
            mCtrlMutex.WaitOne()
            mControlInterval = value
            If objControlTmr IsNot Nothing And mbActive Then
                objControlTmr.Change(value, value)
            End If
            mCtrlMutex.ReleaseMutex()
        End Set
    End Property

    Public ReadOnly Property ControlPassCount() As Long
        Get
            Return mControlPassCount
        End Get
    End Property

    Public ReadOnly Property ModMsgCount() As Long
        Get
            Return mModMsgCount
        End Get
    End Property

    Public ReadOnly Property AFSMsgCount() As Long
        Get
            Return mAFSMsgCount
        End Get
    End Property

    ' Return true if the object is locked and the control thread is running
    Public ReadOnly Property ControlThreadStat() As Boolean
        Get
            Return mbControlFlag
        End Get
    End Property

    Public ReadOnly Property ProcModStat() As Boolean
        Get
            Return mProcModMsg
        End Get
    End Property

    Public ReadOnly Property ProcAFSStat() As Boolean
        Get
            Return mProcAFSMsg
        End Get
    End Property

    ' Nested class used to co operate with timer events
    Private Class StateObject
        ''' <summary>
        ''' This is passed to the timer as its state object. ControlTimer does not read its State
        ''' argument.
        ''' </summary>
        Public Value As Integer = 0
        Public TmrRef As Threading.Timer = Nothing
        Public TimerOn As Boolean = False
    End Class

End Class
