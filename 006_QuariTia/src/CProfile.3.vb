Option Compare Binary
Option Explicit On

Imports System.Data.SqlClient
Imports QuariTia.CInherits

Partial Public Class CProfile
  Inherits CInherits

#Region "Member Variables"
  'Memory data tables...
#End Region

#Region "Public Methods"

#Region "DI_Profiles_T Control Interface"

  ''' <summary>
  ''' Publishes the information stored in our store procedure to the internal hidden data table.
  ''' </summary>
  ''' <remarks>
  ''' This data table is then used to build our event error and event exception table.
  ''' </remarks>
  Private Sub GetEventInfo(ByVal eventID As Integer)
    Dim dataRows() As DataRow
    Dim row As DataRow

    Try
      'Query our table for the correct event ID
      dataRows = _eventsTable.Select("Event_ID = " & eventID)
      For Each row In dataRows
        Event_ID = eventID
        Event_Prompt_Name = CStr(row("Event_Prompt_Name_VC"))
        Event_Prompt_Description = CStr(row("Event_Prompt_Desc_VC"))
      Next
    Catch ex As Exception
      Throw
    End Try

  End Sub

#End Region

#Region "DI_Actions_Assigned_T Control Interface"

  ''' <summary>
  ''' Creates the structure based off the DI_Actions_Assigned_T structure.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub AssignActions()
    Dim row As DataRow = Nothing
    Dim connectionString As String = Guid.NewGuid.ToString

    Try
      'If no table then create it.
      If _assignedActionsTable Is Nothing Then CreateActionsTable()
      'Create a new row and load it with our data...
      row = _assignedActionsTable.NewRow()
      ' Every value comes from the current class properties, so they must be loaded before this is
      ' called, as GetAssignedActionsTable does.
      row("AA_ID") = Assigned_Action_ID
      row("Action_ID") = Action_ID
      row("Connection_ID") = Connection_ID
      row("Profile_ID") = Profile_ID
      row("Description") = Action_Description
      row("Event_ID") = Event_ID
      row("Event_Prompt_Name") = Event_Prompt_Name
      row("Imports") = AS_ImportNamespaces
      row("MainMethod") = AS_MainMethod
      row("SupportingMethods") = AS_SupportingMethods
      'Add it to our table....
      _assignedActionsTable.Rows.Add(row)
    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      'Clean up...
      row = Nothing
    End Try
  End Sub  'AssignActions

  ''' <summary>
  ''' Loads the assigned actions for the current profile.
  ''' </summary>
  ''' <param name="profileID">The profile identifier to load for.</param>
  ''' <returns>A data table structure with ALL the assigned action records for the given profile.</returns>
  ''' <remarks></remarks>
  Public Function GetAssignedActionsTable(ByVal profileID As Integer, Optional ByVal readType As String = "READPAST") As DataTable
    Dim localData As DataSet = Nothing
    Dim sqlReader As DataTableReader = Nothing
    Dim strAssignedID As String = ""

    Try
      ' The table is cleared, not rebuilt, so references returned by an earlier call see the new
      ' rows. If no row is read and the table was never created, Nothing is returned.
      If _assignedActionsTable IsNot Nothing Then _assignedActionsTable.Clear()
      'Get all the assigned actions...
      localData = _localData.GetDataSet("SELECT * FROM vwEDBI_AssignedActions WITH(" & TableHint(readType) & ") WHERE Profile_ID = " & profileID)
      'Get a reader ...
      sqlReader = localData.Tables(0).CreateDataReader
      'Add them to memory...
      If sqlReader.HasRows Then
        'Loop through the records assigning them to our global method...
        Do While sqlReader.Read
          ' Each row overwrites the class properties, and AssignActions copies them into a table
          ' row. After the loop the properties hold the last row's values.
          Assigned_Action_ID = CInt(sqlReader("AA_ID"))
          Action_ID = CType(CInt(sqlReader("Action_ID")), ActionType)
          Connection_ID = CLng(sqlReader("Connection_ID"))
          Profile_ID = CLng(sqlReader("Profile_ID"))
          Action_Description = sqlReader("Action_Desc_VC").ToString()
          Event_ID = CLng(sqlReader("Event_ID"))
          Event_Prompt_Name = sqlReader("Event_Prompt_Name_VC").ToString
          AS_ImportNamespaces = sqlReader("AS_Imports_TX").ToString
          AS_MainMethod = sqlReader("AS_Main_Method_TX").ToString
          AS_SupportingMethods = sqlReader("AS_Supporting_Methods_TX").ToString
          'Assign the action....
          AssignActions()
        Loop
      End If
      Return _assignedActionsTable

    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      ' The DataSet is disposed and the reader closed even when the load fails partway.
      If localData IsNot Nothing Then localData.Dispose()
      If sqlReader IsNot Nothing Then sqlReader.Close()
    End Try
  End Function

