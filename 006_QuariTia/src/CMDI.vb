Imports log4net
Imports Interfaces.CInterfaces

''' <summary>
''' COM hosts reach this class only through late binding (IDispatch). ExecuteEnhancedDBI is the
''' entry point: it finds the event profile, runs each assigned action, and leaves the generated
''' SQL, XML and flags in the read-only properties for the host to read afterwards. Values the host
''' supplies, such as ProfileIDToExecute, AccountPromptLevel and FromWebView, must be set before
''' that call.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)> _
Public Class CMDI


#Region "Public Enums"
    ''' <summary>
    ''' Controls how FinishSelectSQLStatement compares the search value with the Search By column.
    ''' AnyPartOfField produces LIKE '%value%', StartOfField produces LIKE 'value%', and WholeField
    ''' produces an equality test. WholeField is the default that ExecuteEnhancedDBI uses when the
    ''' caller passes nothing.
    ''' </summary>
    Public Enum MatchBy As Integer
        AnyPartOfField = 0
        StartOfField = 1
        WholeField = 2
    End Enum

#End Region


#Region " Private Enums "

    ''' <summary>
    ''' Kind of action currently running, held in _action. CreateFinalResultsDataTable,
    ''' LoadFinalResultsDataTableValues, the translation and script lookups, and
    ''' ExecuteSQLStatementOnServer all branch on it, so it has to be set before any of them runs.
    ''' Script makes ExecuteSQLStatementOnServer execute nothing.
    ''' </summary>
    Private Enum SQLType As Integer
        SQLSelect = 0
        SQLInsert = 1
        SQLUpdate = 2
        Script = 3
    End Enum
    ''' <summary>
    ''' Passed to CScripting.CompileScript by the three Get...ScriptObject methods. It is this
    ''' class's own enum, separate from CScripting.ScriptType, which is what LoadScriptData
    ''' receives.
    ''' </summary>
    Private Enum ScriptType As Integer
        ColumnScript = 1
        ActionScript = 2
        ExecuteAndForget = 3
    End Enum

#End Region

#Region "Members"
    ''' <summary>
    ''' Connection to the configuration database, created in the constructors. Every profile,
    ''' mapping, translation, fixed-value and script query goes through it, and the source SELECT of
    ''' DB Insert and DB Update actions also runs on it.
    ''' </summary>
    Private _localData As CServerData = Nothing
    ''' <summary>
    ''' Profile lookups: finds the active profile assigned to an event, or loads a batch profile by
    ''' ID.
    ''' </summary>
    Private _profile As CProfile = Nothing
    ''' <summary>
    ''' Path of the assembly last compiled by GetScriptObject; it is overwritten on each
    ''' ExecuteAndForget script.
    ''' </summary>
    Private _holdPath As String = ""
    ''' <summary>
    ''' Description of the action in progress. It is set at the top of each pass through the action
    ''' loop and is used only in log text.
    ''' </summary>
    Private _actionDescription As String = ""
    ''' <summary>
    ''' Fixed output files. Each run of an action overwrites its file through DataSet.WriteXml. The
    ''' DB Select file is skipped when FromWebView was set True; the insert, update and exception
    ''' files are always written when their branch is reached.
    ''' </summary>
    Private Const XML_DBSELECT_RESULTS_PATH As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\Results\EDBI_DBSelect.xml"
    Private Const XML_DBINSERT_RESULTS_PATH As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\Results\EDBI_DBInsert.xml"
    Private Const XML_DBUPDATE_RESULTS_PATH As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\Results\EDBI_DBUpdate.xml"
    Private Const XML_EXPORT_EXCEPTIONS_PATH As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\Results\EDBI_Export_Exceptions.xml"
    Private Const XML_UPDATE_EXCEPTION_PATH As String = "C:\PRIVARIA Intl\Dlls\EnhancedDBI\Results\EDBI_Update_Exception.xml"
    ''' <summary>
    ''' Default log4net configuration. New() uses it, and so does the second constructor when its
    ''' logConfigFile argument is blank.
    ''' </summary>
    Private configFile As New IO.FileInfo("C:\PRIVARIA Intl\Dlls\EnhancedDBI\Log\EDBI_LOG_CONFIG.xml")
    Private _log As ILog = LogManager.GetLogger(GetType(CMDI))

#End Region


#Region "Private variables"
    'Shared variables to be populated by Form or DLLs hosting this library
    Private _colArrayList As ArrayList = Nothing
    ''' <summary>
    ''' Set only for events equal to one of the three DatabaseEventInterval values, during a DB
    ''' Select action. It becomes 1 when BI_Option_IN is null and otherwise keeps the value stored
    ''' by the last such run.
    ''' </summary>
    Private _batchImportOption As Integer = 0 'Abort=0; Skip=1
    Private _eventProfileName As String = ""
    ''' <summary>
    ''' Filled through AccountPromptLevel. When it is above 0 and event 4 is searched with a Search
    ''' By name, FinishSelectSQLStatement appends a level condition. It may also replace this field
    ''' with the translated level, which then stays for later calls.
    ''' </summary>
    Private _acctPromptLevel As Integer = 0
    ''' <summary>
    ''' Must be set above 0 before ExecuteEnhancedDBI runs events 6 to 11. Those events skip the
    ''' active-profile lookup and load this profile ID directly.
    ''' </summary>
    Private _profileIDToExecute As Integer = 0
    ''' <summary>
    ''' Current action kind (see SQLType). It is written at the start of each action branch and read
    ''' by most private helpers.
    ''' </summary>
    Private _action As SQLType

    ''' <summary>
    ''' Set to True by SetTransactionMappingFlags for events 1 and 2. Nothing in this class sets
    ''' them back to False, so they stay True for later calls on the same instance.
    ''' </summary>
    Private _shipmentMapped As Boolean = False
    Private _shipToMapped As Boolean = False
    Private _shipFromMapped As Boolean = False
    Private _packageMapped As Boolean = False
    Private _commodityMapped As Boolean = False
    Private _documentMapped As Boolean = False
    ''' <summary>
    ''' Cleared when a DB Insert action starts. It is set True when some results rows failed to
    ''' insert and were written to the exceptions file.
    ''' </summary>
    Private _insertError As Boolean = False
    ''' <summary>
    ''' ADO recordset text built by LoadAdoRecordset for the last DB Select. A later failed
    ''' conversion leaves the previous text in place.
    ''' </summary>
    Private _adoRecordset As String = String.Empty
    ''' <summary>
    ''' When True, DB Select still builds and returns its XML string but does not write the results
    ''' file.
    ''' </summary>
    Private _webView As Boolean = False

    ''' <summary>
    ''' Hold the last SQL text and XML produced by each action kind, so a host can inspect them
    ''' through the DBSelect_, DBInsert_ and DBUpdate_ properties. Each is overwritten by the next
    ''' run of the same kind and is not cleared between calls.
    ''' </summary>
    Private _dbSelect_SQLSelect As String = String.Empty
    Private _dbSelect_SelectXML As String = String.Empty
    Private _dbInsert_SQLSelect As String = String.Empty
    Private _dbInsert_SelectXML As String = String.Empty
    ''' <summary>
    ''' A new list is created for each DB Insert action. It holds every generated INSERT, including
    ''' the ones that then failed to execute.
    ''' </summary>
    Private _dbInsert_SQLInsert As ArrayList = Nothing
    Private _dbInsert_ExeptionXML As String = String.Empty
    Private _dbUpdate_SQLSelect As String = String.Empty
    Private _dbUpdate_SelectXML As String = String.Empty
    Private _dbUpdate_SQLUpdate As String = String.Empty
    Private _dbUpdate_ExceptionXML As String = String.Empty


#End Region

