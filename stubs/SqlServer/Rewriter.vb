' SQL Server stand-in: rewrites the T-SQL that the product sends and SQLite does not take: table
' hints WITH (NOLOCK) / WITH (READPAST), TOP n, @@IDENTITY and SCOPE_IDENTITY(), CONVERT(type, x),
' the dbo. schema prefix, ISNULL(a, b) (a keyword in SQLite) as IFNULL(a, b), and 'M/d/yyyy ...' date
' literals in comparisons as the stored 'yyyy-MM-dd HH:mm:ss.fff' text. The other T-SQL
' functions (LEN, GETDATE ...) are SQLite functions (Functions.vb) and need no rewriting.
Friend Module Rewriter
    Private ReadOnly DateLiteral As New RegularExpressions.Regex("^'\d{1,2}/\d{1,2}/\d{4}( \d{1,2}:\d{2}(:\d{2}(\.\d{1,3})?)?)?'$")
    Private ReadOnly Hints As String() = {"NOLOCK", "READPAST", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "NOWAIT", "TABLOCK", "TABLOCKX", "XLOCK", "PAGLOCK", "READUNCOMMITTED", "READCOMMITTED"}

    Public Function Rewrite(ByVal source As List(Of Token)) As List(Of Token)
        Dim r As New List(Of Token)(source)
        Dim i As Integer = 0
        While i < r.Count
            Dim t As Token = r(i)
            If t.Is("WITH") AndAlso At(r, i + 1).Is("(") AndAlso At(r, i + 2).Is(Hints) Then
                r.RemoveRange(i, Close(r, i + 1) - i + 1)
                Continue While
            ElseIf t.Is("(") AndAlso i > 0 AndAlso r(i - 1).Kind = "w"c AndAlso At(r, i + 1).Is(Hints) AndAlso At(r, i + 2).Is(")") Then
                r.RemoveRange(i, 3)
                Continue While
            ElseIf t.Is("@@IDENTITY") Then
                r(i) = New Token("last_insert_rowid", "w"c)
                r.InsertRange(i + 1, {New Token("(", "p"c), New Token(")", "p"c)})
            ElseIf t.Is("@@ROWCOUNT") Then
                r(i) = New Token("changes", "w"c)
                r.InsertRange(i + 1, {New Token("(", "p"c), New Token(")", "p"c)})
            ElseIf t.Kind = "s"c AndAlso i > 0 AndAlso r(i - 1).Is("=", "<>", "!=", "<", ">", "<=", ">=", "BETWEEN", "AND") AndAlso DateLiteral.IsMatch(t.Text) Then
                ' 'M/d/yyyy [H:mm[:ss]]' compared with a date column: the stored 'yyyy-MM-dd HH:mm:ss.fff' form
                r(i) = New Token("'" & Date.Parse(t.Text.Trim("'"c), Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss.fff") & "'", "s"c)
            ElseIf t.Is("ISNULL") AndAlso At(r, i + 1).Is("(") Then
                r(i) = New Token("IFNULL", "w"c)
            ElseIf t.Is("SCOPE_IDENTITY") Then
                r(i) = New Token("last_insert_rowid", "w"c)
            ElseIf t.Is("dbo", """dbo""") AndAlso At(r, i + 1).Is(".") Then
                r.RemoveRange(i, 2)
                Continue While
            ElseIf t.Is("CONVERT") AndAlso At(r, i + 1).Is("(") Then
                ' CONVERT(type, expr [, style]) -> CAST(expr AS type)
                Dim closeAt As Integer = Close(r, i + 1)
                Dim args As List(Of List(Of Token)) = SplitCommas(r.GetRange(i + 2, closeAt - i - 2))
                Dim cast As New List(Of Token) From {New Token("CAST", "w"c), New Token("(", "p"c)}
                cast.AddRange(args(1))
                cast.Add(New Token("AS", "w"c))
                cast.AddRange(args(0))
                cast.Add(New Token(")", "p"c))
                r.RemoveRange(i, closeAt - i + 1)
                r.InsertRange(i, cast)
            End If
            i += 1
        End While
        ' TOP n -> LIMIT n at the end of the same SELECT; last SELECT first so positions hold
        For k As Integer = r.Count - 1 To 0 Step -1
            If Not r(k).Is("SELECT") Then Continue For
            Dim j As Integer = k + 1
            If At(r, j).Is("DISTINCT", "ALL") Then j += 1
            If Not At(r, j).Is("TOP") Then Continue For
            Dim n As List(Of Token)
            If At(r, j + 1).Is("(") Then
                n = r.GetRange(j + 1, Close(r, j + 1) - j)
            Else
                n = r.GetRange(j + 1, 1)
            End If
            r.RemoveRange(j, n.Count + 1)
            Dim e As Integer = k + 1, depth As Integer = 0
            While e < r.Count
                If r(e).Is("(") Then depth += 1
                If r(e).Is(")") Then depth -= 1
                If depth < 0 Then Exit While
                e += 1
            End While
            n.Insert(0, New Token("LIMIT", "w"c))
            r.InsertRange(e, n)
        Next
        Return r
    End Function

    Private Function At(ByVal r As List(Of Token), ByVal i As Integer) As Token
        Return If(i < r.Count, r(i), New Token("", "p"c))
    End Function

    ''' <summary>Index of the parenthesis that closes the one at open.</summary>
    Public Function Close(ByVal r As List(Of Token), ByVal open As Integer) As Integer
        Dim depth As Integer = 0
        For i As Integer = open To r.Count - 1
            If r(i).Is("(") Then depth += 1
            If r(i).Is(")") Then depth -= 1
            If depth = 0 Then Return i
        Next
        Return r.Count - 1
    End Function

    Public Function SplitCommas(ByVal r As List(Of Token)) As List(Of List(Of Token))
        Dim parts As New List(Of List(Of Token)) From {New List(Of Token)}
        Dim depth As Integer = 0
        For Each t As Token In r
            If t.Is("(") Then depth += 1
            If t.Is(")") Then depth -= 1
            If depth = 0 AndAlso t.Is(",") Then
                parts.Add(New List(Of Token))
            Else
                parts(parts.Count - 1).Add(t)
            End If
        Next
        Return parts
    End Function

    ''' <summary>Joins tokens for SQLite; variables are lower-cased, since T-SQL names ignore case.</summary>
    Public Function Render(ByVal r As IEnumerable(Of Token)) As String
        Dim sb As New StringBuilder()
        For Each t As Token In r
            If sb.Length > 0 Then sb.Append(" "c)
            sb.Append(If(t.IsVariable, t.Text.ToLowerInvariant(), t.Text))
        Next
        Return sb.ToString()
    End Function
End Module
