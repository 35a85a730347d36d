Imports B310CTRL
Imports System.IO

Imports System.Management

''' <summary>
''' Appends CSV rows of optical pH module readings to OptoPHLog.csv on the first removable drive
''' other than A:, C: or D:. If no such drive is found at construction, every write for this
''' object's lifetime is skipped.
''' </summary>
Public Class clsOptopHLogger
    Private logFilePath As String
    Public Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Integer
    Private Const DRIVE_REMOVABLE As Integer = 2

    ''' <summary>
    ''' Writes the header line on every construction, so a file reused across runs gets one header
    ''' per run.
    ''' </summary>
    Public Sub New()
        logFilePath = ""

        Try
            Dim strDrive() As String
            Dim one As String

            strDrive = RalmeVo.GetDriveList()
            For Each one In strDrive
                ' 2 is the Win32 drive-type code for removable media, and only the first match in
                ' GetDriveList order is used.
                If RalmeVo.RemovableDriveType(one) = DRIVE_REMOVABLE AndAlso one <> "C:\" And one <> "D:\" And one <> "A:\" Then
                    logFilePath = one & "OptoPHLog.csv"
                    Exit For
                End If
            Next

            ' An empty path is the marker that WriteLogData and AppendLineToFile check to skip all
            ' logging.
            If logFilePath = "" Then
                MsgBox("No removable drive found - opto pH logger disbled.")
                Exit Sub
            End If

            Dim hdr As String
            hdr = "Timestamp,Sens Cur.,Ref Cur.,Mod Freq.,SampRate,Averaging,WDT Cfg.,Selftest,APL Cfg.,Sens Type,"
            hdr += "Echo Status,Op Mode,Unit ID,Ref Amp Low,Ref Amp High,Cal Par1,Cal Par2,Cal Par3,Cal Par4,Cal Par5,Cal Par6,"
            hdr += "Amplitude,Phase,Raw pH"
            AppendLineToFile(hdr)

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf + vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR: clsOptppHLogger-New")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row per call: the current time in GeneralDate format followed by 23 module values
    ''' in header order. Values pass through CStr, so they use the current culture's number format.
    ''' A Nothing module or a disabled logger writes nothing, and errors are shown in a message box
    ''' rather than thrown.
    ''' </summary>
    Public Sub WriteLogData(ByVal pHMod As clsB310HdwModule)
        Try
            If logFilePath = "" Then
                Exit Sub
            End If
            If pHMod Is Nothing Then
                Exit Sub
            End If
            'get pH module data

            Dim strData As String
            strData = FormatDateTime(Now, DateFormat.GeneralDate) & ","
            strData += CStr(pHMod.OptopHSensorCurrent) & ","
            strData += CStr(pHMod.OptopHReferenceCurrent) & ","
            strData += CStr(pHMod.OptopHModulationFreq) & ","
            strData += CStr(pHMod.OptopHSampleRate) & ","
            strData += CStr(pHMod.OptopHAveraging) & ","
            strData += CStr(pHMod.OptopHWDTConfig) & ","
            strData += CStr(pHMod.OptopHSelfTestConfig) & ","
            strData += CStr(pHMod.OptopHAPLConfig) & ","

            strData += CStr(pHMod.OptopHSensorType) & ","
            strData += CStr(pHMod.OptopHEchoStatus) & ","
            strData += CStr(pHMod.OptopHOperMode) & ","
            strData += CStr(pHMod.OptopHUnitID) & ","
            strData += CStr(pHMod.OptopHRefAmplitudeLow) & ","
            strData += CStr(pHMod.OptopHRefAmplitudeHigh) & ","
            strData += CStr(pHMod.OptopHCalParam1) & ","
            strData += CStr(pHMod.OptopHCalParam2) & ","
            strData += CStr(pHMod.OptopHCalParam3) & ","
            strData += CStr(pHMod.OptopHCalParam4) & ","
            strData += CStr(pHMod.OptopHCalParam5) & ","
            strData += CStr(pHMod.OptopHCalParam6) & ","

            strData += CStr(pHMod.Raw_Amp) & ","
            strData += CStr(pHMod.Raw_Phase) & ","
            strData += CStr(pHMod.Raw_OpH) & ","

            AppendLineToFile(strData)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Opens and closes the file for each line, so nothing stays buffered between writes. It
    ''' appends when the file exists and creates it otherwise, and any error, such as a removed
    ''' drive, is swallowed and the line is lost.
    ''' </summary>
    Private Sub AppendLineToFile(ByVal LineText As String)
        Dim fi As FileInfo
        Dim sw As StreamWriter = Nothing
        Try
            If logFilePath = "" Then
                Exit Sub
            End If

            fi = New FileInfo(logFilePath)
            If fi.Exists Then
                sw = fi.AppendText()
            Else
                sw = New StreamWriter(logFilePath)
            End If
            If sw IsNot Nothing Then
                sw.WriteLine(LineText)
            End If

        Catch ex As Exception
        Finally
            If sw IsNot Nothing Then
                sw.Close()
            End If
        End Try
    End Sub
End Class
