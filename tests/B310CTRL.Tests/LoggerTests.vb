''' <summary>
''' Checks that the event logger writes to its file. A line logged through ActivityLog.Logger must
''' appear in a file whose folder the test never creates, and the shared logger is reset to Nothing
''' in Finally so that other tests do not pick it up. A second logger with FilterLevel EXCEPTION
''' must drop a DEBUG event, keep a Critical one, and then report its level as Error.
''' </summary>
Public Class LoggerTests

    <Fact>
    Public Sub LibraryLogLineReachesTheLogFile()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "b310log" & Guid.NewGuid().ToString("N"), "EventLog.log")
        ActivityLog.Logger = New clsQUAVOVEXEventLogger(sFile, "test log")
        Try
            ActivityLog.Logger.LogEvent(clsQUAVOVEXEventLogger.LogType.ERR, clsQUAVOVEXEventLogger.LogTargets.FILE, "bus lost")
            Assert.Contains("bus lost", IO.File.ReadAllText(sFile))
        Finally
            ActivityLog.Logger = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub FilterDropsEventsBelowItsLevel()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "b310log" & Guid.NewGuid().ToString("N") & ".log")
        Dim oLog As New clsQUAVOVEXEventLogger(sFile, "test log")
        oLog.FilterLevel = clsQUAVOVEXEventLogger.LogType.EXCEPTION
        oLog.LogEvent(clsQUAVOVEXEventLogger.LogType.DEBUG, clsQUAVOVEXEventLogger.LogTargets.File, "pass detail")
        oLog.LogEvent(clsQUAVOVEXEventLogger.LogType.Critical, clsQUAVOVEXEventLogger.LogTargets.All, "module failed")
        Dim sText As String = IO.File.ReadAllText(sFile)
        Assert.DoesNotContain("pass detail", sText)
        Assert.Contains("module failed", sText)
        ' The setup page's combo writes EXCEPTION and reads Error back at the same position
        Assert.Equal(clsQUAVOVEXEventLogger.LogType.Error, oLog.FilterLevel)
    End Sub

End Class
