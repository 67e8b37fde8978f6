' Stand-in for SQL Server: a small TDS 7.4 listener for System.Data.SqlClient. Each stored-procedure
' call runs as the PostgreSQL function of the same name, a SQL batch runs as it is, and transaction
' requests run BEGIN, COMMIT and ROLLBACK, all on one PostgreSQL connection per client connection.
'   SqlServerStandIn <port> <PostgreSQL connection string>

Module Program
    Sub Main(ByVal args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening on port " & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, args(1))
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module
