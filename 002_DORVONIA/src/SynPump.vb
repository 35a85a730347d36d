Imports System.Windows.Forms.Keys
Imports System.Drawing.Color

Public Class SynPump
    ' The picture is set by the Value of Mode.
    ' If Mode is 0(Off), the off picture will be displayed.
    ' Otherwise the on picture will be displayed.

    Public Delegate Sub CtrlClickEventHandler(ByVal Sender As Object)
    Public Event CtrlClick As CtrlClickEventHandler

    Private m_Mode As Integer = -1 '모드종류 (초기화값은 -1이므로 0부터 시작)

    Private Const CM_OFF As Integer = 0
    Private Const CM_AUTO As Integer = 1

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        InitializeComponent()
        ' Must follow InitializeComponent, which creates picPumpOff. Since m_Mode starts at -1,
        ' this always shows the off picture.
        Mode = CM_OFF
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Property Mode() As Integer
        Get
            Return m_Mode
        End Get
        Set(ByVal vNewValue As Integer)
            If m_Mode <> vNewValue Then
                m_Mode = vNewValue
                ' Any value but 0 shows the on picture. Magenta pixels of the picture box bitmap
                ' are made transparent in place.
                If m_Mode = CM_OFF Then
                    Dim bit As Bitmap = picPumpOff.Image
                    bit.MakeTransparent(Magenta)
                    BackgroundImage = bit
                Else
                    Dim bit As Bitmap = picPumpOn.Image
                    bit.MakeTransparent(Magenta)
                    BackgroundImage = bit
                End If
            End If
        End Set
    End Property

    Private Sub SynPump_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        RaiseEvent CtrlClick(sender)
    End Sub
End Class
