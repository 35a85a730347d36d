' Stand-in for the B310 hardware modules of one unit (a device that can't be had here). It
' listens on a TCP endpoint for the control bus frames (unit, slot, command, length, data,
' checksum; see README) and answers as the modules of unit 0, plus the newly found modules that
' answer at unit 8, would. Their inputs come from a text file that is read again every half
' second; the outputs they are sent go to a text file and to the console.
Public Class clsSimUnit

    Private Const CMD_IDENT As Byte = &H1
    Private Const CMD_XFER As Byte = &H2
    Private Const CMD_CAL As Byte = &H3
    Private Const CMD_REGS As Byte = &H4
    Private Const CMD_WREG As Byte = &H5
    Private Const CMD_ADDR As Byte = &H6
    Private Const CMD_TMFCID As Byte = &H7
    Private Const CMD_BROOKS As Byte = &H8
    Private Const CMD_CFGWR As Byte = &H9
    Private Const CMD_CFGRD As Byte = &HA
    Private Const CMD_NAK As Byte = &HFF

    Private ReadOnly moAddress As Net.IPAddress
    Private miPort As Integer
    Private ReadOnly msInputFile As String
    Private ReadOnly msOutputFile As String
    Private ReadOnly moModules As New List(Of clsSimModule)
    Private moValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly moCfgBlocks As New Dictionary(Of Integer, Byte())
    Private ReadOnly moLock As New Object
    Private moListener As Net.Sockets.TcpListener
    Private ReadOnly moClients As New List(Of Net.Sockets.TcpClient)
    Private mbRunning As Boolean
    Private msShown As New Dictionary(Of String, String)

    ''' <summary>
    ''' EndPoint is host:port (port 0 takes a free port, see Port). The unitN lines of the input
    ''' file say which slots hold a module at start.
    ''' </summary>
    Public Sub New(ByVal EndPoint As String, ByVal InputFile As String, ByVal OutputFile As String)
        Dim iColon As Integer = InStrRev(EndPoint, ":")
        Dim sHost As String = Left(EndPoint, iColon - 1)
        If LCase(sHost) = "localhost" Then moAddress = Net.IPAddress.Loopback Else moAddress = Net.IPAddress.Parse(sHost)
        miPort = CInt(Mid(EndPoint, iColon + 1))
        msInputFile = InputFile
        msOutputFile = OutputFile
        ReadInputs()
        Dim iSerial As Integer = 1
        For Each iUnit As Integer In New Integer() {0, 8}
            For Each sSlot As String In Split(Value("unit" & iUnit, ""), ",")
                If Trim(sSlot) <> "" AndAlso clsSimModule.SlotType(CInt(sSlot)) >= 0 Then
                    moModules.Add(New clsSimModule(iUnit, CInt(sSlot), iSerial))
                    iSerial += 1
                End If
            Next
        Next
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return miPort
        End Get
    End Property

    ' False while the input file says online=0: the unit doesn't answer
    Public ReadOnly Property Online As Boolean
        Get
            Return Value("online", "1") <> "0"
        End Get
    End Property

    Public Function FindModule(ByVal iUnit As Integer, ByVal iSlot As Integer) As clsSimModule
        SyncLock moLock
            For Each oMod As clsSimModule In moModules
                If oMod.Unit = iUnit And oMod.Slot = iSlot Then Return oMod
            Next
        End SyncLock
        Return Nothing
    End Function

    Public Sub Start()
        moListener = New Net.Sockets.TcpListener(moAddress, miPort)
        ' Started again at once on the same port after a stop
        moListener.Server.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, True)
        moListener.Start()
        miPort = CType(moListener.LocalEndpoint, Net.IPEndPoint).Port
        mbRunning = True
        StartThread(AddressOf AcceptClients)
        StartThread(AddressOf WatchFiles)
    End Sub

    ' Closes the endpoint and every connection, as a unit that is switched off
    Public Sub [Stop]()
        mbRunning = False
        If moListener IsNot Nothing Then moListener.Stop()
        SyncLock moClients
            For Each oClient As Net.Sockets.TcpClient In moClients
                oClient.Close()
            Next
            moClients.Clear()
        End SyncLock
    End Sub

    Private Sub StartThread(ByVal oStart As Threading.ThreadStart)
        Dim oThread As New Threading.Thread(oStart)
        oThread.IsBackground = True
        oThread.Start()
    End Sub

    Private Sub AcceptClients()
        Do While mbRunning
            Try
                Dim oClient As Net.Sockets.TcpClient = moListener.AcceptTcpClient()
                oClient.NoDelay = True
                SyncLock moClients
                    moClients.Add(oClient)
                End SyncLock
                Console.WriteLine(Now.ToString("HH:mm:ss") & " bus connected from " & oClient.Client.RemoteEndPoint.ToString())
                StartThread(Sub() ServeClient(oClient))
            Catch ex As Exception
                If mbRunning Then Console.WriteLine("accept: " & ex.Message)
            End Try
        Loop
    End Sub

    Private Sub ServeClient(ByVal oClient As Net.Sockets.TcpClient)
        Dim oStream As Net.Sockets.NetworkStream = oClient.GetStream()
        Dim abHead(3) As Byte
        Dim abRest() As Byte
        Dim abFrame() As Byte
        Dim abRply() As Byte
        Try
            Do While mbRunning
                If Not ReadAll(oStream, abHead, 4) Then Exit Do
                ReDim abRest(abHead(3))
                If Not ReadAll(oStream, abRest, abRest.Length) Then Exit Do
                ReDim abFrame(3 + abRest.Length)
                Array.Copy(abHead, abFrame, 4)
                Array.Copy(abRest, 0, abFrame, 4, abRest.Length)
                If CheckSum(abFrame, abFrame.Length - 1) <> abFrame(abFrame.Length - 1) Then
                    ' Out of step: drop what is waiting, the bus asks again
                    Do While oClient.Available > 0
                        oStream.ReadByte()
                    Loop
                    Continue Do
                End If
                abRply = Answer(abFrame)
                If abRply IsNot Nothing Then oStream.Write(abRply, 0, abRply.Length)
            Loop
        Catch ex As Exception
            If mbRunning Then Console.WriteLine("connection: " & ex.Message)
        End Try
        oClient.Close()
        SyncLock moClients
            moClients.Remove(oClient)
        End SyncLock
        Console.WriteLine(Now.ToString("HH:mm:ss") & " bus disconnected")
    End Sub

    Private Shared Function ReadAll(ByVal oStream As IO.Stream, ByVal abBuf() As Byte, ByVal iCount As Integer) As Boolean
        Dim iGot, iRead As Integer
        Do While iGot < iCount
            iRead = oStream.Read(abBuf, iGot, iCount - iGot)
            If iRead <= 0 Then Return False
            iGot += iRead
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The reply to one request frame, or Nothing where the unit stays silent (it is offline, or
    ''' the frame is for a unit it is not).
    ''' </summary>
    Public Function Answer(ByVal abFrame() As Byte) As Byte()
        Dim iUnit As Integer = abFrame(0)
        Dim iSlot As Integer = abFrame(1)
        Dim bCmd As Byte = abFrame(2)
        Dim abData(abFrame(3) - 1) As Byte
        Array.Copy(abFrame, 4, abData, 0, abData.Length)

        If Not Online Then Return Nothing
        SyncLock moLock
            If iUnit <> 0 And iUnit <> 8 And Not moModules.Exists(Function(m) m.Unit = iUnit) Then Return Nothing

            ' The NV configuration blocks belong to the unit
            If bCmd = CMD_CFGWR And abData.Length >= 1 Then
                Dim abBlock(abData.Length - 2) As Byte
                Array.Copy(abData, 1, abBlock, 0, abBlock.Length)
                moCfgBlocks(iUnit * 256 + abData(0)) = abBlock
                Return Frame(iUnit, iSlot, bCmd, Nothing)
            ElseIf bCmd = CMD_CFGRD And abData.Length >= 1 Then
                If moCfgBlocks.ContainsKey(iUnit * 256 + abData(0)) Then Return Frame(iUnit, iSlot, bCmd, moCfgBlocks(iUnit * 256 + abData(0)))
                Return Frame(iUnit, iSlot, CMD_NAK, Nothing)
            End If

            Dim oMod As clsSimModule = Nothing
            For Each oEach As clsSimModule In moModules
                If oEach.Unit = iUnit And oEach.Slot = iSlot Then oMod = oEach
            Next
            If oMod Is Nothing Then Return Frame(iUnit, iSlot, CMD_NAK, Nothing)

            Select Case bCmd
                Case CMD_IDENT
                    Dim abInfo(16) As Byte
                    abInfo(0) = oMod.ModID
                    For i As Integer = 0 To 15
                        abInfo(i + 1) = CByte(Asc(oMod.Info(i)))
                    Next
                    Return Frame(iUnit, iSlot, bCmd, abInfo)
                Case CMD_XFER
                    If abData.Length > 0 Then oMod.Outputs = abData
                    Return Frame(iUnit, iSlot, bCmd, Inputs(oMod))
                Case CMD_CAL
                    If oMod.ModType <> 8 Then Exit Select
                    oMod.CalBytes = abData
                    ' A module keeps its calibration in registers 17-28, where the library reads it
                    Array.Copy(abData, 0, oMod.Regs, 17, Math.Min(abData.Length, 12))
                    Console.WriteLine(Now.ToString("HH:mm:ss") & " calibration received: " & oMod.Describe())
                    Return Frame(iUnit, iSlot, bCmd, Nothing)
                Case CMD_REGS
                    If oMod.Regs Is Nothing Then Exit Select
                    Return Frame(iUnit, iSlot, bCmd, oMod.Regs)
                Case CMD_WREG
                    If oMod.Regs Is Nothing Or abData.Length < 3 Then Exit Select
                    If abData(0) >= oMod.Regs.Length Then Exit Select
                    oMod.Regs(abData(0)) = abData(1)
                    If abData(2) <> 0 And abData(0) + 1 < oMod.Regs.Length Then oMod.Regs(abData(0) + 1) = abData(2)
                    Return Frame(iUnit, iSlot, bCmd, Nothing)
                Case CMD_ADDR
                    ' The module takes a new unit and slot, if the slot is of its kind and free
                    If abData.Length < 2 Then Exit Select
                    If clsSimModule.SlotType(abData(1)) <> oMod.ModType Then Exit Select
                    If moModules.Exists(Function(m) m.Unit = abData(0) And m.Slot = abData(1)) Then Exit Select
                    Dim abRply() As Byte = Frame(iUnit, iSlot, bCmd, Nothing)
                    oMod.Unit = abData(0)
                    oMod.Slot = abData(1)
                    Console.WriteLine(Now.ToString("HH:mm:ss") & " module " & iUnit & "." & iSlot & " " & oMod.Name & " now answers as " & oMod.Unit & "." & oMod.Slot)
                    Return abRply
                Case CMD_TMFCID
                    If oMod.ModType <> 10 Then Exit Select
                    Return Frame(iUnit, iSlot, bCmd, oMod.TMFCID)
                Case CMD_BROOKS
                    If oMod.ModType <> 10 Or abData.Length < 4 Then Exit Select
                    oMod.BrooksSP = SngFromBytes(abData)
                    Return Frame(iUnit, iSlot, bCmd, SngBytes(Number("tmfc" & (oMod.Slot - 9))))
            End Select
            Return Frame(iUnit, iSlot, CMD_NAK, Nothing)
        End SyncLock
    End Function

    ' The input bytes of a module from the input file
    Private Function Inputs(ByVal oMod As clsSimModule) As Byte()
        Dim ab As New List(Of Byte)
        Select Case oMod.ModType
            Case 0
                Dim fAmbient As Double = Number("ambient_c")
                AddWord(ab, RtdCounts(Number("rtd_c"), fAmbient))
                AddWord(ab, CInt(fAmbient / 0.0096))
                AddWord(ab, CInt(Number("tach_hz")))
            Case 1
                Dim sPre As String = If(oMod.Aux, "aux_", "")
                AddWord(ab, CInt(Number(sPre & "ph_freq")))
                AddWord(ab, CInt(Number(sPre & "do_freq")))
            Case 2
                For Each fVal As Double In Numbers("level", 3)
                    AddWord(ab, CInt(fVal))
                Next
            Case 5
                For Each fVal As Double In Numbers(If(oMod.Aux, "aux_ain", "ain"), 8)
                    AddWord(ab, CInt(fVal))
                Next
                ab.Add(CByte(Number(If(oMod.Aux, "aux_ain_tmfc", "ain_tmfc")) And 255))
            Case 6
                For Each fVal As Double In Numbers("din", 8)
                    AddWord(ab, CInt(fVal))
                Next
            Case 8
                Dim iAmp As Integer = CInt(Number("opto_amp"))
                ab.AddRange(New Byte() {CByte(iAmp And 255), CByte((iAmp \ 256) And 255), CByte((iAmp \ 65536) And 255), 0})
                AddWord(ab, CInt(Number("opto_phase")))
                AddWord(ab, 0)
                AddWord(ab, CInt(Number("opto_ph")))
                AddWord(ab, 0)
            Case 10
                ab.AddRange(SngBytes(Number("tmfc" & (oMod.Slot - 9))))
        End Select
        Return ab.ToArray()
    End Function

    ''' <summary>
    ''' RTD counts that the controller reads back as the given temperature: the platinum curve in
    ''' steps of 20 degC, corrected by the ambient temperature, at 0.0023842 ohm a count.
    ''' </summary>
    Public Shared Function RtdCounts(ByVal fTemp As Double, ByVal fAmbient As Double) As Integer
        Dim aT() As Double = {-20, 0, 20, 40, 60, 80, 100, 120, 140}
        Dim aR() As Double = {92.502, 100.371, 108.19, 115.969, 123.697, 131.376, 139.014, 146.602, 154.15}
        Dim aK() As Double = {2.542, 2.558, 2.571, 2.588, 2.605, 2.618, 2.636, 2.65, 2.671}
        Dim i As Integer = 0
        Do While i < 8 AndAlso fTemp >= aT(i + 1)
            i += 1
        Loop
        Dim fOhm As Double = aR(i) + (fTemp - aT(i)) / aK(i)
        Dim fAmb As Double = CInt(fAmbient / 0.0096) * 0.0096
        If fAmb < 500 Then fOhm = fOhm / (1.0 + 0.8679 / (99.98 + fAmb))
        Return CInt(Math.Max(0, Math.Min(65535, Math.Round(fOhm / 0.0023842))))
    End Function

    Private Shared Sub AddWord(ByVal ab As List(Of Byte), ByVal iVal As Integer)
        iVal = Math.Max(0, Math.Min(65535, iVal))
        ab.Add(CByte(iVal And 255))
        ab.Add(CByte(iVal \ 256))
    End Sub

    Private Shared Function SngBytes(ByVal fVal As Double) As Byte()
        Dim ab() As Byte = BitConverter.GetBytes(CSng(fVal))
        If BitConverter.IsLittleEndian Then Array.Reverse(ab)
        Return ab
    End Function

    Private Shared Function SngFromBytes(ByVal abData() As Byte) As Single
        Dim ab(3) As Byte
        Array.Copy(abData, ab, 4)
        If BitConverter.IsLittleEndian Then Array.Reverse(ab)
        Return BitConverter.ToSingle(ab, 0)
    End Function

    Private Shared Function Frame(ByVal iUnit As Integer, ByVal iSlot As Integer, ByVal bCmd As Byte, ByVal abData() As Byte) As Byte()
        If abData Is Nothing Then abData = New Byte() {}
        Dim ab(abData.Length + 4) As Byte
        ab(0) = CByte(iUnit)
        ab(1) = CByte(iSlot)
        ab(2) = bCmd
        ab(3) = CByte(abData.Length)
        Array.Copy(abData, 0, ab, 4, abData.Length)
        ab(ab.Length - 1) = CheckSum(ab, ab.Length - 1)
        Return ab
    End Function

    Private Shared Function CheckSum(ByVal ab() As Byte, ByVal iCount As Integer) As Byte
        Dim iSum As Integer = 0
        For i As Integer = 0 To iCount - 1
            iSum = (iSum + ab(i)) And 255
        Next
        Return CByte(iSum)
    End Function

#Region " Files "

    Private Function Value(ByVal sKey As String, ByVal sDefault As String) As String
        Dim oValues As Dictionary(Of String, String) = moValues
        If oValues.ContainsKey(sKey) Then Return oValues(sKey)
        Return sDefault
    End Function

    Private Function Number(ByVal sKey As String) As Double
        Dim fVal As Double
        If Double.TryParse(Value(sKey, "0"), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fVal) Then Return fVal
        Return 0
    End Function

    Private Function Numbers(ByVal sKey As String, ByVal iCount As Integer) As Double()
        Dim aVal(iCount - 1) As Double
        Dim asPart() As String = Split(Value(sKey, ""), ",")
        For i As Integer = 0 To Math.Min(iCount, asPart.Length) - 1
            Double.TryParse(Trim(asPart(i)), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, aVal(i))
        Next
        Return aVal
    End Function

    ' key=value lines; "#" starts a comment
    Private Sub ReadInputs()
        Dim oValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim sLine As String
        Dim iPos As Integer
        Try
            For Each sLine In IO.File.ReadAllLines(msInputFile)
                iPos = InStr(sLine, "#")
                If iPos > 0 Then sLine = Left(sLine, iPos - 1)
                iPos = InStr(sLine, "=")
                If iPos > 1 Then oValues(Trim(Left(sLine, iPos - 1))) = Trim(Mid(sLine, iPos + 1))
            Next
        Catch ex As Exception
            ' Half written by an editor: keep the last values and read it again next time
            Return
        End Try
        If Value("online", "1") <> If(oValues.ContainsKey("online"), oValues("online"), "1") Then
            Console.WriteLine(Now.ToString("HH:mm:ss") & If(oValues.ContainsKey("online") AndAlso oValues("online") = "0", " unit offline", " unit online"))
        End If
        moValues = oValues
    End Sub

    ' The input file is read every half second, the outputs are written every second when changed
    Private Sub WatchFiles()
        Dim iTick As Integer = 0
        Do While mbRunning
            Threading.Thread.Sleep(500)
            ReadInputs()
            iTick += 1
            If iTick Mod 2 = 0 Then WriteOutputs()
        Loop
    End Sub

    Private Sub WriteOutputs()
        Dim sb As New Text.StringBuilder
        Dim sLine As String
        sb.AppendLine("# Outputs last sent by the control bus to each module (unit.slot), " & Now.ToString("yyyy-MM-dd HH:mm:ss"))
        sb.AppendLine("online=" & If(Online, 1, 0) & " connections=" & moClients.Count)
        SyncLock moLock
            For Each oMod As clsSimModule In moModules
                sLine = oMod.Describe()
                sb.AppendLine(sLine)
                If Not msShown.ContainsKey(oMod.SerialNum.ToString()) OrElse msShown(oMod.SerialNum.ToString()) <> sLine Then
                    Console.WriteLine(Now.ToString("HH:mm:ss") & " " & sLine)
                    msShown(oMod.SerialNum.ToString()) = sLine
                End If
            Next
        End SyncLock
        Try
            IO.File.WriteAllText(msOutputFile, sb.ToString())
        Catch ex As Exception
            Console.WriteLine("outputs file: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
