Option Explicit On

''' <summary>
''' Modbus slave of one controller: turns a request frame into its reply.
''' A frame is a Modbus RTU frame (slave address, function code, data, CRC-16 low byte first),
''' the same on the serial line and on the socket. Loop n (0 to 31) has four holding registers
''' from address n * 4: +0 process value (CurrValue, read only), +1 setpoint (SetPoint, read and
''' write, the loop's own limits apply), +2 control mode (ContMode number, read and write),
''' +3 output (OutPercent, read only). Values are multiplied by 10 ^ DecimalPlaces of the loop
''' and sent as signed 16-bit words. Functions 03 and 04 read, 06 writes one register and
''' 16 writes several.
''' </summary>
Public Class clsB310ModbusSlv
    Implements IDisposable

    Private Const REGS_PER_LOOP As Integer = 4
    Private Const NUM_REGS As Integer = 32 * REGS_PER_LOOP
    ' Modbus exception codes
    Private Const EX_FUNCTION As Byte = 1
    Private Const EX_ADDRESS As Byte = 2
    Private Const EX_VALUE As Byte = 3

    Private moController As clsB310Controller
    Private miSlaveAddr As Integer

    Public Property SlaveAddress As Integer
        Get
            Return miSlaveAddr
        End Get
        Set(ByVal value As Integer)
            miSlaveAddr = value
        End Set
    End Property

    Public Sub New(ByVal Ctrl As clsB310Controller)
        moController = Ctrl
    End Sub

    ' Returns the reply frame, or Nothing when the frame is too short, fails its CRC or names
    ' another slave.
    Public Function ProcessMessage(ByVal Msg() As Byte) As Byte()
        Dim iLen, iFunc, iStart, iQty, i As Integer
        Dim ExCode As Byte
        Dim Rply() As Byte

        If Msg Is Nothing OrElse Msg.Length < 4 Then Return Nothing
        If Msg(0) <> miSlaveAddr Then Return Nothing
        iLen = Msg.Length - 2       ' without the CRC
        i = CRC16(Msg, iLen)
        If Msg(iLen) <> (i And &HFF) Or Msg(iLen + 1) <> (i >> 8) Then Return Nothing

        iFunc = Msg(1)
        Select Case iFunc
            Case 3, 4
                ' Read: start register and count
                If iLen <> 6 Then Return ExceptionReply(iFunc, EX_VALUE)
                iStart = GetWord(Msg, 2)
                iQty = GetWord(Msg, 4)
                If iQty < 1 Or iQty > 125 Then Return ExceptionReply(iFunc, EX_VALUE)
                If iStart + iQty > NUM_REGS Then Return ExceptionReply(iFunc, EX_ADDRESS)
                ReDim Rply(2 + 2 * iQty)
                Rply(2) = CByte(2 * iQty)
                For i = 0 To iQty - 1
                    PutWord(Rply, 3 + 2 * i, ReadRegister(iStart + i))
                Next
            Case 6
                ' Write one register: register and value
                If iLen <> 6 Then Return ExceptionReply(iFunc, EX_VALUE)
                ExCode = CheckRegister(GetWord(Msg, 2), GetWord(Msg, 4))
                If ExCode <> 0 Then Return ExceptionReply(iFunc, ExCode)
                WriteRegister(GetWord(Msg, 2), GetWord(Msg, 4))
                ReDim Rply(5)
                Array.Copy(Msg, 2, Rply, 2, 4)
            Case 16
                ' Write several registers: start, count, byte count, values
                If iLen < 7 Then Return ExceptionReply(iFunc, EX_VALUE)
                iStart = GetWord(Msg, 2)
                iQty = GetWord(Msg, 4)
                If iQty < 1 Or iQty > 123 Or Msg(6) <> 2 * iQty Or iLen <> 7 + 2 * iQty Then Return ExceptionReply(iFunc, EX_VALUE)
                ' Every register is checked before any is written, so a refused request changes nothing.
                For i = 0 To iQty - 1
                    ExCode = CheckRegister(iStart + i, GetWord(Msg, 7 + 2 * i))
                    If ExCode <> 0 Then Return ExceptionReply(iFunc, ExCode)
                Next
                For i = 0 To iQty - 1
                    WriteRegister(iStart + i, GetWord(Msg, 7 + 2 * i))
                Next
                ReDim Rply(5)
                Array.Copy(Msg, 2, Rply, 2, 4)
            Case Else
                Return ExceptionReply(iFunc, EX_FUNCTION)
        End Select
        Rply(0) = Msg(0)
        Rply(1) = CByte(iFunc)
        Return AddCRC(Rply)
    End Function

    Private Function ReadRegister(ByVal Reg As Integer) As Integer
        Dim Lp As clsB310Loop = moController.Loops(Reg \ REGS_PER_LOOP)
        Dim Value As Double
        Select Case Reg Mod REGS_PER_LOOP
            Case 0
                Value = Lp.CurrValue
            Case 1
                Value = Lp.SetPoint
            Case 2
                Return Lp.ControlMode
            Case Else
                Value = Lp.OutPercent
        End Select
        ' Scaled by the decimal places and held to the signed 16-bit range
        Value = Math.Round(Value * 10 ^ Lp.DecimalPlaces)
        Return CInt(Math.Max(-32768, Math.Min(32767, Value))) And &HFFFF
    End Function

    ' Returns 0 when the value may be written to the register, else the exception code.
    Private Function CheckRegister(ByVal Reg As Integer, ByVal Word As Integer) As Byte
        If Reg >= NUM_REGS Then Return EX_ADDRESS
        Select Case Reg Mod REGS_PER_LOOP
            Case 1
                Return 0
            Case 2
                If [Enum].IsDefined(GetType(clsB310Loop.ContMode), Signed(Word)) Then Return 0
                Return EX_VALUE
            Case Else
                Return EX_ADDRESS   ' process value and output are read only
        End Select
    End Function

    ' Writes through the loop's own properties, so the setpoint limits of the loop apply.
    Private Sub WriteRegister(ByVal Reg As Integer, ByVal Word As Integer)
        Dim Lp As clsB310Loop = moController.Loops(Reg \ REGS_PER_LOOP)
        If Reg Mod REGS_PER_LOOP = 1 Then
            Lp.SetPoint = CSng(Signed(Word) / 10 ^ Lp.DecimalPlaces)
        Else
            Lp.ControlMode = CType(Signed(Word), clsB310Loop.ContMode)
        End If
    End Sub

    Private Function ExceptionReply(ByVal Func As Integer, ByVal Code As Byte) As Byte()
        Return AddCRC(New Byte() {CByte(miSlaveAddr), CByte(Func Or &H80), Code})
    End Function

    Private Shared Function Signed(ByVal Word As Integer) As Integer
        If Word > 32767 Then Return Word - 65536
        Return Word
    End Function

    Private Shared Function GetWord(ByVal Buff() As Byte, ByVal Index As Integer) As Integer
        Return CInt(Buff(Index)) * 256 + Buff(Index + 1)
    End Function

    Private Shared Sub PutWord(ByVal Buff() As Byte, ByVal Index As Integer, ByVal Word As Integer)
        Buff(Index) = CByte(Word >> 8)
        Buff(Index + 1) = CByte(Word And &HFF)
    End Sub

    Private Shared Function AddCRC(ByVal Data() As Byte) As Byte()
        Dim Frame(Data.Length + 1) As Byte
        Dim Crc As Integer = CRC16(Data, Data.Length)
        Data.CopyTo(Frame, 0)
        Frame(Data.Length) = CByte(Crc And &HFF)
        Frame(Data.Length + 1) = CByte(Crc >> 8)
        Return Frame
    End Function

    ' Modbus CRC-16 (start FFFF, reflected polynomial A001) of the first Count bytes.
    Friend Shared Function CRC16(ByVal Data() As Byte, ByVal Count As Integer) As Integer
        Dim Crc As Integer = &HFFFF
        Dim i, j As Integer
        For i = 0 To Count - 1
            Crc = Crc Xor Data(i)
            For j = 1 To 8
                If (Crc And 1) <> 0 Then
                    Crc = (Crc >> 1) Xor &HA001
                Else
                    Crc = Crc >> 1
                End If
            Next
        Next
        Return Crc
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        moController = Nothing
    End Sub
End Class
