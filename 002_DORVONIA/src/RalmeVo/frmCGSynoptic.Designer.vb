Namespace RalmeVo
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCGSynoptic
    Inherits System.Windows.Forms.Form

    Friend WithEvents SynLoop15 As SynLoop
    Friend WithEvents SynLoop14 As SynLoop
    Friend WithEvents SynHeater1 As SynHeater
    Friend WithEvents SynPump3 As SynPump
    Friend WithEvents SynPump2 As SynPump
    Friend WithEvents SynPump1 As SynPump
    Friend WithEvents SynLoop13 As SynLoop
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents SynLoop12 As SynLoop
    Friend WithEvents SynLoop11 As SynLoop
    Friend WithEvents SynLoop10 As SynLoop
    Friend WithEvents SynLoop9 As SynLoop
    Friend WithEvents SynLoop8 As SynLoop
    Friend WithEvents SynLoop7 As SynLoop
    Friend WithEvents SynLoop6 As SynLoop
    Friend WithEvents SynLoop5 As SynLoop
    Friend WithEvents SynLoop4 As SynLoop
    Friend WithEvents SynLoop3 As SynLoop
    Friend WithEvents SynLoop2 As SynLoop
    Friend WithEvents SynLoop1 As SynLoop
    Friend WithEvents picMtrOff As System.Windows.Forms.PictureBox
    Friend WithEvents picMtrOn As System.Windows.Forms.PictureBox
    Friend WithEvents picMotor As System.Windows.Forms.PictureBox
    Friend WithEvents SynLoop16 As SynLoop
    Friend WithEvents picGasMix As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCGSynoptic))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.picMtrOff = New System.Windows.Forms.PictureBox
        Me.picMtrOn = New System.Windows.Forms.PictureBox
        Me.picMotor = New System.Windows.Forms.PictureBox
        Me.picGasMix = New System.Windows.Forms.PictureBox
        Me.SynLoop7 = New SynLoop
        Me.SynLoop6 = New SynLoop
        Me.SynLoop5 = New SynLoop
        Me.SynLoop4 = New SynLoop
        Me.SynLoop16 = New SynLoop
        Me.SynLoop15 = New SynLoop
        Me.SynLoop14 = New SynLoop
        Me.SynHeater1 = New SynHeater
        Me.SynPump3 = New SynPump
        Me.SynPump2 = New SynPump
        Me.SynPump1 = New SynPump
        Me.SynLoop13 = New SynLoop
        Me.SynLoop12 = New SynLoop
        Me.SynLoop11 = New SynLoop
        Me.SynLoop10 = New SynLoop
        Me.SynLoop9 = New SynLoop
        Me.SynLoop8 = New SynLoop
        Me.SynLoop3 = New SynLoop
        Me.SynLoop2 = New SynLoop
        Me.SynLoop1 = New SynLoop
        CType(Me.picMtrOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMtrOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMotor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picGasMix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000
        '
        'picMtrOff
        '
        Me.picMtrOff.ErrorImage = CType(resources.GetObject("picMtrOff.ErrorImage"), System.Drawing.Image)
        Me.picMtrOff.Image = CType(resources.GetObject("picMtrOff.Image"), System.Drawing.Image)
        Me.picMtrOff.Location = New System.Drawing.Point(70, 399)
        Me.picMtrOff.Name = "picMtrOff"
        Me.picMtrOff.Size = New System.Drawing.Size(37, 29)
        Me.picMtrOff.TabIndex = 77
        Me.picMtrOff.TabStop = False
        Me.picMtrOff.Visible = False
        '
        'picMtrOn
        '
        Me.picMtrOn.ErrorImage = CType(resources.GetObject("picMtrOn.ErrorImage"), System.Drawing.Image)
        Me.picMtrOn.Image = CType(resources.GetObject("picMtrOn.Image"), System.Drawing.Image)
        Me.picMtrOn.Location = New System.Drawing.Point(15, 396)
        Me.picMtrOn.Name = "picMtrOn"
        Me.picMtrOn.Size = New System.Drawing.Size(37, 32)
        Me.picMtrOn.TabIndex = 76
        Me.picMtrOn.TabStop = False
        Me.picMtrOn.Visible = False
        '
        'picMotor
        '
        Me.picMotor.BackColor = System.Drawing.Color.White
        Me.picMotor.Image = CType(resources.GetObject("picMotor.Image"), System.Drawing.Image)
        Me.picMotor.Location = New System.Drawing.Point(374, 60)
        Me.picMotor.Name = "picMotor"
        Me.picMotor.Size = New System.Drawing.Size(39, 82)
        Me.picMotor.TabIndex = 75
        Me.picMotor.TabStop = False
        '
        'picGasMix
        '
        Me.picGasMix.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picGasMix.Image = CType(resources.GetObject("picGasMix.Image"), System.Drawing.Image)
        Me.picGasMix.Location = New System.Drawing.Point(20, 48)
        Me.picGasMix.Name = "picGasMix"
        Me.picGasMix.Size = New System.Drawing.Size(136, 278)
        Me.picGasMix.TabIndex = 100
        Me.picGasMix.TabStop = False
        Me.picGasMix.Visible = False
        '
        'SynLoop7
        '
        Me.SynLoop7.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop7.BackgroundImage = CType(resources.GetObject("SynLoop7.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop7.Location = New System.Drawing.Point(21, 281)
        Me.SynLoop7.LpName = "Loop"
        Me.SynLoop7.LpNum = -1
        Me.SynLoop7.Mode = 0
        Me.SynLoop7.Name = "SynLoop7"
        Me.SynLoop7.PV = "0.0"
        Me.SynLoop7.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop7.SP = "0.0"
        Me.SynLoop7.Style = 0
        Me.SynLoop7.TabIndex = 89
        Me.SynLoop7.Tag = "CO2"
        '
        'SynLoop6
        '
        Me.SynLoop6.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop6.BackgroundImage = CType(resources.GetObject("SynLoop6.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop6.Location = New System.Drawing.Point(21, 212)
        Me.SynLoop6.LpName = "Loop"
        Me.SynLoop6.LpNum = -1
        Me.SynLoop6.Mode = 0
        Me.SynLoop6.Name = "SynLoop6"
        Me.SynLoop6.PV = "0.0"
        Me.SynLoop6.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop6.SP = "0.0"
        Me.SynLoop6.Style = 0
        Me.SynLoop6.TabIndex = 88
        Me.SynLoop6.Tag = "N2"
        '
        'SynLoop5
        '
        Me.SynLoop5.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop5.BackgroundImage = CType(resources.GetObject("SynLoop5.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop5.Location = New System.Drawing.Point(21, 144)
        Me.SynLoop5.LpName = "Loop"
        Me.SynLoop5.LpNum = -1
        Me.SynLoop5.Mode = 0
        Me.SynLoop5.Name = "SynLoop5"
        Me.SynLoop5.PV = "0.0"
        Me.SynLoop5.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop5.SP = "0.0"
        Me.SynLoop5.Style = 0
        Me.SynLoop5.TabIndex = 87
        Me.SynLoop5.Tag = "O2"
        '
        'SynLoop4
        '
        Me.SynLoop4.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop4.BackgroundImage = CType(resources.GetObject("SynLoop4.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop4.Location = New System.Drawing.Point(21, 74)
        Me.SynLoop4.LpName = "Loop"
        Me.SynLoop4.LpNum = -1
        Me.SynLoop4.Mode = 0
        Me.SynLoop4.Name = "SynLoop4"
        Me.SynLoop4.PV = "0.0"
        Me.SynLoop4.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop4.SP = "0.0"
        Me.SynLoop4.Style = 0
        Me.SynLoop4.TabIndex = 86
        Me.SynLoop4.Tag = "Air"
        '
        'SynLoop16
        '
        Me.SynLoop16.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop16.BackgroundImage = CType(resources.GetObject("SynLoop16.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop16.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop16.Location = New System.Drawing.Point(636, 49)
        Me.SynLoop16.LpName = "Loop"
        Me.SynLoop16.LpNum = -1
        Me.SynLoop16.Mode = 0
        Me.SynLoop16.Name = "SynLoop16"
        Me.SynLoop16.PV = "0.0"
        Me.SynLoop16.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop16.SP = "0.0"
        Me.SynLoop16.Style = 0
        Me.SynLoop16.TabIndex = 99
        Me.SynLoop16.Tag = "pH-Opt"
        '
        'SynLoop15
        '
        Me.SynLoop15.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop15.BackgroundImage = CType(resources.GetObject("SynLoop15.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop15.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop15.Location = New System.Drawing.Point(70, 385)
        Me.SynLoop15.LpName = "Loop"
        Me.SynLoop15.LpNum = -1
        Me.SynLoop15.Mode = 0
        Me.SynLoop15.Name = "SynLoop15"
        Me.SynLoop15.PV = "0.0"
        Me.SynLoop15.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop15.SP = "0.0"
        Me.SynLoop15.Style = 0
        Me.SynLoop15.TabIndex = 98
        Me.SynLoop15.Tag = "OvlMix"
        '
        'SynLoop14
        '
        Me.SynLoop14.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop14.BackgroundImage = CType(resources.GetObject("SynLoop14.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop14.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop14.Location = New System.Drawing.Point(70, 337)
        Me.SynLoop14.LpName = "Loop"
        Me.SynLoop14.LpNum = -1
        Me.SynLoop14.Mode = 0
        Me.SynLoop14.Name = "SynLoop14"
        Me.SynLoop14.PV = "0.0"
        Me.SynLoop14.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop14.SP = "0.0"
        Me.SynLoop14.Style = 0
        Me.SynLoop14.TabIndex = 97
        Me.SynLoop14.Tag = "OvlFlo"
        '
        'SynHeater1
        '
        Me.SynHeater1.BackColor = System.Drawing.Color.Transparent
        Me.SynHeater1.BackgroundImage = CType(resources.GetObject("SynHeater1.BackgroundImage"), System.Drawing.Image)
        Me.SynHeater1.Location = New System.Drawing.Point(277, 285)
        Me.SynHeater1.Mode = 2
        Me.SynHeater1.Name = "SynHeater1"
        Me.SynHeater1.Size = New System.Drawing.Size(233, 73)
        Me.SynHeater1.TabIndex = 96
        '
        'SynPump3
        '
        Me.SynPump3.BackColor = System.Drawing.Color.Transparent
        Me.SynPump3.BackgroundImage = CType(resources.GetObject("SynPump3.BackgroundImage"), System.Drawing.Image)
        Me.SynPump3.Location = New System.Drawing.Point(586, 299)
        Me.SynPump3.Mode = 0
        Me.SynPump3.Name = "SynPump3"
        Me.SynPump3.Size = New System.Drawing.Size(48, 42)
        Me.SynPump3.TabIndex = 84
        Me.SynPump3.Visible = False
        '
        'SynPump2
        '
        Me.SynPump2.BackColor = System.Drawing.Color.Transparent
        Me.SynPump2.BackgroundImage = CType(resources.GetObject("SynPump2.BackgroundImage"), System.Drawing.Image)
        Me.SynPump2.Location = New System.Drawing.Point(586, 239)
        Me.SynPump2.Mode = 0
        Me.SynPump2.Name = "SynPump2"
        Me.SynPump2.Size = New System.Drawing.Size(48, 42)
        Me.SynPump2.TabIndex = 82
        Me.SynPump2.Visible = False
        '
        'SynPump1
        '
        Me.SynPump1.BackColor = System.Drawing.Color.Transparent
        Me.SynPump1.BackgroundImage = CType(resources.GetObject("SynPump1.BackgroundImage"), System.Drawing.Image)
        Me.SynPump1.Location = New System.Drawing.Point(586, 179)
        Me.SynPump1.Mode = 0
        Me.SynPump1.Name = "SynPump1"
        Me.SynPump1.Size = New System.Drawing.Size(48, 42)
        Me.SynPump1.TabIndex = 80
        Me.SynPump1.Visible = False
        '
        'SynLoop13
        '
        Me.SynLoop13.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop13.BackgroundImage = CType(resources.GetObject("SynLoop13.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop13.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop13.Location = New System.Drawing.Point(180, 113)
        Me.SynLoop13.LpName = "Loop"
        Me.SynLoop13.LpNum = -1
        Me.SynLoop13.Mode = 0
        Me.SynLoop13.Name = "SynLoop13"
        Me.SynLoop13.PV = "0.0"
        Me.SynLoop13.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop13.SP = "0.0"
        Me.SynLoop13.Style = 0
        Me.SynLoop13.TabIndex = 95
        Me.SynLoop13.Tag = "GasFlo"
        '
        'SynLoop12
        '
        Me.SynLoop12.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop12.BackgroundImage = CType(resources.GetObject("SynLoop12.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop12.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop12.Location = New System.Drawing.Point(521, 384)
        Me.SynLoop12.LpName = "Loop"
        Me.SynLoop12.LpNum = -1
        Me.SynLoop12.Mode = 0
        Me.SynLoop12.Name = "SynLoop12"
        Me.SynLoop12.PV = "0.0"
        Me.SynLoop12.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop12.SP = "0.0"
        Me.SynLoop12.Style = 0
        Me.SynLoop12.TabIndex = 94
        Me.SynLoop12.Tag = "Volume"
        '
        'SynLoop11
        '
        Me.SynLoop11.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop11.BackgroundImage = CType(resources.GetObject("SynLoop11.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop11.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop11.Location = New System.Drawing.Point(482, 5)
        Me.SynLoop11.LpName = "Loop"
        Me.SynLoop11.LpNum = -1
        Me.SynLoop11.Mode = 0
        Me.SynLoop11.Name = "SynLoop11"
        Me.SynLoop11.PV = "0.0"
        Me.SynLoop11.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop11.SP = "0.0"
        Me.SynLoop11.Style = 0
        Me.SynLoop11.TabIndex = 93
        Me.SynLoop11.Tag = "DO"
        '
        'SynLoop10
        '
        Me.SynLoop10.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop10.BackgroundImage = CType(resources.GetObject("SynLoop10.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop10.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop10.Location = New System.Drawing.Point(636, 5)
        Me.SynLoop10.LpName = "Loop"
        Me.SynLoop10.LpNum = -1
        Me.SynLoop10.Mode = 0
        Me.SynLoop10.Name = "SynLoop10"
        Me.SynLoop10.PV = "0.0"
        Me.SynLoop10.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop10.SP = "0.0"
        Me.SynLoop10.Style = 0
        Me.SynLoop10.TabIndex = 92
        Me.SynLoop10.Tag = "pH-Std"
        '
        'SynLoop9
        '
        Me.SynLoop9.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop9.BackgroundImage = CType(resources.GetObject("SynLoop9.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop9.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop9.Location = New System.Drawing.Point(329, 5)
        Me.SynLoop9.LpName = "Loop"
        Me.SynLoop9.LpNum = -1
        Me.SynLoop9.Mode = 0
        Me.SynLoop9.Name = "SynLoop9"
        Me.SynLoop9.PV = "0.0"
        Me.SynLoop9.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop9.SP = "0.0"
        Me.SynLoop9.Style = 0
        Me.SynLoop9.TabIndex = 91
        Me.SynLoop9.Tag = "Agit"
        '
        'SynLoop8
        '
        Me.SynLoop8.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop8.BackgroundImage = CType(resources.GetObject("SynLoop8.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop8.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop8.Location = New System.Drawing.Point(174, 5)
        Me.SynLoop8.LpName = "Loop"
        Me.SynLoop8.LpNum = -1
        Me.SynLoop8.Mode = 0
        Me.SynLoop8.Name = "SynLoop8"
        Me.SynLoop8.PV = "0.0"
        Me.SynLoop8.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop8.SP = "0.0"
        Me.SynLoop8.Style = 0
        Me.SynLoop8.TabIndex = 90
        Me.SynLoop8.Tag = "Temp"
        '
        'SynLoop3
        '
        Me.SynLoop3.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop3.BackgroundImage = CType(resources.GetObject("SynLoop3.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop3.Location = New System.Drawing.Point(636, 298)
        Me.SynLoop3.LpName = "Loop"
        Me.SynLoop3.LpNum = -1
        Me.SynLoop3.Mode = 0
        Me.SynLoop3.Name = "SynLoop3"
        Me.SynLoop3.PV = "0.0"
        Me.SynLoop3.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop3.SP = "0.0"
        Me.SynLoop3.Style = 0
        Me.SynLoop3.TabIndex = 85
        Me.SynLoop3.Tag = "Pump3"
        Me.SynLoop3.Visible = False
        '
        'SynLoop2
        '
        Me.SynLoop2.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop2.BackgroundImage = CType(resources.GetObject("SynLoop2.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop2.Location = New System.Drawing.Point(636, 238)
        Me.SynLoop2.LpName = "Loop"
        Me.SynLoop2.LpNum = -1
        Me.SynLoop2.Mode = 0
        Me.SynLoop2.Name = "SynLoop2"
        Me.SynLoop2.PV = "0.0"
        Me.SynLoop2.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop2.SP = "0.0"
        Me.SynLoop2.Style = 0
        Me.SynLoop2.TabIndex = 83
        Me.SynLoop2.Tag = "Pump2"
        Me.SynLoop2.Visible = False
        '
        'SynLoop1
        '
        Me.SynLoop1.BackColor = System.Drawing.Color.Transparent
        Me.SynLoop1.BackgroundImage = CType(resources.GetObject("SynLoop1.BackgroundImage"), System.Drawing.Image)
        Me.SynLoop1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.SynLoop1.Location = New System.Drawing.Point(636, 178)
        Me.SynLoop1.LpName = "Loop"
        Me.SynLoop1.LpNum = -1
        Me.SynLoop1.Mode = 0
        Me.SynLoop1.Name = "SynLoop1"
        Me.SynLoop1.PV = "0.0"
        Me.SynLoop1.Size = New System.Drawing.Size(132, 42)
        Me.SynLoop1.SP = "0.0"
        Me.SynLoop1.Style = 0
        Me.SynLoop1.TabIndex = 81
        Me.SynLoop1.Tag = "Pump1"
        Me.SynLoop1.Visible = False
        '
        'frmCGSynoptic
        '
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(782, 436)
        Me.ControlBox = False
        Me.Controls.Add(Me.SynLoop7)
        Me.Controls.Add(Me.SynLoop6)
        Me.Controls.Add(Me.SynLoop5)
        Me.Controls.Add(Me.SynLoop4)
        Me.Controls.Add(Me.SynLoop16)
        Me.Controls.Add(Me.SynLoop15)
        Me.Controls.Add(Me.SynLoop14)
        Me.Controls.Add(Me.SynHeater1)
        Me.Controls.Add(Me.SynPump3)
        Me.Controls.Add(Me.SynPump2)
        Me.Controls.Add(Me.SynPump1)
        Me.Controls.Add(Me.SynLoop13)
        Me.Controls.Add(Me.SynLoop12)
        Me.Controls.Add(Me.SynLoop11)
        Me.Controls.Add(Me.SynLoop10)
        Me.Controls.Add(Me.SynLoop9)
        Me.Controls.Add(Me.SynLoop8)
        Me.Controls.Add(Me.SynLoop3)
        Me.Controls.Add(Me.SynLoop2)
        Me.Controls.Add(Me.SynLoop1)
        Me.Controls.Add(Me.picMtrOff)
        Me.Controls.Add(Me.picMtrOn)
        Me.Controls.Add(Me.picMotor)
        Me.Controls.Add(Me.picGasMix)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmCGSynoptic"
        CType(Me.picMtrOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMtrOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMotor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picGasMix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
