Option Explicit On

Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports System.Data
Imports System.Threading
Imports System.Exception
Imports System.Diagnostics.EventLogEntryType


Imports Microsoft.Win32
Imports log4net

Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.OleDb
Imports System.Data.Odbc

Imports Interfaces.Connections
Imports Interfaces.Database

''' <summary>
''' Lists data sources and saved connections for the New User dialog. The lookup methods fill the
''' inherited Connection_* properties from the matching saved row.
''' </summary>
Public Class CConnectionMgr
    Inherits CInherits

#Region "Private Variable Definitions"

    Private _error As New CExceptions
    ''' <summary>
    ''' Declared WithEvents so its NoDataTablesFound and ServerThreadFinished events become Status
    ''' messages. LoadTreeView replaces it on each call, and GetTableSchemaNodes needs it to be set
    ''' first.
    ''' </summary>
    Private WithEvents _mapping As CMapping = Nothing
    Private log As ILog = LogManager.GetLogger(GetType(CConnectionMgr))


#End Region

    Public Enum ListViewData As Integer
        Data_Providers = 1
        Data_Sources = 2
        SQL_Servers = 3
    End Enum

    ''' <summary>
    ''' User reads the DSNs under HKEY_CURRENT_USER and System reads those under HKEY_LOCAL_MACHINE.
    ''' </summary>
    Public Enum DSNType As Integer
        User = 0
        System = 1
    End Enum

    ''' <summary>
    ''' LoadSavedConnections casts these values directly to ConnectionType, and the query compares
    ''' them as integers with Connection_Provider_Type_IN. Keep the numbers aligned with those
    ''' values.
    ''' </summary>
    Public Enum DataProvider As Integer
        OLEDB = 1
        ODBC = 2
        SQLCLIENT = 3
    End Enum

    ''' <summary>
    ''' Raised on the thread that runs the load, so handlers that touch UI controls run on that
    ''' thread too.
    ''' </summary>
    Event Status(ByVal message As String)

    Public Sub LoadListView(ByVal listView As ListView, ByVal dataType As ListViewData)
        'the responsibility for this sub is to load the data into the listview that is being used by the 
        'New User dialog form.  
        'If the Connect Using ODBC option is used, it will load the user and system DSNs.  Otherwise, if the 
        'Use Native SQL Client option is used, it will load the saved SQL Server connections.  

        Dim exp As Exception

        Try
            'clear out the listview when starting new
            listView.Items.Clear()

            ' A dataType value outside the enum matches no case and leaves the list empty.
            Select Case dataType

                Case ListViewData.Data_Providers
                    LoadProviders(listView)

                Case ListViewData.Data_Sources
                    LoadDSN(listView)

                Case ListViewData.SQL_Servers
                    LoadSavedConnections(listView, DataProvider.SQLCLIENT)

            End Select

        Catch ex As System.Exception
            ' The original exception is only written to the log. The caller receives a generic
            ' message without the details.
            exp = ex
            _error.LogError(exp, System.Diagnostics.EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbNewLine & _
                                    "Please try again or check the event viewer for additional information.")
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new CMapping from the profile's connection settings each time, replacing the
    ''' previous one and its event hookup.
    ''' </summary>
    Public Sub LoadTreeView(ByVal treeView As TreeView, ByVal profile As CProfile)
        'the responsibility for this sub is to load the server tables and columns for the New User dialog form
        Try
            Dim exp As Exception

            Try
                _mapping = New CMapping
                With _mapping
                    'use the connection that has been provided by requesting object
                    .Connection_Provider_Type = profile.Connection_Provider_Type
                    .Connection_DSN_Name = profile.Connection_DSN_Name
                    .Connection_DSN_Password = profile.Connection_DSN_Password
                    .Connection_DSN_User = profile.Connection_DSN_User
                    .Connection_SQL_Catalog = profile.Connection_SQL_Catalog
                    .Connection_SQL_Data_Source = profile.Connection_SQL_Data_Source
                    .Connection_SQL_Integrated_Security = profile.Connection_SQL_Integrated_Security
                    .Connection_SQL_Password = profile.Connection_SQL_Password
                    .Connection_SQL_User = profile.Connection_SQL_User
                End With

                'Now load and display the server tables/columns
                _mapping.LoadServerTablesColumns(treeView, "")
            Catch odbcException As OdbcException
                Throw odbcException
            Catch oledbException As OleDbException
                Throw oledbException
            Catch sqlException As SqlException
                Throw sqlException
            Catch ex As System.Exception
                exp = ex
                _error.LogError(exp, System.Diagnostics.EventLogEntryType.Error, False)
                Throw New Exception("An error has occurred while processing your request." & vbNewLine & _
                                   "Please try again or check the event viewer for additional information.", exp)
            End Try

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing when the type is Odbc, with no query. It also returns Nothing when no rows
    ''' match, so callers must check for Nothing before using Tables(0).
    ''' </summary>
    Public Function GetSavedConnections(ByVal connectionType As ConnectionType) As DataSet

        Dim serverData As CServerData = Nothing
        Dim dataSet As DataSet = Nothing
        Dim sql As String

        Try
            'Setup the statement
            If connectionType = ConnectionType.Odbc Then
                Return Nothing
            Else
                serverData = New CServerData(True, "")
                ' READPAST skips rows locked by other transactions, so those connections are left
                ' out of the list. Rows come back sorted by connection name.
                sql = "SELECT * FROM DI_Connections_T WITH (READPAST) WHERE Connection_Provider_Type_IN = " & Convert.ToInt32(connectionType).ToString & " ORDER BY Connection_SQL_Name_VC"
                dataSet = serverData.GetDataSet(sql)

                If dataSet.Tables.Count > 0 AndAlso dataSet.Tables(0).Rows.Count > 0 Then
                    Return dataSet
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            Throw
        Finally
            If Not (dataSet Is Nothing) Then
                dataSet.Dispose()
                dataSet = Nothing
            End If
            serverData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A name counts as unique only within the same provider type. The same name under another type
    ''' does not conflict.
    ''' </summary>
    Public Function IsConnectionNameUnique(ByVal connectionType As ConnectionType, ByVal name As String) As Boolean
        'Description: this function is responsible for determining if the name for the SQL Server connection is unique

        Dim serverData As CServerData = Nothing
        Dim dataSet As DataSet = Nothing
        Dim sql As String

        Try
            'Setup the statement
            serverData = New CServerData(True, "")
            sql = "SELECT Connection_ID FROM DI_Connections_T WITH (READPAST) " & _
                  "WHERE Connection_Provider_Type_IN = " & Convert.ToInt32(connectionType).ToString & " " & _
                  "AND Connection_SQL_Name_VC = '" & Replace(name, "'", "''") & "'"
            dataSet = serverData.GetDataSet(sql)

            If dataSet.Tables.Count > 0 AndAlso dataSet.Tables(0).Rows.Count > 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Throw
        Finally
            If Not (dataSet Is Nothing) Then
                dataSet.Dispose()
                dataSet = Nothing
            End If
            serverData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The name is trimmed before the match. Only the first matching row is copied into the
    ''' properties. When nothing matches, the properties keep their earlier values.
    ''' </summary>
    Public Function FindSavedConnection(ByVal connectionName As String) As Boolean
        Dim serverData As CServerData = Nothing
        Dim dataSet As DataSet = Nothing

        Try
            serverData = New CServerData(True, "")
            dataSet = serverData.GetDataSet("SELECT * FROM DI_Connections_T WITH (READPAST) WHERE Connection_SQL_Name_VC = '" & connectionName.Trim.Replace("'", "''") & "'")
            If dataSet.Tables.Count > 0 AndAlso dataSet.Tables(0).Rows.Count > 0 Then
                For Each sqlRow As DataRow In dataSet.Tables(0).Rows
                    'Found an entry containing the new connection name... 
                    'now populate the class properties with the values available
                    Me.Connection_ID = CLng(sqlRow.Item("Connection_ID"))
                    Me.Connection_Provider_Type = CType(sqlRow.Item("Connection_Provider_Type_IN"), ConnectionType)
                    Me.Connection_DSN_Name = CStr(sqlRow.Item("Connection_DSN_Name_VC"))
                    Me.Connection_DSN_User = CStr(sqlRow.Item("Connection_DSN_User_VC"))
                    Me.Connection_DSN_Password = CStr(sqlRow.Item("Connection_DSN_Password_VC"))
                    Me.Connection_SQL_Name = CStr(sqlRow.Item("Connection_SQL_Name_VC"))
                    Me.Connection_SQL_Catalog = CStr(sqlRow.Item("Connection_SQL_Catalog_VC"))
                    Me.Connection_SQL_Data_Source = CStr(sqlRow.Item("Connection_SQL_Data_Source_VC"))
                    Me.Connection_SQL_User = CStr(sqlRow.Item("Connection_SQL_User_ID_VC"))
                    Me.Connection_SQL_Password = CStr(sqlRow.Item("Connection_SQL_Password_VC"))
                    Me.Connection_SQL_Integrated_Security = CBool(sqlRow.Item("Connection_SQL_Integrated_Security_BT"))
                    Return True
                Next
            End If
            Return False
        Catch ex As Exception
            Throw
        Finally
            serverData = Nothing
            If Not dataSet Is Nothing Then
                dataSet.Dispose()
                dataSet = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Matches on DSN name, not on connection name. NOLOCK can also return rows from uncommitted
    ''' transactions.
    ''' </summary>
    Public Function IsODBCDSNConnectionAlreadySaved(ByVal dsnName As String) As Boolean
        Dim serverData As CServerData = Nothing
        Dim dataSet As DataSet = Nothing

        Try
            serverData = New CServerData(True, "")
            dataSet = serverData.GetDataSet("SELECT * FROM DI_Connections_T WITH (NOLOCK) WHERE Connection_DSN_Name_VC = '" & dsnName.Trim.Replace("'", "''") & "'")
            If dataSet.Tables.Count > 0 AndAlso dataSet.Tables(0).Rows.Count > 0 Then
                'Connection already exists.  
                For Each sqlRow As DataRow In dataSet.Tables(0).Rows
                    'Found an entry containing the new connection name... 
                    'now populate the class properties with the values available
                    Me.Connection_ID = CLng(sqlRow.Item("Connection_ID"))
                    Me.Connection_Provider_Type = CType(sqlRow.Item("Connection_Provider_Type_IN"), ConnectionType)
                    Me.Connection_DSN_Name = CStr(sqlRow.Item("Connection_DSN_Name_VC"))
                    Me.Connection_DSN_User = CStr(sqlRow.Item("Connection_DSN_User_VC"))
                    Me.Connection_DSN_Password = CStr(sqlRow.Item("Connection_DSN_Password_VC"))
                    Me.Connection_SQL_Name = CStr(sqlRow.Item("Connection_SQL_Name_VC"))
                    Me.Connection_SQL_Catalog = CStr(sqlRow.Item("Connection_SQL_Catalog_VC"))
                    Me.Connection_SQL_Data_Source = CStr(sqlRow.Item("Connection_SQL_Data_Source_VC"))
                    Me.Connection_SQL_User = CStr(sqlRow.Item("Connection_SQL_User_ID_VC"))
                    Me.Connection_SQL_Password = CStr(sqlRow.Item("Connection_SQL_Password_VC"))
                    Me.Connection_SQL_Integrated_Security = CBool(sqlRow.Item("Connection_SQL_Integrated_Security_BT"))
                    Return True
                Next
            End If
            ' Unlike FindSavedConnection, a miss clears the connection properties so stale values
            ' from an earlier lookup do not remain.
            ResetConnectionData()
            Return False
        Catch ex As Exception
            Throw
        Finally
            serverData = Nothing
            If Not dataSet Is Nothing Then
                dataSet.Dispose()
                dataSet = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Checks the user DSN first, then the system DSN with the same name. A user DSN without
    ''' Trusted_Connection still falls through to the system check.
    ''' </summary>
    Public Function IsDSNUsingWindowsAuthentification(ByVal dsnName As String) As Boolean
        Dim regSetting As RegistryKey = Nothing
        Dim regKey As RegistryKey = Nothing
        Dim value As String = ""
        Try
            'First look for a user defined DSN.
            regSetting = Registry.CurrentUser
            regKey = regSetting.OpenSubKey("SOFTWARE\ODBC\ODBC.INI\" & dsnName)
            If Not regKey Is Nothing Then
                value = CType(regKey.GetValue("Trusted_Connection"), String)
                If Not value Is Nothing Then
                    ' The match ignores case and surrounding spaces, so " yes " counts. Any other
                    ' value, or no value, counts as not trusted.
                    If value.Trim.ToUpper = "YES" Then
                        Return True
                    End If
                End If
            End If

            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
            regSetting = Nothing

            regSetting = Registry.LocalMachine
            regKey = regSetting.OpenSubKey("SOFTWARE\ODBC\ODBC.INI\" & dsnName)
            If Not regKey Is Nothing Then
                value = CType(regKey.GetValue("Trusted_Connection"), String)
                If Not value Is Nothing Then
                    If value.Trim.ToUpper = "YES" Then
                        Return True
                    End If
                End If
            End If

            Return False

        Catch ex As Exception
            Throw
        Finally
            If Not regSetting Is Nothing Then
                regSetting.Close()
                regSetting = Nothing
            End If
            If Not regKey Is Nothing Then
                regKey.Close()
                regKey = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Needs LoadTreeView to have run first so that _mapping exists. Errors are logged and not
    ''' rethrown.
    ''' </summary>
    Public Function GetTableSchemaNodes(ByVal tableName As String, ByRef treeViewNode As TreeNode) As Boolean
        'Description: this routine is responsible for loading the source table data and schema for a specific
        '             data mapping instance into the treeviewNode passed to the calling routine by reference.
        '             it is designed to be called by the CDataMapper class when it needs the source data schema
        '             for a specific data table within the data map collection.

        Try


            Return _mapping.LoadServerTableSchemaTreeNode(treeViewNode, tableName.Trim)

        Catch ex As System.Exception
            log.Error("CConnectionMgr.GetTableSchemaNodes", ex)
            _error.LogError(ex, EventLogEntryType.Error, False)
        End Try

    End Function

#Region "Helper routines"

    Private Sub LoadProviders(ByVal listView As ListView)
        'the responsibility for this sub is to load the connections providers types

        Dim lvItemOLEDB = New ListViewItem("ODBC Data Provider")
        Dim lvItemSQL = New ListViewItem("SQL Client Provider")
        Dim exp As Exception

        Try
            ' Tags are the DataProvider values: 2 is ODBC and 3 is SQLCLIENT. OLEDB (1) is not
            ' offered.
            lvItemOLEDB.Tag = 2
            lvItemSQL.Tag = 3
            With listView
                .Items.Add(lvItemOLEDB)
                .Items.Add(lvItemSQL)
            End With
        Catch ex As Exception
            exp = ex
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Item 0 is always the Administrator entry. DSN names start at index 1, with user DSNs before
    ''' system DSNs.
    ''' </summary>
    Private Sub LoadDSN(ByVal listView As ListView)
        'Description: this routines provides the responsibility of loading the ODBC data sources into
        '             the list view to be passed back to the calling routine
        Dim bAvailable As Boolean = False
        Dim odbcSources() As String = Nothing
        Dim iLoop As Integer = 0
        Dim exp As Exception

        Try
            'Clear out the list
            listView.Items.Clear()

            '***Add the Open ODBC DSN Administrator... option
            listView.Items.Add("<Open ODBC DSN Administrator...>")

            RaiseEvent Status("Loading User Data Sources...")
            ' LoadODBCDSNs sets odbcSources to Nothing first, so a False result never leaves names
            ' from the earlier call to be re-added.
            If CConnectionMgr.LoadODBCDSNs(DSNType.User, odbcSources) = True Then
                For iLoop = 0 To odbcSources.GetUpperBound(0)
                    listView.Items.Add(Trim(odbcSources(iLoop)))
                    bAvailable = True
                Next
            End If
            'slight pause
            System.Threading.Thread.Sleep(500)
            RaiseEvent Status("Loading System Data Sources...")
            If CConnectionMgr.LoadODBCDSNs(DSNType.System, odbcSources) Then
                For iLoop = 0 To odbcSources.GetUpperBound(0)
                    listView.Items.Add(Trim(odbcSources(iLoop)))
                    bAvailable = True
                Next
            End If
            'slight pause
            System.Threading.Thread.Sleep(500)
        Catch ex As Exception
            exp = ex
            Throw
        Finally
            ' Runs even when an exception is propagating, so a final status message is always
            ' raised.
            If bAvailable = True Then
                RaiseEvent Status("ODBC Data Sources Loaded.")
            Else
                RaiseEvent Status("There were no ODBC Data Sources found.")
            End If

        End Try

    End Sub

    Private Sub LoadSQLServers(ByVal listView As ListView, ByVal connectionType As ListViewData)
        'Description: this routine is responsible for loading the SQL Server native data passed to the calling

        Dim dt As DataTable = Nothing
        Dim m_versionString As String = ""
        Dim row As DataRow
        Dim exp As Exception

        Try

            RaiseEvent Status("Browsing for SQL Servers...")

            listView.Items.Add("<Enter Server Name...>")

            ' False asks for servers across the network, not only local instances, so this can
            ' take a while.
            dt = SmoApplication.EnumAvailableSqlServers(False)

            If dt.Rows.Count > 0 Then
                For Each row In dt.Rows
                    listView.Items.Add(row.Item("Name"))

                    If IsDBNull(row.Item("Version")) = True Then
                        listView.Items.Add(row.Item("Name"))
                    Else
                        m_versionString = CStr(row.Item("Version"))
                        Select Case m_versionString.Substring(0, 1)
                            Case "9"
                                listView.Items.Add(row.Item("Name"))
                            Case Else
                                listView.Items.Add(row.Item("Name"))
                        End Select
                    End If
                Next
                RaiseEvent Status("SQL Servers loaded.")
            Else
                RaiseEvent Status("There are NO SQL Servers available.")
            End If

        Catch ex As Exception
            exp = ex
            Throw
        Finally
            If Not (dt Is Nothing) Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Sub

    Private Sub LoadSavedConnections(ByVal listView As ListView, ByVal providerType As DataProvider)
        Dim dataset As DataSet = Nothing
        Dim row As DataRow
        Dim exp As Exception
        Try
            'Indicate to the user that the request is being processed
            RaiseEvent Status("Loading saved SQL Server connections...")
            ' Item 0 is always the New Connection entry, and saved names follow in name order.
            listView.Items.Add("<New Connection...>")

            'Get the DataSet of the saved connections
            dataset = GetSavedConnections(CType(providerType, ConnectionType))
            'First check to see if we have any servers to display, if so loop thru each one and
            'add it to the listview

            If Not (dataset Is Nothing) Then
                'Add the rows found to the listview
                For Each row In dataset.Tables(0).Rows
                    listView.Items.Add(row.Item("Connection_SQL_Name_VC"))
                Next
                RaiseEvent Status("Saved SQL Server connections loaded.")
            Else
                RaiseEvent Status("There are no saved SQL Server connections.")
            End If
        Catch ex As Exception
            exp = ex
            Throw
        Finally
            'Cleanup before returning control to the calling routine
            If Not (dataset Is Nothing) Then
                dataset.Dispose()
                dataset = Nothing
            End If
        End Try
    End Sub



    ''' <summary>
    ''' On a False return userDSNs is Nothing, because it is reset before the registry read. On True
    ''' it holds every subkey name under ODBC.INI for the chosen hive.
    ''' </summary>
    Public Shared Function LoadODBCDSNs(ByVal type As DSNType, ByRef userDSNs() As String) As Boolean
        'Description: this routine is responsible for loading the ODBC DSN data sources and passing
        '             them to the calling routine coming from the Registry

        Dim regSetting As RegistryKey = Nothing
        Dim regKey As RegistryKey = Nothing
        Dim subKeyNames() As String = Nothing

        Try
            ' Cleared up front so a missing key or an empty key never hands back the caller's
            ' previous array.
            userDSNs = Nothing

            Select Case type
                Case DSNType.User
                    'First read the user dsn data
                    regSetting = Registry.CurrentUser
                Case DSNType.System
                    'Now read the system dsn data
                    regSetting = Registry.LocalMachine
            End Select
            regKey = regSetting.OpenSubKey("SOFTWARE\ODBC\ODBC.INI")
            If Not IsNothing(regKey) Then
                'Get the subkeys for the ODBC data sources and return 
                'the available sources
                subKeyNames = regKey.GetSubKeyNames()

                ' An ODBC.INI key with no subkeys counts the same as a missing key.
                If (subKeyNames.Length > 0) Then
                    userDSNs = subKeyNames
                Else
                    Return False
                End If

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        Finally
            'Close the registry keys used for the read operations
            If Not regSetting Is Nothing Then
                regSetting.Close()
                regSetting = Nothing
            End If
            If Not regKey Is Nothing Then
                regKey.Close()
                regKey = Nothing
            End If
        End Try

    End Function

#End Region

    Private Sub _mapping_NoDataTablesFound() Handles _mapping.NoDataTablesFound
        RaiseEvent Status("No Data Tables Found.")
    End Sub


    Private Sub _mapping_ServerThreadFinished() Handles _mapping.ServerThreadFinished
        RaiseEvent Status("Data Columns loaded.")
    End Sub
End Class
