Namespace RalmeVo
Partial Class frmCalib
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblFocus = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtCompT = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdPrbSet = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtIMax = New System.Windows.Forms.TextBox
        Me.txtCalT = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtpH0 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtdpH = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtIMin = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblPresensAmp = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.cmdGSEDef = New System.Windows.Forms.Button
        Me.cmdGSESetup = New System.Windows.Forms.Button
        Me.lblRawCnt = New System.Windows.Forms.Label
        Me.txtCV = New System.Windows.Forms.TextBox
        Me.lblCV = New System.Windows.Forms.Label
        Me.lblRawCounts = New System.Windows.Forms.Label
        Me.pnlGSESetup = New System.Windows.Forms.GroupBox
        Me.lblRawDisp = New System.Windows.Forms.Label
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnEdt = New System.Windows.Forms.Button
        Me.btnSel = New System.Windows.Forms.Button
        Me.btnItm = New System.Windows.Forms.Button
        Me.btnGrp = New System.Windows.Forms.Button
        Me.lblN2 = New System.Windows.Forms.Label
        Me.lblLoop = New System.Windows.Forms.Label
        Me.cmdN2Off = New System.Windows.Forms.Button
        Me.cmdN2ON = New System.Windows.Forms.Button
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.lblLoops = New System.Windows.Forms.Label
        Me.lblCalLoop = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnPSMaint = New System.Windows.Forms.Button
        Me.txtZStd = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtSlope = New System.Windows.Forms.TextBox
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmdSpan = New System.Windows.Forms.Button
        Me.cmdZero = New System.Windows.Forms.Button
        Me.txtZero = New System.Windows.Forms.TextBox
        Me.txtSpan = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.txtFName = New System.Windows.Forms.TextBox
        Me.btnExport = New System.Windows.Forms.Button
        Me.txtAmp = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtPhase = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.txtFWRev = New System.Windows.Forms.TextBox
        Me.txtCal6 = New System.Windows.Forms.TextBox
        Me.txtCal5 = New System.Windows.Forms.TextBox
        Me.txtCal4 = New System.Windows.Forms.TextBox
        Me.txtCal3 = New System.Windows.Forms.TextBox
        Me.txtCal2 = New System.Windows.Forms.TextBox
        Me.txtCal1 = New System.Windows.Forms.TextBox
        Me.txtRAmpHi = New System.Windows.Forms.TextBox
        Me.txtRAmpLo = New System.Windows.Forms.TextBox
        Me.txtUID = New System.Windows.Forms.TextBox
        Me.txtMode = New System.Windows.Forms.TextBox
        Me.txtEcho = New System.Windows.Forms.TextBox
        Me.txtSType = New System.Windows.Forms.TextBox
        Me.txtAPL = New System.Windows.Forms.TextBox
        Me.txtSelfT = New System.Windows.Forms.TextBox
        Me.txtWDT = New System.Windows.Forms.TextBox
        Me.txtAvg = New System.Windows.Forms.TextBox
        Me.txtSamp = New System.Windows.Forms.TextBox
        Me.txtModF = New System.Windows.Forms.TextBox
        Me.txtRCur = New System.Windows.Forms.TextBox
        Me.txtSCur = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlGSESetup.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'lblFocus
        '
        Me.lblFocus.Location = New System.Drawing.Point(664, 40)
        Me.lblFocus.Name = "lblFocus"
        Me.lblFocus.Size = New System.Drawing.Size(32, 24)
        Me.lblFocus.TabIndex = 1
        Me.lblFocus.Visible = False
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Panel4)
        Me.Panel5.Controls.Add(Me.lblPresensAmp)
        Me.Panel5.Controls.Add(Me.Panel2)
        Me.Panel5.Controls.Add(Me.pnlGSESetup)
        Me.Panel5.Controls.Add(Me.lblN2)
        Me.Panel5.Controls.Add(Me.lblLoop)
        Me.Panel5.Controls.Add(Me.cmdN2Off)
        Me.Panel5.Controls.Add(Me.cmdN2ON)
        Me.Panel5.Controls.Add(Me.ListBox1)
        Me.Panel5.Controls.Add(Me.lblLoops)
        Me.Panel5.Controls.Add(Me.lblCalLoop)
        Me.Panel5.Controls.Add(Me.Panel3)
        Me.Panel5.Location = New System.Drawing.Point(1, 1)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(649, 406)
        Me.Panel5.TabIndex = 37
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Controls.Add(Me.GroupBox2)
        Me.Panel4.Controls.Add(Me.cmdClose)
        Me.Panel4.Controls.Add(Me.cmdPrbSet)
        Me.Panel4.Controls.Add(Me.GroupBox1)
        Me.Panel4.Location = New System.Drawing.Point(7, 7)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(312, 384)
        Me.Panel4.TabIndex = 32
        Me.Panel4.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtCompT)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.Black
        Me.GroupBox2.Location = New System.Drawing.Point(8, 262)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(289, 56)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Run Info"
        Me.GroupBox2.Visible = False
        '
        'txtCompT
        '
        Me.txtCompT.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCompT.Location = New System.Drawing.Point(101, 15)
        Me.txtCompT.Name = "txtCompT"
        Me.txtCompT.Size = New System.Drawing.Size(144, 32)
        Me.txtCompT.TabIndex = 14
        Me.txtCompT.Text = "37.0"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(13, 23)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(89, 24)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Run T"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(166, 329)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(120, 48)
        Me.cmdClose.TabIndex = 10
        Me.cmdClose.Text = "Close"
        '
        'cmdPrbSet
        '
        Me.cmdPrbSet.Location = New System.Drawing.Point(iSPAN, 329)
        Me.cmdPrbSet.Name = "cmdPrbSet"
        Me.cmdPrbSet.Size = New System.Drawing.Size(120, 48)
        Me.cmdPrbSet.TabIndex = 9
        Me.cmdPrbSet.Text = "Apply"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtIMax)
        Me.GroupBox1.Controls.Add(Me.txtCalT)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txtpH0)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtdpH)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtIMin)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Black
        Me.GroupBox1.Location = New System.Drawing.Point(8, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(290, 240)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Probe Data"
        '
        'txtIMax
        '
        Me.txtIMax.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIMax.Location = New System.Drawing.Point(103, 74)
        Me.txtIMax.Name = "txtIMax"
        Me.txtIMax.Size = New System.Drawing.Size(144, 32)
        Me.txtIMax.TabIndex = 1
        '
        'txtCalT
        '
        Me.txtCalT.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCalT.Location = New System.Drawing.Point(103, 188)
        Me.txtCalT.Name = "txtCalT"
        Me.txtCalT.Size = New System.Drawing.Size(144, 32)
        Me.txtCalT.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 196)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 24)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Cal T"
        '
        'txtpH0
        '
        Me.txtpH0.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtpH0.Location = New System.Drawing.Point(103, 112)
        Me.txtpH0.Name = "txtpH0"
        Me.txtpH0.Size = New System.Drawing.Size(144, 32)
        Me.txtpH0.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(15, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 24)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "pH0"
        '
        'txtdpH
        '
        Me.txtdpH.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtdpH.Location = New System.Drawing.Point(103, 150)
        Me.txtdpH.Name = "txtdpH"
        Me.txtdpH.Size = New System.Drawing.Size(144, 32)
        Me.txtdpH.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 159)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 32)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "dpH"
        '
        'txtIMin
        '
        Me.txtIMin.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIMin.Location = New System.Drawing.Point(103, 36)
        Me.txtIMin.Name = "txtIMin"
        Me.txtIMin.Size = New System.Drawing.Size(144, 32)
        Me.txtIMin.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(17, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 24)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Imin"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 82)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Imax"
        '
        'lblPresensAmp
        '
        Me.lblPresensAmp.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPresensAmp.Location = New System.Drawing.Point(348, 97)
        Me.lblPresensAmp.Name = "lblPresensAmp"
        Me.lblPresensAmp.Size = New System.Drawing.Size(256, iSPAN)
        Me.lblPresensAmp.TabIndex = 36
        Me.lblPresensAmp.Text = "PreSens Amp.:"
        Me.lblPresensAmp.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.cmdGSEDef)
        Me.Panel2.Controls.Add(Me.cmdGSESetup)
        Me.Panel2.Controls.Add(Me.lblRawCnt)
        Me.Panel2.Controls.Add(Me.txtCV)
        Me.Panel2.Controls.Add(Me.lblCV)
        Me.Panel2.Controls.Add(Me.lblRawCounts)
        Me.Panel2.Location = New System.Drawing.Point(327, 119)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(304, 88)
        Me.Panel2.TabIndex = 25
        '
        'cmdGSEDef
        '
        Me.cmdGSEDef.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGSEDef.Location = New System.Drawing.Point(152, 4)
        Me.cmdGSEDef.Name = "cmdGSEDef"
        Me.cmdGSEDef.Size = New System.Drawing.Size(144, 36)
        Me.cmdGSEDef.TabIndex = 71
        Me.cmdGSEDef.Text = "Default Setup"
        Me.cmdGSEDef.Visible = False
        '
        'cmdGSESetup
        '
        Me.cmdGSESetup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGSESetup.Location = New System.Drawing.Point(152, 44)
        Me.cmdGSESetup.Name = "cmdGSESetup"
        Me.cmdGSESetup.Size = New System.Drawing.Size(144, 36)
        Me.cmdGSESetup.TabIndex = 70
        Me.cmdGSESetup.Text = "Virtual Scale IF"
        Me.cmdGSESetup.Visible = False
        '
        'lblRawCnt
        '
        Me.lblRawCnt.BackColor = System.Drawing.Color.Gainsboro
        Me.lblRawCnt.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRawCnt.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRawCnt.Location = New System.Drawing.Point(168, 40)
        Me.lblRawCnt.Name = "lblRawCnt"
        Me.lblRawCnt.Size = New System.Drawing.Size(112, 29)
        Me.lblRawCnt.TabIndex = 12
        '
        'txtCV
        '
        Me.txtCV.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCV.Location = New System.Drawing.Point(24, 40)
        Me.txtCV.Name = "txtCV"
        Me.txtCV.Size = New System.Drawing.Size(120, 29)
        Me.txtCV.TabIndex = 10
        Me.txtCV.TabStop = False
        Me.txtCV.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCV
        '
        Me.lblCV.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCV.Location = New System.Drawing.Point(8, 16)
        Me.lblCV.Name = "lblCV"
        Me.lblCV.Size = New System.Drawing.Size(152, 16)
        Me.lblCV.TabIndex = 11
        Me.lblCV.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRawCounts
        '
        Me.lblRawCounts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRawCounts.Location = New System.Drawing.Point(176, 16)
        Me.lblRawCounts.Name = "lblRawCounts"
        Me.lblRawCounts.Size = New System.Drawing.Size(100, 16)
        Me.lblRawCounts.TabIndex = 9
        Me.lblRawCounts.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlGSESetup
        '
        Me.pnlGSESetup.Controls.Add(Me.lblRawDisp)
        Me.pnlGSESetup.Controls.Add(Me.btnExit)
        Me.pnlGSESetup.Controls.Add(Me.btnOK)
        Me.pnlGSESetup.Controls.Add(Me.btnEdt)
        Me.pnlGSESetup.Controls.Add(Me.btnSel)
        Me.pnlGSESetup.Controls.Add(Me.btnItm)
        Me.pnlGSESetup.Controls.Add(Me.btnGrp)
        Me.pnlGSESetup.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlGSESetup.Location = New System.Drawing.Point(327, 119)
        Me.pnlGSESetup.Name = "pnlGSESetup"
        Me.pnlGSESetup.Size = New System.Drawing.Size(304, 104)
        Me.pnlGSESetup.TabIndex = 35
        Me.pnlGSESetup.TabStop = False
        Me.pnlGSESetup.Text = "Scale Remote Setup"
        Me.pnlGSESetup.Visible = False
        '
        'lblRawDisp
        '
        Me.lblRawDisp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRawDisp.Font = New System.Drawing.Font("Courier New", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRawDisp.Location = New System.Drawing.Point(8, 18)
        Me.lblRawDisp.Name = "lblRawDisp"
        Me.lblRawDisp.Size = New System.Drawing.Size(292, 52)
        Me.lblRawDisp.TabIndex = 6
        '
        'btnExit
        '
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(248, 76)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(52, iZERO)
        Me.btnExit.TabIndex = 5
        Me.btnExit.Text = "Exit"
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(200, 76)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(42, iZERO)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "Ok"
        '
        'btnEdt
        '
        Me.btnEdt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEdt.Location = New System.Drawing.Point(152, 76)
        Me.btnEdt.Name = "btnEdt"
        Me.btnEdt.Size = New System.Drawing.Size(42, iZERO)
        Me.btnEdt.TabIndex = 3
        Me.btnEdt.Text = "Edt"
        '
        'btnSel
        '
        Me.btnSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSel.Location = New System.Drawing.Point(104, 76)
        Me.btnSel.Name = "btnSel"
        Me.btnSel.Size = New System.Drawing.Size(42, iZERO)
        Me.btnSel.TabIndex = 2
        Me.btnSel.Text = "Sel"
        '
        'btnItm
        '
        Me.btnItm.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnItm.Location = New System.Drawing.Point(56, 76)
        Me.btnItm.Name = "btnItm"
        Me.btnItm.Size = New System.Drawing.Size(42, iZERO)
        Me.btnItm.TabIndex = 1
        Me.btnItm.Text = "Itm"
        '
        'btnGrp
        '
        Me.btnGrp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGrp.Location = New System.Drawing.Point(8, 76)
        Me.btnGrp.Name = "btnGrp"
        Me.btnGrp.Size = New System.Drawing.Size(42, iZERO)
        Me.btnGrp.TabIndex = 0
        Me.btnGrp.Text = "Grp"
        '
        'lblN2
        '
        Me.lblN2.BackColor = System.Drawing.Color.Gainsboro
        Me.lblN2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblN2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblN2.Location = New System.Drawing.Point(439, 359)
        Me.lblN2.Name = "lblN2"
        Me.lblN2.Size = New System.Drawing.Size(72, 29)
        Me.lblN2.TabIndex = 34
        Me.lblN2.Text = "Label6"
        Me.lblN2.Visible = False
        '
        'lblLoop
        '
        Me.lblLoop.BackColor = System.Drawing.Color.Gainsboro
        Me.lblLoop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLoop.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoop.Location = New System.Drawing.Point(343, 71)
        Me.lblLoop.Name = "lblLoop"
        Me.lblLoop.Size = New System.Drawing.Size(280, 24)
        Me.lblLoop.TabIndex = 33
        '
        'cmdN2Off
        '
        Me.cmdN2Off.Location = New System.Drawing.Point(519, 359)
        Me.cmdN2Off.Name = "cmdN2Off"
        Me.cmdN2Off.Size = New System.Drawing.Size(112, 32)
        Me.cmdN2Off.TabIndex = 30
        Me.cmdN2Off.Text = "N2 (3) Off"
        Me.cmdN2Off.Visible = False
        '
        'cmdN2ON
        '
        Me.cmdN2ON.Location = New System.Drawing.Point(327, 359)
        Me.cmdN2ON.Name = "cmdN2ON"
        Me.cmdN2ON.Size = New System.Drawing.Size(104, 32)
        Me.cmdN2ON.TabIndex = 29
        Me.cmdN2ON.Text = "N2 (3) On"
        Me.cmdN2ON.Visible = False
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ItemHeight = 29
        Me.ListBox1.Location = New System.Drawing.Point(7, 39)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(304, 352)
        Me.ListBox1.TabIndex = 28
        '
        'lblLoops
        '
        Me.lblLoops.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoops.Location = New System.Drawing.Point(9, 9)
        Me.lblLoops.Name = "lblLoops"
        Me.lblLoops.Size = New System.Drawing.Size(310, 30)
        Me.lblLoops.TabIndex = 27
        '
        'lblCalLoop
        '
        Me.lblCalLoop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCalLoop.Location = New System.Drawing.Point(327, 39)
        Me.lblCalLoop.Name = "lblCalLoop"
        Me.lblCalLoop.Size = New System.Drawing.Size(168, 16)
        Me.lblCalLoop.TabIndex = iSPAN
        Me.lblCalLoop.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnPSMaint)
        Me.Panel3.Controls.Add(Me.txtZStd)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.txtSlope)
        Me.Panel3.Controls.Add(Me.txtOffset)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.cmdSpan)
        Me.Panel3.Controls.Add(Me.cmdZero)
        Me.Panel3.Controls.Add(Me.txtZero)
        Me.Panel3.Controls.Add(Me.txtSpan)
        Me.Panel3.Location = New System.Drawing.Point(327, 215)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(304, 138)
        Me.Panel3.TabIndex = iZERO
        Me.Panel3.TabStop = True
        Me.Panel3.Visible = False
        '
        'btnPSMaint
        '
        Me.btnPSMaint.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPSMaint.Location = New System.Drawing.Point(160, 60)
        Me.btnPSMaint.Name = "btnPSMaint"
        Me.btnPSMaint.Size = New System.Drawing.Size(128, 48)
        Me.btnPSMaint.TabIndex = 76
        Me.btnPSMaint.Visible = False
        '
        'txtZStd
        '
        Me.txtZStd.BackColor = System.Drawing.Color.Gainsboro
        Me.txtZStd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZStd.Location = New System.Drawing.Point(107, 111)
        Me.txtZStd.MinimumSize = New System.Drawing.Size(0, iSENS)
        Me.txtZStd.Name = "txtZStd"
        Me.txtZStd.ReadOnly = True
        Me.txtZStd.Size = New System.Drawing.Size(88, iSENS)
        Me.txtZStd.TabIndex = 75
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(104, 97)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(51, 13)
        Me.Label11.TabIndex = 74
        Me.Label11.Text = "Zero Std."
        '
        'txtSlope
        '
        Me.txtSlope.BackColor = System.Drawing.Color.Gainsboro
        Me.txtSlope.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSlope.Location = New System.Drawing.Point(199, 111)
        Me.txtSlope.MinimumSize = New System.Drawing.Size(0, iSENS)
        Me.txtSlope.Name = "txtSlope"
        Me.txtSlope.ReadOnly = True
        Me.txtSlope.Size = New System.Drawing.Size(88, iSENS)
        Me.txtSlope.TabIndex = 73
        '
        'txtOffset
        '
        Me.txtOffset.BackColor = System.Drawing.Color.Gainsboro
        Me.txtOffset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOffset.Location = New System.Drawing.Point(16, 111)
        Me.txtOffset.MinimumSize = New System.Drawing.Size(0, iSENS)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.ShortcutsEnabled = False
        Me.txtOffset.Size = New System.Drawing.Size(87, iSENS)
        Me.txtOffset.TabIndex = 72
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(196, 97)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(34, 13)
        Me.Label9.TabIndex = 71
        Me.Label9.Text = "Slope"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 97)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 70
        Me.Label8.Text = "Offset"
        '
        'cmdSpan
        '
        Me.cmdSpan.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSpan.Location = New System.Drawing.Point(160, 12)
        Me.cmdSpan.Name = "cmdSpan"
        Me.cmdSpan.Size = New System.Drawing.Size(128, 48)
        Me.cmdSpan.TabIndex = 69
        '
        'cmdZero
        '
        Me.cmdZero.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdZero.Location = New System.Drawing.Point(15, 12)
        Me.cmdZero.Name = "cmdZero"
        Me.cmdZero.Size = New System.Drawing.Size(128, 48)
        Me.cmdZero.TabIndex = 68
        '
        'txtZero
        '
        Me.txtZero.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZero.Location = New System.Drawing.Point(16, 67)
        Me.txtZero.Name = "txtZero"
        Me.txtZero.Size = New System.Drawing.Size(128, 29)
        Me.txtZero.TabIndex = 67
        Me.txtZero.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtSpan
        '
        Me.txtSpan.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSpan.Location = New System.Drawing.Point(160, 67)
        Me.txtSpan.Name = "txtSpan"
        Me.txtSpan.Size = New System.Drawing.Size(128, 29)
        Me.txtSpan.TabIndex = 60
        Me.txtSpan.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel5)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(650, 408)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Visible = False
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.LightGray
        Me.Panel6.Controls.Add(Me.txtFName)
        Me.Panel6.Controls.Add(Me.btnExport)
        Me.Panel6.Controls.Add(Me.txtAmp)
        Me.Panel6.Controls.Add(Me.Label10)
        Me.Panel6.Controls.Add(Me.txtPhase)
        Me.Panel6.Controls.Add(Me.Label2)
        Me.Panel6.Controls.Add(Me.btnClose)
        Me.Panel6.Controls.Add(Me.txtFWRev)
        Me.Panel6.Controls.Add(Me.txtCal6)
        Me.Panel6.Controls.Add(Me.txtCal5)
        Me.Panel6.Controls.Add(Me.txtCal4)
        Me.Panel6.Controls.Add(Me.txtCal3)
        Me.Panel6.Controls.Add(Me.txtCal2)
        Me.Panel6.Controls.Add(Me.txtCal1)
        Me.Panel6.Controls.Add(Me.txtRAmpHi)
        Me.Panel6.Controls.Add(Me.txtRAmpLo)
        Me.Panel6.Controls.Add(Me.txtUID)
        Me.Panel6.Controls.Add(Me.txtMode)
        Me.Panel6.Controls.Add(Me.txtEcho)
        Me.Panel6.Controls.Add(Me.txtSType)
        Me.Panel6.Controls.Add(Me.txtAPL)
        Me.Panel6.Controls.Add(Me.txtSelfT)
        Me.Panel6.Controls.Add(Me.txtWDT)
        Me.Panel6.Controls.Add(Me.txtAvg)
        Me.Panel6.Controls.Add(Me.txtSamp)
        Me.Panel6.Controls.Add(Me.txtModF)
        Me.Panel6.Controls.Add(Me.txtRCur)
        Me.Panel6.Controls.Add(Me.txtSCur)
        Me.Panel6.Controls.Add(Me.Label32)
        Me.Panel6.Controls.Add(Me.Label31)
        Me.Panel6.Controls.Add(Me.Label30)
        Me.Panel6.Controls.Add(Me.Label29)
        Me.Panel6.Controls.Add(Me.Label28)
        Me.Panel6.Controls.Add(Me.Label27)
        Me.Panel6.Controls.Add(Me.Label26)
        Me.Panel6.Controls.Add(Me.Label25)
        Me.Panel6.Controls.Add(Me.Label24)
        Me.Panel6.Controls.Add(Me.Label23)
        Me.Panel6.Controls.Add(Me.Label22)
        Me.Panel6.Controls.Add(Me.Label21)
        Me.Panel6.Controls.Add(Me.Label20)
        Me.Panel6.Controls.Add(Me.Label19)
        Me.Panel6.Controls.Add(Me.Label18)
        Me.Panel6.Controls.Add(Me.Label17)
        Me.Panel6.Controls.Add(Me.Label16)
        Me.Panel6.Controls.Add(Me.Label15)
        Me.Panel6.Controls.Add(Me.Label14)
        Me.Panel6.Controls.Add(Me.Label13)
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel6.ForeColor = System.Drawing.Color.Black
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(737, 412)
        Me.Panel6.TabIndex = 2
        Me.Panel6.Visible = False
        '
        'txtFName
        '
        Me.txtFName.Location = New System.Drawing.Point(122, 371)
        Me.txtFName.Name = "txtFName"
        Me.txtFName.Size = New System.Drawing.Size(63, 29)
        Me.txtFName.TabIndex = 48
        Me.txtFName.Visible = False
        '
        'btnExport
        '
        Me.btnExport.BackColor = System.Drawing.Color.MediumBlue
        Me.btnExport.ForeColor = System.Drawing.Color.White
        Me.btnExport.Location = New System.Drawing.Point(340, 361)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(164, 42)
        Me.btnExport.TabIndex = 47
        Me.btnExport.Text = "Export Data"
        Me.btnExport.UseVisualStyleBackColor = False
        '
        'txtAmp
        '
        Me.txtAmp.BackColor = System.Drawing.Color.Gainsboro
        Me.txtAmp.Location = New System.Drawing.Point(548, 297)
        Me.txtAmp.Name = "txtAmp"
        Me.txtAmp.ReadOnly = True
        Me.txtAmp.Size = New System.Drawing.Size(76, 29)
        Me.txtAmp.TabIndex = 46
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(340, 303)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(110, iSENS)
        Me.Label10.TabIndex = 45
        Me.Label10.Text = "Amplitude:"
        '
        'txtPhase
        '
        Me.txtPhase.BackColor = System.Drawing.Color.Gainsboro
        Me.txtPhase.Location = New System.Drawing.Point(548, 328)
        Me.txtPhase.Name = "txtPhase"
        Me.txtPhase.ReadOnly = True
        Me.txtPhase.Size = New System.Drawing.Size(76, 29)
        Me.txtPhase.TabIndex = 44
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(340, 334)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, iSENS)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Phase:"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.MediumBlue
        Me.btnClose.ForeColor = System.Drawing.Color.White
        Me.btnClose.Location = New System.Drawing.Point(548, 362)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(118, 42)
        Me.btnClose.TabIndex = 42
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'txtFWRev
        '
        Me.txtFWRev.BackColor = System.Drawing.Color.Gainsboro
        Me.txtFWRev.Location = New System.Drawing.Point(548, 266)
        Me.txtFWRev.Name = "txtFWRev"
        Me.txtFWRev.ReadOnly = True
        Me.txtFWRev.Size = New System.Drawing.Size(189, 29)
        Me.txtFWRev.TabIndex = 41
        '
        'txtCal6
        '
        Me.txtCal6.BackColor = System.Drawing.Color.White
        Me.txtCal6.Location = New System.Drawing.Point(548, 235)
        Me.txtCal6.Name = "txtCal6"
        Me.txtCal6.Size = New System.Drawing.Size(76, 29)
        Me.txtCal6.TabIndex = 40
        Me.txtCal6.Tag = "27,Calibration Parameter 6"
        '
        'txtCal5
        '
        Me.txtCal5.BackColor = System.Drawing.Color.White
        Me.txtCal5.Location = New System.Drawing.Point(548, 204)
        Me.txtCal5.Name = "txtCal5"
        Me.txtCal5.Size = New System.Drawing.Size(76, 29)
        Me.txtCal5.TabIndex = 39
        Me.txtCal5.Tag = "25,Calibration Parameter 5"
        '
        'txtCal4
        '
        Me.txtCal4.BackColor = System.Drawing.Color.White
        Me.txtCal4.Location = New System.Drawing.Point(548, 173)
        Me.txtCal4.Name = "txtCal4"
        Me.txtCal4.Size = New System.Drawing.Size(76, 29)
        Me.txtCal4.TabIndex = 38
        Me.txtCal4.Tag = "23,Calibration Parameter 4"
        '
        'txtCal3
        '
        Me.txtCal3.BackColor = System.Drawing.Color.White
        Me.txtCal3.Location = New System.Drawing.Point(548, 142)
        Me.txtCal3.Name = "txtCal3"
        Me.txtCal3.Size = New System.Drawing.Size(76, 29)
        Me.txtCal3.TabIndex = 37
        Me.txtCal3.Tag = "21,Calibration Paramaeter 3"
        '
        'txtCal2
        '
        Me.txtCal2.BackColor = System.Drawing.Color.White
        Me.txtCal2.Location = New System.Drawing.Point(548, 111)
        Me.txtCal2.Name = "txtCal2"
        Me.txtCal2.Size = New System.Drawing.Size(76, 29)
        Me.txtCal2.TabIndex = 36
        Me.txtCal2.Tag = "19,Calibration Parameter 2"
        '
        'txtCal1
        '
        Me.txtCal1.BackColor = System.Drawing.Color.White
        Me.txtCal1.Location = New System.Drawing.Point(548, 80)
        Me.txtCal1.Name = "txtCal1"
        Me.txtCal1.Size = New System.Drawing.Size(76, 29)
        Me.txtCal1.TabIndex = 35
        Me.txtCal1.Tag = "17,Calibration Parameter 1"
        '
        'txtRAmpHi
        '
        Me.txtRAmpHi.BackColor = System.Drawing.Color.Gainsboro
        Me.txtRAmpHi.Location = New System.Drawing.Point(548, 49)
        Me.txtRAmpHi.Name = "txtRAmpHi"
        Me.txtRAmpHi.ReadOnly = True
        Me.txtRAmpHi.Size = New System.Drawing.Size(76, 29)
        Me.txtRAmpHi.TabIndex = 34
        '
        'txtRAmpLo
        '
        Me.txtRAmpLo.BackColor = System.Drawing.Color.Gainsboro
        Me.txtRAmpLo.Location = New System.Drawing.Point(548, 18)
        Me.txtRAmpLo.Name = "txtRAmpLo"
        Me.txtRAmpLo.ReadOnly = True
        Me.txtRAmpLo.Size = New System.Drawing.Size(76, 29)
        Me.txtRAmpLo.TabIndex = 33
        '
        'txtUID
        '
        Me.txtUID.BackColor = System.Drawing.Color.White
        Me.txtUID.Location = New System.Drawing.Point(217, 358)
        Me.txtUID.Name = "txtUID"
        Me.txtUID.Size = New System.Drawing.Size(76, 29)
        Me.txtUID.TabIndex = 32
        Me.txtUID.Tag = "12,Unit ID"
        '
        'txtMode
        '
        Me.txtMode.BackColor = System.Drawing.Color.White
        Me.txtMode.Location = New System.Drawing.Point(217, 327)
        Me.txtMode.Name = "txtMode"
        Me.txtMode.Size = New System.Drawing.Size(76, 29)
        Me.txtMode.TabIndex = 31
        Me.txtMode.Tag = "11,Operating Mode"
        '
        'txtEcho
        '
        Me.txtEcho.BackColor = System.Drawing.Color.White
        Me.txtEcho.Location = New System.Drawing.Point(217, 296)
        Me.txtEcho.Name = "txtEcho"
        Me.txtEcho.Size = New System.Drawing.Size(76, 29)
        Me.txtEcho.TabIndex = 30
        Me.txtEcho.Tag = "8,Echo Status"
        '
        'txtSType
        '
        Me.txtSType.BackColor = System.Drawing.Color.White
        Me.txtSType.Location = New System.Drawing.Point(217, 265)
        Me.txtSType.Name = "txtSType"
        Me.txtSType.Size = New System.Drawing.Size(76, 29)
        Me.txtSType.TabIndex = 29
        Me.txtSType.Tag = "10,Sensor Type"
        '
        'txtAPL
        '
        Me.txtAPL.BackColor = System.Drawing.Color.White
        Me.txtAPL.Location = New System.Drawing.Point(217, 234)
        Me.txtAPL.Name = "txtAPL"
        Me.txtAPL.Size = New System.Drawing.Size(76, 29)
        Me.txtAPL.TabIndex = 28
        Me.txtAPL.Tag = "7,APL Configuration"
        '
        'txtSelfT
        '
        Me.txtSelfT.BackColor = System.Drawing.Color.White
        Me.txtSelfT.Location = New System.Drawing.Point(217, 203)
        Me.txtSelfT.Name = "txtSelfT"
        Me.txtSelfT.Size = New System.Drawing.Size(76, 29)
        Me.txtSelfT.TabIndex = 27
        Me.txtSelfT.Tag = "6,Self-Test Configfuration"
        '
        'txtWDT
        '
        Me.txtWDT.BackColor = System.Drawing.Color.White
        Me.txtWDT.Location = New System.Drawing.Point(217, 172)
        Me.txtWDT.Name = "txtWDT"
        Me.txtWDT.Size = New System.Drawing.Size(76, 29)
        Me.txtWDT.TabIndex = 26
        Me.txtWDT.Tag = "5,WDT Configuration"
        '
        'txtAvg
        '
        Me.txtAvg.BackColor = System.Drawing.Color.White
        Me.txtAvg.Location = New System.Drawing.Point(217, 141)
        Me.txtAvg.Name = "txtAvg"
        Me.txtAvg.Size = New System.Drawing.Size(76, 29)
        Me.txtAvg.TabIndex = 25
        Me.txtAvg.Tag = "4,Averaging"
        '
        'txtSamp
        '
        Me.txtSamp.BackColor = System.Drawing.Color.White
        Me.txtSamp.Location = New System.Drawing.Point(217, 110)
        Me.txtSamp.Name = "txtSamp"
        Me.txtSamp.Size = New System.Drawing.Size(76, 29)
        Me.txtSamp.TabIndex = 24
        Me.txtSamp.Tag = "3,Sampling Rate"
        '
        'txtModF
        '
        Me.txtModF.BackColor = System.Drawing.Color.White
        Me.txtModF.Location = New System.Drawing.Point(217, 79)
        Me.txtModF.Name = "txtModF"
        Me.txtModF.Size = New System.Drawing.Size(76, 29)
        Me.txtModF.TabIndex = 23
        Me.txtModF.Tag = "2,Modulation Frequency"
        '
        'txtRCur
        '
        Me.txtRCur.BackColor = System.Drawing.Color.White
        Me.txtRCur.Location = New System.Drawing.Point(217, 48)
        Me.txtRCur.Name = "txtRCur"
        Me.txtRCur.Size = New System.Drawing.Size(76, 29)
        Me.txtRCur.TabIndex = iSENS
        Me.txtRCur.Tag = "1,Reference Current"
        '
        'txtSCur
        '
        Me.txtSCur.BackColor = System.Drawing.Color.White
        Me.txtSCur.Location = New System.Drawing.Point(217, 17)
        Me.txtSCur.Name = "txtSCur"
        Me.txtSCur.Size = New System.Drawing.Size(76, 29)
        Me.txtSCur.TabIndex = iSPAN
        Me.txtSCur.Tag = "0,Sensor Current"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(340, 273)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(179, iSENS)
        Me.Label32.TabIndex = iZERO
        Me.Label32.Text = "Firmware version:"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(340, 241)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(123, iSENS)
        Me.Label31.TabIndex = 19
        Me.Label31.Text = "Cal Param6:"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(340, 211)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(128, iSENS)
        Me.Label30.TabIndex = 18
        Me.Label30.Text = "Cal Param 5:"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(339, 180)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(128, iSENS)
        Me.Label29.TabIndex = 17
        Me.Label29.Text = "Cal Param 4:"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(340, 149)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(128, iSENS)
        Me.Label28.TabIndex = 16
        Me.Label28.Text = "Cal Param 3:"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(340, 118)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(128, iSENS)
        Me.Label27.TabIndex = 15
        Me.Label27.Text = "Cal Param 2:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(340, 87)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(128, iSENS)
        Me.Label26.TabIndex = 14
        Me.Label26.Text = "Cal Param 1:"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(340, 55)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(196, iSENS)
        Me.Label25.TabIndex = 13
        Me.Label25.Text = "Ref. Amplitude High:"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(340, 24)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(193, iSENS)
        Me.Label24.TabIndex = 12
        Me.Label24.Text = "Ref. Amplitude Low:"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(25, 272)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(130, iSENS)
        Me.Label23.TabIndex = 11
        Me.Label23.Text = "SensorType:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(25, 365)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(77, iSENS)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "Unit ID:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(25, 334)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(166, iSENS)
        Me.Label21.TabIndex = 9
        Me.Label21.Text = "Operating Mode:"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(25, 303)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(129, iSENS)
        Me.Label20.TabIndex = 8
        Me.Label20.Text = "Echo Status:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(25, 241)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(121, iSENS)
        Me.Label19.TabIndex = 7
        Me.Label19.Text = "APL Config:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(25, 210)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(164, iSENS)
        Me.Label18.TabIndex = 6
        Me.Label18.Text = "Self-Test Config:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(25, 179)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(127, iSENS)
        Me.Label17.TabIndex = 5
        Me.Label17.Text = "WDT Config:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(25, 148)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(111, iSENS)
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "Averaging:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(25, 117)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(150, iSENS)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "Sampling Rate:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(25, 86)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(169, iSENS)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Modulation Freq:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(25, 55)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(187, iSENS)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Reference Current:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(25, 24)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(160, iSENS)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Sensor Current:"
        '
        'frmCalib
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(779, 410)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblFocus)
        Me.Controls.Add(Me.Panel6)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalib"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pnlGSESetup.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
