' Keeps one loop's history of a single quantity in a fixed ring of 8640 Single samples, with
' 1.0E+20 marking an empty slot. Each call to LogData or LogSP counts one 5-second step. Once
' enough steps make up the log interval, it stores the loop's current value or setpoint, read from
' the shared loop array by unit and loop number. GetLoggerData turns a number of past seconds into
' a slot behind the write position and formats it. Changing LogInterval resamples the stored
' history so the slots keep matching the new time step.
Option Strict On
Option Explicit On
Class clsDataArray
    Implements IDisposable

    ''' <summary>
    ''' 8640 slots; at the 5-second minimum interval they cover 43200 seconds, and more at larger
    ''' intervals.
    ''' </summary>
    Private masDataArray(8639) As Single
    Private miUnitNumber As Integer
    Private miLoopNumber As Integer
    Private miLogInterval As Integer
    ''' <summary>
    ''' Next slot to write; the slot just before it holds the newest sample, and this slot holds the
    ''' oldest sample or an empty marker.
    ''' </summary>
    Private miLogPosition As Integer
    Private miLogIndex As Integer
    ''' <summary>
    ''' Counts the 5-second calls since the last stored sample.
    ''' </summary>
    Private miLogCounter As Integer
    ''' <summary>
    ''' Seconds of history stored; LogData and LogSP cap it, and ResetDataArray clears it.
    ''' </summary>
    Private miLoggedTime As Long
    Private moLoops(,) As B310CTRL.clsB310Loop


    ''' <summary>
    ''' Starts with no unit or loop, a 5-second interval and all slots empty; until valid unit and
    ''' loop numbers are set, only empty markers are stored.
    ''' </summary>
    Public Sub New(ByRef Loops(,) As B310CTRL.clsB310Loop)
        moLoops = Loops
        ReDim masDataArray(8639)
        miUnitNumber = -1
        miLoopNumber = -1
        miLogInterval = 5
        ResetDataArray()
    End Sub

    Public Property LoopNumber() As Integer
        Get
            Return miLoopNumber
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 31 become -1.
            If Value >= 0 And Value < 32 Then
                miLoopNumber = Value
            Else
                miLoopNumber = -1
            End If
        End Set
    End Property

    Public Property UnitNumber() As Integer
        Get
            Return miUnitNumber
        End Get
        Set(ByVal Value As Integer)
            ' Checked against the first dimension of the loop array; an invalid value becomes -1,
            ' which makes every stored sample the empty marker.
            If Value >= 0 And Value <= UBound(moLoops) Then
                miUnitNumber = Value
            Else
                miUnitNumber = -1
            End If
        End Set
    End Property

    Public Property LogInterval() As Integer
        Get
            Return miLogInterval
        End Get
        Set(ByVal Value As Integer)
            Dim idx As Integer
            Dim idxOld As Integer
            Dim i As Integer
            Dim newItvl As Integer

            ' Rounds down to a multiple of 5 with 5 as the least, so 12 becomes 10, 3 becomes 5
            ' and 17 becomes 15.
            newItvl = (Value \ 5) * 5
            If (newItvl < 5) Then
                newItvl = 5
            End If
            ' The same step after rounding leaves the history untouched.
            If newItvl = miLogInterval Then
                Exit Property
            ElseIf newItvl > miLogInterval Then
                ' Going from 5 to 15, every third stored sample is kept and packed toward the
                ' newest end; from 10 to 15, new sample i is old sample i * 15 \ 10 back. The
                ' loop runs from newest backward, so each source slot is read before it is
                ' overwritten.
                For i = 1 To ((UBound(masDataArray) + 1) * miLogInterval \ newItvl)
                    'Copy older point forward in time
                    idx = miLogPosition - i
                    ' Wraps to the far end of the ring: position 1 with i = 4 gives -3, which
                    ' becomes 8637.
                    If idx < 0 Then
                        idx = idx + UBound(masDataArray) + 1
                    End If
                    idxOld = miLogPosition - (i * newItvl \ miLogInterval)
                    If idxOld < 0 Then
                        idxOld = idxOld + UBound(masDataArray) + 1
                    End If
                    masDataArray(idx) = masDataArray(idxOld)
                Next i
                ' The older slots now have no source and are set to the empty marker. For 5 to
                ' 15 that is every slot more than 2880 back.
                For i = ((UBound(masDataArray) + 1) * miLogInterval \ newItvl) + 1 To UBound(masDataArray)
                    idx = miLogPosition - i
                    If idx < 0 Then
                        idx = idx + UBound(masDataArray) + 1
                    End If
                    masDataArray(idx) = 1.0E+20
                Next i
            ElseIf newItvl < miLogInterval Then
                ' Going from 15 to 5, each old sample is repeated three times; from 15 to 10,
                ' new sample k back is old sample k * 10 / 15 back, rounded up. The loop runs
                ' from the oldest slot forward, because each source lies no further back than
                ' its target and must be read first.
                For i = 1 To UBound(masDataArray)
                    'Copy older point forward in time
                    idx = miLogPosition - (UBound(masDataArray) + 1 - i)
                    If idx < 0 Then
                        idx = idx + UBound(masDataArray) + 1
                    End If
                    ' Rounds up using (k * new + old - 1) \ old. Going from 15 to 5 with k = 4
                    ' gives (20 + 14) \ 15 = 2, so the slot 4 back takes the old slot 2 back.
                    idxOld = miLogPosition - (((UBound(masDataArray) + 1 - i) * newItvl + miLogInterval - 1) \ miLogInterval)
                    If idxOld < 0 Then
                        idxOld = idxOld + UBound(masDataArray) + 1
                    End If
                    masDataArray(idx) = masDataArray(idxOld)
                Next i
            End If
            ' Stored only after resampling, because both loops above use the old interval.
            miLogInterval = newItvl

        End Set
    End Property

    Public ReadOnly Property LoggedTime() As Long
        Get
            Return miLoggedTime
        End Get
    End Property

    ''' <summary>
    ''' Called on every 5-second tick; with a 15-second interval it stores a sample on every third
    ''' call and adds 15 to the logged time.
    ''' </summary>
    Public Sub LogData()
        miLogCounter += 1
        If miLogCounter * 5 >= miLogInterval Then
            miLoggedTime += miLogCounter * 5
            ' With the 8640 slots declared here, this branch caps the logged time at 518400.
            If UBound(masDataArray) = 8639 Then
                If miLoggedTime >= 4320 * 120 Then
                    miLoggedTime = 4320 * 120
                End If
            Else
                If miLoggedTime >= 2160000 Then
                    miLoggedTime = 2160000
                End If
            End If

            miLogCounter = 0

            ' Guards the write index in case the position is already past the end before the
            ' write.
            If miLogPosition > UBound(masDataArray) Then
                miLogPosition = 0
            End If

            If miUnitNumber >= 0 And miLoopNumber >= 0 And Not moLoops Is Nothing Then
                Try
                    ' A failed read or conversion stores the empty marker instead, so the slot
                    ' still advances and the timing stays aligned.
                    masDataArray(miLogPosition) = CSng(moLoops(miUnitNumber, miLoopNumber).CurrValue)
                Catch ex As Exception
                    masDataArray(miLogPosition) = 1.0E+20
                End Try
            Else
                masDataArray(miLogPosition) = 1.0E+20
            End If

            miLogPosition += 1
            If miLogPosition > UBound(masDataArray) Then
                miLogPosition = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as LogData but stores the loop's setpoint; it shares the call counter, so each buffer
    ''' should receive only one of the two calls per tick.
    ''' </summary>
    Public Sub LogSP()
        miLogCounter += 1

        If miLogCounter * 5 >= miLogInterval Then
            miLoggedTime += miLogCounter * 5
            If UBound(masDataArray) = 8639 Then
                If miLoggedTime >= 4320 * 120 Then
                    miLoggedTime = 4320 * 120
                End If
            Else
                If miLoggedTime >= 2160000 Then
                    miLoggedTime = 2160000
                End If
            End If

            miLogCounter = 0

            If miLogPosition > UBound(masDataArray) Then
                miLogPosition = 0
            End If

            If miUnitNumber >= 0 And miLoopNumber >= 0 And Not moLoops Is Nothing Then
                Try
                    masDataArray(miLogPosition) = CSng(moLoops(miUnitNumber, miLoopNumber).SetPoint)
                Catch ex As Exception
                    masDataArray(miLogPosition) = 1.0E+20
                End Try
            Else
                masDataArray(miLogPosition) = 1.0E+20
            End If

            miLogPosition += 1
            If miLogPosition > UBound(masDataArray) Then
                miLogPosition = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' With position 100, interval 10 and PastSeconds 60, the step is 6 and the slot is 94.
    ''' Position 3 with step 10 wraps to 3 + 8640 - 10 = 8633, and a step above 8639 returns "No
    ''' Data".
    ''' </summary>
    Public Function GetLoggerData(ByVal PastSeconds As Long) As String
        Dim localval As Single
        Dim LocalDecimalPlaces As Integer
        Dim tmpstr As String 'allows control of return value

        miLogIndex = CInt(Fix(PastSeconds \ miLogInterval))
        If miLogIndex > UBound(masDataArray) Then
            Return "No Data"
        ElseIf miLogIndex <= miLogPosition Then
            miLogIndex = miLogPosition - miLogIndex
        Else
            miLogIndex = (miLogPosition + (UBound(masDataArray) + 1)) - miLogIndex
        End If

        ' The empty marker, or any value above 1.0E+19, reads as "No Data".
        If masDataArray(miLogIndex) > 1.0E+19 Then
            Return "No Data"
        Else
            localval = masDataArray(miLogIndex)
            ' Decimal places come from the loop at read time, so old samples are shown with the
            ' loop's current setting.
            LocalDecimalPlaces = moLoops(miUnitNumber, miLoopNumber).DecimalPlaces
            If LocalDecimalPlaces = 0 Then
                tmpstr = Format$(localval, "####0")
            ElseIf LocalDecimalPlaces = 1 Then
                tmpstr = Format$(localval, "###0.0")
            ElseIf LocalDecimalPlaces = 2 Then
                tmpstr = Format$(localval, "###0.00")
            Else
                tmpstr = Format$(localval, "##0.000")
            End If

            Return tmpstr

        End If

    End Function

    ''' <summary>
    ''' Empties the history without changing the interval or the unit and loop numbers.
    ''' </summary>
    Public Sub ResetDataArray()
        Dim i As Integer
        For i = 0 To UBound(masDataArray)
            masDataArray(i) = 1.0E+20
        Next i
        miLogPosition = 0
        miLogCounter = 0
        miLoggedTime = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only drops the loop array reference; the samples stay until the object is collected.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        moLoops = Nothing
    End Sub

End Class
