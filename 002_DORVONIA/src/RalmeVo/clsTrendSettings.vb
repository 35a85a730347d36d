Option Explicit On

Namespace RalmeVo
''' <summary>
''' Holds trend display settings for units 0 to 3, each with positions 0 to 7, plus per-unit axis
''' settings. Indices outside those ranges throw IndexOutOfRangeException. SampleRate is the only
''' member that acts outside the class, passing the rate to the data logger.
''' </summary>
Public Class clsTrendSettings
    Implements IDisposable

    ''' <summary>
    ''' Must be assigned before SampleRate is set for any position whose selected loop is 0 to 31,
    ''' or that set throws a NullReferenceException.
    ''' </summary>
    Private moLogger As clsDataLogger
    Property DataLogger() As clsDataLogger
        Set(ByVal Value As clsDataLogger)
            moLogger = Value
        End Set
        Get
            DataLogger = moLogger
        End Get
    End Property

    ''' <summary>
    ''' Integer arrays start at 0, so every position counts as loop 0 until set; a negative loop
    ''' number keeps SampleRate from calling the logger.
    ''' </summary>
    Private miSelLoop(3, 7) As Integer
    Private msDispHi(3, 7) As Single
    Private msDispLo(3, 7) As Single
    Private miSampleRate(3, 7) As Integer
    Private mcColor(3, 7) As System.Drawing.Color
    Private miTimeAxis(3) As Integer
    Private miVertAxisMode(3) As Integer
    Private miTrendParam(3, 7) As Integer

    ''' <summary>
    ''' As the Default property, settings(u, p) reads or writes the display high limit.
    ''' </summary>
    Default Public Property DisplayHigh(ByVal Unit As Integer, ByVal Position As Integer) As Single
        Get
            DisplayHigh = msDispHi(Unit, Position)
        End Get
        Set(ByVal Value As Single)
            msDispHi(Unit, Position) = Value
        End Set
    End Property

    Public Property DisplayLow(ByVal Unit As Integer, ByVal Position As Integer) As Single
        Get
            DisplayLow = msDispLo(Unit, Position)
        End Get
        Set(ByVal Value As Single)
            msDispLo(Unit, Position) = Value
        End Set
    End Property


    ''' <summary>
    ''' The rate is always stored. It is sent to the logger only when the position's selected loop
    ''' is 0 to 31. Example: unit 1, position 2, loop 5, value 10 calls SetLogInterval(1, 5, 10),
    ''' while loop -1 just stores 10.
    ''' </summary>
    Public Property SampleRate(ByVal Unit As Integer, ByVal Position As Integer) As Integer
        Get
            SampleRate = miSampleRate(Unit, Position)
        End Get
        Set(ByVal Value As Integer)
            miSampleRate(Unit, Position) = Value
            If miSelLoop(Unit, Position) >= 0 And miSelLoop(Unit, Position) < 32 Then
                moLogger.SetLogInterval(Unit, miSelLoop(Unit, Position), Value)
            End If
        End Set
    End Property

    Public Property DisplayColor(ByVal Unit As Integer, ByVal Position As Integer) As System.Drawing.Color
        Get
            DisplayColor = mcColor(Unit, Position)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mcColor(Unit, Position) = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing the loop does not resend the rate, so set the loop first and then SampleRate for
    ''' the logger to get the interval for the new loop.
    ''' </summary>
    Public Property SelectedLoopNumber(ByVal Unit As Integer, ByVal Position As Integer) As Integer
        Get
            SelectedLoopNumber = miSelLoop(Unit, Position)
        End Get
        Set(ByVal Value As Integer)
            miSelLoop(Unit, Position) = Value
        End Set
    End Property

    ''' <summary>
    ''' One time axis span per unit, shared by all eight positions.
    ''' </summary>
    Public Property TimeAxisMins(ByVal Unit As Integer) As Integer
        Get
            TimeAxisMins = miTimeAxis(Unit)
        End Get
        Set(ByVal Value As Integer)
            miTimeAxis(Unit) = Value
        End Set
    End Property

    Public Property VerticalAxisMode(ByVal Unit As Integer) As Integer
        Get
            VerticalAxisMode = miVertAxisMode(Unit)
        End Get
        Set(ByVal Value As Integer)
            miVertAxisMode(Unit) = Value
        End Set
    End Property

    Public Property TrendParam(ByVal Unit As Integer, ByVal Position As Integer) As Integer
        Get
            TrendParam = miTrendParam(Unit, Position)
        End Get
        Set(ByVal Value As Integer)
            miTrendParam(Unit, Position) = Value
        End Set
    End Property

    Sub New()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True) ' call our Dispose subroutine
        ' tell the GC that the Lifetime Management code has been
        ' performed manually and there is no need to call
        ' Finalize when the object is garbage collected.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing branch releases nothing, and moLogger is not disposed here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' if disposing parameter is False, Dispose was called during
        ' garbage collection, an time which you cannot refer to other
        ' objects
        If disposing Then
            ' clean up additional objects that are not
            ' to be finalized unless Dispose is called
        End If
    End Sub

End Class
End Namespace
