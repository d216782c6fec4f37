' SQL Server stand-in: splits T-SQL text into tokens and statements. A batch or a procedure body is
' a list of statements: plain SQL (run on SQLite after Rewriter), SET @v = expr, DECLARE,
' IF (cond) stmt [ELSE stmt], BEGIN ... END, RETURN [n], BEGIN TRAN / COMMIT / ROLLBACK.
' Statements may be separated by semicolons or, as T-SQL allows, by nothing but the next keyword.
Friend Class Token
    Public Text As String
    ''' <summary>w: word or identifier, s: string literal, n: number, p: punctuation</summary>
    Public Kind As Char

    Public Sub New(ByVal text As String, ByVal kind As Char)
        Me.Text = text : Me.Kind = kind
    End Sub

    Public Function [Is](ByVal ParamArray words As String()) As Boolean
        If Kind <> "w"c AndAlso Kind <> "p"c Then Return False
        For Each w As String In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property IsVariable As Boolean
        Get
            Return Kind = "w"c AndAlso Text.StartsWith("@") AndAlso Not Text.StartsWith("@@")
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

Friend Class Statement
    ''' <summary>SQL, SET, DECLARE, IF, BLOCK, RETURN, TRAN, NOOP</summary>
    Public Kind As String
    Public Tokens As List(Of Token)
    Public Body As List(Of Statement)
    Public [Then] As Statement
    Public [Else] As Statement
End Class

