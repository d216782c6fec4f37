' SQL Server stand-in for the MCMG2 database: a console program under Mono that listens on
' 127.0.0.1 at the port given on its command line, speaks the part of TDS ([MS-TDS]) that Mono's
' managed System.Data.SqlClient uses, and runs the work on SQLite (Mono.Data.Sqlite).
'   mono SqlServer.exe <port> [database file]
' Without a file (or with one that does not exist yet) it builds a fresh database from database/.
Imports System.Net
Imports System.Net.Sockets

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: mono SqlServer.exe <port> [database file]")
            Return 2
        End If
        Database.Open(If(args.Length > 1, Path.GetFullPath(args(1)), Nothing))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New Session(client)
            Dim t As New Threading.Thread(AddressOf session.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Function
End Module