#End Region

#Region "DI_Fields_Mapped_T Control Interface"

  ''' <summary>
  ''' Populates the _fieldsMappedForAction table.
  ''' </summary>
  ''' <remarks>
  ''' The table must be populated so we can care around around the information
  ''' for each action which couldn't happen if we weren't processing each action
  ''' in the collection.  If the collection was setup and it handled only a
  ''' temporary action then each time we assigned an action to the collection
  ''' the information stored in the list box would be lost.
  ''' </remarks>
  Public Function GetAssignedMappingsTable(ByVal assignedActionID As Integer, Optional ByVal readType As String = "READPAST") As DataTable

    Dim localData As DataSet = Nothing
    Dim sqlReader As DataTableReader = Nothing

    Try
      'Make sure we clean out the table
      If _fieldsMappedForAction IsNot Nothing Then _fieldsMappedForAction.Clear()
      'Get a reader...
      localData = _localData.GetDataSet("SELECT * FROM vwEDBI_AssignedMappings WITH(" & TableHint(readType) & ") WHERE AA_ID = " & assignedActionID)
      sqlReader = localData.Tables(0).CreateDataReader()
      If sqlReader.HasRows Then
        'Loop through the records assigning them to our global method...
        Do While sqlReader.Read
          Fields_Mapped_ID = CLng(sqlReader("FM_ID"))
          Assigned_Action_ID = CInt(sqlReader("AA_ID"))
          Fields_FromTable = sqlReader("FM_From_Table_VC").ToString()
          Fields_FromField = sqlReader("FM_From_Field_VC").ToString()
          Fields_FromType = sqlReader("FM_From_Type_VC").ToString()
          Fields_ToTable = sqlReader("FM_To_Table_VC").ToString()
          Fields_ToField = sqlReader("FM_To_Field_VC").ToString()
          Fields_ToType = sqlReader("FM_To_Type_VC").ToString()
          Fields_Map_Type = CInt(sqlReader("FM_Map_Type_IN"))
          CS_ImportNamespaces = sqlReader("CS_Imports_TX").ToString()
          CS_MainMethod = sqlReader("CS_Main_Method_TX").ToString()
          CS_SupportingMethods = sqlReader("CS_Supporting_Methods_TX").ToString()
          FixedValue = sqlReader("FV_Value_VC").ToString()
          'Assign the mapping
          AssignMapping(GetTranslationsDataTable(CInt(sqlReader("FM_ID")), readType))
        Loop
      End If
      Return _fieldsMappedForAction
    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      If localData IsNot Nothing Then localData.Dispose()
      If sqlReader IsNot Nothing Then sqlReader.Close()
    End Try
  End Function

#End Region

