Option Strict Off
Option Explicit On

Namespace RalmeVo
''' <summary>
''' Trend screen (screen 3): the value (solid) and setpoint (dashed) of up to eight loops of the
''' unit over the last minutes, read from the data logger (GetLoggerData/GetSPData), each pen in
''' its colour and scaled to its low and high. A tap on a pen button selects the pen; its loop,
''' colour, high, low and sample rate are changed beside the chart and stored in the logger's
''' TrendSettings and, through ChangeTrendSettings, in the unit's CONTROL file. The chart is redrawn
''' every second.
''' </summary>
Public Class frmTrend
    Inherits System.Windows.Forms.Form
    Public UnitNumber As Integer
    Public Logger As clsDataLogger

    Friend picChart As PictureBox
    Friend btnPen(7) As Button
    Friend WithEvents cboLoop As ComboBox
    Friend WithEvents btnColor As Button
    Friend WithEvents txtHigh As TextBox
    Friend WithEvents txtLow As TextBox
    Friend WithEvents txtRate As TextBox
    Friend WithEvents btnSpan As Button
    Private lblAxHigh, lblAxLow, lblTimeL As Label
    Private WithEvents tmrUpdate As Timer

    ''' <summary>
    ''' The pen whose settings are shown beside the chart.
    ''' </summary>
    Friend miPen As Integer = 0
    ''' <summary>
    ''' Loop number of each cboLoop item; item 0 is no loop (255).
    ''' </summary>
    Private miLoopItems As New List(Of Integer)
    Private mbFilling As Boolean = False
    Private Shared ReadOnly mcColors() As KnownColor = {KnownColor.Red, KnownColor.Blue, KnownColor.Green, KnownColor.DeepPink, KnownColor.Orange, KnownColor.DarkCyan, KnownColor.Purple, KnownColor.Brown, KnownColor.Black, KnownColor.Gold}
    Private Shared ReadOnly miSpans() As Integer = {10, 60, 720}

    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sLabels() As String = {RM.Rs("LPS"), RM.Rs("TRCLR"), RM.Rs("TRHI"), RM.Rs("TRLO"), RM.Rs("TRRATE"), RM.Rs("TRSPN")}
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = clrFormBack
        Me.ControlBox = False
        PositionScreen(Me)
        picChart = New PictureBox With {.Location = New Point(62, 8), .Size = New Size(480, 390), .BackColor = Color.White, .BorderStyle = BorderStyle.FixedSingle}
        lblAxHigh = New Label With {.Location = New Point(2, 8), .Size = New Size(58, 20), .Font = stbFont, .TextAlign = ContentAlignment.TopRight}
        lblAxLow = New Label With {.Location = New Point(2, 378), .Size = New Size(58, 20), .Font = stbFont, .TextAlign = ContentAlignment.BottomRight}
        lblTimeL = New Label With {.Location = New Point(62, 400), .Size = New Size(120, 20), .Font = stbFont}
        Dim lblTimeR As New Label With {.Location = New Point(482, 400), .Size = New Size(60, 20), .Font = stbFont, .TextAlign = ContentAlignment.TopRight, .Text = "0"}
        Me.Controls.AddRange(New Control() {picChart, lblAxHigh, lblAxLow, lblTimeL, lblTimeR})
        For i = 0 To 7
            btnPen(i) = New Button With {.Name = "btnPen" & i, .Tag = i, .Font = stbFont, .Size = New Size(118, 38), .Location = New Point(550 + (i Mod 2) * 122, 8 + (i \ 2) * 42), .BackColor = clrButtonDefaultBack}
            AddHandler btnPen(i).Click, AddressOf btnPen_Click
            Me.Controls.Add(btnPen(i))
        Next
        For i = 0 To 5
            Me.Controls.Add(New Label With {.Text = sLabels(i), .Font = stbFont, .Location = New Point(550, 184 + i * 38), .Size = New Size(100, 34), .TextAlign = ContentAlignment.MiddleLeft})
        Next
        cboLoop = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Font = sFont, .Location = New Point(652, 186), .Size = New Size(138, 30)}
        btnColor = New Button With {.Location = New Point(652, 222), .Size = New Size(138, 32)}
        txtHigh = New TextBox With {.Font = sFont, .Location = New Point(652, 262), .Size = New Size(138, 30), .ReadOnly = True, .BackColor = clrTextDefaultBack}
        txtLow = New TextBox With {.Font = sFont, .Location = New Point(652, 300), .Size = New Size(138, 30), .ReadOnly = True, .BackColor = clrTextDefaultBack}
        txtRate = New TextBox With {.Font = sFont, .Location = New Point(652, 338), .Size = New Size(138, 30), .ReadOnly = True, .BackColor = clrTextDefaultBack}
        btnSpan = New Button With {.Font = sFont, .Location = New Point(652, 374), .Size = New Size(138, 32), .BackColor = clrButtonDefaultBack}
        Me.Controls.AddRange(New Control() {cboLoop, btnColor, txtHigh, txtLow, txtRate, btnSpan})
        tmrUpdate = New Timer With {.Interval = 1000}
    End Sub

    Private Sub frmTrend_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        FillScreen()
        tmrUpdate.Enabled = True
    End Sub

    Private Sub frmTrend_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        tmrUpdate.Enabled = False
    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrUpdate.Tick
        DrawTrend()
    End Sub

    ''' <summary>
    ''' Called by frmMain when the shown unit changes.
    ''' </summary>
    Public Sub ChangeUnitUpdate(ByVal NewUnit As Integer)
        UnitNumber = NewUnit
        FillScreen()
    End Sub

    ''' <summary>
    ''' Lists the unit's active loops and shows the selected pen's settings.
    ''' </summary>
    Private Sub FillScreen()
        Dim i As Integer
        Try
            mbFilling = True
            If Logger.TrendSettings.TimeAxisMins(UnitNumber) <= 0 Then Logger.TrendSettings.TimeAxisMins(UnitNumber) = miSpans(0)
            cboLoop.Items.Clear()
            miLoopItems.Clear()
            cboLoop.Items.Add(RM.Rs("NONE"))
            miLoopItems.Add(255)
            For i = 0 To 31
                If goLoops(UnitNumber, i) IsNot Nothing AndAlso goLoops(UnitNumber, i).Active Then
                    cboLoop.Items.Add(goLoops(UnitNumber, i).LpName)
                    miLoopItems.Add(i)
                End If
            Next
            With Logger.TrendSettings
                cboLoop.SelectedIndex = Math.Max(0, miLoopItems.IndexOf(.SelectedLoopNumber(UnitNumber, miPen)))
                btnColor.BackColor = .DisplayColor(UnitNumber, miPen)
                txtHigh.Text = CStr(.DisplayHigh(UnitNumber, miPen))
                txtLow.Text = CStr(.DisplayLow(UnitNumber, miPen))
                txtRate.Text = CStr(.SampleRate(UnitNumber, miPen))
                btnSpan.Text = CStr(.TimeAxisMins(UnitNumber))
                lblTimeL.Text = "-" & CStr(.TimeAxisMins(UnitNumber))
            End With
            mbFilling = False
            DrawTrend()
        Catch ex As Exception
            mbFilling = False
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Trend-FillScreen")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Draws every pen with a loop on a new chart image: one point per sample rate (at most one a
    ''' pixel) from now back over the time span, the newest at the right edge, the value between
    ''' low (bottom) and high (top). "No Data" breaks the line. The pen buttons show each pen's loop
    ''' and value.
    ''' </summary>
    Friend Sub DrawTrend()
        Dim iPen, iLoop, iStep, iSpan As Integer
        Dim t As Long
        Dim w As Integer = picChart.ClientSize.Width
        Dim h As Integer = picChart.ClientSize.Height
        Dim bmp As New Bitmap(w, h)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Try
            g.Clear(Color.White)
            For iPen = 1 To 3
                g.DrawLine(Pens.LightGray, 0, CInt(h * iPen / 4), w, CInt(h * iPen / 4))
                g.DrawLine(Pens.LightGray, CInt(w * iPen / 4), 0, CInt(w * iPen / 4), h)
            Next
            iSpan = Logger.TrendSettings.TimeAxisMins(UnitNumber) * 60
            For iPen = 0 To 7
                With Logger.TrendSettings
                    iLoop = .SelectedLoopNumber(UnitNumber, iPen)
                    btnPen(iPen).ForeColor = .DisplayColor(UnitNumber, iPen)
                    btnPen(iPen).BackColor = IIf(iPen = miPen, Color.White, clrButtonDefaultBack)
                    If iPen = miPen Then
                        lblAxHigh.Text = CStr(.DisplayHigh(UnitNumber, iPen))
                        lblAxLow.Text = CStr(.DisplayLow(UnitNumber, iPen))
                        lblAxHigh.ForeColor = .DisplayColor(UnitNumber, iPen)
                        lblAxLow.ForeColor = .DisplayColor(UnitNumber, iPen)
                    End If
                    If iLoop < 0 Or iLoop > 31 OrElse goLoops(UnitNumber, iLoop) Is Nothing Then
                        btnPen(iPen).Text = CStr(iPen + 1) & " " & RM.Rs("NONE")
                        Continue For
                    End If
                    btnPen(iPen).Text = CStr(iPen + 1) & " " & goLoops(UnitNumber, iLoop).LpName & vbCrLf & Logger.GetLoggerData(UnitNumber, iLoop, 0)
                    iStep = Math.Max(Logger.GetLogInterval(UnitNumber, iLoop), CInt(Math.Ceiling(iSpan / w)))
                    Dim pvPts As New List(Of PointF)
                    Dim spPts As New List(Of PointF)
                    Dim oPv As New Pen(.DisplayColor(UnitNumber, iPen), 2)
                    Dim oSp As New Pen(.DisplayColor(UnitNumber, iPen), 1) With {.DashStyle = Drawing2D.DashStyle.Dash}
                    For t = 0 To iSpan Step iStep
                        AddPoint(g, oPv, pvPts, Logger.GetLoggerData(UnitNumber, iLoop, t), t, iSpan, iPen, w, h)
                        AddPoint(g, oSp, spPts, Logger.GetSPData(UnitNumber, iLoop, t), t, iSpan, iPen, w, h)
                    Next
                    AddPoint(g, oPv, pvPts, "No Data", 0, iSpan, iPen, w, h)
                    AddPoint(g, oSp, spPts, "No Data", 0, iSpan, iPen, w, h)
                    oPv.Dispose()
                    oSp.Dispose()
                End With
            Next
            g.Dispose()
            If picChart.Image IsNot Nothing Then picChart.Image.Dispose()
            picChart.Image = bmp
        Catch ex As Exception
            g.Dispose()
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the value sVal, t seconds back, to the line in pts; "No Data" draws the line so far
    ''' and starts a new one.
    ''' </summary>
    Private Sub AddPoint(ByVal g As Graphics, ByVal oPen As Pen, ByVal pts As List(Of PointF), ByVal sVal As String, ByVal t As Long, ByVal iSpan As Integer, ByVal iPen As Integer, ByVal w As Integer, ByVal h As Integer)
        Dim sngHi, sngLo, y As Single
        If IsNumeric(sVal) Then
            sngHi = Logger.TrendSettings.DisplayHigh(UnitNumber, iPen)
            sngLo = Logger.TrendSettings.DisplayLow(UnitNumber, iPen)
            If sngHi = sngLo Then sngHi = sngLo + 1
            y = (h - 1) - (CSng(sVal) - sngLo) / (sngHi - sngLo) * (h - 1)
            y = Math.Max(-1, Math.Min(h, y))
            pts.Add(New PointF((w - 1) - CSng(t) / iSpan * (w - 1), y))
        Else
            If pts.Count > 1 Then g.DrawLines(oPen, pts.ToArray())
            If pts.Count = 1 Then g.DrawRectangle(oPen, pts(0).X - 1, pts(0).Y - 1, 2, 2)
            pts.Clear()
        End If
    End Sub

    Private Sub btnPen_Click(ByVal sender As Object, ByVal e As EventArgs)
        miPen = CInt(CType(sender, Button).Tag)
        FillScreen()
    End Sub

    ''' <summary>
    ''' Stores the selected pen's settings for its loop in the CONTROL file.
    ''' </summary>
    Private Sub SavePen()
        Dim iLoop As Integer = Logger.TrendSettings.SelectedLoopNumber(UnitNumber, miPen)
        If iLoop >= 0 And iLoop < 32 Then ChangeTrendSettings(UnitNumber, iLoop, miPen)
    End Sub

    ''' <summary>
    ''' Puts the chosen loop on the selected pen with the loop's own trend colour and range. The
    ''' pen's earlier loop is stored without a pen, and another pen showing the chosen loop is
    ''' cleared, since a loop has one TrendPosition.
    ''' </summary>
    Private Sub cboLoop_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboLoop.SelectedIndexChanged
        Dim i, iOld, iNew As Integer
        If mbFilling Or cboLoop.SelectedIndex < 0 Then Exit Sub
        Try
            With Logger.TrendSettings
                iOld = .SelectedLoopNumber(UnitNumber, miPen)
                iNew = miLoopItems(cboLoop.SelectedIndex)
                If iOld = iNew Then Exit Sub
                If iOld >= 0 And iOld < 32 Then ChangeTrendSettings(UnitNumber, iOld, 255)
                For i = 0 To 7
                    If i <> miPen And .SelectedLoopNumber(UnitNumber, i) = iNew Then .SelectedLoopNumber(UnitNumber, i) = 255
                Next
                .SelectedLoopNumber(UnitNumber, miPen) = iNew
                If iNew < 32 Then
                    If goLoops(UnitNumber, iNew).TrendColor > 0 Then .DisplayColor(UnitNumber, miPen) = Color.FromKnownColor(goLoops(UnitNumber, iNew).TrendColor)
                    If goLoops(UnitNumber, iNew).TrendHighLimit > goLoops(UnitNumber, iNew).TrendLowLimit Then
                        .DisplayHigh(UnitNumber, miPen) = goLoops(UnitNumber, iNew).TrendHighLimit
                        .DisplayLow(UnitNumber, miPen) = goLoops(UnitNumber, iNew).TrendLowLimit
                    End If
                    ' Sends the pen's sample rate to the new loop's buffers.
                    .SampleRate(UnitNumber, miPen) = .SampleRate(UnitNumber, miPen)
                End If
            End With
            SavePen()
            FillScreen()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Trend-Loop")
            If Not EvLogger Is Nothing Then EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Errors, clsQUAVOVEXEventLogger.LogTargets.File, ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Each tap gives the pen the next colour of the list.
    ''' </summary>
    Private Sub btnColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnColor.Click
        Dim i As Integer = Array.IndexOf(mcColors, Logger.TrendSettings.DisplayColor(UnitNumber, miPen).ToKnownColor)
        Logger.TrendSettings.DisplayColor(UnitNumber, miPen) = Color.FromKnownColor(mcColors((i + 1) Mod mcColors.Length))
        SavePen()
        FillScreen()
    End Sub

    ''' <summary>
    ''' Opens the number pad on a setting box and returns True when it holds a number afterwards.
    ''' </summary>
    Private Function EnterNumber(ByVal txtBox As TextBox, ByVal sTitle As String, ByVal dMin As Double, ByVal dMax As Double) As Boolean
        Dim frmT As New frmInNumber
        Dim sOld As String = txtBox.Text
        frmT.Visible = False
        frmT.SetMasterCtl(txtBox)
        frmT.SetUnitLoop(UnitNumber, 255)
        frmT.SetChangeItem(255)
        frmT.SetExistingValue(sTitle, txtBox.Text)
        If dMax > dMin Then frmT.SetLimits(dMin, dMax)
        frmT.ShowDialog()
        frmT.Dispose()
        Return IsNumeric(txtBox.Text) And txtBox.Text <> sOld
    End Function

    Private Sub txtHigh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtHigh.Click
        If EnterNumber(txtHigh, RM.Rs("TRHI"), 0, 0) Then
            Logger.TrendSettings.DisplayHigh(UnitNumber, miPen) = CSng(txtHigh.Text)
            SavePen()
        End If
        FillScreen()
    End Sub

    Private Sub txtLow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtLow.Click
        If EnterNumber(txtLow, RM.Rs("TRLO"), 0, 0) Then
            Logger.TrendSettings.DisplayLow(UnitNumber, miPen) = CSng(txtLow.Text)
            SavePen()
        End If
        FillScreen()
    End Sub

    ''' <summary>
    ''' 5 to 60 s: the logger ticks every 5 s and keeps 8640 samples.
    ''' </summary>
    Private Sub txtRate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtRate.Click
        If EnterNumber(txtRate, RM.Rs("TRRATE"), 5, 60) Then
            Logger.TrendSettings.SampleRate(UnitNumber, miPen) = CInt(txtRate.Text)
            SavePen()
        End If
        FillScreen()
    End Sub

    ''' <summary>
    ''' Each tap shows the next time span (minutes).
    ''' </summary>
    Private Sub btnSpan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSpan.Click
        Dim i As Integer = Array.IndexOf(miSpans, Logger.TrendSettings.TimeAxisMins(UnitNumber))
        Logger.TrendSettings.TimeAxisMins(UnitNumber) = miSpans((i + 1) Mod miSpans.Length)
        FillScreen()
    End Sub
End Class
End Namespace
