' Fills a WinForms TreeView with saved configuration data read through a CServerData instance. The
' tree has one server node with three folders under it: Events, Event Profiles, and Connections
' (which holds ODBC DSNs and SQLClient connections). LoadExistingConfigurations shows a
' placeholder and starts LoadConfigurations through an asynchronous delegate. That method moves
' itself onto the tree's UI thread, runs the Load builders, and replaces the placeholder with the
' finished tree. LoadConfigurationsCallBack ends the call, then raises TreeViewLoaded on success
' or logs the error and shows a message on failure.
Imports log4net
Imports System.Windows.Forms
Imports System.Drawing

Public Class CExisting
#Region "Private variables"
    ''' <summary>
    ''' Created once in New and shared by every query in the class. Its Connection_SQL_Data_Source
    ''' also gives the text of the server node.
    ''' </summary>
    Private _localData As CServerData = Nothing
    ''' <summary>
    ''' Used only by LoadConfigurationsCallBack, to log a failed load.
    ''' </summary>
    Private _error As New CExceptions()
    Private _log As ILog = LogManager.GetLogger(GetType(CExisting))
#End Region

    ''' <summary>
    ''' Raised only after EndInvoke succeeds, and on the worker thread that ran the async call, not
    ''' the UI thread. Handlers that touch controls must marshal through Invoke themselves.
    ''' </summary>
    Public Event TreeViewLoaded()
    Public Sub New()
        'CREATE THE INSTANCE OF THE CLASS
        'THAT SENDS DATA BETWEEN THE SERVER AND CLIENT APPS
        _localData = New CServerData(True, "")
    End Sub
    ''' <summary>
    ''' Returns at once, and completion is signalled by TreeViewLoaded or by an error message. The
    ''' tree should already have a window handle, so that InvokeRequired is True on the worker
    ''' thread and the load is moved to the UI thread.
    ''' </summary>
    Public Sub LoadExistingConfigurations(ByVal treeView As TreeView)

        Dim loadConfigAsy As LoadConfigurationDelegate = New LoadConfigurationDelegate(AddressOf LoadConfigurations)

        Dim outAsyC As System.AsyncCallback = New AsyncCallback(AddressOf LoadConfigurationsCallBack)

        Dim loadingNode As TreeNode = New TreeNode("Loading...")

        ' Clearing first and then adding the placeholder gives feedback while the worker starts.
        ' The placeholder stays if loading fails, because LoadConfigurations clears the tree only
        ' after all three folders are built.
        treeView.Nodes.Clear()

        treeView.Nodes.Add(loadingNode)

        ' Runs LoadConfigurations on a thread-pool thread and calls LoadConfigurationsCallBack
        ' when it ends. The delegate is also passed as the state object, but the callback gets it
        ' back through AsyncResult.AsyncDelegate instead.
        loadConfigAsy.BeginInvoke(treeView, outAsyC, loadConfigAsy)

    End Sub
    Private Sub LoadConfigurations(ByVal treeView As TreeView)
        Try
            ' On the worker thread this is True, so the method re-invokes itself on the UI thread
            ' and exits. Invoke blocks the worker until that run finishes and rethrows its
            ' exception on the worker, where EndInvoke surfaces it. As a result, the database
            ' queries below run on the UI thread.
            If treeView.InvokeRequired Then
                Dim loadConfigDel As New LoadConfigurationDelegate(AddressOf LoadConfigurations)
                treeView.Invoke(loadConfigDel, New Object() {treeView})
                Exit Sub
            End If
            ' Processes pending window messages, such as painting the placeholder, before the
            ' queries occupy the UI thread.
            Application.DoEvents()
            ' All three folders are built before the tree is cleared, so an exception from any
            ' query leaves the placeholder showing.
            Dim eventsNode As TreeNode = LoadEvents()
            Dim profileNode As TreeNode = LoadProfiles()

            Dim connectionNode As TreeNode = LoadConnections()

            treeView.Nodes.Clear()

            ' Node text is the trimmed data source plus a fixed suffix; for example, a data source
            ' of "DBHOST " gives "DBHOST\MCMG2".
            Dim serverNode As TreeNode = New TreeNode(_localData.Connection_SQL_Data_Source.Trim() & "\MCMG2")
            serverNode.ImageIndex = 1

            treeView.Nodes.Add(serverNode)

            ' Folder order under the server node is fixed: Events, Event Profiles, Connections.
            serverNode.Nodes.Add(eventsNode)

            serverNode.Nodes.Add(profileNode)

            serverNode.Nodes.Add(connectionNode)


            ' Nodes(0) is the server node just added, and Toggle expands it from its collapsed
            ' start so its three folders are visible.
            treeView.Nodes(0).Toggle()
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace for EndInvoke to rethrow.
            Throw
        End Try

    End Sub

    Private Sub LoadConfigurationsCallBack(ByVal ar As IAsyncResult)
        Try
            ' The IAsyncResult from a delegate's BeginInvoke is a Remoting AsyncResult, and its
            ' AsyncDelegate is the delegate that was started.
            Dim delLoad As LoadConfigurationDelegate = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, LoadConfigurationDelegate)
            ' EndInvoke completes the async call and rethrows any exception from
            ' LoadConfigurations. That sends control to the Catch, so TreeViewLoaded is not
            ' raised.
            delLoad.EndInvoke(ar)
            RaiseEvent TreeViewLoaded()
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            ' The original exception is kept only in the log. The shown message has no exception
            ' details.
            MessageBox.Show("An error has occurred while processing your request." & vbNewLine & _
                                     "Please try again or check the event viewer for additional information.")
        End Try
    End Sub

    ''' <summary>
    ''' One signature serves both the BeginInvoke start and the Invoke that moves LoadConfigurations
    ''' onto the UI thread.
    ''' </summary>
    Private Delegate Sub LoadConfigurationDelegate(ByVal treeView As TreeView)

