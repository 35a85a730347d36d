Option Explicit On

''' <summary>
''' Master of the I/O bus: creates the controllers of the units (0 to 3, and unit 8 which holds
''' newly found modules) and runs the communication thread that talks to their hardware modules.
''' The link is the serial port given to New; when the setting B310_BUS holds host:port, the same
''' frames go over a TCP stream to that endpoint instead.
''' Frame, both ways: unit, slot, command, length, data (length bytes), checksum (sum of all the
''' bytes before it, modulo 256). A reply repeats unit and slot, with the request's command, or
''' CMD_NAK when the unit holds no module in that slot. A unit that is not there does not answer.
''' </summary>
Public Class clsB310ControlBus
    Implements IDisposable

    ' Frame commands
    Private Const CMD_IDENT As Byte = &H1       ' → module ID byte + 16 info characters
    Private Const CMD_XFER As Byte = &H2        ' outputs → inputs
    Private Const CMD_CAL As Byte = &H3         ' opto pH calibration bytes → (none)
    Private Const CMD_REGS As Byte = &H4        ' → opto register bytes
    Private Const CMD_WREG As Byte = &H5        ' register, value low, value high → (none)
    Private Const CMD_ADDR As Byte = &H6        ' new unit, new slot → (none)
    Private Const CMD_TMFCID As Byte = &H7      ' → Brooks TMFC ID (5 bytes)
    Private Const CMD_BROOKS As Byte = &H8      ' set point (single, MSB first) → flow (single, MSB first)
    Private Const CMD_CFGWR As Byte = &H9       ' block, data → (none); to slot 0 of the unit
    Private Const CMD_CFGRD As Byte = &HA       ' block → data
    Private Const CMD_NAK As Byte = &HFF        ' reply: no module in that slot, or refused

    Private Const NEW_HW_UNIT As Integer = 8
    Private Const POLL_PERIOD As Integer = 250          ' ms between poll cycles
    Private Const RECONNECT_PERIOD As Integer = 1000    ' ms between tries to open the link
    Private Const PROBE_PERIOD As Integer = 2000        ' ms between probes of units that are not active
    Private Const LOST_CYCLES As Integer = 3            ' silent poll cycles before a unit is lost
    Private Const MAX_TRIES As Integer = 2              ' tries of one exchange

    Private ReadOnly maUnits() As Integer = {0, 1, 2, 3, NEW_HW_UNIT}

    Private moControllers(3) As clsB310Controller
    Private moNewHardware As clsB310Controller
    Private moSerialDevMgr As New clsRS232PortMgr

    Private miCommPort As Integer
    Private miBaudRate As Integer
    Private msEndPoint As String                ' host:port of a TCP link, "" for the serial port
    Private moSerial As IO.Ports.SerialPort
    Private moTcp As Net.Sockets.TcpClient
    Private moStream As IO.Stream
    Private moLinkLock As New Object
    Private mbLinkFailLogged As Boolean

    Private moCommThread As Threading.Thread
    Private moStopEvent As New Threading.ManualResetEvent(False)
    Private moFirstPass As New Threading.ManualResetEvent(False)
    Private miSilentCycles(NEW_HW_UNIT) As Integer
    Private moChangeReqs As New Collections.Generic.Queue(Of Integer())

    Private msStatus As String = "Inactive"
    Private mbMultiStation As Boolean
    Private mbScanFlag As Boolean
    Private mbExpandedTMFCScan As Boolean
    Private mbScanning As Boolean
    Private mbPauseComm As Boolean
    Private msTMFCType As String = ""

    ''' <summary>
    ''' Creates the controllers and starts the communication thread. It waits at most a few
    ''' seconds, and only while a link is open and the first scan runs, so that Status tells the
    ''' caller whether the bus runs; with no link it returns at once and the thread keeps trying.
    ''' </summary>
    Public Sub New(ByVal CommPort As Integer, ByVal BaudRate As Integer, ByVal SBCType As String)
        Me.New(CommPort, BaudRate, SBCType, Environment.GetEnvironmentVariable("B310_BUS"))
    End Sub

    Friend Sub New(ByVal CommPort As Integer, ByVal BaudRate As Integer, ByVal SBCType As String, ByVal EndPoint As String)
        Dim i As Integer
        miCommPort = CommPort
        miBaudRate = BaudRate
        msEndPoint = Trim(EndPoint & "")
        For i = 0 To 3
            moControllers(i) = New clsB310Controller(i, Me)
        Next
        moNewHardware = New clsB310Controller(NEW_HW_UNIT, Me)

        moCommThread = New Threading.Thread(AddressOf CommThread)
        moCommThread.IsBackground = True
        moCommThread.Name = "B310 control bus"
        moCommThread.Start()
        moFirstPass.WaitOne(3000)
    End Sub

    Public ReadOnly Property Controllers(ByVal Index As Integer) As clsB310Controller
        Get
            If Index < 0 Or Index > UBound(moControllers) Then Return Nothing
            Return moControllers(Index)
        End Get
    End Property

    ' The controller of unit 8, whose modules are newly found and not yet installed in a unit
    Public ReadOnly Property NewHardware As clsB310Controller
        Get
            Return moNewHardware
        End Get
    End Property

    Public ReadOnly Property SerialDevMgr As clsRS232PortMgr
        Get
            Return moSerialDevMgr
        End Get
    End Property

    ' "Active" while the link is open and has been scanned, else "Inactive"
    Public ReadOnly Property Status As String
        Get
            Return msStatus
        End Get
    End Property

    Public ReadOnly Property Version As String
        Get
            Return GetType(clsB310ControlBus).Assembly.GetName().Version.ToString()
        End Get
    End Property

    Public Property MultiStation As Boolean
        Get
            Return mbMultiStation
        End Get
        Set(ByVal value As Boolean)
            mbMultiStation = value
        End Set
    End Property

    ' "Brooks" TMFCs are read by their ID, set point and flow; any other type by the 4-byte value
    Public Property TMFCType As String
        Get
            Return msTMFCType
        End Get
        Set(ByVal value As String)
            msTMFCType = value & ""
        End Set
    End Property

    ' Set to scan all units again; cleared when the scan is done
    Public Property ScanFlag As Boolean
        Get
            Return mbScanFlag
        End Get
        Set(ByVal value As Boolean)
            mbScanFlag = value
        End Set
    End Property

    ' Set to scan with every TMFC slot tried three times; cleared when the scan is done
    Public Property ExpandedTMFCScanFlag As Boolean
        Get
            Return mbExpandedTMFCScan
        End Get
        Set(ByVal value As Boolean)
            mbExpandedTMFCScan = value
        End Set
    End Property

    ' True while a scan or a change of unit number is pending or running
    Public ReadOnly Property ReConfigBusy As Boolean
        Get
            SyncLock moChangeReqs
                Return mbScanning Or moChangeReqs.Count > 0 Or ((mbScanFlag Or mbExpandedTMFCScan) And moStream IsNot Nothing)
            End SyncLock
        End Get
    End Property

    ' While True the thread sends nothing
    Public Property PauseBusCommThread As Boolean
        Get
            Return mbPauseComm
        End Get
        Set(ByVal value As Boolean)
            mbPauseComm = value
        End Set
    End Property

    ''' <summary>
    ''' Moves the module of slot ModuleIndex from one unit to the other (8 → 0 installs a new
    ''' module, 0 → 8 removes one). A TMFC comes new as slot 10 of unit 8 whatever slot it is
    ''' given in unit 0. The move is done by the thread; ReConfigBusy is True until then.
    ''' </summary>
    Public Sub ChangeUnitNumber(ByVal FromUnit As Integer, ByVal ToUnit As Integer, ByVal ModuleIndex As Integer)
        If UnitCtrl(FromUnit) Is Nothing Or UnitCtrl(ToUnit) Is Nothing Then Exit Sub
        If ModuleIndex < 0 Or ModuleIndex > 13 Or ModuleIndex = 9 Then Exit Sub
        If moStream Is Nothing Then
            LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, "Control bus: no link, unit of module " & ModuleIndex & " not changed")
            Exit Sub
        End If
        SyncLock moChangeReqs
            moChangeReqs.Enqueue(New Integer() {FromUnit, ToUnit, ModuleIndex})
        End SyncLock
    End Sub

    ' Write a configuration block to the NV memory of a unit
    Friend Function WriteConfig(ByVal ControlNum As Integer, ByVal BlockNum As Integer, ByVal Data() As Byte) As Boolean
        Dim abData() As Byte
        Dim bNak As Boolean
        Try
            If Data Is Nothing Then Data = New Byte() {}
            If Data.Length > 254 Then Return False
            ReDim abData(Data.Length)
            abData(0) = CByte(BlockNum)
            Array.Copy(Data, 0, abData, 1, Data.Length)
            Return Transact(Nothing, ControlNum, 0, CMD_CFGWR, abData, bNak) IsNot Nothing
        Catch ex As Exception
            LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, ex.ToString & " " & ex.StackTrace)
            Return False
        End Try
    End Function

    ' Read a configuration block from the NV memory of a unit; Nothing if it can't be had
    Friend Function ReadConfig(ByVal ControlNum As Integer, ByVal BlockNum As Integer) As Byte()
        Dim bNak As Boolean
        Try
            Return Transact(Nothing, ControlNum, 0, CMD_CFGRD, New Byte() {CByte(BlockNum)}, bNak)
        Catch ex As Exception
            LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, ex.ToString & " " & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ' The thread is stopped before the controllers, whose modules can't be fed once disposed
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim i As Integer
        moStopEvent.Set()
        If moCommThread IsNot Nothing Then
            moCommThread.Join(5000)
            moCommThread = Nothing
        End If
        CloseLink()
        For i = 0 To 3
            If moControllers(i) IsNot Nothing Then moControllers(i).Dispose()
            moControllers(i) = Nothing
        Next
        If moNewHardware IsNot Nothing Then moNewHardware.Dispose()
        moNewHardware = Nothing
    End Sub

#Region " Communication thread "

    Private Sub CommThread()
        Dim dNextProbe As Date = Date.MinValue
        Do Until moStopEvent.WaitOne(0)
            Try
                If mbPauseComm Then
                    moStopEvent.WaitOne(100)
                    Continue Do
                End If
                If moStream Is Nothing Then
                    If Not OpenLink() Then
                        moFirstPass.Set()
                        moStopEvent.WaitOne(RECONNECT_PERIOD)
                        Continue Do
                    End If
                    ' A new link: every unit is scanned before the bus counts as running
                    mbScanFlag = True
                    dNextProbe = Now.AddMilliseconds(PROBE_PERIOD)
                End If

                DoUnitChanges()
                If mbScanFlag Or mbExpandedTMFCScan Then ScanBus()
                PollUnits()
                If msStatus <> "Active" Then
                    msStatus = "Active"
                    moFirstPass.Set()
                End If
                If Now >= dNextProbe Then
                    ProbeUnits()
                    dNextProbe = Now.AddMilliseconds(PROBE_PERIOD)
                End If
                moStopEvent.WaitOne(POLL_PERIOD)

            Catch ex As IO.IOException
                ' The link is gone: every unit is lost until it is open again
                LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, "Control bus link lost: " & ex.Message)
                CloseLink()
                For Each iUnit As Integer In maUnits
                    LoseUnit(iUnit)
                Next
            Catch ex As Exception
                LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, ex.ToString & " " & ex.StackTrace)
                moStopEvent.WaitOne(POLL_PERIOD)
            End Try
        Loop
        mbScanning = False
    End Sub

    ' Unit number changes asked for by ChangeUnitNumber
    Private Sub DoUnitChanges()
        Dim aiReq() As Integer
        Dim bNak As Boolean
        Do
            SyncLock moChangeReqs
                If moChangeReqs.Count = 0 Then Exit Do
                aiReq = moChangeReqs.Peek()
            End SyncLock
            Dim oFrom As clsB310Controller = UnitCtrl(aiReq(0))
            Dim iSlot As Integer = aiReq(2)
            If aiReq(0) = NEW_HW_UNIT And iSlot >= 10 And Not oFrom.HdwModules(iSlot).Active Then
                For i As Integer = 10 To 13
                    If oFrom.HdwModules(i).Active Then
                        iSlot = i
                        Exit For
                    End If
                Next
            End If
            If Transact(Nothing, aiReq(0), iSlot, CMD_ADDR, New Byte() {CByte(aiReq(1)), CByte(aiReq(2))}, bNak) IsNot Nothing Then
                oFrom.HdwModules(iSlot).SetActive(False)
                LogMsg(clsQUAVOVEXEventLogger.LogType.INFO, "Control bus: module " & iSlot & " of unit " & aiReq(0) & " is now module " & aiReq(2) & " of unit " & aiReq(1))
            Else
                LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, "Control bus: module " & iSlot & " of unit " & aiReq(0) & " did not take unit " & aiReq(1))
            End If
            SyncLock moChangeReqs
                moChangeReqs.Dequeue()
            End SyncLock
        Loop
    End Sub

    ' Identify the module of every slot of every unit
    Private Sub ScanBus()
        Dim bExpanded As Boolean
        SyncLock moChangeReqs
            mbScanning = True
        End SyncLock
        Try
            bExpanded = mbExpandedTMFCScan
            mbScanFlag = False
            mbExpandedTMFCScan = False
            For Each iUnit As Integer In maUnits
                ScanUnit(iUnit, bExpanded)
            Next
        Finally
            mbScanning = False
        End Try
    End Sub

    ' Returns True if the unit holds an answering module. Slot 0 goes first: a unit that does not
    ' answer there is not on the bus.
    Private Function ScanUnit(ByVal iUnit As Integer, ByVal bExpanded As Boolean) As Boolean
        Dim oCtrl As clsB310Controller = UnitCtrl(iUnit)
        Dim oMod As clsB310HdwModule
        Dim abInfo() As Byte
        Dim abText(15) As Byte
        Dim bNak As Boolean
        Dim bFound As Boolean = False
        Dim iSlot As Integer
        For iSlot = 0 To 13
            If iSlot = 9 Then Continue For
            oMod = oCtrl.HdwModules(iSlot)
            abInfo = Transact(Nothing, iUnit, iSlot, CMD_IDENT, Nothing, bNak, If(bExpanded And iSlot >= 10, 3, MAX_TRIES))
            If abInfo Is Nothing And Not bNak And iSlot = 0 Then
                LoseUnit(iUnit)
                Return False
            End If
            If abInfo IsNot Nothing AndAlso abInfo.Length >= 17 AndAlso abInfo(0) = oMod.ModID Then
                Array.Copy(abInfo, 1, abText, 0, 16)
                oMod.SetInfo(abText)
                If msTMFCType = "Brooks" And oMod.ModType = 10 Then oMod.SetTMFCID(Nothing)
                oMod.SetActive(True)
                bFound = True
            Else
                If abInfo IsNot Nothing Then
                    LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, "Control bus: unit " & iUnit & " slot " & iSlot & " holds module ID " & abInfo(0) & ", not " & oMod.ModID)
                End If
                oMod.SetActive(False)
            End If
        Next
        If Not bFound Then
            LoseUnit(iUnit)
        ElseIf iUnit < 4 Then
            miSilentCycles(iUnit) = 0
            oCtrl.SetActive(True)
        End If
        Return bFound
    End Function

    ' Units 0 to 3 that are not active are asked at slot 0 and scanned when they answer, and
    ' unit 8 with them for new modules that came back too
    Private Sub ProbeUnits()
        Dim bNak As Boolean
        For iUnit As Integer = 0 To 3
            If Not moControllers(iUnit).Active Then
                If Transact(Nothing, iUnit, 0, CMD_IDENT, Nothing, bNak, 1) IsNot Nothing Then
                    LogMsg(clsQUAVOVEXEventLogger.LogType.INFO, "Control bus: unit " & iUnit & " answers")
                    ScanUnit(iUnit, False)
                    ScanUnit(NEW_HW_UNIT, False)
                End If
            End If
        Next
    End Sub

    ' One exchange with every active module; a unit silent for LOST_CYCLES cycles is lost
    Private Sub PollUnits()
        Dim oCtrl As clsB310Controller
        Dim oMod As clsB310HdwModule
        Dim bTried, bAnswered As Boolean
        For Each iUnit As Integer In maUnits
            oCtrl = UnitCtrl(iUnit)
            bTried = False
            bAnswered = False
            For iSlot As Integer = 0 To 13
                oMod = oCtrl.HdwModules(iSlot)
                If oMod Is Nothing OrElse Not oMod.Active Then Continue For
                bTried = True
                ' Once the unit is silent, its other modules wait for the next cycle
                If Not PollModule(iUnit, iSlot, oMod) Then Exit For
                bAnswered = True
            Next
            If bTried Then
                If bAnswered Then
                    miSilentCycles(iUnit) = 0
                Else
                    miSilentCycles(iUnit) += 1
                    If miSilentCycles(iUnit) >= LOST_CYCLES Then
                        LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, "Control bus: unit " & iUnit & " lost")
                        LoseUnit(iUnit)
                    End If
                End If
            End If
        Next
    End Sub

    ' Returns False if the unit did not answer
    Private Function PollModule(ByVal iUnit As Integer, ByVal iSlot As Integer, ByVal oMod As clsB310HdwModule) As Boolean
        Dim abRply() As Byte
        Dim abOut() As Byte
        Dim bNak As Boolean

        ' Opto modules: queued register writes, calibration, then the registers
        If oMod.ModType = 8 Or oMod.ModType = 9 Then
            Dim aiReq() As Integer = oMod.GetWriteRegRequest()
            Do While aiReq IsNot Nothing
                abOut = New Byte() {CByte(aiReq(0) And 255), CByte(aiReq(1) And 255), CByte((aiReq(1) \ 256) And 255)}
                If Transact(oMod, iUnit, iSlot, CMD_WREG, abOut, bNak) Is Nothing Then
                    oMod.WriteOptopHRegister(aiReq(0), aiReq(1))
                    Return Failed(oMod, bNak)
                End If
                aiReq = oMod.GetWriteRegRequest()
            Loop
            If oMod.SendCal Then
                If Transact(oMod, iUnit, iSlot, CMD_CAL, CopyOf(oMod.Outputs), bNak) Is Nothing Then Return Failed(oMod, bNak)
                oMod.SendCal = False
            End If
            abRply = Transact(oMod, iUnit, iSlot, CMD_REGS, Nothing, bNak)
            If abRply Is Nothing Then Return Failed(oMod, bNak)
            oMod.SetRegisters(Fresh(abRply, If(oMod.ModType = 8, 43, 45)))
        End If

        If oMod.ModType = 10 And msTMFCType = "Brooks" Then
            If oMod.TMFCID Is Nothing Then
                abRply = Transact(oMod, iUnit, iSlot, CMD_TMFCID, Nothing, bNak)
                If abRply Is Nothing Then Return Failed(oMod, bNak)
                oMod.SetTMFCID(abRply)
            End If
            abRply = Transact(oMod, iUnit, iSlot, CMD_BROOKS, SngToBytes(oMod.BrooksTMFCSP), bNak)
            If abRply Is Nothing Then Return Failed(oMod, bNak)
            If abRply.Length >= 4 Then oMod.SetBrooksTMFCPV(BytesToSng(abRply))
        Else
            If oMod.HasOutputs Then abOut = CopyOf(oMod.Outputs) Else abOut = Nothing
            abRply = Transact(oMod, iUnit, iSlot, CMD_XFER, abOut, bNak)
            If abRply Is Nothing Then Return Failed(oMod, bNak)
            ' A new array each time: the module keeps it, and its pH filter writes into it
            If oMod.HasInputs Then oMod.SetInputs(Fresh(abRply, oMod.Inputs.Length))
        End If
        Return True
    End Function

    ' A module the unit says it doesn't hold is no longer active; the unit did answer
    Private Function Failed(ByVal oMod As clsB310HdwModule, ByVal bNak As Boolean) As Boolean
        If bNak Then oMod.SetActive(False)
        Return bNak
    End Function

    Private Sub LoseUnit(ByVal iUnit As Integer)
        Dim oCtrl As clsB310Controller = UnitCtrl(iUnit)
        Dim oMod As clsB310HdwModule
        miSilentCycles(iUnit) = 0
        For iSlot As Integer = 0 To 13
            oMod = oCtrl.HdwModules(iSlot)
            If oMod IsNot Nothing AndAlso oMod.Active Then oMod.SetActive(False)
        Next
        If iUnit < 4 Then oCtrl.SetActive(False)
    End Sub

    Private Function UnitCtrl(ByVal iUnit As Integer) As clsB310Controller
        If iUnit = NEW_HW_UNIT Then Return moNewHardware
        Return Controllers(iUnit)
    End Function

#End Region

#Region " Link and frames "

    Private Function OpenLink() As Boolean
        Try
            If msEndPoint <> "" Then
                Dim iColon As Integer = InStrRev(msEndPoint, ":")
                Dim oTcp As New Net.Sockets.TcpClient
                oTcp.Connect(Left(msEndPoint, iColon - 1), CInt(Mid(msEndPoint, iColon + 1)))
                oTcp.NoDelay = True
                moTcp = oTcp
                moStream = oTcp.GetStream()
            Else
                Dim oPort As New IO.Ports.SerialPort("COM" & miCommPort, miBaudRate, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
                oPort.Open()
                moSerial = oPort
                moStream = oPort.BaseStream
            End If
            mbLinkFailLogged = False
            LogMsg(clsQUAVOVEXEventLogger.LogType.INFO, "Control bus link open: " & If(msEndPoint <> "", msEndPoint, "COM" & miCommPort))
            Return True
        Catch ex As Exception
            If Not mbLinkFailLogged Then
                LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, "Control bus link can't be opened, still trying: " & ex.Message)
                mbLinkFailLogged = True
            End If
            Return False
        End Try
    End Function

    Private Sub CloseLink()
        SyncLock moLinkLock
            msStatus = "Inactive"
            SyncLock moChangeReqs
                moChangeReqs.Clear()
            End SyncLock
            Try
                If moTcp IsNot Nothing Then moTcp.Close()
                If moSerial IsNot Nothing Then moSerial.Close()
            Catch ex As Exception
                LogMsg(clsQUAVOVEXEventLogger.LogType.ERR, ex.ToString & " " & ex.StackTrace)
            End Try
            moTcp = Nothing
            moSerial = Nothing
            moStream = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' One request and its reply, tried up to Tries times; counts good replies, retries and
    ''' errors on the module when one is given. Returns the reply data, or Nothing with bNak True
    ''' when the unit holds no such module, or with bNak False when the unit did not answer.
    ''' </summary>
    Private Function Transact(ByVal oMod As clsB310HdwModule, ByVal iUnit As Integer, ByVal iSlot As Integer, ByVal bCmd As Byte, _
                              ByVal abData() As Byte, ByRef bNak As Boolean, Optional ByVal Tries As Integer = MAX_TRIES) As Byte()
        Dim abRply() As Byte
        For i As Integer = 1 To Tries
            If i > 1 And oMod IsNot Nothing Then oMod.SetRetries(oMod.RetryCount + 1)
            abRply = SendFrame(iUnit, iSlot, bCmd, abData, bNak)
            If abRply IsNot Nothing Then
                If oMod IsNot Nothing Then oMod.SetGood(oMod.GoodCount + 1)
                Return abRply
            End If
            If bNak Then Exit For
        Next
        If oMod IsNot Nothing Then oMod.SetErrors(oMod.ErrorCount + 1)
        Return Nothing
    End Function

    Private Function SendFrame(ByVal iUnit As Integer, ByVal iSlot As Integer, ByVal bCmd As Byte, ByVal abData() As Byte, ByRef bNak As Boolean) As Byte()
        Dim abFrame() As Byte
        Dim abHead(3) As Byte
        Dim abRest() As Byte
        Dim iLen, i, iSum As Integer
        Dim dDeadline As Date

        bNak = False
        If abData Is Nothing Then abData = New Byte() {}
        iLen = abData.Length
        ReDim abFrame(iLen + 4)
        abFrame(0) = CByte(iUnit)
        abFrame(1) = CByte(iSlot)
        abFrame(2) = bCmd
        abFrame(3) = CByte(iLen)
        Array.Copy(abData, 0, abFrame, 4, iLen)
        abFrame(iLen + 4) = CheckSum(abFrame, iLen + 4)

        SyncLock moLinkLock
            If moStream Is Nothing Then Throw New IO.IOException("Control bus link not open")
            Try
                DiscardInput()
                moStream.Write(abFrame, 0, abFrame.Length)
                ' 50 ms for the module to answer plus the time the bytes take on the wire (10 bits each)
                dDeadline = Now.AddMilliseconds(50 + (abFrame.Length + 4) * 10000.0 / Math.Max(miBaudRate, 1200))
                If Not ReadBytes(abHead, 4, dDeadline) Then Return Nothing
                dDeadline = Now.AddMilliseconds(50 + (abHead(3) + 1) * 10000.0 / Math.Max(miBaudRate, 1200))
                ReDim abRest(abHead(3))
                If Not ReadBytes(abRest, abHead(3) + 1, dDeadline) Then Return Nothing
            Catch ex As Exception When Not TypeOf ex Is IO.IOException
                Throw New IO.IOException(ex.Message, ex)
            End Try
        End SyncLock

        iSum = CheckSum(abHead, 4)
        For i = 0 To abHead(3) - 1
            iSum = (iSum + abRest(i)) And 255
        Next
        If iSum <> abRest(abHead(3)) Or abHead(0) <> iUnit Or abHead(1) <> iSlot Then Return Nothing
        If abHead(2) = CMD_NAK Then
            bNak = True
            Return Nothing
        End If
        If abHead(2) <> bCmd Then Return Nothing
        ReDim abData(abHead(3) - 1)
        Array.Copy(abRest, abData, abData.Length)
        Return abData
    End Function

    ' Reads Count bytes before the deadline; False if they don't come. A closed link throws.
    Private Function ReadBytes(ByVal abBuf() As Byte, ByVal Count As Integer, ByVal dDeadline As Date) As Boolean
        Dim iGot As Integer = 0
        Dim iWait As Integer
        Do While iGot < Count
            iWait = CInt((dDeadline - Now).TotalMilliseconds)
            If iWait <= 0 Then Return False
            If moTcp IsNot Nothing Then
                If Not moTcp.Client.Poll(iWait * 1000, Net.Sockets.SelectMode.SelectRead) Then Return False
                If moTcp.Client.Available = 0 Then Throw New IO.IOException("Control bus link closed by the far end")
                iGot += moStream.Read(abBuf, iGot, Math.Min(Count - iGot, moTcp.Client.Available))
            ElseIf moSerial.BytesToRead > 0 Then
                iGot += moSerial.Read(abBuf, iGot, Math.Min(Count - iGot, moSerial.BytesToRead))
            Else
                Threading.Thread.Sleep(2)
            End If
        Loop
        Return True
    End Function

    ' Late replies of an earlier request are dropped before a new request goes out
    Private Sub DiscardInput()
        If moTcp IsNot Nothing Then
            Dim abJunk(255) As Byte
            Do While moTcp.Client.Available > 0
                moStream.Read(abJunk, 0, Math.Min(abJunk.Length, moTcp.Client.Available))
            Loop
        ElseIf moSerial IsNot Nothing Then
            moSerial.DiscardInBuffer()
        End If
    End Sub

    Private Shared Function CheckSum(ByVal abBuf() As Byte, ByVal Count As Integer) As Integer
        Dim iSum As Integer = 0
        For i As Integer = 0 To Count - 1
            iSum = (iSum + abBuf(i)) And 255
        Next
        Return iSum
    End Function

    Private Shared Function CopyOf(ByVal abSrc() As Byte) As Byte()
        Return CType(abSrc.Clone(), Byte())
    End Function

    ' A new array of at least Size bytes holding the reply
    Private Shared Function Fresh(ByVal abRply() As Byte, ByVal Size As Integer) As Byte()
        Dim abNew(Math.Max(Size, abRply.Length) - 1) As Byte
        Array.Copy(abRply, abNew, abRply.Length)
        Return abNew
    End Function

    ' A single as 4 bytes, most significant first, and back
    Private Shared Function SngToBytes(ByVal Value As Single) As Byte()
        Dim abVal() As Byte = BitConverter.GetBytes(Value)
        If BitConverter.IsLittleEndian Then Array.Reverse(abVal)
        Return abVal
    End Function

    Private Shared Function BytesToSng(ByVal abVal() As Byte) As Single
        Dim abCopy(3) As Byte
        Array.Copy(abVal, abCopy, 4)
        If BitConverter.IsLittleEndian Then Array.Reverse(abCopy)
        Return BitConverter.ToSingle(abCopy, 0)
    End Function

    Private Shared Sub LogMsg(ByVal eType As clsQUAVOVEXEventLogger.LogType, ByVal sMsg As String)
        If ActivityLog.Logger IsNot Nothing Then
            ActivityLog.Logger.LogEvent(eType, clsQUAVOVEXEventLogger.LogTargets.FILE, sMsg)
        End If
    End Sub

#End Region

End Class
