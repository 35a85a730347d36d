' Declares one part of a partial Windows Forms form class: its private state fields, two integer
' constants, a scale object reference and the designer controls and colors. No methods are defined
' here, so each field holds its type default (False, 0, Nothing or Color.Empty) until other code
' of the class assigns it.
Namespace RalmeVo
Partial Public Class frmCalib
#Region "Declarations"
    Inherits System.Windows.Forms.Form

    Dim TimerFlag As Boolean
    ''' <summary>
    ''' Declared without As, so each constant takes Integer from its literal and stays fixed at
    ''' compile time.
    ''' </summary>
    Const iZERO = 20
    Const iSPAN = 21
    ''' <summary>
    ''' One Dim with a trailing As String makes all three names String, each starting as Nothing.
    ''' </summary>
    Dim sFilePath, sFilename, sFile As String
    Dim sLoopName As String

    Dim m_UnitNumber As Integer
    Dim m_LoopNumber As Integer
    Dim miPrevMode As Integer
    Dim miEnTimer As Integer
    Dim mbEnCalTMFC As Boolean
    Dim miEnState As Integer

    ''' <summary>
    ''' With no initializer this is Nothing until assigned, so any member access before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private mobjScale As B310CTRL.clsGSEScale
    Dim mbScaleCalFlag As Boolean

#End Region
   
#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning a new control to a
    ''' field moves those handlers to it.
    ''' </summary>
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblPresensAmp As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Unlike the other color fields, this one is Public, so code outside the class can read or
    ''' change it.
    ''' </summary>
    Public offColor As System.Drawing.Color
    Dim clrCmdBack As System.Drawing.Color
    Dim clrCmdFore As System.Drawing.Color
    Dim clrCmdSelBack As System.Drawing.Color
    Friend WithEvents txtCompT As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtCalT As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdPrbSet As System.Windows.Forms.Button
    Friend WithEvents txtpH0 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtdpH As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIMin As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtIMax As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdGSEDef As System.Windows.Forms.Button
    Friend WithEvents cmdGSESetup As System.Windows.Forms.Button
    Friend WithEvents lblRawCnt As System.Windows.Forms.Label
    Friend WithEvents txtCV As System.Windows.Forms.TextBox
    Friend WithEvents lblCV As System.Windows.Forms.Label
    Friend WithEvents lblRawCounts As System.Windows.Forms.Label
    Friend WithEvents pnlGSESetup As System.Windows.Forms.GroupBox
    Friend WithEvents lblRawDisp As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnEdt As System.Windows.Forms.Button
    Friend WithEvents btnSel As System.Windows.Forms.Button
    Friend WithEvents btnItm As System.Windows.Forms.Button
    Friend WithEvents btnGrp As System.Windows.Forms.Button
    Friend WithEvents lblN2 As System.Windows.Forms.Label
    Friend WithEvents lblLoop As System.Windows.Forms.Label
    Friend WithEvents cmdN2Off As System.Windows.Forms.Button
    Friend WithEvents cmdN2ON As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox

    Dim clrcmdSelFore As System.Drawing.Color
    Private components As System.ComponentModel.IContainer
#End Region
End Class
End Namespace
