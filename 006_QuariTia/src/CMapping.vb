Option Explicit On
Imports log4net
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Drawing
Imports System.Windows.Forms

Public Class CMapping
    Inherits CInherits

    Private _error As New CExceptions
    '// Class variable for the local database
    Private _localData As CServerData = Nothing
    '// Class variable for the server data base
    Private _serverData As CServerData = Nothing

    '// Private var for logging.
    Private log As ILog = log4net.LogManager.GetLogger(GetType(CMapping))

    '// Perform LoadMCMTablesColumns and LoadServerTablesColumns
    '// asynchronously so their time won't interrupt the main app
    '// thread.
    Private Delegate Sub LoadMCMTablesColumnsDelegate(ByVal collection)
    ''' <summary>
    ''' This signature must match LoadServerTablesColumnsThread, because both BeginInvoke and the
    ''' later Invoke go through it.
    ''' </summary>
    Private Delegate Sub LoadServerTablesColumnsDelegate(ByVal treeView As TreeView, ByVal tableName As String)

    Public Sub New()
        MyBase.New()
        '// Create an instance of the local access
        '// class.
        _localData = New CServerData(True, "")
    End Sub

#Region "Class Specific Event Declarations"

    '// Class events to handle asynchronous notifications
    Public Event ServerThreadFinished()
    Public Event MCMThreadFinished()
    Public Event NoDataTablesFound()

#End Region


#Region "Private Data Load Procedures"

    Public Sub LoadMCMTablesColumns(ByVal treeView As TreeView, ByVal eventSelected As Long, ByVal action As Long, Optional ByVal tableName As String = "")

        '// Declare a new thread to do the request
        Dim newThread As Thread
        '// Declare a new delegate to launch the thread
        Dim delMCM As New ParameterizedThreadStart(AddressOf Me.LoadMCMTablesColumnsThread)
        '// Create the new thread
        newThread = New Thread(delMCM)

        '// Add a node to show that something is happening
        Dim processingNode As New TreeNode("Loading...")
        ' The order is fixed: LoadMCMTablesColumnsThread reads these by index as 0 tree view, 1
        ' event, 2 action, 3 table filter.
        Dim parameters As New ArrayList
        parameters.Add(treeView)
        parameters.Add(eventSelected)
        parameters.Add(action)
        parameters.Add(tableName)

        '// Clear out the treeview.
        treeView.Nodes.Clear()
        '// Change the font to bold
        Dim newFont As New Font("Arial", 8, FontStyle.Bold)
        processingNode.NodeFont = newFont
        '// Add a node to show that something is happening
        treeView.Nodes.Add(processingNode)
        ' Refresh paints the Loading node now. Once the worker marshals the load back to this
        ' thread, the message loop cannot paint until the load ends.
        treeView.Refresh()

        '// Start the new thread.
        newThread.Start(parameters)

    End Sub

    Public Sub LoadServerTablesColumns(ByVal treeView As TreeView, _
        Optional ByVal tableName As String = "")

        Dim delServer As New LoadServerTablesColumnsDelegate(AddressOf Me.LoadServerTablesColumnsThread)

        '// Add a node to show that something is happening
        Dim processingNode As New TreeNode("Loading...")
        '// Clear out the treeview.
        treeView.Nodes.Clear()
        '// Change the font to bold
        Dim newFont As New Font("Arial", 8, FontStyle.Bold)
        processingNode.NodeFont = newFont
        '// Add a node to show that something is happening
        treeView.Nodes.Add(processingNode)
        treeView.Refresh()

        '// Start the Server data load.  This will spawn an additional thread that
        '// will return control to the main application thread.
        delServer.BeginInvoke(treeView, tableName, AddressOf Me.LoadServerTablesColumnsCompleted, New Object() {delServer, treeView})

    End Sub

    Private Sub LoadServerTablesColumnsCompleted(ByVal result As IAsyncResult)
        Dim state As Object() = CType(result.AsyncState, Object())
        Dim treeView As TreeView = CType(state(1), TreeView)
        Try
            CType(state(0), LoadServerTablesColumnsDelegate).EndInvoke(result)
        Catch ex As Exception
            log.Error("CMapping.LoadServerTablesColumns", ex)
            If Not treeView.IsDisposed Then
                treeView.BeginInvoke(New MethodInvoker(AddressOf treeView.Nodes.Clear))
            End If
        End Try
    End Sub

    Public Function IsTranslatableField(ByVal mcmTableName As String, ByVal mcmColumnName As String, Optional ByVal export As Boolean = False) As Boolean
        Dim translatableColumns As DataSet = Nothing
        Try
            ' The export flag picks the Export_ columns, otherwise the Import_ columns. Quotes are
            ' doubled so names containing apostrophes stay inside the SQL literal.
            If export Then
                '// Load the data set with the column list
                translatableColumns = _localData.GetDataSet("SELECT Column_ID" & _
                " FROM ODBC_MCM_Column_Names_T" & _
                " WHERE Export_Table_Name_VC = '" & Replace(mcmTableName, "'", "''") & _
                "' AND Export_Column_Name_VC = '" & Replace(mcmColumnName, "'", "''") & "'")
            Else
                '// Load the data set with the column list
                translatableColumns = _localData.GetDataSet("SELECT Column_ID" & _
                " FROM ODBC_MCM_Column_Names_T" & _
                " WHERE Import_Table_Name_VC = '" & Replace(mcmTableName, "'", "''") & _
                "' AND Import_Column_Name_VC = '" & Replace(mcmColumnName, "'", "''") & "'")
            End If

            ' The result is True when at least one mapping row matches; several matches still give
            ' True.
            If translatableColumns.Tables.Count > 0 AndAlso translatableColumns.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw
        Finally
            If Not translatableColumns Is Nothing Then
                translatableColumns.Dispose()
                translatableColumns = Nothing
            End If
        End Try
    End Function


