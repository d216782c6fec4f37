' SQL Server stand-in: runs parsed statements on SQLite with the @variables bound as SQLite
' parameters, and writes result sets, row counts and the return value as TDS tokens.
Imports Mono.Data.Sqlite

''' <summary>An error reported to the client as an ERROR token with this number.</summary>
Friend Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Friend Class Runner
    Public ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public ReturnValue As Integer
    ''' <summary>SET NO_BROWSETABLE ON (SqlClient's CommandBehavior.KeyInfo): a SELECT from one table describes its base columns.</summary>
    Public Browse As Boolean
    Private ReadOnly _db As SqliteConnection
    Private ReadOnly _out As TokenWriter
    Private _returned As Boolean

    Public Sub New(ByVal db As SqliteConnection, ByVal out As TokenWriter)
        _db = db : _out = out
    End Sub

    Public Sub Run(ByVal statements As List(Of Statement))
        For Each s As Statement In statements
            RunOne(s)
            If _returned Then Exit For
        Next
    End Sub

    Private Sub RunOne(ByVal s As Statement)
        Select Case s.Kind
            Case "SQL" : RunSql(s.Tokens)
            Case "SET"
                ' SET @v = expr
                Dim name As String = s.Tokens(1).Text
                If Not Vars.ContainsKey(name) Then Throw Undeclared(name)
                Vars(name) = Scalar(s.Tokens.GetRange(3, s.Tokens.Count - 3))
            Case "DECLARE"
                For Each part As List(Of Token) In SplitCommas(s.Tokens.GetRange(1, s.Tokens.Count - 1))
                    Dim eq As Integer = part.FindIndex(Function(t) t.Is("="))
                    ' The type named in DECLARE is skipped, so a variable holds whatever the
                    ' expression yields, while SQL Server converts each value to the declared
                    ' type; declaring the same name twice simply overwrites it here, where SQL
                    ' Server raises error 134.
                    Vars(part(0).Text) = If(eq < 0, DBNull.Value, Scalar(part.GetRange(eq + 1, part.Count - eq - 1)))
                Next
            Case "IF"
                Dim cond As New List(Of Token) From {New Token("CASE", "w"c), New Token("WHEN", "w"c)}
                cond.AddRange(s.Tokens)
                cond.AddRange({New Token("THEN", "w"c), New Token("1", "n"c), New Token("ELSE", "w"c), New Token("0", "n"c), New Token("END", "w"c)})
                If Convert.ToInt64(Scalar(cond)) = 1 Then
                    RunOne(s.Then)
                ElseIf s.Else IsNot Nothing Then
                    RunOne(s.Else)
                End If
            Case "BLOCK" : Run(s.Body)
            Case "NOOP"
                If s.Tokens.Count = 3 AndAlso s.Tokens(1).Is("NO_BROWSETABLE") Then Browse = s.Tokens(2).Is("ON")
            Case "RETURN"
                ReturnValue = If(s.Tokens.Count > 1, Convert.ToInt32(Scalar(s.Tokens.GetRange(1, s.Tokens.Count - 1))), 0)
                _returned = True
            Case "TRAN"
                Using cmd As New SqliteCommand(s.Tokens(0).Text, _db)
                    cmd.ExecuteNonQuery()
                End Using
        End Select
    End Sub

    Private Shared Function Undeclared(ByVal name As String) As SqlError
        Return New SqlError(137, "Must declare the scalar variable """ & name & """.")
    End Function

    ''' <summary>Value of SELECT expr (NULL when it gives no row).</summary>
    Public Function Scalar(ByVal expr As List(Of Token)) As Object
        Dim toks As New List(Of Token) From {New Token("SELECT", "w"c)}
        toks.AddRange(expr)
        Using cmd As SqliteCommand = Command(Rewrite(toks))
            Dim v As Object = cmd.ExecuteScalar()
            Return If(v, DBNull.Value)
        End Using
    End Function

    Private Function Command(ByVal toks As List(Of Token)) As SqliteCommand
        Dim cmd As New SqliteCommand(Render(toks), _db)
        Dim bound As New HashSet(Of String)
        For Each t As Token In toks
            If Not t.IsVariable Then Continue For
            Dim key As String = t.Text.ToLowerInvariant()
            If Not bound.Add(key) Then Continue For
            If Not Vars.ContainsKey(t.Text) Then cmd.Dispose() : Throw Undeclared(t.Text)
            cmd.Parameters.Add(New SqliteParameter(key, ToSqlite(Vars(t.Text))))
        Next
        Return cmd
    End Function

    Private Shared Function ToSqlite(ByVal v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), 1L, 0L)
        If TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long Then Return Convert.ToInt64(v)
        If TypeOf v Is Single OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal Then Return Convert.ToDouble(v)
        If TypeOf v Is Date Then Return DirectCast(v, Date).ToString("yyyy-MM-dd HH:mm:ss.fff")
        If TypeOf v Is Guid OrElse TypeOf v Is TimeSpan Then Return v.ToString()
        Return v
    End Function

    Private Sub RunSql(ByVal toks As List(Of Token))
        If toks(0).Is("SELECT") AndAlso toks.Count > 2 AndAlso toks(1).IsVariable AndAlso toks(2).Is("=") Then
            SelectInto(toks)
            Return
        End If
        ' SQL Server runs EXEC found in batch text; here the whole batch fails with error 50000
        ' instead.
        If toks(0).Is("EXEC", "EXECUTE") Then Throw New SqlError(50000, "EXEC in SQL text is not supported by the stand-in")
        Using cmd As SqliteCommand = Command(Rewrite(toks))
            If toks(0).Is("SELECT") Then
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    ' In browse mode a SELECT over a join or a comma list of tables gets plain
                    ' metadata without TABNAME or COLINFO, whereas SQL Server describes the
                    ' columns of joined tables as well.
                    SendResult(reader, If(Browse, BaseTable(toks), Nothing))
                End Using
            Else
                Dim n As Integer = cmd.ExecuteNonQuery()
                Dim verb As UShort = If(toks(0).Is("INSERT"), TokenWriter.CMD_INSERT, If(toks(0).Is("UPDATE"), TokenWriter.CMD_UPDATE, If(toks(0).Is("DELETE"), TokenWriter.CMD_DELETE, 0US)))
                _out.Done(If(verb = 0, 0US, TokenWriter.DONE_COUNT), verb, If(verb = 0, 0, n))
            End If
        End Using
    End Sub

    ''' <summary>SELECT @a = x, @b = y FROM ...: the last row's values go to the variables.</summary>
    Private Sub SelectInto(ByVal toks As List(Of Token))
        Dim fromAt As Integer = toks.Count, depth As Integer = 0
        For i As Integer = 1 To toks.Count - 1
            If toks(i).Is("(") Then depth += 1
            If toks(i).Is(")") Then depth -= 1
            If depth = 0 AndAlso toks(i).Is("FROM") Then fromAt = i : Exit For
        Next
        Dim targets As New List(Of String)
        Dim query As New List(Of Token) From {New Token("SELECT", "w"c)}
        For Each part As List(Of Token) In SplitCommas(toks.GetRange(1, fromAt - 1))
            If targets.Count > 0 Then query.Add(New Token(",", "p"c))
            If Not Vars.ContainsKey(part(0).Text) Then Throw Undeclared(part(0).Text)
            targets.Add(part(0).Text)
            query.AddRange(part.GetRange(2, part.Count - 2))
        Next
        query.AddRange(toks.GetRange(fromAt, toks.Count - fromAt))
        Using cmd As SqliteCommand = Command(Rewrite(query)), reader As SqliteDataReader = cmd.ExecuteReader()
            While reader.Read()
                For i As Integer = 0 To targets.Count - 1
                    Vars(targets(i)) = ReadValue(reader, i)
                Next
            End While
        End Using
    End Sub

    Private Shared Function ReadValue(ByVal reader As SqliteDataReader, ByVal i As Integer) As Object
        Try
            Return reader.GetValue(i)
        Catch ex As FormatException
            ' a stored text that does not parse as its declared type comes back as it is stored
            Return reader.GetString(i)
        End Try
    End Function

    ''' <summary>The table of SELECT ... FROM table [WHERE/ORDER BY ...], or Nothing for a join or no table.</summary>
    Private Shared Function BaseTable(ByVal toks As List(Of Token)) As String
        Dim depth As Integer = 0
        For i As Integer = 1 To toks.Count - 2
            If toks(i).Is("(") Then depth += 1
            If toks(i).Is(")") Then depth -= 1
            If depth <> 0 OrElse Not toks(i).Is("FROM") Then Continue For
            If toks.FindLastIndex(Function(x) x.Is("JOIN", ",")) > i Then Return Nothing
            Dim t As Integer = If(i + 3 < toks.Count AndAlso toks(i + 1).Text.Trim(""""c).ToLowerInvariant() = "dbo" AndAlso toks(i + 2).Is("."), i + 3, i + 1)
            Return toks(t).Text.Trim(""""c)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Browse-mode description of the columns ([MS-TDS] COLMETADATA flags, TABNAME, COLINFO): a
    ''' column of the table is updatable, its primary key is KEY and an AUTOINCREMENT key is a
    ''' read-only IDENTITY; any other column is an expression.
    ''' </summary>
    Private Sub Describe(ByVal table As String, ByVal names As List(Of String), ByVal flags As List(Of UShort), ByVal status As List(Of Byte))
        Dim pk As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Dim autoIncrement As Boolean
        Using cmd As New SqliteCommand("SELECT sql FROM sqlite_master WHERE name = @t", _db)
            cmd.Parameters.Add(New SqliteParameter("@t", table))
            autoIncrement = Convert.ToString(cmd.ExecuteScalar()).ToUpperInvariant().Contains("AUTOINCREMENT")
        End Using
        Using cmd As New SqliteCommand("PRAGMA table_info(""" & table.Replace("""", """""") & """)", _db), reader As SqliteDataReader = cmd.ExecuteReader()
            While reader.Read()
                pk(reader.GetString(1)) = Convert.ToInt64(reader.GetValue(5)) > 0
            End While
        End Using
        For Each name As String In names
            Dim isKey As Boolean
            Dim found As Boolean = pk.TryGetValue(name, isKey)
            flags.Add(If(isKey AndAlso autoIncrement, &H11US, &H9US))
            status.Add(If(Not found, CByte(&H4), If(isKey, CByte(&H8), CByte(0))))
        Next
    End Sub

    Private Sub SendResult(ByVal reader As SqliteDataReader, Optional ByVal table As String = Nothing)
        Dim n As Integer = reader.FieldCount
        Dim names As New List(Of String)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(n - 1) As Object
            For i As Integer = 0 To n - 1
                row(i) = ReadValue(reader, i)
            Next
            rows.Add(row)
        End While
        Dim types As New List(Of TdsType)
        For i As Integer = 0 To n - 1
            names.Add(reader.GetName(i))
            Dim decl As String = ""
            Try
                decl = reader.GetDataTypeName(i)
            Catch ex As Exception
            End Try
            types.Add(ColumnType(If(decl, ""), rows, i))
        Next
        If table Is Nothing Then
            _out.ColMetadata(names, types)
        Else
            Dim flags As New List(Of UShort), status As New List(Of Byte)
            Describe(table, names, flags, status)
            _out.ColMetadata(names, types, flags)
            _out.TabName(table) : _out.ColInfo(status)
        End If
        For Each row As Object() In rows
            _out.Row(row, types)
        Next
        _out.Done(TokenWriter.DONE_COUNT, TokenWriter.CMD_SELECT, rows.Count)
    End Sub

    ''' <summary>The TDS type of a column: from its declared type, else from the values it holds.</summary>
    Private Shared Function ColumnType(ByVal decl As String, ByVal rows As List(Of Object()), ByVal col As Integer) As TdsType
        Dim d As String = decl.ToUpperInvariant()
        Dim sample As Object = Nothing
        Dim maxText As Integer = 0
        Dim fitsInt As Boolean = True
        Dim anyDouble As Boolean = False
        For Each row As Object() In rows
            Dim v As Object = row(col)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            If sample Is Nothing Then sample = v
            If TypeOf v Is String Then maxText = Math.Max(maxText, DirectCast(v, String).Length)
            If TypeOf v Is Byte() Then maxText = Math.Max(maxText, DirectCast(v, Byte()).Length)
            If TypeOf v Is Double Then anyDouble = True
            If TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then fitsInt = False
        Next
        ' For a column without a declared type the TDS type is guessed from the first non-null
        ' value among the rows returned, so an expression column with no non-null value falls
        ' through to NVARCHAR; SQL Server derives the type from the expression itself, whatever
        ' rows come back.
        If d = "" AndAlso sample IsNot Nothing Then
            ' an expression column holding whole and fractional numbers (IFNULL(x, 0)) is FLOAT
            If TypeOf sample Is Long OrElse TypeOf sample Is Integer Then d = If(anyDouble, "FLOAT", "INT")
            If TypeOf sample Is Double Then d = "FLOAT"
            If TypeOf sample Is Byte() Then d = "VARBINARY"
            If TypeOf sample Is Boolean Then d = "BIT"
            If TypeOf sample Is Date Then d = "DATETIME"
            If TypeOf sample Is Decimal Then d = "MONEY"
        End If
        Dim textLength As Integer = If(maxText > 4000, &HFFFF, 8000)
        If d.Contains("BIGINT") OrElse (d.Contains("INT") AndAlso Not fitsInt) Then Return New TdsType(TdsType.INTN, 8)
        If d.Contains("SMALLINT") Then Return New TdsType(TdsType.INTN, 2)
        If d.Contains("TINYINT") Then Return New TdsType(TdsType.INTN, 1)
        If d.Contains("INT") Then Return New TdsType(TdsType.INTN, 4)
        If d.Contains("BIT") OrElse d.Contains("BOOL") Then Return New TdsType(TdsType.BITN, 1)
        If d.Contains("MONEY") Then Return New TdsType(TdsType.MONEYN, 8)
        If d.Contains("DEC") OrElse d.Contains("NUMERIC") Then
            Dim p As Byte = 18, s As Byte = 0
            Dim m As RegularExpressions.Match = RegularExpressions.Regex.Match(d, "\((\d+)\s*(?:,\s*(\d+))?\)")
            If m.Success Then
                p = CByte(m.Groups(1).Value)
                If m.Groups(2).Success Then s = CByte(m.Groups(2).Value)
            End If
            Return New TdsType(TdsType.DECIMALN, If(p <= 9, 5, If(p <= 19, 9, If(p <= 28, 13, 17))), p, s)
        End If
        If d.Contains("FLOAT") OrElse d.Contains("REAL") OrElse d.Contains("DOUB") Then Return New TdsType(TdsType.FLTN, 8)
        If d.Contains("DATE") OrElse d.Contains("TIME") Then Return New TdsType(TdsType.DATETIMN, 8)
        If d.Contains("BINARY") OrElse d.Contains("BLOB") OrElse d.Contains("IMAGE") Then Return New TdsType(TdsType.BIGVARBIN, textLength)
        ' Every remaining declared type, such as VARCHAR or CHAR, is sent as NVARCHAR here, where
        ' SQL Server would report the column's own type.
        Return New TdsType(TdsType.NVARCHAR, textLength)
    End Function
End Class