#Region "Properties"
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds the Event Profiles folder in the Profile_Name_VC order that GetAllProfiles returns.
    ''' Each Tag is an ArrayList: index 0 is Profile_ID, 1 is Active_BT, 2 is an empty string, 3 is
    ''' Event_ID, and readers of the tag rely on this order.
    ''' </summary>
    Private Function LoadProfiles() As TreeNode
        Dim dataSet As DataSet = Nothing, dataTableReader As DataTableReader = Nothing
        Dim result As TreeNode = Nothing, subResult As TreeNode = Nothing
        Dim profilesNode As TreeNode = Nothing, subnode As TreeNode = Nothing, detailNode As TreeNode = Nothing, subDetailNode As TreeNode = Nothing
        Dim fieldsDataSet As DataSet = Nothing
        Dim detailArray As ArrayList = Nothing

        Try
            profilesNode = New TreeNode("Event Profiles")
            profilesNode.ImageIndex = 2
            dataSet = GetAllProfiles()

            dataTableReader = dataSet.Tables(0).CreateDataReader()

            ' When the query returns no rows, the folder node is returned with no children.
            If dataTableReader.HasRows Then
                Do While dataTableReader.Read
                    detailArray = New ArrayList
                    detailNode = New TreeNode(dataTableReader("Profile_Name_VC"))
                    detailArray.Add(dataTableReader("Profile_ID"))
                    detailArray.Add(dataTableReader("Active_BT"))
                    detailArray.Add("")
                    detailArray.Add(dataTableReader("Event_ID"))
                    detailNode.Tag = detailArray

                    ' Active_BT is converted to Boolean by late binding, so a DBNull value throws
                    ' InvalidCastException out of the whole load.
                    If dataTableReader("Active_BT") Then
                        ' Active profiles get image 5 and green text; inactive ones get image 4
                        ' and black text.
                        detailNode.ImageIndex = 5

                        detailNode.ForeColor = Color.Green
                    Else
                        detailNode.ImageIndex = 4
                        detailNode.ForeColor = Color.Black
                    End If

                    profilesNode.Nodes.Add(detailNode)

                Loop
            End If

            result = profilesNode
        Catch ex As Exception

            Throw
        Finally
            If dataSet IsNot Nothing Then dataSet.Dispose()

            If fieldsDataSet IsNot Nothing Then fieldsDataSet.Dispose()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Builds the Events folder from every DI_Events_T row in query order. Each Tag is an ArrayList
    ''' of Event_ID, Event_Prompt_Name_VC and Event_Prompt_Desc_VC at indexes 0 to 2, and the node
    ''' text is the prompt name.
    ''' </summary>
    Private Function LoadEvents() As TreeNode
        Dim result As TreeNode = Nothing
        Dim detailNode As TreeNode = Nothing
        Dim dataSet As DataSet = Nothing
        Dim dataReader As DataTableReader = Nothing
        Dim detailArray As ArrayList = Nothing
        Try
            result = New TreeNode("Events")

            result.ImageIndex = 2
            dataSet = _localData.GetDataSet("SELECT * FROM DI_Events_T")

            dataReader = dataSet.Tables(0).CreateDataReader()

            Do While dataReader.Read
                detailArray = New ArrayList

                With detailArray
                    .Add(dataReader("Event_ID"))

                    .Add(dataReader("Event_Prompt_Name_VC"))

                    .Add(dataReader("Event_Prompt_Desc_VC"))
                End With

                detailNode = New TreeNode(dataReader("Event_Prompt_Name_VC"))
                detailNode.ImageIndex = 7
                detailNode.Tag = detailArray
                result.Nodes.Add(detailNode)
            Loop
        Catch ex As Exception

            Throw
        Finally
            ' The reader is closed before the DataSet it reads from is disposed.
            If dataReader IsNot Nothing Then dataReader.Close()

            If dataSet IsNot Nothing Then dataSet.Dispose()
        End Try

        Return result
    End Function

    Private Function LoadConnections() As TreeNode
        Dim connectionDataSet As DataSet = Nothing
        Dim dsnCount As Boolean = False, nodeAdded As Boolean = False, nodetypeAdded As Boolean = False
        Dim detailNode As TreeNode = Nothing, odbcNode As TreeNode
        Dim connectionDataReader As DataTableReader = Nothing
        Dim connectionNode As TreeNode = Nothing, oledbNode As TreeNode = Nothing, sqlclientNode As TreeNode = Nothing
        Dim detailArray As ArrayList = Nothing, dsns() As String = Nothing

        Try
            connectionNode = New TreeNode("Connections")
            connectionNode.ImageIndex = 3
            oledbNode = New TreeNode("Oledb")
            odbcNode = New TreeNode("ODBC")
            odbcNode.ImageIndex = 6
            sqlclientNode = New TreeNode("SQLClient")
            sqlclientNode.ImageIndex = 6
            ' READPAST skips rows locked by other transactions instead of waiting, so a locked
            ' connection is left out of this load. ORDER BY keeps the SQLClient nodes sorted by
            ' name.
            connectionDataSet = _localData.GetDataSet("SELECT * FROM DI_Connections_T WITH(READPAST) ORDER BY Connection_SQL_Name_VC")

            connectionDataReader = connectionDataSet.Tables(0).CreateDataReader

            Do While connectionDataReader.Read
                ' Only rows whose provider type equals ConnectionType.SQLClient (3) produce nodes.
                ' Other values match no Case and are left out of the tree.
                Select Case connectionDataReader("Connection_Provider_Type_IN")
                    Case CInherits.ConnectionType.SQLClient
                        detailNode = New TreeNode(connectionDataReader("Connection_SQL_Name_VC"))
                        ' Tag indexes are 0 Connection_ID, 1 name, 2 data source, 3 catalog, 4
                        ' integrated-security flag, 5 user ID.
                        detailArray = New ArrayList
                        detailArray.Add(connectionDataReader("Connection_ID"))
                        detailArray.Add(connectionDataReader("Connection_SQL_Name_VC"))
                        detailArray.Add(connectionDataReader("Connection_SQL_Data_Source_VC"))
                        detailArray.Add(connectionDataReader("Connection_SQL_Catalog_VC"))
                        detailArray.Add(connectionDataReader("Connection_SQL_Integrated_Security_BT"))
                        detailArray.Add(connectionDataReader("Connection_SQL_User_ID_VC"))
                        detailNode.Tag = detailArray
                        detailNode.ImageIndex = 8
                        sqlclientNode.Nodes.Add(detailNode)
                        nodetypeAdded = True
                End Select
            Loop

            ' DSN nodes come from CConnectionMgr, not from DI_Connections_T, so the table's
            ' contents do not limit them.
            LoadODBCDSNs(odbcNode)

            ' Children of the Connections folder are added in the order ODBC, then SQLClient.
            connectionNode.Nodes.Add(odbcNode)
            connectionNode.Nodes.Add(sqlclientNode)
            ' Returning inside Try still runs Finally, which disposes the DataSet after the reader
            ' loop is done.
            Return connectionNode
        Catch ex As Exception


            Throw
        Finally
            If connectionDataSet IsNot Nothing Then connectionDataSet.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Appends user DSNs, then system DSNs, under odbcNode, and each name is trimmed. Each call's
    ''' Boolean result gates its loop, so False adds nothing for that kind. Tag holds a text naming
    ''' the DSN kind so the two lists can be told apart.
    ''' </summary>
    Private Sub LoadODBCDSNs(ByRef odbcNode As TreeNode)
        Dim dsn As TreeNode = Nothing, dsns() As String = Nothing
        Dim i As Integer = Nothing
        Try
            If CConnectionMgr.LoadODBCDSNs(CConnectionMgr.DSNType.User, dsns) Then
                For i = 0 To dsns.Length - 1
                    dsn = New TreeNode(dsns(i).Trim)
                    dsn.Tag = "ODBC User Data Source"
                    dsn.ImageIndex = 8
                    odbcNode.Nodes.Add(dsn)
                Next
            End If

            ' dsns is reused, and this second call supplies the array the following loop reads.
            If CConnectionMgr.LoadODBCDSNs(CConnectionMgr.DSNType.System, dsns) Then
                For i = 0 To dsns.Length - 1
                    dsn = New TreeNode(dsns(i).Trim)
                    dsn.Tag = "ODBC System Data Source"
                    dsn.ImageIndex = 8
                    odbcNode.Nodes.Add(dsn)
                Next
            End If
        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds one child per field mapping of the assigned action, with text "From:To"; for example,
    ''' "CustNo" and "Customer_ID" give "CustNo:Customer_ID". Every child shares the same Tag object
    ''' as actionNode.
    ''' </summary>
    Private Sub LoadMappingsNode(ByRef actionNode As TreeNode, ByVal assignedActionID As Long)
        Dim dataSet As DataSet = Nothing
        Dim dataReader As DataTableReader = Nothing
        Dim mappingNode As TreeNode = Nothing
        Try
            dataSet = GetMappingsAssignedToAction(assignedActionID)

            dataReader = dataSet.Tables(0).CreateDataReader()

            Do While dataReader.Read
                mappingNode = New TreeNode(dataReader("FM_From_Field_VC") & ":" & dataReader("FM_To_Field_VC"))
                mappingNode.Tag = actionNode.Tag
                actionNode.Nodes.Add(mappingNode)
            Loop
        Catch ex As Exception

            Throw
        End Try

    End Sub
    ''' <summary>
    ''' For each action row of the profile, builds a node tagged with profileID and fills its
    ''' mapping children by AA_ID before adding it, so each action node is complete when it appears.
    ''' </summary>
    Private Sub LoadActionNode(ByRef actionsNode As TreeNode, ByVal profileID As Long)

        Dim dataSet As DataSet = Nothing
        Dim dataReader As DataTableReader = Nothing
        Dim eventNode As TreeNode = Nothing

        Try

            dataSet = GetActionsAssingedToEvent(profileID)

            dataReader = dataSet.Tables(0).CreateDataReader()

            Do While dataReader.Read
                eventNode = New TreeNode(dataReader("Action_Desc_VC"))
                eventNode.Tag = profileID

                LoadMappingsNode(eventNode, dataReader("AA_ID"))
                actionsNode.Nodes.Add(eventNode)
            Loop

            Return
        Catch ex As Exception

            Throw
        Finally
            If dataSet IsNot Nothing Then dataSet.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The ID is appended as number text; for example, 42 gives "WHERE AA_ID = 42".
    ''' </summary>
    Private Function GetMappingsAssignedToAction(ByVal assignedActionID As Long) As DataSet
        Dim result As DataSet = Nothing

        Try
            result = _localData.GetDataSet("SELECT * FROM vwEDBI_FieldsMappedToAction WHERE AA_ID = " & assignedActionID)
            Return result
        Catch ex As Exception

            Throw
        Finally
            If result IsNot Nothing Then result.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern keyed by profile; for example, profileID 7 gives "WHERE Profile_ID = 7".
    ''' </summary>
    Private Function GetActionsAssingedToEvent(ByVal profileID As Long) As DataSet
        Dim result As DataSet = Nothing

        Try
            result = _localData.GetDataSet("SELECT * FROM vwEDBI_ProfileActionsAssingedToEvents WHERE Profile_ID = " & profileID)
            Return result
        Catch ex As Exception

            Throw
        Finally
            If result IsNot Nothing Then result.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads only the three event columns of one profile's row set.
    ''' </summary>
    Private Function GetEventAssignedToProfile(ByVal profileID As Long) As DataSet
        Dim result As DataSet = Nothing

        Try
            result = _localData.GetDataSet("SELECT Event_ID,Event_Prompt_Name_VC, Event_Prompt_Desc_VC FROM vwEDBI_ProfileEvent WHERE Profile_ID = " & profileID)
            Return result
        Catch ex As Exception

            Throw
        Finally
            If result IsNot Nothing Then
                result.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' READPAST skips locked rows. The sort by Profile_Name_VC sets the order of the profile nodes
    ''' in LoadProfiles.
    ''' </summary>
    Private Function GetAllProfiles() As DataSet
        Dim result As DataSet = Nothing

        Try
            result = _localData.GetDataSet("SELECT * FROM vwEDBI_ProfileEvent WITH(READPAST) ORDER BY Profile_Name_VC")
            Return result
        Catch ex As Exception

            Throw
        Finally
            If result IsNot Nothing Then result.Dispose()
        End Try
    End Function
#End Region

End Class
