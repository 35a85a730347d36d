Option Explicit On
Imports System.Drawing.Image
Imports System.Drawing
Imports System.Drawing.Drawing2D
''' <summary>
''' Heater status indicator that shows its off or on picture as the control's background image.
''' </summary>
Public Class SynHeater

    Inherits System.Windows.Forms.UserControl
#Region " Designer-assigned code for supporting transparency. "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Public Sub New()
        MyBase.New()

        ' This must come before InitializeComponent, which sets BackColor to Transparent; without
        ' this style that assignment throws.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_Mode = -1
        Mode = 0    'default
    End Sub

#End Region

#Region "Control Modes"
    Private m_Mode As Integer        'State of heat (0=Off, 1=auto)
    Private Const CM_OFF As Integer = 0
    Private Const CM_AUTO As Integer = 1
#End Region

#Region "Proerties"
    Public Property Mode() As Integer
        Get
            Return m_Mode
        End Get

        Set(ByVal Value As Integer)
            Dim imgSource As Bitmap

            ' Setting the current value does nothing.
            If m_Mode <> Value Then
                m_Mode = Value
                ' Any nonzero value shows the on picture, not only CM_AUTO.
                If m_Mode = 0 Then
                    imgSource = picHtrOff.Image
                Else
                    imgSource = picHtrOn.Image
                End If
                ' Magenta pixels become transparent in the picture box's own bitmap, which is then
                ' shared as the background.
                imgSource.MakeTransparent(Color.Magenta)
                Me.BackgroundImage = imgSource
            End If
        End Set
    End Property
#End Region

End Class
