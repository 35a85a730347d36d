' Stand-in for the maker's RS-232 port manager (serial driver library, not available):
' the bus hands it to the serial devices of its loops.
Namespace QUAVOVEXSerialDriver
    Public Class clsRS232PortMgr
    End Class
End Namespace
