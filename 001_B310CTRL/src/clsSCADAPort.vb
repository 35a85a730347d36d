Option Explicit On

''' <summary>
''' The SCADA port shared by the controllers (one instance in ScadaPort.mSCADAPort, made by the
''' first controller). With SCADAMode "Modbus" it serves Modbus RTU frames on the serial line
''' COM&lt;SCADACommPort&gt; (SCADAConnection "Serial") or on TCP port SCADATCPPort ("Socket").
''' A listener thread hands each request to the controller that holds its slave address and
''' writes the reply back. Setting SCADAMode, SCADAConnection, SCADACommPort, SCADATCPPort or
''' SoftRTS (re)opens the port with the settings as they then are; the operator program
''' re-sets SCADACommPort while SCADA_Active is False, which retries a port that failed to open.
''' </summary>
Public Class clsSCADAPort

    Private Const SCADA_TIMEOUT As Integer = 60     ' s: a client talked within this time
    Private Const FRAME_GAP As Integer = 20         ' ms of silence that ends a frame
    Private Const SERIAL_BAUD As Integer = 19200    ' 8 data bits, even parity, 1 stop bit

    Private msSCADAMode As String = ""
    Private msConnection As String = ""
    Private miCommPort As Integer
    Private miTCPPort As Integer = 1024
    Private mbSoftRTS As Boolean
    Private msThreadPriority As String = "Above Normal"
    Private miNumControllers As Integer
    Private moAddrCtrl(247) As clsB310Controller    ' controller by Modbus slave address
    Private mdLastMsg As Date = Date.MinValue

    Private moLock As New Object
    Private moThread As Threading.Thread
    Private mbRun As Boolean
    Private moSerial As IO.Ports.SerialPort
    Private moListener As Net.Sockets.TcpListener
    Private moClient As Net.Sockets.Socket

    Public Property SCADAMode As String
        Get
            Return msSCADAMode
        End Get
        Set(ByVal value As String)
            msSCADAMode = value
            Restart()
        End Set
    End Property

    Public Property SCADAConnection As String
        Get
            Return msConnection
        End Get
        Set(ByVal value As String)
            msConnection = value
            Restart()
        End Set
    End Property

    Public Property SCADACommPort As Integer
        Get
            Return miCommPort
        End Get
        Set(ByVal value As Integer)
            miCommPort = value
            Restart()
        End Set
    End Property

    Public Property SCADATCPPort As Integer
        Get
            Return miTCPPort
        End Get
        Set(ByVal value As Integer)
            miTCPPort = value
            Restart()
        End Set
    End Property

    ' With SoftRTS the port raises RTS only while it sends a reply (two-wire line direction).
    Public Property SoftRTS As Boolean
        Get
            Return mbSoftRTS
        End Get
        Set(ByVal value As Boolean)
            mbSoftRTS = value
            Restart()
        End Set
    End Property

    ' Priority of the listener thread by name, e.g. "Above Normal"
    Public Property ThreadPriority As String
        Get
            Return msThreadPriority
        End Get
        Set(ByVal value As String)
            msThreadPriority = value
            SetPriority()
        End Set
    End Property

    ' True while a client has sent a frame within the last SCADA_TIMEOUT seconds
    Public ReadOnly Property SCADA_Active As Boolean
        Get
            Return (Now - mdLastMsg).TotalSeconds < SCADA_TIMEOUT
        End Get
    End Property

    Public Sub AddController()
        SyncLock moLock
            miNumControllers += 1
        End SyncLock
    End Sub

    Public Sub RmvController()
        SyncLock moLock
            miNumControllers -= 1
            ' After the last controller the port closes and the shared reference is cleared, so a
            ' controller created afterwards builds a new port.
            If miNumControllers <= 0 Then
                ClosePort()
                If ScadaPort.mSCADAPort Is Me Then ScadaPort.mSCADAPort = Nothing
            End If
        End SyncLock
    End Sub

    ' Modbus slave addresses run from 0 to 247 and two controllers can't share one. A
    ' controller that takes a new address gives up its old one.
    Public Function SetModAddress(ByVal Ctrl As clsB310Controller, ByVal Addr As Integer) As Boolean
        Dim i As Integer
        If Ctrl Is Nothing Or Addr < 0 Or Addr > UBound(moAddrCtrl) Then Return False
        SyncLock moAddrCtrl
            If moAddrCtrl(Addr) IsNot Nothing AndAlso moAddrCtrl(Addr) IsNot Ctrl Then Return False
            For i = 0 To UBound(moAddrCtrl)
                If moAddrCtrl(i) Is Ctrl Then moAddrCtrl(i) = Nothing
            Next
            moAddrCtrl(Addr) = Ctrl
        End SyncLock
        Return True
    End Function

    Private Sub Restart()
        SyncLock moLock
            ClosePort()
            OpenPort()
        End SyncLock
    End Sub

    Private Sub OpenPort()
        ' Only Modbus is served; another mode or connection leaves the port closed.
        If msSCADAMode <> "Modbus" Then Return
        Try
            Select Case msConnection
                Case "Serial"
                    moSerial = New IO.Ports.SerialPort("COM" & miCommPort, SERIAL_BAUD, IO.Ports.Parity.Even, 8, IO.Ports.StopBits.One)
                    moSerial.Open()
                Case "Socket"
                    moListener = New Net.Sockets.TcpListener(Net.IPAddress.Any, miTCPPort)
                    moListener.Server.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, True)
                    moListener.Start()
                Case Else
                    Return
            End Select
            mbRun = True
            moThread = New Threading.Thread(AddressOf ListenThread)
            moThread.IsBackground = True
            moThread.Name = "SCADA port"
            SetPriority()
            moThread.Start()
        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, "SCADA port " & msConnection & " (COM" & miCommPort & ", TCP " & miTCPPort & ") not opened: " & ex.Message)
            End If
            ClosePort()
        End Try
    End Sub

    Private Sub ClosePort()
        mbRun = False
        Try
            If moListener IsNot Nothing Then moListener.Stop()
            If moClient IsNot Nothing Then moClient.Close()
            If moSerial IsNot Nothing Then moSerial.Close()
            If moThread IsNot Nothing Then moThread.Join(2000)
        Catch ex As Exception
            If ActivityLog.Logger IsNot Nothing Then
                ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
            End If
        End Try
        moListener = Nothing
        moClient = Nothing
        moSerial = Nothing
        moThread = Nothing
    End Sub

    Private Sub SetPriority()
        Try
            If moThread IsNot Nothing Then
                moThread.Priority = CType([Enum].Parse(GetType(Threading.ThreadPriority), Replace(msThreadPriority, " ", ""), True), Threading.ThreadPriority)
            End If
        Catch ex As Exception
            ' An unknown name keeps the thread's priority.
        End Try
    End Sub

    ' Serves the serial line, or one socket client after another, until the port closes.
    Private Sub ListenThread()
        Dim oClient As Net.Sockets.Socket
        Do While mbRun
            Try
                If moSerial IsNot Nothing Then
                    ServeLink(moSerial, Nothing)
                ElseIf moListener.Pending() Then
                    oClient = moListener.AcceptSocket()
                    moClient = oClient
                    ServeLink(Nothing, oClient)
                    oClient.Close()
                Else
                    Threading.Thread.Sleep(FRAME_GAP)
                End If
            Catch ex As Exception
                If mbRun And ActivityLog.Logger IsNot Nothing Then
                    ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, (ex.ToString & " " & ex.StackTrace))
                End If
                Threading.Thread.Sleep(FRAME_GAP)
            End Try
        Loop
    End Sub

    Private Sub ServeLink(ByVal oSerial As IO.Ports.SerialPort, ByVal oSock As Net.Sockets.Socket)
        Dim Req(), Rply() As Byte
        Do While mbRun
            Req = ReadFrame(oSerial, oSock)
            If Req Is Nothing Then Exit Do
            Rply = Dispatch(Req)
            If Rply Is Nothing Then Continue Do
            If oSock IsNot Nothing Then
                oSock.Send(Rply)
            Else
                If mbSoftRTS Then oSerial.RtsEnable = True
                oSerial.Write(Rply, 0, Rply.Length)
                If mbSoftRTS Then
                    Do While oSerial.BytesToWrite > 0
                        Threading.Thread.Sleep(1)
                    Loop
                    oSerial.RtsEnable = False
                End If
            End If
        Loop
    End Sub

    ' One frame is the bytes that follow each other with less than FRAME_GAP ms between them.
    ' Returns Nothing when the client closes the connection or the port closes.
    Private Function ReadFrame(ByVal oSerial As IO.Ports.SerialPort, ByVal oSock As Net.Sockets.Socket) As Byte()
        Dim Frame As New IO.MemoryStream
        Dim Buff(255) As Byte
        Dim iCount As Integer
        Do While mbRun
            If oSock IsNot Nothing Then
                iCount = 0
                If oSock.Poll(FRAME_GAP * 1000, Net.Sockets.SelectMode.SelectRead) Then
                    iCount = oSock.Receive(Buff)
                    If iCount = 0 Then Return Nothing
                End If
            Else
                If oSerial.BytesToRead = 0 Then Threading.Thread.Sleep(FRAME_GAP)
                iCount = Math.Min(oSerial.BytesToRead, Buff.Length)
                If iCount > 0 Then iCount = oSerial.Read(Buff, 0, iCount)
            End If
            If iCount > 0 Then
                Frame.Write(Buff, 0, iCount)
            ElseIf Frame.Length > 0 Then
                Return Frame.ToArray
            End If
        Loop
        Return Nothing
    End Function

    ' The controller that holds the frame's slave address answers; other frames get no reply.
    Private Function Dispatch(ByVal Req() As Byte) As Byte()
        Dim oCtrl As clsB310Controller = Nothing
        mdLastMsg = Now
        SyncLock moAddrCtrl
            If Req(0) <= UBound(moAddrCtrl) Then oCtrl = moAddrCtrl(Req(0))
        End SyncLock
        If oCtrl Is Nothing Then Return Nothing
        Return oCtrl.ProcessModMsg(Req)
    End Function

End Class

Public Module ScadaPort
    Public mSCADAPort As clsSCADAPort = Nothing
End Module
