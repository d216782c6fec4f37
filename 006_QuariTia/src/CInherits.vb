''' <summary>
''' Holds the settings a configuration object carries, as plain get/set properties over private
''' fields: connection details (DSN and SQL), profile, event and action identity, key and primary or
''' update key columns, queries, field mappings, script text and column translations. The class
''' cannot be created directly; derived classes inherit all of these members. No setter validates or
''' normalises its value, and no property reads or changes another property's field. Three enums
''' name action kinds, connection providers and interval events, and ResetConnectionData returns
''' only the connection group to its starting values.
''' </summary>
Public MustInherit Class CInherits

#Region "Private Variables"
    ''' <summary>
    ''' Connection group: these eleven fields are the ones ResetConnectionData sets back to exactly
    ''' these starting values, so a new object and a reset one read the same.
    ''' </summary>
    Private _connectionID As Long = 0
    ''' <summary>
    ''' Kept as Integer although Connection_Provider_Type exposes ConnectionType. 0 matches no
    ''' member, so the provider reads as 0 until it is set.
    ''' </summary>
    Private _connectionProviderType As Integer = 0
    ''' <summary>
    ''' The DSN fields and the SQL fields below are independent: setting one set leaves the other
    ''' untouched, and setting Connection_Provider_Type clears neither.
    ''' </summary>
    Private _connectionDSNName As String = "", _connectionDSNUser As String = "", _connectionDSNPassword As String = ""
    Private _connectionSQLName As String = "", _connectionSQLCatalog As String = "", _connectionSQLDataSource As String = "", _
                _connectionSQLUser As String = "", _connectionSQLPassword As String = ""
    Private _connectionSQLIntegratedSecurity As Boolean = False
    ''' <summary>
    ''' _actionID is an Integer behind the ActionType property Action_ID, while the profile and
    ''' event IDs are Long. All three start at 0, and 0 matches no ActionType member.
    ''' </summary>
    Private _profileID As Long = 0, _eventID As Long = 0, _actionID As Integer = 0
    ''' <summary>
    ''' These text fields start as empty strings, not Nothing, and stay that way unless a caller
    ''' assigns Nothing.
    ''' </summary>
    Private _profileDescription As String = "", _profileName As String = "", _eventPromptName As String = "", _eventPromptDescription As String = ""
    Private _profileActive As Boolean = False
    Private _actionDescription As String = "", _actionDetails As String = ""
    ''' <summary>
    ''' Key from/to fields are separate table, field and data type texts that start empty. _keyOrder
    ''' starts at 0.
    ''' </summary>
    Private _keyFromTable As String = "", _keyFromField As String = "", _keyFromDataType As String = ""
    Private _keyToTable As String = "", _keyToField As String = "", _keyToDataType As String = ""
    Private _keyOrder As Integer = 0
    Private _primaryTableName As String = "", _primaryColumnName As String = "", _primaryColumnType As String = ""
    Private _primaryKeyID As Long = 0
    Private _updateKeyTableName As String = "", _updateKeyColumnName As String = "", _updateKeyColumnType As String = ""
    Private _batchImportOption As Integer = 0
    Private _queryID As Long = 0
    Private _insertQuery As String = "", _selectQuery As String = "", _updateQuery As String = ""
    Private _fieldsMappedID As Long = 0
    ''' <summary>
    ''' _fieldsFromType and _fieldsToType have no initializer, so they are Nothing until their
    ''' properties are set. Callers using string methods on them before that get a
    ''' NullReferenceException.
    ''' </summary>
    Private _fieldsFromTable As String = "", _fieldsFromField As String = "", _fieldsFromType As String
    Private _fieldsToTable As String = "", _fieldsToField As String = "", _fieldsToType As String
    Private _fieldsMapType As Integer = 0
    Private _scriptType As Integer = 0, _importNamespaces As String = "", _mainMethod As String = "", _supportingMethod As String = ""
    ''' <summary>
    ''' Starts as Nothing. The property keeps the DataTable reference it is given, so rows changed
    ''' through any holder of that reference show through ColumnTranslationsTable too.
    ''' </summary>
    Private _translationsTable As DataTable = Nothing
    ''' <summary>
    ''' These translation strings and the fixed value are independent of the DataTable above;
    ''' setting them changes nothing in it.
    ''' </summary>
    Private _translationG2Value As String = "", _translationG2DisplayValue As String = "", _translationServerValue As String = "", _fixedValue As String = ""
    ''' <summary>
    ''' Integer, unlike the Long profile and query IDs, so an assigned action ID above 2147483647
    ''' cannot be stored here. CExisting takes assigned action IDs as Long.
    ''' </summary>
    Private _assignedActionID As Integer = 0

    ''' <summary>
    ''' The AS_ fields are separate from the fields behind the CS_ properties. Setting one group
    ''' leaves the other unchanged.
    ''' </summary>
    Private _asImportNamespaces As String = ""
    Private _asMainMethod As String = ""
    Private _asSupportingMethods As String = ""
