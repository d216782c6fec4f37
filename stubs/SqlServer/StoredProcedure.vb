' SQL Server stand-in: a stored procedure read from database/procedures/<name>.sql, written as
'   CREATE PROCEDURE name @p TYPE [= default] [OUTPUT], ... AS <statements>
' Its parameters become @variables of the run; OUTPUT parameters are read back from them after
' the body has run, and RETURN n gives the return status.
Friend Class StoredProcedure
    Private Class Param
        Public Name As String
        Public [Default] As List(Of Token)
    End Class

    Public ReadOnly Name As String
    Private ReadOnly _params As New List(Of Param)
    Private ReadOnly _body As List(Of Statement)

    Public Sub New(ByVal file As String)
        Dim toks As List(Of Token) = Parser.Tokenize(IO.File.ReadAllText(file))
        If toks.Count < 4 OrElse Not toks(0).Is("CREATE") OrElse Not toks(1).Is("PROC", "PROCEDURE") Then
            Throw New InvalidDataException(file & ": a procedure file starts with CREATE PROCEDURE name")
        End If
        Name = toks(2).Text.Trim(""""c)
        Dim i As Integer = 3
        Dim header As New List(Of Token)
        While i < toks.Count AndAlso Not toks(i).Is("AS")
            If Not toks(i).Is("(") OrElse header.Count > 0 Then header.Add(toks(i))
            i += 1
        End While
        If header.Count > 0 AndAlso toks(3).Is("(") Then header.RemoveAt(header.Count - 1)
        i += 1
        If header.Count > 0 Then
            For Each part As List(Of Token) In SplitCommas(header)
                ' Only the parameter's name is kept and its declared type is skipped, so an
                ' argument or default is stored as given; SQL Server converts each argument to the
                ' parameter's declared type.
                Dim p As New Param With {.Name = part(0).Text}
                Dim eq As Integer = part.FindIndex(Function(t) t.Is("="))
                If eq >= 0 Then
                    Dim e As Integer = part.FindIndex(eq, Function(t) t.Is("OUTPUT", "OUT"))
                    p.Default = part.GetRange(eq + 1, If(e < 0, part.Count, e) - eq - 1)
                End If
                _params.Add(p)
            Next
        End If
        _body = Parser.ParseList(toks, i, False)
    End Sub

    Public Sub Execute(ByVal run As Runner, ByVal args As Dictionary(Of String, Object))
        For Each a As String In args.Keys
            If Not _params.Exists(Function(p) String.Equals(p.Name, a, StringComparison.OrdinalIgnoreCase)) Then
                Throw New SqlError(8145, a & " is not a parameter for procedure " & Name & ".")
            End If
        Next
        For Each p As Param In _params
            If args.ContainsKey(p.Name) Then
                run.Vars(p.Name) = args(p.Name)
            ElseIf p.Default IsNot Nothing Then
                run.Vars(p.Name) = run.Scalar(p.Default)
            Else
                Throw New SqlError(201, "Procedure or function '" & Name & "' expects parameter '" & p.Name & "', which was not supplied.")
            End If
        Next
        run.Run(_body)
    End Sub
End Class
