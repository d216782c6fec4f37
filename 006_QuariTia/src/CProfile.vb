' Loads, caches and writes the configuration of event profiles held in SQL Server tables and
' views. Each new instance fills process-wide caches of the actions and events tables. Read
' methods query views by event or profile ID and copy the first matching row into inherited
' properties. Write methods insert or delete rows of scripts, field mappings, fixed values and
' column translations, taking their values from inherited properties rather than parameters and
' running on the connection and transaction held in _connection and _transaction.
' InsertMappedField sets Fields_Mapped_ID, which InsertFixedValue, InsertColumnScript and
' InsertColumnTranslation write as FM_ID, so it has to run before them.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Partial Public Class CProfile
    Inherits CInherits

    ''' <summary>
    ''' Debug and error messages of the event-lookup methods go to log4net under this class's type;
    ''' the insert and delete methods, GetAllProfiles and LoadProfileObject report through _error
    ''' instead.
    ''' </summary>
    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CProfile))
    ''' <summary>
    ''' Generic text for users; the catch blocks below build the same wording inline rather than
    ''' reading this field, so changing it alters neither.
    ''' </summary>
    Public FRIENDLY_USER_MESSAGE As String = "An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information."
    Private _assignedActionsTable As DataTable = Nothing
    Private _fieldsMappedForAction As DataTable = Nothing
    Private _assignedRelationsTable As DataTable = Nothing
    ''' <summary>
    ''' Every insert and delete method attaches its command to _connection and _transaction, so both
    ''' must hold an open connection and a transaction begun on it before those methods run; the
    ''' statements then commit or roll back together.
    ''' </summary>
    Private _transaction As SqlTransaction = Nothing
    Private _connection As SqlConnection = Nothing
    Private _holdAssignedActionsTable As DataTable = Nothing
    Private _holdFieldsMappedForAction As DataTable = Nothing
    Private _holdAssignedRelationsTable As DataTable = Nothing
    Private _holdColumnTranslations As DataTable = Nothing
    ''' <summary>
    ''' Runs the ad hoc SELECTs of this class; both constructors build it with True and the
    ''' connection file path.
    ''' </summary>
    Private _localData As CServerData
    ''' <summary>
    ''' Holds the per-profile tables exposed by the helper properties; LoadEventProfileObject clears
    ''' and refills it.
    ''' </summary>
    Private _dataCache As CDataCache
    Private _error As New CExceptions
    Private _colArrayList As ArrayList = Nothing
    Private _editMode As Boolean = False

    Public Property EditMode As Boolean
        Get
            Return _editMode
        End Get
        Set(value As Boolean)
            _editMode = value
        End Set
    End Property

#Region "Helper table properties"

    ''' <summary>
    ''' Each helper property passes straight through to the matching table in _dataCache, so it
    ''' shows whatever the cache holds at that moment, which changes whenever LoadEventProfileObject
    ''' reloads it.
    ''' </summary>
    Public ReadOnly Property DI_Profiles_T() As DataTable
        Get
            Return _dataCache.DI_Profiles_T
        End Get
    End Property

    Public ReadOnly Property DI_Assigned_Actions_T() As DataTable
        Get
            Return _dataCache.DI_Assigned_Actions_T
        End Get
    End Property

    Public ReadOnly Property DI_Query_T() As DataTable
        Get
            Return _dataCache.DI_Query_T
        End Get
    End Property

    Public ReadOnly Property DI_Primary_Key_T() As DataTable
        Get
            Return _dataCache.DI_Primary_Key_T
        End Get
    End Property

    Public ReadOnly Property DI_Batch_Import_Option_T() As DataTable
        Get
            Return _dataCache.DI_Batch_Import_Options_T
        End Get
    End Property

    Public ReadOnly Property DI_Assigned_Actions_Scripts_T() As DataTable
        Get
            Return _dataCache.DI_Assigned_Actions_Scripts_T
        End Get
    End Property

    Public ReadOnly Property DI_Relationships_T() As DataTable
        Get
            Return _dataCache.DI_Relationships_T
        End Get
    End Property

    Public ReadOnly Property DI_Fields_Mapped_T() As DataTable
        Get
            Return _dataCache.DI_Fields_Mapped_T
        End Get
    End Property

    Public ReadOnly Property DI_Column_Scripts_T() As DataTable
        Get
            Return _dataCache.DI_Column_Scripts_T
        End Get
    End Property

    Public ReadOnly Property DI_Fixed_Value_T() As DataTable
        Get
            Return _dataCache.DI_Fixed_Value_T
        End Get
    End Property

    Public ReadOnly Property DI_Column_Translations_T() As DataTable
        Get
            Return _dataCache.DI_Column_Translations_T
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds both data helpers with an empty connection path, then fills the shared caches;
    ''' LoadActions and LoadEvents must run after _localData is assigned because they query through
    ''' it.
    ''' </summary>
    Public Sub New()
        _localData = New CServerData(True, "")
        _dataCache = New CDataCache

        ' Cache Actions data
        LoadActions()

        ' Cache Events data
        LoadEvents()
    End Sub

    ''' <summary>
    ''' Works like the default constructor but trims connFilePath before handing it to both helpers;
    ''' a Nothing path throws a NullReferenceException at Trim before anything is loaded.
    ''' </summary>
    Public Sub New(ByVal connFilePath As String)
        _localData = New CServerData(True, connFilePath.Trim)
        _dataCache = New CDataCache(connFilePath.Trim)

        ' Cache Actions data
        LoadActions()

        ' Cache Events data
        LoadEvents()
    End Sub


