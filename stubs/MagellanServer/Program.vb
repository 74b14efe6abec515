' Starts the stand-in for the vendor's Magellan series service: MagellanServer.exe PORT
Module Program
    Sub Main(args As String())
        Dim stub As New MagellanStub(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml"))
        stub.Start(CInt(args(0)))
        Console.WriteLine("Magellan stand-in on http://localhost:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
