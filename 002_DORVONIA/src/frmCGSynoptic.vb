Friend Class frmCGSynoptic

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Every tile, picture and the timer stays Nothing until InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

End Class
