' Groups the screen index constants, the kernel32 calls for INI files and system time, and the
' startup helpers that show the splash screen, set gsMainDir and end the program. ShowSplash and
' SetMainDirectory catch their own errors. They show the message and stack trace in a box, and
' also write it to the event log once EvLogger exists.
Imports System.Runtime.InteropServices
Namespace RalmeVo
Module modForms

    ''' <summary>
    ''' Screen indices are not contiguous (13, 14 and 16 to 19 are skipped), so a new screen must
    ''' take a value none of these already uses.
    ''' </summary>
    Public Const ISUMMARY = 0, ICALIBRATION = 1, ICASCADE = 2, ITREND = 3

    Public Const IPUMP = 4, IALMSUM = 5, IALMSET = 6, IALMCUR = 7, IALMHIS = 8

    Public Const ISETUP1 = 9, ISETUP2 = 10

    Public Const IGAUGE = 11

    Public Const ISTERIL = 12

    Public Const IHDW = 20, ILPTYPE = 21, ILIMITS = 22, IGAINS = 23, IINPUTS = 24
    Public Const IOUTPUTS = 25, IGASMIX = 26

    Public Const ICIP = 15  'import/export recipe

    Public Const ICOMMON = 30

    Public Const ILRGCHARS = 50, ISMLCHARS = 51, INUMBERS = 52, IALMMSG = 53

    ''' <summary>
    ''' SetSystemTime takes SYSTEMTIME by reference, so that structure's field order and widths must
    ''' match the kernel32 layout.
    ''' </summary>
    Private Declare Function SetSystemTime Lib "kernel32" _
        (ByRef lpSystemTime As SYSTEMTIME) As Long

    ''' <summary>
    ''' The ANSI entry point copies the value into lpReturnedString, so the caller must pass a
    ''' string already padded to at least nSize characters. The result is the number of characters
    ''' copied, which the caller uses to trim the padding.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Long

    ''' <summary>
    ''' The whole section comes back as key=value entries separated by null characters, with two
    ''' nulls at the end.
    ''' </summary>
    Public Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, _
                         ByVal lpReturnedString As String, _
                         ByVal nSize As Integer, _
                         ByVal lpFileName As String) As Long


    Public Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Long

    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
             (ByVal lpApplicationName As String, _
             ByVal lpKeyName As String, _
             ByVal lpString As String, _
             ByVal lpFileName As String) As Long


    Declare Sub GetSystemTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME)

    Public Declare Function GetSystemTimeAdjustment Lib "kernel32" _
    (ByRef lpTimeAdjustment As Integer, _
    ByRef lpTimeIncrement As Integer, _
    ByRef lpTimeAdjustmentDisabled As Boolean) As Long


    Public Declare Function SetSystemTimeAdjustment Lib "kernel32" _
    (ByVal dwTimeAdjustment As Long, _
    ByVal bTimeAdjustmentDisabled As Boolean) As Long

    ''' <summary>
    ''' Holds one loop type's default alarm limits, setpoint and display ranges, PID gains,
    ''' normalizing constant and deadband.
    ''' </summary>
    Public Structure DefSetting
        Dim LoopType As Integer
        Dim ABSHigh As Double, ABSLow As Double
        Dim DEVHigh As Double, DEVLow As Double
        Dim SetHigh As Double, SetLow As Double
        Dim DispHigh As Double, DispLow As Double
        Dim PGain As Double, IGain As Double, DGain As Double
        Dim NormConst As Double, DeadBand As Double

    End Structure


    ''' <summary>
    ''' Eight 16-bit fields in this exact order make up the Win32 SYSTEMTIME layout, and reordering
    ''' them would scramble the marshalled date.
    ''' </summary>
    Public Structure SYSTEMTIME 'The type required by the above functions.
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure


    Sub ShowSplash()
        'Purpose: Display the splash screen with company logo
        'Called from: Form Load()
        'Calls: None

        Try
            ' ShowDialog blocks until the splash form closes. The form is then disposed and the
            ' global is cleared, so no caller reaches a disposed form through newSp1.
            newSp1 = New frmSplash
            newSp1.ShowDialog()
            newSp1.Dispose()
            newSp1 = Nothing
        Catch err As Exception
            MsgBox(err.Message & vbCrLf & vbCrLf & err.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-ShowSplash")
            ' At startup EvLogger may not be created yet, so only the message box reports the
            ' error in that case.
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.File, err.Message + err.StackTrace)
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Always sets gsMainDir to READDRIVE &amp; "DORVONIA\". The end-character check adds a backslash only when
    ''' one is missing.
    ''' </summary>
    Public Sub SetMainDirectory()
        'Purpose: Sets the main directory to load files
        'Called from: Form Load()
        'Calls: None
        Try
            Dim sPath As String = ""
            Dim end_ch As String

            sPath = READDRIVE & "DORVONIA"

            ' Mid$ starting at Len(sPath) returns the last character. With READDRIVE "C:\", sPath
            ' is "C:\DORVONIA" and ends in "A", so "\" is appended, giving "C:\DORVONIA\".
            end_ch = Mid$(sPath, Len(sPath))
            If (end_ch = "\") Then
            Else
                sPath = sPath & "\"
            End If
            gsMainDir = sPath


        Catch err As Exception
            MsgBox(err.Message & vbCrLf & vbCrLf & err.StackTrace, MsgBoxStyle.Critical, "ERROR:ModForms-SetMainDir")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.File, err.Message + err.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' End stops the process at once, and form closing handlers do not run, so anything that must
    ''' be saved has to be saved before this call.
    ''' </summary>
    Public Sub EndProgram()
        End
    End Sub

    Private Sub Notes()

        'END OF PROCEDURE
    End Sub

End Module
End Namespace
