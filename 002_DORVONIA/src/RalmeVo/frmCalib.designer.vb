Imports DORVONIA.RalmeVo
Namespace RalmeVo
Partial Class frmCalib
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblLoops As System.Windows.Forms.Label
    Friend WithEvents lblCalLoop As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnPSMaint As System.Windows.Forms.Button
    Friend WithEvents txtZStd As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtSlope As System.Windows.Forms.TextBox
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmdSpan As System.Windows.Forms.Button
    Friend WithEvents cmdZero As System.Windows.Forms.Button
    Friend WithEvents txtZero As System.Windows.Forms.TextBox
    Friend WithEvents txtSpan As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtAPL As System.Windows.Forms.TextBox
    Friend WithEvents txtSelfT As System.Windows.Forms.TextBox
    Friend WithEvents txtWDT As System.Windows.Forms.TextBox
    Friend WithEvents txtAvg As System.Windows.Forms.TextBox
    Friend WithEvents txtSamp As System.Windows.Forms.TextBox
    Friend WithEvents txtModF As System.Windows.Forms.TextBox
    Friend WithEvents txtRCur As System.Windows.Forms.TextBox
    Friend WithEvents txtSCur As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents txtFWRev As System.Windows.Forms.TextBox
    Friend WithEvents txtCal6 As System.Windows.Forms.TextBox
    Friend WithEvents txtCal5 As System.Windows.Forms.TextBox
    Friend WithEvents txtCal4 As System.Windows.Forms.TextBox
    Friend WithEvents txtCal3 As System.Windows.Forms.TextBox
    Friend WithEvents txtCal2 As System.Windows.Forms.TextBox
    Friend WithEvents txtCal1 As System.Windows.Forms.TextBox
    Friend WithEvents txtRAmpHi As System.Windows.Forms.TextBox
    Friend WithEvents txtRAmpLo As System.Windows.Forms.TextBox
    Friend WithEvents txtUID As System.Windows.Forms.TextBox
    Friend WithEvents txtMode As System.Windows.Forms.TextBox
    Friend WithEvents txtEcho As System.Windows.Forms.TextBox
    Friend WithEvents txtSType As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtPhase As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtAmp As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents txtFName As System.Windows.Forms.TextBox

    Public Sub New()
        m_UnitNumber = 255
        m_LoopNumber = 255
        miPrevMode = 0
        miEnTimer = 0
        mbEnCalTMFC = False
        miEnState = 0
        mbScaleCalFlag = False
        offColor = System.Drawing.Color.Red
        clrCmdBack = Globals.clrInnerButtonBack
        clrCmdFore = Globals.clrInnerButtonFore
        clrCmdSelBack = Globals.clrInnerButtonSelBack
        clrcmdSelFore = Globals.clrInnerButtonSelFore
        InitializeComponent()
        TimerFlag = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblFocus As System.Windows.Forms.Label
End Class
End Namespace
