Option Explicit On

''' <summary>
''' Event logger shared by the library and the operator program. Every event at or above the
''' filter level is appended, with a time stamp, to the log file; events sent to the event log
''' are also written to the Windows event log under the name given to New.
''' </summary>
Public Class clsQUAVOVEXEventLogger

    ' Severity, most severe first. The filter combo on the setup page reads and writes the levels
    ' by position 0..5, so the first name of each level must keep its value.
    Public Enum LogType
        None = 0
        NO_LOG = None
        Critical = 1
        USAGE = Critical
        [Error] = 2
        EXCEPTION = [Error]
        ERR = [Error]
        Errors = [Error]
        LOG_ERROR = [Error]
        LOGERROR = [Error]
        ErrMsg = [Error]
        ltnError = [Error]
        ERROR_ = [Error]
        Err_Exception = [Error]
        ErrorEvent = [Error]
        GENERAL_ERROR = [Error]
        ErrorMessage = [Error]
        LT_ERROR = [Error]
        Warning = 3
        TRACE = Warning
        MinorError = Warning
        ErrorsAndWarnings = Warning
        Error_Recovered = Warning
        Info = 4
        SOFTWARE = Info
        LOG_INFO = Info
        InformationEvent = Info
        Debug = 5
        INVALID = Debug
        LOG_TRACE = Debug
        DebugMessage = Debug
        ltnDebug = Debug
        Diagnostic = Debug
        TrackCalled = Debug
        JUSTLOG = Debug
        All = Debug
    End Enum

    ' Where an event goes besides the log file
    Public Enum LogTargets
        File = 0
        LOG_FILE = File
        LOGFILE = File
        litFile = File
        Log = File
        FileOnly = File
        FOLDER = File
        LOG_TO_FILE = File
        AppLogFile = File
        DB = File
        MBTCP = File
        QUAVOVEXErrors = File
        Memory = File
        SERVER_ONLY = File
        LOGTARGET_GUI = File
        EventLog = 1
        WinLog = EventLog
        EventLogFile = EventLog
        Both = 2
        All = Both
        logBOTH = Both
    End Enum

    Private msLogFile As String
    Private msEventLogName As String
    Private meFilter As LogType = LogType.Info
    Private ReadOnly mLock As New Object
    Private Shared ReadOnly LevelNames() As String = {"NONE", "CRITICAL", "ERROR", "WARNING", "INFO", "DEBUG"}

    Public Sub New(ByVal LogFilePath As String, ByVal EventLogName As String)
        msLogFile = LogFilePath
        msEventLogName = EventLogName
        Try
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(msLogFile.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Catch ex As Exception
        End Try
    End Sub

    Public Property FilterLevel As LogType
        Get
            Return meFilter
        End Get
        Set(ByVal value As LogType)
            meFilter = value
        End Set
    End Property

    Public Sub LogEvent(ByVal EvType As LogType, ByVal Target As LogTargets, ByVal Message As String)
        If EvType = LogType.None Or EvType > meFilter Then Return
        Dim sLine As String = Format(Now, "yyyy-MM-dd HH:mm:ss") & vbTab & LevelNames(EvType) & vbTab & Message
        SyncLock mLock
            Try
                IO.File.AppendAllText(msLogFile, sLine & vbCrLf)
            Catch ex As Exception
            End Try
            If Target <> LogTargets.File Then
                Try
                    Dim eType As Diagnostics.EventLogEntryType = Diagnostics.EventLogEntryType.Information
                    If EvType <= LogType.Error Then
                        eType = Diagnostics.EventLogEntryType.Error
                    ElseIf EvType = LogType.Warning Then
                        eType = Diagnostics.EventLogEntryType.Warning
                    End If
                    Diagnostics.EventLog.WriteEntry(msEventLogName, Message, eType)
                Catch ex As Exception
                End Try
            End If
        End SyncLock
    End Sub

End Class

''' <summary>
''' The library's log sink. The operator program hands it the event logger it creates at start.
''' </summary>
Public Module ActivityLog
    Public Logger As clsQUAVOVEXEventLogger = Nothing
End Module
