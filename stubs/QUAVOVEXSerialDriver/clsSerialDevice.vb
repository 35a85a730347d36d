' Stand-in for the maker's serial instrument driver (serial driver library, not available).
Namespace QUAVOVEXSerialDriver
    Public Class clsSerialDevice
        Public Property CharSpace As Integer
        Public Property TimeOut As Integer
        Public Property PauseCommThread As Boolean
        Public ReadOnly Property Status As Integer
            Get
                Return 1
            End Get
        End Property
        Public ReadOnly Property PV As Single
            Get
                Return 0
            End Get
        End Property
        Public Sub New(ByVal ConfigFile As String, ByVal ModuleNum As Integer, ByVal PWMPeriod As Integer, ByVal PortMgr As clsRS232PortMgr)
        End Sub
        Public Sub SendCmd(ByVal Value As Single)
        End Sub
        Public Sub CloseDevice()
        End Sub
    End Class
End Namespace
