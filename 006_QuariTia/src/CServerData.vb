Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient
Imports log4net
Imports Microsoft.SqlServer.Management.Smo

''' <summary>
''' Every public query opens its own connection through EstablishConnection and closes it in
''' Finally. The provider is chosen on each call from Connection_Provider_Type. Only the transaction
''' methods keep a connection open across calls, and ExecuteSQL and UpdateDBDataTable run on it
''' while a transaction is open.
''' </summary>
Public Class CServerData
    Inherits CInherits

#Region "VARIABLE DECLARATION"
    ''' <summary>
    ''' These two fields carry state from BeginTransaction to CommitTransaction or
    ''' RollBackTransaction. They only work with the SQLClient provider, because BeginTransaction
    ''' casts the connection to SqlConnection.
    ''' </summary>
    Private _connection As SqlConnection = Nothing
    Private _transaction As SqlTransaction = Nothing
    Private _log As ILog = log4net.LogManager.GetLogger(GetType(CServerData))
#End Region

#Region "EVENTDECLARATIONS"
    ''' <summary>
    ''' Raised only by TestEstablishConnection. It runs synchronously on the calling thread, so
    ''' handlers run between the sleeps.
    ''' </summary>
    Event ConnectStatus(ByVal message As String)
#End Region

#Region "CONSTRUCTORS"
    ''' <summary>
    ''' When localG2Connection is False, nothing is loaded, and the connection settings must be set
    ''' before any query. The path is checked trimmed but passed on untrimmed. A Nothing path throws
    ''' NullReferenceException at Trim when loading is requested.
    ''' </summary>
    Public Sub New(Optional ByVal localG2Connection As Boolean = False, Optional ByVal connFilePath As String = "")
        If localG2Connection = True Then
            If connFilePath.Trim.Length > 0 Then
                _log.Debug("Reading MCMG2.ini file [" & connFilePath.Trim & "]")
            Else
                _log.Debug("Reading local MCMG2.ini file [C:\MCMG2\MCMG2.INI]")
            End If
            MGlobal.EstablishG2Connection(Me, connFilePath)
        End If
    End Sub
#End Region

