Option Explicit On

''' <summary>
''' Keeps trend samples for units 0 to 3, one temp array and one main array per unit, each indexed
''' (loop, point) with inclusive bounds: 21 loops × 13 points for temp and 21 loops × 601 points for
''' main. Any unit number outside 0 to 3 matches no Case, so the fills do nothing and the reads
''' return 0.
''' </summary>
Public Class ClsTrend

    ''' <summary>
    ''' Temp buffers hold the current test's points; CalcPoint averages points 0 to 11 of one loop
    ''' from these.
    ''' </summary>
    Dim goTempArry0(20, 12) As clsItem
    Dim goTempArry1(20, 12) As clsItem
    Dim goTempArry2(20, 12) As clsItem
    Dim goTempArry3(20, 12) As clsItem
    ''' <summary>
    ''' Main history arrays; MoveUp shifts each loop's row toward index 0 and puts a fresh item at
    ''' index 600.
    ''' </summary>
    Dim goArry0(20, 600) As clsItem
    Dim goArry1(20, 600) As clsItem
    Dim goArry2(20, 600) As clsItem
    Dim goArry3(20, 600) As clsItem

    Dim goTempIdx As Integer = 0
    Dim goIdx As Integer = 0
    ''' <summary>
    ''' Sets both how many temp points CalcPoint sums and the divisor of its average.
    ''' </summary>
    Dim giMaxTempPoints As Integer = 12

    ''' <summary>
    ''' Drops item references by setting slots to Nothing. Fill, read and MoveUp calls must not
    ''' reach a cleared slot afterwards, because they dereference the item.
    ''' </summary>
    Sub dispose()
        Dim i As Integer = 0
        Dim j As Integer = 0
        For i = 0 To 20
            For j = 0 To 11
                goTempArry0(i, j) = Nothing
                goTempArry1(i, j) = Nothing
                goTempArry2(i, j) = Nothing
                goTempArry3(i, j) = Nothing
            Next j
        Next i
        For i = 0 To 20
            For j = 0 To 600
                goArry0(i, j) = Nothing
                goArry1(i, j) = Nothing
                goArry2(i, j) = Nothing
                goArry3(i, j) = Nothing
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Each slot gets its own clsItem before any use, so the Fill and read methods set and read
    ''' fields with no null checks and no two slots share an item.
    ''' </summary>
    Sub New()
        Dim i As Integer = 0
        Dim j As Integer = 0
        'assign new object for each param for each unit for each loop

        For i = 0 To 20
            For j = 0 To 11
                goTempArry0(i, j) = New clsItem
                goTempArry1(i, j) = New clsItem
                goTempArry2(i, j) = New clsItem
                goTempArry3(i, j) = New clsItem
            Next j
        Next i


        For i = 0 To 20
            For j = 0 To 600
                goArry0(i, j) = New clsItem
                goArry1(i, j) = New clsItem
                goArry2(i, j) = New clsItem
                goArry3(i, j) = New clsItem
            Next j
        Next i
    End Sub

    'Sets a value in the temp arrys
    'Temp arrys contain current test data, usually only 12 points
    Sub FillTemp(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal bActive As Boolean, ByVal idx As Integer, ByVal fValue As Double, ByVal dDate As Date)
        ' Updates the existing item in place rather than replacing it. iLoop must be 0 to 20 and
        ' idx 0 to 12, or the array access throws IndexOutOfRangeException.
        Select Case iUnit
            Case 0
                ' The unit and loop are stamped on the item as well as implied by its position.
                goTempArry0(iLoop, idx).Unit = iUnit
                goTempArry0(iLoop, idx).Lp = iLoop
                goTempArry0(iLoop, idx).CurrentValue = fValue
                goTempArry0(iLoop, idx).Timestamp = dDate
                goTempArry0(iLoop, idx).Active = bActive

            Case 1
                goTempArry1(iLoop, idx).Unit = iUnit
                goTempArry1(iLoop, idx).Lp = iLoop
                goTempArry1(iLoop, idx).CurrentValue = fValue
                goTempArry1(iLoop, idx).Timestamp = dDate
                goTempArry1(iLoop, idx).Active = bActive

            Case 2
                goTempArry2(iLoop, idx).Unit = iUnit
                goTempArry2(iLoop, idx).Lp = iLoop
                goTempArry2(iLoop, idx).CurrentValue = fValue
                goTempArry2(iLoop, idx).Timestamp = dDate
                goTempArry2(iLoop, idx).Active = bActive

            Case 3
                goTempArry3(iLoop, idx).Unit = iUnit
                goTempArry3(iLoop, idx).Lp = iLoop
                goTempArry3(iLoop, idx).CurrentValue = fValue
                goTempArry3(iLoop, idx).Timestamp = dDate
                goTempArry3(iLoop, idx).Active = bActive
        End Select
    End Sub
    'Sets a value in the main arrys
    'Maim arrys should hold longer test times 300-600 data points
    Sub FillActual(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal bActive As Boolean, ByVal idx As Integer, ByVal fValue As Double, ByVal dDate As Date)
        ' Same as FillTemp but for the history, so idx may be 0 to 600. The Lp stamp written here
        ' is what GetValue and IsActive compare against.
        Select Case iUnit
            Case 0
                goArry0(iLoop, idx).Unit = iUnit
                goArry0(iLoop, idx).Lp = iLoop
                goArry0(iLoop, idx).CurrentValue = fValue
                goArry0(iLoop, idx).Timestamp = dDate
                goArry0(iLoop, idx).Active = bActive

            Case 1
                goArry1(iLoop, idx).Unit = iUnit
                goArry1(iLoop, idx).Lp = iLoop
                goArry1(iLoop, idx).CurrentValue = fValue
                goArry1(iLoop, idx).Timestamp = dDate
                goArry1(iLoop, idx).Active = bActive
            Case 2
                goArry2(iLoop, idx).Unit = iUnit
                goArry2(iLoop, idx).Lp = iLoop
                goArry2(iLoop, idx).CurrentValue = fValue
                goArry2(iLoop, idx).Timestamp = dDate
                goArry2(iLoop, idx).Active = bActive

            Case 3
                goArry3(iLoop, idx).Unit = iUnit
                goArry3(iLoop, idx).Lp = iLoop
                goArry3(iLoop, idx).CurrentValue = fValue
                goArry3(iLoop, idx).Timestamp = dDate
                goArry3(iLoop, idx).Active = bActive
        End Select
    End Sub
    ''' <summary>
    ''' Sums CurrentValue over the first giMaxTempPoints temp points of one loop and always divides
    ''' by that count, even if fewer were filled. Example: points 0 to 5 hold 10 and points 6 to 11
    ''' hold 0, so the sum is 60 and the result is 60 / 12 = 5. An unknown unit number leaves the
    ''' sum at 0.
    ''' </summary>
    Function CalcPoint(ByVal iunt As Integer, ByVal iLp As Integer) As Double
        Dim i As Integer = 0
        Dim value As Double = 0
        Dim res As Double = 0

        For i = 0 To giMaxTempPoints - 1
            Select Case iunt
                Case 0
                    value = value + goTempArry0(iLp, i).CurrentValue
                Case 1
                    value = value + goTempArry1(iLp, i).CurrentValue
                Case 2
                    value = value + goTempArry2(iLp, i).CurrentValue
                Case 3
                    value = value + goTempArry3(iLp, i).CurrentValue
            End Select
        Next i
        res = value / giMaxTempPoints
        Return (res)
    End Function


    ''' <summary>
    ''' Returns the stored value only when the item's Lp equals the requested loop; otherwise, or
    ''' for an unknown unit, it returns 0. A slot never filled through FillActual passes the check
    ''' only if its Lp happens to equal iLoop.
    ''' </summary>
    Function GetValue(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal idx As Integer) As Double

        Dim fret As Double = 0
        Select Case iUnit
            Case 0
                If iLoop = goArry0(iLoop, idx).Lp Then
                    fret = goArry0(iLoop, idx).CurrentValue
                End If
            Case 1
                If iLoop = goArry1(iLoop, idx).Lp Then
                    fret = goArry1(iLoop, idx).CurrentValue
                End If
            Case 2
                If iLoop = goArry2(iLoop, idx).Lp Then
                    fret = goArry2(iLoop, idx).CurrentValue
                End If
            Case 3
                If iLoop = goArry3(iLoop, idx).Lp Then
                    fret = goArry3(iLoop, idx).CurrentValue
                End If
        End Select
        Return (fret)
    End Function


    ''' <summary>
    ''' Uses the same Lp check as GetValue, but the Boolean result is returned as a Double. VB
    ''' converts True to -1 and False to 0, so an active point reads as -1.
    ''' </summary>
    Function IsActive(ByVal iUnit As Integer, ByVal iLoop As Integer, ByVal idx As Integer) As Double

        Dim bActive As Boolean = False
        Select Case iUnit
            Case 0
                If iLoop = goArry0(iLoop, idx).Lp Then
                    bActive = goArry0(iLoop, idx).Active
                End If
            Case 1
                If iLoop = goArry1(iLoop, idx).Lp Then
                    bActive = goArry1(iLoop, idx).Active
                End If
            Case 2
                If iLoop = goArry2(iLoop, idx).Lp Then
                    bActive = goArry2(iLoop, idx).Active
                End If
            Case 3
                If iLoop = goArry3(iLoop, idx).Lp Then
                    bActive = goArry3(iLoop, idx).Active
                End If
        End Select
        Return (bActive)
    End Function

    'shift all data points up in main arrys
    Sub MoveUp()
        Dim i As Integer = 0
        Dim j As Integer = 0
        For j = 0 To 20
            ' Ascending order is required because each slot i+1 is read before it is overwritten;
            ' running downward would copy one item across the whole row.
            For i = 0 To 599
                goArry0(j, i) = goArry0(j, (i + 1))
                goArry1(j, i) = goArry1(j, (i + 1))
                goArry2(j, i) = goArry2(j, (i + 1))
                goArry3(j, i) = goArry3(j, (i + 1))
            Next i
            ' After the shift, slot 599 already refers to the former slot 600 item, so slot 600
            ' needs a new item to keep every slot distinct.
            goArry0(j, 600) = New clsItem
            goArry1(j, 600) = New clsItem
            goArry2(j, 600) = New clsItem
            goArry3(j, 600) = New clsItem
        Next j
    End Sub
    Sub Update()


    End Sub

End Class
