''' <summary>
''' Holds a unit number, loop number, timestamp, current value and active flag as plain properties
''' that store whatever they are given, with no range checks. A new instance starts at unit 255 and
''' loop 255 and is inactive, with the timestamp and value at their type defaults until set.
''' </summary>
Public Class clsItem
    Private UnitNumber As Integer
    Private LoopNumber As Integer
    Private Time As Date
    Private CurrVal As Double
    Private bActive As Boolean

    Public Sub New()
        UnitNumber = 255
        LoopNumber = 255
        bActive = False
    End Sub
    Public Property Unit() As Integer
        Get
            Return UnitNumber
        End Get
        Set(ByVal Value As Integer)
            UnitNumber = Value
        End Set
    End Property
    Public Property Lp() As Integer
        Get
            Return LoopNumber
        End Get
        Set(ByVal Value As Integer)
            LoopNumber = Value
        End Set
    End Property
    Public Property Timestamp() As Date
        Get
            Return Time
        End Get
        Set(ByVal Value As Date)
            Time = Value
        End Set
    End Property
    Public Property CurrentValue() As Double
        Get
            Return CurrVal
        End Get
        Set(ByVal Value As Double)
            CurrVal = Value
        End Set
    End Property
    Public Property Active() As Boolean
        Get
            Return bActive
        End Get
        Set(ByVal Value As Boolean)
            bActive = Value
        End Set
    End Property

End Class
