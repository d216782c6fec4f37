' Builds mapped result rows from a source query, completes a keyed select statement, deletes a
' field mapping and checks whether an event profile's mappings lack table-qualified names.
' LoadFinalResultsDataTableValues reads the field mappings and fixed values held in the shared
' _dataCache. It uses Action_ID to decide whether a mapping's To side or From side is matched
' against the source column, with the other side naming the output column. Column names pass
' through CleanG2ColumnName, and literals placed in filter expressions or SQL pass through
' EscapeSingleQuote. FinishSQLSelectStatement expects a query that still holds the @FindWhat,
' @Matches and @Key placeholders. DeleteMappedField runs on the shared _connection and
' _transaction.
Imports EllaNex

Imports log4net

Partial Public Class CProfile
    Inherits QuariTia.CInherits

    Private Enum SQLType
        IMPORT = 1
        EXPORT = 2
    End Enum

#Region " IMPORT Functions "

    ''' <summary>
    ''' Builds one result row per row of resultsTable. Each entry of _colArrayList is paired by
    ''' position with selectRow(count), so the column order of resultsTable must match
    ''' _colArrayList. Returns False if a column script fails. Any other exception also leaves the
    ''' result False, and the error is logged.
    ''' </summary>
    Private Function LoadFinalResultsDataTableValues(ByRef finalResultsTable As DataTable, ByVal resultsTable As DataTable) As Boolean

        ' Stays False unless the whole Try body completes, so any exception caught below makes the
        ' function return False.
        Dim returnValue As Boolean

        Dim arrayRecordAssociation() As DataRow = Nothing
        Dim col As DataColumn
        Dim row As DataRow = Nothing

        Dim count As Integer
        Dim hasColumnScripts As New Boolean
        Dim hasColumnTranslation As New Boolean

        col = Nothing
        hasColumnScripts = False
        hasColumnTranslation = False

        Try
            ' Both flags are read once per call, so every row and column of this call takes the
            ' same branch.
            hasColumnScripts = AreThereColumnScripts()
            hasColumnTranslation = AreThereAnyColumnTranslations()


            'Copy records with multiple rows
            If Not resultsTable Is Nothing Then
                ' Each source row yields exactly one output row, and that row is added only after
                ' its mapped columns and fixed values are all set.
                For Each selectRow As DataRow In resultsTable.Rows
                    row = finalResultsTable.NewRow

                    ' count indexes both _colArrayList and selectRow. Element (0) of an entry is a
                    ' table name and element (1) a field name.
                    For count = 0 To _colArrayList.Count - 1

                        'Get all fields associated with the record
                        If Action_ID = ActionType.DBSelect Then
                            ' For DBSelect the source column is matched on the mapping's To side
                            ' and written under the From field name; otherwise the reverse. For
                            ' example, the entry ("Orders","Qty") with DBSelect finds mappings
                            ' whose FM_To_Table_VC is 'Orders' and FM_To_Field_VC is 'Qty'.
                            ' Escaping keeps a quote in a name from ending the filter literal.
                            arrayRecordAssociation = _dataCache.DI_Fields_Mapped_T.Select("FM_To_Table_VC = '" & EscapeSingleQuote(_colArrayList(count)(0)) & "' AND FM_To_Field_VC = '" & EscapeSingleQuote(_colArrayList(count)(1)) & "'")
                        Else
                            arrayRecordAssociation = _dataCache.DI_Fields_Mapped_T.Select("FM_From_Table_VC = '" & EscapeSingleQuote(_colArrayList(count)(0)) & "' AND FM_From_Field_VC = '" & EscapeSingleQuote(_colArrayList(count)(1)) & "'")
                        End If


                        ' One source column can feed several mapped fields, and each receives the
                        ' same value. If no mapping matches, the source value is not copied.
                        For Each dr As DataRow In arrayRecordAssociation
                            Dim colValue As String = ""

                            If Action_ID = ActionType.DBSelect Then
                                If hasColumnScripts Then
                                    Try


                                        ' With translations on, the script is looked up by the
                                        ' mapping's From field name. Without them, it is looked up
                                        ' by the source field name in _colArrayList.
                                        If hasColumnTranslation Then
                                            row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = ProcessColumnTranslations(CType(dr("FM_From_Field_VC"), String), ExecuteColumnScript(dr("FM_From_Field_VC"), selectRow(count)))
                                        Else
                                            row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = ExecuteColumnScript(_colArrayList(count)(1), selectRow(count))
                                        End If
                                    Catch ex As Exception
                                        ' Returning here leaves the current row unadded, but rows
                                        ' already added to finalResultsTable stay there.
                                        _log.Error("An error occurred while processing column script.", ex)

                                        Return False
                                    End Try
                                Else
                                    If hasColumnTranslation Then
                                        row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = ProcessColumnTranslations(CType(dr("FM_From_Field_VC"), String), selectRow(count))
                                    Else
                                        ' DBNull converts to an empty string through ToString, so
                                        ' a null source value ends up as "" rather than DBNull.
                                        row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = selectRow(count).ToString.Trim
                                    End If
                                End If
                            Else

                                ' Non-select path: the target column is the raw FM_To_Field_VC,
                                ' with no CleanG2ColumnName, so finalResultsTable must have
                                ' columns with exactly those names.
                                If hasColumnScripts Then
                                    Try

                                        If hasColumnTranslation Then
                                            row(dr("FM_To_Field_VC").ToString) = ProcessColumnTranslations(CType(dr("FM_To_Field_VC"), String), ExecuteColumnScript(dr("FM_To_Field_VC"), selectRow(count)))
                                        Else
                                            row(dr("FM_To_Field_VC").ToString) = ExecuteColumnScript(_colArrayList(count)(1), selectRow(count))
                                        End If
                                    Catch ex As Exception
                                        _log.Error("An error occurred while processing column script.", ex)

                                        Return False
                                    End Try
                                Else
                                    If hasColumnTranslation Then
                                        row(dr("FM_To_Field_VC").ToString) = ProcessColumnTranslations(CType(dr("FM_To_Field_VC"), String), selectRow(count))
                                    Else
                                        row(dr("FM_To_Field_VC").ToString) = selectRow(count).ToString.Trim
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' Fixed values are written after the mapped columns, so a fixed value mapped
                    ' to the same column overwrites the value from the source row.
                    If Not _dataCache.DI_Fixed_Value_T Is Nothing Then
                        'copy fixed values to a result row
                        For Each fixedRow As DataRow In _dataCache.DI_Fixed_Value_T.Rows
                            ' FM_ID and Assigned_Action_ID are joined in unquoted, which makes the
                            ' filter a numeric comparison. Only mappings of this assigned action
                            ' apply.
                            For Each dr As DataRow In _dataCache.DI_Fields_Mapped_T.Select("FM_ID = " & fixedRow("FM_ID") & " AND AA_ID = " & Assigned_Action_ID)
                                If Action_ID = ActionType.DBSelect Then
                                    If hasColumnTranslation Then
                                        row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = ProcessColumnTranslations(CType(dr("FM_From_Field_VC"), String), CType(fixedRow("FV_Value_VC"), String))
                                    Else
                                        row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = fixedRow("FV_Value_VC").ToString.Trim
                                    End If
                                Else
                                    If hasColumnTranslation Then
                                        ' The translation is keyed by the From field name while
                                        ' the value is stored under the To field name.
                                        row(dr("FM_To_Field_VC").ToString) = ProcessColumnTranslations(CType(dr("FM_From_Field_VC"), String), CType(fixedRow("FV_Value_VC"), String))
                                    Else
                                        row(dr("FM_To_Field_VC").ToString) = fixedRow("FV_Value_VC").ToString.Trim
                                    End If
                                End If
                            Next
                        Next
                    End If

                    finalResultsTable.Rows.Add(row)
                Next
            Else
                ' With no source rows at all, the fixed values alone form a single output row.
                If Not _dataCache.DI_Fixed_Value_T Is Nothing Then
                    'copy fixed values to a result row
                    For Each fixedRow As DataRow In _dataCache.DI_Fixed_Value_T.Rows
                        For Each dr As DataRow In _dataCache.DI_Fields_Mapped_T.Select("FM_ID = " & fixedRow("FM_ID") & " AND AA_ID = " & Assigned_Action_ID)
                            ' All fixed-value mappings share one row here. With three fixed
                            ' values, one row is added with three columns set.
                            If row Is Nothing Then
                                row = finalResultsTable.NewRow
                            End If

                            If Action_ID = ActionType.DBSelect Then
                                If hasColumnTranslation Then
                                    row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = ProcessColumnTranslations(CType(dr("FM_From_Field_VC"), String), CType(fixedRow("FV_Value_VC"), String))
                                Else
                                    row(CleanG2ColumnName(dr("FM_From_Field_VC").ToString)) = fixedRow("FV_Value_VC").ToString.Trim
                                End If
                            Else
                                If hasColumnTranslation Then
                                    row(dr("FM_To_Field_VC").ToString) = ProcessColumnTranslations(CType(dr("FM_From_Field_VC"), String), CType(fixedRow("FV_Value_VC"), String))
                                Else
                                    row(dr("FM_To_Field_VC").ToString) = fixedRow("FV_Value_VC").ToString.Trim
                                End If
                            End If

                        Next
                    Next

                    ' row is still Nothing when no fixed value matched a mapping of this action,
                    ' and then nothing is added.
                    If row IsNot Nothing Then
                        finalResultsTable.Rows.Add(row)
                    End If
                End If
            End If

            returnValue = True

        Catch ex As Exception
            _log.Error("An error occurred while loading final results table values.", ex)

        Finally

        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' Fills a query's placeholders from the first non-deleted primary key row of this assigned
    ''' action. For example, table dbo.Orders, column OrderID, type INT and searchValue " 42 "
    ''' produce the formatted table name, a dot and OrderID between the syntax's enclosing
    ''' characters, then " = " and 42. A VARCHAR key of O'Neil becomes 'O''Neil'. Returns False when
    ''' no usable key row exists or when a numeric key fails to parse; exceptions are rethrown.
    ''' </summary>
    Private Function FinishSQLSelectStatement(ByVal searchValue As String, ByRef query As String) As Boolean

        Dim oCSyntax As CSyntax = Nothing
        Dim left_enclosing_char As String = ""
        Dim right_enclosing_char As String = ""

        Try

            oCSyntax = New CSyntax(Connection_DSN_Name, Connection_Provider_Type)
            oCSyntax.GetEnclosingCharacters(left_enclosing_char, right_enclosing_char)

            ' For Date, DateTime and Number events the query is returned untouched, with its
            ' placeholders still in place.
            Select Case Event_ID
                Case DatabaseEventInterval.Date, DatabaseEventInterval.DateTime, DatabaseEventInterval.Number
                    Return True
            End Select

            ' If no primary key info is available then assume that no record should
            ' be inserted into the table.
            If _dataCache.DI_Primary_Key_T.Select("AA_ID = " & Assigned_Action_ID).Length = 0 Then
                Return False
            End If

            ' NOTE: There could be multiple records in the array as with
            '       cascading tables we add the top-level parent key in
            '       addition to the immediate parent key.  However, at present
            '       we process the query for just the first record, and base
            '       everything on that one.
            For Each row As DataRow In _dataCache.DI_Primary_Key_T.Select("AA_ID = " & Assigned_Action_ID)
                ' DEV NOTE: Should we use a deep copy here to avoid
                '           altering the live data cache?
                If row.RowState <> DataRowState.Deleted Then

                    ' String.Replace changes every occurrence, so a placeholder used more than
                    ' once is filled everywhere.
                    query = query.Replace("@FindWhat", oCSyntax.FormatTableName(row("PK_Table_Name_VC"), left_enclosing_char, right_enclosing_char, False) & "." & left_enclosing_char & row("PK_Column_Name_VC") & right_enclosing_char)
                    query = query.Replace("@Matches", " = ")

                    Select Case row("PK_Column_Type_VC").ToString.ToUpper()
                        Case "STRING", "VARCHAR", "DATETIME"
                            'Surround in single quotes for character strings,
                            'varchars or DateTime datatypes.
                            query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim()) & "'")
                        Case Else
                            Dim numericKey As Decimal
                            ' Guards the unquoted insertion. The invariant culture with Float
                            ' allows a sign, a decimal point and an exponent, so "1e3" passes
                            ' while "1,000" and "abc" return False. The trimmed original text is
                            ' inserted, not the parsed Decimal.
                            If Not Decimal.TryParse(searchValue.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, numericKey) Then
                                Return False
                            End If
                            query = query.Replace("@Key", searchValue.Trim())
                    End Select

                    Return True
                End If
            Next

            ' Reached only when every key row for this action is marked Deleted.
            Return False
        Catch ex As Exception
            Throw
        Finally
            oCSyntax = Nothing
        End Try
    End Function

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   Delete field map record.
    ''' </summary>
    ''' <permission cref="clsProfile">
    '''   Public access for members of the PELTETIX DTS Designer.
    ''' </permission>
    '''------------------------------------------------------------------------
    Public Sub DeleteMappedField()

        ' The command joins the caller's _transaction, so committing or rolling back is left to
        ' the caller. Fields_Mapped_ID must be set before the call.
        Dim command As SqlClient.SqlCommand = Nothing
        Dim sSQL As String = ""

        Try
            command = New SqlClient.SqlCommand()

            sSQL = "DELETE FROM DI_Fields_Mapped_T WHERE FM_ID = @id"
            command.CommandText = sSQL
            command.Parameters.Add("@id", SqlDbType.Int)
            command.Connection = _connection
            command.Transaction = _transaction

            command.Parameters("@id").Value = Fields_Mapped_ID
            command.ExecuteNonQuery()

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            ' The original exception is only logged. Callers receive a new generic exception
            ' without it as the inner exception.
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If command IsNot Nothing Then
                command.Dispose()
            End If
        End Try

    End Sub

    '''-----------------------------------------------------------------------
    ''' <summary>
    '''   Checks if the profile resembles an Event Profile before EDBI version
    '''   1.1.2.0.
    ''' </summary>
    ''' <permission cref="clsProfile">
    '''   Public access for members of the PELTETIX DTS Designer.
    ''' </permission>
    '''------------------------------------------------------------------------
    Public Function IsPossibleOldEventProfile() As Boolean

        ' Returns True as soon as one insert, update or delete action shows a table name with no
        ' dot, as in "Orders" instead of "dbo.Orders". Only ODBC connections other than Access,
        ' MySQL, Text and Excel, plus Oracle connections, are checked. Errors are logged and give
        ' False.
        Dim dt As DataTable = Nothing
        Dim returnValue As Boolean
        Dim rowsFieldsMapped() As DataRow
        Dim rowsPK() As DataRow
        Dim oCSyntax As CSyntax = Nothing

        Try
            returnValue = False


            For Each row As DataRow In _dataCache.DI_Assigned_Actions_T.Rows
                Select Case row("Action_ID")
                    Case ActionType.DBInsert, ActionType.DBUpdate, ActionType.DBDelete
                        ' One lookup runs per qualifying action, and dt is replaced on each pass.
                        dt = _localData.GetDataTable("SELECT Connection_Provider_Type_IN, Connection_DSN_Name_VC FROM DI_Connections_T WHERE Connection_ID = " & row("Connection_ID"))

                        For Each oConnection As DataRow In dt.Rows

                            Select Case oConnection("Connection_Provider_Type_IN")
                                Case ConnectionType.ODBC
                                    oCSyntax = New CSyntax(CType(oConnection("Connection_DSN_Name_VC"), String), CType(oConnection("Connection_Provider_Type_IN"), ConnectionType))
                                    ' ODBC connections of these four kinds are never flagged,
                                    ' whatever their table names look like.
                                    If Not (oCSyntax.AccessODBC Or oCSyntax.MySQLODBC Or oCSyntax.TextODBC Or oCSyntax.ExcelODBC) Then
                                        If row("Action_ID") = ActionType.DBInsert Then
                                            ' Fields Mapped should already be prepended with table names in 1.1.2.0
                                            rowsFieldsMapped = _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & row("AA_ID"))

                                            For Each fieldRow As DataRow In rowsFieldsMapped
                                                ' IndexOf returns -1 when there is no dot, so any
                                                ' mapping whose target table lacks a schema prefix
                                                ' makes the profile count as old.
                                                If fieldRow("FM_To_Table_VC").ToString.IndexOf(".") < 0 Then
                                                    returnValue = True

                                                    Return returnValue
                                                End If
                                            Next
                                        Else
                                            ' Primary Key should already be prepended with table names in 1.1.2.0
                                            rowsPK = _dataCache.DI_Primary_Key_T.Select("AA_ID = " & row("AA_ID"))

                                            For Each pkRow As DataRow In rowsPK
                                                If pkRow("PK_Table_Name_VC").ToString.IndexOf(".") < 0 Then
                                                    returnValue = True
                                                    Return returnValue
                                                End If
                                            Next
                                        End If
                                    End If

                                Case ConnectionType.Oracle
                                    If row("Action_ID") = ActionType.DBInsert Then
                                        ' Fields Mapped should already be prepended with table names in 1.1.2.0
                                        rowsFieldsMapped = _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & row("AA_ID"))

                                        For Each fieldRow As DataRow In rowsFieldsMapped
                                            If fieldRow("FM_To_Table_VC").ToString.IndexOf(".") < 0 Then
                                                returnValue = True
                                                Return returnValue
                                            End If
                                        Next
                                    Else
                                        rowsPK = _dataCache.DI_Primary_Key_T.Select("AA_ID = " & row("AA_ID"))

                                        For Each pkRow As DataRow In rowsPK
                                            ' For Oracle, deletes are judged by PK_Table_Name_VC
                                            ' and updates by UK_Table_Name_VC. The ODBC branch
                                            ' above checks only PK_Table_Name_VC for both.
                                            If row("Action_ID") = ActionType.DBDelete Then
                                                ' Primary Key should already be prepended with table names in 1.1.2.0
                                                If pkRow("PK_Table_Name_VC").ToString.IndexOf(".") < 0 Then
                                                    returnValue = True
                                                    Return returnValue
                                                End If
                                            Else
                                                If pkRow("UK_Table_Name_VC").ToString.IndexOf(".") < 0 Then
                                                    returnValue = True
                                                    Return returnValue
                                                End If
                                            End If

                                        Next
                                    End If

                            End Select
                        Next
                End Select
            Next

            ' In all other cases
            returnValue = False

        Catch ex As Exception
            _log.Error("An error occurred while checking if Event Profile was possibly created before EDBI Version 1.1.2.0.", ex)

        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

            oCSyntax = Nothing
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Removes spaces (character 32) and parentheses, so "Unit Price (USD)" becomes "UnitPriceUSD".
    ''' Tabs and other whitespace stay. On Nothing the Replace call throws, and the catch returns
    ''' the input unchanged.
    ''' </summary>
    Public Function CleanG2ColumnName(ByVal inColName As String) As String
        Dim outColName As String = String.Empty

        Try
            outColName = inColName
            outColName = outColName.Replace(Convert.ToChar(32), String.Empty)
            outColName = outColName.Replace("(", String.Empty)
            outColName = outColName.Replace(")", String.Empty)

            Return outColName

        Catch ex As Exception
            Return inColName
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL or DataTable filter
    ''' literal, so "O'Brien" becomes "O''Brien". A Nothing input makes Contains throw, and that
    ''' error is logged before Nothing is returned.
    ''' </summary>
    Private Function EscapeSingleQuote(ByVal inString As String) As String

        Try
            'escape single quote
            If inString.Contains("'") Then

                inString = inString.Replace("'", "''")
            End If

            Return inString
        Catch ex As Exception
            _log.Error("CProfile.EscapeSingleQuote", ex)
            Return inString
        End Try
    End Function

#End Region

End Class
