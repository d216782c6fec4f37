Imports log4net

Imports QuariTia.ActionStructures
Imports QuariTia.CInherits
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Text

Partial Public Class CProfile
    Inherits QuariTia.CInherits

#Region " Private member variables "

    ' Members for GLoc SQL Server access

    ' Members for cached data access and exception handling error logging
#End Region

#Region " Methods "

#Region " Batch Insert Option "
#Region " Assigned Actions Methods "
    ''' <summary>
    ''' Method used to insert a Batch Import Option build from the
    ''' Profile when the Assigned Action instance is first created.
    ''' </summary>
    ''' <returns>If successful, returns true, otherwise returns false.</returns>
    ''' <remarks></remarks>
    Public Function InsertBatchImportOption() As Boolean

        Dim sqlStatement As String = ""
        Dim cmd As SqlClient.SqlCommand = Nothing

        Try
            ' create a new Sql Command object
            cmd = New SqlClient.SqlCommand

            ' setup the insert command
            sqlStatement = "INSERT INTO DI_Batch_Import_Option_T (AA_ID,BI_Option_IN)" & _
                            "VALUES(@id,@diOption)"
            cmd.CommandText = sqlStatement

            ' add command parameters to the command
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Parameters.Add("@diOption", SqlDbType.Int)

            ' load the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID
            cmd.Parameters("@diOption").Value = Batch_Import_Option
            ' SqlClient refuses to execute a command on a connection with a pending local
            ' transaction unless the command's Transaction is set to it. Both properties must stay
            ' paired.
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            ' execute the statement
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            ' The function returns True or throws, and never returns False. The original exception
            ' is only logged, and callers receive this generic message instead.
            _error.LogError(ex, System.Diagnostics.EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf _
                & "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Method used to delete a Batch Import Options for a Assigned Action
    ''' instance. This typically happens when a Assigned Actions instance
    ''' type changes.
    ''' </summary>
    ''' <returns>If successful, returns true, otherwise returns false.</returns>
    ''' <remarks></remarks>
    Public Function DeleteBatchImportOption() As Boolean

        Dim sqlStatement As String = ""
        Dim cmd As SqlClient.SqlCommand = Nothing

        Try
            ' create a new Sql Command object
            cmd = New SqlClient.SqlCommand

            ' setup the delete command
            sqlStatement = "DELETE FROM DI_Batch_Import_Option_T " & _
                            "WHERE AA_ID = @id"
            cmd.CommandText = sqlStatement

            ' add command parameters to the command
            cmd.Parameters.Add("@id", SqlDbType.Int)
            ' This must be the same connection and transaction pair as the insert so both run in
            ' one unit of work.
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            ' load the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID

            ' execute the statement
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            _error.LogError(ex, System.Diagnostics.EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf _
                & "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Method used to update the local DI_Batch_Import_Options_T datatable.
    ''' </summary>
    ''' <returns>If successful, returns true, otherwise returns false.</returns>
    ''' <remarks></remarks>
    Public Function UpdateCachedBatchImportOptionTable() As Boolean

        Dim dataRow As DataRow
        Dim newDataRow As DataRow

        Try
            ' check if the data exists in the cache
            If _dataCache.DI_Batch_Import_Options_T.Select("AA_ID = " & Assigned_Action_ID).Length > 0 Then

                ' load the value in the cache data table
                For Each dataRow In _dataCache.DI_Batch_Import_Options_T.Select("AA_ID = " & Assigned_Action_ID)
                    ' Only the first non-deleted match is updated. Any further rows with the same
                    ' AA_ID are left as they are.
                    If dataRow.RowState <> DataRowState.Deleted Then
                        With dataRow
                            .Item("AA_ID") = Assigned_Action_ID
                            .Item("BI_Option_IN") = Batch_Import_Option
                        End With
                        Exit For
                    End If
                Next
            Else
                ' add a data row to the cached Data Table
                newDataRow = _dataCache.DI_Batch_Import_Options_T.NewRow

                With newDataRow
                    .Item("AA_ID") = Assigned_Action_ID
                    .Item("BI_Option_IN") = Batch_Import_Option
                End With
                ' This changes only the cached table; no database write happens here.
                _dataCache.DI_Batch_Import_Options_T.Rows.Add(newDataRow)
            End If

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Method for loading data from the local DI_Batch_Import_Options_T datatable.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadBatchImportOption()

        Dim loadRows() As DataRow
        Dim loadRow As DataRow

        Try
            ' load the assigned action cached Batch Import Option value
            loadRows = _dataCache.DI_Batch_Import_Options_T.Select("AA_ID = " & Assigned_Action_ID)

            ' Only the first matched row is examined, because the sub returns inside the loop
            ' whether or not that row was deleted. A deleted first row leaves the previous option
            ' value in place. Zero is set only when no row matches.
            For Each loadRow In loadRows
                If loadRow.RowState <> DataRowState.Deleted Then
                    Batch_Import_Option = CInt(loadRow("BI_Option_IN"))
                End If
                Exit Sub
            Next
            Batch_Import_Option = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region " Original Action and Derived Action Methods "
    ''' <summary>
    ''' Method for clearing Assigned Action Batch Import Option values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearAssignedActionBatchImportOption()

        Try
            ' clear the Assigned Action cached Batch Import Option values
            Batch_Import_Option = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
#End Region

#Region " DataTransfer backtester Methods "
    Public Function ExecuteSelectStatementOnServer(ByVal sqlSelectStatement As String, _
                                                        ByRef resultsTable As DataTable) As Boolean

        Dim sqlServerData As CServerData = Nothing

        Try
            sqlServerData = New CServerData(False, "")

            With sqlServerData
                ' load the connection Information
                .Connection_Provider_Type = Me.Connection_Provider_Type
                ' Only the settings for the chosen provider are copied. A provider type outside
                ' these cases copies no connection settings.
                Select Case .Connection_Provider_Type
                    Case CInherits.ConnectionType.Odbc
                        .Connection_DSN_Name = Me.Connection_DSN_Name
                        .Connection_DSN_User = Me.Connection_DSN_User
                        .Connection_DSN_Password = Me.Connection_DSN_Password
                    Case CInherits.ConnectionType.OleDB, CInherits.ConnectionType.SQLClient
                        .Connection_SQL_Catalog = Me.Connection_SQL_Catalog
                        .Connection_SQL_Data_Source = Me.Connection_SQL_Data_Source
                        .Connection_SQL_User = Me.Connection_SQL_User
                        .Connection_SQL_Password = Me.Connection_SQL_Password
                        .Connection_SQL_Integrated_Security = Me.Connection_SQL_Integrated_Security
                End Select

                ' execute the selection and return a data table
                resultsTable = .GetDataTable(sqlSelectStatement)
            End With
            Return True
        Catch ex As Exception
            Throw
        Finally
            If Not sqlServerData Is Nothing Then
                sqlServerData = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' The two branches read from different places. DBSelect queries the remote server built from
    ''' this profile's connection settings, while DBInsert and DBUpdate query _localData. Any other
    ''' Action_ID returns True and leaves outputTable as it was.
    ''' </summary>
    Public Function GetResultSetforActionScriptTest(ByVal keyValue As String, _
                                        ByRef outputTable As DataTable) As Boolean

        Dim addCriteria As Integer = Nothing
        Dim selectQueryString As String = ""

        Dim settingName As String = ""
        Dim incrementalValue As String = Nothing
        Dim sqlSelectStatement As String = ""

        Dim sourceTable As DataTable = Nothing
        Dim outTable As DataTable = Nothing
        Dim resultsTable As DataTable = Nothing

        Try
            Select Action_ID
                Case CInherits.ActionType.DBSelect
                    ' generate the SELECT query
                    If Not GenerateSQLStatement(Action_ID) Then
                        Return False
                    End If

                    ' make sure that there is a SELECT statement
                    selectQueryString = Select_Query
                    ' When Select_Query is empty, no query runs and sourceTable stays Nothing.
                    If selectQueryString <> "" Then
                        ' add clauses to the dynamic SQL statement
                        If Not FinishSQLSelectStatement(keyValue, selectQueryString) Then Return False
                        ' execute the selection and return a data table
                        If Not ExecuteSelectStatementOnServer(selectQueryString, sourceTable) Then
                            Return False
                        End If
                    End If
                    resultsTable = CreateFinalResultsTable()

                    ' read the SELECT results into the local data table and
                    ' process column scripts and translations for select queries
                    '   Column scripts and translations should always be processed 
                    '   first thing immediately after a successful SELECT action
                    '   and before any other processing, like USE statements and
                    '   Incremental operations
                    If Not LoadFinalResultsDataTableValues(resultsTable, sourceTable) Then
                        Return False
                    End If

                    ' create the output table (used for the Use of the Query)
                    outputTable = resultsTable
                Case CInherits.ActionType.DBInsert, CInherits.ActionType.DBUpdate
                    ' generate the query for the action
                    If Not GenerateSQLStatement(Action_ID) Then
                        Return False
                    End If

                    ' make sure that there is a SELECT statement
                    selectQueryString = Select_Query
                    If selectQueryString <> "" Then
                        ' add clauses to the dynamic SQL statement
                        If Not FinishSQLSelectStatement(keyValue, selectQueryString) Then Return False
                        ' execute the selection and return a data table
                        sourceTable = _localData.GetDataTable(selectQueryString)
                    End If
                    ' For insert and update, an empty or missing source result ends the test with
                    ' False. The DBSelect branch goes on even when the source returned no rows.
                    If sourceTable Is Nothing OrElse sourceTable.Rows.Count <= 0 Then
                        Return False
                    End If

                    resultsTable = CreateFinalResultsTable()

                    ' read the SELECT results into the local data table and
                    ' process column scripts and translations for select queries
                    '   Column scripts and translations should always be processed 
                    '   first thing immediately after a successful SELECT action
                    '   and before any other processing, like USE statements and
                    '   Incremental operations
                    If Not LoadFinalResultsDataTableValues(resultsTable, sourceTable) Then
                        Return False
                    End If

                    ' create the output table (used for the Use of the Query)
                    outputTable = resultsTable
            End Select

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region " Final Results and Output Table Methods "
    Private Function ProcessColumnScriptsAndTranslations(ByRef resultsTable As DataTable) As Boolean

        Dim hasColumnScripts As Boolean = False
        Dim hasColumnTranslations As Boolean = False
        Dim row As DataRow
        Dim column As DataColumn

        Try
            ' check whether there are any Column Scripts or Column Translations
            '   for this Assigned Action instance
            hasColumnScripts = AreThereColumnScripts()
            hasColumnTranslations = AreThereAnyColumnTranslations()

            ' These flags are computed once per assigned action, not per column. The per-column
            ' lookup happens inside ExecuteColumnScript and ProcessColumnTranslations, so every
            ' cell is visited whenever either flag is set.
            If hasColumnScripts Or hasColumnTranslations Then
                ' enumerate through each row and column executing any scripts
                '   or translations
                For Each row In resultsTable.Rows
                    For Each column In resultsTable.Columns
                        If hasColumnScripts Then
                            ' execute the column script for each column where 
                            '   there is a column script
                            row(column) = ExecuteColumnScript(column.ColumnName, row(column))
                        End If

                        If hasColumnTranslations Then
                            ' check for column translations on each column
                            Try
                                ' The String parameter makes VB convert the cell value. A DBNull
                                ' cell throws InvalidCastException during that conversion, and the
                                ' empty Catch below swallows it, so the cell keeps its value. A
                                ' failed translation never stops the loop, but a failed column
                                ' script does, because its exceptions are not caught here.
                                row(column) = ProcessColumnTranslations(column.ColumnName, row(column))
                            Catch ex As Exception
                                ' do nothing, no translation should be attempted
                            End Try
                        End If
                    Next
                Next
            End If
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reaching the end without a match returns False, the Boolean default. The same holds for
    ''' AreThereColumnScripts.
    ''' </summary>
    Private Function AreThereAnyColumnTranslations() As Boolean

        Dim fieldsMappedRow As DataRow

        Try
            ' check to see if there are any column translation rows for the
            '   current assigned action instance
            For Each fieldsMappedRow In _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " _
                    & Assigned_Action_ID)
                If _dataCache.DI_Column_Translations_T.Select("FM_ID = " _
                             & fieldsMappedRow("FM_ID")).Length > 0 Then
                    ' if any are found, exit the loop and continue processing
                    '   the assignedActions
                    Return True

                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function AreThereColumnScripts() As Boolean

        Dim fieldsMappedRow As DataRow

        Try
            ' enumerate through the rows of Fields_Mapped_T to check if there
            '   are any column scripts for the current assigned action instance
            For Each fieldsMappedRow In _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " _
                    & Assigned_Action_ID)
                If _dataCache.DI_Column_Scripts_T.Select("FM_ID = " _
                             & fieldsMappedRow("FM_ID")).Length > 0 Then
                    ' if any are found, exit the loop and continue processing
                    '   the assignedActions
                    Return True

                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function ExecuteColumnScript(ByVal columnName As String, _
                                ByVal inColumnValue As Object) As Object

        Dim scriptsRows() As DataRow = Nothing
        Dim columnScriptValue As Object = Nothing

        Try
            ' if the column value is scripted, return the resulting Column Script
            '   value, otherwise return the inColumnValue
            If IsColumnScripted(columnName, scriptsRows) Then
                ' Every scripted cell rebuilds and compiles its script source here. The work
                ' therefore grows with rows times scripted columns, e.g. 1,000 rows with 3
                ' scripted columns means 3,000 compilations.
                columnScriptValue = GetColumnScriptValue(scriptsRows, inColumnValue)
                Return columnScriptValue
            Else
                Return inColumnValue
            End If
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    Private Function GetColumnScriptValue(ByVal rows() As DataRow, _
                               ByVal inColumnValue As Object) As Object

        Dim column As Interfaces.CInterfaces.IColumn = Nothing
        Dim scriptText As String = Nothing

        Try
            ' retrieve the column formatted script source from the data cache
            scriptText = GetColumnScript(rows)

            ' if a null string is returned or If no script is found,
            '   return the inColumnValue
            If scriptText = "" Then
                Return inColumnValue
            End If

            ' compile and instantiate the scripted object
            If GetColumnScriptObject(scriptText, column) Then
                ' execute the scripted object returning the column value
                Return column.ReturnColumnValue(inColumnValue)
            Else
                Return inColumnValue
            End If
        Catch ex As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Each non-deleted row produces one complete class, made of imports, class header, implements
    ''' clause, method header, main body, method end, supporting methods and End Class. The pieces
    ''' must stay in this order because VB requires Imports statements before the class declaration.
    ''' </summary>
    Private Function GetColumnScript(ByVal rows() As DataRow) As String

        Dim columnScriptingObject As CScripting = Nothing
        Dim resultingScript As StringBuilder = Nothing
        Dim dr As DataRow

        Try
            ' load an instance of the scripting class
            columnScriptingObject = New CScripting
            columnScriptingObject.LoadScriptData(CScripting.ScriptType.ColumnScript)

            ' create a string builder to aid in creating the column script
            resultingScript = New StringBuilder
            ' enumerate the data rows once adding the elements in the proper 
            '    order to create the column script
            For Each dr In rows
                ' now append the remaining code
                If dr.RowState <> DataRowState.Deleted Then
                    resultingScript.AppendLine(dr("CS_Imports_TX").ToString)
                    resultingScript.AppendLine(columnScriptingObject.ScriptClassName)
                    resultingScript.AppendLine(columnScriptingObject.ScriptClassImplements)
                    resultingScript.AppendLine(columnScriptingObject.ScriptClassPublicMethod)
                    resultingScript.AppendLine(dr("CS_Main_Method_TX").ToString)
                    resultingScript.AppendLine(columnScriptingObject.ScriptClassEndMethod)
                    resultingScript.AppendLine(dr("CS_Supporting_Methods_TX").ToString)
                    resultingScript.AppendLine("End Class")
                End If
            Next
            Return resultingScript.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returning False means compilation did not produce an object. The compiler results are not
    ''' passed back to the caller.
    ''' </summary>
    Private Function GetColumnScriptObject(ByVal scriptSource As String, _
                             ByRef scriptObject As Interfaces.CInterfaces.IColumn) As Boolean

        Dim script As New CScripting
        Dim compilerResults As System.CodeDom.Compiler.CompilerResults = Nothing

        Try
            ' compile the column script source
            If script.CompileScript(CScripting.ScriptType.ColumnScript, _
                                        scriptSource, compilerResults, scriptObject) Then
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    Private Function ProcessColumnTranslations(ByVal columnName As String, ByVal inColumnValue As String) As String

        Dim translationRows() As DataRow = Nothing

        Try
            ' if the column value is to be translated, return the resulting 
            '   template value, otherwise return the inColumnValue
            If IsColumnTranslated(columnName, translationRows) Then
                Return GetColumnTranslationValue(translationRows, inColumnValue)
            Else
                Return inColumnValue
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The lookup key depends on the direction. DBSelect matches FM_To_Field_VC, while DBInsert and
    ''' DBUpdate match FM_From_Field_VC. Any other action type returns zero, and so does any
    ''' exception. Zero is the "not mapped" value tested by IsColumnScripted and IsColumnTranslated,
    ''' so FM_ID values must be positive.
    ''' </summary>
    Private Function GetFieldsMappedID(ByVal columnName As String) As Integer

        Try
            ' return the FM_ID for the column, if not found, return zero
            Select Case Action_ID
                Case ActionType.DBSelect
                    ' The column name is quoted inside the filter expression. A name containing an
                    ' apostrophe makes the filter invalid, and the exception is swallowed, so that
                    ' column is treated as unmapped.
                    For Each dr As DataRow In _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & Assigned_Action_ID _
                                    & " AND FM_To_Field_VC = '" _
                                    & columnName & "'")
                        If dr.RowState <> DataRowState.Deleted Then
                            Return CInt(dr("FM_ID"))
                        End If
                    Next
                Case ActionType.DBInsert, ActionType.DBUpdate
                    For Each dr As DataRow In _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & Assigned_Action_ID _
                                & " AND FM_From_Field_VC = '" _
                                & columnName & "'")
                        If dr.RowState <> DataRowState.Deleted Then
                            Return CInt(dr("FM_ID"))
                        End If
                    Next
            End Select

            Return 0
        Catch ex As Exception
            ' do nothing just return zero
        End Try
    End Function

    Private Function IsColumnScripted(ByVal columnName As String, ByRef rows() As DataRow) As Boolean

        Dim FM_ID As Integer = 0

        Try
            ' set the fieldMappedID
            FM_ID = GetFieldsMappedID(columnName)

            ' check if there is a FM_ID using the columnScripts member variable
            '   and return the locally declared variable by reference
            If FM_ID > 0 Then
                rows = _dataCache.DI_Column_Scripts_T.Select("FM_ID = " & FM_ID)
                For Each dr As DataRow In rows
                    If dr.RowState <> DataRowState.Deleted Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function IsColumnTranslated(ByVal columnName As String, ByRef rows() As DataRow) As Boolean

        Dim FM_ID As Integer = 0

        Try
            ' set the FM_ID
            FM_ID = GetFieldsMappedID(columnName)

            ' check if there is a FM_ID using the columnTranslations member variable
            '   and return the locally declared variable by reference
            If FM_ID > 0 Then
                rows = _dataCache.DI_Column_Translations_T.Select("FM_ID = " & FM_ID)
                For Each dr As DataRow In rows
                    If dr.RowState <> DataRowState.Deleted Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Direction decides which side is matched and which is returned. DBSelect maps a server value
    ''' to the MCM value, and DBInsert maps an MCM value to the server value. DBUpdate has no case,
    ''' so its values always pass through unchanged. The first non-deleted matching row wins.
    ''' </summary>
    Private Function GetColumnTranslationValue(ByVal rows() As DataRow, _
                ByVal inColumnValue As String) As String

        Try
            ' get the column translation value
            For Each dr As DataRow In rows
                If dr.RowState <> DataRowState.Deleted Then
                    Select Case Action_ID
                        Case ActionType.DBSelect
                            ' source is BT
                            ' destination is MF
                            If dr("CT_Server_Value_VC") = inColumnValue Then
                                Return CType(dr("CT_MCM_Value_VC"), String)
                            End If
                        Case ActionType.DBInsert
                            ' source is MF
                            ' destination is BT
                            If dr("CT_MCM_Value_VC") = inColumnValue Then
                                Return CType(dr("CT_Server_Value_VC"), String)
                            End If
                    End Select
                End If
            Next
            ' if there is no column translation value, simply return the column value
            '   which is valid
            Return inColumnValue
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This builds the columns only, with no rows, one per non-deleted mapping of this assigned
    ''' action. DBSelect names them by the cleaned FM_From_Field_VC and the other actions by
    ''' FM_To_Field_VC. Two mappings that give the same name make Columns.Add throw
    ''' DuplicateNameException.
    ''' </summary>
    Private Function CreateFinalResultsTable() As DataTable

        Dim resultsTable As DataTable = Nothing

        Try
            ' create an in-memory Final Results Table
            resultsTable = New DataTable

            ' add the columns
            For Each connectionFromRow As DataRow In _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & Assigned_Action_ID)
                If connectionFromRow.RowState <> DataRowState.Deleted Then
                    With resultsTable
                        If Action_ID = ActionType.DBSelect Then
                            .Columns.Add(CleanG2ColumnName(connectionFromRow("FM_From_Field_VC").ToString))
                        Else
                            .Columns.Add(connectionFromRow("FM_To_Field_VC").ToString)
                        End If
                    End With
                End If
            Next
            Return resultsTable
        Catch ex As Exception
            Throw

        Finally
            If Not resultsTable Is Nothing Then
                resultsTable.Dispose()
                resultsTable = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' xmlOutputTable must already contain columns named by CleanG2ColumnName(FM_From_Field_VC), or
    ''' the row indexer throws. Any exception makes this return False. Rows added before the failure
    ''' stay in xmlOutputTable.
    ''' </summary>
    Private Function LoadXMLOutputDataTableValues(ByRef xmlOutputTable As DataTable, ByVal resultsTable As DataTable) As Boolean

        Dim fieldMappedRows() As DataRow = Nothing ' FieldMappedData rows defined for the Assigned Action
        Dim column As DataColumn
        Dim xmlOutputTableRow As DataRow = Nothing
        Dim fieldMappedRow As DataRow
        Dim fixedValueRow As DataRow
        Dim fixedValueFieldMappedRow As DataRow

        Dim hasColumnTranslation As Boolean = False
        Dim outputTable As DataTable = Nothing

        Try
            ' check whether there are any column translations for the Assigned Action
            '   instance
            hasColumnTranslation = AreThereAnyColumnTranslations()

            ' enumerate through each row of the Final Results Table 
            For Each row As DataRow In resultsTable.Rows
                xmlOutputTableRow = xmlOutputTable.NewRow
                ' load the Final Results Table's values
                '   for each column in the Final Results Table
                For Each column In resultsTable.Columns
                    ' find the output table column for the current result set table column
                    '   by searching on the FM_To_Field_VC column
                    fieldMappedRows = _dataCache.DI_Fields_Mapped_T.Select("FM_To_Field_VC = '" _
                        & column.ColumnName & "'")
                    For Each fieldMappedRow In fieldMappedRows
                        If row.RowState <> DataRowState.Deleted Then
                            ' ToString turns DBNull into an empty string, so null source values
                            ' arrive in the output as "". Only the first mapping found for a
                            ' column name is used.
                            xmlOutputTableRow(CleanG2ColumnName(fieldMappedRow("FM_From_Field_VC").ToString)) = row(column.ColumnName).ToString
                            Exit For
                        End If
                    Next
                Next

                ' Fixed values are written after the mapped values for every output row. A fixed
                ' value whose FM_From_Field_VC cleans to the same name as a mapped column
                ' therefore overwrites the mapped value.
                For Each fixedValueRow In _dataCache.DI_Fixed_Value_T.Rows
                    If fixedValueRow.RowState <> DataRowState.Deleted Then
                        ' find the fixed value output table column based on the 
                        '   fixed value FM_ID
                        fieldMappedRows = _dataCache.DI_Fields_Mapped_T.Select("FM_ID = " _
                            & fixedValueRow("FM_ID") & " AND AA_ID = " & Assigned_Action_ID)
                        For Each fixedValueFieldMappedRow In fieldMappedRows
                            If row.RowState <> DataRowState.Deleted Then
                                ' if there are column translations, do the fixed value translation
                                If hasColumnTranslation Then

                                    ' The translated value goes into the output row only, so the
                                    ' cached DI_Fixed_Value_T row keeps the value as stored.
                                    xmlOutputTableRow(CleanG2ColumnName(fixedValueFieldMappedRow _
                                        ("FM_From_Field_VC").ToString)) = ProcessColumnTranslations _
                                        (CStr(fixedValueFieldMappedRow("FM_From_Field_VC")), _
                                        CStr(fixedValueRow("FV_Value_VC")))
                                Else
                                    ' load the fixed value output table column
                                    xmlOutputTableRow(CleanG2ColumnName(fixedValueFieldMappedRow _
                                        ("FM_From_Field_VC").ToString)) _
                                        = fixedValueRow("FV_Value_VC").ToString
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Next
                ' The row is added only after both the mapped and the fixed values are set, giving
                ' exactly one output row per results row.
                xmlOutputTable.Rows.Add(xmlOutputTableRow)
            Next
            Return True
        Catch ex As Exception
            ' This error is handled by the calling method, just return false
        Finally

        End Try
    End Function
#End Region
#End Region

#End Region

End Class
