Option Explicit On

''' <summary>
''' The SCADA port shared by the controllers (one instance in ScadaPort.mSCADAPort).
''' </summary>
Public Class clsSCADAPort
    Public Property SCADAMode As String = ""
    Public Property SCADAConnection As String = ""
    Public Property SCADACommPort As Integer
    Public Property SCADATCPPort As Integer = 1024
    Public Property SoftRTS As Boolean
    Public Property ThreadPriority As String = "Above Normal"
    Public ReadOnly Property SCADA_Active As Boolean

    Public Sub AddController()
    End Sub

    Public Sub RmvController()
    End Sub

    Public Function SetModAddress(ByVal Ctrl As clsB310Controller, ByVal Addr As Integer) As Boolean
        Return True
    End Function
End Class

Public Module ScadaPort
    Public mSCADAPort As clsSCADAPort = Nothing
End Module
