Namespace RalmeVo
Partial Class frmGauge
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdManual As System.Windows.Forms.Button
    Friend WithEvents cmdAuto As System.Windows.Forms.Button
    Friend WithEvents cmdOFF As System.Windows.Forms.Button
    Friend WithEvents lblCurrVal As System.Windows.Forms.Label
    Friend WithEvents lblLpName As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblFocus1 As System.Windows.Forms.Label
    Friend WithEvents cmdWetOff As System.Windows.Forms.Button
    Friend WithEvents cmdWetOn As System.Windows.Forms.Button
    Friend WithEvents cmdFoam As System.Windows.Forms.Button
    Friend WithEvents cmdO2Enrh As System.Windows.Forms.Button
    Friend WithEvents cmd4Gas As System.Windows.Forms.Button
    Friend WithEvents cmdSparge As System.Windows.Forms.Button
    Friend WithEvents pnlAddDel As System.Windows.Forms.Panel
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lblSetptUnits As System.Windows.Forms.Label
    Friend WithEvents opnlGains As System.Windows.Forms.Panel
    Friend WithEvents lblGains As System.Windows.Forms.Label
    Friend WithEvents cmdFactory As System.Windows.Forms.Button
    Friend WithEvents txtDeadband As System.Windows.Forms.TextBox
    Friend WithEvents lblDeadBand As System.Windows.Forms.Label
    Friend WithEvents txtNormal As System.Windows.Forms.TextBox
    Friend WithEvents lblNormal As System.Windows.Forms.Label
    Friend WithEvents txtIntegral As System.Windows.Forms.TextBox
    Friend WithEvents lblIntegral As System.Windows.Forms.Label
    Friend WithEvents txtProportional As System.Windows.Forms.TextBox
    Friend WithEvents lblProportional As System.Windows.Forms.Label
    Friend WithEvents opnlLimits As System.Windows.Forms.Panel
    Friend WithEvents txtDspHigh As System.Windows.Forms.TextBox
    Friend WithEvents lblDspHigh As System.Windows.Forms.Label
    Friend WithEvents txtDspLow As System.Windows.Forms.TextBox
    Friend WithEvents lblDspLow As System.Windows.Forms.Label
    Friend WithEvents txtSetHigh As System.Windows.Forms.TextBox
    Friend WithEvents lblSetHigh As System.Windows.Forms.Label
    Friend WithEvents txtSetLow As System.Windows.Forms.TextBox
    Friend WithEvents lblSetLow As System.Windows.Forms.Label
    Friend WithEvents lblLimits As System.Windows.Forms.Label
    Friend WithEvents opnlPWM As System.Windows.Forms.Panel
    Friend WithEvents lblPWM As System.Windows.Forms.Label
    Friend WithEvents txtPWM As System.Windows.Forms.TextBox
    Friend WithEvents opnlDecPl As System.Windows.Forms.Panel
    Friend WithEvents cmdDec1 As System.Windows.Forms.Button
    Friend WithEvents cmdDec0 As System.Windows.Forms.Button
    Friend WithEvents cmdDec2 As System.Windows.Forms.Button
    Friend WithEvents cmdDec3 As System.Windows.Forms.Button
    Friend WithEvents lblPWMUnits As System.Windows.Forms.Label
    Friend WithEvents lblDecPl As System.Windows.Forms.Label
    Friend WithEvents cmdFocus As System.Windows.Forms.Button
    Friend WithEvents txtFocus As System.Windows.Forms.TextBox
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdRstTotal As System.Windows.Forms.Button
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents txtMixFlow As System.Windows.Forms.TextBox
    Friend WithEvents lblMixFlow As System.Windows.Forms.Label
    Friend WithEvents lblControlMode As System.Windows.Forms.Label
    Friend WithEvents pnlMixSelect As System.Windows.Forms.Panel
    Friend WithEvents chkCO2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkO2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkN2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAir As System.Windows.Forms.CheckBox
    Friend WithEvents lblMixSel As System.Windows.Forms.Label
    Friend WithEvents lblFG As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblLpName = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.lblSet = New System.Windows.Forms.Label
        Me.lblSetHighLim = New System.Windows.Forms.Label
        Me.pnlSetpoint = New System.Windows.Forms.Panel
        Me.lblSetLowLim = New System.Windows.Forms.Label
        Me.lblSet2 = New System.Windows.Forms.Label
        Me.lblCV = New System.Windows.Forms.Label
        Me.lblCVHighLim = New System.Windows.Forms.Label
        Me.pnlCV = New System.Windows.Forms.Panel
        Me.lblCVLowLim = New System.Windows.Forms.Label
        Me.lblCV2 = New System.Windows.Forms.Label
        Me.lblOut = New System.Windows.Forms.Label
        Me.lblOutHighLim = New System.Windows.Forms.Label
        Me.pnlOut = New System.Windows.Forms.Panel
        Me.lblOutLowLim = New System.Windows.Forms.Label
        Me.lblOut2 = New System.Windows.Forms.Label
        Me.lblCurrVal = New System.Windows.Forms.Label
        Me.lblUnits = New System.Windows.Forms.Label
        Me.pnlAddDel = New System.Windows.Forms.Panel
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdDel = New System.Windows.Forms.Button
        Me.cmdConfiguration = New System.Windows.Forms.Button
        Me.picFwd = New System.Windows.Forms.PictureBox
        Me.picRev = New System.Windows.Forms.PictureBox
        Me.cmdFocus = New System.Windows.Forms.Button
        Me.txtFocus = New System.Windows.Forms.TextBox
        Me.lblFocus1 = New System.Windows.Forms.Label
        Me.lblControlMode = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.cmdOFF = New System.Windows.Forms.Button
        Me.cmdAuto = New System.Windows.Forms.Button
        Me.cmdManual = New System.Windows.Forms.Button
        Me.cmdFoam = New System.Windows.Forms.Button
        Me.cmdWetOn = New System.Windows.Forms.Button
        Me.cmdWetOff = New System.Windows.Forms.Button
        Me.cmdO2Enrh = New System.Windows.Forms.Button
        Me.cmd4Gas = New System.Windows.Forms.Button
        Me.cmdSparge = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblSetpoint = New System.Windows.Forms.Label
        Me.txtSetpoint = New System.Windows.Forms.TextBox
        Me.lblSetptUnits = New System.Windows.Forms.Label
        Me.opnlLimits = New System.Windows.Forms.Panel
        Me.lblLimits = New System.Windows.Forms.Label
        Me.lblSetLow = New System.Windows.Forms.Label
        Me.txtSetLow = New System.Windows.Forms.TextBox
        Me.lblSetHigh = New System.Windows.Forms.Label
        Me.txtSetHigh = New System.Windows.Forms.TextBox
        Me.lblDspLow = New System.Windows.Forms.Label
        Me.txtDspLow = New System.Windows.Forms.TextBox
        Me.lblDspHigh = New System.Windows.Forms.Label
        Me.txtDspHigh = New System.Windows.Forms.TextBox
        Me.opnlDecPl = New System.Windows.Forms.Panel
        Me.lblDecPl = New System.Windows.Forms.Label
        Me.cmdDec0 = New System.Windows.Forms.Button
        Me.cmdDec1 = New System.Windows.Forms.Button
        Me.cmdDec2 = New System.Windows.Forms.Button
        Me.cmdDec3 = New System.Windows.Forms.Button
        Me.opnlPWM = New System.Windows.Forms.Panel
        Me.lblPWM = New System.Windows.Forms.Label
        Me.txtPWM = New System.Windows.Forms.TextBox
        Me.lblPWMUnits = New System.Windows.Forms.Label
        Me.lblFB = New System.Windows.Forms.Label
        Me.txtFBand = New System.Windows.Forms.TextBox
        Me.lblFG = New System.Windows.Forms.Label
        Me.txtFGain = New System.Windows.Forms.TextBox
        Me.lblTotal = New System.Windows.Forms.Label
        Me.txtTotal = New System.Windows.Forms.TextBox
        Me.cmdRstTotal = New System.Windows.Forms.Button
        Me.cmdAlarmSettings = New System.Windows.Forms.Button
        Me.opnlGains = New System.Windows.Forms.Panel
        Me.lblGains = New System.Windows.Forms.Label
        Me.lblProportional = New System.Windows.Forms.Label
        Me.txtProportional = New System.Windows.Forms.TextBox
        Me.lblIntegral = New System.Windows.Forms.Label
        Me.txtIntegral = New System.Windows.Forms.TextBox
        Me.lblDeadBand = New System.Windows.Forms.Label
        Me.txtDeadband = New System.Windows.Forms.TextBox
        Me.lblNormal = New System.Windows.Forms.Label
        Me.txtNormal = New System.Windows.Forms.TextBox
        Me.cmdFactory = New System.Windows.Forms.Button
        Me.lblMixFlow = New System.Windows.Forms.Label
        Me.txtMixFlow = New System.Windows.Forms.TextBox
        Me.lblMixMin = New System.Windows.Forms.Label
        Me.txtMinFlow = New System.Windows.Forms.TextBox
        Me.pnlMixSelect = New System.Windows.Forms.Panel
        Me.lblMixSel = New System.Windows.Forms.Label
        Me.chkAir = New System.Windows.Forms.CheckBox
        Me.chkO2 = New System.Windows.Forms.CheckBox
        Me.chkN2 = New System.Windows.Forms.CheckBox
        Me.chkCO2 = New System.Windows.Forms.CheckBox
        Me.lblCycle = New System.Windows.Forms.Label
        Me.lblCyTime = New System.Windows.Forms.Label
        Me.txtCyTime = New System.Windows.Forms.TextBox
        Me.lblOffTime = New System.Windows.Forms.Label
        Me.txtOffTime = New System.Windows.Forms.TextBox
        Me.pnlTuning = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtBoost = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtCutOff = New System.Windows.Forms.TextBox
        Me.lblCascLin = New System.Windows.Forms.Label
        Me.cmbCascLin = New System.Windows.Forms.ComboBox
        Me.cmdTare = New System.Windows.Forms.Button
        Me.cmdZero = New System.Windows.Forms.Button
        Me.btnReverse = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4.SuspendLayout()
        Me.pnlAddDel.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.opnlLimits.SuspendLayout()
        Me.opnlDecPl.SuspendLayout()
        Me.opnlPWM.SuspendLayout()
        Me.opnlGains.SuspendLayout()
        Me.pnlMixSelect.SuspendLayout()
        Me.pnlTuning.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'lblLpName
        '
        Me.lblLpName.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLpName.Location = New System.Drawing.Point(4, 2)
        Me.lblLpName.Name = "lblLpName"
        Me.lblLpName.Size = New System.Drawing.Size(276, 28)
        Me.lblLpName.TabIndex = 0
        Me.lblLpName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.lblSet)
        Me.Panel4.Controls.Add(Me.lblSetHighLim)
        Me.Panel4.Controls.Add(Me.pnlSetpoint)
        Me.Panel4.Controls.Add(Me.lblSetLowLim)
        Me.Panel4.Controls.Add(Me.lblSet2)
        Me.Panel4.Controls.Add(Me.lblCV)
        Me.Panel4.Controls.Add(Me.lblCVHighLim)
        Me.Panel4.Controls.Add(Me.pnlCV)
        Me.Panel4.Controls.Add(Me.lblCVLowLim)
        Me.Panel4.Controls.Add(Me.lblCV2)
        Me.Panel4.Controls.Add(Me.lblOut)
        Me.Panel4.Controls.Add(Me.lblOutHighLim)
        Me.Panel4.Controls.Add(Me.pnlOut)
        Me.Panel4.Controls.Add(Me.lblOutLowLim)
        Me.Panel4.Controls.Add(Me.lblOut2)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Location = New System.Drawing.Point(4, 32)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(276, 300)
        Me.Panel4.TabIndex = 1
        '
        'lblSet
        '
        Me.lblSet.Location = New System.Drawing.Point(0, 4)
        Me.lblSet.Name = "lblSet"
        Me.lblSet.Size = New System.Drawing.Size(92, 20)
        Me.lblSet.TabIndex = 2
        Me.lblSet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSetHighLim
        '
        Me.lblSetHighLim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetHighLim.Location = New System.Drawing.Point(0, 26)
        Me.lblSetHighLim.Name = "lblSetHighLim"
        Me.lblSetHighLim.Size = New System.Drawing.Size(92, 18)
        Me.lblSetHighLim.TabIndex = 3
        Me.lblSetHighLim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlSetpoint
        '
        Me.pnlSetpoint.BackColor = System.Drawing.Color.White
        Me.pnlSetpoint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSetpoint.Location = New System.Drawing.Point(31, 46)
        Me.pnlSetpoint.Name = "pnlSetpoint"
        Me.pnlSetpoint.Size = New System.Drawing.Size(30, 200)
        Me.pnlSetpoint.TabIndex = 4
        '
        'lblSetLowLim
        '
        Me.lblSetLowLim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetLowLim.Location = New System.Drawing.Point(0, 250)
        Me.lblSetLowLim.Name = "lblSetLowLim"
        Me.lblSetLowLim.Size = New System.Drawing.Size(92, 18)
        Me.lblSetLowLim.TabIndex = 5
        Me.lblSetLowLim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet2
        '
        Me.lblSet2.BackColor = System.Drawing.Color.White
        Me.lblSet2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSet2.Location = New System.Drawing.Point(4, 272)
        Me.lblSet2.Name = "lblSet2"
        Me.lblSet2.Size = New System.Drawing.Size(84, 22)
        Me.lblSet2.TabIndex = 6
        Me.lblSet2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCV
        '
        Me.lblCV.Location = New System.Drawing.Point(92, 4)
        Me.lblCV.Name = "lblCV"
        Me.lblCV.Size = New System.Drawing.Size(92, 20)
        Me.lblCV.TabIndex = 7
        Me.lblCV.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCVHighLim
        '
        Me.lblCVHighLim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCVHighLim.Location = New System.Drawing.Point(92, 26)
        Me.lblCVHighLim.Name = "lblCVHighLim"
        Me.lblCVHighLim.Size = New System.Drawing.Size(92, 18)
        Me.lblCVHighLim.TabIndex = 8
        Me.lblCVHighLim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlCV
        '
        Me.pnlCV.BackColor = System.Drawing.Color.White
        Me.pnlCV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCV.Location = New System.Drawing.Point(123, 46)
        Me.pnlCV.Name = "pnlCV"
        Me.pnlCV.Size = New System.Drawing.Size(30, 200)
        Me.pnlCV.TabIndex = 9
        '
        'lblCVLowLim
        '
        Me.lblCVLowLim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCVLowLim.Location = New System.Drawing.Point(92, 250)
        Me.lblCVLowLim.Name = "lblCVLowLim"
        Me.lblCVLowLim.Size = New System.Drawing.Size(92, 18)
        Me.lblCVLowLim.TabIndex = 10
        Me.lblCVLowLim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCV2
        '
        Me.lblCV2.BackColor = System.Drawing.Color.White
        Me.lblCV2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCV2.Location = New System.Drawing.Point(96, 272)
        Me.lblCV2.Name = "lblCV2"
        Me.lblCV2.Size = New System.Drawing.Size(84, 22)
        Me.lblCV2.TabIndex = 11
        Me.lblCV2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOut
        '
        Me.lblOut.Location = New System.Drawing.Point(184, 4)
        Me.lblOut.Name = "lblOut"
        Me.lblOut.Size = New System.Drawing.Size(92, 20)
        Me.lblOut.TabIndex = 12
        Me.lblOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOutHighLim
        '
        Me.lblOutHighLim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutHighLim.Location = New System.Drawing.Point(184, 26)
        Me.lblOutHighLim.Name = "lblOutHighLim"
        Me.lblOutHighLim.Size = New System.Drawing.Size(92, 18)
        Me.lblOutHighLim.TabIndex = 13
        Me.lblOutHighLim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlOut
        '
        Me.pnlOut.BackColor = System.Drawing.Color.White
        Me.pnlOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOut.Location = New System.Drawing.Point(215, 46)
        Me.pnlOut.Name = "pnlOut"
        Me.pnlOut.Size = New System.Drawing.Size(30, 200)
        Me.pnlOut.TabIndex = 14
        '
        'lblOutLowLim
        '
        Me.lblOutLowLim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutLowLim.Location = New System.Drawing.Point(184, 250)
        Me.lblOutLowLim.Name = "lblOutLowLim"
        Me.lblOutLowLim.Size = New System.Drawing.Size(92, 18)
        Me.lblOutLowLim.TabIndex = 15
        Me.lblOutLowLim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOut2
        '
        Me.lblOut2.BackColor = System.Drawing.Color.White
        Me.lblOut2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOut2.Location = New System.Drawing.Point(188, 272)
        Me.lblOut2.Name = "lblOut2"
        Me.lblOut2.Size = New System.Drawing.Size(84, 22)
        Me.lblOut2.TabIndex = 16
        Me.lblOut2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrVal
        '
        Me.lblCurrVal.BackColor = System.Drawing.Color.White
        Me.lblCurrVal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCurrVal.Font = New System.Drawing.Font("Arial", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrVal.Location = New System.Drawing.Point(4, 338)
        Me.lblCurrVal.Name = "lblCurrVal"
        Me.lblCurrVal.Size = New System.Drawing.Size(160, 40)
        Me.lblCurrVal.TabIndex = 17
        Me.lblCurrVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUnits
        '
        Me.lblUnits.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnits.Location = New System.Drawing.Point(168, 346)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(112, 24)
        Me.lblUnits.TabIndex = 18
        Me.lblUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlAddDel
        '
        Me.pnlAddDel.Controls.Add(Me.cmdAdd)
        Me.pnlAddDel.Controls.Add(Me.cmdDel)
        Me.pnlAddDel.Location = New System.Drawing.Point(4, 380)
        Me.pnlAddDel.Name = "pnlAddDel"
        Me.pnlAddDel.Size = New System.Drawing.Size(276, 40)
        Me.pnlAddDel.TabIndex = 19
        Me.pnlAddDel.Visible = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.LightBlue
        Me.cmdAdd.Location = New System.Drawing.Point(4, 4)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(100, 32)
        Me.cmdAdd.TabIndex = 20
        Me.cmdAdd.Text = "Add"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdDel
        '
        Me.cmdDel.BackColor = System.Drawing.Color.LightBlue
        Me.cmdDel.Location = New System.Drawing.Point(110, 4)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(100, 32)
        Me.cmdDel.TabIndex = 21
        Me.cmdDel.Text = "Delete"
        Me.cmdDel.UseVisualStyleBackColor = False
        '
        'cmdConfiguration
        '
        Me.cmdConfiguration.BackColor = System.Drawing.Color.LightBlue
        Me.cmdConfiguration.Location = New System.Drawing.Point(214, 384)
        Me.cmdConfiguration.Name = "cmdConfiguration"
        Me.cmdConfiguration.Size = New System.Drawing.Size(66, 32)
        Me.cmdConfiguration.TabIndex = 22
        Me.cmdConfiguration.Text = "Config"
        Me.cmdConfiguration.UseVisualStyleBackColor = False
        Me.cmdConfiguration.Visible = False
        '
        'picFwd
        '
        Me.picFwd.Location = New System.Drawing.Point(150, 384)
        Me.picFwd.Name = "picFwd"
        Me.picFwd.Size = New System.Drawing.Size(32, 32)
        Me.picFwd.TabIndex = 23
        Me.picFwd.Visible = False
        '
        'picRev
        '
        Me.picRev.Location = New System.Drawing.Point(186, 384)
        Me.picRev.Name = "picRev"
        Me.picRev.Size = New System.Drawing.Size(32, 32)
        Me.picRev.TabIndex = 24
        Me.picRev.Visible = False
        '
        'cmdFocus
        '
        Me.cmdFocus.BackColor = System.Drawing.Color.LightBlue
        Me.cmdFocus.Location = New System.Drawing.Point(0, 0)
        Me.cmdFocus.Name = "cmdFocus"
        Me.cmdFocus.Size = New System.Drawing.Size(1, 1)
        Me.cmdFocus.TabIndex = 25
        Me.cmdFocus.TabStop = False
        Me.cmdFocus.Text = ""
        Me.cmdFocus.UseVisualStyleBackColor = False
        '
        'txtFocus
        '
        Me.txtFocus.BackColor = System.Drawing.Color.White
        Me.txtFocus.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFocus.Location = New System.Drawing.Point(0, 0)
        Me.txtFocus.Name = "txtFocus"
        Me.txtFocus.Size = New System.Drawing.Size(1, 26)
        Me.txtFocus.TabIndex = 26
        Me.txtFocus.TabStop = False
        Me.txtFocus.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtFocus.Visible = False
        '
        'lblFocus1
        '
        Me.lblFocus1.Location = New System.Drawing.Point(0, 0)
        Me.lblFocus1.Name = "lblFocus1"
        Me.lblFocus1.Size = New System.Drawing.Size(1, 1)
        Me.lblFocus1.TabIndex = 27
        Me.lblFocus1.Visible = False
        '
        'lblControlMode
        '
        Me.lblControlMode.Location = New System.Drawing.Point(286, 4)
        Me.lblControlMode.Name = "lblControlMode"
        Me.lblControlMode.Size = New System.Drawing.Size(128, 20)
        Me.lblControlMode.TabIndex = 28
        Me.lblControlMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.cmdOFF)
        Me.Panel2.Controls.Add(Me.cmdAuto)
        Me.Panel2.Controls.Add(Me.cmdManual)
        Me.Panel2.Controls.Add(Me.cmdFoam)
        Me.Panel2.Controls.Add(Me.cmdWetOn)
        Me.Panel2.Controls.Add(Me.cmdWetOff)
        Me.Panel2.Controls.Add(Me.cmdO2Enrh)
        Me.Panel2.Controls.Add(Me.cmd4Gas)
        Me.Panel2.Controls.Add(Me.cmdSparge)
        Me.Panel2.Location = New System.Drawing.Point(286, 26)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(128, 208)
        Me.Panel2.TabIndex = 29
        '
        'cmdOFF
        '
        Me.cmdOFF.BackColor = System.Drawing.Color.LightBlue
        Me.cmdOFF.Location = New System.Drawing.Point(4, 4)
        Me.cmdOFF.Name = "cmdOFF"
        Me.cmdOFF.Size = New System.Drawing.Size(120, 30)
        Me.cmdOFF.TabIndex = 30
        Me.cmdOFF.Text = "Off"
        Me.cmdOFF.UseVisualStyleBackColor = False
        '
        'cmdAuto
        '
        Me.cmdAuto.BackColor = System.Drawing.Color.LightBlue
        Me.cmdAuto.Location = New System.Drawing.Point(4, 38)
        Me.cmdAuto.Name = "cmdAuto"
        Me.cmdAuto.Size = New System.Drawing.Size(120, 30)
        Me.cmdAuto.TabIndex = 31
        Me.cmdAuto.Text = "Auto"
        Me.cmdAuto.UseVisualStyleBackColor = False
        '
        'cmdManual
        '
        Me.cmdManual.BackColor = System.Drawing.Color.LightBlue
        Me.cmdManual.Location = New System.Drawing.Point(4, 72)
        Me.cmdManual.Name = "cmdManual"
        Me.cmdManual.Size = New System.Drawing.Size(120, 30)
        Me.cmdManual.TabIndex = 32
        Me.cmdManual.Text = "Manual"
        Me.cmdManual.UseVisualStyleBackColor = False
        '
        'cmdFoam
        '
        Me.cmdFoam.BackColor = System.Drawing.Color.LightBlue
        Me.cmdFoam.Location = New System.Drawing.Point(4, 106)
        Me.cmdFoam.Name = "cmdFoam"
        Me.cmdFoam.Size = New System.Drawing.Size(120, 30)
        Me.cmdFoam.TabIndex = 33
        Me.cmdFoam.Text = "Foam"
        Me.cmdFoam.UseVisualStyleBackColor = False
        '
        'cmdWetOn
        '
        Me.cmdWetOn.BackColor = System.Drawing.Color.LightBlue
        Me.cmdWetOn.Location = New System.Drawing.Point(4, 140)
        Me.cmdWetOn.Name = "cmdWetOn"
        Me.cmdWetOn.Size = New System.Drawing.Size(120, 30)
        Me.cmdWetOn.TabIndex = 34
        Me.cmdWetOn.Text = "Wet On"
        Me.cmdWetOn.UseVisualStyleBackColor = False
        '
        'cmdWetOff
        '
        Me.cmdWetOff.BackColor = System.Drawing.Color.LightBlue
        Me.cmdWetOff.Location = New System.Drawing.Point(4, 174)
        Me.cmdWetOff.Name = "cmdWetOff"
        Me.cmdWetOff.Size = New System.Drawing.Size(120, 30)
        Me.cmdWetOff.TabIndex = 35
        Me.cmdWetOff.Text = "Wet Off"
        Me.cmdWetOff.UseVisualStyleBackColor = False
        '
        'cmdO2Enrh
        '
        Me.cmdO2Enrh.BackColor = System.Drawing.Color.LightBlue
        Me.cmdO2Enrh.Location = New System.Drawing.Point(4, 208)
        Me.cmdO2Enrh.Name = "cmdO2Enrh"
        Me.cmdO2Enrh.Size = New System.Drawing.Size(120, 30)
        Me.cmdO2Enrh.TabIndex = 36
        Me.cmdO2Enrh.Text = "O2 Enrich"
        Me.cmdO2Enrh.UseVisualStyleBackColor = False
        '
        'cmd4Gas
        '
        Me.cmd4Gas.BackColor = System.Drawing.Color.LightBlue
        Me.cmd4Gas.Location = New System.Drawing.Point(4, 242)
        Me.cmd4Gas.Name = "cmd4Gas"
        Me.cmd4Gas.Size = New System.Drawing.Size(120, 30)
        Me.cmd4Gas.TabIndex = 37
        Me.cmd4Gas.Text = "4-Gas"
        Me.cmd4Gas.UseVisualStyleBackColor = False
        '
        'cmdSparge
        '
        Me.cmdSparge.BackColor = System.Drawing.Color.LightBlue
        Me.cmdSparge.Location = New System.Drawing.Point(4, 276)
        Me.cmdSparge.Name = "cmdSparge"
        Me.cmdSparge.Size = New System.Drawing.Size(120, 30)
        Me.cmdSparge.TabIndex = 38
        Me.cmdSparge.Text = "Sparge"
        Me.cmdSparge.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblSetpoint)
        Me.Panel1.Controls.Add(Me.txtSetpoint)
        Me.Panel1.Controls.Add(Me.lblSetptUnits)
        Me.Panel1.Location = New System.Drawing.Point(286, 238)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(128, 94)
        Me.Panel1.TabIndex = 39
        '
        'lblSetpoint
        '
        Me.lblSetpoint.Location = New System.Drawing.Point(0, 0)
        Me.lblSetpoint.Name = "lblSetpoint"
        Me.lblSetpoint.Size = New System.Drawing.Size(128, 20)
        Me.lblSetpoint.TabIndex = 40
        Me.lblSetpoint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtSetpoint
        '
        Me.txtSetpoint.BackColor = System.Drawing.Color.White
        Me.txtSetpoint.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSetpoint.Location = New System.Drawing.Point(4, 22)
        Me.txtSetpoint.Name = "txtSetpoint"
        Me.txtSetpoint.Size = New System.Drawing.Size(120, 32)
        Me.txtSetpoint.TabIndex = 41
        Me.txtSetpoint.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblSetptUnits
        '
        Me.lblSetptUnits.Location = New System.Drawing.Point(0, 58)
        Me.lblSetptUnits.Name = "lblSetptUnits"
        Me.lblSetptUnits.Size = New System.Drawing.Size(128, 20)
        Me.lblSetptUnits.TabIndex = 42
        Me.lblSetptUnits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'opnlLimits
        '
        Me.opnlLimits.Controls.Add(Me.lblLimits)
        Me.opnlLimits.Controls.Add(Me.lblSetLow)
        Me.opnlLimits.Controls.Add(Me.txtSetLow)
        Me.opnlLimits.Controls.Add(Me.lblSetHigh)
        Me.opnlLimits.Controls.Add(Me.txtSetHigh)
        Me.opnlLimits.Controls.Add(Me.lblDspLow)
        Me.opnlLimits.Controls.Add(Me.txtDspLow)
        Me.opnlLimits.Controls.Add(Me.lblDspHigh)
        Me.opnlLimits.Controls.Add(Me.txtDspHigh)
        Me.opnlLimits.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.opnlLimits.Location = New System.Drawing.Point(420, 4)
        Me.opnlLimits.Name = "opnlLimits"
        Me.opnlLimits.Size = New System.Drawing.Size(200, 132)
        Me.opnlLimits.TabIndex = 43
        '
        'lblLimits
        '
        Me.lblLimits.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimits.Location = New System.Drawing.Point(0, 2)
        Me.lblLimits.Name = "lblLimits"
        Me.lblLimits.Size = New System.Drawing.Size(198, 20)
        Me.lblLimits.TabIndex = 44
        Me.lblLimits.Text = "Limits"
        Me.lblLimits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSetLow
        '
        Me.lblSetLow.Location = New System.Drawing.Point(4, 27)
        Me.lblSetLow.Name = "lblSetLow"
        Me.lblSetLow.Size = New System.Drawing.Size(100, 20)
        Me.lblSetLow.TabIndex = 45
        Me.lblSetLow.Text = "SP Low"
        Me.lblSetLow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSetLow
        '
        Me.txtSetLow.BackColor = System.Drawing.Color.White
        Me.txtSetLow.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSetLow.Location = New System.Drawing.Point(104, 24)
        Me.txtSetLow.Name = "txtSetLow"
        Me.txtSetLow.Size = New System.Drawing.Size(90, 26)
        Me.txtSetLow.TabIndex = 46
        Me.txtSetLow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblSetHigh
        '
        Me.lblSetHigh.Location = New System.Drawing.Point(4, 53)
        Me.lblSetHigh.Name = "lblSetHigh"
        Me.lblSetHigh.Size = New System.Drawing.Size(100, 20)
        Me.lblSetHigh.TabIndex = 47
        Me.lblSetHigh.Text = "SP High"
        Me.lblSetHigh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSetHigh
        '
        Me.txtSetHigh.BackColor = System.Drawing.Color.White
        Me.txtSetHigh.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSetHigh.Location = New System.Drawing.Point(104, 50)
        Me.txtSetHigh.Name = "txtSetHigh"
        Me.txtSetHigh.Size = New System.Drawing.Size(90, 26)
        Me.txtSetHigh.TabIndex = 48
        Me.txtSetHigh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDspLow
        '
        Me.lblDspLow.Location = New System.Drawing.Point(4, 79)
        Me.lblDspLow.Name = "lblDspLow"
        Me.lblDspLow.Size = New System.Drawing.Size(100, 20)
        Me.lblDspLow.TabIndex = 49
        Me.lblDspLow.Text = "Display Low"
        Me.lblDspLow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDspLow
        '
        Me.txtDspLow.BackColor = System.Drawing.Color.White
        Me.txtDspLow.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDspLow.Location = New System.Drawing.Point(104, 76)
        Me.txtDspLow.Name = "txtDspLow"
        Me.txtDspLow.Size = New System.Drawing.Size(90, 26)
        Me.txtDspLow.TabIndex = 50
        Me.txtDspLow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDspHigh
        '
        Me.lblDspHigh.Location = New System.Drawing.Point(4, 105)
        Me.lblDspHigh.Name = "lblDspHigh"
        Me.lblDspHigh.Size = New System.Drawing.Size(100, 20)
        Me.lblDspHigh.TabIndex = 51
        Me.lblDspHigh.Text = "Display High"
        Me.lblDspHigh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDspHigh
        '
        Me.txtDspHigh.BackColor = System.Drawing.Color.White
        Me.txtDspHigh.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDspHigh.Location = New System.Drawing.Point(104, 102)
        Me.txtDspHigh.Name = "txtDspHigh"
        Me.txtDspHigh.Size = New System.Drawing.Size(90, 26)
        Me.txtDspHigh.TabIndex = 52
        Me.txtDspHigh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'opnlDecPl
        '
        Me.opnlDecPl.Controls.Add(Me.lblDecPl)
        Me.opnlDecPl.Controls.Add(Me.cmdDec0)
        Me.opnlDecPl.Controls.Add(Me.cmdDec1)
        Me.opnlDecPl.Controls.Add(Me.cmdDec2)
        Me.opnlDecPl.Controls.Add(Me.cmdDec3)
        Me.opnlDecPl.Location = New System.Drawing.Point(420, 141)
        Me.opnlDecPl.Name = "opnlDecPl"
        Me.opnlDecPl.Size = New System.Drawing.Size(200, 80)
        Me.opnlDecPl.TabIndex = 53
        '
        'lblDecPl
        '
        Me.lblDecPl.Location = New System.Drawing.Point(10, 2)
        Me.lblDecPl.Name = "lblDecPl"
        Me.lblDecPl.Size = New System.Drawing.Size(190, 20)
        Me.lblDecPl.TabIndex = 54
        Me.lblDecPl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdDec0
        '
        Me.cmdDec0.BackColor = System.Drawing.Color.LightBlue
        Me.cmdDec0.Location = New System.Drawing.Point(10, 24)
        Me.cmdDec0.Name = "cmdDec0"
        Me.cmdDec0.Size = New System.Drawing.Size(90, 20)
        Me.cmdDec0.TabIndex = 55
        Me.cmdDec0.Text = ""
        Me.cmdDec0.UseVisualStyleBackColor = False
        '
        'cmdDec1
        '
        Me.cmdDec1.BackColor = System.Drawing.Color.LightBlue
        Me.cmdDec1.Location = New System.Drawing.Point(10, 46)
        Me.cmdDec1.Name = "cmdDec1"
        Me.cmdDec1.Size = New System.Drawing.Size(90, 20)
        Me.cmdDec1.TabIndex = 56
        Me.cmdDec1.Text = ""
        Me.cmdDec1.UseVisualStyleBackColor = False
        '
        'cmdDec2
        '
        Me.cmdDec2.BackColor = System.Drawing.Color.LightBlue
        Me.cmdDec2.Location = New System.Drawing.Point(102, 24)
        Me.cmdDec2.Name = "cmdDec2"
        Me.cmdDec2.Size = New System.Drawing.Size(90, 20)
        Me.cmdDec2.TabIndex = 57
        Me.cmdDec2.Text = ""
        Me.cmdDec2.UseVisualStyleBackColor = False
        '
        'cmdDec3
        '
        Me.cmdDec3.BackColor = System.Drawing.Color.LightBlue
        Me.cmdDec3.Location = New System.Drawing.Point(102, 46)
        Me.cmdDec3.Name = "cmdDec3"
        Me.cmdDec3.Size = New System.Drawing.Size(90, 20)
        Me.cmdDec3.TabIndex = 58
        Me.cmdDec3.Text = ""
        Me.cmdDec3.UseVisualStyleBackColor = False
        '
        'opnlPWM
        '
        Me.opnlPWM.Controls.Add(Me.lblPWM)
        Me.opnlPWM.Controls.Add(Me.txtPWM)
        Me.opnlPWM.Controls.Add(Me.lblPWMUnits)
        Me.opnlPWM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.opnlPWM.Location = New System.Drawing.Point(420, 226)
        Me.opnlPWM.Name = "opnlPWM"
        Me.opnlPWM.Size = New System.Drawing.Size(200, 32)
        Me.opnlPWM.TabIndex = 59
        '
        'lblPWM
        '
        Me.lblPWM.Location = New System.Drawing.Point(4, 6)
        Me.lblPWM.Name = "lblPWM"
        Me.lblPWM.Size = New System.Drawing.Size(96, 20)
        Me.lblPWM.TabIndex = 60
        Me.lblPWM.Text = "PWM Period"
        Me.lblPWM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPWM
        '
        Me.txtPWM.BackColor = System.Drawing.Color.White
        Me.txtPWM.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPWM.Location = New System.Drawing.Point(100, 2)
        Me.txtPWM.Name = "txtPWM"
        Me.txtPWM.Size = New System.Drawing.Size(60, 26)
        Me.txtPWM.TabIndex = 61
        Me.txtPWM.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPWMUnits
        '
        Me.lblPWMUnits.Location = New System.Drawing.Point(162, 6)
        Me.lblPWMUnits.Name = "lblPWMUnits"
        Me.lblPWMUnits.Size = New System.Drawing.Size(34, 20)
        Me.lblPWMUnits.TabIndex = 62
        Me.lblPWMUnits.Text = "sec"
        Me.lblPWMUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFB
        '
        Me.lblFB.Location = New System.Drawing.Point(420, 264)
        Me.lblFB.Name = "lblFB"
        Me.lblFB.Size = New System.Drawing.Size(100, 20)
        Me.lblFB.TabIndex = 63
        Me.lblFB.Text = "Filter Band"
        Me.lblFB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFB.Visible = False
        '
        'txtFBand
        '
        Me.txtFBand.BackColor = System.Drawing.Color.White
        Me.txtFBand.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFBand.Location = New System.Drawing.Point(520, 262)
        Me.txtFBand.Name = "txtFBand"
        Me.txtFBand.Size = New System.Drawing.Size(100, 26)
        Me.txtFBand.TabIndex = 64
        Me.txtFBand.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtFBand.Visible = False
        '
        'lblFG
        '
        Me.lblFG.Location = New System.Drawing.Point(420, 290)
        Me.lblFG.Name = "lblFG"
        Me.lblFG.Size = New System.Drawing.Size(100, 20)
        Me.lblFG.TabIndex = 65
        Me.lblFG.Text = "Filter Gain"
        Me.lblFG.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFG.Visible = False
        '
        'txtFGain
        '
        Me.txtFGain.BackColor = System.Drawing.Color.White
        Me.txtFGain.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFGain.Location = New System.Drawing.Point(520, 288)
        Me.txtFGain.Name = "txtFGain"
        Me.txtFGain.Size = New System.Drawing.Size(100, 26)
        Me.txtFGain.TabIndex = 66
        Me.txtFGain.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtFGain.Visible = False
        '
        'lblTotal
        '
        Me.lblTotal.Location = New System.Drawing.Point(420, 330)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(100, 24)
        Me.lblTotal.TabIndex = 67
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTotal.Visible = False
        '
        'txtTotal
        '
        Me.txtTotal.BackColor = System.Drawing.Color.White
        Me.txtTotal.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotal.Location = New System.Drawing.Point(520, 328)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(100, 26)
        Me.txtTotal.TabIndex = 68
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtTotal.Visible = False
        '
        'cmdRstTotal
        '
        Me.cmdRstTotal.BackColor = System.Drawing.Color.LightBlue
        Me.cmdRstTotal.Location = New System.Drawing.Point(520, 360)
        Me.cmdRstTotal.Name = "cmdRstTotal"
        Me.cmdRstTotal.Size = New System.Drawing.Size(100, 30)
        Me.cmdRstTotal.TabIndex = 69
        Me.cmdRstTotal.Text = "Reset"
        Me.cmdRstTotal.UseVisualStyleBackColor = False
        Me.cmdRstTotal.Visible = False
        '
        'cmdAlarmSettings
        '
        Me.cmdAlarmSettings.BackColor = System.Drawing.Color.LightBlue
        Me.cmdAlarmSettings.Location = New System.Drawing.Point(286, 340)
        Me.cmdAlarmSettings.Name = "cmdAlarmSettings"
        Me.cmdAlarmSettings.Size = New System.Drawing.Size(128, 40)
        Me.cmdAlarmSettings.TabIndex = 70
        Me.cmdAlarmSettings.Text = "Alarms"
        Me.cmdAlarmSettings.UseVisualStyleBackColor = False
        '
        'opnlGains
        '
        Me.opnlGains.Controls.Add(Me.lblGains)
        Me.opnlGains.Controls.Add(Me.lblProportional)
        Me.opnlGains.Controls.Add(Me.txtProportional)
        Me.opnlGains.Controls.Add(Me.lblIntegral)
        Me.opnlGains.Controls.Add(Me.txtIntegral)
        Me.opnlGains.Controls.Add(Me.lblDeadBand)
        Me.opnlGains.Controls.Add(Me.txtDeadband)
        Me.opnlGains.Controls.Add(Me.lblNormal)
        Me.opnlGains.Controls.Add(Me.txtNormal)
        Me.opnlGains.Controls.Add(Me.cmdFactory)
        Me.opnlGains.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.opnlGains.Location = New System.Drawing.Point(626, 4)
        Me.opnlGains.Name = "opnlGains"
        Me.opnlGains.Size = New System.Drawing.Size(162, 158)
        Me.opnlGains.TabIndex = 71
        '
        'lblGains
        '
        Me.lblGains.Font = New System.Drawing.Font("Arial", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGains.Location = New System.Drawing.Point(0, 2)
        Me.lblGains.Name = "lblGains"
        Me.lblGains.Size = New System.Drawing.Size(160, 20)
        Me.lblGains.TabIndex = 72
        Me.lblGains.Text = "Gains"
        Me.lblGains.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProportional
        '
        Me.lblProportional.Location = New System.Drawing.Point(4, 27)
        Me.lblProportional.Name = "lblProportional"
        Me.lblProportional.Size = New System.Drawing.Size(86, 20)
        Me.lblProportional.TabIndex = 73
        Me.lblProportional.Text = "P"
        Me.lblProportional.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtProportional
        '
        Me.txtProportional.BackColor = System.Drawing.Color.White
        Me.txtProportional.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProportional.Location = New System.Drawing.Point(90, 24)
        Me.txtProportional.Name = "txtProportional"
        Me.txtProportional.Size = New System.Drawing.Size(66, 26)
        Me.txtProportional.TabIndex = 74
        Me.txtProportional.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblIntegral
        '
        Me.lblIntegral.Location = New System.Drawing.Point(4, 53)
        Me.lblIntegral.Name = "lblIntegral"
        Me.lblIntegral.Size = New System.Drawing.Size(86, 20)
        Me.lblIntegral.TabIndex = 75
        Me.lblIntegral.Text = "I"
        Me.lblIntegral.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtIntegral
        '
        Me.txtIntegral.BackColor = System.Drawing.Color.White
        Me.txtIntegral.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIntegral.Location = New System.Drawing.Point(90, 50)
        Me.txtIntegral.Name = "txtIntegral"
        Me.txtIntegral.Size = New System.Drawing.Size(66, 26)
        Me.txtIntegral.TabIndex = 76
        Me.txtIntegral.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDeadBand
        '
        Me.lblDeadBand.Location = New System.Drawing.Point(4, 79)
        Me.lblDeadBand.Name = "lblDeadBand"
        Me.lblDeadBand.Size = New System.Drawing.Size(86, 20)
        Me.lblDeadBand.TabIndex = 77
        Me.lblDeadBand.Text = "Deadband"
        Me.lblDeadBand.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDeadband
        '
        Me.txtDeadband.BackColor = System.Drawing.Color.White
        Me.txtDeadband.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDeadband.Location = New System.Drawing.Point(90, 76)
        Me.txtDeadband.Name = "txtDeadband"
        Me.txtDeadband.Size = New System.Drawing.Size(66, 26)
        Me.txtDeadband.TabIndex = 78
        Me.txtDeadband.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblNormal
        '
        Me.lblNormal.Location = New System.Drawing.Point(4, 105)
        Me.lblNormal.Name = "lblNormal"
        Me.lblNormal.Size = New System.Drawing.Size(86, 20)
        Me.lblNormal.TabIndex = 79
        Me.lblNormal.Text = "Normal"
        Me.lblNormal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNormal
        '
        Me.txtNormal.BackColor = System.Drawing.Color.White
        Me.txtNormal.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNormal.Location = New System.Drawing.Point(90, 102)
        Me.txtNormal.Name = "txtNormal"
        Me.txtNormal.Size = New System.Drawing.Size(66, 26)
        Me.txtNormal.TabIndex = 80
        Me.txtNormal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdFactory
        '
        Me.cmdFactory.BackColor = System.Drawing.Color.LightBlue
        Me.cmdFactory.Location = New System.Drawing.Point(4, 128)
        Me.cmdFactory.Name = "cmdFactory"
        Me.cmdFactory.Size = New System.Drawing.Size(152, 26)
        Me.cmdFactory.TabIndex = 81
        Me.cmdFactory.Text = "Factory"
        Me.cmdFactory.UseVisualStyleBackColor = False
        '
        'lblMixFlow
        '
        Me.lblMixFlow.Location = New System.Drawing.Point(626, 166)
        Me.lblMixFlow.Name = "lblMixFlow"
        Me.lblMixFlow.Size = New System.Drawing.Size(162, 18)
        Me.lblMixFlow.TabIndex = 82
        Me.lblMixFlow.Text = "Mix Flow"
        Me.lblMixFlow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMixFlow.Visible = False
        '
        'txtMixFlow
        '
        Me.txtMixFlow.BackColor = System.Drawing.Color.White
        Me.txtMixFlow.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMixFlow.Location = New System.Drawing.Point(626, 184)
        Me.txtMixFlow.Name = "txtMixFlow"
        Me.txtMixFlow.Size = New System.Drawing.Size(162, 26)
        Me.txtMixFlow.TabIndex = 83
        Me.txtMixFlow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtMixFlow.Visible = False
        '
        'lblMixMin
        '
        Me.lblMixMin.Location = New System.Drawing.Point(626, 210)
        Me.lblMixMin.Name = "lblMixMin"
        Me.lblMixMin.Size = New System.Drawing.Size(162, 18)
        Me.lblMixMin.TabIndex = 84
        Me.lblMixMin.Text = "Min Flow"
        Me.lblMixMin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMixMin.Visible = False
        '
        'txtMinFlow
        '
        Me.txtMinFlow.BackColor = System.Drawing.Color.White
        Me.txtMinFlow.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMinFlow.Location = New System.Drawing.Point(626, 228)
        Me.txtMinFlow.Name = "txtMinFlow"
        Me.txtMinFlow.Size = New System.Drawing.Size(162, 26)
        Me.txtMinFlow.TabIndex = 85
        Me.txtMinFlow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtMinFlow.Visible = False
        '
        'pnlMixSelect
        '
        Me.pnlMixSelect.Controls.Add(Me.lblMixSel)
        Me.pnlMixSelect.Controls.Add(Me.chkAir)
        Me.pnlMixSelect.Controls.Add(Me.chkO2)
        Me.pnlMixSelect.Controls.Add(Me.chkN2)
        Me.pnlMixSelect.Controls.Add(Me.chkCO2)
        Me.pnlMixSelect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlMixSelect.Location = New System.Drawing.Point(626, 256)
        Me.pnlMixSelect.Name = "pnlMixSelect"
        Me.pnlMixSelect.Size = New System.Drawing.Size(162, 76)
        Me.pnlMixSelect.TabIndex = 86
        Me.pnlMixSelect.Visible = False
        '
        'lblMixSel
        '
        Me.lblMixSel.Location = New System.Drawing.Point(0, 2)
        Me.lblMixSel.Name = "lblMixSel"
        Me.lblMixSel.Size = New System.Drawing.Size(160, 18)
        Me.lblMixSel.TabIndex = 87
        Me.lblMixSel.Text = "Gas"
        Me.lblMixSel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkAir
        '
        Me.chkAir.Location = New System.Drawing.Point(8, 22)
        Me.chkAir.Name = "chkAir"
        Me.chkAir.Size = New System.Drawing.Size(70, 24)
        Me.chkAir.TabIndex = 88
        Me.chkAir.Text = "Air"
        '
        'chkO2
        '
        Me.chkO2.Location = New System.Drawing.Point(84, 22)
        Me.chkO2.Name = "chkO2"
        Me.chkO2.Size = New System.Drawing.Size(70, 24)
        Me.chkO2.TabIndex = 89
        Me.chkO2.Text = "O2"
        '
        'chkN2
        '
        Me.chkN2.Location = New System.Drawing.Point(8, 48)
        Me.chkN2.Name = "chkN2"
        Me.chkN2.Size = New System.Drawing.Size(70, 24)
        Me.chkN2.TabIndex = 90
        Me.chkN2.Text = "N2"
        '
        'chkCO2
        '
        Me.chkCO2.Location = New System.Drawing.Point(84, 48)
        Me.chkCO2.Name = "chkCO2"
        Me.chkCO2.Size = New System.Drawing.Size(70, 24)
        Me.chkCO2.TabIndex = 91
        Me.chkCO2.Text = "CO2"
        '
        'lblCycle
        '
        Me.lblCycle.Location = New System.Drawing.Point(626, 336)
        Me.lblCycle.Name = "lblCycle"
        Me.lblCycle.Size = New System.Drawing.Size(162, 18)
        Me.lblCycle.TabIndex = 92
        Me.lblCycle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblCycle.Visible = False
        '
        'lblCyTime
        '
        Me.lblCyTime.Location = New System.Drawing.Point(626, 358)
        Me.lblCyTime.Name = "lblCyTime"
        Me.lblCyTime.Size = New System.Drawing.Size(92, 20)
        Me.lblCyTime.TabIndex = 93
        Me.lblCyTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCyTime.Visible = False
        '
        'txtCyTime
        '
        Me.txtCyTime.BackColor = System.Drawing.Color.White
        Me.txtCyTime.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCyTime.Location = New System.Drawing.Point(718, 356)
        Me.txtCyTime.Name = "txtCyTime"
        Me.txtCyTime.Size = New System.Drawing.Size(70, 26)
        Me.txtCyTime.TabIndex = 94
        Me.txtCyTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtCyTime.Visible = False
        '
        'lblOffTime
        '
        Me.lblOffTime.Location = New System.Drawing.Point(626, 384)
        Me.lblOffTime.Name = "lblOffTime"
        Me.lblOffTime.Size = New System.Drawing.Size(92, 20)
        Me.lblOffTime.TabIndex = 95
        Me.lblOffTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblOffTime.Visible = False
        '
        'txtOffTime
        '
        Me.txtOffTime.BackColor = System.Drawing.Color.White
        Me.txtOffTime.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOffTime.Location = New System.Drawing.Point(718, 382)
        Me.txtOffTime.Name = "txtOffTime"
        Me.txtOffTime.Size = New System.Drawing.Size(70, 26)
        Me.txtOffTime.TabIndex = 96
        Me.txtOffTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOffTime.Visible = False
        '
        'pnlTuning
        '
        Me.pnlTuning.Controls.Add(Me.Label1)
        Me.pnlTuning.Controls.Add(Me.txtBoost)
        Me.pnlTuning.Controls.Add(Me.Label2)
        Me.pnlTuning.Controls.Add(Me.txtCutOff)
        Me.pnlTuning.Controls.Add(Me.lblCascLin)
        Me.pnlTuning.Controls.Add(Me.cmbCascLin)
        Me.pnlTuning.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTuning.Location = New System.Drawing.Point(626, 166)
        Me.pnlTuning.Name = "pnlTuning"
        Me.pnlTuning.Size = New System.Drawing.Size(162, 108)
        Me.pnlTuning.TabIndex = 97
        Me.pnlTuning.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 20)
        Me.Label1.TabIndex = 98
        Me.Label1.Text = "Integral Boost"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBoost
        '
        Me.txtBoost.BackColor = System.Drawing.Color.White
        Me.txtBoost.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBoost.Location = New System.Drawing.Point(94, 2)
        Me.txtBoost.Name = "txtBoost"
        Me.txtBoost.Size = New System.Drawing.Size(62, 26)
        Me.txtBoost.TabIndex = 99
        Me.txtBoost.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 20)
        Me.Label2.TabIndex = 100
        Me.Label2.Text = "CutOff Band"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCutOff
        '
        Me.txtCutOff.BackColor = System.Drawing.Color.White
        Me.txtCutOff.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCutOff.Location = New System.Drawing.Point(94, 28)
        Me.txtCutOff.Name = "txtCutOff"
        Me.txtCutOff.Size = New System.Drawing.Size(62, 26)
        Me.txtCutOff.TabIndex = 101
        Me.txtCutOff.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCascLin
        '
        Me.lblCascLin.Location = New System.Drawing.Point(4, 56)
        Me.lblCascLin.Name = "lblCascLin"
        Me.lblCascLin.Size = New System.Drawing.Size(152, 20)
        Me.lblCascLin.TabIndex = 102
        Me.lblCascLin.Text = "Cascade Linearity"
        Me.lblCascLin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbCascLin
        '
        Me.cmbCascLin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCascLin.Location = New System.Drawing.Point(4, 78)
        Me.cmbCascLin.Name = "cmbCascLin"
        Me.cmbCascLin.Size = New System.Drawing.Size(152, 24)
        Me.cmbCascLin.TabIndex = 103
        '
        'cmdTare
        '
        Me.cmdTare.BackColor = System.Drawing.Color.LightBlue
        Me.cmdTare.Location = New System.Drawing.Point(626, 380)
        Me.cmdTare.Name = "cmdTare"
        Me.cmdTare.Size = New System.Drawing.Size(78, 28)
        Me.cmdTare.TabIndex = 104
        Me.cmdTare.Text = "Tare"
        Me.cmdTare.UseVisualStyleBackColor = False
        Me.cmdTare.Visible = False
        '
        'cmdZero
        '
        Me.cmdZero.BackColor = System.Drawing.Color.LightBlue
        Me.cmdZero.Location = New System.Drawing.Point(710, 380)
        Me.cmdZero.Name = "cmdZero"
        Me.cmdZero.Size = New System.Drawing.Size(78, 28)
        Me.cmdZero.TabIndex = 105
        Me.cmdZero.Text = "Zero"
        Me.cmdZero.UseVisualStyleBackColor = False
        Me.cmdZero.Visible = False
        '
        'btnReverse
        '
        Me.btnReverse.BackColor = System.Drawing.Color.LightBlue
        Me.btnReverse.Location = New System.Drawing.Point(626, 336)
        Me.btnReverse.Name = "btnReverse"
        Me.btnReverse.Size = New System.Drawing.Size(162, 44)
        Me.btnReverse.TabIndex = 106
        Me.btnReverse.Text = "Rotation"
        Me.btnReverse.UseVisualStyleBackColor = False
        Me.btnReverse.Visible = False
        '
        'Panel3
        '
        Me.Panel3.Location = New System.Drawing.Point(716, 352)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(70, 80)
        Me.Panel3.TabIndex = 107
        Me.Panel3.Visible = False
        '
        'frmGauge
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(792, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.btnReverse)
        Me.Controls.Add(Me.cmdZero)
        Me.Controls.Add(Me.cmdTare)
        Me.Controls.Add(Me.pnlTuning)
        Me.Controls.Add(Me.txtOffTime)
        Me.Controls.Add(Me.lblOffTime)
        Me.Controls.Add(Me.txtCyTime)
        Me.Controls.Add(Me.lblCyTime)
        Me.Controls.Add(Me.lblCycle)
        Me.Controls.Add(Me.pnlMixSelect)
        Me.Controls.Add(Me.txtMinFlow)
        Me.Controls.Add(Me.lblMixMin)
        Me.Controls.Add(Me.txtMixFlow)
        Me.Controls.Add(Me.lblMixFlow)
        Me.Controls.Add(Me.opnlGains)
        Me.Controls.Add(Me.cmdAlarmSettings)
        Me.Controls.Add(Me.cmdRstTotal)
        Me.Controls.Add(Me.txtTotal)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.txtFGain)
        Me.Controls.Add(Me.lblFG)
        Me.Controls.Add(Me.txtFBand)
        Me.Controls.Add(Me.lblFB)
        Me.Controls.Add(Me.opnlPWM)
        Me.Controls.Add(Me.opnlDecPl)
        Me.Controls.Add(Me.opnlLimits)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblControlMode)
        Me.Controls.Add(Me.lblFocus1)
        Me.Controls.Add(Me.txtFocus)
        Me.Controls.Add(Me.cmdFocus)
        Me.Controls.Add(Me.picRev)
        Me.Controls.Add(Me.picFwd)
        Me.Controls.Add(Me.cmdConfiguration)
        Me.Controls.Add(Me.pnlAddDel)
        Me.Controls.Add(Me.lblUnits)
        Me.Controls.Add(Me.lblCurrVal)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.lblLpName)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGauge"
        Me.Panel4.ResumeLayout(False)
        Me.pnlAddDel.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.opnlLimits.ResumeLayout(False)
        Me.opnlDecPl.ResumeLayout(False)
        Me.opnlPWM.ResumeLayout(False)
        Me.opnlGains.ResumeLayout(False)
        Me.pnlMixSelect.ResumeLayout(False)
        Me.pnlTuning.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