Friend Module Parser
    Public Function Tokenize(ByVal sql As String) As List(Of Token)
        Dim list As New List(Of Token)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e As Integer = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                ' N'...' becomes a plain literal: SQLite strings are Unicode already
                Dim start As Integer = If(c = "'"c, i, i + 1)
                Dim j As Integer = start + 1
                Do While j < sql.Length
                    If sql(j) = "'"c Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then j += 2 : Continue Do
                        Exit Do
                    End If
                    j += 1
                Loop
                ' An unclosed literal runs to the end of the text instead of raising the error SQL
                ' Server gives.
                list.Add(New Token(sql.Substring(start, Math.Min(j + 1, sql.Length) - start), "s"c))
                i = j + 1
            ElseIf c = "["c OrElse c = """"c Then
                Dim e As Integer = sql.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                If e < 0 Then e = sql.Length - 1
                ' A doubled ]] inside brackets, which T-SQL reads as one ], ends the name here.
                list.Add(New Token("""" & sql.Substring(i + 1, e - i - 1) & """", "w"c))
                i = e + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim j As Integer = i + 1
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0) : j += 1 : End While
                list.Add(New Token(sql.Substring(i, j - i), "w"c))
                i = j
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < sql.Length AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim j As Integer = i + 1
                ' A hexadecimal literal such as 0x1F is not one number here: it splits into 0 and
                ' the word x1F.
                While j < sql.Length AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                If j < sql.Length AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) Then
                    j += 1
                    If j < sql.Length AndAlso (sql(j) = "+"c OrElse sql(j) = "-"c) Then j += 1
                    While j < sql.Length AndAlso Char.IsDigit(sql(j)) : j += 1 : End While
                End If
                list.Add(New Token(sql.Substring(i, j - i), "n"c))
                i = j
            Else
                Dim two As String = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                ' Of T-SQL's compound assignments only += is one token; -=, *= and the others
                ' split in two.
                If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "||" OrElse two = "+=" Then
                    list.Add(New Token(two, "p"c)) : i += 2
                Else
                    list.Add(New Token(c.ToString(), "p"c)) : i += 1
                End If
            End If
        End While
        Return list
    End Function

    Public Function Parse(ByVal sql As String) As List(Of Statement)
        Dim toks As List(Of Token) = Tokenize(sql)
        Dim i As Integer = 0
        Return ParseList(toks, i, False)
    End Function

    Public Function ParseList(ByVal toks As List(Of Token), ByRef i As Integer, ByVal untilEnd As Boolean) As List(Of Statement)
        Dim list As New List(Of Statement)
        While i < toks.Count
            If toks(i).Is(";") Then i += 1 : Continue While
            If untilEnd AndAlso toks(i).Is("END") Then i += 1 : Exit While
            list.Add(ParseOne(toks, i))
        End While
        Return list
    End Function

    Private Function ParseOne(ByVal toks As List(Of Token), ByRef i As Integer) As Statement
        Dim s As New Statement()
        Dim t As Token = toks(i)
        Dim nextTok As Token = If(i + 1 < toks.Count, toks(i + 1), New Token("", "p"c))
        If t.Is("BEGIN") AndAlso nextTok.Is("TRAN", "TRANSACTION") Then
            s.Kind = "TRAN" : ReadSimple(toks, i)
            s.Tokens = New List(Of Token) From {New Token("BEGIN", "w"c)}
        ElseIf t.Is("BEGIN") Then
            i += 1
            s.Kind = "BLOCK" : s.Body = ParseList(toks, i, True)
        ElseIf t.Is("IF") Then
            i += 1
            s.Kind = "IF" : s.Tokens = ReadSimple(toks, i)
            s.Then = ParseOne(toks, i)
            If i < toks.Count AndAlso toks(i).Is(";") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Is("ELSE") Then i += 1
            If i < toks.Count AndAlso toks(i).Is("ELSE") Then
                i += 1
                s.Else = ParseOne(toks, i)
            End If
        ElseIf t.Is("SET") AndAlso nextTok.IsVariable Then
            s.Kind = "SET" : s.Tokens = ReadSimple(toks, i)
        ElseIf t.Is("SET", "PRINT", "USE") Then
            s.Kind = "NOOP" : s.Tokens = ReadSimple(toks, i)
        ElseIf t.Is("DECLARE", "RETURN") Then
            s.Kind = t.Text.ToUpperInvariant() : s.Tokens = ReadSimple(toks, i)
        ElseIf t.Is("COMMIT", "ROLLBACK") Then
            s.Kind = "TRAN" : ReadSimple(toks, i)
            s.Tokens = New List(Of Token) From {New Token(t.Text.ToUpperInvariant(), "w"c)}
        Else
            ' WHILE gets no kind of its own: its condition is read as a plain SQL statement and
            ' its body as a separate one, not as one loop as in T-SQL.
            s.Kind = "SQL" : s.Tokens = ReadSimple(toks, i)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Reads one simple statement (or an IF condition): up to a semicolon or, outside parentheses
    ''' and CASE, up to a keyword that starts the next statement.
    ''' </summary>
    Private Function ReadSimple(ByVal toks As List(Of Token), ByRef i As Integer) As List(Of Token)
        Dim list As New List(Of Token)
        Dim depth As Integer = 0, caseDepth As Integer = 0
        While i < toks.Count
            Dim t As Token = toks(i)
            If depth = 0 AndAlso t.Is(";") Then i += 1 : Exit While
            If depth = 0 AndAlso caseDepth = 0 AndAlso list.Count > 0 AndAlso StartsStatement(t, list) Then Exit While
            If t.Is("(") Then depth += 1
            If t.Is(")") Then depth -= 1
            If t.Is("CASE") Then caseDepth += 1
            If t.Is("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            list.Add(t)
            i += 1
        End While
        Return list
    End Function

    Private Function StartsStatement(ByVal t As Token, ByVal current As List(Of Token)) As Boolean
        If t.Kind <> "w"c Then Return False
        Dim first As Token = current(0)
        Dim prev As Token = current(current.Count - 1)
        Select Case t.Text.ToUpperInvariant()
            Case "SELECT"
                If prev.Is("UNION", "ALL", "EXCEPT", "INTERSECT", "AS") Then Return False
                If first.Is("INSERT") AndAlso Not current.Exists(Function(x) x.Is("VALUES")) Then Return False
                Return True
            Case "SET"
                Return Not (first.Is("UPDATE") AndAlso Not current.Exists(Function(x) x.Is("SET")))
            Case "UPDATE", "DELETE"
                Return Not prev.Is("ON", "FOR")
            Case "INSERT", "IF", "DECLARE", "RETURN", "BEGIN", "COMMIT", "ROLLBACK", "PRINT", "EXEC", "EXECUTE", "WHILE", "ELSE", "END"
                Return True
        End Select
        Return False
    End Function
End Module
