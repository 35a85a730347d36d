' Builds and fills in the gauge form for one loop, whose index is the LoopNumber property. On load
' it reads the loop's setpoint limits, positions the form and runs the setup helpers in a fixed
' order. It then adds a hidden back panel, decides whether the totaliser controls appear, and
' applies the loop's current control mode. Each step catches its own exceptions, shows the message
' and stack trace in a message box and logs it when EvLogger exists, so a failing step does not
' stop the form from opening. UpdateBar and UpdateBar1 paint vertical fill bars straight onto a
' panel's surface.
Imports CGDispCTRL
Imports System.Math
Imports B310CTRL

Namespace RalmeVo
Partial Public Class frmGauge
    Inherits System.Windows.Forms.Form

#Region "Variables and Property Procedures"

    ''' <summary>
    ''' Passed to GetDBValue during Load, so it must be set before the form is shown.
    ''' </summary>
    Public Property UnitNumber() As Integer
        Get
            Return m_UnitNumber
        End Get
        Set(ByVal Value As Integer)
            m_UnitNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Second index into goLoops(0, ...) everywhere in this form; it must be set before Load or the
    ''' lookups use the default 0.
    ''' </summary>
    Public Property LoopNumber() As Integer
        Get
            Return m_LoopNumber
        End Get
        Set(ByVal Value As Integer)
            m_LoopNumber = Value
        End Set
    End Property

#End Region

#Region "Initialization"
    ''' <summary>
    ''' Runs once when the form is first shown; the order matters because later helpers read the
    ''' loop and the form's size as left by earlier steps.
    ''' </summary>
    Private Sub frmGauge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim HighLimit, LowLimit As String

            '---------------------------------------------
            'Write message to the Event Logger
            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.InformationEvent, clsQUAVOVEXEventLogger.LogTargets.File, "frmGauge Load")
            End If
            '---------------------------------------------

            LowLimit = GetDBValue(m_UnitNumber, m_LoopNumber, "SetpointLowLimit")
            HighLimit = GetDBValue(m_UnitNumber, m_LoopNumber, "SetpointHighLimit")

            lblCVLowLim.Text = LowLimit
            lblCVHighLim.Text = HighLimit
            '-- If we have a PSIP5, change the setpoint limits to 0 to 100
            '-- and the labels on screen to Low Range and Hi Range
            If goLoops(0, m_LoopNumber).LoopType = LpTypes.lpPSIP5 Then
                LowLimit = 0
                lblCVLowLim.Text = "0.0"
                HighLimit = 100
                lblCVHighLim.Text = "100.0"
                lblSetLow.Text = "Low Range"
                lblSetHigh.Text = "High Range"
            End If
            ' AddBackButton later places Panel3 from the form's Width and Height as they are after
            ' this call.
            PositionScreen(Me)

            SetupControls()
            ShowGains()
            ShowLimits()
            ShowDecPlaces()
            ShowPWM()


            AddBackButton()
            ShowAddDelButton()

            '---------------------------------------------
            '-- Change the control mode button in
            '-- case we are in calibration
            '---------------------------------------------
            iCtlMode = goLoops(0, m_LoopNumber).ControlMode
            ' The mode is read from the loop rather than assumed, so the mode buttons match the
            ' loop's state when the form opens.
            ChangeCtlMode(iCtlMode)

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Load")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Applies the shared font, centred text and localised captions (RM.Rs keys) to the mode
    ''' buttons and labels; cmdFoam, cmdWetOn and cmdWetOff get a font and alignment here but no
    ''' text.
    ''' </summary>
    Private Sub SetupControls()
        Try
            cmdOFF.Font = s16Font
            cmdAuto.Font = s16Font
            cmdManual.Font = s16Font
            cmdFoam.Font = s16Font
            cmdWetOn.Font = s16Font
            cmdWetOff.Font = s16Font
            cmdO2Enrh.Font = s16Font
            cmd4Gas.Font = s16Font
            cmdSparge.Font = s16Font

            btnReverse.Font = s16Font
            btnReverse.BackColor = Color.MediumBlue
            btnReverse.ForeColor = Color.White
            btnReverse.Text = "  Rotation"
            ' Only ever sets Visible to True; for any other loop type the button keeps whatever
            ' visibility it had before this call.
            If goLoops(0, m_LoopNumber).LoopType = clsB310Loop.LpType.LT_AGIT Then
                btnReverse.Visible = True
            End If

            cmdOFF.TextAlign = ContentAlignment.MiddleCenter
            cmdAuto.TextAlign = ContentAlignment.MiddleCenter
            cmdManual.TextAlign = ContentAlignment.MiddleCenter
            cmdFoam.TextAlign = ContentAlignment.MiddleCenter
            cmdWetOn.TextAlign = ContentAlignment.MiddleCenter
            cmdWetOff.TextAlign = ContentAlignment.MiddleCenter
            cmdO2Enrh.TextAlign = ContentAlignment.MiddleCenter
            cmd4Gas.TextAlign = ContentAlignment.MiddleCenter
            cmdSparge.TextAlign = ContentAlignment.MiddleCenter

            cmdOFF.Text = RM.Rs("OFF")
            cmdAuto.Text = RM.Rs("AUTO")
            cmdManual.Text = RM.Rs("MAN")
            cmdO2Enrh.Text = RM.Rs("O2EN")
            cmd4Gas.Text = RM.Rs("4GAS")
            cmdSparge.Text = RM.Rs("SPRG")

            lblSetpoint.Text = RM.Rs("SP")
            lblSet.Text = RM.Rs("SET")
            lblCV.Text = RM.Rs("PV")
            lblOut.Text = RM.Rs("OUT")
            lblControlMode.Text = RM.Rs("CM")
            lblCycle.Text = RM.Rs("CCMC")
            lblCyTime.Text = RM.Rs("CCTM")
            lblOffTime.Text = RM.Rs("CCOF")

            cmdAlarmSettings.Text = RM.Rs("ALSET")
            cmdAlarmSettings.BackColor = clrCmdBack
            cmdAlarmSettings.ForeColor = clrCmdFore

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:SetupControls")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds the back control at run time: a 60x70 panel inside Panel3, holding a 50x60 button at
    ''' its top-left, which leaves a 10 px margin on the right and bottom.
    ''' </summary>
    Private Sub AddBackButton()
        Try
            Dim pnlClose As New Panel
            Dim btnClose As New System.Windows.Forms.Button

            '-- Position the Back panel
            Panel3.Left = Me.Width - Panel3.Width - 5
            ' Pins Panel3 to the bottom-right corner, e.g. a form 800 wide with a 100-wide panel
            ' gives Left = 800 - 100 - 5 = 695.
            Panel3.Top = Me.Height - Panel3.Height - 10



            '-- Set the Close Panel Dimensions and location
            pnlClose.Width = 60
            pnlClose.Height = 70
            ' Places the close panel flush in Panel3's bottom-right corner, whatever Panel3's size
            ' is.
            pnlClose.Left = Panel3.Width - pnlClose.Width
            pnlClose.Top = Panel3.Height - pnlClose.Height

            '-- Set the Close button dimensions and location
            btnClose.Left = 0
            btnClose.Top = 0
            btnClose.Width = 50
            btnClose.Height = 60
            btnClose.Font = sFont
            btnClose.ForeColor = clrCmdFore
            btnClose.BackColor = clrCmdBack
            btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '-- Set the close button's text
            btnClose.Text = "<<<"
            ' The button has no handler until this line; clicking it closes the form through
            ' BackBtnHandler_Click.
            AddHandler btnClose.Click, AddressOf BackBtnHandler_Click

            '-- Add this button to the close panel
            pnlClose.Controls.Add(btnClose)


            Panel3.Controls.Add(pnlClose)
            ' The panel and its button are built but left hidden, so the back button is not seen
            ' until Panel3 is made visible.
            Panel3.Visible = False

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-Load")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' cmdDel is always hidden here; the totaliser reset button, label and text box appear only for
    ''' pumped loops that are not excluded by type or by the name "Volume".
    ''' </summary>
    Private Sub ShowAddDelButton()
        Try
            cmdDel.Visible = False
            ' VB's And does not short-circuit, so every goLoops term is evaluated even after one
            ' is False.
            If goLoops(0, m_LoopNumber).PumpCalFlowRate > 0 And _
                goLoops(0, m_LoopNumber).LoopType <> LpTypes.lpSTK1_5 And _
                goLoops(0, m_LoopNumber).LpName <> "Volume" And _
                goLoops(0, m_LoopNumber).LoopType <> LpTypes.lpCOUNTER And _
                goLoops(0, m_LoopNumber).LoopType <> clsB310Loop.LpType.LT_GSESCALE And _
                goLoops(0, m_LoopNumber).LoopType <> clsB310Loop.LpType.LT_LEVEL Then

                cmdRstTotal.Font = sFont
                cmdRstTotal.ForeColor = clrCmdFore
                cmdRstTotal.BackColor = clrCmdBack
                cmdRstTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
                cmdRstTotal.Text = RM.Rs("RSTT")

                cmdRstTotal.Visible = True
                lblTotal.Visible = True
                ' Fixed pixel position, not derived from the form size.
                cmdRstTotal.Top = 360
                cmdRstTotal.Left = 520
                ' Overflow loops get the TOTCC caption unless named "OvlFlo"; every other shown
                ' case gets TOTSL.
                If goLoops(0, m_LoopNumber).LoopType = LpTypes.lpOVERFLOW And Not goLoops(0, m_LoopNumber).LpName = "OvlFlo" Then
                    lblTotal.Text = RM.Rs("TOTCC")
                ElseIf goLoops(0, m_LoopNumber).LoopType = LpTypes.lpSTK1_5 Then
                    lblTotal.Text = RM.Rs("TOTCC")
                Else
                    lblTotal.Text = RM.Rs("TOTSL")
                End If
                txtTotal.Visible = True
            Else
                cmdRstTotal.Visible = False
                lblTotal.Visible = False
                txtTotal.Visible = False
            End If

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:ShowADDDelBtn")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    Private Sub BackBtnHandler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Close()

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-BackBtn")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally

        End Try
    End Sub