#Region "Shared Properties"
    ''' <summary>
    ''' Batch import option recorded by the last DB Select that ran for one of the
    ''' DatabaseEventInterval events.
    ''' </summary>
    Public ReadOnly Property BatchImportOption() As Integer
        Get
            Return _batchImportOption
        End Get
    End Property
    ''' <summary>
    ''' Name of the profile found by the most recent ExecuteEnhancedDBI call; it keeps its earlier
    ''' value if that call failed before finding one.
    ''' </summary>
    Public ReadOnly Property EventProfileName() As String
        Get
            Return _eventProfileName
        End Get
    End Property
    ''' <summary>
    ''' The property is typed String but stored in an Integer field, so VB converts the text on
    ''' assignment. Text that is not a number raises InvalidCastException here rather than later.
    ''' </summary>
    Public WriteOnly Property AccountPromptLevel() As String
        Set(ByVal Value As String)
            _acctPromptLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only by the batch-event branch (events 6 to 11) of ExecuteEnhancedDBI.
    ''' </summary>
    Public WriteOnly Property ProfileIDToExecute() As Integer
        Set(ByVal Value As Integer)
            _profileIDToExecute = Value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the DB Select results file only. The insert, update and exception files have their
    ''' own constants and no property.
    ''' </summary>
    Public ReadOnly Property XMLResultsPath() As String
        Get
            Return XML_DBSELECT_RESULTS_PATH
        End Get
    End Property

    Public ReadOnly Property ShipmentMapped() As Boolean
        Get
            Return _shipmentMapped
        End Get
    End Property

    Public ReadOnly Property ShipToMapped() As Boolean
        Get
            Return _shipToMapped
        End Get
    End Property

    Public ReadOnly Property ShipFromMapped() As Boolean
        Get
            Return _shipFromMapped
        End Get
    End Property

    Public ReadOnly Property PackageMapped() As Boolean
        Get
            Return _packageMapped
        End Get
    End Property

    Public ReadOnly Property CommodityMapped() As Boolean
        Get
            Return _commodityMapped
        End Get
    End Property

    Public ReadOnly Property DocumentMapped() As Boolean
        Get
            Return _documentMapped
        End Get
    End Property

    ''' <summary>
    ''' True when the last DB Insert action left failed rows in the exceptions file.
    ''' </summary>
    Public ReadOnly Property DBInsertError() As Boolean
        Get
            Return _insertError
        End Get
    End Property

    ''' <summary>
    ''' Empty until a DB Select succeeds in converting its DataSet.
    ''' </summary>
    Public ReadOnly Property AdoRecordset() As String
        Get
            Return _adoRecordset
        End Get
    End Property

    ''' <summary>
    ''' Affects only whether the DB Select results file is written; the insert and update files are
    ''' always written.
    ''' </summary>
    Public WriteOnly Property FromWebView() As Boolean
        Set(ByVal Value As Boolean)
            _webView = Value
        End Set
    End Property

    Public ReadOnly Property DBSelect_SQLSelect() As String
        Get
            Return _dbSelect_SQLSelect
        End Get
    End Property

    Public ReadOnly Property DBSelect_SelectXML() As String
        Get
            Return _dbSelect_SelectXML
        End Get
    End Property

    Public ReadOnly Property DBInsert_SQLSelect() As String
        Get
            Return _dbInsert_SQLSelect
        End Get
    End Property

    Public ReadOnly Property DBInsert_SelectXML() As String
        Get
            Return _dbInsert_SelectXML
        End Get
    End Property

    ''' <summary>
    ''' Nothing until the first DB Insert action builds its statements.
    ''' </summary>
    Public ReadOnly Property DBInsert_SQLInsert() As ArrayList
        Get
            Return _dbInsert_SQLInsert
        End Get
    End Property

    ''' <summary>
    ''' Holds only the rows whose INSERT failed, as XML under an ExportExceptions root.
    ''' </summary>
    Public ReadOnly Property DBInsert_ExceptionXML() As String
        Get
            Return _dbInsert_ExeptionXML
        End Get
    End Property

    Public ReadOnly Property DBUpdate_SQLSelect() As String
        Get
            Return _dbUpdate_SQLSelect
        End Get
    End Property

    Public ReadOnly Property DBUpdate_SelectXML() As String
        Get
            Return _dbUpdate_SelectXML
        End Get
    End Property

    Public ReadOnly Property DBUpdate_SQLUpdate() As String
        Get
            Return _dbUpdate_SQLUpdate
        End Get
    End Property

    ''' <summary>
    ''' This property MAY exist in a future release.DO NOT use it
    ''' </summary>
    Public ReadOnly Property DBUpdate_ExceptionXML() As String
        Get
            Return _dbUpdate_ExceptionXML
        End Get
    End Property


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Configures log4net's default repository from the fixed configuration file, then creates the
    ''' data and profile objects with their default connection settings. Every new instance repeats
    ''' the logging configuration.
    ''' </summary>
    Public Sub New()
        log4net.Config.XmlConfigurator.Configure(configFile)
        _localData = New CServerData(True)
        _profile = New CProfile
    End Sub


    ''' <summary>
    ''' A blank logConfigFile falls back to the default file. logConfigFile must not be Nothing,
    ''' because Trim is called on it. The same trimmed connFilePath is handed to both the data
    ''' object and the profile object.
    ''' </summary>
    Public Sub New(ByVal logConfigFile As String, Optional ByVal connFilePath As String = "")
        If logConfigFile.Trim <> String.Empty Then
            log4net.Config.XmlConfigurator.Configure(New IO.FileInfo(logConfigFile))
        Else
            log4net.Config.XmlConfigurator.Configure(configFile)
        End If
        _localData = New CServerData(True, connFilePath.Trim())
        _profile = New CProfile(connFilePath.Trim())
    End Sub

    ''' <summary>
    ''' Returns the profile object's answer unchanged. Any error is logged here and rethrown to the
    ''' caller.
    ''' </summary>
    Public Function IsEventActive(ByVal eventID As Integer) As Boolean
        Try
            If _profile.IsEventActive(eventID) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _log.Error("An error occurred while checking if Event has an active Event Profile.", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' True only when the event has an active profile and that profile maps searchByName for the
    ''' SELECT action (Action_ID = 1). Literal empty strings are passed for the ByRef outputs
    ''' because only the yes/no answer is needed.
    ''' </summary>
    Public Function IsSearchByColumnMapped(ByVal eventID As Integer, ByVal searchByName As String) As Boolean
        Dim assignedProfileID As Integer = 0
        Try
            If Not _profile.GetActiveProfileAssignedToEvent(eventID, assignedProfileID, "", "", "NOLOCK") Then
                Return False
            End If
            If Not GetColumnNameFromSearchByName(eventID, assignedProfileID, searchByName, "", "", "") Then
                Return False
            End If
            _log.Debug("Search By field mapped in Event Profile.")
            Return True
        Catch ex As Exception
            _log.Error("An error occurred while validating if Search By field is mapped in Event Profile.", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This method is created to figure out if the cutomer has any old style mappings
    ''' </summary>
    ''' <returns>true indicates there are active old style mappings where as false indicates no mappings</returns>
    Public Function AreThereActiveOldDBIMappings() As Boolean
        Dim oldMappingData As DataTable = Nothing
        Try
            ' Any row with DS_Active_BT = 1 in the older data source table counts. The Finally
            ' block disposes the table whether the check succeeds or throws.
            oldMappingData = _localData.GetDataTable("SELECT * FROM ODBC_Data_Source_Info_T WHERE DS_Active_BT = 1")
            If oldMappingData.Rows.Count > 0 Then
                _log.Debug("Active mappings found for the original DBI.")
                Return True
            Else
                _log.Debug("No active mappings found for the original DBI.")
                Return False
            End If
        Catch ex As Exception
            _log.Error("An error occurred while checking if there are any active mappings for the original DBI.", ex)
            Throw
        Finally
            If Not oldMappingData Is Nothing Then
                oldMappingData.Dispose()
                oldMappingData = Nothing
            End If
        End Try
    End Function


    Public Function ExecuteEnhancedDBI(ByVal eventID As Integer, ByVal keyValue As String, ByRef xmlResultOutput As String, Optional ByVal searchBy As String = "", Optional ByVal matchBy As MatchBy = MatchBy.WholeField) As Boolean

        Dim eventProfileID As Integer = 0
        Dim eventProfileName As String = ""
        Dim eventName As String = ""

        'Variables for Action configurations
        Dim actionConfigurations As DataTable = Nothing
        Dim assignedActionID As Integer = 0
        Dim columnsMapped As DataTable = Nothing
        Dim columnTranslations As DataTable = Nothing
        Dim defaultValues As DataTable = Nothing

        'Query related variables
        Dim sqlSelect As String = ""
        Dim sqlInsert As String = ""
        Dim sqlUpdate As String = ""

        Dim resultSet As DataTable = Nothing
        Dim resultsTable As DataTable = Nothing

        Try

            _log.Debug("Request to Execute Event Profile for Event ID [" & eventID.ToString & "]")

            'Get Profile name being executed
            Select Case eventID
                'Batch Imports & Exports
                Case 6, 7, 8, 9, 10, 11
                    ' Batch events need a profile ID set beforehand. Without one, the call warns
                    ' and returns False before any action runs.
                    If _profileIDToExecute > 0 Then
                        eventProfileID = _profileIDToExecute
                        ' A failed load ends the call. The profile name is read from the profile
                        ' object only after a successful load.
                        If Not _profile.LoadEventProfileObject(eventProfileID) Then
                            'Errors encountered while loading Profile object
                            Return False
                        Else
                            _eventProfileName = _profile.Profile_Name
                        End If
                    Else
                        _log.Warn("Profile ID not passed into method call for Batch Import/Export Event.")
                        Return False
                    End If

                'All other Events
                Case Else
                    ' On success, eventProfileID and eventProfileName come back through ByRef
                    ' arguments. 'NOLOCK' is passed through to the lookup unchanged.
                    If Not _profile.GetActiveProfileAssignedToEvent(eventID, eventProfileID, eventProfileName, eventName, "NOLOCK") Then
                        Return False
                    Else
                        _eventProfileName = eventProfileName
                    End If
            End Select

            _log.Info("Event Profile to execute: " & _eventProfileName)

            'Get Actions that need to be executed as part of Event Profile
            actionConfigurations = _localData.GetDataTable("SELECT * FROM vwEDBI_AssignedActionsToExecute WITH(READPAST) WHERE Profile_ID = " & eventProfileID)
            ' READPAST is a SQL Server table hint: rows locked by other sessions are skipped
            ' instead of waited for. A profile with no assigned actions returns False, the same
            ' value a failed action produces.
            If actionConfigurations.Rows.Count > 0 Then
                _log.Info("Event Profile has " & actionConfigurations.Rows.Count & " action(s) configured.")
            Else
                'If no Actions found, then there is no need to proceed further.
                _log.Warn("No actions found to execute.")
                Return False
            End If

            'Loop through the Actions and execute corressponding Action type
            For Each row As DataRow In actionConfigurations.Rows

                ' AA_ID identifies this profile's assignment of the action. Every mapping,
                ' translation, fixed-value and script lookup below is keyed on it.
                assignedActionID = row("AA_ID")
                _actionDescription = row("Action_Desc_VC")

                ' Action_ID chooses the branch. A value that matches none of the four action types
                ' is skipped without error, and the loop moves on.
                Select Case row("Action_ID")

                    'Select Action selected - Uses a SELECT SQL Statement
                    Case CInherits.ActionType.DBSelect
                        ' _action is set first because the helpers called below choose column
                        ' names, translation direction and the statement type from it.
                        _action = SQLType.SQLSelect
                        _log.Info("Event Profile - " & _eventProfileName & ": Executing action '" & _actionDescription & "'.")

                        'Retrieve columns mapped to Action
                        columnsMapped = _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedToAction WITH(READPAST) WHERE AA_ID = " & assignedActionID)
                        ' A DB Select with no mapped columns stops the whole profile with False.
                        If columnsMapped.Rows.Count <= 0 Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No columns mapped.")
                            Return False
                        End If

                        ' Only these three events record the action row's batch import option, for
                        ' the host to read through BatchImportOption.
                        If eventID = CInherits.DatabaseEventInterval.Date OrElse eventID = CInherits.DatabaseEventInterval.DateTime OrElse eventID = CInherits.DatabaseEventInterval.Number Then
                            'tracks if this is a Batch Import Event.. if yes, then, what option (skip record or terminate Event Profile )
                            If Not IsDBNull(row("BI_Option_IN")) Then
                                _batchImportOption = CInt(row("BI_Option_IN"))
                            Else
                                _batchImportOption = 1
                            End If
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Batch Import Option - " & _batchImportOption.ToString)
                        End If

                        'Set information regarding mappings for transaction records
                        SetTransactionMappingFlags(eventID, columnsMapped)

                        'Get column translations
                        columnTranslations = _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedColumnTranslations WITH(READPAST) WHERE AA_ID = " & assignedActionID)
                        ' When this table is empty, LoadFinalResultsDataTableValues skips
                        ' translation altogether. The default values below are then not consulted
                        ' either, because they are reached only through ProcessColumnTranslations.
                        If columnTranslations.Rows.Count > 0 Then
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column Translations configured for this action.")
                        Else
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No Column Translations configured for this action.")
                        End If

                        'Get "default" values for columns that may be translatable
                        defaultValues = _localData.GetDataTable("SELECT * FROM vwODBCDefaultValues WHERE Export_Table_Name_VC <> ''")
                        ' The default values query has no AA_ID filter, so every action loads the
                        ' same rows. Only a DB Select uses them, to validate values of columns
                        ' named in Import_Column_Name_VC.
                        If defaultValues.Rows.Count <= 0 Then
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No G2 Default Values found.")
                        End If

                        'Get SQL Query configured for Action
                        sqlSelect = row("SELECT_SQL_TX")

                        ' An empty stored SELECT skips both execution and
                        ' FinishSelectSQLStatement. LoadFinalResultsDataTableValues then gets
                        ' resultSet as it currently stands; when that is Nothing, it builds one
                        ' row holding only the fixed values.
                        If sqlSelect <> "" Then

                            ' The query is rewritten in place through ByRef. Before any
                            ' placeholder is replaced, _colArrayList is also refilled from the
                            ' template's column list. LoadFinalResultsDataTableValues later
                            ' matches that list by position against resultSet's columns.
                            If Not FinishSelectSQLStatement(searchBy, matchBy, keyValue, sqlSelect, row, eventID, columnTranslations) Then
                                _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while generating SQL Select Statement.")
                                Return False
                            End If

                            'Execute the select sql statement on the Data Source
                            If Not ExecuteSQLStatementOnServer(sqlSelect, row, resultSet) Then
                                _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while executing SQL Select Statement on Data Source.")
                                Return False
                            End If

                            ' Stored only after a successful execution, so DBSelect_SQLSelect
                            ' keeps the previous statement when this one fails.
                            _dbSelect_SQLSelect = sqlSelect
                        End If

                        'Create the final results Data Table
                        resultsTable = CreateFinalResultsDataTable(columnsMapped)

                        'Load values into Final Results DataTable
                        If Not LoadFinalResultsDataTableValues(assignedActionID, resultsTable, resultSet, columnsMapped, columnTranslations, defaultValues) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while populating Final Results Data Table.")
                            Return False
                        End If
                        ' Marks every loaded row as Unchanged before the action script receives
                        ' the table.
                        resultsTable.AcceptChanges()

                        'See if there is an Action script to execute based on result set
                        If Not ExecuteActionScript(assignedActionID, resultsTable) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while executing Action Script against Results DataTable.")
                            Return False
                        End If

                        'Load DataSet, Write DataSet to XML and return output
                        Dim ds As New DataSet("EnhancedDBI")
                        ' Adding the table to a DataSet named EnhancedDBI gives WriteXml and
                        ' GetXml an EnhancedDBI root element around the rows.
                        ds.Tables.Add(resultsTable)
                        ' _webView suppresses only the file; the XML string below is built either
                        ' way.
                        If Not _webView Then ds.WriteXml(XML_DBSELECT_RESULTS_PATH)
                        _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Results Data Table written out in XML File.")
                        xmlResultOutput = ds.GetXml()

                        'send the Ado Recordset back
                        If LoadAdoRecordset(ds) = False Then
                            ' When the ADO conversion fails, xmlResultOutput is blanked, even
                            ' though the results file may already have been written.
                            xmlResultOutput = String.Empty
                        End If
                        ' Takes the same value as xmlResultOutput, so it is empty after a failed
                        ' conversion.
                        _dbSelect_SelectXML = xmlResultOutput
                        ds.Dispose()
                        ds = Nothing

                        _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Action successfully executed.")


                    'Insert Action - Write data to G2 Tables
                    Case CInherits.ActionType.DBInsert
                        _action = SQLType.SQLInsert
                        _log.Info("Event Profile - " & _eventProfileName & ": Executing action '" & _actionDescription & "'.")
                        ' Cleared for each Insert action. When a profile has several Insert
                        ' actions, only the outcome of the last one remains.
                        _insertError = False

                        'Get sql select used to get data from 3rd party system
                        sqlSelect = row("SELECT_SQL_TX")

                        ' g2DB True formats the query with SQL client syntax and no translation
                        ' table is passed. This statement runs through _localData on the
                        ' configuration database, not on the action's data source.
                        If Not FinishSelectSQLStatement(searchBy, matchBy, keyValue, sqlSelect, row, eventID, Nothing, True) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while generating SQL Select Statement.")
                            Return False
                        End If

                        _log.Info("SQL Statment to execute: " & sqlSelect.Trim)
                        _dbInsert_SQLSelect = sqlSelect
                        'Execute the retrieval sql statement on Data Source
                        'Note - we are assuming that the 3rd party and G2 dictionary db uses the same data provider
                        Try
                            ' Runs on the configuration database. A failure is logged and ends the
                            ' profile with False.
                            resultSet = _localData.GetDataTable(sqlSelect)
                        Catch ex As Exception
                            _log.Error("An error occurred while executing SQL Statement.", ex)
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while executing SQL Select Statement on G2 database.")
                            Return False
                        End Try

                        'Check if there are any records returned
                        If resultSet.Rows.Count <= 0 Then
                            ' An empty source result ends the profile with False; nothing is
                            ' inserted.
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No records returned from SQL SELECT on G2 database.")
                            Return False
                        End If

                        _log.Debug("Retrieved " & resultSet.Rows.Count.ToString & " record(s) for DB Insert Action")

                        'Retrieve columns mapped to Action
                        columnsMapped = _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedToAction WITH(READPAST) WHERE AA_ID = " & assignedActionID)
                        ' Only a Nothing table stops here. An empty mapping table continues and
                        ' yields a results table with no columns.
                        If columnsMapped Is Nothing Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No columns mapped.")
                            Return False
                        End If
                        _log.Debug("Retrieved Columns Mapped")
                        'Get column translations
                        columnTranslations = _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedColumnTranslations WITH(READPAST) WHERE AA_ID = " & assignedActionID)
                        If columnTranslations.Rows.Count > 0 Then
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column Translations configured for this action.")
                        Else
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No Column Translations configured for this action.")
                        End If

                        'Get "default" values for columns that may be translatable
                        defaultValues = _localData.GetDataTable("SELECT * FROM vwODBCDefaultValues WHERE Export_Table_Name_VC <> ''")
                        If defaultValues.Rows.Count <= 0 Then
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No G2 Default Values found.")
                        Else
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): G2 Default Values found.")
                        End If

                        'Create the final results Data Table
                        resultsTable = CreateFinalResultsDataTable(columnsMapped)

                        'Load values into Final Results DataTable
                        If Not LoadFinalResultsDataTableValues(assignedActionID, resultsTable, resultSet, columnsMapped, columnTranslations, defaultValues) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while populating Final Results Data Table.")
                            Return False
                        End If
                        ' Rows must be Unchanged before the insert loop. Delete on an Added row
                        ' removes it from the table immediately, which would break the For Each
                        ' below. On an Unchanged row, Delete only marks it.
                        resultsTable.AcceptChanges()

                        'See if there is an Action script to execute based on result set
                        If Not ExecuteActionScript(assignedActionID, resultsTable) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while executing Action Script against Results DataTable.")
                            Return False
                        End If

                        'Load DataSet, Write DataSet to XML and return output
                        ''We don't need to return the XML output back. but for testing and logging. We will write the result set out to hard drive
                        Dim ds As New DataSet("EnhancedDBI")
                        ' GetXml captures every row before any insert runs. DBInsert_SelectXML
                        ' therefore lists all rows, while the exceptions XML later lists only the
                        ' failures.
                        ds.Tables.Add(resultsTable)
                        ds.WriteXml(XML_DBINSERT_RESULTS_PATH)
                        _dbInsert_SelectXML = ds.GetXml()
                        _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Results Data Table written out in XML File.")
                        ' The table must be detached here because a DataTable can belong to only
                        ' one DataSet. resultsTable may be added to the ExportExceptions DataSet
                        ' below.
                        ds.Tables.Remove(resultsTable)
                        ds.Dispose()
                        ds = Nothing

                        'Generate Insert statement and execute for each record in the result set
                        _dbInsert_SQLInsert = New ArrayList
                        ' Builds one INSERT per results row, using the action row's provider type
                        ' and DSN to choose quoting. A row whose INSERT succeeds is marked
                        ' deleted; a failed row stays. After AcceptChanges only the failures
                        ' remain. Example: of 3 rows, if the second fails, 1 row is left and
                        ' written out as an export exception.
                        For Each rs As DataRow In resultsTable.Rows
                            'Generate Insert statement
                            If Not GenerateInsert(assignedActionID, CInt(row("Connection_Provider_Type_IN")), CStr(row("Connection_DSN_Name_VC")), rs, sqlInsert) Then
                                Return False
                            Else
                                ' The statement is added to the list before it runs, whether or
                                ' not it then succeeds.
                                _dbInsert_SQLInsert.Add(sqlInsert)
                                'Insert record into G2 database
                                If ExecuteSQLStatementOnServer(sqlInsert, row) Then
                                    rs.Delete()
                                End If
                            End If
                        Next

                        'Check to see if there were problems inserting and if there are then write them out to an XML file
                        resultsTable.AcceptChanges()
                        ' The remaining rows are the failed inserts. They are saved to the
                        ' exceptions file, copied into DBInsert_ExceptionXML and flagged through
                        ' DBInsertError. The action itself still counts as completed, so the
                        ' profile goes on to its next action.
                        If resultsTable.Rows.Count > 0 Then
                            _log.Warn("Export exceptions written out to XML file")
                            Dim ds1 As New DataSet("ExportExceptions")
                            ds1.Tables.Add(resultsTable)

                            ds1.WriteXml(XML_EXPORT_EXCEPTIONS_PATH)
                            _dbInsert_ExeptionXML = ds1.GetXml()
                            ds1.Dispose()
                            ds1 = Nothing
                            _insertError = True
                        Else
                            _log.Debug("No export exceptions")
                        End If

                        'Update Action - Update existing G2 Tables
                    Case CInherits.ActionType.DBUpdate
                        ' DB Update reads the source rows from the configuration database and
                        ' writes one UPDATE to the action's data source.
                        _action = SQLType.SQLUpdate
                        _log.Info("Event Profile - " & _eventProfileName & ": Executing action '" & _actionDescription & "'.")

                        'Get sql select used to retrieve records to update
                        sqlSelect = row("SELECT_SQL_TX")

                        ' Uses the same configuration-database formatting as DB Insert. A failure
                        ' returns False at once.
                        If Not FinishSelectSQLStatement(searchBy, matchBy, keyValue, sqlSelect, row, eventID, Nothing, True) Then
                            Return False
                        End If

                        'Execute the retrieval sql statement on Data Source
                        _log.Info("SQL Statment to execute: " & sqlSelect.Trim)
                        _dbUpdate_SQLSelect = sqlSelect
                        Try
                            ' Fetches the rows to update from the configuration database. A
                            ' failure ends the profile with False.
                            resultSet = _localData.GetDataTable(sqlSelect)
                        Catch ex As Exception
                            _log.Error("An error occurred while executing SQL Statement.", ex)
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while executing SQL Select Statement on G2 database.")
                            Return False
                        End Try

                        'Check if there are any records returned
                        If resultSet.Rows.Count <= 0 Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No records returned from SQL SELECT on G2 database.")
                            Return False
                        End If

                        'Retrieve columns mapped to Action
                        columnsMapped = _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedToAction WITH(READPAST) WHERE AA_ID = " & assignedActionID)
                        ' An empty mapping stops the Update, because the SET clause is built from
                        ' these mappings.
                        If columnsMapped.Rows.Count <= 0 Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No columns mapped.")
                            Return False
                        End If

                        'Get column translations
                        columnTranslations = _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedColumnTranslations WITH(READPAST) WHERE AA_ID = " & assignedActionID)
                        If columnTranslations.Rows.Count > 0 Then
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column Translations configured for this action.")
                        Else
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No Column Translations configured for this action.")
                        End If

                        'Get "default" values for columns that may be translatable
                        defaultValues = _localData.GetDataTable("SELECT * FROM vwODBCDefaultValues WHERE Export_Table_Name_VC <> ''")
                        If defaultValues.Rows.Count <= 0 Then
                            _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No G2 Default Values found.")
                        End If

                        'Create the final results Data Table
                        resultsTable = CreateFinalResultsDataTable(columnsMapped)

                        'Load values into Final Results DataTable
                        If Not LoadFinalResultsDataTableValues(assignedActionID, resultsTable, resultSet, columnsMapped, columnTranslations, defaultValues) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while populating Final Results Data Table.")
                            Return False
                        End If

                        'See if there is an Action script to execute based on result set
                        If Not ExecuteActionScript(assignedActionID, resultsTable) Then
                            _log.Warn("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): An error occurred while executing Action Script against Results DataTable.")
                            Return False
                        End If

                        'Load DataSet, Write DataSet to XML and return output
                        ''We don't need to return the XML output back. but for testing and logging. We will write the result set out to hard drive
                        Dim ds2 As New DataSet("EnhancedDBI")
                        ' The table is attached only for WriteXml and GetXml, and it is detached
                        ' again below.
                        ds2.Tables.Add(resultsTable)

                        ds2.WriteXml(XML_DBUPDATE_RESULTS_PATH)
                        _dbUpdate_SelectXML = ds2.GetXml()
                        _log.Info("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Results Data Table written out in XML File.")
                        ' Detached so the same table could later join another DataSet.
                        ds2.Tables.Remove(resultsTable)
                        ds2.Dispose()
                        ds2 = Nothing

                        'Generate Update statement and execute it
                        If Not GenerateUpdate(assignedActionID, row, resultsTable, sqlUpdate) Then
                            Return False
                        Else
                            ' GenerateUpdate uses only the first row of resultsTable. The
                            ' statement is recorded before it runs, so DBUpdate_SQLUpdate shows it
                            ' even when execution fails.
                            _dbUpdate_SQLUpdate = sqlUpdate
                            'Update record in G2 database
                            If Not ExecuteSQLStatementOnServer(sqlUpdate, row) Then

                                'Check to see if there were problems updating and if there are then write them out to an XML file
                                If resultSet.Rows.Count > 0 Then
                                    ' On a failed UPDATE, the raw source rows (resultSet, before
                                    ' any mapping) are saved as the update exception, and the
                                    ' profile stops with False.
                                    _log.Warn("Export exceptions written out to XML file")
                                    Dim ds1 As New DataSet("UpdateException")
                                    ds1.Tables.Add(resultSet)
                                    ds1.WriteXml(XML_UPDATE_EXCEPTION_PATH)
                                    _dbUpdate_ExceptionXML = ds1.GetXml()
                                    ds1.Dispose()
                                    ds1 = Nothing
                                End If
                                Return False
                            End If
                        End If

                        'Script Action - Execute the script
                    Case CInherits.ActionType.DBScript
                        _action = SQLType.Script
                        _log.Info("Event Profile - " & _eventProfileName & ": Executing action '" & _actionDescription & "'.")
                        ' Returns as soon as the script is queued on another thread, so the
                        ' script's own outcome is not known here. A missing or uncompilable script
                        ' returns False and stops the profile.
                        If Not ExecuteAndForgetScript(assignedActionID) Then
                            Return False
                        End If


                End Select

            Next

            ' Reached when the loop finishes without any action returning False. DB Insert rows
            ' that failed one by one do not prevent this result.
            Return True

        Catch ex As Exception
            _log.Error("CMDI.ExecuteEnhancedDBI", ex)
            Throw
        End Try

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Converts the DataSet into ADO recordset text through CProcessXML and stores it in
    ''' _adoRecordset. Returns True only when that call returns without throwing. A throw is logged,
    ''' the method returns False, and _adoRecordset keeps its prior value. A DataSet with no tables
    ''' also returns False.
    ''' </summary>
    Private Function LoadAdoRecordset(ByRef ds As DataSet) As Boolean
        Dim [lib] As New EllaNex.CProcessXML
        Try
            If ds.Tables.Count > 0 Then
                Try
                    _adoRecordset = [lib].ConvertDatasetToAdoRecordset(ds, "EnhancedDBI")
                    Return True
                Catch ex As Exception
                    _log.Error("CMDI.LoadAdoRecordset", ex)
                End Try
                If _adoRecordset.Trim = String.Empty Then
                    _log.Warn("Unable to convert Dataset to ADO Recordset")
                End If
            Else
                _log.Debug("Dataset does not contain any tables")
            End If
            Return False
        Catch ex As Exception
            _log.Error("CMDI.LoadAdoRecordset", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Populates the values needed to create a SQL Select Statement from the values recieved from the mapping to set up those values.
    ''' </summary>
    ''' <remarks>
    ''' Only called by ExecuteEnhancedDBI.
    ''' </remarks>
    Private Function FinishSelectSQLStatement(ByVal searchBy As String, ByVal matchBy As MatchBy, ByVal searchValue As String, ByRef query As String, ByVal record As DataRow, ByVal eventID As Integer, Optional ByRef columnTranslations As DataTable = Nothing, Optional ByVal g2DB As Boolean = False) As Boolean

        Dim enclosingStart As String = ""
        Dim enclosingEnd As String = ""
        Dim syntax As CSyntax = Nothing
        Try
            ' The syntax object decides identifier quoting and driver-specific functions. g2DB
            ' forces SQL client syntax for statements run on the configuration database; otherwise
            ' the action row's DSN and provider type are used.
            If g2DB Then
                syntax = New CSyntax(CInherits.ConnectionType.SQLClient)
            Else
                syntax = New CSyntax(record("Connection_DSN_Name_VC"), CType(record("Connection_Provider_Type_IN"), CInherits.ConnectionType))
            End If
            ' enclosingStart and enclosingEnd receive the driver's identifier quote characters,
            ' which wrap every table and column name written below.
            syntax.GetEnclosingCharacters(enclosingStart, enclosingEnd)
            ' Parses the template's column list into _colArrayList before any placeholder is
            ' replaced. The query is passed by value there, so it is not altered.
            GetSQLSelectColumns(query, enclosingStart, enclosingEnd, syntax.TextODBC, record("PK_Table_Name_VC"))
            'get values needed to create SQL Select Statement
            If searchBy.Trim = "" Then
                ' Without a Search By name, the action's primary key column is the search column
                ' and the comparison is always equality. Batch events 6 to 11 skip this step
                ' entirely, so @FindWhat, @Key and @Matches stay in the query as configured.
                Select Case eventID
                    'If it's an event with no primary key there can be rows affected, so don't add any conditions.
                    Case 6, 7, 8, 9, 10, 11
                    Case Else
                        'Add search value specified in hook
                        Select Case record("PK_Column_Type_VC").ToString.ToUpper
                            ' For string-like key types the value is trimmed, its quotes are
                            ' doubled, and it is wrapped in quotes: key " O'Neil " becomes
                            ' 'O''Neil'. Under the text driver, both sides are lower-cased (the
                            ' column through LCASE, the value through ToLower), so the match
                            ' ignores case.
                            Case "STRING", "VARCHAR", "DATETIME"
                                'if using TextOdbc, put an LCase function around the values and pass it lowercase.
                                'this way it HAS
                                'to be a case-insensitive search by nature
                                'Text Driver
                                If syntax.TextODBC Then
                                    query = query.Replace("@FindWhat", "LCASE(" & syntax.FormatTableName(record("PK_Table_Name_VC"), enclosingStart, enclosingEnd) & "." & enclosingStart & record("PK_Column_Name_VC") & enclosingEnd & ")")
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim.ToLower) & "'")
                                Else
                                    query = query.Replace("@FindWhat", syntax.FormatTableName(record("PK_Table_Name_VC"), enclosingStart, enclosingEnd) & "." & enclosingStart & record("PK_Column_Name_VC") & enclosingEnd)
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim) & "'")
                                End If
                            ' Other key types go through FormatNonStringKey. Plain numbers and
                            ' True/False go in without quotes; anything else is quoted.
                            Case Else
                                query = query.Replace("@FindWhat", syntax.FormatTableName(record("PK_Table_Name_VC"), enclosingStart, enclosingEnd) & "." & enclosingStart & record("PK_Column_Name_VC") & enclosingEnd)
                                query = query.Replace("@Key", FormatNonStringKey(searchValue.Trim))
                        End Select
                        ' Replace does nothing when a placeholder is absent, so a template missing
                        ' any of the three placeholders passes through without error.
                        query = query.Replace("@Matches", " = ")
                End Select
            Else
                Dim tableName As String = ""
                Dim columnName As String = ""
                Dim colType As String = ""

                Dim acctTableName As String = ""
                Dim acctColumnName As String = ""
                Dim acctColType As String = ""

                ' Resolves the Search By name to the table, column and type mapped for this
                ' profile's SELECT action. An unknown name returns False and no query is built.
                If GetColumnNameFromSearchByName(eventID, CInt(record("Profile_ID")), searchBy, tableName, columnName, colType) = False Then
                    Return False
                End If
                Select Case matchBy
                    ' AnyPartOfField on a VARCHAR column turns value ab into <column> LIKE '%ab%'.
                    ' For other types the column is first converted to text so LIKE can apply:
                    ' CSTR under the Access driver and CAST(... AS CHAR(254)) elsewhere. In that
                    ' case the value is quoted but not lower-cased.
                    Case MatchBy.AnyPartOfField
                        Select Case colType.ToString.ToUpper
                            Case "STRING", "VARCHAR", "DATETIME"
                                'TextDriver, use LCASE
                                If syntax.TextODBC Then
                                    query = query.Replace("@FindWhat", "LCASE(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & ")")
                                    query = query.Replace("@Key", "'%" & EscapeSingleQuote(searchValue.Trim.ToLower) & "%'")
                                Else
                                    query = query.Replace("@FindWhat", syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd)
                                    query = query.Replace("@Key", "'%" & EscapeSingleQuote(searchValue.Trim) & "%'")
                                End If
                                query = query.Replace("@Matches", " LIKE ")
                            Case Else
                                If syntax.AccessODBC Then
                                    query = query.Replace("@FindWhat", "CSTR(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & ")")
                                    query = query.Replace("@Matches", " LIKE ")
                                    query = query.Replace("@Key", "'%" & EscapeSingleQuote(searchValue.Trim) & "%'")
                                Else
                                    query = query.Replace("@FindWhat", "CAST(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & " AS CHAR(254))")
                                    query = query.Replace("@Matches", " LIKE ")
                                    query = query.Replace("@Key", "'%" & EscapeSingleQuote(searchValue.Trim) & "%'")
                                End If
                        End Select

                    ' Works like AnyPartOfField but adds only a trailing %, so ab matches values
                    ' that begin with ab: <column> LIKE 'ab%'.
                    Case MatchBy.StartOfField
                        Select Case colType.ToString.ToUpper
                            Case "STRING", "VARCHAR", "DATETIME"
                                'TextDriver, use LCASE
                                If syntax.TextODBC Then
                                    query = query.Replace("@FindWhat", "LCASE(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & ")")
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim.ToLower) & "%'")
                                Else
                                    query = query.Replace("@FindWhat", syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd)
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim) & "%'")
                                End If
                                query = query.Replace("@Matches", " LIKE ")
                            Case Else
                                If syntax.AccessODBC Then
                                    query = query.Replace("@FindWhat", "CSTR(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & ")")
                                    query = query.Replace("@Matches", " LIKE ")
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim) & "%'")
                                Else
                                    query = query.Replace("@FindWhat", "CAST(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & " AS CHAR(254))")
                                    query = query.Replace("@Matches", " LIKE ")
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim) & "%'")
                                End If
                        End Select
                    ' Equality, as in the primary-key path. String-like types are quoted, and
                    ' lower-cased under the text driver. Other types go through
                    ' FormatNonStringKey: 42 stays 42, while A-1 becomes 'A-1'.
                    Case MatchBy.WholeField
                        Select Case colType.ToString.ToUpper
                            Case "STRING", "VARCHAR", "DATETIME"
                                'TextDriver, use LCASE
                                If syntax.TextODBC Then
                                    query = query.Replace("@FindWhat", "LCASE(" & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & ")")
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim.ToLower) & "'")
                                Else
                                    'Dsnless, no LCASE
                                    query = query.Replace("@FindWhat", syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd)
                                    query = query.Replace("@Key", "'" & EscapeSingleQuote(searchValue.Trim) & "'")
                                End If
                            Case Else
                                query = query.Replace("@FindWhat", syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd)
                                query = query.Replace("@Key", FormatNonStringKey(searchValue.Trim))
                        End Select
                        query = query.Replace("@Matches", " = ")
                End Select


                'clean accounting prompt level situation
                If eventID = 4 And _acctPromptLevel > 0 Then
                    ' For event 4 with a prompt level above 0, a condition on the column mapped to
                    ' the Search By name "Level" is appended to the end of the query with AND. An
                    ' "Account Level" translation, when present, replaces _acctPromptLevel with
                    ' the translated number first. Example: level 2 on a VARCHAR column appends
                    ' AND <table>.<column> = '2'.
                    If GetColumnNameFromSearchByName(eventID, CInt(record("Profile_ID")), "Level", acctTableName, acctColumnName, acctColType) = True Then
                        Dim row() As DataRow = Nothing
                        If IsColumnTranslated(columnTranslations, "Account Level", row) = True Then
                            _acctPromptLevel = CInt(GetColumnTranslationValue(row, _acctPromptLevel.ToString))
                        End If
                        Select Case acctColType.ToString.ToUpper
                            Case "STRING", "VARCHAR", "DATETIME"
                                'Add the level column to disambiguate search
                                query = query & " AND " & syntax.FormatTableName(acctTableName, enclosingStart, enclosingEnd) & "." & enclosingStart & acctColumnName & enclosingEnd & " = '" & _acctPromptLevel & "'"
                            Case Else
                                query = query & " AND " & syntax.FormatTableName(acctTableName, enclosingStart, enclosingEnd) & "." & enclosingStart & acctColumnName & enclosingEnd & " = " & _acctPromptLevel
                        End Select
                    End If
                End If

                ' ORDER BY sorts ascending on the Search By column. For MySQL it is inserted
                ' before every ';' in the text, so "... = 5;" becomes "... = 5 ORDER BY
                ' <table>.<column> ASC;". For other drivers it is appended at the very end.
                If syntax.MySQLODBC Then
                    query = query.Replace(";", " ORDER BY " & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & " ASC;")
                Else
                    query = query & " ORDER BY " & syntax.FormatTableName(tableName, enclosingStart, enclosingEnd) & "." & enclosingStart & columnName & enclosingEnd & " ASC"
                End If
            End If
            ' Errors are logged and rethrown rather than turned into False, so the caller's Catch
            ' handles them.
            Return True
        Catch ex As Exception
            _log.Error("An error occurred while generating SQL SELECT Statement.", ex)
            Throw
        Finally
            syntax = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Recreates _colArrayList with one {table, column} pair per table-qualified item between
    ''' SELECT and FROM, in SELECT order. The substring arithmetic expects SELECT at the start
    ''' followed by one space, and one space before FROM. For "SELECT a.x, b.y FROM t" the start is
    ''' 7 and the length is 16 − 8 = 8, giving "a.x, b.y". Items without a dot are skipped, so every
    ''' item must be qualified for positions to line up with the result set.
    ''' </summary>
    Private Sub GetSQLSelectColumns(ByVal sqlQuery As String, ByVal begChar As String, ByVal endChar As String, ByVal text As Boolean, ByVal pkTable As String)
        Dim newSqlQuery As String = String.Empty
        Dim tableName As String = String.Empty
        Dim colName As String = String.Empty
        Dim colValueArray As String()

        Try
            'Hold all the column names of SQL SELECT
            _colArrayList = New ArrayList()
            'Get Field(s) mapped
            newSqlQuery = sqlQuery.Substring(sqlQuery.IndexOf("SELECT") + 7, sqlQuery.IndexOf("FROM") - 8)
            'put all the column names (SELECTed) in an arraylist
            colValueArray = newSqlQuery.Split(",")
            For Each columnValue As String In colValueArray
                If columnValue.IndexOf(".") > 0 Then
                    ' Everything before the last dot is the table and everything after it is the
                    ' column, and quote characters are stripped from both. With [ and ] as quotes,
                    ' [dbo].[Orders].[Id] yields table dbo.Orders and column Id.
                    tableName = columnValue.Trim.Substring(0, columnValue.Trim.LastIndexOf("."))
                    tableName = tableName.Replace(begChar, "")
                    tableName = tableName.Replace(endChar, "")
                    If text Then
                        ' Under the text driver, the extension of the primary key table name is
                        ' added back: table orders with pkTable orders.csv gives orders.csv.
                        ' pkTable must then contain a dot, or Substring(-1) throws.
                        tableName = tableName & pkTable.Substring(pkTable.LastIndexOf("."))
                    End If
                    colName = columnValue.Trim.Substring(columnValue.Trim.LastIndexOf(".") + 1)
                    colName = colName.Replace(begChar, "")
                    colName = colName.Replace(endChar, "")
                    HoldSQLSelectColumns(tableName, colName)
                End If
            Next
        Catch ex As Exception
            _log.Error(ex.Message, ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Appends one pair and creates the list if none exists yet, so it also works when called
    ''' before GetSQLSelectColumns.
    ''' </summary>
    Private Sub HoldSQLSelectColumns(ByVal tableName As String, ByVal columnName As String)
        Try
            If _colArrayList Is Nothing Then
                _colArrayList = New ArrayList()
            End If
            _colArrayList.Add(New String() {tableName, columnName})
        Catch ex As Exception
            _log.Error(ex.Message, ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the mapped table, field and type through the ByRef outputs, taken from the first
    ''' matching row. Action_ID = 1 restricts the lookup to the SELECT action. searchBy is
    ''' quote-escaped before it goes into the SQL text. When nothing matches, the outputs are left
    ''' untouched and False is returned.
    ''' </summary>
    Private Function GetColumnNameFromSearchByName(ByVal eventID As Integer, ByVal profileID As Integer, ByVal searchBy As String, Optional ByRef toTableName As String = "", Optional ByRef toFieldMapped As String = "", Optional ByRef toFieldType As String = "") As Boolean
        Dim dt As DataTable = Nothing
        Try
            Try
                dt = _localData.GetDataTable("SELECT FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC " & _
                                                "FROM vwEDBI_EventsSearchByFieldsMapped WITH(READPAST) " & _
                                                "WHERE MCM_SearchBy_Name_VC = '" & EscapeSingleQuote(searchBy) & "' " & _
                                                "AND Event_ID = " & eventID & " " & _
                                                "AND Profile_ID = " & profileID & " " & _
                                               "AND Action_ID = 1")                   'Action_ID = 1 ... SELECT Action

                If dt.Rows.Count > 0 Then
                    toTableName = dt.Rows(0).Item("FM_To_Table_VC")
                    toFieldMapped = dt.Rows(0).Item("FM_To_Field_VC")
                    toFieldType = dt.Rows(0).Item("FM_To_Type_VC")
                    _log.Debug("G2 field name successfully retrieved [Table: " & toTableName & " / Field: " & toFieldMapped & "]")
                    Return True
                Else
                    _log.Debug("Unable to retrieve G2 field name for selected Search By name: " & searchBy)
                    Return False
                End If
            Catch ex As Exception
                _log.Error("An error occurred while retrieving G2 field name for selected Search By name.", ex)
                Throw
            End Try
        Finally
            ' The lookup table is disposed whether the lookup succeeds, fails or throws.
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Looks in the DataSet table named fieldsMappedTable for mappings whose FM_To_Field_VC equals
    ''' toField, and returns the source table, column and type through ByRef; with several matches,
    ''' the last one wins. DataTable.Select returns an empty array, not Nothing, so True also comes
    ''' back when nothing matched, with the outputs left as passed in.
    ''' </summary>
    Private Function GetRealMCMName(ByVal dataSet As DataSet, ByVal toField As String, _
     ByRef fromTableName As String, ByRef fromColumnName As String, ByRef fromColumnType As String) As Boolean
        Dim rows() As DataRow
        Dim row As DataRow
        Try
            rows = dataSet.Tables("fieldsMappedTable").Select("FM_To_Field_VC = '" & toField & "'")
            If rows IsNot Nothing Then
                For Each row In rows
                    fromTableName = row("MCM_Table_Name_VC")
                    fromColumnName = row("MCM_Column_Name_VC")
                    fromColumnType = row("MCM_Column_Type_VC")
                Next
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds a relation named "relation" from a column of the first table to a column of the
    ''' second. createConstraints is False, so no unique or foreign-key constraint is added. The
    ''' relation is only returned; it has effect only once a caller adds it to dataSet.Relations.
    ''' </summary>
    Private Function CreateRelationship(ByVal dataSet As DataSet, ByVal parentColumn As String, ByVal childColumn As String) As DataRelation
        Dim dtr As DataRelation = Nothing
        Try
            dtr = New DataRelation("relation", dataSet.Tables(0).Columns(parentColumn), dataSet.Tables(1).Columns(childColumn), False)
            Return dtr
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Reads only the first mapped row and looks up its FM_From_Table_VC among the display map
    ''' names; displayID gets the last matching ID. With no mapped rows the function exits with the
    ''' default False and leaves displayID unchanged. With no matching name it sets displayID to 0
    ''' and returns False.
    ''' </summary>
    Private Function IsFromMCM(ByVal fieldsMappedData As DataSet, ByRef displayID As Integer) As Boolean
        Dim dr As DataTableReader = Nothing
        Dim ds As DataSet = Nothing
        Dim row As DataRow
        Dim rows() As DataRow
        Try
            dr = fieldsMappedData.Tables(0).CreateDataReader()
            If dr.HasRows Then
                dr.Read() 'There is only one row per EventID.
                ds = _localData.GetDataSet("SELECT * FROM DI_Display_Map_Names_T")

                rows = ds.Tables(0).Select("PELTETIX_Display_Name_VC = '" & dr("FM_From_Table_VC") & "'")
                If rows.Length > 0 Then
                    For Each row In rows
                        displayID = row("PELTETIX_Display_ID")
                    Next
                    Return True
                Else
                    displayID = 0
                    Return False
                End If
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty table with three String columns: source table, source field and value.
    ''' </summary>
    Private Function CreateXMLTable() As DataTable
        Dim dt As New DataTable()
        Try
            With dt
                .Columns.Add("FM_From_Table_VC", GetType(System.String))
                .Columns.Add("FM_From_Field_VC", GetType(System.String))
                .Columns.Add("FM_Value_VC", GetType(System.String))
            End With

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Creates one column per mapping row, named after FM_From_Field_VC with spaces removed (Ship
    ''' Date becomes ShipDate). Two mappings that collapse to the same name raise
    ''' DuplicateNameException. The Finally block calls Dispose on the very table that is returned.
    ''' </summary>
    Private Function CreateXMLTable(ByVal columnsMapped As DataSet) As DataTable
        Dim row As DataRow
        Dim dt As DataTable = Nothing
        Try
            dt = New DataTable()
            For Each row In columnsMapped.Tables(0).Rows
                With dt
                    .Columns.Add(row("FM_From_Field_VC").ToString().Replace(Convert.ToChar(32), String.Empty))
                End With
            Next

            Return dt
        Catch ex As Exception
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Creates one String column per mapping row. For DB Select the name is the source field passed
    ''' through CleanG2ColumnName (Weight (kg) becomes Weightkg). For Insert and Update it is
    ''' FM_To_Field_VC, the name GenerateInsert and GenerateUpdate later read by, and
    ''' LoadFinalResultsDataTableValues must write to the same names. Duplicate names raise
    ''' DuplicateNameException. The Finally block calls Dispose on the returned table, which callers
    ''' go on filling.
    ''' </summary>
    Private Function CreateFinalResultsDataTable(ByVal columnsMapped As DataTable) As DataTable
        Dim row As DataRow
        Dim dt As DataTable = Nothing

        Try
            dt = New DataTable

            For Each row In columnsMapped.Rows
                With dt
                    If _action = SQLType.SQLSelect Then
                        .Columns.Add(CleanG2ColumnName(row("FM_From_Field_VC").ToString))
                    Else
                        .Columns.Add(row("FM_To_Field_VC").ToString())
                    End If

                End With
            Next

            _log.Debug("Final Results Data Table structure created")
            Return dt

        Catch ex As Exception
            _log.Error("CMDI.CreateFinalResultsDataTable", ex)
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

#Region " Action Scripts "

    ''' <summary>
    ''' With no stored script there is nothing to do, and the method returns True. A script that
    ''' fails to compile returns False and stops the profile. Otherwise the compiled object's
    ''' ModifyData receives the results table by reference and can change rows in place before the
    ''' table is written to XML or turned into SQL.
    ''' </summary>
    Private Function ExecuteActionScript(ByVal assignedActionID As Integer, ByRef inDataTable As DataTable) As Boolean
        Dim scriptSource As String = Nothing
        Dim scriptObject As IData = Nothing
        Try
            'Retrieve action script associated to the selected action
            scriptSource = GetActionScript(assignedActionID)
            If (scriptSource Is Nothing) Then Return True
            'Load assembly and create action script object
            If Not GetActionScriptObject(scriptSource, scriptObject) Then
                Return False
            End If
            _log.Debug("Making call to Action script object's main method")
            scriptObject.ModifyData(inDataTable)
            Return True

        Catch ex As Exception
            _log.Error("CMDI.ExecuteActionScript", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Assembles VB source in this order: static imports, stored imports, class header, Implements
    ''' line, public method header, stored main body, end of method, stored supporting methods, End
    ''' Class. The static pieces come from CScripting's ActionScript definitions, and only the first
    ''' stored row is read. Returns Nothing when there is no row, which ExecuteActionScript treats
    ''' as no script.
    ''' </summary>
    Private Function GetActionScript(ByVal assignedActionID As Integer) As String
        Dim ds As DataSet = Nothing
        Dim dr As DataTableReader = Nothing
        Dim script As CScripting = Nothing
        Dim query As System.Text.StringBuilder = Nothing

        Try
            ds = _localData.GetDataSet("SELECT * FROM DI_Assigned_Actions_Scripts_T WITH(READPAST) WHERE AA_ID = " & assignedActionID)
            'Create data reader
            dr = ds.Tables(0).CreateDataReader()
            If dr.HasRows Then
                'Create the Action Script object
                script = New CScripting
                'Load static definitions from Script object
                script.LoadScriptData(CScripting.ScriptType.ActionScript)
                query = New System.Text.StringBuilder

                dr.Read()
                '* Add the Imports strings, class standard definitions, main method code and supporting method codes
                '* inside the Namespace declaration
                '* Add the Class definition as required
                query.AppendLine(script.ScriptClassStaticImports)
                query.AppendLine(dr("AS_Imports_TX").ToString())

                query.AppendLine(script.ScriptClassName)
                query.AppendLine(script.ScriptClassImplements)
                query.AppendLine(script.ScriptClassPublicMethod)
                query.AppendLine(dr("AS_Main_Method_TX").ToString())
                query.AppendLine(script.ScriptClassEndMethod)
                query.AppendLine(dr("AS_Supporting_Methods_TX").ToString())
                query.AppendLine("End Class")
                _log.Debug("Action Script: " & query.ToString)
                Return query.ToString()
            Else
                _log.Debug("Action Script not configured")
                Return Nothing
            End If
        Catch ex As Exception
            _log.Error("CMDI.GetActionScript", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' scriptObject is filled through ByRef by CompileScript. Returns False when compilation is
    ''' reported as failed; errors are logged and rethrown.
    ''' </summary>
    Private Function GetActionScriptObject(ByVal scriptSource As String, ByRef scriptObject As IData) As Boolean
        Dim script As New CScripting
        Dim results As System.CodeDom.Compiler.CompilerResults = Nothing
        Try
            If script.CompileScript(ScriptType.ActionScript, scriptSource, results, scriptObject) Then
                _log.Debug("Successfully compiled Action Script object")
                Return True
            Else
                _log.Warn("Unable to compile Action Script object")
                Return False
            End If
        Catch ex As Exception
            _log.Error("CMDI.GetActionScriptObject", ex)
            Throw
        End Try
    End Function

#End Region

#Region " Column Scripts "

    ''' <summary>
    ''' Runs the column script for every cell of the first table, finding each column's FM_ID among
    ''' this profile's and event's mappings. A column without a mapping makes the method return
    ''' False at once, leaving the cells processed so far already changed. The Integer overload of
    ''' GetColumnScriptValue does the work.
    ''' </summary>
    Private Function ProcessColumnScripts(ByVal eventID As Integer, ByVal profileID As Integer, ByRef resultSet As DataSet) As Boolean
        Dim fmTable As DataSet = Nothing
        Dim fmID As Integer = 0

        Try
            fmTable = _localData.GetDataSet("SELECT FM_ID, FM_To_Field_VC FROM vwEDBI_FieldsMappedByEventID WHERE Profile_ID = " & profileID & " AND Event_ID = " & eventID)
            ' Only Nothing is rejected here. An empty mapping set makes the first column's lookup
            ' fail, which returns False.
            If fmTable Is Nothing Then Return False
            For Each row As DataRow In resultSet.Tables(0).Rows
                For Each column As DataColumn In resultSet.Tables(0).Columns
                    If GetFMIDFromColumnName(fmTable, eventID, profileID, column.ColumnName, fmID) Then
                        row(column) = GetColumnScriptValue(fmID, row(column))
                    Else
                        Return False
                    End If

                Next
            Next
            Return True
        Catch ex As Exception
            Throw
        Finally
            If Not fmTable Is Nothing Then
                fmTable.Dispose()
                fmTable = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the value unchanged when the column has no script. Otherwise the first matching
    ''' mapping row supplies the script text to GetColumnScriptValue. Matching follows _action, so
    ''' columnName must be a target field for DB Select and a source field for Insert and Update.
    ''' </summary>
    Private Function ExecuteColumnScript(ByVal columnsMapped As DataTable, ByVal columnName As String, ByVal inColumnValue As Object) As Object
        Dim row() As DataRow = Nothing
        Dim outColumnValue As Object
        Try
            If IsColumnScripted(columnsMapped, columnName, row) Then
                _log.Debug("Column script value passed in: " & inColumnValue.ToString)
                outColumnValue = GetColumnScriptValue(row(0), inColumnValue)
                _log.Debug("Column script return value: " & outColumnValue.ToString)
                Return outColumnValue
            Else
                Return inColumnValue
            End If
        Catch ex As Exception
            _log.Error("CMDI.ExecuteColumnScript", ex)
            Throw
        Finally
            row = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the script from the mapping row's own columns, compiles it, and returns what
    ''' ReturnColumnValue gives back. If compilation is reported as failed, the input comes back
    ''' unchanged. CompileScript is called on every call, so a scripted column goes through it once
    ''' per row processed.
    ''' </summary>
    Private Function GetColumnScriptValue(ByVal row As DataRow, ByVal inColumnValue As Object) As Object
        Dim scriptSource As String = Nothing
        Dim scriptObject As IColumn = Nothing
        Try

            'Retrieve column script associated to the selected column
            scriptSource = GetColumnScript(row)
            If scriptSource = "" Then
                _log.Warn("No script found")
                Return inColumnValue
            End If

            'Load assembly and create column script object
            If Not GetColumnScriptObject(scriptSource, scriptObject) Then
                Return inColumnValue
            End If

            'Make the call to the interface
            _log.Debug("Making call to Column script object's main method")
            Return scriptObject.ReturnColumnValue(inColumnValue)
        Catch ex As Exception
            _log.Error("CMDI.GetColumnScriptValue", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same flow, but the script text is loaded by FM_ID from the column scripts table. When no
    ''' script row exists, the input is returned unchanged.
    ''' </summary>
    Private Function GetColumnScriptValue(ByVal FMID As Integer, ByVal inColumnValue As String) As String
        Dim scriptSource As String = Nothing
        Dim scriptObject As IColumn = Nothing
        Dim result As String = ""

        Try
            'Retrieve column script associated to the selected column
            scriptSource = GetColumnScript(FMID)

            If (scriptSource Is Nothing) Then Return inColumnValue
            'Load assembly and create column script object
            If Not GetColumnScriptObject(scriptSource, scriptObject) Then
                Return inColumnValue
            End If
            'Make the call to the interface
            result = scriptObject.ReturnColumnValue(inColumnValue)
            Return result
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' scriptObject is filled through ByRef by CompileScript. Returns False when compilation is
    ''' reported as failed; errors are logged and rethrown.
    ''' </summary>
    Private Function GetColumnScriptObject(ByVal scriptSource As String, ByRef scriptObject As IColumn) As Boolean
        Dim script As New CScripting
        Dim results As System.CodeDom.Compiler.CompilerResults = Nothing
        Try
            If script.CompileScript(ScriptType.ColumnScript, scriptSource, results, scriptObject) Then
                _log.Debug("Successfully compiled Column Script object")
                Return True
            Else
                _log.Warn("Unable to compile Column Script object")
                Return False
            End If
        Catch ex As Exception
            _log.Error("CMDI.GetColumnScriptObject", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unlike the FM_ID overload, every piece, including the class name, Implements and method
    ''' lines, comes from the mapping row's own columns; a null piece becomes an empty line. The
    ''' text always ends with End Class.
    ''' </summary>
    Private Function GetColumnScript(ByVal row As DataRow) As String

        Dim scriptText As System.Text.StringBuilder = Nothing

        Try
            scriptText = New System.Text.StringBuilder
            '* Add the Imports strings, class standard definitions, main method code and supporting method codes
            '* inside the Namespace declaration
            '* Add the Class definition as required
            scriptText.AppendLine(row("CS_Imports_TX").ToString())
            scriptText.AppendLine(row("Script_Class_Name_VC").ToString())
            scriptText.AppendLine(row("Script_Class_Implements_VC").ToString())
            scriptText.AppendLine(row("Script_Public_Method_Name_VC").ToString())
            scriptText.AppendLine(row("CS_Main_Method_TX").ToString())
            scriptText.AppendLine(row("Script_End_Method_VC").ToString())
            scriptText.AppendLine(row("CS_Supporting_Methods_TX").ToString())
            scriptText.AppendLine("End Class")
            _log.Debug("Column Script: " & scriptText.ToString)

            Return scriptText.ToString()
        Catch ex As Exception
            _log.Error("CMDI.GetColumnScript", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds source from the first DI_Column_Scripts_T row for FM_ID. The class header, Implements
    ''' line and end-of-method line come from CScripting's ColumnScript definitions. No public
    ''' method header or static imports line is added here. Returns Nothing when there is no row.
    ''' </summary>
    Private Function GetColumnScript(ByVal FMID As Integer) As String
        Dim ds As DataSet = Nothing
        Dim dr As DataTableReader = Nothing
        Dim script As CScripting = Nothing
        Dim query As System.Text.StringBuilder = Nothing
        Try
            ds = _localData.GetDataSet("SELECT * FROM DI_Column_Scripts_T WITH(READPAST) WHERE FM_ID = " & FMID)

            'Create data reader
            dr = ds.Tables(0).CreateDataReader()
            If dr.HasRows Then
                'Create the Column Script object
                script = New CScripting
                'Load static definitions from Script object
                script.LoadScriptData(CScripting.ScriptType.ColumnScript)

                query = New System.Text.StringBuilder
                dr.Read()
                '* Add the Imports strings, class standard definitions, main method code and supporting method codes
                '* inside the Namespace declaration
                '* Add the Class definition as required
                query.AppendLine(dr("CS_Imports_TX").ToString())
                query.AppendLine(script.ScriptClassName)
                query.AppendLine(script.ScriptClassImplements)
                query.AppendLine(dr("CS_Main_Method_TX").ToString())
                query.AppendLine(script.ScriptClassEndMethod)
                query.AppendLine(dr("CS_Supporting_Methods_TX").ToString())
                query.AppendLine("End Class")
                Return query.ToString()
            Else
                GetColumnScript = Nothing
            End If
        Catch ex As Exception
            Throw
        Finally
            script = Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when any mapping row for the target field has a non-null main method. row receives all
    ''' matched rows either way.
    ''' </summary>
    Private Function IsColumnScripted(ByVal columnsMapped As DataSet, ByVal columnName As String, ByRef row() As DataRow) As Boolean
        Dim i As Integer
        Try
            row = columnsMapped.Tables(0).Select("FM_To_Field_VC = '" & EscapeSingleQuote(columnName) & "'")

            If row.Length > 0 Then
                For i = 0 To row.Length - 1
                    If Not IsDBNull(row(i)("CS_Main_Method_TX")) Then
                        _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column [" & columnName & "] is scripted")
                        Return True
                    End If
                Next
            End If
            _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column [" & columnName & "] is NOT scripted")
            Return False
        Catch ex As Exception
            _log.Error("CMDI.IsColumnScripted", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same test, but the field compared follows _action: FM_To_Field_VC (quote-escaped) for DB
    ''' Select, and FM_From_Field_VC for Insert and Update.
    ''' </summary>
    Private Function IsColumnScripted(ByVal columnsMapped As DataTable, ByVal columnName As String, ByRef row() As DataRow) As Boolean
        Dim i As Integer
        Try
            If _action = SQLType.SQLSelect Then
                row = columnsMapped.Select("FM_To_Field_VC = '" & EscapeSingleQuote(columnName) & "'")
            Else
                row = columnsMapped.Select("FM_From_Field_VC = '" & columnName & "'")
            End If

            If row.Length > 0 Then
                For i = 0 To row.Length - 1
                    If Not IsDBNull(row(i)("CS_Main_Method_TX")) Then
                        _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column [" & columnName & "] is scripted")
                        Return True
                    End If
                Next
            End If
            _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column [" & columnName & "] is NOT scripted")
            Return False
        Catch ex As Exception
            _log.Error("CMDI.IsColumnScripted", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Any row in the column-scripts view for this assignment counts. Callers use the answer to
    ''' decide whether every cell goes through ExecuteColumnScript.
    ''' </summary>
    Private Function AreThereColumnScripts(ByVal assignedActionID As Integer) As Boolean
        Dim columnScripts As DataTable = Nothing
        Try
            columnScripts = _localData.GetDataTable("SELECT FM_ID FROM vwEDBI_FieldsMappedColumnScripts WITH(READPAST) WHERE AA_ID = " & assignedActionID)
            If columnScripts.Rows.Count > 0 Then
                _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column scripts found for Assigned Action")
                Return True
            Else
                _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): No Column Scripts for Assigned Action")
                Return False
            End If
        Catch ex As Exception
            _log.Error("CMDI.AreThereColumnScripts", ex)
            Throw
        Finally
            If Not columnScripts Is Nothing Then
                columnScripts.Dispose()
                columnScripts = Nothing
            End If
        End Try
    End Function

#End Region

#Region " Execute and Forget Scripts "

    ''' <summary>
    ''' Signature used to start ExecuteAndForgetScriptThread asynchronously with BeginInvoke.
    ''' </summary>
    Private Delegate Sub ExecuteScriptDelegate(ByVal script As Object)

    ''' <summary>
    ''' Builds and compiles the stored script, then starts its ExecuteAndForget method on a
    ''' thread-pool thread through the delegate and returns True without waiting. EndInvoke is never
    ''' called, so an exception raised by the script reaches neither this method nor its caller. A
    ''' missing script returns False, whereas for action scripts absence counts as success.
    ''' </summary>
    Private Function ExecuteAndForgetScript(ByVal assignedActionID As Integer) As Boolean
        Dim scriptSource As String = Nothing
        Dim scriptObject As IExecute = Nothing
        Dim executeScript As New ExecuteScriptDelegate(AddressOf ExecuteAndForgetScriptThread)

        Try
            'Retrieve the script associated to the selected action
            scriptSource = GetExecuteAndForgetScript(assignedActionID)
            If (scriptSource Is Nothing) Then Return False
            'Load assembly and create action script object
            If Not GetScriptObject(scriptSource, scriptObject) Then
                Return False
            End If
            _log.Debug("Making call to ExecuteAndForget script object's main method")
            executeScript.BeginInvoke(scriptObject, Nothing, Nothing)
            Return True
        Catch ex As Exception
            _log.Error("CMDI.ExecuteAndForgetScript", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The argument is typed Object, so ExecuteAndForget is resolved by late binding at run time.
    ''' </summary>
    Private Sub ExecuteAndForgetScriptThread(ByVal script As Object)
        Try
            'Call the script
            script.ExecuteAndForget()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same assigned-action scripts table as GetActionScript, but uses CScripting's
    ''' ExecuteAndForget definitions and adds no static imports line. The loop returns on its first
    ''' pass, so only the first row is used. With no rows, it warns and returns Nothing.
    ''' </summary>
    Private Function GetExecuteAndForgetScript(ByVal assignedActionID As Integer) As String
        Dim dt As DataTable = Nothing
        Dim script As CScripting = Nothing
        Dim query As System.Text.StringBuilder = Nothing

        Try

            dt = _localData.GetDataTable("SELECT * FROM DI_Assigned_Actions_Scripts_T WITH(READPAST) WHERE AA_ID = " & assignedActionID)

            For Each row As DataRow In dt.Rows
                'Create the Action Script object
                script = New CScripting
                'Load static definitions from Script object
                script.LoadScriptData(CScripting.ScriptType.ExecuteAndForget)
                query = New System.Text.StringBuilder

                '* Add the Imports strings, class standard definitions, main method code and supporting method codes
                '* inside the Namespace declaration
                '* Add the Class definition as required
                query.AppendLine(row("AS_Imports_TX").ToString())
                query.AppendLine(script.ScriptClassName)
                query.AppendLine(script.ScriptClassImplements)
                query.AppendLine(script.ScriptClassPublicMethod)
                query.AppendLine(row("AS_Main_Method_TX").ToString())
                query.AppendLine(script.ScriptClassEndMethod)
                query.AppendLine(row("AS_Supporting_Methods_TX").ToString())
                query.AppendLine("End Class")
                _log.Debug("ExecuteAndForget Script: " & query.ToString)
                Return query.ToString()
            Next

            _log.Warn("Unable to load ExecuteAndForget script")
            Return Nothing

        Catch ex As Exception
            _log.Error("CMDI.GetExecuteAndForgetScript", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Compiles with ScriptType.ExecuteAndForget, and CompileScript fills scriptObject through
    ''' ByRef. The compiled assembly's path is kept in _holdPath, and the assembly is loaded from
    ''' that path to search for an IExecute implementation, which is held only in a local. Returns
    ''' True once these steps finish without throwing; errors are logged and rethrown.
    ''' </summary>
    Private Function GetScriptObject(ByVal scriptSource As String, ByRef scriptObject As IExecute) As Boolean
        Dim script As New CScripting
        Dim results As System.CodeDom.Compiler.CompilerResults = Nothing
        Dim scriptPathObject As IExecute
        Try
            script.CompileScript(ScriptType.ExecuteAndForget, scriptSource, results, scriptObject)
            _holdPath = results.PathToAssembly
            scriptPathObject = script.FindInterface(System.Reflection.Assembly.LoadFile(_holdPath), "IExecute")
            _log.Debug("Successfully compiled ExecuteAndForget script object")
            Return True
        Catch ex As Exception
            _log.Error("CMDI.GetScriptObject", ex)
            Throw
        End Try
    End Function

#End Region

    ''' <summary>
    ''' It does not matter to me if it is select or insert we are using innetter method so this function will work
    ''' well with this implementation
    ''' </summary>
    ''' <param name="sqlStatement">As input</param>
    ''' <param name="record">The record upon which actions are being run (row)</param>
    ''' <param name="resultSet">As output</param>
    Private Function ExecuteSQLStatementOnServer(ByVal sqlStatement As String, ByVal [record] As DataTableReader, Optional ByRef resultSet As DataSet = Nothing) As Boolean
        Dim sqlServer As CServerData = Nothing
        Try
            ' Each call builds a new CServerData pointed at the action's data source from the
            ' record's connection columns. ODBC takes DSN name, user and password; OLE DB and SQL
            ' client take catalog, server, user, password and integrated security. Other provider
            ' types get only the type.
            sqlServer = New CServerData(False)
            With sqlServer
                .Connection_Provider_Type = CType(record("Connection_Provider_Type_IN"), CInherits.ConnectionType)
                'NOTE: Below is not best programming. If you change function call below, you will need to change everywhere where
                'this funtion is called.. there is another signature of the same funtion that you can go look
                Select Case .Connection_Provider_Type
                    Case CInherits.ConnectionType.Odbc
                        .Connection_DSN_Name = CStr(record("Connection_DSN_Name_VC"))
                        .Connection_DSN_User = CStr(record("Connection_DSN_User_VC"))
                        .Connection_DSN_Password = CStr(record("Connection_DSN_Password_VC"))
                    Case CInherits.ConnectionType.OleDB, CInherits.ConnectionType.SQLClient
                        .Connection_SQL_Catalog = CStr(record("Connection_SQL_Catalog_VC"))
                        .Connection_SQL_Data_Source = CStr(record("Connection_SQL_Data_Source_VC"))
                        .Connection_SQL_User = CStr(record("Connection_SQL_User_ID_VC"))
                        .Connection_SQL_Password = CStr(record("Connection_SQL_Password_VC"))
                        .Connection_SQL_Integrated_Security = CBool(record("Connection_SQL_Integrated_Security_BT"))
                End Select

                ' What runs depends on _action. DB Select fills resultSet through GetDataSet;
                ' Insert and Update run ExecuteSQL and return nothing; Script runs nothing but
                ' still returns True. This overload rethrows errors, whereas the DataRow overload
                ' returns False.
                Select Case _action
                    Case SQLType.SQLSelect
                        resultSet = .GetDataSet(sqlStatement)
                    Case SQLType.SQLInsert
                        .ExecuteSQL(sqlStatement)
                    Case SQLType.SQLUpdate
                        .ExecuteSQL(sqlStatement)
                End Select
                Return True
            End With
        Catch ex As Exception
            Throw
        Finally
            sqlServer = Nothing
        End Try

    End Function

    ''' <summary>
    ''' It does not matter to me if it is select or insert we are using innetter method so this function will work
    ''' well with this implementation
    ''' </summary>
    ''' <param name="sqlStatement">As input</param>
    ''' <param name="record">The record upon which actions are being run</param>
    ''' <param name="resultSet">As output</param>
    Private Function ExecuteSQLStatementOnServer(ByVal sqlStatement As String, ByVal [record] As DataRow, Optional ByRef resultSet As DataTable = Nothing) As Boolean
        Dim sqlServer As CServerData = Nothing
        Try
            ' Connection setup is read from a DataRow of the action configuration. Both the
            ' statement's own errors and any setup error are logged and returned as False, leaving
            ' ExecuteEnhancedDBI to decide how to continue. The full statement text, including key
            ' values, goes to the log.
            sqlServer = New CServerData(False)
            With sqlServer
                .Connection_Provider_Type = CType(record("Connection_Provider_Type_IN"), CInherits.ConnectionType)
                'NOTE: Below is not best programming. If you change function call below, you will need to change everywhere where
                'this funtion is called.. there is another signature of the same funtion that you can go look
                Select Case .Connection_Provider_Type
                    Case CInherits.ConnectionType.Odbc
                        .Connection_DSN_Name = CStr(record("Connection_DSN_Name_VC"))
                        .Connection_DSN_User = CStr(record("Connection_DSN_User_VC"))
                        .Connection_DSN_Password = CStr(record("Connection_DSN_Password_VC"))
                    Case CInherits.ConnectionType.OleDB, CInherits.ConnectionType.SQLClient
                        .Connection_SQL_Catalog = CStr(record("Connection_SQL_Catalog_VC"))
                        .Connection_SQL_Data_Source = CStr(record("Connection_SQL_Data_Source_VC"))
                        .Connection_SQL_User = CStr(record("Connection_SQL_User_ID_VC"))
                        .Connection_SQL_Password = CStr(record("Connection_SQL_Password_VC"))
                        .Connection_SQL_Integrated_Security = CBool(record("Connection_SQL_Integrated_Security_BT"))
                End Select

                'Execute the SQL statement
                _log.Info("SQL Statment to execute: " & sqlStatement.Trim)

                Try
                    ' For DB Select the DataTable comes back through resultSet. For Insert and
                    ' Update, success means only that ExecuteSQL did not throw.
                    Select Case _action
                        Case SQLType.SQLSelect
                            resultSet = .GetDataTable(sqlStatement)
                        Case SQLType.SQLInsert
                            .ExecuteSQL(sqlStatement)
                        Case SQLType.SQLUpdate
                            .ExecuteSQL(sqlStatement)
                    End Select
                Catch ex As Exception
                    _log.Error("Error executing SQL Statement: " & sqlStatement, ex)
                    Return False
                End Try

            End With
            Return True
        Catch ex As Exception
            _log.Error("An error occurred while Executing SQL Statement on Server.", ex)
            Return False
        Finally
            sqlServer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewrites resultsTable cell by cell when the assignment has column scripts or translations.
    ''' Each cell is scripted first and then translated, so the translation sees the script's
    ''' output. An error in either step is swallowed, leaving that cell with its value from the
    ''' previous step. Returns True once the loops finish; exceptions from AreThereColumnScripts and
    ''' the other code outside the per-cell Try blocks are rethrown.
    ''' </summary>
    Private Function ProcessColumnScriptsAndTranslations(ByVal assignedActionID As Integer, ByVal columnsMapped As DataTable, ByVal columnTranslations As DataTable, ByRef defaultValues As DataTable, ByRef resultsTable As DataTable, ByVal actionID As Integer) As Boolean
        Dim areThereColumnScripts As Boolean = False
        Dim areThereTranslations As Boolean = False
        Try
            areThereColumnScripts = Me.AreThereColumnScripts(assignedActionID)
            areThereTranslations = AreThereAnyColumnTranslations(columnTranslations)

            If (areThereColumnScripts Or areThereTranslations) Then
                'Loop through each record in the result set
                Dim row As DataRow
                Dim column As DataColumn
                For Each row In resultsTable.Rows
                    'Loop thru column(s) in each record
                    For Each column In resultsTable.Columns
                        'If within a Column script, run column script on it
                        If areThereColumnScripts Then
                            Try
                                row(column) = ExecuteColumnScript(columnsMapped, column.ColumnName, row(column))
                            Catch ex As Exception
                            End Try
                        End If
                        'If within a Column translation, run column translation on it
                        If areThereTranslations Then
                            Try
                                ' Converting a DBNull cell to String throws InvalidCastException.
                                ' The empty Catch absorbs it, so null cells stay as they are.
                                row(column) = ProcessColumnTranslations(columnTranslations, defaultValues, column.ColumnName, CType(row(column), String))
                            Catch ex As Exception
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
    ''' Adds one new row per fixed value, setting only the column named
    ''' FM_From_Table_VC.FM_From_Field_VC. xmlTable must already have columns with those dotted
    ''' names, or Item throws ArgumentException. When translations exist, the translated value is
    ''' written back into the fixed-values row before it is used.
    ''' </summary>
    Private Function LoadXMLDataTableWithFixedValues(ByVal assignedActionID As Integer, ByRef xmlTable As DataTable, ByVal columnTranslations As DataSet) As Boolean
        Dim areThereTranslations As Boolean = False
        Dim fv As DataTable = Nothing
        Dim newRow As DataRow = Nothing
        Try
            areThereTranslations = AreThereAnyColumnTranslations(columnTranslations)
            fv = GetFixedValuesDataTable(assignedActionID)
            For Each fvRow As DataRow In fv.Rows
                'Create New Row
                newRow = xmlTable.NewRow()

                'If translation is turned on, then convert value
                If areThereTranslations Then
                    fvRow("FV_Value_VC") = ProcessColumnTranslations(columnTranslations, CStr(fvRow("FM_From_Field_VC")), CStr(fvRow("FV_Value_VC")))
                End If

                'Add value to row
                newRow.Item(fvRow("FM_From_Table_VC") & "." & fvRow("FM_From_Field_VC")) = fvRow("FV_Value_VC")

                'Add row to datatable
                xmlTable.Rows.Add(newRow)
            Next

            Return True

        Catch ex As Exception
            Throw
        Finally
            If Not fv Is Nothing Then
                fv.Dispose()
                fv = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Adds a column named after each fixed value's source field to the first table and writes the
    ''' value into every row. Any error is swallowed by the empty Catch. No Return is reached, so
    ''' the function yields the Boolean default, False, in every case.
    ''' </summary>
    Private Function LoadXMLDataTableWithFixedValues(ByVal assignedActionID As Integer, ByRef resultSet As DataSet, ByVal columnTranslations As DataSet) As Boolean
        Dim areThereTranslations As Boolean = False
        Dim fv As DataTable = Nothing
        Dim fvRow As DataRow = Nothing

        Try
            areThereTranslations = AreThereAnyColumnTranslations(columnTranslations)
            fv = GetFixedValuesDataTable(assignedActionID)
            For Each fvRow In fv.Rows

                'Add column for the fixed value
                resultSet.Tables(0).Columns.Add(fvRow("FM_From_Field_VC"))

                For Each row As DataRow In resultSet.Tables(0).Rows
                    'If translation is turned on, then convert value
                    If areThereTranslations Then
                        fvRow("FV_Value_VC") = ProcessColumnTranslations(columnTranslations, CStr(fvRow("FM_From_Field_VC")), CStr(fvRow("FV_Value_VC")))
                    End If

                    'Add value to row
                    row.Item(fvRow("FM_From_Field_VC")) = fvRow("FV_Value_VC")
                Next
            Next

        Catch ex As Exception
        Finally
            If Not fv Is Nothing Then
                fv.Dispose()
                fv = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the FM_ID of the first mapping row whose target field equals columnName, or False
    ''' when none matches.
    ''' </summary>
    Private Function GetFMIDFromColumnName(ByVal columnsMapped As DataSet, ByVal eventID As Integer, ByVal profileID As Integer, ByVal columnName As String, ByRef fmID As Integer) As Boolean
        Dim row() As DataRow = Nothing
        Try
            row = columnsMapped.Tables(0).Select("FM_To_Field_VC = '" & EscapeSingleQuote(columnName) & "'")
            If row.Length > 0 Then
                fmID = CInt(row(0)("FM_ID"))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        Finally
            row = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as the overload above, without the event and profile arguments.
    ''' </summary>
    Private Function GetFMIDFromColumnName(ByVal columnsMapped As DataSet, ByVal columnName As String, ByRef fmID As Integer) As Boolean
        Dim row() As DataRow = Nothing
        Try
            row = columnsMapped.Tables(0).Select("FM_To_Field_VC = '" & EscapeSingleQuote(columnName) & "'")
            If row.Length > 0 Then
                fmID = CInt(row(0)("FM_ID"))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        Finally
            row = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the first AA_ID for the profile and event pair. Gives False when the DataSet has no
    ''' tables or no rows.
    ''' </summary>
    Private Function GetAAIDFromEventAndProfile(ByVal eventID As Integer, ByVal profileID As Integer, ByRef aaID As Integer) As Boolean
        Dim dstmp As DataSet = Nothing
        Try
            dstmp = _localData.GetDataSet("SELECT AA_ID FROM vwEDBI_AssignedActions WHERE Profile_ID = " & profileID & " AND Event_ID = " & eventID)
            If Not dstmp.Tables.Count <= 0 Then
                If dstmp.Tables(0).Rows.Count > 0 Then
                    aaID = CInt(dstmp.Tables(0).Rows(0)("AA_ID"))
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw
        Finally
            If Not dstmp Is Nothing Then
                dstmp.Dispose()
                dstmp = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Adds one output row per fixed-values row. For each column of resultSet's first table, it
    ''' finds mappings whose target field has that name and copies the value stored under that
    ''' column name in the current fixed-values row into the mapped source field, with spaces
    ''' removed. It then writes every fixed value, translated when translations exist, into the same
    ''' row. Errors are swallowed, and with no Return reached the function yields False.
    ''' </summary>
    Private Function LoadXMLOutputDataTableValues(ByVal assignedActionID As Integer, ByRef xmlOutputTable As DataTable, ByVal resultSet As DataSet, ByVal mappingData As DataSet, ByVal columnTranslations As DataSet) As Boolean
        Dim rows() As DataRow = Nothing
        Dim gtmColumn As DataColumn
        Dim newRow As DataRow = Nothing
        Dim mRow As DataRow
        Dim areThereTranslations As Boolean = False
        Dim fv As DataTable = Nothing
        Dim fvRow As DataRow

        Try
            areThereTranslations = AreThereAnyColumnTranslations(columnTranslations)
            fv = GetFixedValuesDataTable(assignedActionID)

            For Each row As DataRow In fv.Rows
                'Add a new row to XML
                newRow = xmlOutputTable.NewRow()

                'Loop through column(s) for a row
                For Each gtmColumn In resultSet.Tables(0).Columns
                    'Get the associated mapping table column name
                    rows = mappingData.Tables(0).Select("FM_To_Field_VC = '" & EscapeSingleQuote(gtmColumn.ColumnName) & "'")
                    'Using the mapping table column name, get the gtm column name and assign value from detail row to new row
                    For Each mRow In rows
                        newRow.Item(mRow("FM_From_Field_VC").ToString().Replace(Convert.ToChar(32), String.Empty)) = row.Item(gtmColumn.ColumnName).ToString()
                    Next
                Next

                If Not fv Is Nothing Then
                    For Each fvRow In fv.Rows
                        If areThereTranslations Then
                            fvRow("FV_Value_VC") = ProcessColumnTranslations(columnTranslations, CStr(fvRow("FM_From_Field_VC")), CStr(fvRow("FV_Value_VC")))
                        End If
                        newRow.Item(fvRow("FM_From_Field_VC").ToString().Replace(Convert.ToChar(32), String.Empty)) = fvRow.Item("FV_Value_VC").ToString()
                    Next
                End If

                'Add the new row to XML dataTable
                xmlOutputTable.Rows.Add(newRow)
            Next

        Catch ex As Exception

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Builds one output row per source row. For each position z in _colArrayList, it finds the
    ''' mapping rows for that {table, column} pair and writes the z-th value of the source row into
    ''' each mapped output column, so the source columns must come in the same order as the parsed
    ''' SELECT list. Values are trimmed, DBNull becomes an empty string, and scripts run before
    ''' translations. Fixed values are written last. Any error, including a column script failure,
    ''' returns False.
    ''' </summary>
    Private Function LoadFinalResultsDataTableValues(ByVal assignedActionID As Integer, ByRef finalResultsTable As DataTable, ByVal resultsTable As DataTable, _
            ByVal columnsMapped As DataTable, ByVal columnTranslations As DataTable, ByVal defaultValues As DataTable) As Boolean
        Dim rows() As DataRow = Nothing
        Dim gtmColumn As DataColumn
        Dim newRow As DataRow = Nothing
        Dim mRow As DataRow
        Dim areThereColumnScripts As Boolean = False
        Dim colValue As String = String.Empty

        Dim areThereTranslations As Boolean = False
        Dim fv As DataTable = Nothing
        Dim fvRow As DataRow
        Dim z As Integer
        Try
            areThereColumnScripts = Me.AreThereColumnScripts(assignedActionID)
            areThereTranslations = AreThereAnyColumnTranslations(columnTranslations)
            fv = GetFixedValuesDataTable(assignedActionID)

            'Loop through each row in the resultsTable to add to finalresultTable
            If Not resultsTable Is Nothing Then
                ' Example for DB Select: _colArrayList holds {Orders, No} and {Orders, Cust}, and
                ' the source row is (1001, DBNull). Mappings with FM_To_Table_VC/FM_To_Field_VC
                ' Orders/No and Orders/Cust have FM_From_Field_VC "Order No" and "Customer". With
                ' no translations, the output row gets OrderNo = 1001 and Customer = "".
                For Each row As DataRow In resultsTable.Rows
                    'Add a new row to XML
                    newRow = finalResultsTable.NewRow

                    'Loop through column(s) from _colArrayList added in the SQLSelect sql statement
                    For z = 0 To _colArrayList.Count - 1
                        'Get the associated mapping table columns mapped based on whether the sql is SELECT or INSERT/UPDATE
                        If _action = SQLType.SQLSelect Then
                            'If sql statement is SELECT, then  
                            rows = columnsMapped.Select("FM_To_Table_VC = '" & EscapeSingleQuote(_colArrayList(z)(0)) & "' AND FM_To_Field_VC = '" & EscapeSingleQuote(_colArrayList(z)(1)) & "'")
                        Else
                            ' For Insert and Update, the pair is matched on the source side, and
                            ' the output column is named after FM_To_Field_VC, matching
                            ' CreateFinalResultsDataTable.
                            rows = columnsMapped.Select("FM_From_Table_VC = '" & _colArrayList(z)(0) & "' AND FM_From_Field_VC = '" & _colArrayList(z)(1) & "'")
                        End If
                        For Each mRow In rows
                            'Get the column value
                            If _action = SQLType.SQLSelect Then
                                ' When the assignment has any column script, every mapped cell
                                ' goes through ExecuteColumnScript, which returns unscripted
                                ' values unchanged. A configured translation is then applied to
                                ' the script's output. DBNull reaches the script as it is.
                                If areThereColumnScripts Then
                                    Try
                                        If areThereTranslations Then
                                            'Run column translation on value 
                                            newRow.Item(CleanG2ColumnName(mRow("FM_From_Field_VC").ToString())) = ProcessColumnTranslations(columnTranslations, defaultValues, mRow("FM_From_Field_VC"), ExecuteColumnScript(columnsMapped, mRow("FM_To_Field_VC"), row(z)).ToString().Trim).Trim()
                                        Else
                                            'Run column script on value and add to return column
                                            newRow.Item(CleanG2ColumnName(mRow("FM_From_Field_VC").ToString())) = ExecuteColumnScript(columnsMapped, _colArrayList(z)(1), row(z)).ToString().Trim()
                                        End If
                                        Continue For
                                    Catch ex As Exception
                                        _log.Error("An error occurred while processing column script.", ex)
                                        Return False
                                    End Try
                                Else
                                    'This is not a script column so get the value from the result set
                                    'Run column translations on value (if configured) and add to new row
                                    If areThereTranslations Then
                                        ' A null source value is translated as an empty string, so
                                        ' a translation row whose server value is empty can supply
                                        ' a value for nulls.
                                        If row(z) Is DBNull.Value Then
                                            newRow(CleanG2ColumnName(mRow("FM_From_Field_VC").ToString())) = ProcessColumnTranslations(columnTranslations, defaultValues, mRow("FM_From_Field_VC"), String.Empty).Trim
                                        Else
                                            newRow(CleanG2ColumnName(mRow("FM_From_Field_VC").ToString())) = ProcessColumnTranslations(columnTranslations, defaultValues, mRow("FM_From_Field_VC"), row(z).ToString.Trim).Trim
                                        End If
                                        'Add value to new row
                                    Else
                                        If row(z) Is DBNull.Value Then
                                            newRow(CleanG2ColumnName(mRow("FM_From_Field_VC").ToString())) = String.Empty
                                        Else
                                            'strip all spaces from and column name and add value to new row
                                            newRow(CleanG2ColumnName(mRow("FM_From_Field_VC").ToString())) = row(z).ToString.Trim
                                        End If
                                    End If
                                End If
                            Else
                                ' Mirrors the DB Select branch, but the output column and the
                                ' translation key use FM_To_Field_VC, and the script lookup uses
                                ' the source field.
                                If areThereColumnScripts Then
                                    Try
                                        If areThereTranslations Then
                                            'Run column translation on value
                                            newRow.Item(mRow("FM_To_Field_VC").ToString()) = ProcessColumnTranslations(columnTranslations, defaultValues, mRow("FM_To_Field_VC"), ExecuteColumnScript(columnsMapped, mRow("FM_From_Field_VC"), row(z)).ToString.Trim).Trim
                                        Else
                                            'Run column script on value and add to XML
                                            newRow.Item(mRow("FM_To_Field_VC").ToString()) = ExecuteColumnScript(columnsMapped, _colArrayList(z)(1), row(z)).ToString().Trim
                                        End If
                                        Continue For
                                    Catch ex As Exception
                                        _log.Error("An error occurred while processing column script.", ex)
                                        Return False
                                    End Try
                                Else
                                    'This is not a script column so get the value from the result set
                                    If areThereTranslations Then
                                        If row(z) Is DBNull.Value Then
                                            newRow.Item(mRow("FM_To_Field_VC").ToString()) = ProcessColumnTranslations(columnTranslations, defaultValues, mRow("FM_To_Field_VC"), String.Empty).Trim
                                        Else
                                            newRow.Item(mRow("FM_To_Field_VC").ToString()) = ProcessColumnTranslations(columnTranslations, defaultValues, mRow("FM_To_Field_VC"), row(z).ToString.Trim).Trim
                                        End If
                                    Else
                                        If row(z) Is DBNull.Value Then
                                            newRow.Item(mRow("FM_To_Field_VC").ToString()) = String.Empty
                                        Else
                                            newRow.Item(mRow("FM_To_Field_VC").ToString()) = row(z).ToString.Trim
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next

                    ' Fixed values are written after the mapped values, so a fixed value for the
                    ' same output column replaces the mapped one. For DB Select the fixed value's
                    ' source field names the column; for Insert and Update its target field does.
                    If Not fv Is Nothing Then
                        _log.Debug("Loading fixed values")
                        For Each fvRow In fv.Rows
                            If _action = SQLType.SQLSelect Then
                                If areThereTranslations Then
                                    'Run column translation on value 
                                    newRow.Item(CleanG2ColumnName(fvRow("FM_From_Field_VC").ToString())) = ProcessColumnTranslations(columnTranslations, defaultValues, fvRow("FM_From_Field_VC"), fvRow("FV_Value_VC")).Trim
                                Else
                                    'Add value to XML
                                    newRow.Item(CleanG2ColumnName(fvRow("FM_From_Field_VC").ToString())) = fvRow.Item("FV_Value_VC").ToString.Trim
                                End If
                            Else
                                If areThereTranslations Then
                                    'Run column translation on value 
                                    newRow.Item(fvRow("FM_To_Field_VC").ToString()) = ProcessColumnTranslations(columnTranslations, defaultValues, fvRow("FM_To_Field_VC"), fvRow("FV_Value_VC")).Trim
                                Else
                                    'Add value to XML 
                                    newRow.Item(fvRow("FM_To_Field_VC").ToString()) = fvRow.Item("FV_Value_VC").ToString.Trim
                                End If
                            End If

                        Next
                    End If

                    'Add the new row to final XML dataTable
                    finalResultsTable.Rows.Add(newRow)
                Next
            Else
                ' With no source table at all (resultsTable is Nothing), a single row holding only
                ' the fixed values is produced, and only when at least one fixed value exists.
                If Not fv Is Nothing Then
                    _log.Debug("Loading fixed values")
                    'Add a new row to XML: one record holds all the fixed values
                    newRow = finalResultsTable.NewRow
                    For Each fvRow In fv.Rows

                        If _action = SQLType.SQLSelect Then
                            If areThereTranslations Then
                                'Run column translation on value 
                                newRow.Item(CleanG2ColumnName(fvRow("FM_From_Field_VC").ToString())) = ProcessColumnTranslations(columnTranslations, defaultValues, fvRow("FM_From_Field_VC"), fvRow("FV_Value_VC")).Trim
                            Else
                                'Add value to XML
                                newRow.Item(CleanG2ColumnName(fvRow("FM_From_Field_VC").ToString())) = fvRow.Item("FV_Value_VC").ToString.Trim
                            End If
                        Else
                            If areThereTranslations Then
                                'Run column translation on value 
                                newRow.Item(fvRow("FM_To_Field_VC").ToString()) = ProcessColumnTranslations(columnTranslations, defaultValues, fvRow("FM_From_Field_VC"), fvRow("FV_Value_VC")).Trim
                            Else
                                'Add value to XML 
                                newRow.Item(fvRow("FM_To_Field_VC").ToString()) = fvRow.Item("FV_Value_VC").ToString.Trim
                            End If
                        End If
                    Next

                    'Add the new row to XML dataTable
                    If fv.Rows.Count > 0 Then finalResultsTable.Rows.Add(newRow)
                End If
            End If

            _log.Debug("Finished loading final results datatable")
            Return True

        Catch ex As Exception
            _log.Error("CMDI.LoadFinalResultsDataTableValues", ex)
            Return False
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Builds an INSERT for one results row. The target table is the first distinct FM_To_Table_VC
    ''' mapped to the assignment. Each mapping row adds a column and a value read from dataRow by
    ''' FM_To_Field_VC. String-like types are quoted with their quotes doubled; other types are
    ''' inserted as raw text, and an empty one as NULL. Any error is logged and replaced with a
    ''' general exception, so the method either returns True or throws.
    ''' </summary>
    Private Function GenerateInsert(ByVal assignedActionID As Integer, ByVal providerType As Integer, ByVal dsnName As String, ByVal dataRow As DataRow, ByRef insertStatement As String) As Boolean

        Dim queryStart As String
        Dim colQuery As System.Text.StringBuilder
        Dim Start As String
        Dim [End] As String
        Dim dt As DataTable
        Dim result As Boolean
        Dim tableName As String
        Dim syntax As CSyntax
        Dim columns As String
        Dim values As String
        Dim toTable As DataSet = Nothing
        Dim columnsMapped As DataSet = Nothing
        Dim g2TableName As String = ""

        queryStart = "INSERT INTO "
        Start = ""
        [End] = ""
        columns = ""
        colQuery = New System.Text.StringBuilder()
        Dim valueQuery As New System.Text.StringBuilder()
        syntax = Nothing
        dt = Nothing
        values = ""
        Try

            'Get the destination table from the mapping table
            'Get G2 Table Name for Insert Statement
            syntax = New CSyntax(dsnName, providerType)

            ' When the mappings name several target tables, only the first row's table is used. An
            ' assignment with no mappings makes Rows(0) throw.
            toTable = _localData.GetDataSet("SELECT DISTINCT(FM_To_Table_VC) FROM [DI_Fields_Mapped_T] WHERE [AA_ID] = " & assignedActionID)
            g2TableName = toTable.Tables(0).Rows(0)("FM_To_Table_VC")
            syntax.GetEnclosingCharacters(Start, [End])
            g2TableName = syntax.FormatTableName(g2TableName, Start, [End], True)
            queryStart &= g2TableName 'This portion of the insert SQL query is basically INSERT INTO myTable
            'Get the G2 columns from the mapping part of Event Profile
            'Get G2 Columns
            columnsMapped = _localData.GetDataSet("SELECT * FROM DI_Fields_Mapped_T WHERE AA_ID = " & assignedActionID)
            For Each toRow As DataRow In columnsMapped.Tables(0).Rows
                'Add Table.Column name to Insert SQL query 
                colQuery.Append(Start & toRow("FM_To_Field_VC").ToString & [End] & ", ") ': the basic query at the section is: (myColumn1, myCol2,.....)
                'Add column value to Insert SQL query
                'this portion of the insertSQL is always in the form of VALUES("value1", "value2", .........)
                Select Case toRow("FM_To_Type_VC").ToString.ToUpper
                    ' Example: mappings Name (VARCHAR) and Qty (INT), with row values O'Brien and
                    ' empty, give the column list (Name, Qty), each name in the driver's quotes,
                    ' and the values ('O''Brien', NULL).
                    Case "STRING", "VARCHAR", "DATETIME"
                        valueQuery.Append("'" & EscapeSingleQuote(dataRow(toRow("FM_To_Field_VC").ToString).ToString) & "', ")
                    Case Else
                        'An empty value has no unquoted literal, so it goes in as NULL
                        Dim fieldValue As String = dataRow(toRow("FM_To_Field_VC").ToString).ToString
                        valueQuery.Append(If(fieldValue = "", "NULL", fieldValue) & ", ")
                End Select
            Next

            ' Remove(Length − 2, 2) drops the trailing ", ". With no mapping rows the string is
            ' empty, Remove throws, and the error surfaces as the general exception.
            columns = colQuery.ToString
            'Remove the last comma and space from the column list
            columns = columns.Remove(columns.Length - 2, 2)
            'Add column list to insert SQL query 
            queryStart = queryStart & " (" & columns & ")"
            'When this function exits an insert SQL query is ready to be used that looks like:
            'Insert Into myTable (col1,col2 ,....)

            values = valueQuery.ToString
            'Remove the last comma and space from the value list
            values = values.Remove(values.Length - 2, 2)
            'Add values to Insert SQL query
            queryStart = queryStart & " VALUES (" & values & ")"

            ' MySQL statements get a closing ';'.
            If syntax.MySQLODBC Then
                queryStart &= ";"
            End If
            'Should now read: INSERT INTO myTable (col1, col2, ...) VALUES (value1, value2, ...)
            insertStatement = queryStart
            _log.Debug("Insert statement successfully generated")
            Return True

        Catch ex As Exception
            _log.Error("CMDI.GenerateInsert", ex)
            ' The original exception has just been logged. Callers receive only this general
            ' message, so the log is where the cause can be found.
            Throw New Exception("An error has occurred while processing your request." & ControlChars.CrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If Not toTable Is Nothing Then
                toTable.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds one UPDATE from the first row of resultsTable. The table and key column come from the
    ''' action row's UK_ fields; if either is empty, nothing is built and False is returned. Every
    ''' mapped target field except the key goes into SET, and the key's value goes into WHERE.
    ''' </summary>
    Private Function GenerateUpdate(ByVal assignedActionID As Integer, ByVal dataRow As DataRow, ByVal resultsTable As DataTable, ByRef updateStatement As String) As Boolean

        Dim queryStart As String
        Dim colQuery As System.Text.StringBuilder
        Dim Start As String, [End] As String
        Dim dt As DataTable
        Dim result As Boolean
        Dim tableName As String
        Dim syntax As CSyntax
        Dim columns As String
        Dim values As String
        Dim columnsMapped As DataTable = Nothing
        Dim ukColumn As String = ""

        queryStart = "UPDATE "
        Start = ""
        [End] = ""
        values = ""
        colQuery = New System.Text.StringBuilder()
        syntax = Nothing
        dt = Nothing
        tableName = ""
        Try
            If dataRow("UK_Table_Name_VC") = "" Or dataRow("UK_Column_Name_VC") = "" Then
                Return False
            End If
            'Get the table name and column name for the update where clause
            syntax = New CSyntax(dataRow("Connection_DSN_Name_VC"), CType(dataRow("Connection_Provider_Type_IN"), CInherits.ConnectionType))
            If syntax Is Nothing Then Return False
            syntax.GetEnclosingCharacters(Start, [End])

            'Get the destination table from the mapping table
            columnsMapped = _localData.GetDataTable("SELECT * FROM DI_Fields_Mapped_T WITH(READPAST) WHERE AA_ID = " & assignedActionID)
            queryStart = queryStart & syntax.FormatTableName(dataRow("UK_Table_Name_VC"), Start, [End], True) & " SET "
            'Get the column mapped to the Unique Key
            For Each toRow As DataRow In columnsMapped.Rows
                'Get the table name and column name for the update set clause 
                Select Case toRow("FM_To_Field_VC") <> dataRow("UK_Column_Name_VC")
                    Case True
                        'Create the update set clause
                        Select Case toRow("FM_To_Type_VC").ToString.ToUpper
                            ' Example: key ID (INT), mappings ID, Name and Qty, first row ID = 7,
                            ' Name = A, Qty empty. The result is UPDATE <table> SET Name = 'A',
                            ' Qty = NULL WHERE ID = 7, with identifiers in the driver's quotes.
                            Case "STRING", "VARCHAR", "DATETIME"
                                colQuery.Append(Start & toRow("FM_To_Field_VC").ToString() & [End] & " = '" & EscapeSingleQuote(resultsTable.Rows(0).Item(toRow("FM_To_Field_VC").ToString()).ToString) & "', ")
                            Case Else
                                'An empty value has no unquoted literal, so it is set to NULL
                                Dim fieldValue As String = resultsTable.Rows(0).Item(toRow("FM_To_Field_VC").ToString()).ToString
                                colQuery.Append(Start & toRow("FM_To_Field_VC").ToString() & [End] & " = " & If(fieldValue = "", "NULL", fieldValue) & ", ")
                        End Select
                    ' The key column is left out of SET, and its mapped name is remembered so the
                    ' WHERE value can be read from the same results row. If no mapping targets the
                    ' key column, ukColumn stays empty and reading the WHERE value throws.
                    Case Else
                        'Ignore the Unique Key column. make a note of the name
                        ukColumn = toRow("FM_To_Field_VC")
                End Select
            Next
            'Remove the last comman and space from the value list.
            columns = colQuery.ToString
            ' Drops the trailing ", ". If the key is the only mapping, SET is empty and Remove
            ' throws.
            columns = columns.Remove(columns.Length - 2, 2)

            'Create the entire update sql statement
            queryStart = queryStart + columns
            Select Case dataRow("UK_Column_Type_VC").ToString.ToUpper
                ' Only STRING and VARCHAR keys are quoted here. Every other key type, DATETIME
                ' included, is written as the raw value.
                Case "STRING", "VARCHAR"
                    'Create the update where clause
                    queryStart = queryStart & " WHERE " & Start & dataRow("UK_Column_Name_VC") & [End] & " = '" & EscapeSingleQuote(resultsTable.Rows(0).Item(ukColumn).ToString) & "'"
                Case Else
                    'Create the update where clause
                    queryStart = queryStart & " WHERE " & Start & dataRow("UK_Column_Name_VC") & [End] & " = " & resultsTable.Rows(0).Item(ukColumn)
            End Select

            If syntax.MySQLODBC Then
                queryStart &= ";"
            End If
            updateStatement = queryStart
            _log.Debug("Update statement successfully generated")
            Return True

        Catch ex As Exception
            _log.Error("CMDI.GenerateUpdate", ex)
            Throw New Exception("An error has occurred while processing your request." & ControlChars.CrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Gets the syntax for text, MSSQL or Access Driver
    ''' </summary>
    ''' <param name="dsnName">The name of the data source</param>
    ''' <param name="providerType">The Provider Type</param>
    ''' <remarks>
    ''' This method was added when we were experimenting without using the DSN connection and just the driver
    ''' Not used in this version but kept for reference
    ''' </remarks>
    Private Function GetSyntaxObject(ByVal providerType As Integer, ByVal dsnName As String) As CSyntax
        Dim syntax As CSyntax = Nothing
        Try
            ' Setting the local to Nothing in Finally does not affect the reference already being
            ' returned. Errors are logged and give Nothing.
            syntax = New CSyntax(dsnName, providerType)
            Return syntax
        Catch ex As Exception
            _log.Error("CMDI.GetSyntaxObject", ex)
            Return Nothing
        Finally
            syntax = Nothing
        End Try
    End Function

#End Region

#Region " Fixed Values "

    ''' <summary>
    ''' Returns the fixed values configured for the assignment. The loaders above read
    ''' FM_From_Table_VC, FM_From_Field_VC, FM_To_Field_VC and FV_Value_VC from these rows.
    ''' </summary>
    Private Function GetFixedValuesDataTable(ByVal assignedActionID As Integer) As DataTable
        Try
            Return _localData.GetDataTable("SELECT * FROM vwEDBI_FieldsMappedFixedValues WITH(READPAST) WHERE AA_ID = " & assignedActionID)
        Catch ex As Exception
            _log.Error("CMDI.GetFixedValuesDataTable", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the first FV_Value_VC whose FM_ID matches, or an empty string when none does.
    ''' </summary>
    Private Function GetFixedValueForPush(ByVal fixedValues As DataTable, ByVal fmID As Integer) As String
        Dim row As DataRow
        Try
            Dim FMFields() As DataRow = fixedValues.Select("FM_ID = " & fmID)
            For Each row In FMFields
                Return row("FV_Value_VC")
            Next
            Return ""
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#Region " XML Result Set "

    ''' <summary>
    ''' Renames the caller's table to Records, and the new name stays on it. The table is wrapped in
    ''' a DataSet named ResultSet, so GetXml yields ResultSet and Records elements around the
    ''' values. Finally detaches the table so it can join another DataSet later.
    ''' </summary>
    Private Function GetXMLResultOutput(ByVal resultTable As DataTable) As String
        Dim dSet As DataSet = Nothing
        Try
            'Load DataSet, Write DataSet to XML and return output
            dSet = New DataSet("ResultSet")
            resultTable.TableName = "Records"
            dSet.Tables.Add(resultTable)
            Return dSet.GetXml()

        Catch ex As Exception
            Throw
        Finally
            If Not dSet Is Nothing Then
                dSet.Tables.Remove(resultTable)
                dSet.Dispose()
                dSet = Nothing
            End If
        End Try
    End Function

#End Region

#Region " Column Translations "

    ''' <summary>
    ''' Translation for the DataSet shape of the mappings. It matches on FM_To_Field_VC and never
    ''' consults default values.
    ''' </summary>
    Private Function ProcessColumnTranslations(ByVal columnTranslations As DataSet, ByVal columnName As String, ByVal inColumnValue As String) As String
        Dim row() As DataRow = Nothing
        Try
            If IsColumnTranslated(columnTranslations, columnName, row) Then
                Return GetColumnTranslationValue(row, inColumnValue)
            Else
                Return inColumnValue
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' An explicit translation wins. Without one, a DB Select checks whether the column is listed
    ''' in the default values and, if it is, validates the value there, which turns an unrecognised
    ''' value into an empty string. Insert and Update return the value unchanged in that case.
    ''' </summary>
    Private Function ProcessColumnTranslations(ByVal columnTranslations As DataTable, ByVal defaultValues As DataTable, _
            ByVal columnName As String, ByVal inColumnValue As String) As String
        Dim row() As DataRow = Nothing
        Try
            If IsColumnTranslated(columnTranslations, columnName, row) Then
                Return GetColumnTranslationValue(row, inColumnValue)
            ElseIf _action = SQLType.SQLSelect AndAlso IsColumnTranslatable(defaultValues, columnName) Then
                Return ValidateTranslatableValue(defaultValues, columnName, inColumnValue)
            Else
                Return inColumnValue
            End If
        Catch ex As Exception
            _log.Error("CMDI.ProcessColumnTranslations", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Direction follows _action. DB Select maps a server value to its MCM value; Insert and Update
    ''' map an MCM value back to the server value. When FM_From_Type_VC is Boolean, the comparison
    ''' uses the trimmed, case-insensitive display value instead. Example: a row with server Y and
    ''' MCM 1 turns Y into 1 on select and 1 into Y on insert. The first match wins; no match, or
    ''' the Script action, returns the input.
    ''' </summary>
    Private Function GetColumnTranslationValue(ByVal row() As DataRow, ByVal inColumnValue As String) As String
        Dim i As Integer
        Try
            For i = 0 To row.Length - 1
                Select Case _action
                    Case SQLType.SQLSelect
                        If row(i)("CT_Server_Value_VC") = inColumnValue Then
                            Return row(i)("CT_MCM_Value_VC")
                        End If
                    Case SQLType.SQLInsert, SQLType.SQLUpdate
                        If row(i)("FM_From_Type_VC") = "Boolean" Then
                            If row(i)("CT_MCM_Display_Value_VC").ToString.Trim.ToUpper = inColumnValue.Trim.ToUpper Then
                                Return row(i)("CT_Server_Value_VC")
                            End If
                        Else
                            If row(i)("CT_MCM_Value_VC") = inColumnValue Then
                                Return row(i)("CT_Server_Value_VC")
                            End If
                        End If

                End Select

            Next
            Return inColumnValue
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' row receives every translation row for the target field; the method returns True when there
    ''' is at least one.
    ''' </summary>
    Private Function IsColumnTranslated(ByVal columnTranslations As DataSet, ByVal columnName As String, ByRef row() As DataRow) As Boolean
        Try
            row = columnTranslations.Tables(0).Select("FM_To_Field_VC = '" & EscapeSingleQuote(columnName) & "'")
            If row.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The key field follows _action: FM_From_Field_VC for DB Select, FM_To_Field_VC for Insert and
    ''' Update. The matched rows go back in row for GetColumnTranslationValue.
    ''' </summary>
    Private Function IsColumnTranslated(ByVal columnTranslations As DataTable, ByVal columnName As String, ByRef row() As DataRow) As Boolean
        Try
            If _action = SQLType.SQLSelect Then
                row = columnTranslations.Select("FM_From_Field_VC = '" & columnName & "'")
            Else
                row = columnTranslations.Select("FM_To_Field_VC = '" & EscapeSingleQuote(columnName) & "'")
            End If

            If row.Length > 0 Then
                _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column [" & columnName & "] is translated")
                Return True
            Else
                _log.Debug("Event Profile - " & _eventProfileName & " (" & _actionDescription & "): Column [" & columnName & "] is NOT translated")
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns False for Nothing, for a DataSet without tables, or for a first table with no rows.
    ''' </summary>
    Private Function AreThereAnyColumnTranslations(ByVal columnTranslations As DataSet) As Boolean
        Try
            If Not columnTranslations Is Nothing AndAlso Not columnTranslations.Tables.Count <= 0 AndAlso columnTranslations.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns False for Nothing or for a table with no rows.
    ''' </summary>
    Private Function AreThereAnyColumnTranslations(ByVal columnTranslations As DataTable) As Boolean
        Try
            If Not columnTranslations Is Nothing AndAlso columnTranslations.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            _log.Error("CMDI.AreThereAnyColumnTranslations", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' A column is translatable when at least one default-values row names it in
    ''' Import_Column_Name_VC.
    ''' </summary>
    Private Function IsColumnTranslatable(ByVal defaultValues As DataTable, ByVal columnName As String) As Boolean
        Try
            Dim row() As DataRow = defaultValues.Select("Import_Column_Name_VC = '" & columnName & "'")
            If row.Length > 0 Then
                _log.Debug("Column [" & columnName & "] is translatable")
                Return True
            Else
                _log.Debug("Column [" & columnName & "] is NOT translatable")
                Return False
            End If
        Catch ex As Exception
            _log.Error("CMDI.IsColumnTranslatable", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The first pass compares the input with the friendly values, trimmed and case-insensitive,
    ''' and returns the matching internal value. The second pass accepts the internal value itself
    ''' and returns the stored spelling. Example: with friendly Prepaid and internal PP, both
    ''' prepaid and pp give PP, while xyz gives an empty string and a warning.
    ''' </summary>
    Private Function ValidateTranslatableValue(ByVal defaultValues As DataTable, ByVal columnName As String, ByVal inColumnValue As String) As String
        Try
            _log.Debug("Checking if imported value for Column [" & columnName & "] is valid")
            For Each row As DataRow In defaultValues.Select("Import_Column_Name_VC = '" & columnName & "'")
                If row("G2_Friendly_Value_VC").ToString.Trim.ToUpper = inColumnValue.Trim.ToUpper Then
                    _log.Debug("Imported value matches EDBI 'friendly' value")
                    Return row("G2_Internal_Value_VC").ToString()
                End If
            Next

            For Each row As DataRow In defaultValues.Select("Import_Column_Name_VC = '" & columnName & "'")
                If row("G2_Internal_Value_VC").ToString.Trim.ToUpper = inColumnValue.Trim.ToUpper Then
                    _log.Debug("Imported value matches G2 'internal' value")
                    Return row("G2_Internal_Value_VC").ToString()
                End If
            Next

            _log.Warn("Invalid value (" & inColumnValue & ") for Column [" & columnName & "]")
            Return String.Empty
        Catch ex As Exception
            _log.Error("CMDI.ValidateTranslatableValue", ex)
            Throw
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sets the six mapped flags from the column mappings of a DB Select for events 1 and 2. For
    ''' each map table name in the pull mapping, a flag is set when at least one mapped column's
    ''' FM_From_Table_VC equals that name. Names outside the six listed cases set nothing.
    ''' </summary>
    Private Sub SetTransactionMappingFlags(ByVal eventID As Integer, ByVal columnsMapped As DataTable)

        Dim mapTable As DataTable = Nothing
        Dim row As DataRow
        Dim mRow As DataRow

        Try

            ' Both events read the pull mapping rows stored under Event_ID 1.
            If eventID = 1 Or eventID = 2 Then

                mapTable = _localData.GetDataTable("SELECT * FROM DI_MCM_Pull_Mapping_T WHERE Event_ID = 1")
                For Each row In mapTable.Rows
                    ' Exit For leaves this inner loop at the first mapped column from that table,
                    ' since one match is enough to set the flag.
                    For Each mRow In columnsMapped.Select("FM_From_Table_VC = '" & row("Map_Table_VC") & "'")
                        Select Case row("Map_Table_VC")
                            Case "Shipment Information"
                                _shipmentMapped = True
                                Exit For
                            Case "Ship To"
                                _shipToMapped = True
                                Exit For
                            Case "Ship From"
                                _shipFromMapped = True
                                Exit For
                            Case "Package"
                                _packageMapped = True
                                Exit For
                            Case "Commodities"
                                _commodityMapped = True
                                Exit For
                            Case "Intl Documents"
                                _documentMapped = True
                                Exit For
                        End Select
                    Next

                Next

            End If

        Catch ex As Exception
            _log.Error("An error occurred while retrieving Select Action configurations.", ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Removes spaces and parentheses, so Weight (kg) becomes Weightkg. CreateFinalResultsDataTable
    ''' and LoadFinalResultsDataTableValues must both use this function to produce matching column
    ''' names.
    ''' </summary>
    Private Function CleanG2ColumnName(ByVal inColName As String) As String
        Dim outColName As String = String.Empty
        Try

            'Strip any invalid characters from use in column name (i.e. spaces and parantesis)
            outColName = inColName
            outColName = outColName.Replace(Convert.ToChar(32), String.Empty)
            outColName = outColName.Replace("(", String.Empty)
            outColName = outColName.Replace(")", String.Empty)

            Return outColName

        Catch ex As Exception
            'Not a big deal... return in value and let it bomb elsewhere.
            Return inColName
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a non-string key can go into SQL without quotes. A decimal with an optional
    ''' sign and a decimal point, parsed in the invariant culture, passes: -12.5 stays -12.5. 1,000
    ''' and 1e5 fail and are quoted. True or False in any case is returned as given. Anything else,
    ''' such as A-1, becomes 'A-1'. Leading or trailing spaces are not allowed by these styles, so
    ''' callers pass trimmed text.
    ''' </summary>
    Private Function FormatNonStringKey(ByVal value As String) As String
        Dim number As Decimal
        If Decimal.TryParse(value, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, number) Then
            Return value
        End If
        If String.Equals(value, "True", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(value, "False", StringComparison.OrdinalIgnoreCase) Then
            Return value
        End If
        Return "'" & EscapeSingleQuote(value) & "'"
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a SQL string literal: O'Brien becomes
    ''' O''Brien. For Nothing, Contains throws, the error is logged, and Nothing is returned.
    ''' </summary>
    Private Function EscapeSingleQuote(ByVal inString As String) As String
        Try
            'Double any single quotes
            If inString.Contains("'") Then
                inString = inString.Replace("'", "''")
            End If

            Return inString
        Catch ex As Exception
            _log.Error("CMDI.EscapeSingleQuote", ex)
            Return inString
        End Try
    End Function

End Class
