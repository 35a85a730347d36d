' Stand-in for the B310 hardware modules of one unit (a device that can't be had here): one
' module, with the bus address it answers at, its identity, and the last outputs it was sent.
Public Class clsSimModule

    Public Unit As Integer
    Public Slot As Integer
    Public ReadOnly ModType As Integer
    Public ReadOnly Aux As Boolean
    Public ReadOnly Name As String
    Public ReadOnly SerialNum As Integer

    Public Outputs As Byte() = New Byte() {}   ' last outputs of an exchange
    Public CalBytes As Byte() = Nothing        ' last calibration sent to an opto module
    Public Regs As Byte() = Nothing            ' opto module registers
    Public BrooksSP As Single                  ' last Brooks TMFC set point

    Public Sub New(ByVal iUnit As Integer, ByVal iSlot As Integer, ByVal iSerialNum As Integer)
        Unit = iUnit
        Slot = iSlot
        SerialNum = iSerialNum
        ModType = SlotType(iSlot)
        Aux = (iSlot = 6 Or iSlot = 7)
        Select Case iSlot
            Case 0 : Name = "Base Power"
            Case 1 : Name = "Main pH/DO"
            Case 2 : Name = "Base Level"
            Case 3 : Name = "Gas Mix"
            Case 4 : Name = "Digital I/O"
            Case 5 : Name = "Main Analog I/O"
            Case 6 : Name = "Aux pH/DO"
            Case 7 : Name = "Aux Analog I/O"
            Case 8 : Name = "Opto pH"
            Case Else : Name = "TMFC"
        End Select
        If ModType = 8 Then
            ReDim Regs(42)
            Regs(0) = 50        ' sensor current
            Regs(1) = 30        ' reference current
            Regs(2) = 40        ' modulation frequency
            Regs(3) = 30        ' sample rate
            Regs(4) = 1         ' averaging
            Dim sFw As String = "OPH FW 1.00   "
            For i As Integer = 0 To 13
                Regs(29 + i) = CByte(Asc(sFw(i)))
            Next
        End If
    End Sub

    ' Module type of each slot; -1 where no module can sit (9 is never used, 14 is spare)
    Public Shared Function SlotType(ByVal iSlot As Integer) As Integer
        Select Case iSlot
            Case 0, 1, 2, 3, 5, 8 : Return iSlot
            Case 4 : Return 6
            Case 6 : Return 1
            Case 7 : Return 5
            Case 10 To 13 : Return 10
            Case Else : Return -1
        End Select
    End Function

    Public ReadOnly Property ModID As Byte
        Get
            Return CByte(ModType * 16 + If(Aux, 4, 0))
        End Get
    End Property

    ' 16 characters: a 6-character tag, the firmware revision (characters 7-9, a whole number so
    ' that it reads the same in every culture), and the serial number
    Public ReadOnly Property Info As String
        Get
            Dim sTag As String
            Select Case ModType
                Case 0 : sTag = "BASEPW"
                Case 1 : sTag = If(Aux, "AUXPHD", "PHDO  ")
                Case 2 : sTag = "LEVEL "
                Case 3 : sTag = "GASMIX"
                Case 5 : sTag = If(Aux, "AUXAIO", "ANAIO ")
                Case 6 : sTag = "DIGIO "
                Case 8 : sTag = "OPTOPH"
                Case Else : sTag = "TMFC  "
            End Select
            Return sTag & If(ModType = 3, "  2", "  1") & " SN" & Format(SerialNum, "0000")
        End Get
    End Property

    ' Brooks TMFC identity: "B", 0, serial number (2 bytes), slot it was made for
    Public ReadOnly Property TMFCID As Byte()
        Get
            Return New Byte() {CByte(Asc("B")), 0, CByte(SerialNum \ 256), CByte(SerialNum Mod 256), 10}
        End Get
    End Property

    ' The outputs in words, for the outputs file and the console
    Public Function Describe() As String
        Dim sb As New Text.StringBuilder
        sb.Append(Unit & "." & Slot & " " & Name & ":")
        Select Case ModType
            Case 0
                If Outputs.Length >= 36 Then
                    sb.Append(" FPWM0=" & Word(0) & "/1023 DOUT=" & Outputs(2))
                    For ch As Integer = 2 To 9
                        sb.Append(" SPWM" & ch & "=" & Word(4 + (ch - 2) * 4 + 2) & "/" & Word(4 + (ch - 2) * 4))
                    Next
                End If
            Case 2
                For ch As Integer = 0 To 2
                    If Outputs.Length >= ch * 2 + 2 Then sb.Append(" FPWM" & ch & "=" & Word(ch * 2))
                Next
            Case 3, 6
                For ch As Integer = 0 To Outputs.Length \ 4 - 1
                    sb.Append(" SPWM" & ch & "=" & Word(ch * 4 + 2) & "/" & Word(ch * 4))
                Next
            Case 5
                For ch As Integer = 0 To Outputs.Length \ 2 - 1
                    sb.Append(" AOUT" & ch & "=" & Word(ch * 2))
                Next
            Case 8
                If CalBytes IsNot Nothing Then
                    sb.Append(" cal=")
                    For i As Integer = 0 To CalBytes.Length \ 2 - 1
                        sb.Append(If(i > 0, ",", "") & (CalBytes(i * 2) + CalBytes(i * 2 + 1) * 256))
                    Next
                End If
                sb.Append(" regs0-4=" & Regs(0) & "," & Regs(1) & "," & Regs(2) & "," & Regs(3) & "," & Regs(4))
            Case 10
                If Outputs.Length >= 4 Then
                    Dim abVal() As Byte = CType(Outputs.Clone(), Byte())
                    Array.Reverse(abVal)
                    sb.Append(" SP=" & BitConverter.ToSingle(abVal, 0).ToString(Globalization.CultureInfo.InvariantCulture))
                End If
                sb.Append(" BrooksSP=" & BrooksSP.ToString(Globalization.CultureInfo.InvariantCulture))
        End Select
        Return sb.ToString()
    End Function

    ' Period/duration pairs and counts are 16 bits, low byte first
    Public Function Word(ByVal iIndex As Integer) As Integer
        If iIndex + 1 >= Outputs.Length Then Return 0
        Return Outputs(iIndex) + Outputs(iIndex + 1) * 256
    End Function

End Class
