' Stand-in for the maker's RS-232 port manager (serial driver library, not available): the bus
' hands it to the serial devices of its loops. No port is opened here (each clsSerialDevice
' stand-in reads and writes files), so it has nothing to share out and holds no members.
Namespace QUAVOVEXSerialDriver
    Public Class clsRS232PortMgr
    End Class
End Namespace
