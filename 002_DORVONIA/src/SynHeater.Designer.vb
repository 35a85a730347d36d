<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynHeater
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SynHeater))
        Me.picHtrOn = New System.Windows.Forms.PictureBox
        Me.picHtrOff = New System.Windows.Forms.PictureBox
        CType(Me.picHtrOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHtrOff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picHtrOn
        '
        Me.picHtrOn.Image = CType(resources.GetObject("picHtrOn.Image"), System.Drawing.Image)
        Me.picHtrOn.Location = New System.Drawing.Point(78, 14)
        Me.picHtrOn.Name = "picHtrOn"
        Me.picHtrOn.Size = New System.Drawing.Size(28, 29)
        Me.picHtrOn.TabIndex = 31
        Me.picHtrOn.TabStop = False
        Me.picHtrOn.Visible = False
        '
        'picHtrOff
        '
        Me.picHtrOff.Image = CType(resources.GetObject("picHtrOff.Image"), System.Drawing.Image)
        Me.picHtrOff.Location = New System.Drawing.Point(14, 14)
        Me.picHtrOff.Name = "picHtrOff"
        Me.picHtrOff.Size = New System.Drawing.Size(35, 29)
        Me.picHtrOff.TabIndex = 30
        Me.picHtrOff.TabStop = False
        Me.picHtrOff.Visible = False
        '
        'SynHeater
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.picHtrOn)
        Me.Controls.Add(Me.picHtrOff)
        Me.DoubleBuffered = True
        Me.Name = "SynHeater"
        Me.Size = New System.Drawing.Size(233, 73)
        CType(Me.picHtrOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHtrOff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picHtrOn As System.Windows.Forms.PictureBox
    Friend WithEvents picHtrOff As System.Windows.Forms.PictureBox

End Class