#End Region
    Public Function LoadServerTableSchemaTreeNode(ByRef tableNode As TreeNode, ByVal tableName As String) As Boolean
        Dim schemaData As DataSet = Nothing
        Dim currentDataAccess As CServerData = Nothing

        Try
            '// Create a new server data access
            currentDataAccess = New CServerData(False, "")
            'Sync up the access properties
            With currentDataAccess

                ' The new access object gets this instance's connection settings, so it reads from
                ' the configured server rather than the local database.
                .Connection_DSN_Name = Me.Connection_DSN_Name
                .Connection_DSN_Password = Me.Connection_DSN_Password
                .Connection_DSN_User = Me.Connection_DSN_User
                .Connection_Provider_Type = Me.Connection_Provider_Type
                .Connection_SQL_Catalog = Me.Connection_SQL_Catalog
                .Connection_SQL_Data_Source = Me.Connection_SQL_Data_Source
                .Connection_SQL_Integrated_Security = Me.Connection_SQL_Integrated_Security
                .Connection_SQL_Password = Me.Connection_SQL_Password
                .Connection_SQL_User = Me.Connection_SQL_User


            End With

            '//attempt to build the selected table
            Try
                Return GetSchemaNodes(tableName, currentDataAccess.GetTableSchema(tableName), tableNode)
            Catch ex As Exception
                log.Error("CMapping.LoadServerTableSchemaTreeNode", ex)
                _error.LogError(ex, EventLogEntryType.Error, False)
            End Try
            ' Failures from the schema read are logged and not rethrown, and False is returned.
            Return False
        Catch ex As Exception
            log.Error("CMapping.LoadServerTableSchemaTreeNode", ex)
            _error.LogError(ex, EventLogEntryType.Error, False)
            Return False
        Finally
            If Not schemaData Is Nothing Then
                schemaData.Dispose()
                schemaData = Nothing
            End If
            currentDataAccess = Nothing
        End Try

    End Function

