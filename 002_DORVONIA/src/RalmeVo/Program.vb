Namespace RalmeVo
    ' Start of the operator program: the MDI main window
    Module Program
        Sub Main()
            Application.Run(New frmMain)
        End Sub
    End Module
End Namespace
