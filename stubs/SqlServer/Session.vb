' SQL Server stand-in: one client connection. Reads TDS messages ([MS-TDS] 2.2.1, 2.2.3 packet
' header) and answers PRELOGIN (no encryption), LOGIN7, SQL batches, RPC requests and transaction
' manager requests; the work runs on the session's own SQLite connection.
Imports System.Net.Sockets
Imports Mono.Data.Sqlite

Friend Class Session
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _db As SqliteConnection
    Private _database As String = "MCMG2"
    Private _transactionId As Long = 0
    ''' <summary>Browse mode, kept between requests like the connection's other SET options.</summary>
    Private _browse As Boolean
    Private Shared _nextTransactionId As Long = 0

    Public Sub New(ByVal client As TcpClient)
        _client = client
        _stream = client.GetStream()
        _db = Database.Connect()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim status As Byte
                Dim type As Byte
                Dim payload As Byte() = ReadMessage(type, status)
                If payload Is Nothing Then Exit Do
                ' RESETCONNECTION (0x08) or RESETCONNECTIONSKIPTRAN (0x10): a pooled connection is reused
                If (status And &H8) <> 0 Then EndTransaction("ROLLBACK")
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(payload)
                    Case &H1 : Batch(payload)
                    Case &H3 : Rpc(payload)
                    Case &HE : TransactionRequest(payload)
                    Case &H6
                        Dim t As New TokenWriter()
                        t.Done(TokenWriter.DONE_ATTN, 0, 0)
                        t.Send(_stream)
                    Case Else
                        Throw New InvalidDataException("Unsupported TDS message type " & type)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("SqlServer stand-in: " & ex.ToString())
        Finally
            _db.Close()
            _client.Close()
        End Try
    End Sub

    Private Function ReadExact(ByVal n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got As Integer = 0
        While got < n
            Dim k As Integer = _stream.Read(buf, got, n - got)
            If k <= 0 Then Return Nothing
            got += k
        End While
        Return buf
    End Function

    Private Function ReadMessage(ByRef type As Byte, ByRef firstStatus As Byte) As Byte()
        Dim ms As New MemoryStream()
        Dim first As Boolean = True
        Do
            Dim header As Byte() = ReadExact(8)
            If header Is Nothing Then Return Nothing
            If first Then type = header(0) : firstStatus = header(1) : first = False
            Dim len As Integer = (CInt(header(2)) << 8) Or header(3)
            Dim body As Byte() = ReadExact(len - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT, THREADID, MARS = off ([MS-TDS] 2.2.6.5)
        Dim options As Byte()() = {New Byte() {11, 0, &HC, &H38, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim ms As New MemoryStream()
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            ms.Write(New Byte() {CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)}, 0, 5)
            offset += options(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each o As Byte() In options
            ms.Write(o, 0, o.Length)
        Next
        Dim data As Byte() = ms.ToArray()
        Dim header As Byte() = {4, 1, CByte((data.Length + 8) >> 8), CByte((data.Length + 8) And &HFF), 0, 0, 1, 0}
        _stream.Write(header, 0, 8)
        _stream.Write(data, 0, data.Length)
    End Sub

    Private Sub Login(ByVal p As Byte())
        ' LOGIN7 ([MS-TDS] 2.2.6.4): ibDatabase/cchDatabase at offset 68. SQL logins are accepted
        ' as they come; the stand-in has no users of its own.
        Dim dbOffset As Integer = BitConverter.ToUInt16(p, 68), dbLength As Integer = BitConverter.ToUInt16(p, 70)
        ' No password is checked and the database name is taken as given; SQL Server rejects a bad
        ' login with error 18456 and an unknown database with error 4060.
        If dbLength > 0 Then _database = Encoding.Unicode.GetString(p, dbOffset, dbLength * 2)
        Dim t As New TokenWriter()
        t.EnvChange(1, _database, "master")
        t.EnvChange(7, TdsType.DefaultCollation, New Byte() {})
        t.EnvChange(2, "us_english", "")
        t.LoginAck()
        t.EnvChange(4, "4096", "4096")
        t.Done(0, 0, 0)
        t.Send(_stream)
    End Sub

    ''' <summary>Skips ALL_HEADERS ([MS-TDS] 2.2.5.3); its first DWORD is its total length.</summary>
    Private Shared Function AfterHeaders(ByVal p As Byte()) As Integer
        Return BitConverter.ToInt32(p, 0)
    End Function

    Private Sub Batch(ByVal p As Byte())
        Dim start As Integer = AfterHeaders(p)
        Dim text As String = Encoding.Unicode.GetString(p, start, p.Length - start)
        Dim t As New TokenWriter()
        Dim run As New Runner(_db, t) With {.Browse = _browse}
        Try
            run.Run(Parser.Parse(text))
        Catch ex As Exception
            t.Error(ErrorNumber(ex), Message(ex))
            t.Done(TokenWriter.DONE_ERROR, 0, 0)
        End Try
        _browse = run.Browse
        If Not t.HasDone Then t.Done(0, 0, 0)
        t.Send(_stream)
    End Sub

    Private Shared Function ErrorNumber(ByVal ex As Exception) As Integer
        If TypeOf ex Is SqlError Then Return DirectCast(ex, SqlError).Number
        If Message(ex).StartsWith("Invalid object name") Then Return 208
        ' Any other failure is reported as error 50000, where SQL Server would give the specific
        ' number of that error.
        Return 50000
    End Function

    ''' <summary>SQLite's message without its "SQLite error" first line; a missing table as SQL Server words it.</summary>
    Private Shared Function Message(ByVal ex As Exception) As String
        Dim lines As String() = ex.Message.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim text As String = lines(lines.Length - 1).Trim()
        If text.StartsWith("no such table: ") Then Return "Invalid object name '" & text.Substring(15) & "'."
        Return text
    End Function

    Private Class RpcParam
        Public Name As String
        Public IsOutput As Boolean
        Public Type As TdsType
        Public Value As Object
    End Class

    ''' <summary>RPC request ([MS-TDS] 2.2.6.6): sp_executesql (ProcID 10) or a named procedure.</summary>
    Private Sub Rpc(ByVal p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p), Encoding.Unicode)
        r.BaseStream.Position = AfterHeaders(p)
        Dim t As New TokenWriter()
        Do While r.BaseStream.Position < p.Length
            Dim nameLen As Integer = r.ReadUInt16()
            Dim procName As String
            If nameLen = &HFFFF Then
                Dim id As Integer = r.ReadUInt16()
                ' Only ProcID 10 is run as sp_executesql; other ProcIDs that SQL Server serves,
                ' such as sp_prepexec, become a procedure name made of # and the id.
                procName = If(id = 10, "sp_executesql", "#" & id)
            Else
                procName = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
            End If
            r.ReadUInt16() ' option flags
            Dim params As New List(Of RpcParam)
            Do While r.BaseStream.Position < p.Length
                Dim b As Integer = p(CInt(r.BaseStream.Position))
                If b = &HFF OrElse b = &HFE OrElse b = &H80 Then r.ReadByte() : Exit Do
                Dim prm As New RpcParam()
                prm.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                prm.IsOutput = (r.ReadByte() And 1) <> 0
                prm.Type = TdsType.Read(r)
                prm.Value = prm.Type.ReadValue(r)
                params.Add(prm)
            Loop
            If Not RunRpc(procName, params, t) Then Exit Do
        Loop
        t.Send(_stream)
    End Sub

    Private Function RunRpc(ByVal procName As String, ByVal params As List(Of RpcParam), ByVal t As TokenWriter) As Boolean
        t.InProc = True
        Dim run As New Runner(_db, t) With {.Browse = _browse}
        Dim ok As Boolean = True
        Try
            Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            If procName = "sp_executesql" Then
                Dim stmt As String = params(0).Value.ToString()
                For i As Integer = 2 To params.Count - 1
                    run.Vars(params(i).Name) = params(i).Value
                Next
                run.Run(Parser.Parse(stmt))
                For i As Integer = 2 To params.Count - 1
                    params(i).Value = run.Vars(params(i).Name)
                Next
            Else
                Dim proc As StoredProcedure = Database.FindProcedure(procName)
                For Each prm As RpcParam In params
                    args(prm.Name.TrimEnd()) = prm.Value
                Next
                proc.Execute(run, args)
                For Each prm As RpcParam In params
                    If prm.IsOutput Then prm.Value = run.Vars(prm.Name.TrimEnd())
                Next
            End If
            t.ReturnStatus(run.ReturnValue)
            For i As Integer = 0 To params.Count - 1
                If params(i).IsOutput Then t.ReturnValue(i, params(i).Name, params(i).Type, params(i).Value)
            Next
            t.Done(0, &HE0, 0, &HFE)
        Catch ex As Exception
            t.Error(ErrorNumber(ex), Message(ex), procName)
            t.Done(TokenWriter.DONE_ERROR, &HE0, 0, &HFE)
            ok = False
        End Try
        t.InProc = False
        _browse = run.Browse
        Return ok
    End Function

    ''' <summary>Transaction manager request ([MS-TDS] 2.2.6.9) as BeginTransaction, Commit and Rollback send it.</summary>
    Private Sub TransactionRequest(ByVal p As Byte())
        Dim r As New BinaryReader(New MemoryStream(p), Encoding.Unicode)
        r.BaseStream.Position = AfterHeaders(p)
        Dim request As Integer = r.ReadUInt16()
        Dim t As New TokenWriter()
        Try
            Select Case request
                Case 5 ' TM_BEGIN_XACT: isolation level, name
                    BeginTransaction(t)
                Case 7, 8 ' TM_COMMIT_XACT, TM_ROLLBACK_XACT: name, flags (0x01: begin a new one)
                    Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                    Dim flags As Byte = r.ReadByte()
                    If request = 8 AndAlso name <> "" Then
                        Exec("ROLLBACK TO """ & name & """")
                    Else
                        Dim old As Long = _transactionId
                        EndTransaction(If(request = 7, "COMMIT", "ROLLBACK"))
                        t.EnvChange(CByte(If(request = 7, 9, 10)), New Byte() {}, BitConverter.GetBytes(old))
                        If (flags And 1) <> 0 Then BeginTransaction(t)
                    End If
                Case 9 ' TM_SAVE_XACT: name
                    Exec("SAVEPOINT """ & Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2)) & """")
                Case Else
                    Throw New NotSupportedException("Distributed transactions are not supported by the stand-in")
            End Select
            t.Done(0, 0, 0)
        Catch ex As Exception
            t.Error(50000, Message(ex))
            t.Done(TokenWriter.DONE_ERROR, 0, 0)
        End Try
        t.Send(_stream)
    End Sub

    Private Sub BeginTransaction(ByVal t As TokenWriter)
        Exec("BEGIN")
        _transactionId = Threading.Interlocked.Increment(_nextTransactionId)
        t.EnvChange(8, BitConverter.GetBytes(_transactionId), New Byte() {})
    End Sub

    Private Sub EndTransaction(ByVal verb As String)
        If _transactionId = 0 Then Return
        _transactionId = 0
        Exec(verb)
    End Sub

    Private Sub Exec(ByVal sql As String)
        Using cmd As New SqliteCommand(sql, _db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