#Region "Private Threading Procedures"


    '// These are private threading procedures to handle the server 
    '// data retrieval.
    Private Sub LoadMCMTablesColumnsThread(ByVal collection)
        '// Parameter list:
        '// 0: Tree view
        '// 1: Event selected
        '// 2: Action
        '// 3: Table filter (optional)

        Dim mcmTreeView As DataSet = Nothing
        Dim serverList As New ArrayList
        Dim tableParameters As ArrayList = Nothing
        Dim tableName As String = ""
        Dim tableNode As TreeNode = Nothing
        Dim eventActionNode As TreeNode = Nothing
        Dim mcmAction As DataSet = Nothing

        Try

            ' Late-bound access on collection(0) relies on Option Strict being off.
            If collection(0).InvokeRequired Then
                Dim d As New LoadMCMTablesColumnsDelegate(AddressOf Me.LoadMCMTablesColumnsThread)
                '// Invoke the delegate to perform the same task.
                ' The error was already logged on the UI thread. It is not passed on here because
                ' this plain worker thread has no handler above it.
                Try
                    collection(0).Invoke(d, New Object() {collection})
                Catch ex As Exception
                    log.Error("CMapping.LoadMCMTablesColumnsThread", ex)
                End Try
                Return
            End If

            '//Also might need to get a list of all pull maps for the selected
            ' event and load that list into the treeview of approriate tables.
            If collection(2) = 1 Then
                ' The image indexes used throughout are 0 for the root, 1 for a table and 2 for a
                ' column.
                eventActionNode = New TreeNode("G2")
                eventActionNode.ImageIndex = 0
                mcmAction = _localData.GetDataSet("SELECT * FROM DI_MCM_Pull_Mapping_T " & _
                                                    "WHERE Event_ID = " & collection(1))
                If mcmAction.Tables.Count > 0 Then
                    If mcmAction.Tables(0).Rows.Count > 0 Then
                        For Each row As DataRow In mcmAction.Tables(0).Rows
                            tableParameters = New ArrayList
                            ' GetMCMColumns returns Nothing for a view with no schema rows, and
                            ' such a table is added with no columns.
                            mcmTreeView = GetMCMColumns(row.Item("Map_View_VC").ToString)
                            tableName = CStr(row.Item("Map_Table_VC"))
                            tableParameters.Add("TABLE")
                            tableParameters.Add("")
                            tableParameters.Add("")
                            tableParameters.Add("")
                            tableParameters.Add("MCM")

                            tableNode = New TreeNode(tableName)
                            tableNode.Tag = tableParameters
                            tableNode.ImageIndex = 1

                            If Not mcmTreeView Is Nothing Then
                                LoadMCMTreeNode(tableNode, mcmTreeView)
                            End If

                            eventActionNode.Nodes.Add(tableNode)
                        Next
                    End If
                End If
                ' Clear removes the Loading node before the real tree goes in.
                collection(0).nodes.Clear()
                collection(0).Nodes.Add(eventActionNode)
                collection(0).Nodes(0).Toggle()
            Else
                Dim serverView As New DataView
                Dim serverTables As DataTable

                serverTables = _localData.GetTables
                mcmTreeView = New DataSet
                serverTables.TableName = "MCMTables"
                serverView = serverTables.DefaultView

                Select Case Connection_Provider_Type

                    Case ConnectionType.Odbc
                        serverView.RowFilter = "TABLE_TYPE = 'TABLE' OR TABLE_TYPE = 'VIEW'"

                    Case ConnectionType.OleDB
                        serverView.RowFilter = "TABLE_TYPE = 'TABLE' OR TABLE_TYPE = 'VIEW'"

                    Case ConnectionType.SQLClient
                        serverView.RowFilter = "TABLE_TYPE = 'BASE TABLE' OR TABLE_TYPE = 'VIEW'"
                End Select

                ' Assigning RowFilter again replaces the provider filter above, so a named table
                ' or an event prefix is matched whatever its TABLE_TYPE. Event IDs not listed
                ' below keep the provider filter.
                If collection(3) <> "" Then
                    serverView.RowFilter = "TABLE_NAME = '" & collection(3) & "'"
                Else
                    Select Case collection(1)
                        Case 9 'address book
                            ' A DataView LIKE filter takes * as its wildcard, so this matches
                            ' every table whose name starts with Address_Book_.
                            serverView.RowFilter = "TABLE_NAME LIKE 'Address_Book_*'"
                        Case 10 'account
                            serverView.RowFilter = "TABLE_NAME LIKE 'Account_*'"
                        Case 11 'commodity
                            serverView.RowFilter = "TABLE_NAME = 'Commodity_T'"
                        Case 13, 15, 16 'transaction, security master, prices
                            serverView.RowFilter = "TABLE_NAME LIKE 'Transaction_*'"
                    End Select
                End If

                For i As Integer = 0 To serverView.Count - 1
                    Dim serverData As New DataSet
                    Dim source As String
                    source = CStr(serverView(i)("TABLE_NAME"))
                    serverData = _localData.GetSchema(source)

                    Dim newTable As New DataTable
                    ' The copy is needed because a DataTable can belong to only one DataSet. The
                    ' copy is renamed to its source table so the tree shows that name.
                    newTable = serverData.Tables(0).Copy
                    newTable.TableName = CStr(serverView(i)("TABLE_NAME"))
                    mcmTreeView.Tables.Add(newTable)
                Next

                ' Passing "G2" makes GetServerColumnsNode tag every node "MCM"; any other root
                ' name tags them "SERVER".
                tableNode = GetServerColumnsNode("G2", mcmTreeView)

                collection(0).nodes.Clear()
                collection(0).Nodes.Add(tableNode)
                collection(0).Nodes(0).Toggle()
                '// Expand any children of the toplevel node associated with a specific table
                If collection(3) <> "" AndAlso collection(0).nodes(0).nodes.Count > 0 Then
                    ' Only expanded when the named table produced a node; a table with no
                    ' columns gets none.
                    collection(0).nodes(0).nodes(0).Toggle()
                End If
            End If

            ' Raised once, on the UI thread, after the tree has loaded.
            RaiseEvent MCMThreadFinished()

        Catch ex As Exception
            '// Trap the error 
            _error.LogError(ex, EventLogEntryType.Error, False)
            '// Return a fatal error message to the UI
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
            "Please try again or check the event viewer for additional information.")

        Finally
            If Not mcmTreeView Is Nothing Then
                mcmTreeView.Dispose()
            End If

        End Try

    End Sub

    Private Sub LoadServerTablesColumnsThread(ByVal treeView As TreeView, ByVal tableName As String)

        Dim dtServerTables As DataTable = Nothing
        Dim dsTable As DataSet = Nothing
        Dim dvServerTables As DataView = Nothing
        Dim sFilter As String = ""
        Dim serverData As CServerData = Nothing
        Dim dtBogusStuff As DataTable = Nothing
        Dim fileName As String = ""
        Dim schemaName As String = ""
        Dim findOwner As Boolean = False
        Dim odbcSyntax As CSyntax = Nothing

        Try
            '// If the treeView control is on a different thread than the app
            '// then make a delegate and invoke this same method but on the 
            '// main app thread.
            If treeView.InvokeRequired Then
                Dim d As New LoadServerTablesColumnsDelegate(AddressOf Me.LoadServerTablesColumnsThread)
                '// Invoke the delegate to perform the same task.
                treeView.Invoke(d, New Object() {treeView, tableName})
                Exit Sub
            End If

            'Sleep just a little so the waiting node appears


            Thread.Sleep(500)

            '// Check to see if it is an ODBC connection so we can adjust the syntax
            odbcSyntax = New CSyntax(Connection_DSN_Name, Connection_Provider_Type)

            '// Declare a new data access class
            serverData = New CServerData(False, "")
            'Sync up the access properties
            With serverData

                .Connection_DSN_Name = Me.Connection_DSN_Name
                .Connection_DSN_Password = Me.Connection_DSN_Password
                .Connection_DSN_User = Me.Connection_DSN_User
                .Connection_Provider_Type = Me.Connection_Provider_Type
                .Connection_SQL_Catalog = Me.Connection_SQL_Catalog
                .Connection_SQL_Data_Source = Me.Connection_SQL_Data_Source
                .Connection_SQL_Integrated_Security = Me.Connection_SQL_Integrated_Security
                .Connection_SQL_Password = Me.Connection_SQL_Password
                .Connection_SQL_User = Me.Connection_SQL_User


            End With

            dtServerTables = serverData.GetTables()

            dsTable = New DataSet
            dtServerTables.TableName = "ServerTables"

            dvServerTables = New DataView()
            dvServerTables = dtServerTables.DefaultView

            'make sure the tables show up right
            If tableName <> ""  Then
                'check to see if it has a schema on it first
                If Not odbcSyntax.TextODBC AndAlso tableName.IndexOf(".") >= 0 Then
                    findOwner = True
                End If
                ' ODBC catalogs name the schema column TABLE_SCHEM, while OLE DB and SQL Server
                ' use TABLE_SCHEMA. That is why there are separate branches here and in the sort
                ' below.
                Select Case Connection_Provider_Type
                    Case ConnectionType.Odbc
                        ' For AS400 connections the schema always comes from iSeriesDatabase, and
                        ' any prefix on the name is dropped rather than used.
                        If odbcSyntax.AS400ODBC = True Then
                            If findOwner Then
                                dvServerTables.RowFilter = "TABLE_NAME = '" & tableName.Substring(tableName.IndexOf(".") + 1) & "' AND TABLE_SCHEM = '" & odbcSyntax.iSeriesDatabase.Trim & "'"
                            Else
                                dvServerTables.RowFilter = "TABLE_NAME = '" & tableName & "' AND TABLE_SCHEM = '" & odbcSyntax.iSeriesDatabase.Trim & "'"
                            End If
                        Else
                            If findOwner Then
                                dvServerTables.RowFilter = "TABLE_NAME = '" & tableName.Substring(tableName.IndexOf(".") + 1) & "' AND TABLE_SCHEM = '" & tableName.Substring(0, tableName.IndexOf(".")) & "'"
                            Else
                                dvServerTables.RowFilter = "TABLE_NAME = '" & tableName & "'"
                            End If
                        End If
                    Case Else
                        If findOwner Then
                            dvServerTables.RowFilter = "TABLE_NAME = '" & tableName.Substring(tableName.IndexOf(".") + 1) & "' AND TABLE_SCHEMA = '" & tableName.Substring(0, tableName.IndexOf(".")) & "'"
                        Else
                            dvServerTables.RowFilter = "TABLE_NAME = '" & tableName & "'"
                        End If
                End Select
            Else
                'no table specified, just do it regularly
                Select Case Connection_Provider_Type

                    ' OLE DB has no case in this Select, so with no table name every row that
                    ' GetTables returns is listed.
                    Case ConnectionType.Odbc
                        'should check for an AS400, and convert the tables for that connection also
                        'also check for an Excel connection (filter may be used there also)
                        If odbcSyntax.AS400ODBC Then
                            dvServerTables.RowFilter = "TABLE_SCHEM = '" & odbcSyntax.iSeriesDatabase.Trim & "' AND (TABLE_TYPE = 'TABLE' OR TABLE_TYPE = 'VIEW')"
                        ElseIf odbcSyntax.ExcelODBC Then
                            dvServerTables.RowFilter = "TABLE_TYPE = 'SYSTEM TABLE' OR TABLE_TYPE = 'TABLE'"
                        Else
                            dvServerTables.RowFilter = "TABLE_TYPE = 'TABLE' OR TABLE_TYPE = 'VIEW'"
                        End If

                    Case ConnectionType.SQLClient
                        ' SQL Server reports ordinary tables with the type 'BASE TABLE' rather
                        ' than 'TABLE'.
                        dvServerTables.RowFilter = "TABLE_TYPE = 'BASE TABLE' OR TABLE_TYPE = 'VIEW'"
                End Select
            End If

            If Connection_Provider_Type = ConnectionType.Odbc Then
                dvServerTables.Sort = "TABLE_SCHEM, TABLE_TYPE, TABLE_NAME"
            Else
                dvServerTables.Sort = "TABLE_SCHEMA, TABLE_TYPE, TABLE_NAME"
            End If
            

            Dim rootNode As New TreeNode("Server")

            For index As Integer = 0 To dvServerTables.Count - 1
                If Connection_Provider_Type = ConnectionType.Odbc Then
                    ' A DBNull schema reads as "" through ToString, so such tables get their bare
                    ' name. Qualified names use the same schema.table form that the tableName
                    ' filter splits on its first dot.
                    If dvServerTables(index)("TABLE_SCHEM").ToString.Trim <> "" Then
                        rootNode.Nodes.Add(GetTableNode(dvServerTables(index)("TABLE_SCHEM") & "." & dvServerTables(index)("TABLE_NAME")))
                    Else
                        rootNode.Nodes.Add(GetTableNode(CStr(dvServerTables(index)("TABLE_NAME"))))
                    End If
                Else
                    If dvServerTables(index)("TABLE_SCHEMA").ToString.Trim <> "" Then
                        rootNode.Nodes.Add(GetTableNode(dvServerTables(index)("TABLE_SCHEMA") & "." & dvServerTables(index)("TABLE_NAME")))
                    Else
                        rootNode.Nodes.Add(GetTableNode(CStr(dvServerTables(index)("TABLE_NAME"))))
                    End If
                End If
            Next

            'if filtering on table, we want to do the whole schema so the add column button works
            If tableName.Trim <> "" AndAlso rootNode.Nodes.Count > 0 Then
                ' Nodes(0) is used only when the filter matched a table. When it matched none,
                ' NoDataTablesFound is raised below.
                GetSchemaNodes(tableName, serverData.GetTableSchema(tableName), rootNode.Nodes(0))
            End If

            treeView.nodes.Clear()
            treeView.Nodes.Add(rootNode)
            treeView.Nodes(0).Toggle()

            'toggle the first table if necessary
            If tableName.Trim <> "" AndAlso rootNode.Nodes.Count > 0 Then
                treeView.nodes(0).Nodes(0).Toggle()
            End If

            ' NoDataTablesFound is raised only when the filter left no table rows.
            If rootNode.Nodes.Count > 0 Then
                RaiseEvent ServerThreadFinished()
            Else
                RaiseEvent NoDataTablesFound()
            End If

        Catch ex As Odbc.OdbcException
            ' Provider exceptions are logged and passed on with their own type. Any other
            ' exception becomes the generic message below.
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw ex
        Catch ex As OleDb.OleDbException
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw ex
        Catch ex As SqlException
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw ex
        Catch ex As Exception
            '// Trap the error 
            _error.LogError(ex, EventLogEntryType.Error, False)
            '// Return a fatal error message to the UI
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
            "Please try again or check the event viewer for additional information.")
        Finally
            serverData = Nothing
            odbcSyntax = Nothing

            If Not dtServerTables Is Nothing Then
                dtServerTables.Dispose()
                dtServerTables = Nothing
            End If

            If Not dtBogusStuff Is Nothing Then
                dtBogusStuff.Dispose()
                dtBogusStuff = Nothing
            End If

        End Try

    End Sub

    Private Function BuildDataTableFromSchema(ByVal schemaTable As DataTable, ByRef newTable As DataTable) As Boolean
        Dim newColumn As DataColumn = Nothing
        Try

            ' A duplicate ColumnName or a value that is not a Type makes Add or the cast throw,
            ' and the function returns False. Columns added before that stay on newTable.
            For Each row As DataRow In schemaTable.Rows
                newColumn = New DataColumn
                newColumn.ColumnName = CStr(row.Item("ColumnName"))
                newColumn.DataType = CType(row.Item("DataType"), System.Type)
                newTable.Columns.Add(newColumn)
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function GetServerColumns(ByVal table As String) As DataSet
        Dim tabledata As DataSet = Nothing

        Try
            tabledata = _serverData.GetSchema(table)

            Return tabledata

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function GetServerColumnsNode(ByVal rootNodeName As String, ByVal dataSet As DataSet) As TreeNode
        Dim parameters As ArrayList = Nothing  'Used to pass arguments to the tree nodes
        Dim isCanadaAtlas As Boolean = False

        Try

            If rootNodeName.ToUpper = "G2" Then
                isCanadaAtlas = False
            Else
                isCanadaAtlas = True
            End If

            Dim newNode As New TreeNode(rootNodeName)

            For Each table As DataTable In dataSet.Tables
                ' A table with no columns gets no node at all.
                If table.Columns.Count > 0 Then
                    ' All tags share a five-slot layout: 0 kind ("TABLE" or "COLUMN"), 1 table
                    ' name, 2 column name, 3 type name, 4 source ("MCM" or "SERVER"). Table tags
                    ' leave slots 1 to 3 empty. Code that reads tags depends on these positions.
                    parameters = New ArrayList
                    parameters.Add("TABLE")
                    parameters.Add("")
                    parameters.Add("")
                    parameters.Add("")    'data type
                    If isCanadaAtlas Then
                        parameters.Add("SERVER")
                    Else
                        parameters.Add("MCM")
                    End If

                    Dim tableNode As TreeNode = newNode.Nodes.Add(table.TableName)

                    tableNode.Tag = parameters
                    tableNode.ImageIndex = 1  'table node image index

                    For index As Integer = 0 To (table.Columns.Count - 1)

                        parameters = New ArrayList
                        parameters.Add("COLUMN")              'identifies the type of column
                        parameters.Add(tableNode.Text)        'grab the table name from the table node text
                        parameters.Add(table.Columns(index).ToString)
                        parameters.Add(table.Columns(index).DataType.Name)    'data type
                        If isCanadaAtlas Then
                            parameters.Add("SERVER")
                        Else
                            parameters.Add("MCM")
                        End If


                        ' The text has the form "name (type)", so an ID column of type Int32 shows
                        ' as "ID (Int32)".
                        Dim colNode As New TreeNode(table.Columns(index).ToString & _
                                                " (" & table.Columns(index).DataType.Name & ")")
                        colNode.Tag = parameters
                        colNode.ImageIndex = 2
                        tableNode.Nodes.Add(colNode)
                    Next

                End If
            Next

            Return newNode


        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function GetTableNode(ByVal tableName As String) As TreeNode
        Dim parameters As ArrayList = Nothing
        Dim tableNode As TreeNode

        Try

            parameters = New ArrayList
            parameters.Add("TABLE")
            parameters.Add("")
            parameters.Add("")
            parameters.Add("")    'data type
            ' Nodes from here are always tagged "SERVER" with empty table, column and type slots.
            ' The function returns Nothing if building the node fails.
            parameters.Add("SERVER")

            tableNode = New TreeNode(tableName)
            tableNode.Tag = parameters
            tableNode.ImageIndex = 1

            Return tableNode

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Function GetSchemaNodes(ByVal tableName As String, ByRef schemaTable As DataTable, ByRef tableNode As TreeNode) As Boolean
        Dim parameters As ArrayList = Nothing
        Dim columnNode As TreeNode


        ' Errors are rethrown, and True is returned once every column is added.
        ' Columns added before a failure stay on the node.
        Try

            For Each row As DataRow In schemaTable.Rows

                ' The tags use the same five-slot layout as GetServerColumnsNode, with the source
                ' always "SERVER".
                parameters = New ArrayList
                parameters.Add("COLUMN")              'identifies the type of column
                parameters.Add(tableName.Trim)        'grab the table name from the table node text
                parameters.Add(row.Item("ColumnName").ToString)
                ' DataType holds a System.Type, so Name gives the short type name, e.g. "Int32".
                parameters.Add(row.Item("DataType").Name)    'data type
                parameters.Add("SERVER")

                columnNode = New TreeNode(row.Item("ColumnName").ToString & _
                                        " (" & row.Item("DataType").Name & ")")
                columnNode.Tag = parameters
                columnNode.ImageIndex = 2
                tableNode.Nodes.Add(columnNode)

            Next

            Return True

        Catch ex As Exception
            Throw
        End Try

    End Function


    Private Sub LoadMCMTreeNode(ByRef currentNode As TreeNode, ByVal dataSet As DataSet)
        Dim reader As DataTableReader = Nothing
        Dim parameters As ArrayList = Nothing

        Try
            reader = dataSet.Tables(0).CreateDataReader()

            While reader.Read

                parameters = New ArrayList
                parameters.Add("COLUMN")              'identifies the type of column
                parameters.Add(currentNode.Text)      'grab the table name from the table node text
                parameters.Add(reader.Item("ColumnName"))
                parameters.Add(reader.Item("ColumnType"))    'data type
                parameters.Add("MCM")

                Dim newNode As New TreeNode(reader.Item("ColumnName") & " (" & reader.Item("ColumnType") & ")")
                newNode.Tag = parameters

                newNode.ImageIndex = 2
                currentNode.Nodes.Add(newNode)

            End While
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub LoadNode(ByRef currentNode As TreeNode, ByVal dataSet As DataSet, ByVal columnName As String)
        Dim reader As DataTableReader = Nothing

        Try

            reader = dataSet.Tables(0).CreateDataReader()

            While reader.Read
                ' CStr throws on a DBNull value. The error is rethrown after the reader is closed.
                Dim newNode As New TreeNode(CStr(reader.Item(columnName)))
                currentNode.Nodes.Add(newNode)
            End While
        Catch ex As Exception
            Throw
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    Private Function GetMCMColumns(ByVal tableName As String) As DataSet
        Dim tableColumns As DataSet = Nothing

        Try

            '// Load the data set with the column list
            tableColumns = _localData.GetDataSet("SELECT * FROM vwTableSchema" & _
            " WHERE TableName = '" & Replace(tableName, "'", "''") & _
            "' ORDER BY ColumnName")

            ' An empty result returns Nothing rather than an empty set, so callers must handle
            ' Nothing.
            If tableColumns.Tables.Count > 0 AndAlso tableColumns.Tables(0).Rows.Count > 0 Then
                Return tableColumns
            Else
                Return Nothing
            End If


        Catch ex As Exception
            Throw
        Finally
            If Not tableColumns Is Nothing Then
                tableColumns.Dispose()
                tableColumns = Nothing
            End If
        End Try
    End Function


#End Region

End Class
