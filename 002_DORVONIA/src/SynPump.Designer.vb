<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynPump
    Inherits System.Windows.Forms.UserControl

    'UserControl는 구성 요소 목록을 정리하는 dispose를 재정의합니다.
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

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    'Windows Form 디자이너를 사용하여 수정할 수 있습니다.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SynPump))
        Me.picPumpOff = New System.Windows.Forms.PictureBox()
        Me.picPumpOn = New System.Windows.Forms.PictureBox()
        CType(Me.picPumpOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPumpOn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picPumpOff
        '
        Me.picPumpOff.Image = CType(resources.GetObject("picPumpOff.Image"), System.Drawing.Image)
        Me.picPumpOff.Location = New System.Drawing.Point(57, 5)
        Me.picPumpOff.Name = "picPumpOff"
        Me.picPumpOff.Size = New System.Drawing.Size(30, 32)
        Me.picPumpOff.TabIndex = 9
        Me.picPumpOff.TabStop = False
        Me.picPumpOff.Visible = False
        '
        'picPumpOn
        '
        Me.picPumpOn.Image = CType(resources.GetObject("picPumpOn.Image"), System.Drawing.Image)
        Me.picPumpOn.Location = New System.Drawing.Point(16, 5)
        Me.picPumpOn.Name = "picPumpOn"
        Me.picPumpOn.Size = New System.Drawing.Size(35, 33)
        Me.picPumpOn.TabIndex = 8
        Me.picPumpOn.TabStop = False
        Me.picPumpOn.Visible = False
        '
        'SynPump
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.picPumpOff)
        Me.Controls.Add(Me.picPumpOn)
        Me.DoubleBuffered = True
        Me.Name = "SynPump"
        Me.Size = New System.Drawing.Size(61, 41)
        CType(Me.picPumpOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPumpOn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picPumpOff As System.Windows.Forms.PictureBox
    Friend WithEvents picPumpOn As System.Windows.Forms.PictureBox

End Class
