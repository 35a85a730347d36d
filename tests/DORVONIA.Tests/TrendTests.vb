Imports System.Drawing

''' <summary>
''' The trend screen's two jobs through the running program (AppFixture): the chart draws a loop's
''' logged change, and a pen's settings are stored (TrendSettings, CONTROL0.CFG) and come back.
''' </summary>
<Collection("App")>
Public Class TrendTests
    Private ReadOnly App As AppFixture
    Private ReadOnly sCfg As String

    Public Sub New(ByVal oFixture As AppFixture)
        App = oFixture
        sCfg = App.WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG"
    End Sub

    <Fact>
    Public Sub ChartDrawsTheRtdChangeOfTheTempLoop()
        Dim sOld As String = IO.File.ReadAllText(sCfg)
        Try
            Dim f As frmTrend = OpenTrend()
            App.OnUi(Sub()
                         AppFixture.Tap(f.btnPen(5))
                         f.cboLoop.SelectedIndex = f.cboLoop.Items.IndexOf("Temp")
                     End Sub)
            ' The last half minute logged at 37 (an earlier test's excursion may still be in it).
            Assert.True(App.WaitFor(AddressOf LastHalfMinuteAt37, 60), "37 logged")
            Dim dChange As Date = Now
            SetRtd("45.0")
            Assert.True(App.WaitFor(Function() gobjLogger.GetLoggerData(0, 1, 5) = "45.0", 20), "45 logged")
            Dim tOld As Integer = CInt((Now - dChange).TotalSeconds) + 10
            Dim bmp As Bitmap = App.OnUi(Function()
                                             f.DrawTrend()
                                             Return New Bitmap(f.picChart.Image)
                                         End Function)
            Dim iColor As Integer = App.OnUi(Function() gobjLogger.TrendSettings.DisplayColor(0, 5).ToArgb())
            ' Scale 0-80 (the Temp loop's trend range), span 10 min, newest at the right edge.
            Dim fValues = Function(x As Integer) Enumerable.Range(0, bmp.Height).Where(Function(y) bmp.GetPixel(x, y).ToArgb() = iColor).Select(Function(y) 80.0 * (bmp.Height - 1 - y) / (bmp.Height - 1)).ToList()
            Dim lNew = fValues(bmp.Width - 3)
            Dim lOld = fValues(CInt((bmp.Width - 1) - tOld / 600.0 * (bmp.Width - 1)))
            Assert.Contains(lNew, Function(v) Math.Abs(v - 45) < 1)
            Assert.Contains(lOld, Function(v) Math.Abs(v - 37) < 1)
            Assert.DoesNotContain(lOld, Function(v) Math.Abs(v - 45) < 1)
        Finally
            SetRtd("37.0")
            Restore(sOld, 5)
        End Try
    End Sub

    <Fact>
    Public Sub ShorterSampleRateKeepsTheNewestSamples()
        Assert.True(App.WaitFor(AddressOf LastHalfMinuteAt37, 60), "37 logged")
        ' 5 s to 10 s and back: each 10 s sample stands twice, the newest too (no "No Data" gap).
        Dim asData As String() = App.OnUi(Function()
                                              gobjLogger.SetLogInterval(0, 1, 10)
                                              gobjLogger.SetLogInterval(0, 1, 5)
                                              Return {gobjLogger.GetLoggerData(0, 1, 5), gobjLogger.GetLoggerData(0, 1, 10)}
                                          End Function)
        Assert.Equal({"37.0", "37.0"}, asData)
    End Sub

    <Fact>
    Public Sub SampleRateChangeByHalfAStepResamplesByThatRatio()
        ' Temp setpoints 31 to 36 logged 10 s apart in a buffer of the test's own.
        Dim oTemp As B310CTRL.clsB310Loop = goLoops(0, 1)
        Dim fOld As Single = oTemp.SetPoint
        Dim oArr As New clsDataArray(goLoops) With {.UnitNumber = 0, .LoopNumber = 1, .LogInterval = 10}
        Try
            For i As Integer = 31 To 36
                oTemp.SetPoint = i
                oArr.LogSP()
                oArr.LogSP()
            Next
        Finally
            oTemp.SetPoint = fOld
        End Try
        ' 15 s: 30 s back is the sample 30 s old (34), 60 s back the oldest (31).
        oArr.LogInterval = 15
        Assert.Equal({"36.0", "34.0", "31.0"}, {oArr.GetLoggerData(15), oArr.GetLoggerData(30), oArr.GetLoggerData(60)})
        ' Back to 10 s: each takes the next older 15 s sample, 20 s back the 30 s one (34) and
        ' 50 s back the 60 s one (31).
        oArr.LogInterval = 10
        Assert.Equal({"34.0", "31.0"}, {oArr.GetLoggerData(20), oArr.GetLoggerData(50)})
    End Sub

    <Fact>
    Public Sub PenSettingsAreStoredAndKeptAfterReopeningAndRestart()
        Dim sOld As String = IO.File.ReadAllText(sCfg)
        Try
            Dim f As frmTrend = OpenTrend()
            App.OnUi(Sub()
                         AppFixture.Tap(f.btnPen(6))
                         f.cboLoop.SelectedIndex = f.cboLoop.Items.IndexOf("Agit")
                         f.cboLoop.SelectedIndex = f.cboLoop.Items.IndexOf("DO")
                         AppFixture.Tap(f.btnColor)
                     End Sub)
            EnterNumber(f.txtHigh, "150")
            EnterNumber(f.txtRate, "20")
            Dim iColor As Integer = App.OnUi(Function() f.btnColor.BackColor.ToKnownColor())

            App.OnUi(Sub() AppFixture.Tap(App.Main.btnMain))
            f = OpenTrend()
            App.OnUi(Sub() AppFixture.Tap(f.btnPen(6)))
            Assert.Equal({"DO", "150", "20"}, App.OnUi(Function() {f.cboLoop.Text, f.txtHigh.Text, f.txtRate.Text}))
            Assert.Equal(iColor, App.OnUi(Function() CInt(f.btnColor.BackColor.ToKnownColor())))
            Assert.Equal(20, App.OnUi(Function() gobjLogger.GetLogInterval(0, 5)))

            Assert.Equal({"6", CStr(iColor), "150", "20"}, {"TrendPosition", "TrendColor", "TrendHigh", "TrendSampleRate"}.Select(Function(k) GetDBValue(0, 5, k)))
            Assert.Equal("255", GetDBValue(0, 0, "TrendPosition"))
            ' A restart's logger reads the pen back from CONTROL0.CFG.
            Dim oLogger As clsDataLogger = App.OnUi(Function() New clsDataLogger(goLoops))
            Try
                Assert.Equal(5, oLogger.TrendSettings.SelectedLoopNumber(0, 6))
                Assert.Equal(150.0F, oLogger.TrendSettings.DisplayHigh(0, 6))
                Assert.Equal(20, oLogger.TrendSettings.SampleRate(0, 6))
                Assert.Equal(iColor, CInt(oLogger.TrendSettings.DisplayColor(0, 6).ToKnownColor()))
            Finally
                oLogger.Dispose()
            End Try
        Finally
            Restore(sOld, 6)
        End Try
    End Sub

    Private Function OpenTrend() As frmTrend
        App.OnUi(Sub() If Not TypeOf CurrentForm Is frmTrend Then AppFixture.Tap(App.Main.btnTrend))
        Assert.True(App.WaitFor(Function() TypeOf CurrentForm Is frmTrend), "trend screen")
        Return App.OnUi(Function() CType(CurrentForm, frmTrend))
    End Function

    ' Taps a setting box and enters sValue on the number pad it opens.
    Private Sub EnterNumber(ByVal txtBox As TextBox, ByVal sValue As String)
        App.Pad(txtBox, sValue)
        Assert.True(App.WaitFor(Function() txtBox.Text = sValue), sValue)
    End Sub

    ' The last half minute of the Temp loop was logged at 37 (6 samples, 5 s apart).
    Private Function LastHalfMinuteAt37() As Boolean
        Return Enumerable.Range(1, 6).All(Function(i) gobjLogger.GetLoggerData(0, 1, i * 5) = "37.0")
    End Function

    Private Sub SetRtd(ByVal sValue As String)
        App.SetInput("rtd_c", sValue)
    End Sub

    ' Puts the CONTROL file, the pen, the loops' intervals and trend ranges and the screen back.
    Private Sub Restore(ByVal sOld As String, ByVal iPen As Integer)
        App.OnUi(Sub()
                     IO.File.WriteAllText(sCfg, sOld)
                     gobjLogger.TrendSettings.SelectedLoopNumber(0, iPen) = 255
                     For i = 0 To 7
                         If goLoops(0, i) Is Nothing Then Continue For
                         gobjLogger.SetLogInterval(0, i, 5)
                         goLoops(0, i).TrendHighLimit = CDbl(GetDBValue(0, i, "TrendHigh"))
                         goLoops(0, i).TrendLowLimit = CDbl(GetDBValue(0, i, "TrendLow"))
                     Next
                     AppFixture.Tap(App.Main.btnMain)
                 End Sub)
    End Sub
End Class