#Region "DI_Relationships_T Control Interface"

  ''' <summary>
  ''' Loads the relationships in memory from the actual tables...
  ''' </summary>
  ''' <remarks>
  ''' We only hold ONE AA_ID worth of relationships at a time in our memory tables.  
  ''' When they're no longer needed they're cleared out of memory to save space and
  ''' restructured for the next assigned action's relationships to be loaded.
  ''' </remarks>
  Public Function GetAssignedRelationshipTable(ByVal assignedActionID As Integer, Optional ByVal lockType As String = "READPAST") As DataTable

    Dim localData As DataSet = Nothing
    Dim sqlReader As DataTableReader = Nothing

    Try
      'Clear the actions from our table in memory and reload it.
      ClearRelationshipsInMemory()
      localData = _localData.GetDataSet("SELECT * FROM DI_Relationships_T WITH(" & TableHint(lockType) & ") WHERE AA_ID = " & assignedActionID)
      sqlReader = localData.Tables(0).CreateDataReader()
      If sqlReader.HasRows Then
        'Loop through the records adding them to the list...
        Do While sqlReader.Read
          Assigned_Action_ID = CInt(sqlReader("AA_ID"))
          ' CStr throws on a DBNull column. The exception is logged and replaced by the generic
          ' message below.
          Key_From_Table = CStr(sqlReader("KI_From_Table_VC"))
          Key_From_Field = CStr(sqlReader("KI_From_Key_VC"))
          Key_From_Data_Type = CStr(sqlReader("KI_From_Type_VC"))
          Key_To_Table = CStr(sqlReader("KI_To_Table_VC"))
          Key_To_Field = CStr(sqlReader("KI_To_Key_VC"))
          Key_To_Data_Type = CStr(sqlReader("KI_To_Type_VC"))
          'Add it to the relationshp list...
          AssignRelationship()
        Loop
      End If
      Return _assignedRelationsTable
    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      If localData IsNot Nothing Then localData.Dispose()
      If sqlReader IsNot Nothing Then sqlReader.Close()
    End Try

  End Function

#End Region

