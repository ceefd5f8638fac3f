' Part of a stand-in for Microsoft SQL Server: runs the host as a program (mono SqlServer.exe <port> <dataFolder> <login> <password>).

Module Program
    Sub Main(args As String())
        Dim host As New SqlServerStandIn.SqlServerHost(Integer.Parse(args(0)), args(1), args(2), args(3))
        host.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & host.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
