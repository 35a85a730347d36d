' Stand-in for the maker's RS-232 weighing scale driver (serial driver library, not available).
Namespace B310CTRL
    Public Class clsGSEScale
        Public ReadOnly Property Weight As Single
            Get
                Return 0
            End Get
        End Property
        Public ReadOnly Property Status As String
            Get
                Return "Inactive"
            End Get
        End Property
        Public ReadOnly Property RawMenuDisplay As String
            Get
                Return ""
            End Get
        End Property
        Public Sub New(ByVal CommPort As Integer, ByVal Baud As Integer, ByVal Mode As Integer)
        End Sub
        Public Sub Tare()
        End Sub
        Public Sub Zero()
        End Sub
        Public Sub CalZero()
        End Sub
        Public Sub CalSpan(ByVal Weight As Single)
        End Sub
        Public Sub Setup()
        End Sub
        Public Sub MenuKey(ByVal Key As Integer)
        End Sub
        Public Sub SetDecimalPlaces(ByVal Value As Integer)
        End Sub
        Public Sub SetFullScale(ByVal Value As Integer)
        End Sub
        Public Sub SetResolution(ByVal Value As Integer)
        End Sub
        Public Sub SetUnits(ByVal Value As Integer)
        End Sub
        Public Sub SetHiResMode(ByVal Value As Integer)
        End Sub
        Public Sub SetCableMode(ByVal Value As Integer)
        End Sub
        Public Sub SaveSettings()
        End Sub
        Public Sub Dispose()
        End Sub
    End Class
End Namespace
