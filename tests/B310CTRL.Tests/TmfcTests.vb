''' <summary>
''' Checks that a TMFC module's input bytes 3F C0 00 00 read as 1.5 and that setting 2.0 writes 40
''' 00 00 00, as big-endian single-precision floats.
''' </summary>
Public Class TmfcTests

    <Fact>
    Public Sub TmfcValueConvertsBothWays()
        Dim oBus As New clsB310ControlBus(1, 38400, "")
        Try
            Dim oTmfc As clsB310HdwModule = oBus.Controllers(0).HdwModules(10)
            oTmfc.SetInputs(New Byte() {&H3F, &HC0, 0, 0})
            Assert.Equal(1.5F, oTmfc.DigTMFCIn)
            oTmfc.SetDigTMFCOut(2.0F)
            Assert.Equal(New Byte() {&H40, 0, 0, 0}, oTmfc.Outputs)
        Finally
            oBus.Dispose()
        End Try
    End Sub

End Class
