Option Strict On
Option Explicit On
Namespace RalmeVo

Partial Public Class clsDataLogger

    ''' <summary>
    ''' Pen colours (0-7) of a pen that has none stored.
    ''' </summary>
    Private Shared ReadOnly mcPenColors() As System.Drawing.KnownColor = {System.Drawing.KnownColor.Red, System.Drawing.KnownColor.Blue, System.Drawing.KnownColor.Green, System.Drawing.KnownColor.DeepPink, System.Drawing.KnownColor.Orange, System.Drawing.KnownColor.DarkCyan, System.Drawing.KnownColor.Purple, System.Drawing.KnownColor.Brown}

    ''' <summary>
    ''' Creates the PV and SP sample arrays of every loop of the unit, or clears them when they
    ''' exist (trend data of an earlier configuration is removed), sets the unit's eight pens to
    ''' no loop (255) with their default colour, a 0-100 scale and 5 s, then loads the pens from
    ''' its CONTROL file: an active loop's TrendPosition 0-7 names its pen, with its TrendColor
    ''' (KnownColor number), TrendHigh, TrendLow and TrendSampleRate. Units without a CONTROL file
    ''' keep the default pens.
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
            ResetAllDataArrays(Unit)
            For iPos = 0 To 7
                ' The loop is cleared first, so the sample rate below is no longer sent to the
                ' pen's earlier loop.
                moSettings.SelectedLoopNumber(Unit, iPos) = 255
                moSettings.DisplayColor(Unit, iPos) = System.Drawing.Color.FromKnownColor(mcPenColors(iPos))
                moSettings.DisplayHigh(Unit, iPos) = 100
                moSettings.DisplayLow(Unit, iPos) = 0
                moSettings.SampleRate(Unit, iPos) = 5
            Next

            sFile = WRITEDRIVE & "Active\CONTROL" & CStr(Unit) & ".CFG"
            If Not IO.File.Exists(sFile) Then Exit Sub
            sText = ReadTextFile(sFile)
            For i = 0 To 31
                If InStr(sText, "[" & Format(i, "00") & "]") = 0 Then Continue For
                sSect = GetLoopSection(sText, i)
                If GetString(sSect, "Active") <> "1" Then Continue For
                sVal = GetString(sSect, "TrendPosition")
                If Not IsNumeric(sVal) Then Continue For
                iPos = CInt(sVal)
                If iPos < 0 Or iPos > 7 Then Continue For
                moSettings.SelectedLoopNumber(Unit, iPos) = i
                sVal = GetString(sSect, "TrendColor")
                If IsNumeric(sVal) AndAlso CInt(sVal) > 0 Then moSettings.DisplayColor(Unit, iPos) = System.Drawing.Color.FromKnownColor(CType(CInt(sVal), System.Drawing.KnownColor))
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