#Region "PUBLIC METHODS"
    ''' <summary>
    ''' Returns False when the test fails, because TestEstablishConnection catches its own errors.
    ''' </summary>
    Public Function TestConnection() As Boolean
        Try
            Return TestEstablishConnection()
        Catch ex As Exception
            _log.Error("CServerData.UpdateDBDataTable", ex)
        End Try
    End Function

    'PURPOSE: Executes a SQL string and returns a DataSet
    Public Function GetDataSet(ByVal query As String) As DataSet
        ' These are Object locals under Option Strict Off, so calls like Fill and Close are
        ' late-bound and work for any of the three providers. A misspelt member only fails at run
        ' time.
        Dim connection As Object = Nothing
        Dim command As Object = Nothing
        Dim dataAdapter As Object = Nothing
        Dim dataSet As DataSet = Nothing

        Try
            connection = EstablishConnection()

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    command = New System.Data.Odbc.OdbcCommand(query, connection)
                    dataAdapter = New System.Data.Odbc.OdbcDataAdapter(command)
                Case ConnectionType.OleDB
                    command = New System.Data.OleDb.OleDbCommand(query, connection)
                    dataAdapter = New System.Data.OleDb.OleDbDataAdapter(command)
                Case ConnectionType.SQLClient
                    command = New System.Data.SqlClient.SqlCommand(query, connection)
                    dataAdapter = New System.Data.SqlClient.SqlDataAdapter(command)
            End Select

            dataSet = New DataSet
            dataAdapter.Fill(dataSet)

            Return dataSet

        Catch ex As Exception
            _log.Error("CServerData.GetDataSet", ex)
            Throw
        Finally
            ' Fill has already copied the rows, so the returned DataSet stays usable after the
            ' connection is closed.
            If Not connection Is Nothing Then : connection.Close() : connection.Dispose() : connection = Nothing : End If
            If Not command Is Nothing Then : command.Dispose() : command = Nothing : End If
            If Not dataAdapter Is Nothing Then : dataAdapter.Dispose() : dataAdapter = Nothing : End If
        End Try
    End Function

    'PURPOSE: Executes a SQL string and returns a DataTable
    Public Function GetDataTable(ByVal query As String) As DataTable
        Dim connection As Object = Nothing
        Dim command As Object = Nothing
        Dim dataAdapter As Object = Nothing
        Dim dataTable As DataTable = Nothing

        Try
            connection = EstablishConnection()

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    command = New System.Data.Odbc.OdbcCommand(query, connection)
                    dataAdapter = New System.Data.Odbc.OdbcDataAdapter(command)
                Case ConnectionType.OleDB
                    command = New System.Data.OleDb.OleDbCommand(query, connection)
                    dataAdapter = New System.Data.OleDb.OleDbDataAdapter(command)
                Case ConnectionType.SQLClient
                    command = New System.Data.SqlClient.SqlCommand(query, connection)
                    dataAdapter = New System.Data.SqlClient.SqlDataAdapter(command)
            End Select

            dataTable = New DataTable
            dataAdapter.Fill(dataTable)
            Return dataTable

        Catch ex As Exception
            _log.Error("CServerData.GetDataTable", ex)
            Throw
        Finally
            If Not connection Is Nothing Then : connection.Close() : connection.Dispose() : connection = Nothing : End If
            If Not command Is Nothing Then : command.Dispose() : command = Nothing : End If
            If Not dataAdapter Is Nothing Then : dataAdapter.Dispose() : dataAdapter = Nothing : End If
        End Try
    End Function

    'PURPOSE: Executes a SQL string and returns a DataSet (ONLY DB SCHEMA INFO)
    Public Function GetSchema(ByVal tableName As String) As DataSet
        Dim command As Object = Nothing
        Dim dataAdapter As Object = Nothing
        Dim connection As Object = Nothing
        Dim dataSet As DataSet = Nothing
        Dim query As String = ""
        Dim syntax As CSyntax = Nothing
        Dim tableNameEnclosingChars As String = ""
        Dim fieldNameEnclosingChars As String = ""

        Try
            syntax = New CSyntax(Connection_DSN_Name, Connection_Provider_Type)
            syntax.GetEnclosingCharacters(tableNameEnclosingChars, fieldNameEnclosingChars)
            ' The name is prefixed with the first out value and suffixed with the second. If they
            ' were "[" and "]", Orders would give SELECT * FROM [Orders].
            query = "SELECT * FROM " & tableNameEnclosingChars & tableName & fieldNameEnclosingChars
            connection = EstablishConnection()

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    command = New System.Data.Odbc.OdbcCommand(query, connection)
                    dataAdapter = New System.Data.Odbc.OdbcDataAdapter(command)
                Case ConnectionType.OleDB
                    command = New System.Data.OleDb.OleDbCommand(query, connection)
                    dataAdapter = New System.Data.OleDb.OleDbDataAdapter(command)
                Case ConnectionType.SQLClient
                    command = New System.Data.SqlClient.SqlCommand(query, connection)
                    dataAdapter = New System.Data.SqlClient.SqlDataAdapter(command)
                ' Exit Function inside Try still runs Finally, and the caller gets Nothing.
                Case Else
                    Exit Function
            End Select

            ' The DataSet is named after the table. FillSchema with SchemaType.Source adds
            ' columns, keys and constraints but no rows, and applies no table mappings.
            dataSet = New DataSet(tableName)
            dataAdapter.FillSchema(dataSet, SchemaType.Source)

            Return dataSet

        Catch ex As Exception
            _log.Error("CServerData.GetSchema", ex)
            Throw
        Finally
            If Not connection Is Nothing Then : connection.Close() : connection.Dispose() : connection = Nothing : End If
            If Not command Is Nothing Then : command.Dispose() : command = Nothing : End If
            If Not dataAdapter Is Nothing Then : dataAdapter.Dispose() : dataAdapter = Nothing : End If
        End Try
    End Function

    'PURPOSE: Executes a SQL string and returns a DataTable (ONLY DB SCHEMA INFO)
    Public Function GetDataTableWithSchema(ByVal tableName As String) As DataTable
        Dim command As Object = Nothing
        Dim dataAdapter As Object = Nothing
        Dim connection As Object = Nothing
        Dim dataTable As DataTable = Nothing
        Dim query As String = ""
        Dim syntax As CSyntax = Nothing
        Dim tableNameEnclosingChars As String = ""
        Dim fieldNameEnclosingChars As String = ""

        Try
            syntax = New CSyntax(Connection_DSN_Name, Connection_Provider_Type)
            syntax.GetEnclosingCharacters(tableNameEnclosingChars, fieldNameEnclosingChars)
            query = "SELECT * FROM " & tableNameEnclosingChars & tableName & fieldNameEnclosingChars
            connection = EstablishConnection()

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    command = New System.Data.Odbc.OdbcCommand(query, connection)
                    dataAdapter = New System.Data.Odbc.OdbcDataAdapter(command)
                Case ConnectionType.OleDB
                    command = New System.Data.OleDb.OleDbCommand(query, connection)
                    dataAdapter = New System.Data.OleDb.OleDbDataAdapter(command)
                Case ConnectionType.SQLClient
                    command = New System.Data.SqlClient.SqlCommand(query, connection)
                    dataAdapter = New System.Data.SqlClient.SqlDataAdapter(command)
                Case Else
                    Exit Function
            End Select

            dataTable = New DataTable
            dataAdapter.FillSchema(dataTable, SchemaType.Source)

            Return dataTable

        Catch ex As Exception
            _log.Error("CServerData.GetDataTableWithSchema", ex)
            Throw
        Finally
            If Not connection Is Nothing Then : connection.Close() : connection.Dispose() : connection = Nothing : End If
            If Not command Is Nothing Then : command.Dispose() : command = Nothing : End If
            If Not dataAdapter Is Nothing Then : dataAdapter.Dispose() : dataAdapter = Nothing : End If
        End Try
    End Function

    'PURPOSE: Get table schema information in a DataTable object without retrieving 
    '         data. THIS JUST GETS INFORMATION ABOUT THE TABLE SCHEMA
    Public Function GetTableSchema(ByVal tableName As String) As DataTable
        Dim command As Object = Nothing
        Dim connection As Object = Nothing
        Dim dataReader As Object = Nothing
        Dim dataTable As DataTable = Nothing
        Dim query As String = ""
        Dim syntax As CSyntax = Nothing
        Dim tableNameEnclosingChars As String = ""
        Dim fieldNameEnclosingChars As String = ""

        Try
            syntax = New CSyntax(Connection_DSN_Name, Connection_Provider_Type)
            syntax.GetEnclosingCharacters(tableNameEnclosingChars, fieldNameEnclosingChars)
            connection = EstablishConnection()
            ' This builds the name through FormatTableName, unlike the other schema methods, which
            ' join the enclosing characters directly.
            query = "SELECT * FROM " & syntax.FormatTableName(tableName, tableNameEnclosingChars, fieldNameEnclosingChars, True)
            _log.Debug("GetTableSchema: Query to execute [ " & query & " ]")

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    command = New System.Data.Odbc.OdbcCommand(query, connection)
                Case ConnectionType.OleDB
                    command = New System.Data.OleDb.OleDbCommand(query, connection)
                Case ConnectionType.SQLClient
                    command = New System.Data.SqlClient.SqlCommand(query, connection)
                Case Else
                    Exit Function
            End Select

            'Use ExecuteReader to avoid getting the data; pass CommandBehavior.SchemaOnly 
            'to get only table schema info not primary keys, etc.
            dataReader = command.ExecuteReader(CommandBehavior.SchemaOnly)

            'Now use DataReader's GetSchemaTable method to fill DataTable object
            dataTable = dataReader.GetSchemaTable()

        Catch ex As Exception
            _log.Error("CServerData.GetTableSchema", ex)
            Throw
        Finally
            If Not connection Is Nothing Then : connection.Close() : connection.Dispose() : connection = Nothing : End If
            If Not command Is Nothing Then : command.Dispose() : command = Nothing : End If
            dataReader = Nothing
        End Try
        ' The result has one row per result column, such as ColumnName, ColumnSize and DataType,
        ' not one column per table column. It is Nothing when the provider is unknown.
        Return dataTable
    End Function

    'PURPOSE: Gets tables and views from the database
    Public Function GetTables() As DataTable
        Dim connection As Object = Nothing
        Dim schemaTable As DataTable = Nothing

        Try
            connection = EstablishConnection()
            ' With no primary key, Merge appends the view rows and adds any columns found only in
            ' the views collection. Cells that a collection lacks are DBNull.
            schemaTable = connection.GetSchema("Tables")
            schemaTable.Merge(connection.GetSchema("Views"))

            Return schemaTable

        Catch ex As Exception
            _log.Error("CServerData.GetTables", ex)
            Throw
        Finally
            If Not connection Is Nothing Then : connection.Close() : connection.Dispose() : connection = Nothing : End If
        End Try
    End Function

    'PURPOSE: Execute SQL string as an action query and
    '         returns the number of rows affected
    Public Function ExecuteSQL(ByVal query As String) As Integer
        Dim connection As Object = Nothing
        Dim command As Object = Nothing
        Dim rows As Integer = 0

        Try
            ' After BeginTransaction the statement runs on its connection and transaction, so
            ' Commit and Rollback cover it.
            If _transaction Is Nothing Then connection = EstablishConnection() Else connection = _connection

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    command = New System.Data.Odbc.OdbcCommand(query, connection)
                Case ConnectionType.OleDB
                    command = New System.Data.OleDb.OleDbCommand(query, connection)
                Case ConnectionType.SQLClient
                    command = New System.Data.SqlClient.SqlCommand(query, connection)
            End Select

            command.Connection = connection
            command.Transaction = _transaction
            command.CommandText = query
            ' For SqlClient, statements other than INSERT, UPDATE and DELETE, such as SELECT or
            ' DDL, return -1.
            rows = command.ExecuteNonQuery()
            Return rows

        Catch ex As Exception
            _log.Error("CServerData.ExecuteSQL", ex)
            Throw
        Finally
            If Not connection Is Nothing AndAlso Not connection Is _connection Then : connection.Close() : connection.Dispose() : End If
            If Not command Is Nothing Then : command.Dispose() : End If
        End Try
    End Function

    'PURPOSE: Open a connection and return it to calling client
    Public Function EstablishConnection() As Object
        ' Each call opens a new connection. The caller owns it and must close and dispose it.
        Dim connection As Object = Nothing
        Dim connectionString As String = ""

        Try
            connectionString = GetConnectionString()

            ' There is no Case Else. For an unknown provider, GetConnectionString returns Nothing,
            ' connection stays Nothing, and Open throws NullReferenceException, which is logged
            ' and rethrown.
            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    connection = New System.Data.Odbc.OdbcConnection(connectionString)
                Case ConnectionType.OleDB
                    connection = New System.Data.OleDb.OleDbConnection(connectionString)
                Case ConnectionType.SQLClient
                    connection = New System.Data.SqlClient.SqlConnection(connectionString)
            End Select

            connection.Open()
            Return connection

        Catch ex As Exception
            _log.Error("CServerData.EstablishConnection", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' On success this sleeps about 2.5 seconds in all (1000 + 1000 + 500 ms) so each status
    ''' message stays visible. It blocks the calling thread. Any failure returns False and never
    ''' throws. The connection is always closed in Finally, so a successful test keeps nothing open.
    ''' </summary>
    Private Function TestEstablishConnection() As Boolean
        Dim connection As Object = Nothing
        Dim connectionString As String = ""

        Try
            RaiseEvent ConnectStatus("Building connection please wait...")
            System.Threading.Thread.Sleep(1000)
            connectionString = GetConnectionString()

            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    connection = New System.Data.Odbc.OdbcConnection(connectionString)
                Case ConnectionType.OleDB
                    connection = New System.Data.OleDb.OleDbConnection(connectionString)
                Case ConnectionType.SQLClient
                    connection = New System.Data.SqlClient.SqlConnection(connectionString)
            End Select

            RaiseEvent ConnectStatus("Opening connection please wait...")
            System.Threading.Thread.Sleep(1000)
            connection.Open()
            RaiseEvent ConnectStatus("TESTED SUCCESSFULLY!")
            System.Threading.Thread.Sleep(500)
            Return True

        Catch ex As Exception
            _log.Error("CServerData.TestEstablishConnection", ex)
            RaiseEvent ConnectStatus("ERROR IN CONNECTION!")
        Finally
            If Not connection Is Nothing Then
                connection.close()
                connection.dispose()
            End If
        End Try
    End Function

    'GET GENERIC CONNECTION STRING FOR SPECIFIED TYPE
    Private Function GetConnectionString() As String
        Try
            Select Case Connection_Provider_Type
                Case ConnectionType.Odbc
                    Return GetDSNConnection()
                Case ConnectionType.OleDB
                    Return GetOledbConnection()
                Case ConnectionType.SQLClient
                    Return GetSQLClientConnection()
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            _log.Error("CServerData.GetConnectionString", ex)
            Throw
        End Try
    End Function

    'PURPOSE: Gets connection information from the DSN and returns system DSN connection string
    Private Function GetDSNConnection() As String
        Dim connectionString As String
        Dim dnsConnected As String = "DSN=@D;UID=@U;PWD=@P"

        Try
            Dim ODBCConnectionString As New System.Text.StringBuilder
            ODBCConnectionString.Append("DSN=")
            ODBCConnectionString.Append(Connection_DSN_Name)

            ' UID and PWD are added only when non-blank after Trim, but they are appended
            ' untrimmed. For example, DSN Sales, user sa and a blank password give
            ' "DSN=Sales;UID=sa". A Nothing user or password throws at Trim.
            If Not Connection_DSN_User.Trim() = String.Empty Then : ODBCConnectionString.Append((";UID=")) : ODBCConnectionString.Append(Connection_DSN_User) : End If
            If Not Connection_DSN_Password.Trim() = String.Empty Then : ODBCConnectionString.Append((";PWD=")) : ODBCConnectionString.Append(Connection_DSN_Password) : End If
            ' This one DSN name ignores the built string and any user or password set, and uses a
            ' file DSN with empty UID and PWD.
            If Connection_DSN_Name = "dsnDBISample" Then
                Return "FILEDSN=C:\Sample Vendor\Dlls\DALINK\dsnDBISample.dsn;UID=;PWD="
            Else
                Return ODBCConnectionString.ToString()
            End If

        Catch ex As Exception
            _log.Error("CServerData.GetDSNConnection", ex)
            Throw
        End Try
    End Function

    'PURPOSE: Returns OLE DB connection string
    Private Function GetOledbConnection() As String
        Dim connectionString As String = ""
        Try
            ' With integrated security, the SQL user and password are not used. Persist Security
            ' Info=False keeps the password out of ConnectionString once the connection is open.
            If Connection_SQL_Integrated_Security = True Then
                connectionString = "Provider=SQLOLEDB.1;" & _
                                   "Integrated Security=SSPI;" & _
                                   "Persist Security Info=False;" & _
                                   "Initial Catalog=" & Connection_SQL_Catalog & ";" & _
                                   "Data Source=" & Connection_SQL_Data_Source
            Else
                connectionString = "Provider=SQLOLEDB.1;" & _
                                   "Persist Security Info=False;" & _
                                   "User ID=" & Connection_SQL_User & ";" & _
                                   "Password=" & Connection_SQL_Password & ";" & _
                                   "Initial Catalog=" & Connection_SQL_Catalog & ";" & _
                                   "Data Source=" & Connection_SQL_Data_Source
            End If
            Return connectionString

        Catch ex As Exception
            _log.Error("CServerData.GetOledbConnection", ex)
            Throw
        End Try
    End Function

    Private Function GetSQLClientConnection() As String
        Dim connectionString As String = ""
        Try
            If Connection_SQL_Integrated_Security = True Then
                ' For example, source SRV01 and catalog Sales give "Data Source=SRV01;Initial
                ' Catalog=Sales;Integrated Security=SSPI;".
                connectionString = "Data Source=" & Connection_SQL_Data_Source & ";" & _
                                   "Initial Catalog=" & Connection_SQL_Catalog & ";" & _
                                   "Integrated Security=SSPI;"
            Else
                connectionString = "Data Source=" & Connection_SQL_Data_Source & ";" & _
                                   "Initial Catalog=" & Connection_SQL_Catalog & ";" & _
                                   "User Id=" & Connection_SQL_User & ";" & _
                                   "Password=" & Connection_SQL_Password & ";"
            End If
            Return connectionString
        Catch ex As Exception
            _log.Error("CServerData.GetSQLClientConnection", ex)
            Throw
        End Try
    End Function

    Public Sub BeginTransaction()
        Try
            If Not _connection Is Nothing Then _connection.Dispose()
            _connection = CType(EstablishConnection(), SqlConnection)
            ' Errors here are logged and rethrown, so the caller gets the exception. A failed
            ' start leaves _transaction as it was; with no earlier transaction, a later Commit or
            ' Rollback throws NullReferenceException.
            _transaction = _connection.BeginTransaction()
        Catch ex As Exception
            _log.Error("CServerData.BeginTransaction", ex)
            Throw
        End Try
    End Sub

    Public Sub CommitTransaction()
        Try
            ' Commit closes _connection and clears these fields.
            _transaction.Commit()
            _connection.Dispose() : _connection = Nothing : _transaction = Nothing
        Catch ex As Exception
            _log.Error("CServerData.CommitTransaction", ex)
            Throw
        End Try
    End Sub

    Public Sub RollBackTransaction()
        Try
            _transaction.Rollback()
            _connection.Dispose() : _connection = Nothing : _transaction = Nothing
        Catch ex As Exception
            _log.Error("CServerData.RollBackTransaction", ex)
            Throw
        End Try
    End Sub