#End Region

#Region "Gauge Graphics"
    ''' <summary>
    ''' Treats iValue as a percentage and paints a blue bar rising from 4 px above the panel's
    ''' bottom. It draws with CreateGraphics, so the bar is not kept when the panel repaints and
    ''' must be redrawn by the caller.
    ''' </summary>
    Public Sub UpdateBar(ByVal panel1 As System.Windows.Forms.Panel, ByVal iValue As Integer)
        Try
            Dim X1 As Single = 0
            Dim Y1 As Single = 0
            Dim X2 As Single = 0
            Dim Y2 As Single = 0
            Dim X3 As Single = 0
            Dim Y3 As Single = 0
            Dim X4 As Single = 0
            Dim Y4 As Single = 0
            Dim pen, pen2 As Pen
            Dim graph1 As Graphics

            pen = New Pen(panel1.BackColor)
            pen2 = New Pen(Color.MediumBlue)

            ' A pen twice the panel's width drawn at x = 0 spreads W to each side, so the line
            ' covers the panel's full width.
            pen2.Width = panel1.Width * 2
            pen.Width = panel1.Width * 2

            ' Scales the percentage to the usable height; e.g. a 104 px panel at 50 gives (104 -
            ' 4) * 50 / 100 = 50 px. The Double result is rounded when stored back into the
            ' Integer.
            If iValue <> 0 Then iValue = (panel1.Height - 4) * iValue / 100


            X1 = 0
            X2 = X1
            ' With the 104 px example, the blue line runs from y = 50 to 100 and the background
            ' line from 0 to 50, erasing any taller bar drawn before.
            Y1 = panel1.Height - 4 - iValue
            Y2 = panel1.Height - 4

            X3 = X1
            X4 = X1
            Y3 = 0
            Y4 = Y3 + (panel1.Height - 4 - iValue)

            graph1 = panel1.CreateGraphics
            graph1.DrawLine(pen2, X1, Y1, X2, Y2)
            graph1.DrawLine(pen, X3, Y3, X4, Y4)

            pen2.Dispose()
            pen.Dispose()
            graph1.Dispose()

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-UpdateBar")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Red variant with no 4 px margin, and the scaling is reversed: iValue sets where the red
    ''' starts measured from the top, so a larger value gives a shorter red bar. It also draws with
    ''' CreateGraphics and is lost on repaint.
    ''' </summary>
    Public Sub UpdateBar1(ByVal panel1 As System.Windows.Forms.Panel, ByVal iValue As Integer)
        Try
            Dim X1 As Single = 0
            Dim Y1 As Single = 0
            Dim X2 As Single = 0
            Dim Y2 As Single = 0
            Dim X3 As Single = 0
            Dim Y3 As Single = 0
            Dim X4 As Single = 0
            Dim Y4 As Single = 0
            Dim pen, pen2 As Pen
            Dim graph1 As Graphics

            pen = New Pen(panel1.BackColor)
            pen2 = New Pen(Color.Red)

            pen2.Width = panel1.Width * 2
            pen.Width = panel1.Width * 2

            X1 = 0
            X2 = X1
            ' E.g. a 200 px panel at 25 gives Y1 = 50, so the red covers 50 to 200 (150 px). Y1 is
            ' Single, so no rounding happens.
            Y1 = (panel1.Height * iValue) / 100
            Y2 = panel1.Height

            X3 = X1
            X4 = X1
            Y3 = 0
            Y4 = Y3 + (panel1.Height * iValue) / 100

            graph1 = panel1.CreateGraphics
            ' The background pen runs from the top down to the red fill's top edge, so earlier fill above it is cleared.
            graph1.DrawLine(pen2, X1, Y1, X2, Y2)
            graph1.DrawLine(pen, X3, Y3, X4, Y4)

            ' Pens and the Graphics object wrap GDI resources and are released on each call,
            ' because this runs every time the bar is updated.
            pen2.Dispose()
            pen.Dispose()
            graph1.Dispose()

        Catch Ex As Exception
            MsgBox(Ex.Message & vbCrLf & vbCrLf & Ex.StackTrace, MsgBoxStyle.Critical, "ERROR:Gauge-UpdateBar1")

            If EvLogger IsNot Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.ErrorEvent, clsQUAVOVEXEventLogger.LogTargets.File, Ex.Message & Ex.StackTrace)
            End If
        Finally

        End Try
    End Sub

#End Region

End Class
End Namespace
