Option Explicit On

''' <summary>
''' Master of the I/O bus: creates the controllers of the units and talks to their hardware modules.
''' </summary>
Public Class clsB310ControlBus
    Implements IDisposable

    Private moControllers(3) As clsB310Controller
    Private moNewHardware As clsB310Controller
    Private moSerialDevMgr As New clsRS232PortMgr

    Public Property MultiStation As Boolean
    Public Property ScanFlag As Boolean
    Public Property ExpandedTMFCScanFlag As Boolean
    Public Property PauseBusCommThread As Boolean
    Public Property TMFCType As String = ""
    Public ReadOnly Property ReConfigBusy As Boolean
    Public ReadOnly Property Status As String = "Inactive"
    Public ReadOnly Property Version As String = "1.0"

    Public Sub New(ByVal CommPort As Integer, ByVal BaudRate As Integer, ByVal SBCType As String)
        Dim i As Integer
        For i = 0 To 3
            moControllers(i) = New clsB310Controller(i, Me)
        Next
        moNewHardware = New clsB310Controller(8, Me)
    End Sub

    Public ReadOnly Property Controllers(ByVal Index As Integer) As clsB310Controller
        Get
            If Index < 0 Or Index > UBound(moControllers) Then Return Nothing
            Return moControllers(Index)
        End Get
    End Property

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

    Public Sub ChangeUnitNumber(ByVal FromUnit As Integer, ByVal ToUnit As Integer, ByVal ModuleIndex As Integer)
    End Sub

    Friend Function WriteConfig(ByVal ControlNum As Integer, ByVal BlockNum As Integer, ByVal Data() As Byte) As Boolean
        Return False
    End Function

    Friend Function ReadConfig(ByVal ControlNum As Integer, ByVal BlockNum As Integer) As Byte()
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim i As Integer
        For i = 0 To 3
            If moControllers(i) IsNot Nothing Then moControllers(i).Dispose()
            moControllers(i) = Nothing
        Next
        If moNewHardware IsNot Nothing Then moNewHardware.Dispose()
        moNewHardware = Nothing
    End Sub
End Class
