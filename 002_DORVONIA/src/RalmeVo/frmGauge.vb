' Holds the per-instance state and control declarations for a Windows Forms gauge window tied to a
' loop: unit, loop and loop-type numbers, display limits, cached PV, output and setpoint values,
' loop name and units, button colours, gas-type codes and a header font. The constructor builds
' the controls through InitializeComponent and then clears TimerFlag. Dispose releases the
' designer's component container before handing off to the base form.
Imports QUAVOVEXDspCls, QUAVOVEXDspCls.DspFunc
Imports QUAVOVEXSerialDriver
Imports System.Math
Imports System.Management

Namespace RalmeVo
Partial Public Class frmGauge
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The unit number, loop number and iLpType all start at 255, not 0, so a fresh form carries
    ''' 255 in each until other code assigns them.
    ''' </summary>
    Dim m_UnitNumber As Integer = 255
    Dim m_LoopNumber As Integer = 255
    Dim iLpType As Integer = 255
    ''' <summary>
    ''' Set to False in the constructor only after InitializeComponent has run.
    ''' </summary>
    Private TimerFlag As Boolean
    Friend WithEvents cmbCascLin As System.Windows.Forms.ComboBox
    Friend WithEvents lblCascLin As System.Windows.Forms.Label
    Friend WithEvents lblMixMin As System.Windows.Forms.Label
    Friend WithEvents txtMinFlow As System.Windows.Forms.TextBox
    Friend WithEvents pnlTuning As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCutOff As System.Windows.Forms.TextBox
    Friend WithEvents txtBoost As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnReverse As System.Windows.Forms.Button
    Friend WithEvents picFwd As System.Windows.Forms.PictureBox
    Friend WithEvents picRev As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Color is a structure, so these four fields take copies of the Globals colours when the form
    ''' is created; later changes to Globals do not reach an existing form.
    ''' </summary>
    Dim clrCmdBack As Color = Globals.clrInnerButtonBack
    Dim clrCmdFore As Color = Globals.clrInnerButtonFore
    Dim clrCmdSelBack As Color = Globals.clrInnerButtonSelBack
    Dim clrcmdSelFore As Color = Globals.clrInnerButtonSelFore
    ''' <summary>
    ''' Four distinct integer codes, 0 through 3, one per gas type.
    ''' </summary>
    Const CarbonDioxide As Integer = 0
    Const Nitrogen As Integer = 1
    Const Oxygen As Integer = 2
    Const Air As Integer = 3
    Dim bReverseEnabled As Boolean = False
    ''' <summary>
    ''' With the defaults the display range is 0 to 100 until other values are loaded.
    ''' </summary>
    Dim fDspLowLim As Double = 0     'Loop display low limit
    Dim fDspHighLim As Double = 100  'Loop display high limit
    Dim iOutAction As Integer = 0    'Loop output action
    ''' <summary>
    ''' PV, output and setpoint are all 0 before any reading is stored.
    ''' </summary>
    Dim fPV As Double = 0    'PV
    Dim fOut As Double = 0   'Out
    Dim fSet As Double = 0   'Set
    Dim sName As String = "" 'Loop name
    Dim sUnits As String = "" 'Display units
    Dim iCtlMode As Integer = 0
    Dim bWasShutDn As Boolean = False

    ''' <summary>
    ''' GraphicsUnit.Pixel fixes the size at 18 pixels, rather than 18 points that would scale with
    ''' screen DPI.
    ''' </summary>
    Public sHdwUdlFont As New Font("Arial", 18, FontStyle.Bold Or FontStyle.Underline, GraphicsUnit.Pixel)

#Region " Windows Form Designer generated code "
    Friend WithEvents cmdZero As System.Windows.Forms.Button

    ''' <summary>
    ''' InitializeComponent must come first, because every WithEvents control field stays Nothing
    ''' until it runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        TimerFlag = False
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, so managed components are released
        ' only then and never from the finalizer path.
        If disposing Then
            ' components can be Nothing when the designer created nothing that needs the
            ' container, so it is checked before use.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs on both paths so the base form always releases its window handle and its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdConfiguration As System.Windows.Forms.Button
    Friend WithEvents lblUnits As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents pnlSetpoint As System.Windows.Forms.Panel
    Friend WithEvents lblSetLowLim As System.Windows.Forms.Label
    Friend WithEvents lblSetHighLim As System.Windows.Forms.Label
    Friend WithEvents lblSet As System.Windows.Forms.Label
    Friend WithEvents lblSet2 As System.Windows.Forms.Label
    Friend WithEvents pnlOut As System.Windows.Forms.Panel
    Friend WithEvents pnlCV As System.Windows.Forms.Panel
    Friend WithEvents lblOutLowLim As System.Windows.Forms.Label
    Friend WithEvents lblOutHighLim As System.Windows.Forms.Label
    Friend WithEvents lblCVLowLim As System.Windows.Forms.Label
    Friend WithEvents lblCVHighLim As System.Windows.Forms.Label
    Friend WithEvents lblOut As System.Windows.Forms.Label
    Friend WithEvents lblCV As System.Windows.Forms.Label
    Friend WithEvents lblOut2 As System.Windows.Forms.Label
    Friend WithEvents lblCV2 As System.Windows.Forms.Label
    Friend WithEvents txtSetpoint As System.Windows.Forms.TextBox
    Friend WithEvents lblSetpoint As System.Windows.Forms.Label
    Friend WithEvents cmdAlarmSettings As System.Windows.Forms.Button
    Friend WithEvents lblFB As System.Windows.Forms.Label
    Friend WithEvents txtFBand As System.Windows.Forms.TextBox
    Friend WithEvents txtFGain As System.Windows.Forms.TextBox
    Friend WithEvents lblCycle As System.Windows.Forms.Label
    Friend WithEvents txtCyTime As System.Windows.Forms.TextBox
    Friend WithEvents lblCyTime As System.Windows.Forms.Label
    Friend WithEvents txtOffTime As System.Windows.Forms.TextBox
    Friend WithEvents lblOffTime As System.Windows.Forms.Label
    Friend WithEvents cmdTare As System.Windows.Forms.Button
#End Region

End Class
End Namespace
