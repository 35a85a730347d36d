' Shows a loop's name, set point and process value as centered text over a red or green background
' bitmap. Setting Mode to 0 picks the red image and any other new value picks green, with magenta
' made transparent. Clicks are re-raised as CtrlClick. The control is held at 132 by 42 pixels so
' the fixed text positions in Paint stay valid.
Imports System.Drawing.Color
Imports System.Drawing.Brush

Public Class SynLoop
    '이벤트
    '   CtrlClick : Form에 알린다.

    Public Delegate Sub CtrlClickEventHandler(ByVal sender As Object)
    Public Event CtrlClick As CtrlClickEventHandler

    Private msLpName As String = "Loop"
    Private msPV As String = "0.0"
    Private msSP As String = "0.0"

    Private m_Loop As Integer = -1
    ''' <summary>
    ''' Starting at -1 means the first assignment of 0 or 1 differs from the stored value, so that
    ''' first set always loads an image.
    ''' </summary>
    Private m_Mode As Integer = -1
    Private m_Style As Integer = 0

    '모드종류 (초기화값은 -1이므로 0부터 시작)
    Private Const CM_OFF As Integer = 0
    Private Const CM_AUTO As Integer = 1

    Public Sub New()
        MyBase.New()

        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Property LpNum() As Integer
        Get
            Return m_Loop
        End Get
        Set(ByVal Value As Integer)
            m_Loop = Value
        End Set
    End Property

    Property LpName() As String
        Get
            Return msLpName
        End Get
        Set(ByVal Value As String)
            msLpName = Value
        End Set
    End Property

    Property SP() As String
        Get
            Return msSP
        End Get
        Set(ByVal Value As String)
            msSP = Value
        End Set
    End Property

    Property PV() As String
        Get
            Return msPV
        End Get
        Set(ByVal Value As String)
            msPV = Value
        End Set
    End Property

    ReadOnly Property Type() As String
        Get
            Return "CGSynLoop"
        End Get
    End Property

    Property Mode() As Integer
        Get
            Return m_Mode
        End Get
        Set(ByVal vNewValue As Integer)
            '그림변경
            If m_Mode <> vNewValue Then
                ' The image only changes when the mode changes, so assigning the current mode
                ' again does nothing.
                m_Mode = vNewValue
                If m_Mode = CM_OFF Then
                    Dim bit As Bitmap = picRed.Image
                    bit.MakeTransparent(Magenta)
                    Me.BackgroundImage = bit
                Else
                    ' Any mode other than CM_OFF lands here, including -1 or values above 1, so
                    ' they all show green.
                    Dim bit As Bitmap = picGreen.Image
                    bit.MakeTransparent(Magenta)
                    Me.BackgroundImage = bit
                End If
            End If
        End Set
    End Property

    Property Style() As Integer
        Get
            Return m_Style
        End Get
        Set(ByVal Value As Integer)
            m_Style = Value
        End Set
    End Property

    Private Sub SynLoop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Passes on the original sender, which is this control, so one form handler can tell which
        ' loop was clicked.
        RaiseEvent CtrlClick(sender)
    End Sub

    Private Sub SynLoop_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim brush As SolidBrush
        Dim font As Font
        Dim oString As StringFormat
        brush = New SolidBrush(Black)
        font = New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
        oString = New StringFormat
        oString.Alignment = StringAlignment.Center

        ' With centered alignment the x values are text centers: the name at 67 on the top row, SP
        ' at 42 and PV at 92 on the second row.
        e.Graphics.DrawString(msLpName, font, brush, 67, 4, oString)
        e.Graphics.DrawString(msSP, font, brush, 42, 23, oString)
        e.Graphics.DrawString(msPV, font, brush, 92, 23, oString)

        oString.Dispose()
        font.Dispose()
        brush.Dispose()
    End Sub

    Private Sub SynLoop_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Fixed size that matches the drawing offsets in Paint, whatever size the designer or
        ' layout asks for.
        Width = 132
        Height = 42
    End Sub
End Class
