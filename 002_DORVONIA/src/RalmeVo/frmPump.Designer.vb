Namespace RalmeVo
Partial Class frmPump
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblHdrLoop As System.Windows.Forms.Label
    Friend WithEvents lblHdrMode As System.Windows.Forms.Label
    Friend WithEvents lblHdrSP As System.Windows.Forms.Label
    Friend WithEvents lblHdrOut As System.Windows.Forms.Label
    Friend WithEvents lblHdrFlow As System.Windows.Forms.Label
    Friend WithEvents lblHdrCal As System.Windows.Forms.Label
    Friend WithEvents lblHdrTotal As System.Windows.Forms.Label
    Friend WithEvents pnlPumps As System.Windows.Forms.Panel
    Friend WithEvents lblFocus As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblHdrLoop = New System.Windows.Forms.Label
        Me.lblHdrMode = New System.Windows.Forms.Label
        Me.lblHdrSP = New System.Windows.Forms.Label
        Me.lblHdrOut = New System.Windows.Forms.Label
        Me.lblHdrFlow = New System.Windows.Forms.Label
        Me.lblHdrCal = New System.Windows.Forms.Label
        Me.lblHdrTotal = New System.Windows.Forms.Label
        Me.pnlPumps = New System.Windows.Forms.Panel
        Me.lblFocus = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'lblHdrLoop
        '
        Me.lblHdrLoop.Location = New System.Drawing.Point(8, 8)
        Me.lblHdrLoop.Name = "lblHdrLoop"
        Me.lblHdrLoop.Size = New System.Drawing.Size(100, 40)
        Me.lblHdrLoop.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblHdrMode
        '
        Me.lblHdrMode.Location = New System.Drawing.Point(110, 8)
        Me.lblHdrMode.Name = "lblHdrMode"
        Me.lblHdrMode.Size = New System.Drawing.Size(142, 40)
        Me.lblHdrMode.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblHdrSP
        '
        Me.lblHdrSP.Location = New System.Drawing.Point(258, 8)
        Me.lblHdrSP.Name = "lblHdrSP"
        Me.lblHdrSP.Size = New System.Drawing.Size(80, 40)
        Me.lblHdrSP.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblHdrOut
        '
        Me.lblHdrOut.Location = New System.Drawing.Point(344, 8)
        Me.lblHdrOut.Name = "lblHdrOut"
        Me.lblHdrOut.Size = New System.Drawing.Size(72, 40)
        Me.lblHdrOut.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblHdrFlow
        '
        Me.lblHdrFlow.Location = New System.Drawing.Point(422, 8)
        Me.lblHdrFlow.Name = "lblHdrFlow"
        Me.lblHdrFlow.Size = New System.Drawing.Size(84, 40)
        Me.lblHdrFlow.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblHdrCal
        '
        Me.lblHdrCal.Location = New System.Drawing.Point(512, 8)
        Me.lblHdrCal.Name = "lblHdrCal"
        Me.lblHdrCal.Size = New System.Drawing.Size(84, 40)
        Me.lblHdrCal.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblHdrTotal
        '
        Me.lblHdrTotal.Location = New System.Drawing.Point(602, 8)
        Me.lblHdrTotal.Name = "lblHdrTotal"
        Me.lblHdrTotal.Size = New System.Drawing.Size(84, 40)
        Me.lblHdrTotal.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pnlPumps
        '
        Me.pnlPumps.AutoScroll = True
        Me.pnlPumps.Location = New System.Drawing.Point(4, 52)
        Me.pnlPumps.Name = "pnlPumps"
        Me.pnlPumps.Size = New System.Drawing.Size(784, 382)
        '
        'lblFocus
        '
        Me.lblFocus.Location = New System.Drawing.Point(0, 0)
        Me.lblFocus.Name = "lblFocus"
        Me.lblFocus.Size = New System.Drawing.Size(1, 1)
        '
        'frmPump
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.LightGray
        Me.ClientSize = New System.Drawing.Size(792, 438)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlPumps)
        Me.Controls.Add(Me.lblHdrTotal)
        Me.Controls.Add(Me.lblHdrCal)
        Me.Controls.Add(Me.lblHdrFlow)
        Me.Controls.Add(Me.lblHdrOut)
        Me.Controls.Add(Me.lblHdrSP)
        Me.Controls.Add(Me.lblHdrMode)
        Me.Controls.Add(Me.lblHdrLoop)
        Me.Controls.Add(Me.lblFocus)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPump"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
