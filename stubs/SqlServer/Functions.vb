' SQL Server stand-in: the T-SQL functions that the product's SQL calls, as SQLite functions.
Imports Mono.Data.Sqlite

Friend Module Functions
    Public Sub Register()
        For Each t As Type In {GetType(LenFunction), GetType(GetDateFunction), GetType(LeftFunction),
                               GetType(RightFunction), GetType(CharIndexFunction), GetType(YearFunction), GetType(MonthFunction), GetType(DayFunction)}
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
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        End Function
    End Class

    <SqliteFunction(Name:="LEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class LeftFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Dim s As String = Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture)
            Return s.Substring(0, Math.Min(s.Length, Convert.ToInt32(args(1))))
        End Function
    End Class

    <SqliteFunction(Name:="RIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class RightFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Dim s As String = Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture)
            Dim n As Integer = Math.Min(s.Length, Convert.ToInt32(args(1)))
            Return s.Substring(s.Length - n)
        End Function
    End Class

    <SqliteFunction(Name:="CHARINDEX", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class CharIndexFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Return CLng(args(1).ToString().IndexOf(args(0).ToString(), StringComparison.OrdinalIgnoreCase) + 1)
        End Function
    End Class

    Private Function DatePart(ByVal v As Object, ByVal part As Func(Of Date, Integer)) As Object
        If IsNull(v) Then Return DBNull.Value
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
End Module
