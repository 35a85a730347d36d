' Samples the current value and setpoint of each active control loop every five seconds on a
' thread-pool timer. It stores them in two grids of clsDataArray ring buffers, indexed by unit and
' loop number 0 to 31. Callers read past samples, live values and output percent as formatted
' strings, and get "No Data" for out-of-range indexes, inactive loops or errors. One mutex is
' shared by the timer tick, ResetAllDataArrays and LogSeconds, so a reset or read never overlaps a
' logging pass. A busy flag drops any tick that arrives while the previous one is still running,
' and Dispose stops the timer before it releases the buffers.
Option Strict On
Option Explicit On
Namespace RalmeVo

Partial Public Class clsDataLogger
    Implements IDisposable

    ''' <summary>
    ''' Fires DataLogTmrElapsed every 5000 ms from construction until Dispose; the callback runs on
    ''' a thread-pool thread, so it can overlap calls made from other threads.
    ''' </summary>
    Private mDLogTmr As System.Threading.Timer
    ''' <summary>
    ''' The first index is the unit and the second the loop number; the constructor resizes the grid
    ''' to the unit count of the loops passed in, and LogData fills it with process values.
    ''' </summary>
    Private moDataArray(3, 31) As clsDataArray
    ''' <summary>
    ''' Parallel grid of setpoint buffers filled by LogSP; the same unit and loop indexes address
    ''' the matching process-value buffer in moDataArray.
    ''' </summary>
    Private moSPArray(3, 31) As clsDataArray
    ''' <summary>
    ''' Holds the same array object that was passed to New, so loops the caller replaces or changes
    ''' are seen on the next tick.
    ''' </summary>
    Private moLoops(,) As B310CTRL.clsB310Loop
    Private moSettings As clsTrendSettings
    Private Class StateObject
        Public Value As Integer
        Public TmrRef As System.Threading.Timer
        Public TmrOn As Boolean
        Public Sub New()
            Value = 0
            TmrRef = Nothing
            TmrOn = False
        End Sub
    End Class
    ''' <summary>
    ''' Passed to the timer as its state argument; the callback never reads it.
    ''' </summary>
    Private moTmrState As StateObject

    ''' <summary>
    ''' Grows by 5 on each completed tick to match the timer period, so it counts seconds of
    ''' logging; it is read under the mutex through LogSeconds.
    ''' </summary>
    Private miLogSeconds As Long

    ''' <summary>
    ''' True while a tick is inside DataLogTmrElapsed; LogThrdStat exposes it.
    ''' </summary>
    Private mbDataLoggerFlag As Boolean

    Private mMutex As System.Threading.Mutex
    ''' <summary>
    ''' Counts every tick that gets past the busy check, including ticks that then return because no
    ''' loops are set.
    ''' </summary>
    Private mLogCount As Long


    ''' <summary>
    ''' Each tick calls LogData and LogSP on the buffers of every active loop; each buffer decides
    ''' from its own interval whether this tick stores a sample.
    ''' </summary>
    Private Sub DataLogTmrElapsed(ByVal State As Object)
        Dim i As Integer
        Dim l As Integer

        ' A tick that finds the previous one still running returns at once without logging.
        If mbDataLoggerFlag Then Exit Sub
        mbDataLoggerFlag = True
        mLogCount += 1
        If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.DebugMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, "DataLogger TimerElapsed")
        ' The busy flag is cleared before leaving so that later ticks are not blocked.
        If moLoops Is Nothing Then
            mbDataLoggerFlag = False
            Exit Sub
        End If

        ' The mutex is held for the whole pass so ResetAllDataArrays cannot clear buffers halfway
        ' through; per-loop errors are caught inside, so the pass still reaches ReleaseMutex.
        mMutex.WaitOne()

        For l = 0 To UBound(moDataArray)
            For i = 0 To 31
                ' An error in one loop, such as a null buffer, is logged and the scan moves on, so
                ' the remaining loops are still logged.
                Try
                    If Not moLoops(l, i) Is Nothing Then
                        If moLoops(l, i).Active Then
                            moDataArray(l, i).LogData()
                            moSPArray(l, i).LogSP()
                        End If
                    End If
                Catch ex As Exception
                    If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ErrorMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, ex.Message & ex.StackTrace)
                End Try
            Next i
        Next l

        Try
            miLogSeconds += 5
            gLastLogDate = Now
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ErrorMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, ex.Message & ex.StackTrace)
        End Try


        mMutex.ReleaseMutex()
        mbDataLoggerFlag = False
        If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.DebugMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, "DataLogger TimerElapsed Exit")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Loops must be a two-dimensional array with 32 loop columns per unit, and its first upper
    ''' bound sets how many units get buffers. The timer starts last, after all buffers and settings
    ''' exist, and its first tick comes 5 seconds later.
    ''' </summary>
    Public Sub New(ByRef Loops(,) As B310CTRL.clsB310Loop)
        Dim l As Integer
        Dim DLog_TmrCallBack As System.Threading.TimerCallback

        If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.DebugMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, "New clsDataLogger")
        mMutex = New System.Threading.Mutex()

        miLogSeconds = 0
        mLogCount = 0
        moSettings = New clsTrendSettings()
        moSettings.DataLogger = Me
        mbDataLoggerFlag = False

        ReDim moLoops(UBound(Loops), 31)
        ReDim moSPArray(UBound(Loops), 31)
        ReDim moDataArray(UBound(Loops), 31)
        moLoops = Loops
        ' InitializeTrendSettings is called once for each unit index.
        For l = 0 To UBound(Loops)
            InitializeTrendSettings(l)
        Next l

        moTmrState = New StateObject()
        DLog_TmrCallBack = AddressOf DataLogTmrElapsed
        mDLogTmr = New System.Threading.Timer(DLog_TmrCallBack, moTmrState, 5000, 5000)

    End Sub

    ''' <summary>
    ''' Returns the seconds of history recorded for the loop, or 0 for an index outside the grid.
    ''' </summary>
    Public Function GetLoggedTime(ByVal Unit As Integer, ByVal LoopNum As Integer) As Long
        If Unit >= 0 And Unit <= UBound(moDataArray) And LoopNum >= 0 And LoopNum < 32 Then
            GetLoggedTime = moDataArray(Unit, LoopNum).LoggedTime
        Else
            GetLoggedTime = 0
        End If
    End Function

    ''' <summary>
    ''' Returns the process value recorded PastSeconds ago as text. With a 15-second interval,
    ''' PastSeconds 10 gives 10 \ 15 = 0 and returns the live value from GetPV, while PastSeconds 30
    ''' gives the sample two steps back.
    ''' </summary>
    Public Function GetLoggerData(ByVal Unit As Integer, ByVal LoopNum As Integer, ByVal PastSeconds As Long) As String
        Dim LocalGetLoggerData As String 'allows control of initial value

        If Unit >= 0 And Unit <= UBound(moDataArray) And LoopNum >= 0 And LoopNum < 32 Then
            ' A zero step would land on the buffer's next write slot, which holds the oldest
            ' sample, so the live value is used instead.
            If (PastSeconds \ moDataArray(Unit, LoopNum).LogInterval) = 0 Then
                GetLoggerData = GetPV(Unit, LoopNum)
                Exit Function
            End If
            ' A missing loop or buffer raises here and is reported as "No Data".
            Try
                If moLoops(Unit, LoopNum).Active Then
                    LocalGetLoggerData = moDataArray(Unit, LoopNum).GetLoggerData(PastSeconds)
                Else
                    LocalGetLoggerData = "No Data"
                End If

            Catch ex As Exception
                LocalGetLoggerData = "No Data"
            End Try
        Else
            Return "No Data"
        End If
        Return LocalGetLoggerData
    End Function

    ''' <summary>
    ''' Same lookup as GetLoggerData but from the setpoint buffers, with GetSP answering the
    ''' zero-step case.
    ''' </summary>
    Public Function GetSPData(ByVal Unit As Integer, ByVal LoopNum As Integer, ByVal PastSeconds As Long) As String
        Dim LocalGetLoggerData As String 'allows control of initial value

        If Unit >= 0 And Unit <= UBound(moSPArray) And LoopNum >= 0 And LoopNum < 32 Then
            ' SetLogInterval gives both buffers the same interval, so the step is taken from the
            ' process-value buffer's interval.
            If (PastSeconds \ moDataArray(Unit, LoopNum).LogInterval) = 0 Then
                GetSPData = GetSP(Unit, LoopNum)
                Exit Function
            End If
            Try
                If moLoops(Unit, LoopNum).Active Then
                    LocalGetLoggerData = moSPArray(Unit, LoopNum).GetLoggerData(PastSeconds)
                Else
                    LocalGetLoggerData = "No Data"
                End If

            Catch ex As Exception
                LocalGetLoggerData = "No Data"
            End Try
        Else
            Return "No Data"
        End If
        Return LocalGetLoggerData
    End Function

    ''' <summary>
    ''' Formats the loop's current value to its DecimalPlaces. Counts of 0, 1 and 2 use that many
    ''' places and any other count uses three, so 12.346 with 2 places gives "12.35".
    ''' </summary>
    Public Function GetPV(ByVal Unit As Integer, ByVal LoopNum As Integer) As String
        Dim LocalDecimalPlaces As Integer
        Dim tmpstr As String 'allows control of return value

        If Unit >= 0 And Unit <= UBound(moLoops) And LoopNum >= 0 And LoopNum < 32 Then
            Try
                If moLoops(Unit, LoopNum).Active = True Then
                    LocalDecimalPlaces = moLoops(Unit, LoopNum).DecimalPlaces
                    If LocalDecimalPlaces = 0 Then
                        tmpstr = Format$(moLoops(Unit, LoopNum).CurrValue, "####0")
                    ElseIf LocalDecimalPlaces = 1 Then
                        tmpstr = Format$(moLoops(Unit, LoopNum).CurrValue, "###0.0")
                    ElseIf LocalDecimalPlaces = 2 Then
                        tmpstr = Format$(moLoops(Unit, LoopNum).CurrValue, "###0.00")
                    Else
                        tmpstr = Format$(moLoops(Unit, LoopNum).CurrValue, "##0.000")
                    End If
                Else
                    tmpstr = "No Data"
                End If
            Catch ex As Exception
                tmpstr = "No Data"
            End Try
        Else
            Return "No Data"
        End If
        Return tmpstr

    End Function

    ''' <summary>
    ''' Same formatting as GetPV, applied to the setpoint.
    ''' </summary>
    Public Function GetSP(ByVal Unit As Integer, ByVal LoopNum As Integer) As String
        Dim LocalDecimalPlaces As Integer
        Dim tmpstr As String 'allows control of return value


        If Unit >= 0 And Unit <= UBound(moLoops) And LoopNum >= 0 And LoopNum < 32 Then
            Try
                If moLoops(Unit, LoopNum).Active = True Then
                    LocalDecimalPlaces = moLoops(Unit, LoopNum).DecimalPlaces
                    If LocalDecimalPlaces = 0 Then
                        tmpstr = Format$(moLoops(Unit, LoopNum).SetPoint, "####0")
                    ElseIf LocalDecimalPlaces = 1 Then
                        tmpstr = Format$(moLoops(Unit, LoopNum).SetPoint, "###0.0")
                    ElseIf LocalDecimalPlaces = 2 Then
                        tmpstr = Format$(moLoops(Unit, LoopNum).SetPoint, "###0.00")
                    Else
                        tmpstr = Format$(moLoops(Unit, LoopNum).SetPoint, "##0.000")
                    End If
                Else
                    tmpstr = "No Data"
                End If

            Catch ex As Exception
                tmpstr = "No Data"
            End Try
        Else
            Return "No Data"
        End If
        Return tmpstr

    End Function

    ''' <summary>
    ''' Output percent always has one decimal place, whatever the loop's DecimalPlaces.
    ''' </summary>
    Public Function GetOU(ByVal Unit As Integer, ByVal LoopNum As Integer) As String
        Dim tmpstr As String 'allows control of return value

        If Unit >= 0 And Unit <= UBound(moLoops) And LoopNum >= 0 And LoopNum < 32 Then
            Try
                If moLoops(Unit, LoopNum).Active = True Then
                    tmpstr = Format$(moLoops(Unit, LoopNum).OutPercent, "###0.0")
                Else
                    tmpstr = "No Data"
                End If

            Catch ex As Exception
                tmpstr = "No Data"
            End Try
        Else
            Return "No Data"
        End If
        Return tmpstr
    End Function

    ''' <summary>
    ''' Sets both buffers of a loop together so that the process and setpoint histories keep the
    ''' same time step. The buffers round the value down to a multiple of 5, minimum 5, and resample
    ''' what they already hold. Indexes outside the grid are ignored.
    ''' </summary>
    Public Sub SetLogInterval(ByVal Unit As Integer, ByVal LoopNum As Integer, ByVal Interval As Integer)

        If Unit >= 0 And Unit <= UBound(moDataArray) And LoopNum >= 0 And LoopNum < 32 Then
            moDataArray(Unit, LoopNum).LogInterval = Interval
            moSPArray(Unit, LoopNum).LogInterval = Interval
        End If
    End Sub
    Public Function GetLogInterval(ByVal Unit As Integer, ByVal LoopNum As Integer) As Integer

        If Unit >= 0 And Unit <= UBound(moDataArray) And LoopNum >= 0 And LoopNum < 32 Then
            GetLogInterval = moDataArray(Unit, LoopNum).LogInterval
        Else
            ' Out-of-range indexes report 5, which is the interval a buffer starts with.
            GetLogInterval = 5
        End If
    End Function

    ''' <summary>
    ''' Clears the history of all 32 loops of a unit under the mutex, so a logging tick cannot write
    ''' between the clears; each buffer keeps its interval.
    ''' </summary>
    Public Sub ResetAllDataArrays(ByVal Unit As Integer)
        Dim i As Integer

        If Unit <= UBound(moDataArray) Then
            Try
                mMutex.WaitOne()
                For i = 0 To 31
                    moDataArray(Unit, i).ResetDataArray()
                    moSPArray(Unit, i).ResetDataArray()
                Next i
                mMutex.ReleaseMutex()
            Catch ex As Exception
                ' On failure the message is shown in a dialog box, and the mutex is still released
                ' so the timer is not blocked.
                MsgBox(ex.ToString)
                mMutex.ReleaseMutex()
            End Try
        End If

    End Sub
    Public ReadOnly Property TrendSettings() As clsTrendSettings
        Get
            Return moSettings
        End Get
    End Property
    ''' <summary>
    ''' Read under the mutex so the value is never taken in the middle of a tick.
    ''' </summary>
    Public ReadOnly Property LogSeconds() As Long
        Get
            Try
                mMutex.WaitOne()
                LogSeconds = miLogSeconds
                mMutex.ReleaseMutex()
            Catch ex As Exception
                mMutex.ReleaseMutex()
                If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ErrorMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, ex.Message & ex.StackTrace)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' An out-of-range loop number raises inside the indexing; the error is caught, logged and
    ''' returned as Nothing.
    ''' </summary>
    Public ReadOnly Property TrendLp(ByVal Unit As Integer, ByVal LpNum As Integer) As B310CTRL.clsB310Loop
        Get
            Try
                If Unit <= UBound(moLoops) Then
                    TrendLp = moLoops(Unit, LpNum)
                Else
                    TrendLp = Nothing
                End If
            Catch ex As Exception
                If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ErrorMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, ex.Message & ex.StackTrace)
                TrendLp = Nothing
            End Try
        End Get
    End Property


    Public ReadOnly Property LogCount() As Long
        Get
            Return mLogCount
        End Get
    End Property

    Public ReadOnly Property LogThrdStat() As Boolean
        Get
            LogThrdStat = mbDataLoggerFlag
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Dim i As Integer
        Dim l As Integer
        If Not (mDLogTmr Is Nothing) Then
            ' Change(-1, -1) stops further callbacks before the timer is disposed. Dispose then
            ' waits until any tick already running has finished.
            mDLogTmr.Change(-1, -1)
            Using tmrDone As New System.Threading.ManualResetEvent(False)
                If mDLogTmr.Dispose(tmrDone) Then tmrDone.WaitOne()
            End Using
            mDLogTmr = Nothing
        End If
        ' Buffers are released only after the timer is stopped and any running tick has finished,
        ' so no tick touches a disposed buffer.
        For l = 0 To UBound(moDataArray)
            For i = 0 To 31
                moDataArray(l, i).Dispose()
                moSPArray(l, i).Dispose()
                moDataArray(l, i) = Nothing
                moSPArray(l, i) = Nothing
            Next i
        Next l
        moSettings.Dispose()
        moSettings = Nothing
        moLoops = Nothing
        ' Closed last, once the timer can no longer wait on it.
        mMutex.Close()
    End Sub

End Class


End Namespace
