' Stand-in for the maker's serial instrument driver (serial driver library, not available).
' No instrument is attached here. The config file (C:\DORVONIA\SERIALCFG\<name>) is a plain
' text file of Key=Value lines:
'   Reading=<file>   text file holding the instrument's reading (the PV); required
'   Command=<file>   file that receives the last command (output %); default <config file>.cmd
' A bare file name (no folder) is taken beside the config file.
Namespace QUAVOVEXSerialDriver
    Public Class clsSerialDevice

        Private ReadOnly moLock As New Object
        Private msConfigFile As String
        Private msReadingFile As String = ""
        Private msCommandFile As String = ""
        Private miStatus As Integer = 1
        Private mfPV As Single
        Private mbClosed As Boolean

        ' Gap between sent characters and wait for an answer, in ms
        Public Property CharSpace As Integer
        Public Property TimeOut As Integer

        ''' <summary>While True the device neither reads nor sends; PV and Status stay as they were.</summary>
        Public Property PauseCommThread As Boolean

        ''' <summary>0 when the instrument answered the last read, 1 for a bad config file, 2 for no answer.</summary>
        Public ReadOnly Property Status As Integer
            Get
                SyncLock moLock
                    ReadDevice()
                    Return miStatus
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property PV As Single
            Get
                SyncLock moLock
                    ReadDevice()
                    Return mfPV
                End SyncLock
            End Get
        End Property

        ' Only the config file is used: no port or module is driven here.
        Public Sub New(ByVal ConfigFile As String, ByVal ModuleNum As Integer, ByVal PWMPeriod As Integer, ByVal PortMgr As clsRS232PortMgr)
            msConfigFile = ConfigFile
            Try
                For Each sLine As String In IO.File.ReadAllLines(ConfigFile)
                    Dim iEq As Integer = sLine.IndexOf("="c)
                    If iEq > 0 Then
                        Dim sKey As String = sLine.Substring(0, iEq).Trim()
                        If String.Compare(sKey, "Reading", True) = 0 Then msReadingFile = BesideConfig(sLine.Substring(iEq + 1).Trim())
                        If String.Compare(sKey, "Command", True) = 0 Then msCommandFile = BesideConfig(sLine.Substring(iEq + 1).Trim())
                    End If
                Next
                If msCommandFile = "" Then msCommandFile = ConfigFile & ".cmd"
                If msReadingFile <> "" Then miStatus = 2
            Catch ex As Exception
                miStatus = 1
            End Try
            ReadDevice()
        End Sub

        ''' <summary>Sends the output (in %) to the instrument: it is written to the command file.</summary>
        Public Sub SendCmd(ByVal Value As Single)
            SyncLock moLock
                If PauseCommThread Or mbClosed Or miStatus = 1 Then Exit Sub
                Try
                    IO.File.WriteAllText(msCommandFile, Value.ToString(Globalization.CultureInfo.InvariantCulture) & vbCrLf)
                Catch ex As Exception
                    miStatus = 2
                End Try
            End SyncLock
        End Sub

        Public Sub CloseDevice()
            SyncLock moLock
                mbClosed = True
            End SyncLock
        End Sub

        ' Reads the instrument's reading file; a missing file or one without a number is no answer.
        Private Sub ReadDevice()
            If PauseCommThread Or mbClosed Or msReadingFile = "" Then Exit Sub
            Dim fValue As Single
            Try
                If Single.TryParse(IO.File.ReadAllText(msReadingFile).Trim(), Globalization.NumberStyles.Float, _
                    Globalization.CultureInfo.InvariantCulture, fValue) Then
                    mfPV = fValue
                    miStatus = 0
                Else
                    miStatus = 2
                End If
            Catch ex As Exception
                miStatus = 2
            End Try
        End Sub

        ' A name without a folder is taken from the config file's folder.
        Private Function BesideConfig(ByVal FileName As String) As String
            If FileName.IndexOf("\"c) >= 0 Or FileName.IndexOf("/"c) >= 0 Then Return FileName
            Return Left(msConfigFile, Math.Max(msConfigFile.LastIndexOf("\"c), msConfigFile.LastIndexOf("/"c)) + 1) & FileName
        End Function

    End Class
End Namespace
