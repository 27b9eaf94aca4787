' Stand-in for the Web API server: starts WebApiServer on the port given (default 5080) and runs
' until the process is ended.

Module Program

    Sub Main(args As String())
        Dim port As Integer = 5080
        If args.Length > 0 Then port = Integer.Parse(args(0))
        Dim securityFile As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "usersecs.txt")
        Dim server As New WebApiServer(port, securityFile)
        server.Start()
        Console.WriteLine("Web API stand-in listening on http://127.0.0.1:" & port & "/api")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