#Region "DI_Column_Translations_T Control Interface"

  ''' <summary>
  ''' Loads the column translations besed off the FM_ID.
  ''' </summary>
  ''' <param name="fieldsMappedID"></param>
  ''' <remarks></remarks>
  Public Function GetTranslationsDataTable(ByVal fieldsMappedID As Integer, Optional ByVal readType As String = "READPAST") As DataTable

    Dim mcmData As DataSet = Nothing
    Dim translationTable As DataTable = Nothing
    Dim row As DataRow
    Dim newRow As DataRow

    Try
      'Get the structure ready to load the data.
      translationTable = CTranslation.CreateTranslationsTableStructure()
      'Get the data
      mcmData = _localData.GetDataSet("SELECT FM_ID, CT_MCM_Value_VC, CT_MCM_Display_Value_VC, CT_Server_Value_VC " & _
                           "FROM DI_Column_Translations_T WITH(" & TableHint(readType) & ") WHERE FM_ID = " & fieldsMappedID)
      'If there is information in the table then assign the translations...
      If mcmData.Tables.Count > 0 AndAlso mcmData.Tables(0).Rows.Count > 0 Then
        'Load the translations based off the field mapped ID.
        For Each row In mcmData.Tables(0).Rows
          'Create a new row
          newRow = translationTable.NewRow
          'Copy the data
          newRow("FM_ID") = row("FM_ID")
          newRow("CT_MCM_Value_VC") = row("CT_MCM_Value_VC")
          newRow("CT_MCM_Display_Value_VC") = row("CT_MCM_Display_Value_VC")
          newRow("CT_Server_Value_VC") = row("CT_Server_Value_VC")
          'Add the new row to the table
          translationTable.Rows.Add(newRow)
        Next
        'Return a copy of the table.
        Return translationTable.Copy()
      Else
        ' Callers must handle Nothing for a mapping with no translations, not an empty table.
        Return Nothing
      End If
    Catch ex As System.Exception
      'An error has occurred getting the data...clean up and throw an error.
      Throw
    Finally
      ' The data set is disposed even when the query or the copy fails. The exception itself is
      ' rethrown unchanged.
      If mcmData IsNot Nothing Then
        mcmData.Dispose()
        mcmData = Nothing
      End If
    End Try
  End Function

#End Region

  ''' <summary>
  ''' Loads the primary key information based off the profile ID and loads the values 
  ''' into the class structure for further processing.
  ''' </summary>
  ''' <param name="assignedActionID">The table's primary key</param>
  ''' <returns>True on success, otherwise false.</returns>
  ''' <remarks></remarks>
  Public Function LoadAssignedActionPrimaryKey(ByVal assignedActionID As Integer, Optional ByVal lockType As String = "READPAST") As Boolean
    Dim localData As DataSet = Nothing
    Dim sqlReader As DataTableReader = Nothing

    Try
      'Clean out the relationships...
      ClearRelationshipsInMemory()
      'Load new ones...
      localData = _localData.GetDataSet("SELECT * FROM DI_Primary_Key_T WITH(" & TableHint(lockType) & ") WHERE AA_ID = " & assignedActionID)
      sqlReader = localData.Tables(0).CreateDataReader()
      'Load the data into the class structure and return a boolean.
      If sqlReader.HasRows Then
        'Loop through the records returned...should only be one...
        Do While sqlReader.Read
          ' Primary_Key_ID is filled from the AA_ID column.
          Primary_Key_ID = CLng(sqlReader("AA_ID"))
          Primary_Table_Name = CStr(sqlReader("PK_Table_Name_VC"))
          Primary_Column_Name = CStr(sqlReader("PK_Column_Name_VC"))
          Primary_Column_Type = CStr(sqlReader("PK_Column_Type_VC"))
          UpdateKey_TableName = CStr(sqlReader("UK_Table_Name_VC"))
          UpdateKey_ColumnName = CStr(sqlReader("UK_Column_Name_VC"))
          UpdateKey_ColumnType = CStr(sqlReader("UK_Column_Type_VC"))
          'Return true...
          Return True
        Loop
      Else
        ' With no row, False is returned and the primary key properties keep whatever they held
        ' before. Call ClearAssignedActionPrimaryKey to reset them.
        Return False
      End If
    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      If localData IsNot Nothing Then
        localData.Dispose()
        localData = Nothing
      End If
      If sqlReader IsNot Nothing Then
        sqlReader.Close()
        sqlReader = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Loads and build a connection string based off the 
  ''' </summary>
  ''' <param name="connectionID"></param>
  ''' <remarks>There should only by one record for the connection and we have ONE connection per object.</remarks>
  Public Sub LoadConnectionInfo(ByVal connectionID As Integer, Optional ByVal readType As String = "READPAST")
    Dim localData As DataSet = Nothing
    Dim row As DataRow

    Try
      'Get the connection data from the database so we can build the connection string...
      localData = _localData.GetDataSet("SELECT * FROM DI_Connections_T WITH(" & TableHint(readType) & ") WHERE Connection_ID = " & connectionID)
      'Validate we got something back. Loop through the assigned tables to load their properties.
      If localData.Tables.Count > 0 AndAlso localData.Tables(0).Rows.Count > 0 Then
        'Should only be one record
        For Each row In localData.Tables(0).Rows
          Connection_ID = CLng(row("Connection_ID"))
          ' The integer column is cast to CInherits.ConnectionType, and
          ' GenerateTestSQLSelectStatement later passes it to CSyntax.
          Connection_Provider_Type = CType(CInt(row("Connection_Provider_Type_IN")), CInherits.ConnectionType)
          Connection_DSN_Name = CStr(row("Connection_DSN_Name_VC"))
          Connection_DSN_User = CStr(row("Connection_DSN_User_VC"))
          Connection_DSN_Password = CStr(row("Connection_DSN_Password_VC"))
          Connection_SQL_Name = CStr(row("Connection_SQL_Name_VC"))
          Connection_SQL_Catalog = CStr(row("Connection_SQL_Catalog_VC"))
          Connection_SQL_Data_Source = CStr(row("Connection_SQL_Data_Source_VC"))
          Connection_SQL_Integrated_Security = CBool(row("Connection_SQL_Integrated_Security_BT"))
          Connection_SQL_Password = CStr(row("Connection_SQL_Password_VC"))
          Connection_SQL_User = CStr(row("Connection_SQL_User_ID_VC"))
          ' Only the first row is applied. When no row is found the connection properties are left
          ' unchanged and no error is raised.
          Exit For
        Next
      End If
    Catch ex As Exception
      Throw
    Finally
      If localData IsNot Nothing Then
        localData.Dispose()
        localData = Nothing
      End If
    End Try
  End Sub  'LoadConnectionInfo

  ''' <summary>
  ''' Clears the primary key information from the class structure.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClearAssignedActionPrimaryKey()
    Try
      'Clear all of the primary key information
      Primary_Key_ID = 0
      Primary_Table_Name = ""
      Primary_Column_Name = ""
      Primary_Column_Type = ""
      UpdateKey_TableName = ""
      UpdateKey_ColumnName = ""
      UpdateKey_ColumnType = ""
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Deactivates the profiles who use the passed eventID.
  ''' </summary>
  ''' <param name="eventID">The id of the event to be deactiviated. </param>
  ''' <returns>True on success, otherwise false.</returns>
  Public Function DeactivateProfiles(ByVal eventID As Integer) As Boolean
    Dim objSQLCommand As SqlCommand = Nothing
    Dim strSQL As String = ""

    Try

      'Begin SQL transaction...
      BeginTransaction()
      'We are doing nothing but assigning variables so we need a command object.
      objSQLCommand = New SqlCommand
      'Set our SQL statement using parameters.
      strSQL = "UPDATE DI_Profiles_T SET Active_BT = @status WHERE Event_ID = @id"
      objSQLCommand.CommandText = strSQL
      'Set the SQL parameter structure
      objSQLCommand.Parameters.Add("@id", SqlDbType.Int)
      objSQLCommand.Parameters.Add("@status", SqlDbType.Bit)
      'Load values and assign them
      objSQLCommand.Parameters("@id").Value = eventID
      objSQLCommand.Parameters("@status").Value = False
      objSQLCommand.Connection = _connection
      ' The command runs on the connection and transaction opened by BeginTransaction. It must be
      ' assigned before ExecuteNonQuery.
      objSQLCommand.Transaction = _transaction
      objSQLCommand.ExecuteNonQuery()
      'Commit the transaction...
      CommitTransaction()

      ' This function never returns False. Every failure comes back as an exception carrying the
      ' generic message.
      Return True

    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      If _transaction IsNot Nothing AndAlso _transaction.Connection IsNot Nothing Then _transaction.Rollback()
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      If objSQLCommand IsNot Nothing Then objSQLCommand.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Toggles the profile's status between active and inactive.
  ''' </summary>
  ''' <param name="activeStatus">The status we want applied to the profile.</param>
  ''' <param name="profileID">The profile identifier to be updated.</param>
  ''' <returns>True on success, otherwise false.</returns>
  Public Function UpdateActiveProfileStatus(ByVal activeStatus As Boolean, ByVal profileID As Integer) As Boolean
    Dim objSQLCommand As SqlCommand = Nothing
    Dim strSQL As String = ""

    Try

      'Begin SQL transaction...
      BeginTransaction()
      'We are doing nothing but assigning variables so we need a command object.
      objSQLCommand = New SqlCommand
      'Set our SQL statement using parameters.
      strSQL = "UPDATE DI_Profiles_T SET Active_BT = @status WHERE Profile_ID = @id"
      objSQLCommand.CommandText = strSQL
      'Set the SQL parameter structure
      objSQLCommand.Parameters.Add("@id", SqlDbType.Int)
      objSQLCommand.Parameters.Add("@status", SqlDbType.Bit)
      'Load values and assign them
      objSQLCommand.Parameters("@id").Value = profileID
      objSQLCommand.Parameters("@status").Value = activeStatus
      objSQLCommand.Connection = _connection
      objSQLCommand.Transaction = _transaction
      objSQLCommand.ExecuteNonQuery()
      'Commit the transaction...
      CommitTransaction()
      'Set our local class status to the passed condition
      Profile_Active = activeStatus

      ' This function never returns False. Every failure comes back as an exception carrying the
      ' generic message.
      Return True

    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      If _transaction IsNot Nothing AndAlso _transaction.Connection IsNot Nothing Then _transaction.Rollback()
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      If objSQLCommand IsNot Nothing Then objSQLCommand.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' If the identity number for the record is less than zero then we
  ''' need to make sure we have a unique profile name.
  ''' </summary>
  ''' <param name="profileName">The profile name to be checked</param>
  ''' <returns></returns>
  ''' <remarks>If the no records are found then we know we have a unique name.</remarks>
  Public Function IsProfileNameUnique(ByVal profileName As String) As Boolean
    Dim localData As DataSet = Nothing

    Try
      'Run the SQL statement.
      localData = _localData.GetDataSet("SELECT Profile_ID FROM DI_Profiles_T WITH(NOLOCK) WHERE Profile_Name_VC = '" & profileName.Trim.Replace("'", "''") & "'")

      'Validate that something was returned in the data set.
      If localData.Tables.Count > 0 Then
        If localData.Tables(0).Rows.Count > 0 Then
          'The name is NOT Unique
          Return False
        End If
      End If
      ' No table or no rows both count as unique.
      Return True
    Catch ex As Exception
      Throw
    Finally
      If localData IsNot Nothing Then
        localData.Dispose()
        localData = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Retrieves the first "X" number record from the database.
  ''' </summary>
  ''' <remarks></remarks>
  Public Function GenerateTestSQLSelectStatement() As String
    Dim selectStatement As String = ""
    Dim fromStatement As String = ""
    Dim rtnValue As String = ""
    Dim oracleSyntax As CSyntax = Nothing

    Try
      'Get the syntax for the connection...
      oracleSyntax = New CSyntax(Connection_DSN_Name, Connection_Provider_Type)
      ' VB Or and And evaluate both sides. The parentheses keep the provider test apart from the
      ' action test. Only a DBSelect on an Oracle or MySQL ODBC connection drops TOP, because
      ' those row limits are appended after the FROM text further down.
      If (oracleSyntax.OracleODBC Or oracleSyntax.MySQLODBC) And Action_ID = ActionType.DBSelect Then
        selectStatement = "SELECT * "
      Else
        selectStatement = "SELECT TOP 100 * "
      End If
      'Build the from part of the select statement.
      Select Case Action_ID
        Case ActionType.DBSelect
          ' An empty string, not an exception, tells the caller that the FROM clause could not be
          ' built.
          If Not BuildTestFromClause(fromStatement, SQLType.IMPORT, "NOLOCK", True) Then Return ""
        Case ActionType.DBInsert, ActionType.DBUpdate
          If Not BuildTestFromClause(fromStatement, SQLType.EXPORT, "NOLOCK", True) Then Return ""
      End Select
      'Special conditions for MySQL &  Oracle
      If oracleSyntax.MySQLODBC And Action_ID = ActionType.DBSelect Then
        ' MySQL example: "SELECT * " & " " & "FROM ..." gives "SELECT *  FROM ... LIMIT 100;".
        ' Insert and update actions on these providers fall to the TOP 100 branch.
        rtnValue = selectStatement & " " & fromStatement & " LIMIT 100;"
      ElseIf oracleSyntax.OracleODBC And Action_ID = ActionType.DBSelect Then
        rtnValue = selectStatement & " " & fromStatement & " WHERE ROWNUM <= 100"
      Else
        rtnValue = selectStatement & " " & fromStatement
      End If
      'Return the complete statement....
      Return rtnValue

    Catch ex As Exception
      Throw
    Finally
      oracleSyntax = Nothing
    End Try
  End Function

  ''' <summary>
  ''' Clears the relationships loaded in memory.  This table holds one
  ''' assigned ID's worth to relationships at a time.
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClearRelationshipsInMemory()
    Try
      'We've moved to the next assigned action so flush out our relationships.
      If _assignedRelationsTable IsNot Nothing Then _assignedRelationsTable.Clear()

    Catch ex As Exception
      Throw
    End Try
  End Sub

