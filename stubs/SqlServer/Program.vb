' SQL Server stand-in (not SQL Server): a small TDS server for obdaTo's tests and tries.
' It listens on 127.0.0.1, speaks just enough TDS for SqlClient (PRELOGIN, LOGIN7, SQL batches)
' and hands each statement that obdaTo sends on to PostgreSQL (see Statements.vb).
' Settings (environment): SQLSTUB_PORT (1433), SQLSTUB_PGHOST (127.0.0.1), SQLSTUB_PGPORT (5432).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Function Setting(name As String, defaultValue As String) As String
        Dim value = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

    Sub Main()
        Dim port = CInt(Setting("SQLSTUB_PORT", "1433"))
        Dim pgHost = Setting("SQLSTUB_PGHOST", "127.0.0.1")
        Dim pgPort = CInt(Setting("SQLSTUB_PGPORT", "5432"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"SQL Server stand-in on 127.0.0.1:{port}, PostgreSQL at {pgHost}:{pgPort}")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, pgHost, pgPort)
            Dim worker As New Thread(AddressOf session.Run) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

End Module
