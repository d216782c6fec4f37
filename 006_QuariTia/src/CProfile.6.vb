' Keeps a profile's in-memory mapping tables in step with user edits and the database. The Hold
' methods store copies of pending row changes taken with GetChanges. The Accept and Reject methods
' commit or undo edits across the mapping tables, and the Merge methods write the held copies back
' into the live tables. Relationships and translations take a first snapshot through their own
' Hold method and a final one derived from it. Other members read rows for the current
' Assigned_Action_ID, update one field mapping row in the database, copy a profile's actions by
' setting properties before each Insert call, and export tables as XML.
#Region "Imports"

Imports System.Data.SqlClient

#End Region

Partial Public Class CProfile
    Inherits CInherits

#Region "Declarations"

#End Region

#Region "Data Table In Memory Mapping"

    ''' <summary>
    ''' Commits pending edits in the seven mapping tables, so every row becomes Unchanged and
    ''' deleted rows are dropped. Afterwards GetChanges on these tables returns Nothing until new
    ''' edits are made. The result is always True, since any error is rethrown.
    ''' </summary>
    Public Function AcceptAllMappingTableChanges() As Boolean
        Try
            With _dataCache
                .DI_Fields_Mapped_T.AcceptChanges()
                .DI_Primary_Key_T.AcceptChanges()
                .DI_Batch_Import_Options_T.AcceptChanges()
                .DI_Relationships_T.AcceptChanges()
                .DI_Column_Scripts_T.AcceptChanges()
                .DI_Fixed_Value_T.AcceptChanges()
                .DI_Column_Translations_T.AcceptChanges()
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Undoes every pending edit in the same seven tables: added rows are removed, modified rows
    ''' get their original values back and deleted rows return. Snapshots already taken by the Hold
    ''' methods are separate tables made by GetChanges, so they keep their rows and can still be
    ''' merged in afterwards.
    ''' </summary>
    Public Function RejectAllMappingTableChanges() As Boolean
        Try
            With _dataCache
                .DI_Fields_Mapped_T.RejectChanges()
                .DI_Primary_Key_T.RejectChanges()
                .DI_Batch_Import_Options_T.RejectChanges()
                .DI_Relationships_T.RejectChanges()
                .DI_Column_Scripts_T.RejectChanges()
                .DI_Fixed_Value_T.RejectChanges()
                .DI_Column_Translations_T.RejectChanges()
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stores the pending changes of five mapping tables in the cache's *_Changes members.
    ''' GetChanges yields Nothing for a table without edits, which is what the Merge method tests
    ''' for. Relationships and translations are not read from their live tables here. Their final
    ''' snapshots are derived from the first snapshots, so HoldRelationshipTableChanges and
    ''' HoldTranslationTableChanges must have run earlier for those two to be captured.
    ''' </summary>
    Public Function HoldAllMappingTableChanges() As Boolean
        Try
            With _dataCache
                .DI_Primary_Key_T_Changes = .DI_Primary_Key_T.GetChanges()
                .DI_Batch_Import_Option_T_Changes = .DI_Batch_Import_Options_T.GetChanges()
                .DI_Fields_Mapped_T_Changes = .DI_Fields_Mapped_T.GetChanges()
                .DI_Column_Scripts_T_Changes = .DI_Column_Scripts_T.GetChanges()
                .DI_Fixed_Value_T_Changes = .DI_Fixed_Value_T.GetChanges()
            End With

            HoldRelationshipsTableChangesFinal()
            HoldTranslationTableChangesFinal()

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes the held snapshots back into their live tables, so edits held before an
    ''' AcceptAllMappingTableChanges or RejectAllMappingTableChanges call can be put back
    ''' afterwards. With preserveChanges False the snapshot's values replace those of rows with the
    ''' same primary key, and rows the table lacks are added. A Nothing snapshot means that table
    ''' had no edits and is skipped.
    ''' </summary>
    Public Function MergeMappedChangesIntoCachedDataTables() As Boolean
        Try
            With _dataCache

                If .DI_Primary_Key_T_Changes IsNot Nothing Then
                    .DI_Primary_Key_T.Merge(.DI_Primary_Key_T_Changes, False)
                End If

                If .DI_Batch_Import_Option_T_Changes IsNot Nothing Then
                    .DI_Batch_Import_Options_T.Merge(.DI_Batch_Import_Option_T_Changes, False)
                End If

                If .DI_Fields_Mapped_T_Changes IsNot Nothing Then
                    .DI_Fields_Mapped_T.Merge(.DI_Fields_Mapped_T_Changes, False)
                End If

                If .DI_Column_Scripts_T_Changes IsNot Nothing Then
                    .DI_Column_Scripts_T.Merge(.DI_Column_Scripts_T_Changes, False)
                End If

                If .DI_Fixed_Value_T_Changes IsNot Nothing Then
                    .DI_Fixed_Value_T.Merge(.DI_Fixed_Value_T_Changes, False)
                End If

            End With

            ' Relationships and translations are merged from their final snapshots, which also
            ' folds those rows into the first snapshots.
            MergeRelationshipFinalChangesIntoCachedDataTable()
            MergeTranslationFinalChangesIntoCachedDataTable()

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Relationship Specific"

    ''' <summary>
    ''' Takes the first relationship snapshot straight from the live table. It is Nothing when the
    ''' table has no pending edits, and it replaces any earlier snapshot.
    ''' </summary>
    Public Function HoldRelationshipTableChanges() As Boolean
        Try
            With _dataCache
                .DI_Relationships_T_Changes = .DI_Relationships_T.GetChanges()
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Derives the final snapshot from the first one: GetChanges on the snapshot copy returns those
    ''' of its rows that are not Unchanged. When there is no first snapshot, the final snapshot is
    ''' not cleared, so a value from an earlier call stays in place for the next merge.
    ''' </summary>
    Public Function HoldRelationshipsTableChangesFinal() As Boolean
        Try
            With _dataCache
                If .DI_Relationships_T_Changes IsNot Nothing Then
                    .DI_Relationships_T_Final_Changes = .DI_Relationships_T_Changes.GetChanges()
                End If
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Merges only the first relationship snapshot back into the live table, unlike the final
    ''' variant that MergeMappedChangesIntoCachedDataTables calls. Rows match by primary key, and
    ''' the snapshot's values win.
    ''' </summary>
    Public Function MergeRelationshipChangesIntoCachedDataTable() As Boolean
        Try
            With _dataCache

                If .DI_Relationships_T_Changes IsNot Nothing Then
                    .DI_Relationships_T.Merge(.DI_Relationships_T_Changes, False)
                End If
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Called from MergeMappedChangesIntoCachedDataTables. It does nothing when no final snapshot
    ''' was taken.
    ''' </summary>
    Public Function MergeRelationshipFinalChangesIntoCachedDataTable() As Boolean
        Try
            With _dataCache

                If .DI_Relationships_T_Final_Changes IsNot Nothing Then
                    .DI_Relationships_T.Merge(.DI_Relationships_T_Final_Changes, False)
                    ' The final snapshot is merged into both the live table and the first
                    ' snapshot, so the snapshot stays in step with what was merged. When there
                    ' is no first snapshot, only the live table receives the final changes.
                    If .DI_Relationships_T_Changes IsNot Nothing Then
                        .DI_Relationships_T_Changes.Merge(.DI_Relationships_T_Final_Changes, False)
                    End If
                End If

            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Translation Specific"

    ''' <summary>
    ''' Works like the relationship version, for the column translation table: it takes a fresh
    ''' first snapshot, or Nothing when nothing changed.
    ''' </summary>
    Public Function HoldTranslationTableChanges() As Boolean
        Try
            With _dataCache
                .DI_Column_Translations_T_Changes = .DI_Column_Translations_T.GetChanges()
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the changed rows of the first translation snapshot into the final snapshot. With no
    ''' first snapshot, the previous final snapshot is kept.
    ''' </summary>
    Public Function HoldTranslationTableChangesFinal() As Boolean
        Try
            With _dataCache
                If .DI_Column_Translations_T_Changes IsNot Nothing Then
                    .DI_Column_Translations_T_Final_Changes = .DI_Column_Translations_T_Changes.GetChanges()
                End If
            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Merges the first translation snapshot into the live table, and is skipped when that snapshot
    ''' is Nothing.
    ''' </summary>
    Public Function MergeTranslationChangesIntoCachedDataTable() As Boolean
        Try
            With _dataCache

                If .DI_Column_Translations_T_Changes IsNot Nothing Then
                    .DI_Column_Translations_T.Merge(.DI_Column_Translations_T_Changes, False)
                End If

            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Called from MergeMappedChangesIntoCachedDataTables. Nothing happens unless
    ''' HoldTranslationTableChangesFinal has produced a final snapshot.
    ''' </summary>
    Public Function MergeTranslationFinalChangesIntoCachedDataTable() As Boolean
        Try
            With _dataCache

                If .DI_Column_Translations_T_Final_Changes IsNot Nothing Then
                    .DI_Column_Translations_T.Merge(.DI_Column_Translations_T_Final_Changes, False)
                    ' As with relationships, both the live table and the first snapshot, when
                    ' there is one, get the final changes.
                    If .DI_Column_Translations_T_Changes IsNot Nothing Then
                        .DI_Column_Translations_T_Changes.Merge(.DI_Column_Translations_T_Final_Changes, False)
                    End If
                End If

            End With

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Writes the current Fields_* property values and Assigned_Action_ID to the DI_Fields_Mapped_T
    ''' row whose FM_ID equals Fields_Mapped_ID. The function has no declared type, so it returns an
    ''' Object holding True. When no row matches, nothing changes and True is still returned. On
    ''' failure the error is logged and a general message is thrown in its place.
    ''' </summary>
    Public Function UpdateMappedField()
        Dim conn As SqlConnection = Nothing
        Dim Cmd As SqlCommand = Nothing
        Dim Adapter As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim strSQL As String = ""

        Try
            Cmd = New SqlCommand

            ' All values travel as parameters, so quotes in table or field names need no escaping
            ' in the statement text.
            strSQL = "UPDATE DI_Fields_Mapped_T SET " & _
                                "AA_ID = @aaID," & _
                                "FM_From_Table_VC = @fromTable," & _
                                "FM_From_Field_VC = @fromField," & _
                                "FM_From_Type_VC = @fromType," & _
                                "FM_To_Table_VC = @toTable," & _
                                "FM_To_Field_VC = @toField," & _
                                "FM_To_Type_VC = @toType," & _
                                "FM_Map_Type_IN = @mapType " & _
                                "WHERE FM_ID = @fmID"

            Cmd.CommandText = strSQL

            'Add parameters
            Cmd.Parameters.Add("@fmID", SqlDbType.Int)
            Cmd.Parameters.Add("@aaID", SqlDbType.Int)
            Cmd.Parameters.Add("@fromTable", SqlDbType.VarChar, 50)
            Cmd.Parameters.Add("@fromField", SqlDbType.VarChar, 50)
            Cmd.Parameters.Add("@fromType", SqlDbType.VarChar, 50)
            Cmd.Parameters.Add("@toTable", SqlDbType.VarChar, 50)
            Cmd.Parameters.Add("@toField", SqlDbType.VarChar, 50)
            Cmd.Parameters.Add("@toType", SqlDbType.VarChar, 50)
            Cmd.Parameters.Add("@mapType", SqlDbType.Int)

            ' The command uses the instance's shared connection and transaction, so the update
            ' runs inside whatever transaction the instance holds at that moment and commits or
            ' rolls back with it.
            Cmd.Connection = _connection
            Cmd.Transaction = _transaction

            Cmd.Parameters("@fmID").Value = Fields_Mapped_ID
            Cmd.Parameters("@aaID").Value = Assigned_Action_ID
            Cmd.Parameters("@fromTable").Value = Fields_FromTable
            Cmd.Parameters("@fromField").Value = Fields_FromField
            Cmd.Parameters("@fromType").Value = Fields_FromType
            Cmd.Parameters("@toTable").Value = Fields_ToTable
            Cmd.Parameters("@toField").Value = Fields_ToField
            Cmd.Parameters("@toType").Value = Fields_ToType
            Cmd.Parameters("@mapType").Value = Fields_Map_Type

            ' Fill runs the command text as the adapter's select command. The UPDATE returns no
            ' rows, so the DataSet only serves to run the statement and stays empty.
            Adapter = New SqlDataAdapter(Cmd)
            ds = New DataSet
            Adapter.Fill(ds)

            Return True
        Catch ex As Exception
            ' The original exception goes only to the log. The exception thrown to the caller does
            ' not carry it as an inner exception.
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbNewLine & _
            "Please try again or check the event viewer for additional information.")
        Finally
            If conn IsNot Nothing Then
                conn.Dispose()
                conn = Nothing
            End If

            ' Each object is disposed only when it was created, so a failure before creation does
            ' not touch a Nothing reference here.
            If Cmd IsNot Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If

            If ds IsNot Nothing Then
                ds.Dispose()
                ds = Nothing
            End If

            If Adapter IsNot Nothing Then
                Adapter.Dispose()
                Adapter = Nothing
            End If
        End Try

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Copies the primary key and update key columns of the current action's first matching
    ''' DI_Primary_Key_T row into the matching properties. Exit For stops after that first row
    ''' whatever its state. If that row is deleted, the properties keep their old values, and with
    ''' no matching row nothing is set.
    ''' </summary>
    Public Sub LoadPrimaryKey()
        Try

            'Variables
            Dim tempRow As DataRow
            ' The filter is plain text: an Assigned_Action_ID of 12 gives "AA_ID = 12", which the
            ' DataTable expression engine compares against the AA_ID column.
            Dim selectedRows As DataRow() = _dataCache.DI_Primary_Key_T.Select("AA_ID = " & Assigned_Action_ID)

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Then
                    Primary_Table_Name = tempRow("PK_Table_Name_VC")
                    Primary_Column_Name = tempRow("PK_Column_Name_VC")
                    Primary_Column_Type = tempRow("PK_Column_Type_VC")
                    UpdateKey_TableName = tempRow("UK_Table_Name_VC")
                    UpdateKey_ColumnName = tempRow("UK_Column_Name_VC")
                    UpdateKey_ColumnType = tempRow("UK_Column_Type_VC")
                End If
                Exit For
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Marks every relationship of the current action for deletion in the cache only, so nothing
    ''' reaches the database here. Rows added since the last AcceptChanges are removed outright by
    ''' Delete. Others stay as Deleted until changes are accepted or rejected, so
    ''' RejectAllMappingTableChanges can still bring them back.
    ''' </summary>
    Public Sub DeleteAllRelationships()
        Try

            'Variables
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Relationships_T.Select("AA_ID = " & Assigned_Action_ID)

            For Each tempRow In selectedRows
                ' Rows already marked Deleted are passed over, so Delete is not called twice on
                ' one row.
                If tempRow.RowState <> DataRowState.Deleted Then tempRow.Delete()
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as one relationship row of the current action is neither deleted nor
    ''' detached. An action with only deleted rows, or no rows at all, gives False.
    ''' </summary>
    Public Function AreThereRelationships() As Boolean
        Try

            'Variables
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Relationships_T.Select("AA_ID = " & Assigned_Action_ID)

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted And tempRow.RowState <> DataRowState.Detached Then
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies the same test as AreThereRelationships to the field mappings of the current action.
    ''' </summary>
    Public Function AreThereFieldMappings() As Boolean
        Try

            'Variables
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & Assigned_Action_ID)

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted And tempRow.RowState <> DataRowState.Detached Then
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Copy"

    ''' <summary>
    ''' Copies every assigned action of the given profile, and the rows that depend on each one, by
    ''' setting this object's properties and calling the matching Insert method. Returns True even
    ''' when the profile has no actions and nothing is copied.
    ''' </summary>
    Public Function CopyExistingProfile(ByVal profileID As Integer) As Boolean
        Try
            Dim tempRow As DataRow
            ' Rows are found in the cache, not the database, so only actions loaded into
            ' DI_Assigned_Actions_T are copied.
            Dim selectedRows As DataRow() = _dataCache.DI_Assigned_Actions_T.Select("Profile_ID = " & profileID)

            For Each tempRow In selectedRows

                'Set data to insert
                Action_ID = tempRow("Action_ID")
                ' Action_ID and Connection_ID must be set before InsertAction, which reads them
                ' from this object. Each child copy below finds its source rows by the old row's
                ' AA_ID, and the Insert method it calls reads the values it has just set on this
                ' object, so the order within each step matters.
                Connection_ID = tempRow("Connection_ID")

                ' Insert Action
                InsertAction()

                ' Copy Primary Key
                CopyPrimaryKey(tempRow)

                ' Copy Batch Import Option
                CopyBatchImportOption(tempRow)

                'Copy Relationships
                CopyRelationships(tempRow)

                ' Copy Assigned Action Scripts
                CopyAssignedActionScripts(tempRow)

                ' Copy Query
                CopyQuery(tempRow)

                'Copy Fields mapped
                CopyFieldsMapped(tempRow)
            Next

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the six key columns of each relationship row of the source action into the Key_*
    ''' properties, then calls InsertRelationship once per row. Like the other Copy functions, it
    ''' has no Return statement, so it yields False, and its caller ignores the result.
    ''' </summary>
    Private Function CopyRelationships(ByRef assignedActionRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Relationships_T.Select("AA_ID = " & assignedActionRow("AA_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then

                    'Set data to insert
                    Key_From_Table = tempRow("KI_From_Table_VC")
                    Key_From_Field = tempRow("KI_From_Key_VC")
                    Key_From_Data_Type = tempRow("KI_From_Type_VC")
                    Key_To_Table = tempRow("KI_To_Table_VC")
                    Key_To_Field = tempRow("KI_To_Key_VC")
                    Key_To_Data_Type = tempRow("KI_To_Type_VC")

                    'Insert New Relationship
                    InsertRelationship()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each action script row of the source action supplies the imports, main method and supporting
    ''' methods text for one InsertActionScript call.
    ''' </summary>
    Private Function CopyAssignedActionScripts(ByRef assignedActionRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Assigned_Actions_Scripts_T.Select("AA_ID = " & assignedActionRow("AA_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then
                    'Set data to insert
                    AS_ImportNamespaces = tempRow("AS_Imports_TX")
                    AS_MainMethod = tempRow("AS_Main_Method_TX")
                    AS_SupportingMethods = tempRow("AS_Supporting_Methods_TX")

                    'Insert New Assigned Action Script
                    InsertActionScript()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the primary key and update key columns of each matching row and inserts them. Unlike
    ''' LoadPrimaryKey, it processes every matching row, not only the first.
    ''' </summary>
    Private Function CopyPrimaryKey(ByRef assignedActionRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Primary_Key_T.Select("AA_ID = " & assignedActionRow("AA_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then
                    'set data to insert
                    Primary_Table_Name = tempRow("PK_Table_Name_VC")
                    Primary_Column_Name = tempRow("PK_Column_Name_VC")
                    Primary_Column_Type = tempRow("PK_Column_Type_VC")
                    UpdateKey_TableName = tempRow("UK_Table_Name_VC")
                    UpdateKey_ColumnName = tempRow("UK_Column_Name_VC")
                    UpdateKey_ColumnType = tempRow("UK_Column_Type_VC")

                    'Insert Primary Key
                    InsertPrimaryKey()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Makes one InsertBatchImportOption call per batch option row of the source action, passing
    ''' the BI_Option_IN value through Batch_Import_Option.
    ''' </summary>
    Private Function CopyBatchImportOption(ByRef assignedActionRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Batch_Import_Options_T.Select("AA_ID = " & assignedActionRow("AA_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then
                    'Set data to insert
                    Batch_Import_Option = tempRow("BI_Option_IN")

                    'Insert Batch Import Option
                    InsertBatchImportOption()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies the select, insert and update SQL text of each query row into the *_Query properties
    ''' before InsertQuery.
    ''' </summary>
    Private Function CopyQuery(ByRef assignedActionRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Query_T.Select("AA_ID = " & assignedActionRow("AA_ID"))
            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then
                    'Set data to insert
                    Select_Query = tempRow("SELECT_SQL_TX")
                    Insert_Query = tempRow("INSERT_SQL_TX")
                    Update_Query = tempRow("UPDATE_SQL_TX")

                    'Insert Query
                    InsertQuery()
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies each field mapping of the source action, then the column scripts, fixed values and
    ''' translations that belong to it.
    ''' </summary>
    Private Function CopyFieldsMapped(ByRef assignedActionRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Fields_Mapped_T.Select("AA_ID = " & assignedActionRow("AA_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then

                    ' Set data to insert
                    Fields_FromTable = tempRow("FM_From_Table_VC")
                    Fields_FromField = tempRow("FM_From_Field_VC")
                    Fields_FromType = tempRow("FM_From_Type_VC")
                    Fields_ToTable = tempRow("FM_To_Table_VC")
                    Fields_ToField = tempRow("FM_To_Field_VC")
                    Fields_ToType = tempRow("FM_To_Type_VC")
                    Fields_Map_Type = tempRow("FM_Map_Type_IN")

                    ' Insert Mapping
                    If InsertMappedField() Then
                        'Copy Column Script (None, Script or Lookup )
                        CopyColumnScripts(tempRow)

                        'Copy Fixed Value
                        CopyFixedValues(tempRow)

                        'Copy Column Translation
                        CopyColumnTranslations(tempRow)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads column script rows by the FM_ID of the source mapping. Script_ID goes into
    ''' CS_ScriptType alongside the three script text columns.
    ''' </summary>
    Private Function CopyColumnScripts(ByRef fieldsMappedRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Column_Scripts_T.Select("FM_ID = " & fieldsMappedRow("FM_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then

                    ' Set data to insert
                    CS_ScriptType = tempRow("Script_ID")
                    CS_ImportNamespaces = tempRow("CS_Imports_TX")
                    CS_MainMethod = tempRow("CS_Main_Method_TX")
                    CS_SupportingMethods = tempRow("CS_Supporting_Methods_TX")

                    'Copy New Column Script
                    InsertColumnScript()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies each fixed value of the source mapping, with one InsertFixedValue call per
    ''' FV_Value_VC value.
    ''' </summary>
    Private Function CopyFixedValues(ByRef fieldsMappedRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Fixed_Value_T.Select("FM_ID = " & fieldsMappedRow("FM_ID"))

            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then

                    'Set data to insert
                    FixedValue = tempRow("FV_Value_VC")

                    'Insert New Fixed Value
                    InsertFixedValue()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies each translation row of the source mapping into the three CT_* properties and inserts
    ''' it.
    ''' </summary>
    Private Function CopyColumnTranslations(ByRef fieldsMappedRow As DataRow) As Boolean
        Try
            Dim tempRow As DataRow
            Dim selectedRows As DataRow() = _dataCache.DI_Column_Translations_T.Select("FM_ID = " & fieldsMappedRow("FM_ID"))
            For Each tempRow In selectedRows
                If tempRow.RowState <> DataRowState.Deleted Or tempRow.RowState <> DataRowState.Modified Then

                    'Set data to insert
                    CT_G2Value = tempRow("CT_MCM_Value_VC")
                    CT_G2DisplayValue = tempRow("CT_MCM_Display_Value_VC")
                    CT_ServerValue = tempRow("CT_Server_Value_VC")

                    'Insert Column translation
                    InsertColumnTranslation()
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region "Export"

    ''' <summary>
    ''' Writes the cached profile tables into one XML file named after Profile_Name in the given
    ''' directory, for example Profile_Sales.xml for a profile named Sales. WriteXml writes data
    ''' without a schema and replaces an existing file of that name. A directory ending in a
    ''' backslash gives a doubled separator. Returns False without writing when Profile_ID is zero.
    ''' </summary>
    Public Function ExportProfileAsXML(ByVal directory As String) As Boolean
        Dim ds As DataSet = Nothing
        Try
            ' Profile_ID is tested as a Boolean, so any nonzero value exports and zero does not.
            If Profile_ID Then
                ' The DataSet takes Profile_Name as its name, which becomes the root element of
                ' the XML.
                ds = New DataSet(Profile_Name)
                With ds.Tables
                    ' The cached tables themselves are added, not filtered copies, so all their
                    ' rows are written, not only those of this profile.
                    .Add(_dataCache.DI_Profiles_T)
                    .Add(_dataCache.DI_Assigned_Actions_T)
                    .Add(_dataCache.DI_Assigned_Actions_Scripts_T)
                    .Add(_dataCache.DI_Primary_Key_T)
                    .Add(_dataCache.DI_Relationships_T)
                    .Add(_dataCache.DI_Fields_Mapped_T)
                    .Add(_dataCache.DI_Column_Translations_T)
                    .Add(_dataCache.DI_Fixed_Value_T)
                    .Add(_dataCache.DI_Column_Scripts_T)
                    .Add(_dataCache.DI_Query_T)
                End With

                ' Export non-Mapping info
                ds.WriteXml(directory & "\Profile_" & Profile_Name & ".xml")
                Return True
            End If

            Return False
        Catch ex As Exception
            Throw
        Finally
            ' Clearing the table collection before Dispose removes the cached tables from this
            ' temporary DataSet, so they can be added to a DataSet again.
            If ds IsNot Nothing Then
                ds.Tables.Clear()
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Checks the local database for any active ODBC data source row. The function has no Return
    ''' for the empty case, so zero rows gives False by default. A query error is rethrown.
    ''' </summary>
    Public Function AreThereActiveOldDBIMappings() As Boolean
        Dim dt As DataTable = Nothing

        Try
            dt = _localData.GetDataTable("SELECT * FROM ODBC_Data_Source_Info_T WHERE DS_Active_BT = 1")
            If dt.Rows.Count > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

End Class
