''' <summary>
''' The interfaces that Enhanced DBI scripts implement: action scripts (IData) change the result
''' table, column scripts (IColumn) return a column's new value, and execute-and-forget scripts
''' (IExecute) run on their own.
''' </summary>
Public Class CInterfaces

    Public Interface IData
        Sub ModifyData(ByRef data As DataTable)
    End Interface

    Public Interface IColumn
        Function ReturnColumnValue(ByVal value As Object) As Object
    End Interface

    Public Interface IExecute
        Sub ExecuteAndForget()
    End Interface

End Class
