' Stand-in for HTTPJolie: starts the listener on the port given as the argument, or the default.

Module modMain
    Sub Main(Args As String())
        Dim Port As Integer = If(Args.Length > 0, CInt(Args(0)), clsJolieServer.DefaultPort)
        Dim Server As New clsJolieServer(Port)
        Server.Start()
        Console.WriteLine($"HTTPJolie stand-in listening on http://127.0.0.1:{Port}/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
