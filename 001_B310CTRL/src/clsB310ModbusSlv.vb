Option Explicit On

''' <summary>
''' Modbus slave of one controller: turns a request frame into its reply.
''' </summary>
Public Class clsB310ModbusSlv
    Implements IDisposable

    Private moController As clsB310Controller
    Public Property SlaveAddress As Integer

    Public Sub New(ByVal Ctrl As clsB310Controller)
        moController = Ctrl
    End Sub

    Public Function ProcessMessage(ByVal Msg() As Byte) As Byte()
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        moController = Nothing
    End Sub
End Class
