' Turns a profile's assigned actions into SQL SELECT text, held in Select_Query, using the
' relationship, field-mapping and primary-key tables. GenerateSQLStatement walks the cached
' DI_Assigned_Actions_T rows for the profile. For each row it sets Assigned_Action_ID and
' Action_ID and loads that row's connection, and only then builds the SQL, because the later steps
' read that state. GetSyntaxObject supplies a CSyntax for the target: the profile's own connection
' for IMPORT, SQL client for EXPORT. The from-clause builders read DI_Relationships_T and use
' CSyntax to quote and format table names and to choose between Access-style and ordinary join
' text.
Imports QuariTia.CCommonFunctions

Partial Public Class CProfile
    Inherits CInherits

    ''' <summary>
    ''' Fills fromClause with "FROM " and a join chain built from the action's relationship rows.
    ''' With no relationship rows it names the single mapped table instead. It returns True on
    ''' success and otherwise throws a generic exception after logging. A type other than IMPORT or
    ''' EXPORT gets Nothing from GetSyntaxObject, so the first syntax call fails and lands in the
    ''' Catch.
    ''' </summary>
    Private Function BuildTestFromClause(ByRef fromClause As String, ByVal type As CProfile.SQLType, Optional ByVal readType As String = "READPAST", Optional ByVal loadFromMemory As Boolean = False) As Boolean
        Dim ds As DataSet = Nothing
        Dim beginChar As String = ""
        Dim endChar As String = ""
        Dim firstProcessed As Boolean = False
        Dim useAccessSyntax As Boolean = False
        Dim syntax As CSyntax = Nothing

        Try
            syntax = GetSyntaxObject(type)

            fromClause = "FROM "

            ' The in-memory relations table is wrapped in a throwaway DataSet so both paths can
            ' read it as ds.Tables(0).
            If loadFromMemory Then
                ds = New DataSet()
                ds.Tables.Add(_assignedRelationsTable)
            Else
                ds = _localData.GetDataSet("SELECT * FROM [DI_Relationships_T] WITH(" + readType + ") WHERE [AA_ID] = " + Assigned_Action_ID.ToString)
            End If

            ' beginChar and endChar are filled by reference and used to quote every identifier
            ' below.
            syntax.GetEnclosingCharacters(beginChar, endChar)

            If ds.Tables(0).Rows.Count > 0 Then

                If syntax.AccessODBC Or syntax.ExcelODBC Or syntax.TextODBC Then useAccessSyntax = True

                ' Access, Excel and text ODBC drivers take the Access join form, where each join
                ' after the first must be wrapped in parentheses.
                If useAccessSyntax Then
                    Dim leftJoinCount As Integer = 1
                    Dim relationCount As Integer = ds.Tables(0).Rows.Count
                    Dim fromStartCluase As String = ""
                    Dim fromClustre As String = ""

                    For Each row As DataRow In ds.Tables(0).Rows
                        ' With three relations this builds "((", then "A LEFT JOIN B ON ..)" (the
                        ' closing paren comes from BuildJoinFromClause), then " LEFT JOIN C ON
                        ' ..)" and finally " LEFT JOIN D ON ..". The opening parens are collected
                        ' apart and put in front, so the result balances. With one relation it is
                        ' just "(A LEFT JOIN B ON ..)".
                        If Not firstProcessed Or Not leftJoinCount = relationCount Then fromStartCluase += "("
                        fromClustre += BuildJoinFromClause(useAccessSyntax, row, syntax, firstProcessed, beginChar, endChar)
                        If firstProcessed And Not leftJoinCount = relationCount Then fromClustre += ")"
                        If Not firstProcessed Then firstProcessed = True
                        leftJoinCount += 1
                    Next row
                    fromClause += fromStartCluase + fromClustre
                Else
                    ' Other drivers get a flat chain: the first row supplies "A LEFT OUTER JOIN B
                    ' ON ..", and each later row appends one more LEFT OUTER JOIN.
                    For Each row As DataRow In ds.Tables(0).Rows
                        fromClause += BuildJoinFromClause(useAccessSyntax, row, syntax, firstProcessed, beginChar, endChar)
                        If Not firstProcessed Then firstProcessed = True
                    Next row
                End If

            Else
                ' With no relations there is one table, taken from the first distinct mapped table
                ' name. If the mapping query returns no rows, Rows(0) throws and the Catch turns
                ' it into the generic exception.
                Select Case type
                    Case CProfile.SQLType.EXPORT
                        ds = _localData.GetDataSet("SELECT DISTINCT(FM_From_Table_VC) FROM [DI_Fields_Mapped_T] WITH(" + readType + ") WHERE [FM_To_Table_VC] <> '' AND [AA_ID] = " + Assigned_Action_ID.ToString)
                        ' Export quotes the source table name directly rather than passing it
                        ' through FormatTableName.
                        fromClause &= (beginChar & ds.Tables(0).Rows(0).Item("FM_From_Table_VC") & endChar)
                    Case CProfile.SQLType.IMPORT
                        ds = _localData.GetDataSet("SELECT DISTINCT(FM_To_Table_VC) FROM [DI_Fields_Mapped_T] WITH(" + readType + ") WHERE [FM_To_Table_VC] <> '' AND [AA_ID] = " + Assigned_Action_ID.ToString)

                        ' Text ODBC repeats the table as the name formatted with True followed by
                        ' the name formatted with False. This matches the pairing
                        ' BuildJoinFromClause uses for text sources.
                        If syntax.TextODBC Then
                            fromClause += (syntax.FormatTableName(CStr(ds.Tables(0).Rows(0).Item("FM_To_Table_VC")), beginChar, endChar, True) + " " + _
                                    syntax.FormatTableName(CStr(ds.Tables(0).Rows(0).Item("FM_To_Table_VC")), beginChar, endChar, False))
                        Else
                            fromClause += syntax.FormatTableName(CStr(ds.Tables(0).Rows(0).Item("FM_To_Table_VC")), beginChar, endChar, False)
                        End If
                End Select
            End If
            Return True
        Catch ex As Exception
            ' The real exception is written to the log and the caller sees only a generic message,
            ' so diagnosis depends on the event log.
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." + vbCrLf + "Please try again or check the event viewer for additional information.")
        Finally
            If Not ds Is Nothing Then
                If loadFromMemory Then
                    ' The shared _assignedRelationsTable is detached before the DataSet is
                    ' disposed. A DataTable can belong to only one DataSet, so leaving it attached
                    ' would make the next in-memory call fail when it adds the table again.
                    ds.Tables.Remove(_assignedRelationsTable)
                End If
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function

    Private Function BuildTestWhereClause(ByRef whereClause As String, ByVal type As CProfile.SQLType, Optional ByVal readType As String = "READPAST") As Boolean
        Dim ds As DataSet = Nothing
        Dim beginChar As String = ""
        Dim endChar As String = ""
        Dim reader As System.Data.DataTableReader = Nothing

        Try

            Dim syntax As CSyntax = GetSyntaxObject(type)

            whereClause = "WHERE "

            ds = _localData.GetDataSet("SELECT * FROM [DI_Primary_Key_T] WITH(" + readType + ") WHERE [AA_ID] = " + Assigned_Action_ID.ToString)
            reader = ds.Tables(0).CreateDataReader
            ' Only the first key row is read, so a composite key adds no further conditions.
            If reader.HasRows Then
                reader.Read()
                syntax.GetEnclosingCharacters(beginChar, endChar)
                Select Case Action_ID
                Case CInherits.ActionType.DBInsert
                    ' An insert always matches on the key table's Trans_ID column, whatever the
                    ' key column type.
                    whereClause &= beginChar & reader.Item("PK_Table_Name_VC") & endChar & "." & "Trans_ID = @Key"
                Case CInherits.ActionType.DBSelect
                    ' ToUpper makes the check case-insensitive, so "string" or "DateTime" also get
                    ' the quoted '@Key' form. Every other type is compared unquoted.
                    If reader.Item("PK_Column_Type_VC").ToString.ToUpper = "STRING" Or reader.Item("PK_Column_Type_VC").ToString.ToUpper = "DATETIME" Then
                        whereClause += " @FindWhat @Matches '@Key'"
                    Else
                        whereClause += " @FindWhat @Matches @Key"
                    End If

                Case CInherits.ActionType.DBUpdate
                    ' An update qualifies the key column with its quoted table name, e.g.
                    ' [Orders].[OrderNo] = '@Key' when the enclosing characters are brackets.
                    If reader.Item("PK_Column_Type_VC").ToString.ToUpper = "STRING" Or reader.Item("PK_Column_Type_VC").ToString.ToUpper = "DATETIME" Then
                        whereClause &= beginChar & reader.Item("PK_Table_Name_VC") & endChar & "." & beginChar & reader.Item("PK_Column_Name_VC") & endChar & " = '@Key'"
                    Else
                        whereClause &= beginChar & reader.Item("PK_Table_Name_VC") & endChar & "." & beginChar & reader.Item("PK_Column_Name_VC") & endChar & " = @Key"

                    End If

                ' A script action adds nothing, so whereClause stays "WHERE " and the function
                ' still returns True.
                Case CInherits.ActionType.DBScript
                End Select
                Return True
            End If
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." + vbCrLf + "Please try again or check the event viewer for additional information.")
        End Try
    End Function

    ''' <summary>
    ''' Returns one join fragment for a relationship row. The first row, marked by firstProcessed
    ''' being False, yields "From JOIN To ON From.key = To.key", and later rows yield only " JOIN To
    ''' ON ..". The caller must set firstProcessed after the first call, because this function only
    ''' reads it.
    ''' </summary>
    Private Function BuildJoinFromClause(ByVal useAccessSyntax As Boolean, ByRef relationRow As DataRow, ByRef syntax As CSyntax, ByRef firstProcessed As Boolean, ByVal begChar As String, ByVal endChar As String) As String
        Dim fromClause As String = String.Empty
        Try
            ' Access-form first fragments end with ")" but carry no opening paren.
            ' BuildTestFromClause adds the matching "(" in front.
            If useAccessSyntax Then
                If Not firstProcessed Then
                    If syntax.TextODBC Then
                        ' For text ODBC each table appears as the True-formatted name and then the
                        ' False-formatted name, and only the False form is used in the ON
                        ' condition.
                        fromClause = syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, True) + " " + _
                                    syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) + _
                                    " LEFT JOIN " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, True) + " " _
                                    + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + " ON " _
                                    + syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) & "." + begChar + relationRow("KI_From_Key_VC") + endChar _
                                    & " = " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + "." + begChar + relationRow("KI_To_Key_VC") + endChar & ")"
                    Else
                        fromClause = syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) _
                                + " LEFT JOIN " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + " ON " _
                                + syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) + "." _
                                + begChar & relationRow("KI_From_Key_VC") & endChar _
                                & " = " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + "." _
                                & begChar & relationRow("KI_To_Key_VC") + endChar + ")"
                    End If
                Else
                    ' Later Access-form fragments have no closing paren. The caller appends ")" to
                    ' every one except the last.
                    If syntax.TextODBC Then
                        fromClause = " LEFT JOIN " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, True) + " " _
                                    + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + " ON " _
                                    + syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) + "." _
                                    + begChar + relationRow("KI_From_Key_VC") + endChar + " = " _
                                    + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) & "." + begChar + relationRow("KI_To_Key_VC") + endChar
                    Else
                        fromClause = " LEFT JOIN " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + " ON " _
                            + syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) + "." _
                            + begChar + relationRow("KI_From_Key_VC") + endChar & " = " _
                            + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + "." & begChar + relationRow("KI_To_Key_VC") + endChar
                    End If
                End If
            Else
                ' Non-Access drivers use LEFT OUTER JOIN and need no parentheses.
                If Not firstProcessed Then

                    fromClause = syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) _
                        + " LEFT OUTER JOIN " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + " ON " _
                        + syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) + "." _
                        + begChar + relationRow("KI_From_Key_VC") + endChar _
                        + " = " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + "." _
                        + begChar + relationRow("KI_To_Key_VC") + endChar
                Else
                    fromClause = " LEFT OUTER JOIN " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + " ON " _
                        + syntax.FormatTableName(CStr(relationRow("KI_From_Table_VC")), begChar, endChar, False) + "." _
                        + begChar + relationRow("KI_From_Key_VC") + endChar _
                        + " = " + syntax.FormatTableName(CStr(relationRow("KI_To_Table_VC")), begChar, endChar, False) + "." _
                        + begChar + relationRow("KI_To_Key_VC") + endChar
                End If
            End If

            Return fromClause
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            ' The error is logged here and rethrown unchanged, so the caller's Catch logs it a
            ' second time before wrapping it.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Import uses the profile's own connection DSN and provider type; export always uses SQL
    ''' client syntax. Any other SQLType yields Nothing; an error in the constructor is rethrown.
    ''' </summary>
    Private Function GetSyntaxObject(ByVal sqlType As CProfile.SQLType) As CSyntax
        Dim returnObject As CSyntax = Nothing

        Try
            Select Case sqlType
                Case CProfile.SQLType.IMPORT
                    returnObject = New CSyntax(Connection_DSN_Name, Me.Connection_Provider_Type)
                Case CProfile.SQLType.EXPORT
                    returnObject = New CSyntax(CInherits.ConnectionType.SQLClient)
            End Select
            Return returnObject
        Catch
            Throw
        Finally
            ' Clearing the local does not change the result, because the Return value is already
            ' fixed before Finally runs.
            returnObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any assigned action uses the given connection, reading with NOLOCK. If the
    ''' DataSet comes back with no tables, no Return runs and the result is False.
    ''' </summary>
    Private Function IsConnectionTiedToAProfile(ByVal connectionID As Long) As Boolean
        Dim ds As DataSet = Nothing
        Try
            ds = _localData.GetDataSet("SELECT AA_ID FROM DI_Assigned_Actions_T WITH(NOLOCK) WHERE Connection_ID = " + connectionID.ToString)
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch
            Throw
        Finally
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function

    Private Function IsOldDBIBeingUsed() As Boolean
    End Function

    ''' <summary>
    ''' Returns True when the action maps at least one field to a target table, meaning a row whose
    ''' FM_To_Table_VC is not empty.
    ''' </summary>
    Private Function AreThereColumnsToSelect(Optional ByVal fromMemory As Boolean = False) As Boolean
        Dim rule As DataSet = Nothing
        Try
            If fromMemory Then
                ' The in-memory path filters the cached mapping table with the same condition as
                ' the SQL below and returns directly, so rule is only used on the database path.
                Dim rows() As DataRow = _dataCache.DI_Fields_Mapped_T.Select("FM_To_Table_VC <> '' AND AA_ID = " + Me.Assigned_Action_ID.ToString)
                If rows.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' Only FM_ID is selected because this path just counts matching rows.
                rule = _localData.GetDataSet("SELECT FM_ID FROM DI_Fields_Mapped_T WITH(READPAST) WHERE FM_To_Table_VC <> '' AND AA_ID = " + Me.Assigned_Action_ID.ToString)
            End If

            If rule.Tables.Count > 0 Then
                If rule.Tables(0).Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds Select_Query for the first live assigned action of this profile that has the given
    ''' action ID. It returns True once one is handled, and False when there is no match or only
    ''' deleted rows. Errors are rethrown unchanged and the cached query table is not updated.
    ''' </summary>
    Public Function GenerateSQLStatement(ByVal actionID As Integer) As Boolean
        Try
            Dim row As DataRow
            Dim rows() As DataRow = _dataCache.DI_Assigned_Actions_T.Select("Profile_ID = " + Me.Profile_ID.ToString + " AND Action_ID = " + actionID.ToString)
            Dim x As Integer
            For x = 0 To rows.Length - 1
                row = rows(x)
                'BTS 4073: prevents profile operation errors
                Select_Query = ""
                Insert_Query = ""
                Update_Query = ""
                'end BTS 4073
                If row.RowState <> DataRowState.Deleted Then

                    ' These assignments and LoadConnectionInfo must come first.
                    ' AreThereColumnsToSelect reads Assigned_Action_ID, and GetSyntaxObject reads
                    ' the connection DSN and provider type loaded here.
                    Me.Assigned_Action_ID = CInt(row.Item("AA_ID"))
                    Me.Action_ID = CInt(row.Item("Action_ID"))
                    Me.LoadConnectionInfo(CInt(row.Item("Connection_ID")), "NOLOCK")


                    ' Select actions read from the profile's connection (IMPORT). Insert and
                    ' update actions build their select against SQL client syntax (EXPORT). Any
                    ' other action leaves the cleared queries empty.
                    Select Case row.Item("Action_ID")
                        Case CInherits.ActionType.DBSelect
                            If AreThereColumnsToSelect(True) Then
                                Select Case Me.Event_ID
                                    ' The batch-import events (Date, DateTime, Number) build an
                                    ' unkeyed select with no WHERE clause; every other event is keyed.
                                    Case DatabaseEventInterval.Date, DatabaseEventInterval.DateTime, DatabaseEventInterval.Number
                                        Me.GenerateSQLSelectStatement(False, CProfile.SQLType.IMPORT)
                                    Case Else
                                        Me.GenerateSQLSelectStatement(True, CProfile.SQLType.IMPORT)
                                End Select
                            End If
                        Case CInherits.ActionType.DBInsert
                            If AreThereColumnsToSelect(True) Then
                                Select Case Me.Event_ID
                                    ' Inserts for events 9, 10 and 11 get an unkeyed select with
                                    ' no WHERE clause. All other insert events are keyed.
                                    Case 9, 10, 11
                                        Me.GenerateSQLSelectStatement(False, CProfile.SQLType.EXPORT)
                                    Case Else
                                        Me.GenerateSQLSelectStatement(True, CProfile.SQLType.EXPORT)
                                End Select
                            End If
                        Case CInherits.ActionType.DBUpdate
                            If AreThereColumnsToSelect(True) Then
                                ' Updates are always keyed, so the select is limited to the row
                                ' matching @Key.
                                Me.GenerateSQLSelectStatement(True, CProfile.SQLType.EXPORT)
                            End If
                    End Select
                    Return True
                End If
            Next
            ' Reached when no row matched or every matching row was deleted. Select_Query is then
            ' left empty if any row was visited.
            Return False
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Regenerates the queries for every assigned action of the profile, in the order the cached
    ''' Select returns them. This overload logs errors and wraps them in the generic exception.
    ''' </summary>
    Public Function GenerateSQLStatement() As Boolean
        Try
            Dim row As DataRow
            Dim rows() As DataRow = _dataCache.DI_Assigned_Actions_T.Select("Profile_ID = " + Me.Profile_ID.ToString)
            Dim x As Integer
            For x = 0 To rows.Length - 1
                row = rows(x)
                'BTS 4073: prevents profile operation errors
                Select_Query = ""
                Insert_Query = ""
                Update_Query = ""
                'end BTS 4073
                If row.RowState <> DataRowState.Deleted Then

                    Me.Assigned_Action_ID = CInt(row.Item("AA_ID"))
                    Me.Action_ID = CInt(row.Item("Action_ID"))
                    Me.LoadConnectionInfo(CInt(row.Item("Connection_ID")), "NOLOCK")


                    Select Case row.Item("Action_ID")
                        Case CInherits.ActionType.DBSelect
                            If AreThereColumnsToSelect(True) Then
                                Select Case Me.Event_ID
                                    Case DatabaseEventInterval.Date, DatabaseEventInterval.DateTime, DatabaseEventInterval.Number
                                        Me.GenerateSQLSelectStatement(False, CProfile.SQLType.IMPORT)
                                    Case Else
                                        Me.GenerateSQLSelectStatement(True, CProfile.SQLType.IMPORT)
                                End Select
                            End If
                        Case CInherits.ActionType.DBInsert
                            If AreThereColumnsToSelect(True) Then
                                Select Case Me.Event_ID
                                    Case 9, 10, 11
                                        Me.GenerateSQLSelectStatement(False, CProfile.SQLType.EXPORT)
                                    Case Else
                                        Me.GenerateSQLSelectStatement(True, CProfile.SQLType.EXPORT)
                                End Select
                            End If
                        Case CInherits.ActionType.DBUpdate
                            If AreThereColumnsToSelect(True) Then
                                Me.GenerateSQLSelectStatement(True, CProfile.SQLType.EXPORT)
                            End If
                    End Select
                End If
                ' Runs for every row, deleted ones included. A deleted row reaches it with the
                ' three queries just cleared, and a row without mapped columns reaches it with an
                ' empty Select_Query.
                UpdateCachedQueryTable()
            Next
            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." + vbCrLf + "Please try again or check the event viewer for additional information.")
        End Try
    End Function

    ''' <summary>
    ''' Joins the select, from and where parts into Select_Query. If any builder returns False, it
    ''' stops and Select_Query keeps whatever value it had before, which the callers have just
    ''' cleared.
    ''' </summary>
    Private Function GenerateSQLSelectStatement(ByVal keyed As Boolean, ByVal type As CProfile.SQLType) As Boolean
        Dim fromClause As String = ""
        Dim whereClause As String = ""
        Dim selectClause As String = ""
        Dim statement As String = ""
        Dim syntax As CSyntax = Nothing

        Try
            syntax = GetSyntaxObject(type)

            If Not BuildSQLSelectClause(selectClause, type) Then Return False
            If Not BuildSQLFromClause(fromClause, type) Then Return False
            If keyed Then
                ' When keyed is False, whereClause stays empty, so the statement ends with "FROM
                ' ... " plus a trailing space.
                If Not BuildSQLWhereClause(whereClause, type) Then Return False
            End If

            ' Only a MySQL ODBC import source gets a closing semicolon, and export text never
            ' does.
            If syntax.MySQLODBC And type = SQLType.IMPORT Then
                statement = selectClause + " " + fromClause + " " + whereClause + ";"
            Else
                statement = selectClause + " " + fromClause + " " + whereClause
            End If
            Select_Query = statement
            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." + vbCrLf + "Please try again or check the event viewer for additional information.")
        Finally
            syntax = Nothing
        End Try
    End Function

End Class