#End Region

    ''' <summary>
    ''' ActionType values run 1 to 5 with no 0 member, so an Action_ID that was never set reads as
    ''' the unnamed value 0.
    ''' </summary>
    Public Enum ActionType
        DBSelect = 1
        DBInsert = 2
        DBUpdate = 3
        DBScript = 4
        DBDelete = 5
    End Enum

    ''' <summary>
    ''' CExisting.LoadConnections compares the Connection_Provider_Type_IN column against SQLClient
    ''' (3) and shows no rows with the other values.
    ''' </summary>
    Public Enum ConnectionType
        OleDB = 1
        Odbc = 2
        SQLClient = 3
        Oracle = 4
    End Enum

    ''' <summary>
    ''' The batch import events (6, 7 and 8) that pull rows by a date, date-time or number interval.
    ''' </summary>
    Public Enum DatabaseEventInterval
        ''' <summary>
        ''' Date is bracketed because it is a Visual Basic keyword; the member is still used as
        ''' DatabaseEventInterval.Date.
        ''' </summary>
        [Date] = 6
        DateTime = 7
        Number = 8
    End Enum

    ''' <summary>
    ''' Every property here follows the same pattern: the setter stores the value as given and the
    ''' getter returns it, so range and null checks belong to the callers.
    ''' </summary>
    Public Property Connection_ID() As Long
        Get
            Return _connectionID
        End Get
        Set(ByVal value As Long)
            _connectionID = value
        End Set
    End Property
    Public Property Connection_Provider_Type() As ConnectionType
        Get
            ' The Integer converts to ConnectionType without a check, so a stored 0 or 9 comes
            ' back as that number with no error.
            Return _connectionProviderType
        End Get
        Set(ByVal value As ConnectionType)
            ' Stores the member's number; for example, ConnectionType.Oracle is kept as 4.
            _connectionProviderType = value
        End Set
    End Property
    Public Property Connection_DSN_Name() As String
        Get
            Return _connectionDSNName
        End Get
        Set(ByVal value As String)
            _connectionDSNName = value
        End Set
    End Property
    Public Property Connection_DSN_User() As String
        Get
            Return _connectionDSNUser
        End Get
        Set(ByVal value As String)
            _connectionDSNUser = value
        End Set
    End Property
    Public Property Connection_DSN_Password() As String
        Get
            Return _connectionDSNPassword
        End Get
        Set(ByVal value As String)
            _connectionDSNPassword = value
        End Set
    End Property
    Public Property Connection_SQL_Name() As String
        Get
            Return _connectionSQLName
        End Get
        Set(ByVal value As String)
            _connectionSQLName = value
        End Set
    End Property
    Public Property Connection_SQL_Catalog() As String
        Get
            Return _connectionSQLCatalog
        End Get
        Set(ByVal value As String)
            _connectionSQLCatalog = value
        End Set
    End Property
    Public Property Connection_SQL_Data_Source() As String
        Get
            Return _connectionSQLDataSource
        End Get
        Set(ByVal value As String)
            _connectionSQLDataSource = value
        End Set
    End Property
    Public Property Connection_SQL_User() As String
        Get
            Return _connectionSQLUser
        End Get
        Set(ByVal value As String)
            _connectionSQLUser = value
        End Set
    End Property
    Public Property Connection_SQL_Password() As String
        Get
            Return _connectionSQLPassword
        End Get
        Set(ByVal value As String)
            _connectionSQLPassword = value
        End Set
    End Property
    ''' <summary>
    ''' False by default, and ResetConnectionData sets it back to False.
    ''' </summary>
    Public Property Connection_SQL_Integrated_Security() As Boolean
        Get
            Return _connectionSQLIntegratedSecurity
        End Get
        Set(ByVal value As Boolean)
            _connectionSQLIntegratedSecurity = value
        End Set
    End Property

    Public Property Profile_ID() As Long
        Get
            Return _profileID
        End Get
        Set(ByVal value As Long)
            _profileID = value
        End Set
    End Property
    Public Property Profile_Name() As String
        Get
            Return _profileName
        End Get
        Set(ByVal value As String)
            _profileName = value
        End Set
    End Property
    Public Property Profile_Description() As String
        Get
            Return _profileDescription
        End Get
        Set(ByVal value As String)
            _profileDescription = value
        End Set
    End Property
    Public Property Profile_Active() As Boolean
        Get
            Return _profileActive
        End Get
        Set(ByVal value As Boolean)
            _profileActive = value
        End Set
    End Property

    Public Property Event_ID() As Long
        Get
            Return _eventID
        End Get
        Set(ByVal value As Long)
            _eventID = value
        End Set
    End Property
    Public Property Event_Prompt_Name() As String
        Get
            Return _eventPromptName
        End Get
        Set(ByVal value As String)
            _eventPromptName = value
        End Set
    End Property
    Public Property Event_Prompt_Description() As String
        Get
            Return _eventPromptDescription
        End Get
        Set(ByVal value As String)
            _eventPromptDescription = value
        End Set
    End Property

    Public Property Action_ID() As ActionType
        Get
            ' Returns the stored Integer as ActionType: a stored 4 reads as DBScript, and a stored
            ' 9 reads as plain 9 without error.
            Return _actionID
        End Get
        Set(ByVal value As ActionType)
            ' Keeps the enum's number, so DBDelete is stored as 5.
            _actionID = value
        End Set
    End Property
    Public Property Action_Description() As String
        Get
            Return _actionDescription
        End Get
        Set(ByVal value As String)
            _actionDescription = value
        End Set
    End Property
    Public Property Action_Detail() As String
        Get
            Return _actionDetails
        End Get
        Set(ByVal value As String)
            _actionDetails = value
        End Set
    End Property

    Public Property Key_From_Table() As String
        Get
            Return _keyFromTable
        End Get
        Set(ByVal value As String)
            _keyFromTable = value
        End Set
    End Property
    Public Property Key_From_Field() As String
        Get
            Return _keyFromField
        End Get
        Set(ByVal value As String)
            _keyFromField = value
        End Set
    End Property
    Public Property Key_From_Data_Type() As String
        Get
            Return _keyFromDataType
        End Get
        Set(ByVal value As String)
            _keyFromDataType = value
        End Set
    End Property
    Public Property Key_To_Table() As String
        Get
            Return _keyToTable
        End Get
        Set(ByVal value As String)
            _keyToTable = value
        End Set
    End Property
    Public Property Key_To_Field() As String
        Get
            Return _keyToField
        End Get
        Set(ByVal value As String)
            _keyToField = value
        End Set
    End Property
    Public Property Key_To_Data_Type() As String
        Get
            Return _keyToDataType
        End Get
        Set(ByVal value As String)
            _keyToDataType = value
        End Set
    End Property
    ''' <summary>
    ''' No range limits apply, so a negative or repeated order number is stored as given.
    ''' </summary>
    Public Property Key_Order_Number() As Integer
        Get
            Return _keyOrder
        End Get
        Set(ByVal value As Integer)
            _keyOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Long and 0 until set, like the other ID properties backed by Long fields.
    ''' </summary>
    Public Property Primary_Key_ID() As Long
        Get
            Return _primaryKeyID
        End Get
        Set(ByVal value As Long)
            _primaryKeyID = value
        End Set
    End Property
    Public Property Primary_Table_Name() As String
        Get
            Return _primaryTableName
        End Get
        Set(ByVal value As String)
            _primaryTableName = value
        End Set
    End Property
    Public Property Primary_Column_Name() As String
        Get
            Return _primaryColumnName
        End Get
        Set(ByVal value As String)
            _primaryColumnName = value
        End Set
    End Property
    Public Property Primary_Column_Type() As String
        Get
            Return _primaryColumnType
        End Get
        Set(ByVal value As String)
            _primaryColumnType = value
        End Set
    End Property

    Public Property UpdateKey_TableName() As String
        Get
            Return _updateKeyTableName
        End Get
        Set(ByVal value As String)
            _updateKeyTableName = value
        End Set
    End Property
    Public Property UpdateKey_ColumnName() As String
        Get
            Return _updateKeyColumnName
        End Get
        Set(ByVal value As String)
            _updateKeyColumnName = value
        End Set
    End Property
    Public Property UpdateKey_ColumnType() As String
        Get
            Return _updateKeyColumnType
        End Get
        Set(ByVal value As String)
            _updateKeyColumnType = value
        End Set
    End Property
    ''' <summary>
    ''' Plain Integer: any value is accepted, including one outside every enum declared in this
    ''' class.
    ''' </summary>
    Public Property Batch_Import_Option() As Integer
        Get
            Return _batchImportOption
        End Get
        Set(ByVal value As Integer)
            _batchImportOption = value
        End Set
    End Property

    Public Property Query_ID() As Long
        Get
            Return _queryID
        End Get
        Set(ByVal value As Long)
            _queryID = value
        End Set
    End Property
    Public Property Select_Query() As String
        Get
            Return _selectQuery
        End Get
        Set(ByVal value As String)
            _selectQuery = value
        End Set
    End Property
    Public Property Insert_Query() As String
        Get
            Return _insertQuery
        End Get
        Set(ByVal value As String)
            _insertQuery = value
        End Set
    End Property
    Public Property Update_Query() As String
        Get
            Return _updateQuery
        End Get
        Set(ByVal value As String)
            _updateQuery = value
        End Set
    End Property

    Public Property Fields_Mapped_ID() As Long
        Get
            Return _fieldsMappedID
        End Get
        Set(ByVal value As Long)
            _fieldsMappedID = value
        End Set
    End Property
    Public Property Fields_FromTable() As String
        Get
            Return _fieldsFromTable
        End Get
        Set(ByVal value As String)
            _fieldsFromTable = value
        End Set
    End Property
    Public Property Fields_FromField() As String
        Get
            Return _fieldsFromField
        End Get
        Set(ByVal value As String)
            _fieldsFromField = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing, not an empty string, until set, because its field has no initializer.
    ''' </summary>
    Public Property Fields_FromType() As String
        Get
            Return _fieldsFromType
        End Get
        Set(ByVal value As String)
            _fieldsFromType = value
        End Set
    End Property
    Public Property Fields_ToTable() As String
        Get
            Return _fieldsToTable
        End Get
        Set(ByVal value As String)
            _fieldsToTable = value
        End Set
    End Property
    Public Property Fields_ToField() As String
        Get
            Return _fieldsToField
        End Get
        Set(ByVal value As String)
            _fieldsToField = value
        End Set
    End Property
    ''' <summary>
    ''' Also returns Nothing until set, for the same reason as Fields_FromType.
    ''' </summary>
    Public Property Fields_ToType() As String
        Get
            Return _fieldsToType
        End Get
        Set(ByVal value As String)
            _fieldsToType = value
        End Set
    End Property
    ''' <summary>
    ''' Plain Integer with no enum attached; 0 until set.
    ''' </summary>
    Public Property Fields_Map_Type() As Integer
        Get
            Return _fieldsMapType
        End Get
        Set(ByVal value As Integer)
            _fieldsMapType = value
        End Set
    End Property

    ''' <summary>
    ''' Plain Integer with no enum attached; 0 until set, and independent of ActionType.DBScript.
    ''' </summary>
    Public Property CS_ScriptType() As Integer
        Get
            Return _scriptType
        End Get
        Set(ByVal value As Integer)
            _scriptType = value
        End Set
    End Property
    Public Property CS_ImportNamespaces() As String
        Get
            Return _importNamespaces
        End Get
        Set(ByVal value As String)
            _importNamespaces = value
        End Set
    End Property
    Public Property CS_MainMethod() As String
        Get
            Return _mainMethod
        End Get
        Set(ByVal value As String)
            _mainMethod = value
        End Set
    End Property
    Public Property CS_SupportingMethods() As String
        Get
            Return _supportingMethod
        End Get
        Set(ByVal value As String)
            _supportingMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same DataTable object that was assigned, not a copy, or Nothing if none was
    ''' assigned.
    ''' </summary>
    Public Property ColumnTranslationsTable() As DataTable
        Get
            Return _translationsTable
        End Get
        Set(ByVal value As DataTable)
            _translationsTable = value
        End Set
    End Property
    Public Property CT_G2Value() As String
        Get
            Return _translationG2Value
        End Get
        Set(ByVal value As String)
            _translationG2Value = value
        End Set
    End Property
    Public Property CT_G2DisplayValue() As String
        Get
            Return _translationG2DisplayValue
        End Get
        Set(ByVal value As String)
            _translationG2DisplayValue = value
        End Set
    End Property
    Public Property CT_ServerValue() As String
        Get
            Return _translationServerValue
        End Get
        Set(ByVal value As String)
            _translationServerValue = value
        End Set
    End Property
    Public Property FixedValue() As String
        Get
            Return _fixedValue
        End Get
        Set(ByVal value As String)
            _fixedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The Integer field limits the range; a Long value over the Integer limit fails the conversion
    ''' in the setter.
    ''' </summary>
    Public Property Assigned_Action_ID() As Integer
        Get
            Return _assignedActionID
        End Get
        Set(ByVal value As Integer)
            _assignedActionID = value
        End Set
    End Property

    ''' <summary>
    ''' The AS_ properties read and write their own three fields, not those behind
    ''' CS_ImportNamespaces, CS_MainMethod and CS_SupportingMethods.
    ''' </summary>
    Public Property AS_ImportNamespaces() As String
        Get
            Return _asImportNamespaces
        End Get
        Set(ByVal value As String)
            _asImportNamespaces = value
        End Set
    End Property
    Public Property AS_MainMethod() As String
        Get
            Return _asMainMethod
        End Get
        Set(ByVal value As String)
            _asMainMethod = value
        End Set
    End Property
    Public Property AS_SupportingMethods() As String
        Get
            Return _asSupportingMethods
        End Get
        Set(ByVal value As String)
            _asSupportingMethods = value
        End Set
    End Property

    ''' <summary>
    ''' Resets only the eleven connection fields. Profile, event, action, key, query, mapping,
    ''' script and translation values keep whatever they held.
    ''' </summary>
    Public Sub ResetConnectionData()
        _connectionID = 0
        ' Provider goes back to 0, which matches no ConnectionType member.
        _connectionProviderType = 0
        _connectionDSNName = ""
        _connectionDSNUser = ""
        ' Credentials go back to empty strings rather than Nothing, so callers can call string
        ' methods on them after a reset.
        _connectionDSNPassword = ""
        _connectionSQLName = ""
        _connectionSQLCatalog = ""
        _connectionSQLDataSource = ""
        _connectionSQLUser = ""
        _connectionSQLPassword = ""
        _connectionSQLIntegratedSecurity = False
    End Sub

#Region "Private Methods"
#End Region

End Class