#End Region

#Region "Private Class Methods"

  ''' <summary>
  ''' Creates the structure of the assigned actions table.
  ''' </summary>
  Private Sub CreateActionsTable()
    'Create new data table for fields...
    Try
      _assignedActionsTable = New DataTable("AssignedActions")
      With _assignedActionsTable
        .Columns.Add("AA_ID", GetType(Integer))
        ' Action_ID is stored as Long although it holds an ActionType value.
        .Columns.Add("Action_ID", GetType(Long))
        .Columns.Add("Connection_ID", GetType(Long))
        .Columns.Add("Profile_ID", GetType(Long))
        .Columns.Add("Description", GetType(String))
        .Columns.Add("Event_ID", GetType(Integer))
        .Columns.Add("Event_Prompt_Name", GetType(String))
        .Columns.Add("Imports", GetType(String))
        .Columns.Add("MainMethod", GetType(String))
        .Columns.Add("SupportingMethods", GetType(String))
      End With

    Catch ex As Exception
      'Log the errors and quick execution.
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw
    End Try
  End Sub  'CreateActionsTable

  ''' <summary>
  ''' Creates the data table for storing the values to create a column to column mapping.
  ''' </summary>
  ''' <remarks>This table will be used to gather all of the action information for being
  ''' able to save it to the database correctly.</remarks>
  Private Sub CreateMappedForActionTable()
    'Create new data table for fields...
    Try
      _fieldsMappedForAction = New DataTable("MappedFields")
      With _fieldsMappedForAction
        .Columns.Add("FM_ID", GetType(Long))
        .Columns.Add("AA_ID", GetType(Integer))
        .Columns.Add("FromTable", GetType(String))
        .Columns.Add("FromField", GetType(String))
        .Columns.Add("FromType", GetType(String))
        .Columns.Add("ToTable", GetType(String))
        .Columns.Add("ToField", GetType(String))
        .Columns.Add("ToType", GetType(String))
        .Columns.Add("MapType", GetType(Integer))
        .Columns.Add("Imports", GetType(String))
        .Columns.Add("MainMethod", GetType(String))
        .Columns.Add("SupportingMethods", GetType(String))
        .Columns.Add("FixedValue", GetType(String))
        ' Each mapping row carries its own translation DataTable, or Nothing when there are none.
        .Columns.Add("Translations", GetType(DataTable))
      End With

    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Creates the memory objects that the application needs to process.
  ''' </summary>
  ''' <remarks>
  ''' The structures for the tables are as follows...
  ''' 1.) DI_Key_Management_T - Holds how the tables tie to one another.
  ''' 2.) DI_Assigned_Action_T - Holds the different actions this current profile is to process against.
  ''' 3.) DI_Fields_Mapped_T - HOlds the mapping relationship between table/columns for the assigned actions.
  ''' </remarks>
  Private Sub CreateRelationsTable()
    'Create new data table for fields...
    Try
      _assignedRelationsTable = New DataTable("Relationships")
      With _assignedRelationsTable
        ' These column names match the DI_Relationships_T columns read in
        ' GetAssignedRelationshipTable.
        .Columns.Add("AA_ID", GetType(Integer))
        .Columns.Add("KI_From_Table_VC", GetType(String))
        .Columns.Add("KI_From_Key_VC", GetType(String))
        .Columns.Add("KI_From_Type_VC", GetType(String))
        .Columns.Add("KI_To_Table_VC", GetType(String))
        .Columns.Add("KI_To_Key_VC", GetType(String))
        .Columns.Add("KI_To_Type_VC", GetType(String))
      End With

    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw
    End Try
  End Sub  'CreateRelationsTable

  ''' <summary>
  ''' Generates the select statement based off the profile's mapping.
  ''' </summary>
  ''' <param name="sqlType">Import=Select Statement, Export=Insert/Update Clause</param>
  ''' <param name="selectClause">The return select statement.</param>
  ''' <returns>True on success, false on error.</returns>
  Private Function BuildTestSelectClause(ByRef selectClause As String, ByVal sqlType As SQLType, Optional ByVal readType As String = "READPAST") As Boolean
    Dim enclosingChar As String = ""   'How we enclose something in []"" etc.
    Dim enclosingCharEnd As String = ""
    Dim rowIterator As DataRow
    Dim localData As DataSet = Nothing
    Dim selectSyntax As CSyntax = Nothing

    Try
      'Get the bracket syntax and any type of enclosing character
      selectSyntax = GetSyntaxObject(sqlType)
      'Set the select clause...
      selectClause = "SELECT "

      'Get the mappingtable
      localData = _localData.GetDataSet("SELECT * FROM [DI_Fields_Mapped_T] WITH(" & TableHint(readType) & ") WHERE [AA_ID] = " & Assigned_Action_ID & " ORDER BY [FM_ID] ASC")

      'Get the type of brackets...
      selectSyntax.GetEnclosingCharacters(enclosingChar, enclosingCharEnd)

      'Process the select/insert/update statement...
      For Each rowIterator In localData.Tables(0).Rows

        'Get the correct table/field mapping depending if we're importing or exporting...
        Select Case sqlType
          ' Export reads from the "From" side of the mapping and import from the "To" side.
          ' Swapping them selects the other end of the mapping.
          Case SQLType.EXPORT
            If rowIterator("FM_From_Table_VC") <> "" Then
              ' The IndexOf test skips a table/column pair already in the clause, so a field
              ' mapped twice is selected once.
              If selectClause.IndexOf(enclosingChar & rowIterator("FM_From_Table_VC") & enclosingCharEnd & "." & enclosingChar & rowIterator("FM_From_Field_VC") & enclosingCharEnd) = -1 Then
                selectClause = selectClause & enclosingChar & rowIterator("FM_From_Table_VC") & enclosingCharEnd & "." & enclosingChar & rowIterator("FM_From_Field_VC") & enclosingCharEnd & ","
              End If
            End If
          Case SQLType.IMPORT
            If rowIterator("FM_To_Table_VC") <> "" Then
              If selectClause.IndexOf(enclosingChar & rowIterator("FM_To_Table_VC") & enclosingCharEnd & "." & enclosingChar & rowIterator("FM_To_Field_VC") & enclosingCharEnd) = -1 Then
                selectClause = selectClause & enclosingChar & rowIterator("FM_To_Table_VC") & enclosingCharEnd & "." & enclosingChar & rowIterator("FM_To_Field_VC") & enclosingCharEnd & ","
              End If
            End If
        End Select
      Next

      'Remove the last comma.
      selectClause = selectClause.Remove(selectClause.Length - 1, 1)
      Return True
    Catch ex As Exception
      _error.LogError(ex, EventLogEntryType.Error, False)
      Throw New Exception("An error has occurred while processing your request." & _
                          vbCrLf & "Please try again or check the event viewer for additional information.")
    Finally
      If localData IsNot Nothing Then localData.Dispose()
    End Try
  End Function  'BuildTestSelectClause

  ''' <summary>
  ''' Returns the table hint text after checking it holds only hint keywords.
  ''' </summary>
  Private Shared Function TableHint(ByVal hint As String) As String
    ' The hint is spliced straight into a WITH(...) clause, so only letters, underscores, commas
    ' and spaces get through, e.g. "READPAST" or "NOLOCK, READPAST". Null or empty throws
    ' ArgumentException before any query runs.
    If String.IsNullOrEmpty(hint) Then Throw New ArgumentException("Invalid table hint.", "hint")
    For Each c As Char In hint
      If Not (Char.IsLetter(c) OrElse c = "_"c OrElse c = ","c OrElse c = " "c) Then
        Throw New ArgumentException("Invalid table hint.", "hint")
      End If
    Next
    Return hint
  End Function

#End Region

End Class  'CProfile
