' The SCADA port is shared by every controller in the process, so these tests run alone.
<CollectionDefinition("SCADA port", DisableParallelization:=True)>
Public Class ScadaCollection
End Class

<Collection("SCADA port")>
Public Class ScadaTests

    ' A request frame with its CRC appended
    Private Shared Function Req(ParamArray Data() As Byte) As Byte()
        ' A VB array bound is the upper index, so this allocates Data.Length + 2 bytes: the data
        ' plus two CRC bytes.
        Dim Frame(Data.Length + 1) As Byte
        Dim Crc As Integer = clsB310ModbusSlv.CRC16(Data, Data.Length)
        Data.CopyTo(Frame, 0)
        ' The CRC is appended low byte first, then high byte, which is the byte order Modbus RTU
        ' uses.
        Frame(Data.Length) = CByte(Crc And &HFF)
        Frame(Data.Length + 1) = CByte(Crc >> 8)
        Return Frame
    End Function

    ''' <summary>
    ''' Waits up to 1 s (Poll takes microseconds) for a reply and returns Nothing if none comes. The
    ''' 50 ms pause lets the rest of the reply arrive before Available is read.
    ''' </summary>
    Private Shared Function Ask(ByVal Sock As Net.Sockets.Socket, ByVal Frame() As Byte) As Byte()
        Sock.Send(Frame)
        If Not Sock.Poll(1000000, Net.Sockets.SelectMode.SelectRead) Then Return Nothing
        Threading.Thread.Sleep(50)
        Dim Buff(Sock.Available - 1) As Byte
        Sock.Receive(Buff)
        Return Buff
    End Function

    <Fact>
    Public Sub ClientReadsAndSetsLoopOverSocket()
        Dim oBus As New clsB310ControlBus(1, 38400, "")
        Try
            Dim oLoop As clsB310Loop = oBus.Controllers(0).Loops(2)
            oLoop.SPLowLimit = 10 : oLoop.SPHighLimit = 50 : oLoop.DecimalPlaces = 1
            oLoop.SetPoint = 37.5F : oLoop.ControlMode = clsB310Loop.ContMode.CM_AUTO : oLoop.Active = True
            ' After this pass the process value is 37.5. Changing the setpoint to 40 afterwards
            ' gives the two registers different values to check.
            oLoop.RunControl()      ' with no input the loop reads its setpoint as process value
            oLoop.SetPoint = 40.0F
            oBus.Controllers(0).ModbusAddress = 5
            oBus.Controllers(1).ModbusAddress = 6
            ' A listener on port 0 borrows a free port number. It is stopped before the SCADA port
            ' is told to use that number.
            Dim oFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            oFree.Start()
            Dim oPort As clsSCADAPort = oBus.Controllers(0).SCADAPortObj
            oPort.SCADAMode = "Modbus"
            oPort.SCADATCPPort = CType(oFree.LocalEndpoint, Net.IPEndPoint).Port
            oFree.Stop()
            oPort.SCADAConnection = "Socket"
            Assert.False(oPort.SCADA_Active)

            Using oSock As New Net.Sockets.Socket(Net.Sockets.AddressFamily.InterNetwork, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
                oSock.Connect(Net.IPAddress.Loopback, oPort.SCADATCPPort)
                ' Loop 2: registers 8 (process value) and 9 (setpoint), one decimal place
                Assert.Equal(Req(5, 3, 4, 1, 119, 1, 144), Ask(oSock, Req(5, 3, 0, 8, 0, 2)))
                ' Setpoint 60.0 is held to the high limit 50
                Assert.Equal(Req(5, 6, 0, 9, 2, 88), Ask(oSock, Req(5, 6, 0, 9, 2, 88)))
                Assert.Equal(50.0F, oLoop.SetPoint)
                ' Register 128 does not exist, so the reply is exception code 2 on function 3 with
                ' its high bit set.
                Assert.Equal(Req(5, &H83, 2), Ask(oSock, Req(5, 3, 0, 128, 0, 1)))
                ' No controller holds address 7, so Ask times out and returns Nothing.
                Assert.Null(Ask(oSock, Req(7, 3, 0, 8, 0, 1)))
                Assert.True(oPort.SCADA_Active)

                ' Disposing the first controller leaves the port serving the others
                oBus.Controllers(0).Dispose()
                Assert.Same(oPort, oBus.Controllers(1).SCADAPortObj)
                ' Controller 1, at address 6, still answers on the same port. Its loop 2 setpoint
                ' reads 0.
                Assert.Equal(Req(6, 3, 2, 0, 0), Ask(oSock, Req(6, 3, 0, 9, 0, 1)))
            End Using
        Finally
            oBus.Dispose()
        End Try
        ' Once the bus is disposed, the shared port field must be cleared.
        Assert.Null(ScadaPort.mSCADAPort)
    End Sub

    <Fact>
    Public Sub CorruptShortOrUnknownFramesAreRefused()
        Dim oBus As New clsB310ControlBus(1, 38400, "")
        Try
            Dim oCtrl As clsB310Controller = oBus.Controllers(0)
            oCtrl.ModbusAddress = 1
            ' A complete read of one register with a matching CRC gets an answer.
            Assert.NotNull(oCtrl.ProcessModMsg(New Byte() {1, 3, 0, 0, 0, 1, &H84, &HA}))
            ' The same frame with its last CRC byte changed gets no answer at all, not an
            ' exception reply.
            Assert.Null(oCtrl.ProcessModMsg(New Byte() {1, 3, 0, 0, 0, 1, &H84, &HB}))
            Assert.Null(oCtrl.ProcessModMsg(New Byte() {1, 3, 0}))
            ' A read request missing its last count byte gets exception code 3.
            Assert.Equal(Req(1, &H83, 3), oCtrl.ProcessModMsg(Req(1, 3, 0, 0, 0)))
            ' Function 5 is not served, so the reply is exception code 1.
            Assert.Equal(Req(1, &H85, 1), oCtrl.ProcessModMsg(Req(1, 5, 0, 0, &HFF, 0)))
        Finally
            oBus.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DuplicateOrOutOfRangeAddressIsRefused()
        Dim oBus As New clsB310ControlBus(1, 38400, "")
        Try
            oBus.Controllers(0).ModbusAddress = 3
            Assert.Throws(Of ApplicationException)(Sub() oBus.Controllers(1).ModbusAddress = 3)
            ' 248 is past 247, the highest Modbus slave address.
            Assert.Throws(Of ApplicationException)(Sub() oBus.Controllers(1).ModbusAddress = 248)
            ' Address 3 only becomes free for controller 1 once controller 0 has moved off it.
            oBus.Controllers(0).ModbusAddress = 4
            oBus.Controllers(1).ModbusAddress = 3
            Assert.Equal(3, oBus.Controllers(1).ModbusAddress)
        Finally
            oBus.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub WriteKeepsLoopLimitsAndRefusesBadMode()
        Dim oBus As New clsB310ControlBus(1, 38400, "")
        Try
            Dim oCtrl As clsB310Controller = oBus.Controllers(0)
            Dim oLoop As clsB310Loop = oCtrl.Loops(0)
            oLoop.SPLowLimit = 10 : oLoop.SPHighLimit = 50 : oLoop.DecimalPlaces = 0
            oCtrl.ModbusAddress = 2
            ' Setpoint 5 and mode AUTO: the setpoint is held to the low limit
            Assert.NotNull(oCtrl.ProcessModMsg(Req(2, 16, 0, 1, 0, 2, 4, 0, 5, 0, 1)))
            Assert.Equal(10.0F, oLoop.SetPoint)
            Assert.Equal(clsB310Loop.ContMode.CM_AUTO, oLoop.ControlMode)
            ' An undefined mode refuses the whole request
            Assert.Equal(Req(2, &H90, 3), oCtrl.ProcessModMsg(Req(2, 16, 0, 1, 0, 2, 4, 0, 30, 0, 99)))
            Assert.Equal(10.0F, oLoop.SetPoint)
        Finally
            oBus.Dispose()
        End Try
    End Sub

End Class