#End Region

    ' Cache the Actions table for faster access to reocurring usage.
    Private Shared _actionsTable As DataTable = Nothing

    ''' <summary>
    ''' Fills the Shared _actionsTable at most once per process, so later instances skip the query.
    ''' If DI_Actions_T returns no rows, the field stays Nothing, each new instance queries again,
    ''' and GetActionInfo and GetActionDetail report no match.
    ''' </summary>
    Private Sub LoadActions()
        Dim ds As DataSet = Nothing
        Try
            If _actionsTable Is Nothing Then
                ds = _localData.GetDataSet("SELECT * FROM DI_Actions_T")
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    ' Copy gives a table detached from ds, so it survives the Dispose in the
                    ' Finally block.
                    _actionsTable = ds.Tables(0).Copy
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Sub


    ' Cache the Events table for faster access to reocurring usage.
    Private Shared _eventsTable As DataTable = Nothing

    ''' <summary>
    ''' Follows the same pattern as LoadActions for the Shared _eventsTable: it queries only while
    ''' the field is Nothing and leaves it Nothing when DI_Events_T is empty.
    ''' </summary>
    Private Sub LoadEvents()
        Dim ds As DataSet = Nothing
        Try
            If _eventsTable Is Nothing Then
                ds = _localData.GetDataSet("SELECT * FROM DI_Events_T")
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    _eventsTable = ds.Tables(0).Copy
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Returns every row of the fields-mapped view whose Event_ID equals eventID; because eventID
    ''' is an Integer, only digits and a possible minus sign reach the SQL text.
    ''' </summary>
    Public Function GetFieldsMapped(ByVal eventID As Integer) As DataSet
        Dim ds As DataSet = Nothing
        Try
            'Display a list of fields mapped which apply to the given eventID.
            ds = _localData.GetDataSet("SELECT * FROM [vwEDBI_FieldsMappedByEventID] WHERE [Event_ID] = " & eventID)

            Return ds
        Catch ex As Exception
            Throw
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Calls GetEventInfo first so Event_Prompt_Name is set for the log lines. It then returns True
    ''' when DI_Profiles_T has at least one row with Active_BT = 1 for the event, and two active
    ''' profiles still give True.
    ''' </summary>
    Public Function IsEventActive(ByVal eventID As Integer) As Boolean
        Dim dt As DataTable = Nothing

        Try
            Call GetEventInfo(eventID)

            dt = _localData.GetDataTable("SELECT * FROM [DI_Profiles_T] WITH(NOLOCK) WHERE [Active_BT] = 1 AND [Event_ID] = " & eventID)
            If dt.Rows.Count > 0 Then
                _log.Debug("Event [" & Event_Prompt_Name & "] has an active Event Profile configured.")
                Return True
            Else
                _log.Debug("No active Event Profiles for Event [" & Event_Prompt_Name & "].")
                Return False
            End If

        Catch ex As Exception
            _log.Error("An error occurred while checking if Event [" & Event_Prompt_Name & "] has an active Event Profile configured.", ex)
            Throw
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' searchType selects the Active_BT filter: 1 gives active profiles, 2 inactive ones and 3 all
    ''' of them. Any other value, for example 0, returns Nothing without a query, so callers must
    ''' check for Nothing.
    ''' </summary>
    Public Function GetAllProfiles(ByVal searchType As Integer) As DataSet
        Dim ds As DataSet = Nothing
        Try
            Select Case searchType
                Case 1 'Load only active profiles
                    ds = _localData.GetDataSet("SELECT * FROM [vwEDBI_ProfileEvent] WHERE [Active_BT] = 1")
                Case 2 'Load only inactive profiles
                    ds = _localData.GetDataSet("SELECT * FROM [vwEDBI_ProfileEvent] WHERE [Active_BT] = 0")
                Case 3 'Load all profiles
                    ds = _localData.GetDataSet("SELECT * FROM [vwEDBI_ProfileEvent]")
                Case Else
                    Return Nothing
            End Select

            Return ds
        Catch ex As Exception
            ' The original exception goes to the event log through _error, and the caller receives
            ' only the generic message, with no inner exception attached.
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        End Try
    End Function

    ''' <summary>
    ''' Get Event Profile assigned to the Event.
    ''' </summary>
    Public Function GetActiveProfileAssignedToEvent(ByVal eventID As Integer, ByRef profileID As Integer, Optional ByRef profileName As String = "", Optional ByRef eventName As String = "", Optional lockType As String = "NOLOCK") As Boolean

        Dim dt As DataTable = Nothing
        Try
            ' lockType is spliced into the WITH table hint, so only letters, underscores, commas
            ' and spaces are accepted. 'READPAST' or 'NOLOCK, ROWLOCK' pass, while Nothing, an
            ' empty string or text with any other character, such as 'X)', falls back to NOLOCK.
            If lockType Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(lockType, "^[A-Za-z_, ]+$") Then
                lockType = "NOLOCK"
            End If

            dt = _localData.GetDataTable("SELECT * FROM vwEDBI_ProfileEvent WITH(" & lockType & ") WHERE Event_ID = " & eventID & " AND Active_BT = 1")

            ' Only the first active row is read, so when several profiles are active for the event
            ' the view's row order decides which one is returned. On False, profileID, profileName
            ' and eventName keep the values the caller passed in.
            If dt.Rows.Count > 0 Then
                profileID = CInt(dt.Rows(0)("Profile_ID"))
                profileName = dt.Rows(0)("Profile_Name_VC")
                eventName = dt.Rows(0)("Event_Prompt_Name_VC")
                _log.Debug("Active Event Profile successfully retrieved " & _
                               "[Profile ID: " & profileID.ToString & " / Name: " & profileName & "]")
                Return True
            Else
                _log.Debug("No active Event Profile for this Event.")
                Return False
            End If
        Catch ex As Exception
            _log.Error("An error occurred while retrieving the active Event Profile for this Event.", ex)
            Throw
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reads the first row of the assigned-actions view for the profile and copies its profile,
    ''' event and connection columns into inherited properties. The AA_ID of that first row alone
    ''' drives the mappings and relationships loads, and a profile with no rows leaves every
    ''' property unchanged without raising an error.
    ''' </summary>
    Public Sub LoadProfileObject(ByVal profileID As Integer)
        Dim ds As DataSet = Nothing
        Dim dr As DataTableReader = Nothing
        Dim dt As DataTableReader = Nothing
        Try
            ds = _localData.GetDataSet("SELECT * FROM vwEDBI_AssignedActions WHERE Profile_ID = " & profileID)
            dr = ds.Tables(0).CreateDataReader
            If dr.HasRows Then
                dr.Read()

                'Profile data
                Profile_ID = profileID
                ' dr.Item returns Object, and with Option Strict Off it is converted to the
                ' property's type at run time, so a DBNull in a text column throws an
                ' InvalidCastException that the Catch turns into the generic message.
                Profile_Name = dr.Item("Profile_Name_VC")
                Profile_Description = dr.Item("Profile_Desc_VC")
                Profile_Active = CBool(dr.Item("Active_BT"))

                'Event data
                Event_ID = CType(dr.Item("Event_ID"), Long)
                Event_Prompt_Description = dr.Item("Event_Prompt_Desc_VC")
                Event_Prompt_Name = dr.Item("Event_Prompt_Name_VC")

                'Connection data
                Connection_ID = CLng(dr.Item("Connection_ID"))
                ' The stored integer is cast straight to the ConnectionType enum, so a number with
                ' no matching member is kept without error.
                Connection_Provider_Type = CType(dr.Item("Connection_Provider_Type_IN"), CInherits.ConnectionType)
                Connection_DSN_Name = dr.Item("Connection_DSN_Name_VC")
                Connection_DSN_Password = dr.Item("Connection_DSN_Password_VC")
                Connection_SQL_Name = dr.Item("Connection_SQL_Name_VC")
                Connection_SQL_Catalog = dr.Item("Connection_SQL_Catalog_VC")
                Connection_SQL_Data_Source = dr.Item("Connection_SQL_Data_Source_VC")
                Connection_SQL_Integrated_Security = CBool(dr.Item("Connection_SQL_Integrated_Security_BT"))
                Connection_SQL_Password = dr.Item("Connection_SQL_Password_VC")
                Connection_SQL_User = dr.Item("Connection_SQL_User_ID_VC")

                'Action data
                GetAssignedActionsTable(CInt(dr.Item("Profile_ID")), "READPAST")
                GetAssignedMappingsTable(CInt(dr.Item("AA_ID")), "READPAST")
                GetAssignedRelationshipTable(CInt(dr.Item("AA_ID")), "READPAST")
            End If
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Populate profile from the DI_Profiles_T into windows memory.
    ''' </summary>
    Public Function LoadEventProfileObject(ByVal profileID As Integer) As Boolean

        Dim dr As DataRow = Nothing

        Try
            ' Purge existing profile data to avoid cross-contamination.
            _dataCache.ClearCachedProfileData()

            ' Retrieve profile data from database.
            _dataCache.CacheEventProfileData(profileID)

            ' With no profile row the method returns False and leaves the Profile_ and Event_
            ' properties as they were, although the cache has already been cleared and refilled by
            ' then.
            If _dataCache.DI_Profiles_T.Rows.Count <= 0 Then
                Return False
            End If

            ' Populate object properties from cached profile data.
            For Each dr In _dataCache.DI_Profiles_T.Rows
                'Profile data
                Profile_ID = profileID
                Profile_Name = dr.Item("Profile_Name_VC")
                Profile_Description = dr.Item("Profile_Desc_VC")
                Profile_Active = CBool(dr.Item("Active_BT"))

                'Event data
                GetEventInfo(CInt(dr.Item("Event_ID")))

                _log.Debug("Event Profile [" & Profile_Name & "] successfully loaded.")
                ' Exit For means only the first row sets the properties; any further rows stay in
                ' the cache but are not read here.
                Exit For
            Next

            Return True

        Catch ex As Exception
            _log.Error("An error occurred while loading Event Profile.", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Looks up actionID in the Shared actions cache with a DataTable.Select filter; the first
    ''' match sets Action_ID, Action_Description and Action_Detail and returns True. When the cache
    ''' is Nothing or no row matches, it returns False and leaves those properties unchanged.
    ''' </summary>
    Public Function GetActionInfo(ByVal actionID As Integer) As Boolean

        Dim r() As DataRow = Nothing
        Dim dr As DataRow

        Try
            If _actionsTable IsNot Nothing Then
                r = _actionsTable.Select("Action_ID = " & actionID)
                For Each dr In r
                    ' The numeric Action_ID column is converted to the ActionType enum, so the
                    ' property holds the same number typed as that enum.
                    Action_ID = CType(dr.Item("Action_ID"), CInherits.ActionType)
                    Action_Description = dr.Item("Action_Desc_VC")
                    Action_Detail = dr.Item("Action_Details_VC")
                    Return True
                Next
            End If
            Return False
        Catch ex As Exception
            ' Throw this error back to the calling routine.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns Action_Details_VC of the first cached action with that ID, converted to String. It
    ''' returns an empty string both when the cache is Nothing and when no such action exists, so
    ''' the result cannot tell these cases apart.
    ''' </summary>
    Public Function GetActionDetail(ByVal actionID As Integer) As String

        Dim r() As DataRow = Nothing
        Dim dr As DataRow

        Try
            If _actionsTable IsNot Nothing Then
                r = _actionsTable.Select("Action_ID = " & actionID)
                For Each dr In r
                    Return dr.Item("Action_Details_VC")
                Next
            End If
            Return ""
        Catch ex As Exception
            ' Throw this error back to the calling routine.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletes every script row for the current Assigned_Action_ID inside _transaction. It returns
    ''' True even when no row matched, because the affected-row count from ExecuteNonQuery is not
    ''' checked.
    ''' </summary>
    Public Function DeleteActionScript() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim strCmd As String = ""
        Try
            cmd = New SqlCommand()
            strCmd = "DELETE FROM DI_Assigned_Actions_Scripts_T WHERE AA_ID = " & Assigned_Action_ID
            cmd.CommandText = strCmd

            cmd.Connection = _connection
            cmd.Transaction = _transaction

            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Inserts one script row from the AS_ properties for Assigned_Action_ID. Fill serves only to
    ''' execute the INSERT, which returns no result set, so ds stays empty and True means only that
    ''' no exception was raised.
    ''' </summary>
    Public Function InsertActionScript() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim strCmd As String = ""
        Try
            cmd = New SqlCommand()
            strCmd = "INSERT INTO DI_Assigned_Actions_Scripts_T " & _
            "(AA_ID,AS_Imports_TX,AS_Main_Method_TX,AS_Supporting_Methods_TX)" & _
            "VALUES(@id,@imports,@main,@support)"

            cmd.CommandText = strCmd
            cmd.Parameters.Add("@id", SqlDbType.Int)
            ' Text parameters carry script bodies of any length, unlike the VarChar parameters
            ' declared with size 50 in InsertMappedField.
            cmd.Parameters.Add("@imports", SqlDbType.Text)
            cmd.Parameters.Add("@main", SqlDbType.Text)
            cmd.Parameters.Add("@support", SqlDbType.Text)
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            cmd.Parameters("@id").Value = Assigned_Action_ID
            cmd.Parameters("@imports").Value = AS_ImportNamespaces
            cmd.Parameters("@main").Value = AS_MainMethod
            cmd.Parameters("@support").Value = AS_SupportingMethods
            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            Return True
        Catch ex As Exception

            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            If da IsNot Nothing Then
                da.Dispose()
            End If
        End Try
    End Function

    Public Function InsertMappedField() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim strCmd As String = ""
        Try
            cmd = New SqlCommand()
            strCmd = "INSERT INTO DI_Fields_Mapped_T (AA_ID,FM_From_Table_VC,FM_From_Field_VC,FM_From_Type_VC,FM_To_Table_VC,FM_To_Field_VC,FM_To_Type_VC,FM_Map_Type_IN)" & _
                " VALUES(@aa,@ftable,@ffield,@ftype,@ttable,@tfield,@ttype,@fmaptype)" & vbCrLf & _
                "SELECT @@Identity"
            cmd.CommandText = strCmd
            cmd.Parameters.Add("@aa", SqlDbType.Int)
            cmd.Parameters.Add("@ftable", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ffield", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ftype", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ttable", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@tfield", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ttype", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@fmaptype", SqlDbType.Int)
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            cmd.Parameters("@aa").Value = Assigned_Action_ID
            cmd.Parameters("@ftable").Value = Fields_FromTable
            cmd.Parameters("@ffield").Value = Fields_FromField
            cmd.Parameters("@ftype").Value = Fields_FromType
            cmd.Parameters("@ttable").Value = Fields_ToTable
            cmd.Parameters("@tfield").Value = Fields_ToField
            cmd.Parameters("@ttype").Value = Fields_ToType
            cmd.Parameters("@fmaptype").Value = Fields_Map_Type
            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            ' If the INSERT fails, Fill raises the exception before this line, so Fields_Mapped_ID
            ' keeps its previous value.
            Fields_Mapped_ID = CType(ds.Tables(0).Rows(0).Item(0), Long)
            Return True
        Catch ex As Exception

            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            If da IsNot Nothing Then
                da.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Removes all mappings for Assigned_Action_ID with a parameterized DELETE, and only
    ''' DI_Fields_Mapped_T is deleted from here. The row count is not checked, so True is returned
    ''' even when nothing matched.
    ''' </summary>
    Public Function DeleteMappedFields() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim strCmd As String = ""
        Try
            cmd = New SqlCommand()
            strCmd = "DELETE FROM DI_Fields_Mapped_T WHERE AA_ID = @id"
            cmd.CommandText = strCmd
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Connection = _connection
            cmd.Transaction = _transaction
            cmd.Parameters("@id").Value = Assigned_Action_ID
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes FixedValue against the current Fields_Mapped_ID, normally the key just set by
    ''' InsertMappedField in the same transaction, so the referenced mapping row already exists when
    ''' this row is inserted.
    ''' </summary>
    Public Function InsertFixedValue() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim strCmd As String = ""

        Try

            cmd = New SqlCommand()
            strCmd = "INSERT INTO DI_Fixed_Value_T " & _
            "(FM_ID,FV_Value_VC)" & _
            "VALUES(@id,@value)"
            cmd.CommandText = strCmd

            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Parameters.Add("@value", SqlDbType.Text)

            cmd.Connection = _connection
            cmd.Transaction = _transaction

            cmd.Parameters("@id").Value = Fields_Mapped_ID
            cmd.Parameters("@value").Value = FixedValue

            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            Return True
        Catch ex As Exception

            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If ds IsNot Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
            If da IsNot Nothing Then
                da.Dispose()
                da = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Inserts one column script for Fields_Mapped_ID: CS_ScriptType goes into the Script_ID
    ''' column, and the three script parts are sent as Text parameters, as in InsertActionScript.
    ''' </summary>
    Public Function InsertColumnScript() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim strCmd As String = ""
        Try
            cmd = New SqlCommand()
            strCmd = "INSERT INTO DI_Column_Scripts_T " & _
            "(FM_ID,Script_ID,CS_Imports_TX,CS_Main_Method_TX,CS_Supporting_Methods_TX)" & _
            "VALUES(@id,@scriptID,@imports,@main,@support)"

            cmd.CommandText = strCmd
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Parameters.Add("@scriptID", SqlDbType.Int)
            cmd.Parameters.Add("@imports", SqlDbType.Text)
            cmd.Parameters.Add("@main", SqlDbType.Text)
            cmd.Parameters.Add("@support", SqlDbType.Text)
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            cmd.Parameters("@id").Value = Fields_Mapped_ID
            cmd.Parameters("@scriptID").Value = CS_ScriptType
            cmd.Parameters("@imports").Value = CS_ImportNamespaces
            cmd.Parameters("@main").Value = CS_MainMethod
            cmd.Parameters("@support").Value = CS_SupportingMethods
            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            Return True
        Catch ex As Exception

            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            If da IsNot Nothing Then
                da.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Inserts one translation row for Fields_Mapped_ID. CT_G2Value and CT_G2DisplayValue are
    ''' written to the CT_MCM_ columns and CT_ServerValue to CT_Server_Value_VC, so the property
    ''' names do not match the column names.
    ''' </summary>
    Public Function InsertColumnTranslation() As Boolean
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Dim strCmd As String = ""
        Try
            cmd = New SqlCommand()
            strCmd = "INSERT INTO DI_Column_Translations_T " & _
            "(FM_ID,CT_MCM_Value_VC,CT_MCM_Display_Value_VC,CT_Server_Value_VC)" & _
            "VALUES(@id,@mcmValue,@mcmDisplayValue,@serverValue)"

            cmd.CommandText = strCmd
            cmd.Parameters.Add("@id", SqlDbType.Int)
            ' These VarChar parameters are added without a size, so SqlClient infers the size from
            ' each value when the command runs.
            cmd.Parameters.Add("@mcmValue", SqlDbType.VarChar)
            cmd.Parameters.Add("@mcmDisplayValue", SqlDbType.VarChar)
            cmd.Parameters.Add("@serverValue", SqlDbType.VarChar)
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            cmd.Parameters("@id").Value = Fields_Mapped_ID
            cmd.Parameters("@mcmValue").Value = CT_G2Value
            cmd.Parameters("@mcmDisplayValue").Value = CT_G2DisplayValue
            cmd.Parameters("@serverValue").Value = CT_ServerValue
            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            Return True
        Catch ex As Exception

            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
            If da IsNot Nothing Then
                da.Dispose()
            End If
        End Try
    End Function

End Class
