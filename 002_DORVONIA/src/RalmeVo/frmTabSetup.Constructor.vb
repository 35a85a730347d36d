Imports System.Management.ManagementObject


Namespace RalmeVo
Partial Public Class frmTabSetup
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        ' These start values are set before InitializeComponent because a Handles-bound handler
        ' can fire while that call sets control properties, and it must then find the fields
        ' already initialised.
        TimeEditFlag = False
        ' VB takes the upper bound, not the length, so this array holds four entries, indices 0 to
        ' 3, all starting at 0.
        SSpHPort = New Integer(3) {}
        SSDOPort = New Integer(3) {}
        frmWait = Nothing
        bChanged = False
        bSSFlag = False
        ' Eight entries, indices 0 to 7, all starting False.
        bSSPortUsed = New Boolean(7) {}
        bAddingHdw = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Contained components are released only on an explicit Dispose; on the finalizer path
        ' other managed objects may already be collected and must not be touched.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Always called, whether or not disposing is set, so the base Form still releases its own
        ' controls and window handle.
        MyBase.Dispose(disposing)
    End Sub

#End Region
End Class
End Namespace