#End Region

#Region "STANDARD UPDATE/INSERT/DELETE METHOD"
    ''' <summary>
    ''' Saves the rows of dataTable by their RowState, and Update accepts the changes on success.
    ''' TableName is put raw after FROM, so it must name the database table. A Nothing table does
    ''' nothing. It joins the transaction the caller passes with its connection, or else the one
    ''' kept by BeginTransaction.
    ''' </summary>
    Public Sub UpdateDBDataTable(ByRef dataTable As DataTable, Optional ByRef sqlConnection As SqlConnection = Nothing, Optional ByRef sqlTransaction As SqlTransaction = Nothing)
        Dim sqlDataAdapter As SqlDataAdapter = Nothing
        Dim sqlCommandBuilder As SqlCommandBuilder = Nothing
        Dim connection As SqlConnection = Nothing

        Try
            If Not dataTable Is Nothing Then
                sqlDataAdapter = New SqlDataAdapter

                ' OBTAIN SCHEMA INFO
                sqlDataAdapter.SelectCommand = New SqlCommand("SELECT * FROM " & dataTable.TableName)

                'Here is Microsoft's explaination: When a SqlDataAdapter passes over a 
                'SqlConnection, it makes sure that this connection object is open. If 
                'this connection is open, it leaves it open; however, if it isn't open 
                'already, it assumes that the object is something that it automatically 
                'opened, so that it can clean up after the operation. In later passes, 
                'the adapter of course continues to find an open connection, and therefore
                'doesn't clean it up. This is for scenarios where disconnected usage is 
                'helpful when the connection to the database is established over less-than-reliable
                'media -- suppose you are populating the adapter over a pager network. In your 
                'scenario, you don't have unreliable media, so do not use this.  In those 
                'scenarios, given that this is a firehose, forward-only connection, the 
                'connection's lifespan is as long as the reader object's lifespan. 
                'If you have a dedicated communications channel to a database, then 
                'disconnecting isn't of the utmost importance in terms of resource expense, 
                'and instead it's more advantageous to get all the information. 
                'When you have the option of closing or leaving open, I always say leave open. 
                'This gives you more control with less risk.
                If sqlConnection Is Nothing AndAlso _transaction Is Nothing Then
                    connection = CType(EstablishConnection(), SqlConnection)
                    sqlDataAdapter.SelectCommand.Connection = connection
                ElseIf sqlConnection Is Nothing Then
                    sqlDataAdapter.SelectCommand.Connection = _connection
                    sqlDataAdapter.SelectCommand.Transaction = _transaction
                Else
                    sqlDataAdapter.SelectCommand.Connection = sqlConnection
                    ' When a connection with a pending transaction is passed, the command must
                    ' carry that transaction. Otherwise SqlClient throws InvalidOperationException
                    ' when the schema query runs.
                    sqlDataAdapter.SelectCommand.Transaction = sqlTransaction
                End If

                ' The builder must be created after SelectCommand has its connection and
                ' transaction. It reads the key columns through that command when Update asks for
                ' commands, and the INSERT, UPDATE and DELETE commands it makes take their
                ' connection and transaction from it. Without a primary key or unique column in
                ' the SELECT, updates and deletes cannot be generated and Update throws.
                sqlCommandBuilder = New SqlCommandBuilder(sqlDataAdapter)

                ' UPDATE RECORDS USING EITHER CONNECTION GIVEN OR CONNECTION FROM SCHEMA QUERY
                sqlDataAdapter.Update(dataTable)
            End If

        Catch ex As Exception
            _log.Error("CServerData.UpdateDBDataTable", ex)
            Throw
        Finally
            If Not sqlDataAdapter Is Nothing Then : sqlDataAdapter.Dispose() : sqlDataAdapter = Nothing : End If
            If Not sqlCommandBuilder Is Nothing Then : sqlCommandBuilder.Dispose() : sqlCommandBuilder = Nothing : End If
            If Not connection Is Nothing Then : connection.Dispose() : connection = Nothing : End If
            'DO NOT CLOSE A CONNECTION PASSED IN AS MENTIONED ABOVE (see Commit Transaction)
        End Try
    End Sub
#End Region

End Class
