Option Strict On
Option Explicit On
Namespace RalmeVo

Partial Public Class clsDataLogger

    ''' <summary>
    ''' Creates the PV and SP sample arrays of every loop of the unit, then loads the unit's trend
    ''' settings (pen position 0-7, colour, scale and sample rate) from its CONTROL file, where a
    ''' loop's TrendPosition names its pen (255: no pen). Units without a CONTROL file keep the
    ''' default settings.
    ''' </summary>
    Public Sub InitializeTrendSettings(ByVal Unit As Integer)
        Dim i, iPos As Integer
        Dim sFile, sText, sSect, sVal As String
        Try
            For i = 0 To 31
                If moDataArray(Unit, i) Is Nothing Then
                    moDataArray(Unit, i) = New clsDataArray(moLoops)
                    moDataArray(Unit, i).UnitNumber = Unit
                    moDataArray(Unit, i).LoopNumber = i
                End If
                If moSPArray(Unit, i) Is Nothing Then
                    moSPArray(Unit, i) = New clsDataArray(moLoops)
                    moSPArray(Unit, i).UnitNumber = Unit
                    moSPArray(Unit, i).LoopNumber = i
                End If
            Next

            sFile = WRITEDRIVE & "Active\CONTROL" & CStr(Unit) & ".CFG"
            If Not IO.File.Exists(sFile) Then Exit Sub
            sText = ReadTextFile(sFile)
            For i = 0 To 31
                If InStr(sText, "[" & Format(i, "00") & "]") = 0 Then Continue For
                sSect = GetLoopSection(sText, i)
                sVal = GetString(sSect, "TrendPosition")
                If Not IsNumeric(sVal) Then Continue For
                iPos = CInt(sVal)
                If iPos < 0 Or iPos > 7 Then Continue For
                moSettings.SelectedLoopNumber(Unit, iPos) = i
                sVal = GetString(sSect, "TrendColor")
                If IsNumeric(sVal) Then moSettings.DisplayColor(Unit, iPos) = System.Drawing.Color.FromKnownColor(CType(CInt(sVal), System.Drawing.KnownColor))
                sVal = GetString(sSect, "TrendHigh")
                If IsNumeric(sVal) Then moSettings.DisplayHigh(Unit, iPos) = CSng(sVal)
                sVal = GetString(sSect, "TrendLow")
                If IsNumeric(sVal) Then moSettings.DisplayLow(Unit, iPos) = CSng(sVal)
                sVal = GetString(sSect, "TrendSampleRate")
                If IsNumeric(sVal) Then moSettings.SampleRate(Unit, iPos) = CInt(sVal)
            Next
        Catch ex As Exception
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(B310CTRL.clsQUAVOVEXEventLogger.LogType.ErrorMessage, B310CTRL.clsQUAVOVEXEventLogger.LogTargets.FileOnly, ex.Message & ex.StackTrace)
        End Try
    End Sub

End Class
End Namespace
