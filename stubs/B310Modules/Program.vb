' Stand-in for the B310 hardware modules of one unit, at the far end of the control bus (a
' device that can't be had here). Start it, then start the program with B310_BUS set to the
' same endpoint (README):
'   mono B310Modules.exe [host:port] [input file] [output file]
' host:port defaults to B310_BUS or 127.0.0.1:5310; the input file to inputs.txt beside this
' project; the output file to outputs.txt beside the input file.
Module Program

    Sub Main(ByVal args() As String)
        Dim sEndPoint As String = Environment.GetEnvironmentVariable("B310_BUS")
        If sEndPoint = "" Then sEndPoint = "127.0.0.1:5310"
        Dim sInputs As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "inputs.txt"))
        If args.Length > 0 Then sEndPoint = args(0)
        If args.Length > 1 Then sInputs = IO.Path.GetFullPath(args(1))
        Dim sOutputs As String = IO.Path.Combine(IO.Path.GetDirectoryName(sInputs), "outputs.txt")
        If args.Length > 2 Then sOutputs = IO.Path.GetFullPath(args(2))

        Dim oUnit As New clsSimUnit(sEndPoint, sInputs, sOutputs)
        oUnit.Start()
        Console.WriteLine("B310 module stand-in listening on " & sEndPoint & " (port " & oUnit.Port & ")")
        Console.WriteLine("inputs: " & sInputs)
        Console.WriteLine("outputs: " & sOutputs)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
