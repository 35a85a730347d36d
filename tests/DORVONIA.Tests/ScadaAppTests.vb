''' <summary>
''' The SCADA socket mode as the setup page sets it, with a Modbus RTU client over TCP on 127.0.0.1
''' at the port and slave address of the program's settings: read a loop, write its setpoint (shown
''' by the gauge screen), an exception reply for a bad register, no reply for another address, and
''' the mode kept when the settings are read again at a start.
''' </summary>
<Collection("App")>
Public Class ScadaAppTests
    Private ReadOnly App As AppFixture

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
    End Sub

    ' One request (CRC appended) and the reply, or Nothing when none comes within a second.
    Private Function Ask(ByVal iPort As Integer, ByVal ParamArray abReq() As Byte) As Byte()
        Dim oReq As New List(Of Byte)(abReq)
        Dim iCrc As Integer = Crc(abReq)
        oReq.Add(CByte(iCrc And &HFF))
        oReq.Add(CByte(iCrc >> 8))
        Using oClient As New Net.Sockets.TcpClient()
            For i As Integer = 1 To 50
                Try
                    oClient.Connect("127.0.0.1", iPort)
                    Exit For
                Catch ex As Net.Sockets.SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim oStream = oClient.GetStream()
            oStream.Write(oReq.ToArray(), 0, oReq.Count)
            oStream.ReadTimeout = 1000
            Dim abBuf(255) As Byte
            Try
                Dim iLen As Integer = oStream.Read(abBuf, 0, abBuf.Length)
                Return abBuf.Take(iLen).ToArray()
            Catch ex As IO.IOException
                Return Nothing
            End Try
        End Using
    End Function

    Private Shared Function Crc(ByVal abData() As Byte) As Integer
        Dim iCrc As Integer = &HFFFF
        For Each b As Byte In abData
            iCrc = iCrc Xor b
            For i As Integer = 1 To 8
                iCrc = If((iCrc And 1) <> 0, (iCrc >> 1) Xor &HA001, iCrc >> 1)
            Next
        Next
        Return iCrc
    End Function

    Private Function Word(ByVal abReply() As Byte, ByVal iIndex As Integer) As Integer
        Dim iValue As Integer = abReply(3 + 2 * iIndex) * 256 + abReply(4 + 2 * iIndex)
        Return If(iValue >= 32768, iValue - 65536, iValue)
    End Function

    <Fact>
    Public Sub SocketModeFromSetupServesAModbusClientAndIsKeptAtTheNextStart()
        Dim sCfg As String = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "DORVONIA.CFG"
        Dim oMain As typMain = App.OnUi(Function() MainIni)
        Dim iAddr As Integer = App.OnUi(Function() UnitIni(0).ModbusAddress)
        Dim fSP As Single = App.OnUi(Function() goLoops(0, 1).SetPoint)
        App.OnUi(Sub()
                     CurrentPrivilegeLevel = PL_ADMIN
                     AppFixture.Tap(App.Main.btnMain)
                     AppFixture.Tap(App.Main.btnSetup)
                 End Sub)
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmTabSetup))
        Dim frm As frmTabSetup = App.OnUi(Function() CType(CurrentForm, frmTabSetup))
        Try
            App.OnUi(Sub()
                         frm.tabSetup.SelectedIndex = 3
                         frm.cmbSCADAMode.SelectedIndex = 1
                     End Sub)
            Assert.Contains("SCADAMode=2", IO.File.ReadAllText(sCfg))
            Dim iPort As Integer = App.OnUi(Function() MainIni.SCADATCPPort)
            Dim iSlave As Byte = CByte(App.OnUi(Function() UnitIni(0).ModbusAddress))
            Assert.Contains("ModbusAddress=" & iSlave, IO.File.ReadAllText(App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG"))

            ' Loop 1 (Temp, one decimal place): registers 4 to 7.
            Dim abRead = Ask(iPort, iSlave, 3, 0, 4, 0, 2)
            Assert.Equal(CInt(Math.Round(App.OnUi(Function() goLoops(0, 1).CurrValue) * 10)), Word(abRead, 0))
            Assert.Equal(CInt(Math.Round(fSP * 10)), Word(abRead, 1))
            Assert.Equal(New Byte() {iSlave, 6, 0, 5, 1, &H7C}, Ask(iPort, iSlave, 6, 0, 5, 1, &H7C).Take(6).ToArray())
            Assert.Equal(38.0F, App.OnUi(Function() goLoops(0, 1).SetPoint))
            App.OnUi(Sub() App.Main.CallGaugeScreen(1))
            Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmGauge AndAlso CType(CurrentForm, frmGauge).txtSetpoint.Text = "38.0"))
            Assert.Equal(New Byte() {iSlave, &H83, 2}, Ask(iPort, iSlave, 3, 0, 200, 0, 1).Take(3).ToArray())
            Assert.Null(Ask(iPort, CByte(iSlave + 1), 3, 0, 4, 0, 2))

            ' The settings read again as at a start keep the socket mode; an unknown mode is serial.
            App.OnUi(Sub() FillMainIni())
            Assert.Equal(2, App.OnUi(Function() MainIni.SCADAMode))
            App.OnUi(Sub()
                         SaveIniValue("SCADAMode", "7")
                         FillMainIni()
                     End Sub)
            Assert.Equal(1, App.OnUi(Function() MainIni.SCADAMode))
            Assert.Contains("SCADAMode=1", IO.File.ReadAllText(sCfg))
        Finally
            App.OnUi(Sub()
                         goLoops(0, 1).SetPoint = fSP
                         MainIni = oMain
                         SaveIniValue("SCADAMode", CStr(oMain.SCADAMode))
                         SaveIniValue("SCADATCPPort", CStr(oMain.SCADATCPPort))
                         UnitIni(0).ModbusAddress = iAddr
                         SaveControlIniValue(0, "ModbusAddress", CStr(iAddr))
                         SetBioCmd(0)
                         AppFixture.Tap(App.Main.btnMain)
                     End Sub)
        End Try
    End Sub
End Class
