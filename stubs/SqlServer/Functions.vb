' SQL Server stand-in: the T-SQL functions that the product's SQL calls, as SQLite functions, LIKE
' with T-SQL's patterns (in place of SQLite's own), and XML_ROWS(doc), which stands in for OPENXML
' in procedures: the child elements of the document's root as a JSON array of objects (element
' name: text), for SQLite's json_each and json_extract.
Imports Mono.Data.Sqlite

Friend Module Functions
    Public Sub Register()
        For Each t As Type In {GetType(LenFunction), GetType(GetDateFunction), GetType(LeftFunction),
                               GetType(RightFunction), GetType(CharIndexFunction), GetType(YearFunction), GetType(MonthFunction), GetType(DayFunction), GetType(XmlRowsFunction), GetType(LikeFunction)}
            SqliteFunction.RegisterFunction(t)
        Next
    End Sub

    Private Function IsNull(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    ''' <summary>LEN leaves trailing blanks out of the count.</summary>
    <SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class LenFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return CLng(Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture).TrimEnd(" "c).Length)
        End Function
    End Class

    <SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Private Class GetDateFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Gives local time as text, not a datetime value as SQL Server's GETDATE does.
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        End Function
    End Class

    <SqliteFunction(Name:="LEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class LeftFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Dim s As String = Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture)
            ' A NULL length throws here, where T-SQL's LEFT returns NULL.
            Return s.Substring(0, Math.Min(s.Length, Convert.ToInt32(args(1))))
        End Function
    End Class

    <SqliteFunction(Name:="RIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class RightFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Dim s As String = Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture)
            ' As in LEFT, a NULL length throws instead of giving NULL as T-SQL does.
            Dim n As Integer = Math.Min(s.Length, Convert.ToInt32(args(1)))
            Return s.Substring(s.Length - n)
        End Function
    End Class

    <SqliteFunction(Name:="CHARINDEX", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class CharIndexFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            ' Only the two-argument form exists, unlike T-SQL's optional start position; an empty
            ' search string gives 1 here, where T-SQL gives 0.
            Return CLng(args(1).ToString().IndexOf(args(0).ToString(), StringComparison.OrdinalIgnoreCase) + 1)
        End Function
    End Class

    Private Function DatePart(ByVal v As Object, ByVal part As Func(Of Date, Integer)) As Object
        If IsNull(v) Then Return DBNull.Value
        ' Values are parsed as date text, so a number such as 0, which T-SQL reads as 1900-01-01,
        ' throws here.
        Return CLng(part(Date.Parse(v.ToString(), Globalization.CultureInfo.InvariantCulture)))
    End Function

    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class YearFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DatePart(args(0), Function(d) d.Year)
        End Function
    End Class

    <SqliteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class MonthFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DatePart(args(0), Function(d) d.Month)
        End Function
    End Class

    <SqliteFunction(Name:="DAY", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class DayFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DatePart(args(0), Function(d) d.Day)
        End Function
    End Class

    ''' <summary>
    ''' x LIKE pattern (SQLite calls like(pattern, x)) as T-SQL reads the pattern: % and _, and the
    ''' classes [abc], [a-c] and [^abc], so that the escapes [%], [_] and [[] match the character
    ''' itself; letter case is ignored, as in the default collation.
    ''' </summary>
    <SqliteFunction(Name:="LIKE", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class LikeFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Dim pattern As String = Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture)
            Dim sb As New StringBuilder("^")
            Dim i As Integer = 0
            While i < pattern.Length
                Dim c As Char = pattern(i)
                Dim close As Integer = If(c = "["c AndAlso i + 2 <= pattern.Length, pattern.IndexOf("]"c, i + 2), -1)
                If c = "%"c Then
                    sb.Append(".*")
                ElseIf c = "_"c Then
                    sb.Append(".")
                ElseIf close > 0 Then
                    Dim body As String = pattern.Substring(i + 1, close - i - 1)
                    sb.Append("[")
                    If body.Length > 1 AndAlso body(0) = "^"c Then
                        sb.Append("^")
                        body = body.Substring(1)
                    End If
                    For Each b As Char In body
                        sb.Append(If(b = "-"c, "-", RegularExpressions.Regex.Escape(b.ToString())))
                    Next
                    sb.Append("]")
                    i = close
                Else
                    sb.Append(RegularExpressions.Regex.Escape(c.ToString()))
                End If
                i += 1
            End While
            Dim value As String = Convert.ToString(args(1), Globalization.CultureInfo.InvariantCulture)
            Return If(RegularExpressions.Regex.IsMatch(value, sb.Append("\z").ToString(), RegularExpressions.RegexOptions.IgnoreCase Or
                RegularExpressions.RegexOptions.Singleline Or RegularExpressions.RegexOptions.CultureInvariant), 1L, 0L)
        End Function
    End Class

    <SqliteFunction(Name:="XML_ROWS", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class XmlRowsFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim sb As New StringBuilder("[")
            If Not IsNull(args(0)) AndAlso args(0).ToString().Trim() <> "" Then
                Dim doc As New Xml.XmlDocument()
                doc.LoadXml(args(0).ToString())
                For Each row As Xml.XmlNode In doc.DocumentElement.ChildNodes
                    If row.NodeType <> Xml.XmlNodeType.Element Then Continue For
                    If sb.Length > 1 Then sb.Append(",")
                    Dim fields As New List(Of String)
                    ' Only child elements become fields, and the root's children are the rows;
                    ' attributes are skipped, whereas OPENXML's default mapping reads attributes.
                    For Each field As Xml.XmlNode In row.ChildNodes
                        If field.NodeType = Xml.XmlNodeType.Element Then fields.Add(Json(field.Name) & ":" & Json(field.InnerText))
                    Next
                    sb.Append("{").Append(String.Join(",", fields)).Append("}")
                Next
            End If
            Return sb.Append("]").ToString()
        End Function

        Private Shared Function Json(ByVal s As String) As String
            Dim sb As New StringBuilder("""")
            For Each c As Char In s
                If c = """"c OrElse c = "\"c Then
                    sb.Append("\"c).Append(c)
                ElseIf AscW(c) < 32 Then
                    sb.Append("\u").Append(AscW(c).ToString("x4"))
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.Append("""").ToString()
        End Function
    End Class
End Module
