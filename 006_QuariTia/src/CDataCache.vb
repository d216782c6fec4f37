' Holds one import profile's metadata as in-memory DataTables and writes edits back through a
' CServerData instance. A constructor creates the server object and fills each cache field with a
' schema table. CacheEventProfileData then loads the profile row and its assigned actions by
' Profile_ID. It runs one query per AA_ID for the action-level tables, then one query per FM_ID of
' the loaded fields-mapped rows for the column-level tables. Callers place their edits in the
' *_Changes and *_Final_Changes properties, UpdateDatabase sends a fixed list of tables in a fixed
' order, and ClearCachedProfileData empties rows but keeps the table objects.
Imports EllaNex


'The DataCache class loads data from the data base into DataTables.  Each DataTable  
'in the class resides on the server.  All selecting, updating, deleting, and inserting 
'of data is done locally at the client level with this class.


Public Class CDataCache

    ''' <summary>
    ''' Set once by a constructor and used by every load and update; no method replaces it
    ''' afterwards.
    ''' </summary>
    Private _serverData As CServerData = Nothing
    ''' <summary>
    ''' The profiles and assigned actions fields are reassigned on each load. The nine other base
    ''' tables below are merged into, so rows they already hold are kept.
    ''' </summary>
    Private _profilesTable As DataTable = Nothing
    Private _assignedActionsTable As DataTable = Nothing
    Private _queryTable As DataTable = Nothing
    Private _primaryKeyTable As DataTable = Nothing
    Private _batchImportOptionTable As DataTable = Nothing
    Private _assignedActionsScriptsTable As DataTable = Nothing
    Private _relationshipsTable As DataTable = Nothing
    Private _fieldsMappedTable As DataTable = Nothing
    Private _columnScriptsTable As DataTable = Nothing
    Private _fixedValueTable As DataTable = Nothing
    Private _columnTranslationsTable As DataTable = Nothing
    ''' <summary>
    ''' The *Changes and *FinalChanges fields are set only through their properties. No loader fills
    ''' them, so they stay Nothing until a caller assigns them.
    ''' </summary>
    Private _primaryKeyTableChanges As DataTable = Nothing
    Private _batchImportOptionChanges As DataTable = Nothing
    Private _relationshipsTableChanges As DataTable = Nothing
    Private _fieldsMappedTableChanges As DataTable = Nothing
    Private _columnScriptsTableChanges As DataTable = Nothing
    Private _fixedValueTableChanges As DataTable = Nothing
    Private _columnTranslationsTableChanges As DataTable = Nothing
    ''' <summary>
    ''' Only relationships and column translations have a final-changes slot, and UpdateDatabase
    ''' writes these two instead of their plain change tables.
    ''' </summary>
    Private _relationshipsTableFinalChanges As DataTable = Nothing
    Private _columnTranslationsTableFinalChanges As DataTable = Nothing



    'gets or sets the DI Profiles table.
    Public Property DI_Profiles_T() As DataTable
        Get
            Return _profilesTable
        End Get
        Set(ByVal value As DataTable)
            _profilesTable = value
        End Set
    End Property


    'gets or sets the DI Assigned Actions table.
    Public Property DI_Assigned_Actions_T() As DataTable
        Get
            Return _assignedActionsTable
        End Get
        Set(ByVal value As DataTable)
            _assignedActionsTable = value
        End Set
    End Property


    'gets or sets the DI Query table.
    Public Property DI_Query_T() As DataTable

        Get
            Return _queryTable
        End Get
        Set(ByVal value As DataTable)
            _queryTable = value
        End Set
    End Property


    'gets or sets the DI Primary Key table.  Also keeps track of any and all changes to this table.
    Public Property DI_Primary_Key_T() As DataTable
        Get
            Return _primaryKeyTable
        End Get
        Set(ByVal value As DataTable)
            _primaryKeyTable = value
        End Set
    End Property
    ''' <summary>
    ''' Plain storage for the caller's pending primary key edits. UpdateDatabase sends this table,
    ''' not DI_Primary_Key_T.
    ''' </summary>
    Public Property DI_Primary_Key_T_Changes() As DataTable
        Get
            Return _primaryKeyTableChanges
        End Get
        Set(ByVal value As DataTable)
            _primaryKeyTableChanges = value
        End Set
    End Property


    'gets or sets the DI Batch Import Option table.  Also keeps track of any and all changes to this table.
    Public Property DI_Batch_Import_Options_T() As DataTable
        Get
            Return _batchImportOptionTable
        End Get
        Set(ByVal value As DataTable)
            _batchImportOptionTable = value
        End Set
    End Property
    ''' <summary>
    ''' UpdateDatabase sends this table for batch import options, not the base table loaded from the
    ''' server.
    ''' </summary>
    Public Property DI_Batch_Import_Option_T_Changes() As DataTable
        Get
            Return _batchImportOptionChanges
        End Get
        Set(ByVal value As DataTable)
            _batchImportOptionChanges = value
        End Set
    End Property


    'gets or sets the DI Assigned Actions Scripts table.
    Public Property DI_Assigned_Actions_Scripts_T() As DataTable
        Get
            Return _assignedActionsScriptsTable
        End Get
        Set(ByVal value As DataTable)
            _assignedActionsScriptsTable = value
        End Set
    End Property


    'gets or sets the DI Relationship table.  Also keeps track of any and all changes to this table.
    Public Property DI_Relationships_T() As DataTable
        Get
            Return _relationshipsTable
        End Get
        Set(ByVal value As DataTable)
            _relationshipsTable = value
        End Set
    End Property
    ''' <summary>
    ''' UpdateDatabase does not send this table; for relationships it writes only
    ''' DI_Relationships_T_Final_Changes.
    ''' </summary>
    Public Property DI_Relationships_T_Changes() As DataTable
        Get
            Return _relationshipsTableChanges
        End Get
        Set(ByVal value As DataTable)
            _relationshipsTableChanges = value
        End Set
    End Property
    Public Property DI_Relationships_T_Final_Changes() As DataTable
        Get
            Return _relationshipsTableFinalChanges
        End Get
        Set(ByVal value As DataTable)
            _relationshipsTableFinalChanges = value
        End Set
    End Property


    'gets or sets the DI Fields Mapped table.  Also keeps track of any and all changes to this table.
    Public Property DI_Fields_Mapped_T() As DataTable
        Get
            Return _fieldsMappedTable
        End Get
        Set(ByVal value As DataTable)
            _fieldsMappedTable = value
        End Set
    End Property
    ''' <summary>
    ''' Before UpdateDatabase sends this table, ChangeFieldsMappedRowStateAddedToModified re-marks
    ''' its Added rows as Modified.
    ''' </summary>
    Public Property DI_Fields_Mapped_T_Changes() As DataTable
        Get
            Return _fieldsMappedTableChanges
        End Get
        Set(ByVal value As DataTable)
            _fieldsMappedTableChanges = value
        End Set
    End Property

    'gets or sets the DI Column Scripts table.  Also keeps track of any and all changes to this table.
    Public Property DI_Column_Scripts_T() As DataTable
        Get
            Return _columnScriptsTable
        End Get
        Set(ByVal value As DataTable)
            _columnScriptsTable = value
        End Set
    End Property
    ''' <summary>
    ''' Sent first by UpdateDatabase, ahead of the fields mapped changes that share the same FM_ID
    ''' keys.
    ''' </summary>
    Public Property DI_Column_Scripts_T_Changes() As DataTable
        Get
            Return _columnScriptsTableChanges
        End Get
        Set(ByVal value As DataTable)
            _columnScriptsTableChanges = value
        End Set
    End Property


    'gets or sets the DI Fixed Value table.  Also keeps track of any and all changes to this table.
    Public Property DI_Fixed_Value_T() As DataTable
        Get
            Return _fixedValueTable
        End Get
        Set(ByVal value As DataTable)
            _fixedValueTable = value
        End Set
    End Property
    Public Property DI_Fixed_Value_T_Changes() As DataTable
        Get
            Return _fixedValueTableChanges
        End Get
        Set(ByVal value As DataTable)
            _fixedValueTableChanges = value
        End Set
    End Property


    'gets or sets the DI Column Translations table.  Also keeps track of any and all changes to this table.
    Public Property DI_Column_Translations_T() As DataTable
        Get
            Return _columnTranslationsTable
        End Get
        Set(ByVal value As DataTable)
            _columnTranslationsTable = value
        End Set
    End Property
    ''' <summary>
    ''' As with relationships, UpdateDatabase does not send this slot; it writes the final-changes
    ''' table below instead.
    ''' </summary>
    Public Property DI_Column_Translations_T_Changes() As DataTable
        Get
            Return _columnTranslationsTableChanges
        End Get
        Set(ByVal value As DataTable)
            _columnTranslationsTableChanges = value
        End Set
    End Property
    Public Property DI_Column_Translations_T_Final_Changes() As DataTable
        Get
            Return _columnTranslationsTableFinalChanges
        End Get
        Set(ByVal value As DataTable)
            _columnTranslationsTableFinalChanges = value
        End Set
    End Property


    'Default Constructor.  Connects to the Server.
    Public Sub New()
        ' The schema load runs as soon as the server object exists, so before any profile is
        ' cached the fields hold whatever GetDataTableWithSchema returned.
        _serverData = New CServerData(True)
        LoadCacheDataTableSchemas()
    End Sub


    Public Sub New(ByVal connFilePath As String)
        ' The path is trimmed before use, so a Nothing argument throws here before any server
        ' object is created.
        _serverData = New CServerData(True, connFilePath.Trim)
        LoadCacheDataTableSchemas()
    End Sub


    'Calls the GetDataTableWithSchema function from the CServerData class.
    Public Sub LoadCacheDataTableSchemas()

        ' Each Try in the class only rethrows with a bare Throw, which keeps the original stack
        ' trace. Nothing is recovered, so a failure part way leaves the fields assigned so far in
        ' place.
        Try

            With _serverData
                ' Except for profiles and assigned actions, these schema tables become the merge
                ' targets for the AA_ID and FM_ID loaders.
                DI_Profiles_T = .GetDataTableWithSchema("DI_Profiles_T")
                DI_Assigned_Actions_T = .GetDataTableWithSchema("DI_Assigned_Actions_T")
                DI_Query_T = .GetDataTableWithSchema("DI_Query_T")
                DI_Primary_Key_T = .GetDataTableWithSchema("DI_Primary_Key_T")
                ' The property name is plural but the server table name is singular, the same name
                ' LoadBatchImportOptionTable gives the table later.
                DI_Batch_Import_Options_T = .GetDataTableWithSchema("DI_Batch_Import_Option_T")
                DI_Assigned_Actions_Scripts_T = .GetDataTableWithSchema("DI_Assigned_Actions_Scripts_T")
                DI_Relationships_T = .GetDataTableWithSchema("DI_Relationships_T")
                DI_Fields_Mapped_T = .GetDataTableWithSchema("DI_Fields_Mapped_T")
                DI_Column_Scripts_T = .GetDataTableWithSchema("DI_Column_Scripts_T")
                DI_Fixed_Value_T = .GetDataTableWithSchema("DI_Fixed_Value_T")
                DI_Column_Translations_T = .GetDataTableWithSchema("DI_Column_Translations_T")

            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub


    'Caches the values from the database the client needs to import event profiles.
    Public Sub CacheEventProfileData(ByVal profileID As Integer)

        Try

            ' The order is required. For example, profile 7 with actions AA_ID 3 and 4 and five
            ' fields-mapped rows runs 1 + 1 queries, then 2 for each of six action-level tables,
            ' then 5 for each of three column-level tables: 29 in all.
            LoadProfileTable(profileID)
            ' The next six loaders iterate over this table's rows. If it is Nothing, they leave
            ' their tables as they were.
            LoadAssignedActionsTable(profileID)
            LoadQueryTable()
            LoadPrimayKeyTable()
            LoadBatchImportOptionTable()
            LoadAssignedActionsScriptsTable()
            LoadRelationshipsTable()
            ' Must run before the three FM_ID loaders below, which read the FM_ID column of this
            ' table's rows.
            LoadFieldsMappedTable()
            LoadColumnScriptsTable()
            LoadFixedValueTable()
            LoadColumnTranslationsTable()

        Catch ex As Exception

            Throw

        End Try

    End Sub


    'Clears the values from DataTables that the client uses to import event profiles.
    Public Sub ClearCachedProfileData()

        Try

            ' Only rows are removed; table objects and columns stay, so the next caching pass
            ' merges into the same objects. The change and final-changes tables are not touched.
            If _profilesTable IsNot Nothing Then
                ' Rows.Clear removes the rows outright rather than marking them Deleted. Call this
                ' between profiles, or rows from the earlier profile stay merged in and their
                ' AA_IDs and FM_IDs are queried again.
                _profilesTable.Rows.Clear()
            End If
            If _assignedActionsTable IsNot Nothing Then
                _assignedActionsTable.Rows.Clear()
            End If
            If _queryTable IsNot Nothing Then
                _queryTable.Rows.Clear()
            End If
            If _primaryKeyTable IsNot Nothing Then
                _primaryKeyTable.Rows.Clear()
            End If
            If _batchImportOptionTable IsNot Nothing Then
                _batchImportOptionTable.Rows.Clear()
            End If
            If _assignedActionsScriptsTable IsNot Nothing Then
                _assignedActionsScriptsTable.Rows.Clear()
            End If
            If _relationshipsTable IsNot Nothing Then
                _relationshipsTable.Rows.Clear()
            End If
            If _fieldsMappedTable IsNot Nothing Then
                _fieldsMappedTable.Rows.Clear()
            End If
            If _columnScriptsTable IsNot Nothing Then
                _columnScriptsTable.Rows.Clear()
            End If
            If _fixedValueTable IsNot Nothing Then
                _fixedValueTable.Rows.Clear()
            End If
            If _columnTranslationsTable IsNot Nothing Then
                _columnTranslationsTable.Rows.Clear()
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub


    'Updates the database with any changes (additions, deletions, and updates) that were made themetadata tables.
    Public Sub UpdateDatabase(Optional ByRef sqlConnection As SqlClient.SqlConnection = Nothing, _
                              Optional ByRef sqlTransaction As SqlClient.SqlTransaction = Nothing)

        ' The connection and transaction are passed ByRef straight through to every
        ' UpdateDBDataTable call. When they are omitted, each call receives Nothing.
        Try

            ' Both row-state conversions run before any write, so the fields mapped change table
            ' and the assigned actions table are sent with their new rows marked Modified.
            ChangeFieldsMappedRowStateAddedToModified()
            ChangeAssignedActionsRowStateAddedToModified()

            With _serverData

                ' Writes follow this order: column scripts, fixed values, final column
                ' translations, fields mapped, scripts, queries, primary keys, batch options,
                ' final relationships, and assigned actions last. Reordering changes the sequence
                ' of database writes.
                .UpdateDBDataTable(_columnScriptsTableChanges, sqlConnection, sqlTransaction)
                .UpdateDBDataTable(_fixedValueTableChanges, sqlConnection, sqlTransaction)
                .UpdateDBDataTable(_columnTranslationsTableFinalChanges, sqlConnection, sqlTransaction)


                .UpdateDBDataTable(_fieldsMappedTableChanges, sqlConnection, sqlTransaction)

                ' The assigned actions scripts, query and assigned actions tables are sent as the
                ' live cache tables. The others are sent as caller-supplied change tables.
                .UpdateDBDataTable(_assignedActionsScriptsTable, sqlConnection, sqlTransaction)
                .UpdateDBDataTable(_queryTable, sqlConnection, sqlTransaction)
                .UpdateDBDataTable(_primaryKeyTableChanges, sqlConnection, sqlTransaction)
                .UpdateDBDataTable(_batchImportOptionChanges, sqlConnection, sqlTransaction)
                .UpdateDBDataTable(_relationshipsTableFinalChanges, sqlConnection, sqlTransaction)

                ' Sent last, after ChangeAssignedActionsRowStateAddedToModified has converted its
                ' Added rows.
                .UpdateDBDataTable(_assignedActionsTable, sqlConnection, sqlTransaction)


            End With

        Catch ex As Exception

            Throw

        End Try

    End Sub


    'Loads a DI Profile based on the profilID.
    Private Sub LoadProfileTable(ByVal profileID As Integer)

        Try

            ' profileID is an Integer, so only digits are concatenated; 42 gives "... WHERE
            ' Profile_ID = 42". The result replaces the field, dropping the schema table set at
            ' construction.
            _profilesTable = _serverData.GetDataTable("SELECT * FROM DI_Profiles_T WHERE Profile_ID = " & profileID)

            ' A Nothing result leaves the field Nothing, and every AA_ID loader then skips its
            ' work.
            If _profilesTable IsNot Nothing Then
                _profilesTable.TableName = "DI_Profiles_T"
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub


    'Loads a DI Assigned Actions Table based on a profileID.
    Private Sub LoadAssignedActionsTable(ByVal profileID As Integer)

        Try

            ' Replaces the field like the profile load. Each AA_ID loader and
            ' ChangeAssignedActionsRowStateAddedToModified read this table.
            _assignedActionsTable = _serverData.GetDataTable("SELECT * FROM DI_Assigned_Actions_T WHERE Profile_ID = " & profileID)

            If _assignedActionsTable IsNot Nothing Then
                _assignedActionsTable.TableName = "DI_Assigned_Actions_T"
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub


    'Loads a DI Query Table based on an AA_ID.
    Private Sub LoadQueryTable()
        Dim dt As DataTable = Nothing

        Try

            ' With no assigned actions loaded, the query table keeps whatever it held before: the
            ' schema table or rows from an earlier pass.
            If _assignedActionsTable IsNot Nothing Then

                For Each dr As DataRow In _assignedActionsTable.Rows

                    ' One round trip per assigned action, with that row's AA_ID concatenated into
                    ' the SQL text.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Query_T WHERE AA_ID = " & dr("AA_ID"))
                    If dt IsNot Nothing Then
                        ' The first result is copied so the cache does not share the per-row table
                        ' that Finally disposes. Later results are merged, matching rows by
                        ' primary key when the table has one and appending them otherwise.
                        If _queryTable Is Nothing Then
                            _queryTable = dt.Copy
                        Else
                            _queryTable.Merge(dt)
                        End If
                    End If

                Next

                If _queryTable IsNot Nothing Then
                    _queryTable.TableName = "DI_Query_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally
            ' Finally runs both on success and on rethrow, and disposes the table from the last
            ' iteration. The cache is unaffected because it holds a copy or merged rows.
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try

    End Sub


    'Loads a DI Primary Key Table based on an AA_ID.
    Private Sub LoadPrimayKeyTable()
        Dim dt As DataTable = Nothing

        Try

            ' Reads the same assigned actions rows as the query loader, so the primary key rows
            ' cover the same set of AA_IDs.
            If _assignedActionsTable IsNot Nothing Then

                For Each dr As DataRow In _assignedActionsTable.Rows

                    dt = _serverData.GetDataTable("SELECT * FROM DI_Primary_Key_T WHERE AA_ID = " & dr("AA_ID"))

                    If dt IsNot Nothing Then
                        ' After construction this field usually already holds the schema table, so
                        ' the Merge branch is the common path and Copy applies only when the
                        ' schema load gave Nothing.
                        If _primaryKeyTable Is Nothing Then
                            _primaryKeyTable = dt.Copy
                        Else
                            _primaryKeyTable.Merge(dt)
                        End If
                    End If

                Next

                ' UpdateDatabase writes primary keys from DI_Primary_Key_T_Changes, so this cached
                ' table serves reading and as a source for the caller's edits.
                If _primaryKeyTable IsNot Nothing Then
                    _primaryKeyTable.TableName = "DI_Primary_Key_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try

    End Sub


    'Loads a DI Batch Import Option Table based on an AA_ID.
    Private Sub LoadBatchImportOptionTable()
        Dim dt As DataTable = Nothing

        Try

            If _assignedActionsTable IsNot Nothing Then

                For Each dr As DataRow In _assignedActionsTable.Rows

                    ' Uses the singular server table name, the same one the schema load passes for
                    ' DI_Batch_Import_Options_T.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Batch_Import_Option_T WHERE AA_ID = " & dr("AA_ID"))

                    If dt IsNot Nothing Then
                        If _batchImportOptionTable Is Nothing Then
                            _batchImportOptionTable = dt.Copy
                        Else
                            _batchImportOptionTable.Merge(dt)
                        End If
                    End If

                Next

                If _batchImportOptionTable IsNot Nothing Then
                    _batchImportOptionTable.TableName = "DI_Batch_Import_Option_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Loads a DI Assigned Actions Scripts Table based on an AA_ID.
    Private Sub LoadAssignedActionsScriptsTable()
        Dim dt As DataTable = Nothing

        Try

            If _assignedActionsTable IsNot Nothing Then

                For Each dr As DataRow In _assignedActionsTable.Rows

                    ' This table is later sent as-is by UpdateDatabase, so rows added or edited
                    ' here are written directly.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Assigned_Actions_Scripts_T WHERE AA_ID = " & dr("AA_ID"))

                    If dt IsNot Nothing Then
                        If _assignedActionsScriptsTable Is Nothing Then
                            _assignedActionsScriptsTable = dt.Copy
                        Else
                            _assignedActionsScriptsTable.Merge(dt)
                        End If
                    End If

                Next

                If _assignedActionsScriptsTable IsNot Nothing Then
                    _assignedActionsScriptsTable.TableName = "DI_Assigned_Actions_Scripts_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Loads a DI Relationship Table based on an AA_ID.
    Private Sub LoadRelationshipsTable()
        Dim dt As DataTable = Nothing

        Try

            If _assignedActionsTable IsNot Nothing Then

                For Each dr As DataRow In _assignedActionsTable.Rows

                    ' Relationships are loaded per AA_ID here, but they are written back only from
                    ' the final-changes table.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Relationships_T WHERE AA_ID = " & dr("AA_ID"))

                    If dt IsNot Nothing Then
                        If _relationshipsTable Is Nothing Then
                            _relationshipsTable = dt.Copy
                        Else
                            _relationshipsTable.Merge(dt)
                        End If
                    End If

                Next

                If _relationshipsTable IsNot Nothing Then
                    _relationshipsTable.TableName = "DI_Relationships_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Loads a DI Fields Mapped Table based on an AA_ID.
    Private Sub LoadFieldsMappedTable()
        Dim dt As DataTable = Nothing

        Try

            If _assignedActionsTable IsNot Nothing Then

                For Each dr As DataRow In _assignedActionsTable.Rows

                    ' The FM_ID values that the three column-level loaders query by come from the
                    ' rows merged here.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Fields_Mapped_T WHERE AA_ID = " & dr("AA_ID"))

                    If dt IsNot Nothing Then
                        ' Because rows are merged rather than replaced, any fields-mapped rows
                        ' left from an earlier pass are also used as FM_ID sources below.
                        If _fieldsMappedTable Is Nothing Then
                            _fieldsMappedTable = dt.Copy
                        Else
                            _fieldsMappedTable.Merge(dt)
                        End If
                    End If

                Next

                If _fieldsMappedTable IsNot Nothing Then
                    _fieldsMappedTable.TableName = "DI_Fields_Mapped_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Loads a DI Column Scripts Table based on an FM_ID.
    Private Sub LoadColumnScriptsTable()
        Dim dt As DataTable = Nothing

        Try

            ' If LoadFieldsMappedTable produced no table, all three column-level tables keep their
            ' earlier contents.
            If _fieldsMappedTable IsNot Nothing Then

                For Each dr As DataRow In _fieldsMappedTable.Rows

                    ' One query per fields-mapped row; two rows with FM_ID 8 and 9 give two
                    ' queries whose results are merged into one table.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Column_Scripts_T WHERE FM_ID = " & dr("FM_ID"))

                    If dt IsNot Nothing Then
                        If _columnScriptsTable Is Nothing Then
                            _columnScriptsTable = dt.Copy
                        Else
                            _columnScriptsTable.Merge(dt)
                        End If
                    End If

                Next

                If _columnScriptsTable IsNot Nothing Then
                    _columnScriptsTable.TableName = "DI_Column_Scripts_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Loads a DI Fixed Value Table based on an FM_ID.
    Private Sub LoadFixedValueTable()
        Dim dt As DataTable = Nothing

        Try

            If _fieldsMappedTable IsNot Nothing Then

                For Each dr As DataRow In _fieldsMappedTable.Rows

                    ' Same per-FM_ID fan-out as column scripts; UpdateDatabase writes fixed values
                    ' from DI_Fixed_Value_T_Changes.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Fixed_Value_T WHERE FM_ID = " & dr("FM_ID"))

                    If dt IsNot Nothing Then
                        If _fixedValueTable Is Nothing Then
                            _fixedValueTable = dt.Copy
                        Else
                            _fixedValueTable.Merge(dt)
                        End If
                    End If

                Next

                If _fixedValueTable IsNot Nothing Then
                    _fixedValueTable.TableName = "DI_Fixed_Value_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Loads a DI Column Translations Table based on an FM_ID.
    Private Sub LoadColumnTranslationsTable()
        Dim dt As DataTable = Nothing

        Try

            If _fieldsMappedTable IsNot Nothing Then

                For Each dr As DataRow In _fieldsMappedTable.Rows

                    ' Translations are loaded here, but only the final-changes table is written
                    ' back by UpdateDatabase.
                    dt = _serverData.GetDataTable("SELECT * FROM DI_Column_Translations_T WHERE FM_ID = " & dr("FM_ID"))

                    If dt IsNot Nothing Then
                        If _columnTranslationsTable Is Nothing Then
                            _columnTranslationsTable = dt.Copy
                        Else
                            _columnTranslationsTable.Merge(dt)
                        End If
                    End If

                Next

                If _columnTranslationsTable IsNot Nothing Then
                    _columnTranslationsTable.TableName = "DI_Column_Translations_T"
                End If

            End If

        Catch ex As Exception
            Throw
        Finally

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

        End Try
    End Sub


    'Changes the added row state in the Fields Mapped Table to a modified row state.
    Private Sub ChangeFieldsMappedRowStateAddedToModified()

        Try

            ' Only the caller's change table is adjusted; the cached DI_Fields_Mapped_T keeps its
            ' Added rows.
            If _fieldsMappedTableChanges IsNot Nothing Then
                For Each dr As DataRow In _fieldsMappedTableChanges.Rows
                    ' Rows that are Unchanged, Modified or Deleted pass through untouched.
                    ' Changing row state adds or removes no rows, so the For Each enumeration is
                    ' unaffected.
                    If dr.RowState = DataRowState.Added Then
                        ' AcceptChanges must come first because SetModified throws unless the row
                        ' is Unchanged. The row goes from Added to Unchanged, with original values
                        ' equal to current ones, and then to Modified.
                        dr.AcceptChanges()
                        dr.SetModified()
                    End If
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub


    'Changes the added row state in the Assigned Actions Table to a modified row state.
    Private Sub ChangeAssignedActionsRowStateAddedToModified()

        Try

            ' Works on the live assigned actions table, the same table UpdateDatabase sends last.
            If _assignedActionsTable IsNot Nothing Then
                For Each dr As DataRow In _assignedActionsTable.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr.AcceptChanges()
                        ' After this call the row's RowState is Modified, so UpdateDBDataTable
                        ' receives it as a changed row, not as an Added one.
                        dr.SetModified()
                    End If
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
