' Generates the SELECT, FROM and WHERE clauses used to look up existing or duplicate records for
' the current assigned action, and keeps the cached profile tables in `_dataCache` in step with
' the profile's property values. The clause builders read mapping, relationship and primary-key
' rows filtered by `Assigned_Action_ID` from the cache. They take identifier quoting from a
' `CSyntax` object chosen by SQL type, and BuildSQLSelectClause records each selected table and
' column in `_colArrayList` as it goes. The cache methods copy the current property values into
' new or existing cached rows, keyed by `Assigned_Action_ID` or `Fields_Mapped_ID`, so those
' properties must be set before a call. UpdateEventProfile then writes the whole cache to the
' database through `_connection` and `_transaction`.
Option Explicit On

Imports System.Data.SqlClient


Partial Public Class CProfile
    Inherits CInherits
#Region " Class Level Variable Declarations "

#End Region

#Region " Public Properties "



#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Builds the clause from the mapped rows of the current assigned action: source table and
    ''' field for EXPORT, destination table and field for IMPORT. It returns False when no column
    ''' was appended and True otherwise. Any exception is logged and replaced by a generic exception
    ''' with no inner exception. Example for EXPORT with brackets as enclosing characters: rows
    ''' (Orders, Id) and (Orders, Id) give "SELECT [Orders].[Id]", because the second row fails the
    ''' IndexOf test.
    ''' </summary>
    Private Function BuildSQLSelectClause(ByRef selectClause As String, ByVal sqlType As SQLType) As Boolean

        ' This method will modify the passed selectClause string to contain the select
        ' portion of the sql syntax required to qurey the destination table for existing or
        ' duplicate records.
        ' -----------------------------------------------------------------------------------

        Dim leftQualifyColumn As String = ""
        Dim rightQualifyColumn As String = ""
        Dim syntax As CSyntax
        Dim destSQLName As String = String.Empty

        Try
            ' Resets the column list at the start of each build so that columns from an earlier
            ' call do not carry over into GenerateDatasetRecord.
            _colArrayList = New ArrayList

            ' Add the select command portion of the clause.
            selectClause = "SELECT "

            ' Create Syntax object with the given type 
            syntax = GetSyntaxObject(sqlType)

            ' Get the syntax enclosing characters
            syntax.GetEnclosingCharacters(leftQualifyColumn, rightQualifyColumn)

            ' Loop through each column which has been mapped from the given file name
            ' and add it to the select string.
            For Each fields_MappedRow As DataRow In _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & Assigned_Action_ID)

                ' Reading the current values of a Deleted row throws in ADO.NET, so rows pending
                ' deletion are skipped before any column is read.
                If fields_MappedRow.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                Select Case sqlType
                    Case SQLType.EXPORT
                        ' For EXPORT, a mapping with an empty source table adds nothing to the
                        ' select list or to `_colArrayList`.
                        If fields_MappedRow("FM_From_Table_VC") = "" Then
                            Continue For
                        End If

                        ' The substring test against the clause text built so far keeps each
                        ' qualified column once. HoldSQLSelectColumns below still runs for a
                        ' repeated row, so `_colArrayList` gets one entry per mapped row rather
                        ' than one per distinct column.
                        If selectClause.IndexOf(leftQualifyColumn & fields_MappedRow("FM_From_Table_VC") & rightQualifyColumn & "." & leftQualifyColumn & fields_MappedRow("FM_From_Field_VC") & rightQualifyColumn) = -1 Then
                            ' Every column is followed by a comma; the trailing comma is stripped
                            ' once after the loop.
                            selectClause = selectClause & leftQualifyColumn & fields_MappedRow("FM_From_Table_VC") & rightQualifyColumn & "." & leftQualifyColumn & fields_MappedRow("FM_From_Field_VC") & rightQualifyColumn & ","
                        End If
                        ' add to the _colArrayList that holds the columns used in the sql query 
                        ' This will be used in the GenerateDatasetRecord method.
                        HoldSQLSelectColumns(fields_MappedRow("FM_From_Table_VC"), fields_MappedRow("FM_From_Field_VC"))
                    ' For IMPORT, rows with an empty destination table are ignored. The
                    ' destination table goes through syntax.FormatTableName (last argument False),
                    ' and that same formatted name is used both in the duplicate test and in the
                    ' appended text.
                    Case SQLType.IMPORT
                        If fields_MappedRow("FM_To_Table_VC") <> "" Then

                            destSQLName = syntax.FormatTableName(fields_MappedRow("FM_To_Table_VC"), leftQualifyColumn, rightQualifyColumn, False)

                            If selectClause.IndexOf(destSQLName & "." & leftQualifyColumn & fields_MappedRow("FM_To_Field_VC") & rightQualifyColumn) = -1 Then
                                selectClause = selectClause & destSQLName & "." & leftQualifyColumn & fields_MappedRow("FM_To_Field_VC") & rightQualifyColumn & ","
                            End If
                            ' add to the _colArrayList that holds the columns used in the sql query 
                            ' This will be used in the GenerateDatasetRecord method.
                            HoldSQLSelectColumns(fields_MappedRow("FM_To_Table_VC"), fields_MappedRow("FM_To_Field_VC"))
                        End If
                End Select

            Next

            ' Remove last comma
            selectClause = selectClause.Remove(selectClause.Length - 1, 1)

            ' check if select clause has actual columns, if not return false
            If selectClause.Trim = "SELECT" Then
                ' When no column was appended, the comma removal strips the space from "SELECT "
                ' and leaves "SELECT", which this test catches.
                Return False
            End If

            Return True
        Catch ex As Exception
            ' The original exception is only logged; the caller receives the generic message.
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New System.Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        End Try

    End Function

    ''' <summary>
    ''' Appends a two-element string array {tableName, columnName} to `_colArrayList`, creating the
    ''' list if it is Nothing. Entries keep the order of the mapped rows, which matches the order of
    ''' columns in the select list except where duplicates were skipped there. Errors are logged and
    ''' rethrown unchanged.
    ''' </summary>
    Private Sub HoldSQLSelectColumns(ByVal tableName As String, ByVal columnName As String)

        ' This function will set object scoped dynamic array with array values  
        ' Will only be called internally from BuildSQLSelectClause fucntion
        ' -----------------------------------------------------------------------------------

        Try

            If _colArrayList Is Nothing Then
                _colArrayList = New ArrayList
            End If
            _colArrayList.Add(New String() {tableName, columnName})
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Produces the FROM clause. If any relationship rows exist for the assigned action, it chains
    ''' them through BuildJoinFromClause. Otherwise it names the table of the first usable mapped
    ''' row on the side given by type. It returns True whenever no exception occurs, even if nothing
    ''' was appended after "FROM ".
    ''' </summary>
    Private Function BuildSQLFromClause(ByRef fromClause As String, ByVal type As SQLType) As Boolean

        ' This method will modify the passed fromClause string to contain the from 
        ' portion of the sql syntax required to query the given table for existing 
        ' or duplicate records.
        ' -----------------------------------------------------------------------------------

        Dim leftQualifyColumn As String = ""
        Dim rightQualifyColumn As String = ""
        Dim accessFromClause As Boolean = False
        Dim whereClauseEstablished As Boolean = False
        Dim syntax As CSyntax = Nothing

        Try

            ' The same syntax object and enclosing characters are passed to every
            ' BuildJoinFromClause call, so all joins share one quoting style.
            syntax = GetSyntaxObject(type)
            syntax.GetEnclosingCharacters(leftQualifyColumn, rightQualifyColumn)

            fromClause = "FROM "

            If _dataCache.DI_Relationships_T.Select("AA_ID = " & Assigned_Action_ID).Length > 0 Then

                ' db manager has a key relationship established for this assigned action
                ' build from clause for joined relationships

                If syntax.AccessODBC Or syntax.ExcelODBC Or syntax.TextODBC Then
                    accessFromClause = True
                End If

                If accessFromClause Then
                    '----------------
                    ' Access Database
                    '----------------

                    Dim loopCounter As Integer = 1
                    ' `leftBrackets` collects opening parentheses in front of the whole join text,
                    ' while `rightClause` collects the join fragments and their closing
                    ' parentheses.
                    Dim leftBrackets As String = ""
                    Dim rightClause As String = ""
                    ' The loop compares this count against `loopCounter` to recognise the last
                    ' relationship row.
                    Dim maxLoopCounter As Integer = _dataCache.DI_Relationships_T.Select("AA_ID = " & Assigned_Action_ID).Length

                    For Each relationshipsRow As DataRow In _dataCache.DI_Relationships_T.Select("AA_ID = " & Assigned_Action_ID)

                        If relationshipsRow.RowState = DataRowState.Deleted Then
                            Continue For
                        End If

                        ' An opening parenthesis is added for the first row and for every row
                        ' except the last. With three rows, this gives two "(" in total.
                        If whereClauseEstablished = False Or loopCounter <> maxLoopCounter Then
                            leftBrackets = leftBrackets & "("
                        End If

                        ' The flag tells BuildJoinFromClause whether this is the first
                        ' relationship processed; it is False only on that first call.
                        rightClause = rightClause & BuildJoinFromClause(accessFromClause, relationshipsRow, syntax, whereClauseEstablished, leftQualifyColumn, rightQualifyColumn)

                        ' A closing parenthesis follows each join after the first, except the
                        ' last. With three rows, ")" is added only after the second join.
                        If whereClauseEstablished = True And loopCounter <> maxLoopCounter Then
                            rightClause = rightClause & ")"
                        End If

                        If whereClauseEstablished = False Then
                            whereClauseEstablished = True
                        End If

                        ' Only rows that were actually processed advance the counter.
                        loopCounter = loopCounter + 1

                    Next

                    ' For three relationship rows J1, J2 and J3, the result is "FROM ((" + J1 + J2
                    ' + ")" + J3.
                    fromClause = fromClause & leftBrackets & rightClause

                Else
                    '----------------------------
                    ' Non Access Based Datasource 
                    '----------------------------
                    For Each relationshipsRow As DataRow In _dataCache.DI_Relationships_T.Select("AA_ID = " & Assigned_Action_ID)

                        If relationshipsRow.RowState = DataRowState.Deleted Then
                            Continue For
                        End If

                        ' For other sources, the join fragments are concatenated in row order with
                        ' no added parentheses; only the first-row flag changes between calls.
                        fromClause = fromClause & BuildJoinFromClause(accessFromClause, relationshipsRow, syntax, whereClauseEstablished, leftQualifyColumn, rightQualifyColumn)

                        If whereClauseEstablished = False Then
                            whereClauseEstablished = True
                        End If
                    Next
                End If

            Else
                ' no key relationship has been established between multiple
                ' datasources, build from clause for single destination datasource
                Select Case type
                    Case SQLType.EXPORT
                        ' The empty-table filter is in the Select expression itself, so the first
                        ' non-deleted row returned is the table used.
                        For Each fields_MappedRow As DataRow In _dataCache.DI_Fields_Mapped_T.Select("FM_From_Table_VC <> '' AND AA_ID = " & Assigned_Action_ID)

                            If fields_MappedRow.RowState = DataRowState.Deleted Then
                                Continue For
                            End If

                            ' Only one source table is named when no relationships exist; Exit For
                            ' stops after the first match.
                            fromClause = fromClause & leftQualifyColumn & fields_MappedRow("FM_From_Table_VC") & rightQualifyColumn
                            Exit For

                        Next

                    Case SQLType.IMPORT
                        For Each fields_MappedRow As DataRow In _dataCache.DI_Fields_Mapped_T.Select("FM_To_Table_VC <> '' AND AA_ID = " & Assigned_Action_ID)

                            If fields_MappedRow.RowState = DataRowState.Deleted Then
                                Continue For
                            End If

                            ' For text ODBC, the table is written twice, separated by a space:
                            ' first formatted with True, then with False. The False form, which is
                            ' the one used in the select list, therefore stands as the table's
                            ' alias.
                            If syntax.TextODBC Then
                                fromClause = fromClause & syntax.FormatTableName(fields_MappedRow("FM_To_Table_VC"), leftQualifyColumn, rightQualifyColumn, True) & " " & _
                                             syntax.FormatTableName(fields_MappedRow("FM_To_Table_VC"), leftQualifyColumn, rightQualifyColumn, False)
                            Else
                                fromClause = fromClause & syntax.FormatTableName(fields_MappedRow("FM_To_Table_VC"), leftQualifyColumn, rightQualifyColumn, False)
                            End If

                            Exit For

                        Next
                End Select
            End If

            ' If no mapped row matched, fromClause stays "FROM " and True is still returned.
            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New System.Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")

        Finally

            syntax = Nothing

        End Try

    End Function

    Private Function BuildSQLWhereClause(ByRef whereClause As String, ByVal type As SQLType) As Boolean

        ' This method will modify the passed whereClause string to contain the where 
        ' portion of the sql syntax required to query the given table for existing 
        ' or duplicate records.
        ' -----------------------------------------------------------------------------------

        Dim transformationData As DataSet = Nothing
        Dim reader As DataTableReader = Nothing
        Dim leftQualifyColumn As String = ""
        Dim rightQualifyColumn As String = ""
        Dim syntax As CSyntax = Nothing

        Try
            syntax = GetSyntaxObject(type)
            syntax.GetEnclosingCharacters(leftQualifyColumn, rightQualifyColumn)

            whereClause = "WHERE "

            For Each primaryKeyRow As DataRow In _dataCache.DI_Primary_Key_T.Select("AA_ID = " & Assigned_Action_ID)

                If primaryKeyRow.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                Select Case Action_ID
                    Case ActionType.DBSelect
                        ' DBSelect writes fixed placeholder tokens, not column names, after a
                        ' leading space. The result is "WHERE  @FindWhat @Matches @Key" with two
                        ' spaces.
                        whereClause = whereClause & " @FindWhat @Matches @Key"
                    Case ActionType.DBInsert
                        ' DBInsert always compares the fixed column Trans_ID of the key table,
                        ' ignoring `PK_Column_Name_VC`.
                        whereClause = whereClause & leftQualifyColumn & primaryKeyRow("PK_Table_Name_VC") & rightQualifyColumn & "." & "Trans_ID = @Key"
                    Case ActionType.DBUpdate
                        whereClause = whereClause & leftQualifyColumn & primaryKeyRow("PK_Table_Name_VC") & rightQualifyColumn & "." & leftQualifyColumn & primaryKeyRow("PK_Column_Name_VC") & rightQualifyColumn & " = @Key"
                    ' For DBScript, or any other Action_ID, nothing is appended, yet the next line
                    ' still returns True.
                    Case ActionType.DBScript
                        ' Not Used yet.
                End Select

                ' Returning inside the loop means a second primary-key row for the same assigned
                ' action is never read.
                Return True

            Next

            ' Reached only when no non-deleted primary-key row exists for the assigned action.
            Return False


        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New System.Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")

        Finally
            syntax = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Sends every cached table change to the database through `_dataCache` using this object's
    ''' connection and transaction. Unlike the clause builders, it rethrows exceptions without
    ''' logging them.
    ''' </summary>
    Public Function UpdateEventProfile() As Boolean

        ' This method loops thru each cached datatable and applies 
        ' updates to the physical tables.
        '-----------------------------------------------------------------------------------

        Try

            _dataCache.UpdateDatabase(_connection, _transaction)
            Return True

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

#Region " Cache Methods "

    ''' <summary>
    ''' Adds a new row built from the current property values, with RowState Added, and hands it
    ''' back through the optional ByRef argument. Nothing checks for an existing row, so calling
    ''' twice adds two rows with the same `AA_ID`; any error from Rows.Add is rethrown unchanged.
    ''' </summary>
    Public Function InsertIntoCachedAssignedActionsTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Assigned_Actions_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheAssignedActionsRow As DataRow = Nothing

        Try
            cacheAssignedActionsRow = _dataCache.DI_Assigned_Actions_T.NewRow
            With cacheAssignedActionsRow
                .Item("AA_ID") = Assigned_Action_ID
                .Item("Action_ID") = Action_ID
                .Item("Connection_ID") = Connection_ID
                .Item("Profile_ID") = Profile_ID
            End With

            _dataCache.DI_Assigned_Actions_T.Rows.Add(cacheAssignedActionsRow)
            ' The row is already in the table before the caller receives it, so edits made through
            ' dataRow change the cached row directly.
            dataRow = cacheAssignedActionsRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            ' Clears only the local variable; the row stays in the table and in dataRow.
            cacheAssignedActionsRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one script row per call for the current assigned action, with no check for an existing
    ''' row; UpdateCachedAssignedActionsScriptsTable is the counterpart for changing it.
    ''' </summary>
    Public Function InsertIntoCachedAssignedActionsScriptsTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Assigned_Actions_Scripts_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheAssignedActionsScriptsRow As DataRow = Nothing

        Try
            cacheAssignedActionsScriptsRow = _dataCache.DI_Assigned_Actions_Scripts_T.NewRow
            With cacheAssignedActionsScriptsRow
                .Item("AA_ID") = Assigned_Action_ID
                .Item("AS_Imports_TX") = AS_ImportNamespaces
                .Item("AS_Main_Method_TX") = AS_MainMethod
                .Item("AS_Supporting_Methods_TX") = AS_SupportingMethods
            End With

            _dataCache.DI_Assigned_Actions_Scripts_T.Rows.Add(cacheAssignedActionsScriptsRow)
            dataRow = cacheAssignedActionsScriptsRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            cacheAssignedActionsScriptsRow = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Overwrites the script text of the first non-deleted row for `Assigned_Action_ID` and returns
    ''' True. It returns False when no such row exists, so a caller can fall back to inserting.
    ''' </summary>
    Public Function UpdateCachedAssignedActionsScriptsTable() As Boolean

        ' This method will update cached DI_Assigned_Actions_Scripts_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheAssignedActionsScriptsRow As DataRow = Nothing

        Try
            For Each cacheAssignedActionsScriptsRow In _dataCache.DI_Assigned_Actions_Scripts_T.Select("AA_ID = " & Assigned_Action_ID)

                If cacheAssignedActionsScriptsRow.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                With cacheAssignedActionsScriptsRow
                    .Item("AS_Imports_TX") = AS_ImportNamespaces
                    .Item("AS_Main_Method_TX") = AS_MainMethod
                    .Item("AS_Supporting_Methods_TX") = AS_SupportingMethods
                End With

                ' Only the first matching row is updated; any further rows with the same `AA_ID`
                ' keep their old text.
                Return True
            Next

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Each call adds one key relationship. BuildSQLFromClause walks these rows in table order, so
    ''' the order of inserts sets the order of the joins.
    ''' </summary>
    Public Function InsertIntoCachedRelationshipsTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Relationships_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheRelationshipsRow As DataRow = Nothing

        Try
            cacheRelationshipsRow = _dataCache.DI_Relationships_T.NewRow
            With cacheRelationshipsRow
                .Item("AA_ID") = Assigned_Action_ID
                .Item("KI_From_Table_VC") = Key_From_Table
                .Item("KI_From_Key_VC") = Key_From_Field
                .Item("KI_From_Type_VC") = Key_From_Data_Type
                .Item("KI_To_Table_VC") = Key_To_Table
                .Item("KI_To_Key_VC") = Key_To_Field
                .Item("KI_To_Type_VC") = Key_To_Data_Type
            End With

            _dataCache.DI_Relationships_T.Rows.Add(cacheRelationshipsRow)
            dataRow = cacheRelationshipsRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            cacheRelationshipsRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' `FM_ID` comes from `Fields_Mapped_ID`, which UpdateCachedFieldsMappedTable and the
    ''' column-script, fixed-value and translation methods use as their key. These rows drive both
    ''' BuildSQLSelectClause and BuildSQLFromClause.
    ''' </summary>
    Public Function InsertIntoCachedFieldsMappedTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Fields_Mapped_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheFieldsMappedRow As DataRow = Nothing

        Try
            cacheFieldsMappedRow = _dataCache.DI_Fields_Mapped_T.NewRow
            With cacheFieldsMappedRow
                .Item("FM_ID") = Fields_Mapped_ID
                .Item("AA_ID") = Assigned_Action_ID
                .Item("FM_From_Table_VC") = Fields_FromTable
                .Item("FM_From_Field_VC") = Fields_FromField
                .Item("FM_From_Type_VC") = Fields_FromType
                .Item("FM_To_Table_VC") = Fields_ToTable
                .Item("FM_To_Field_VC") = Fields_ToField
                .Item("FM_To_Type_VC") = Fields_ToType
                .Item("FM_Map_Type_IN") = Fields_Map_Type
            End With

            _dataCache.DI_Fields_Mapped_T.Rows.Add(cacheFieldsMappedRow)
            dataRow = cacheFieldsMappedRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            cacheFieldsMappedRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds the row by `Fields_Mapped_ID` rather than by assigned action, and rewrites all its
    ''' fields, `AA_ID` included. It returns True after the first non-deleted match and False when
    ''' none exists.
    ''' </summary>
    Public Function UpdateCachedFieldsMappedTable() As Boolean

        ' This method will update cached DI_Fields_Mapped_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheFieldsMappedRow As DataRow = Nothing

        Try
            For Each cacheFieldsMappedRow In _dataCache.DI_Fields_Mapped_T.Select("FM_ID = " & Fields_Mapped_ID)

                If cacheFieldsMappedRow.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                With cacheFieldsMappedRow
                    .Item("AA_ID") = Assigned_Action_ID
                    .Item("FM_From_Table_VC") = Fields_FromTable
                    .Item("FM_From_Field_VC") = Fields_FromField
                    .Item("FM_From_Type_VC") = Fields_FromType
                    .Item("FM_To_Table_VC") = Fields_ToTable
                    .Item("FM_To_Field_VC") = Fields_ToField
                    .Item("FM_To_Type_VC") = Fields_ToType
                    .Item("FM_Map_Type_IN") = Fields_Map_Type
                End With

                ' Assigning values moves an Unchanged row to Modified, but an inserted row that
                ' has not been accepted stays Added. Only such not-yet-saved rows trigger
                ' UpdateMappedField.
                If (cacheFieldsMappedRow.RowState = DataRowState.Added) Then
                    UpdateMappedField()
                End If
                Return True
            Next

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Adds one column script row for the current `Fields_Mapped_ID`, with `Script_ID` taken from
    ''' `CS_ScriptType`; duplicates are not checked.
    ''' </summary>
    Public Function InsertIntoCachedColumnScriptsTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Column_Scripts_T table.
        '-----------------------------------------------------------------------------------
        Dim cacheColumnScriptsRow As DataRow = Nothing

        Try
            cacheColumnScriptsRow = _dataCache.DI_Column_Scripts_T.NewRow
            With cacheColumnScriptsRow
                .Item("FM_ID") = Fields_Mapped_ID
                .Item("Script_ID") = CS_ScriptType
                .Item("CS_Imports_TX") = CS_ImportNamespaces
                .Item("CS_Main_Method_TX") = CS_MainMethod
                .Item("CS_Supporting_Methods_TX") = CS_SupportingMethods
            End With

            _dataCache.DI_Column_Scripts_T.Rows.Add(cacheColumnScriptsRow)
            dataRow = cacheColumnScriptsRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            cacheColumnScriptsRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the first non-deleted column script row for `Fields_Mapped_ID` and returns True, or
    ''' returns False when there is none. `FM_ID` itself is left unchanged.
    ''' </summary>
    Public Function UpdateCachedColumnScriptsTable() As Boolean

        ' This method will update cached DI_Column_Scripts_T  table.
        '-----------------------------------------------------------------------------------

        Dim cacheColumnScriptsRow As DataRow = Nothing

        Try
            For Each cacheColumnScriptsRow In _dataCache.DI_Column_Scripts_T.Select("FM_ID = " & Fields_Mapped_ID)

                If cacheColumnScriptsRow.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                With cacheColumnScriptsRow
                    .Item("Script_ID") = CS_ScriptType
                    .Item("CS_Imports_TX") = CS_ImportNamespaces
                    .Item("CS_Main_Method_TX") = CS_MainMethod
                    .Item("CS_Supporting_Methods_TX") = CS_SupportingMethods
                End With

                Return True
            Next

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Adds one fixed-value row tied to the current `Fields_Mapped_ID`, with no check for an
    ''' existing one.
    ''' </summary>
    Public Function InsertIntoCachedFixedValueTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Fixed_Value_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheFixedValueRow As DataRow = Nothing

        Try
            cacheFixedValueRow = _dataCache.DI_Fixed_Value_T.NewRow
            With cacheFixedValueRow
                .Item("FM_ID") = Fields_Mapped_ID
                .Item("FV_Value_VC") = FixedValue
            End With

            _dataCache.DI_Fixed_Value_T.Rows.Add(cacheFixedValueRow)
            dataRow = cacheFixedValueRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            cacheFixedValueRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces the value in the first non-deleted fixed-value row for `Fields_Mapped_ID`,
    ''' returning False when no such row exists.
    ''' </summary>
    Public Function UpdateCachedFixedValueTable() As Boolean

        ' This method will update cached DI_Fixed_Value_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheFixedValueRow As DataRow = Nothing

        Try
            For Each cacheFixedValueRow In _dataCache.DI_Fixed_Value_T.Select("FM_ID = " & Fields_Mapped_ID)

                If cacheFixedValueRow.RowState = DataRowState.Deleted Then
                    Continue For
                End If

                With cacheFixedValueRow
                    .Item("FV_Value_VC") = FixedValue
                End With

                Return True
            Next

            Return False

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Upserts the stored SELECT, INSERT and UPDATE text for the assigned action. It updates the
    ''' first non-deleted matching row, or adds a new row when the filter finds nothing.
    ''' </summary>
    Public Function UpdateCachedQueryTable() As Boolean

        ' This method updates cached DI_Query_T table.  If record exists then update, 
        ' if not then insert a new one.
        '-----------------------------------------------------------------------------------

        Dim cacheQueryRow As DataRow = Nothing

        Try

            If _dataCache.DI_Query_T.Select("AA_ID = " & Assigned_Action_ID).Length > 0 Then
                ' record exists, update
                For Each cacheQueryRow In _dataCache.DI_Query_T.Select("AA_ID = " & Assigned_Action_ID)

                    If cacheQueryRow.RowState = DataRowState.Deleted Then
                        Continue For
                    End If

                    With cacheQueryRow
                        .Item("SELECT_SQL_TX") = Select_Query
                        .Item("INSERT_SQL_TX") = Insert_Query
                        .Item("UPDATE_SQL_TX") = Update_Query
                    End With

                    ' Only the first usable row is updated before returning.
                    Return True
                Next
            Else
                ' record does not exist, create a new one
                cacheQueryRow = _dataCache.DI_Query_T.NewRow
                With cacheQueryRow
                    .Item("AA_ID") = Assigned_Action_ID
                    .Item("SELECT_SQL_TX") = Select_Query
                    .Item("INSERT_SQL_TX") = Insert_Query
                    .Item("UPDATE_SQL_TX") = Update_Query
                End With

                _dataCache.DI_Query_T.Rows.Add(cacheQueryRow)
                Return True
            End If

            ' Reached only when matching rows exist but every one of them was skipped as Deleted,
            ' so no row is updated or added.
            Return False

        Catch ex As Exception
            Throw
        Finally
            cacheQueryRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Adds one translation row per call for the current `Fields_Mapped_ID`, mapping a display
    ''' value and a stored value to a server value; there is no matching update method here.
    ''' </summary>
    Public Function InsertIntoCachedColumnTranslationsTable(Optional ByRef dataRow As DataRow = Nothing) As Boolean

        ' This method will insert into cached DI_Column_Translations_T table.
        '-----------------------------------------------------------------------------------

        Dim cacheColumnTranslationsRow As DataRow = Nothing

        Try
            cacheColumnTranslationsRow = _dataCache.DI_Column_Translations_T.NewRow
            With cacheColumnTranslationsRow
                .Item("FM_ID") = Fields_Mapped_ID
                .Item("CT_MCM_Value_VC") = CT_G2Value
                .Item("CT_MCM_Display_Value_VC") = CT_G2DisplayValue
                .Item("CT_Server_Value_VC") = CT_ServerValue
            End With

            _dataCache.DI_Column_Translations_T.Rows.Add(cacheColumnTranslationsRow)
            dataRow = cacheColumnTranslationsRow
            Return True

        Catch ex As Exception
            Throw
        Finally
            cacheColumnTranslationsRow = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Upserts the primary-key and update-key settings for the assigned action. It always returns
    ''' True, including when every matching row was skipped as Deleted. BuildSQLWhereClause later
    ''' reads `PK_Table_Name_VC` and `PK_Column_Name_VC` from the first such row.
    ''' </summary>
    Public Function UpdateCachedPrimaryKeyTable() As Boolean

        ' This method updates cached DI_Primary_Key_T table.  If record exists then update, 
        ' if not then insert a new one.
        '-----------------------------------------------------------------------------------

        Dim cachePrimaryKeyRow As DataRow
        Dim newPrimaryKeyRow As DataRow

        Try

            ' Loop thru collection and update existing row
            If _dataCache.DI_Primary_Key_T.Select("AA_ID = " & Assigned_Action_ID).Length > 0 Then

                For Each cachePrimaryKeyRow In _dataCache.DI_Primary_Key_T.Select("AA_ID = " & Assigned_Action_ID)

                    If cachePrimaryKeyRow.RowState = DataRowState.Deleted Then
                        Continue For
                    End If

                    With cachePrimaryKeyRow
                        .Item("AA_ID") = Assigned_Action_ID
                        .Item("PK_Table_Name_VC") = Primary_Table_Name
                        .Item("PK_Column_Name_VC") = Primary_Column_Name
                        .Item("PK_Column_Type_VC") = Primary_Column_Type
                        .Item("UK_Table_Name_VC") = UpdateKey_TableName
                        .Item("UK_Column_Name_VC") = UpdateKey_ColumnName
                        .Item("UK_Column_Type_VC") = UpdateKey_ColumnType
                    End With

                    ' Exit For limits the update to the first non-deleted row, which is the same
                    ' row BuildSQLWhereClause uses.
                    Exit For
                Next

            Else
                ' record does not exist, create a new one.
                newPrimaryKeyRow = _dataCache.DI_Primary_Key_T.NewRow
                With newPrimaryKeyRow
                    .Item("AA_ID") = Assigned_Action_ID
                    .Item("PK_Table_Name_VC") = Primary_Table_Name
                    .Item("PK_Column_Name_VC") = Primary_Column_Name
                    .Item("PK_Column_Type_VC") = Primary_Column_Type
                    .Item("UK_Table_Name_VC") = UpdateKey_TableName
                    .Item("UK_Column_Name_VC") = UpdateKey_ColumnName
                    .Item("UK_Column_Type_VC") = UpdateKey_ColumnType
                End With

                ' The new row is added as Added and is written to the database only when
                ' UpdateEventProfile runs.
                _dataCache.DI_Primary_Key_T.Rows.Add(newPrimaryKeyRow)
            End If

            Return True

        Catch ex As Exception
            Throw
        End Try

    End Function


#End Region

End Class
