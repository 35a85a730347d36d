Namespace RalmeVo
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlarmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblLoop As System.Windows.Forms.Label
    Friend WithEvents grpABS As System.Windows.Forms.GroupBox
    Friend WithEvents lblABS As System.Windows.Forms.Label
    Friend WithEvents chkABSEnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkABSAudible As System.Windows.Forms.CheckBox
    Friend WithEvents lblABSLow As System.Windows.Forms.Label
    Friend WithEvents txtABSLow As System.Windows.Forms.TextBox
    Friend WithEvents lblABSHigh As System.Windows.Forms.Label
    Friend WithEvents txtABSHigh As System.Windows.Forms.TextBox
    Friend WithEvents grpDEV As System.Windows.Forms.GroupBox
    Friend WithEvents lblDEV As System.Windows.Forms.Label
    Friend WithEvents chkDEVEnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkDEVAudible As System.Windows.Forms.CheckBox
    Friend WithEvents lblDEVLow As System.Windows.Forms.Label
    Friend WithEvents txtDEVLow As System.Windows.Forms.TextBox
    Friend WithEvents lblDEVHigh As System.Windows.Forms.Label
    Friend WithEvents txtDEVHigh As System.Windows.Forms.TextBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLoop = New System.Windows.Forms.Label
        Me.grpABS = New System.Windows.Forms.GroupBox
        Me.lblABS = New System.Windows.Forms.Label
        Me.chkABSEnable = New System.Windows.Forms.CheckBox
        Me.chkABSAudible = New System.Windows.Forms.CheckBox
        Me.lblABSLow = New System.Windows.Forms.Label
        Me.txtABSLow = New System.Windows.Forms.TextBox
        Me.lblABSHigh = New System.Windows.Forms.Label
        Me.txtABSHigh = New System.Windows.Forms.TextBox
        Me.grpDEV = New System.Windows.Forms.GroupBox
        Me.lblDEV = New System.Windows.Forms.Label
        Me.chkDEVEnable = New System.Windows.Forms.CheckBox
        Me.chkDEVAudible = New System.Windows.Forms.CheckBox
        Me.lblDEVLow = New System.Windows.Forms.Label
        Me.txtDEVLow = New System.Windows.Forms.TextBox
        Me.lblDEVHigh = New System.Windows.Forms.Label
        Me.txtDEVHigh = New System.Windows.Forms.TextBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.grpABS.SuspendLayout()
        Me.grpDEV.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLoop
        '
        Me.lblLoop.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoop.Location = New System.Drawing.Point(8, 8)
        Me.lblLoop.Name = "lblLoop"
        Me.lblLoop.Size = New System.Drawing.Size(384, 26)
        Me.lblLoop.TabIndex = 0
        Me.lblLoop.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpABS
        '
        Me.grpABS.Controls.Add(Me.lblABS)
        Me.grpABS.Controls.Add(Me.chkABSEnable)
        Me.grpABS.Controls.Add(Me.chkABSAudible)
        Me.grpABS.Controls.Add(Me.lblABSLow)
        Me.grpABS.Controls.Add(Me.txtABSLow)
        Me.grpABS.Controls.Add(Me.lblABSHigh)
        Me.grpABS.Controls.Add(Me.txtABSHigh)
        Me.grpABS.Location = New System.Drawing.Point(8, 40)
        Me.grpABS.Name = "grpABS"
        Me.grpABS.Size = New System.Drawing.Size(384, 104)
        Me.grpABS.TabIndex = 1
        Me.grpABS.TabStop = False
        '
        'lblABS
        '
        Me.lblABS.Location = New System.Drawing.Point(8, 18)
        Me.lblABS.Name = "lblABS"
        Me.lblABS.Size = New System.Drawing.Size(368, 20)
        Me.lblABS.TabIndex = 2
        Me.lblABS.Text = "Absolute"
        Me.lblABS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkABSEnable
        '
        Me.chkABSEnable.Location = New System.Drawing.Point(8, 44)
        Me.chkABSEnable.Name = "chkABSEnable"
        Me.chkABSEnable.Size = New System.Drawing.Size(110, 24)
        Me.chkABSEnable.TabIndex = 3
        Me.chkABSEnable.Text = "Enabled"
        '
        'chkABSAudible
        '
        Me.chkABSAudible.Location = New System.Drawing.Point(8, 72)
        Me.chkABSAudible.Name = "chkABSAudible"
        Me.chkABSAudible.Size = New System.Drawing.Size(110, 24)
        Me.chkABSAudible.TabIndex = 4
        Me.chkABSAudible.Text = "Audible"
        '
        'lblABSLow
        '
        Me.lblABSLow.Location = New System.Drawing.Point(130, 47)
        Me.lblABSLow.Name = "lblABSLow"
        Me.lblABSLow.Size = New System.Drawing.Size(50, 20)
        Me.lblABSLow.TabIndex = 5
        Me.lblABSLow.Text = "Low"
        Me.lblABSLow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtABSLow
        '
        Me.txtABSLow.BackColor = System.Drawing.Color.White
        Me.txtABSLow.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtABSLow.Location = New System.Drawing.Point(180, 44)
        Me.txtABSLow.Name = "txtABSLow"
        Me.txtABSLow.Size = New System.Drawing.Size(80, 26)
        Me.txtABSLow.TabIndex = 6
        Me.txtABSLow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblABSHigh
        '
        Me.lblABSHigh.Location = New System.Drawing.Point(130, 75)
        Me.lblABSHigh.Name = "lblABSHigh"
        Me.lblABSHigh.Size = New System.Drawing.Size(50, 20)
        Me.lblABSHigh.TabIndex = 7
        Me.lblABSHigh.Text = "High"
        Me.lblABSHigh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtABSHigh
        '
        Me.txtABSHigh.BackColor = System.Drawing.Color.White
        Me.txtABSHigh.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtABSHigh.Location = New System.Drawing.Point(180, 72)
        Me.txtABSHigh.Name = "txtABSHigh"
        Me.txtABSHigh.Size = New System.Drawing.Size(80, 26)
        Me.txtABSHigh.TabIndex = 8
        Me.txtABSHigh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'grpDEV
        '
        Me.grpDEV.Controls.Add(Me.lblDEV)
        Me.grpDEV.Controls.Add(Me.chkDEVEnable)
        Me.grpDEV.Controls.Add(Me.chkDEVAudible)
        Me.grpDEV.Controls.Add(Me.lblDEVLow)
        Me.grpDEV.Controls.Add(Me.txtDEVLow)
        Me.grpDEV.Controls.Add(Me.lblDEVHigh)
        Me.grpDEV.Controls.Add(Me.txtDEVHigh)
        Me.grpDEV.Location = New System.Drawing.Point(8, 150)
        Me.grpDEV.Name = "grpDEV"
        Me.grpDEV.Size = New System.Drawing.Size(384, 104)
        Me.grpDEV.TabIndex = 9
        Me.grpDEV.TabStop = False
        '
        'lblDEV
        '
        Me.lblDEV.Location = New System.Drawing.Point(8, 18)
        Me.lblDEV.Name = "lblDEV"
        Me.lblDEV.Size = New System.Drawing.Size(368, 20)
        Me.lblDEV.TabIndex = 10
        Me.lblDEV.Text = "Deviation"
        Me.lblDEV.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDEVEnable
        '
        Me.chkDEVEnable.Location = New System.Drawing.Point(8, 44)
        Me.chkDEVEnable.Name = "chkDEVEnable"
        Me.chkDEVEnable.Size = New System.Drawing.Size(110, 24)
        Me.chkDEVEnable.TabIndex = 11
        Me.chkDEVEnable.Text = "Enabled"
        '
        'chkDEVAudible
        '
        Me.chkDEVAudible.Location = New System.Drawing.Point(8, 72)
        Me.chkDEVAudible.Name = "chkDEVAudible"
        Me.chkDEVAudible.Size = New System.Drawing.Size(110, 24)
        Me.chkDEVAudible.TabIndex = 12
        Me.chkDEVAudible.Text = "Audible"
        '
        'lblDEVLow
        '
        Me.lblDEVLow.Location = New System.Drawing.Point(130, 47)
        Me.lblDEVLow.Name = "lblDEVLow"
        Me.lblDEVLow.Size = New System.Drawing.Size(50, 20)
        Me.lblDEVLow.TabIndex = 13
        Me.lblDEVLow.Text = "Low"
        Me.lblDEVLow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDEVLow
        '
        Me.txtDEVLow.BackColor = System.Drawing.Color.White
        Me.txtDEVLow.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDEVLow.Location = New System.Drawing.Point(180, 44)
        Me.txtDEVLow.Name = "txtDEVLow"
        Me.txtDEVLow.Size = New System.Drawing.Size(80, 26)
        Me.txtDEVLow.TabIndex = 14
        Me.txtDEVLow.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDEVHigh
        '
        Me.lblDEVHigh.Location = New System.Drawing.Point(130, 75)
        Me.lblDEVHigh.Name = "lblDEVHigh"
        Me.lblDEVHigh.Size = New System.Drawing.Size(50, 20)
        Me.lblDEVHigh.TabIndex = 15
        Me.lblDEVHigh.Text = "High"
        Me.lblDEVHigh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDEVHigh
        '
        Me.txtDEVHigh.BackColor = System.Drawing.Color.White
        Me.txtDEVHigh.Font = New System.Drawing.Font("Arial", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDEVHigh.Location = New System.Drawing.Point(180, 72)
        Me.txtDEVHigh.Name = "txtDEVHigh"
        Me.txtDEVHigh.Size = New System.Drawing.Size(80, 26)
        Me.txtDEVHigh.TabIndex = 16
        Me.txtDEVHigh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.LightBlue
        Me.cmdClose.Location = New System.Drawing.Point(272, 264)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(120, 36)
        Me.cmdClose.TabIndex = 17
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'frmAlarmSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(400, 308)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.grpDEV)
        Me.Controls.Add(Me.grpABS)
        Me.Controls.Add(Me.lblLoop)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAlarmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        Me.grpABS.ResumeLayout(False)
        Me.grpABS.PerformLayout()
        Me.grpDEV.ResumeLayout(False)
        Me.grpDEV.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
