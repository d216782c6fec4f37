' Wraps SQL Server access by loading connection settings from a connection file, which may be
' encrypted, into Shared fields. Each query or transaction then builds a connection string from
' those fields and opens a SqlConnection. ReadG2INI or the property setters must run first,
' because BuildConnectionString only joins whatever the Shared fields hold at call time. The
' settings are Shared but the properties are instance members, so a change made through one
' instance is seen by every instance. Query methods open and close their own connection per call,
' while the transaction methods keep one connection and transaction on the instance from
' BeginTransaction until Commit, Rollback or DisposeTransaction.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class CData
#Region "Declarations and Object Creation"
    Private _message As String = String.Empty
#Region "log4net Log File Instance"
    Private Shared _log4netFile As String = String.Empty
    ''' <summary>
    ''' One logger per instance, keyed to the CData type, used by every Catch block below before it
    ''' rethrows.
    ''' </summary>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CData))
#End Region
#End Region
#Region "Transactions"
    ''' <summary>
    ''' Set only by BeginTransaction and cleared by DisposeTransaction; the query methods below open
    ''' separate connections and never use this pair.
    ''' </summary>
    Private _sqlConnection As SqlConnection = Nothing
    Private _sqlTransaction As SqlTransaction = Nothing
#End Region
#Region "Message - READONLY"
    Public ReadOnly Property Message() As String
        Get
            Return _message
        End Get
    End Property
#End Region
#Region "Log4NetConfigFile - Instance Variable"
    Public Shared Property Log4NetConfigFile() As String
        Get
            Return _log4netFile
        End Get
        Set(ByVal value As String)
            _log4netFile = value
        End Set
    End Property
#End Region

#Region "Legacy - 6/2015"
    Private Shared _usingAcctDbInterchange As Boolean = False
#Region "G2.INI File Information; will remain in this dll from WarehouseToolsEcom"
    ' the following properties are for the G2.INI file
    Private Shared _connFilePath As String = String.Empty
    ''' <summary>
    ''' Empty until BuildConnectionString runs; it is rebuilt on every connection attempt, so it
    ''' always reflects the field values as they were at the last attempt.
    ''' </summary>
    Private Shared _connectionString As String = String.Empty
    Private Shared _integratedSecurity As Boolean = False
    Private Shared _dataSource As String = String.Empty
    Private Shared _catalog As String = String.Empty
    Private Shared _user As String = String.Empty
    Private Shared _password As String = String.Empty

#Region "Properties"

    ''' <summary>
    ''' Returns the last built string rather than building a new one, so it lags behind property
    ''' changes until a connection is opened or BuildConnectionString is called.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
    End Property

    Public Property IntegratedSecurity() As Boolean
        Get
            Return _integratedSecurity
        End Get
        Set(ByVal value As Boolean)
            _integratedSecurity = value
        End Set
    End Property

    Public Property DataSource() As String
        Get
            Return _dataSource
        End Get
        Set(ByVal value As String)
            ' Passing Nothing raises a NullReferenceException at Trim; the same holds for the
            ' other string setters.
            _dataSource = value.Trim
        End Set
    End Property

    Public Property InitialCatalog() As String
        Get
            Return _catalog
        End Get
        Set(ByVal value As String)
            _catalog = value.Trim
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return _user
        End Get
        Set(ByVal value As String)
            _user = value.Trim
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value.Trim
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Relies on settings already loaded into the Shared fields by an earlier ReadG2INI call or by
    ''' the property setters.
    ''' </summary>
    Public Sub New()
        Return
    End Sub
    Public Sub New(ByVal connectionFilePath As String)

        ' Errors are logged and not rethrown, so construction succeeds even when the file is
        ' missing or unreadable, and the Shared settings keep their previous values.
        Try
            ' read in G2.INI and fill shared properties for user ID and password to connect with SQL server
            ReadG2INI(connectionFilePath)
            _connFilePath = connectionFilePath
        Catch ex As Exception
            log.Error("CData cstruct - Error thrown while attempting to read G2INI", ex)
        End Try
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Being Shared, this refreshes the settings for every instance at once.
    ''' </summary>
    Public Shared Sub ReadG2INI(ByVal connectionFilePath As String)
        Dim connFileChars As String = ""
        Dim myStream As System.IO.FileStream = Nothing
        Dim myReader As System.IO.StreamReader = Nothing
        Dim myEncrypt As EllaNex.CEncryption
        Try
            ' open and read but don't change file
            _connFilePath = connectionFilePath

            myStream = IO.File.OpenRead(connectionFilePath)
            myReader = New IO.StreamReader(myStream)

            ' read entire file
            connFileChars = myReader.ReadToEnd

            ' Plain text is recognised by the phrase Data Source appearing anywhere, ignoring
            ' case; any other content is handed to DecryptData and parsed as its result.
            If Regex.IsMatch(connFileChars, "Data Source", RegexOptions.IgnoreCase) = False Then
                myEncrypt = New EllaNex.CEncryption()
                connFileChars = myEncrypt.DecryptData(connFileChars)
            End If

            ' For example, "Data Source=srv1;Initial Catalog=db1;User ID=u1;Password=p1;" splits
            ' into five parts; the trailing empty part matches no key and is skipped.
            Dim connParts = connFileChars.Split(";"c)

            ' Tested on the whole text with exact spacing, so "Integrated Security = SSPI" would
            ' leave this False and the user and password would be used instead.
            _integratedSecurity = Regex.IsMatch(connFileChars, "Integrated Security=SSPI", RegexOptions.IgnoreCase)
            For i = 0 To connParts.Length - 1
                ' Keys are matched ignoring case, as Regex.Replace below does. The first matching
                ' key in this ElseIf chain wins for each part. Values are not trimmed, unlike the
                ' property setters.
                If Regex.IsMatch(connParts(i), "Data Source=", RegexOptions.IgnoreCase) Then
                    ' For the part "Data Source=srv1", the match is removed and "srv1" is stored.
                    _dataSource = Regex.Replace(connParts(i), "Data Source=", String.Empty, RegexOptions.IgnoreCase)
                ElseIf Regex.IsMatch(connParts(i), "Initial Catalog=", RegexOptions.IgnoreCase) Then
                    _catalog = Regex.Replace(connParts(i), "Initial Catalog=", String.Empty, RegexOptions.IgnoreCase)
                ElseIf Regex.IsMatch(connParts(i), "User ID=", RegexOptions.IgnoreCase) Then
                    _user = Regex.Replace(connParts(i), "User ID=", String.Empty, RegexOptions.IgnoreCase)
                ElseIf Regex.IsMatch(connParts(i), "Password=", RegexOptions.IgnoreCase) Then
                    _password = Regex.Replace(connParts(i), "Password=", String.Empty, RegexOptions.IgnoreCase)
                End If
            Next

        Catch ex As Exception
            Throw
        Finally
            ' Cleanup runs on success and on failure; the exception itself is rethrown unchanged
            ' to the caller.
            If myReader IsNot Nothing Then
                myReader.Close()
                myReader.Dispose()
            End If
            If myStream IsNot Nothing Then
                myStream.Close()
                myStream.Dispose()
            End If
            myEncrypt = Nothing
        End Try


    End Sub

#End Region

#End Region

#End Region

#Region "Public Methods"
    ' empty out and fill the _connectionString variable between sub usages
    Private Sub EstablishSQLClientConnection(ByRef connection As SqlClient.SqlConnection)
        Try
            ' make sure connectionString is filled before connecting
            BuildConnectionString()
            ' The variable is assigned before Open, so if Open throws, the caller still holds the
            ' connection and its Finally block can dispose it.
            connection = New SqlClient.SqlConnection(_connectionString)
            connection.Open()
        Catch ex As Exception
            log.Error("CData.EstablishSQLClientConnection", ex)
            Throw
        End Try
    End Sub
    Public Sub BuildConnectionString()
        Try
            ' With integrated security, the user and password are left out, e.g. "Data
            ' Source=srv1;Initial Catalog=db1;Integrated Security=SSPI;".
            If _integratedSecurity = True Then
                _connectionString = "Data Source=" + _dataSource + _
                ";Initial Catalog=" + _catalog + _
                ";Integrated Security=SSPI;"
            Else
                ' Values are joined as stored, with no quoting or escaping of semicolons.
                _connectionString = "Data Source=" + _dataSource + _
                ";Initial Catalog=" + _catalog + _
                ";User ID=" + _user + _
                ";Password=" + _password + _
                ";"
            End If
        Catch ex As Exception
            log.Error("CData.BuildConnectionString", ex)
            Throw
        End Try

    End Sub

#Region "SQL Transactions"
    Public Sub BeginTransaction()
        Try
            ' The open connection is kept in the field by ByRef, so it outlives this call until
            ' DisposeTransaction closes it.
            EstablishSQLClientConnection(_sqlConnection)
            _sqlTransaction = _sqlConnection.BeginTransaction()
        Catch ex As Exception
            log.Error("CData.BeginTransaction", ex)
            Throw
        End Try
    End Sub
    Public Sub RollBackTransaction()
        Try
            ' This needs BeginTransaction to have run first. DisposeTransaction runs whether or
            ' not Rollback returns normally.
            _sqlTransaction.Rollback()
        Catch ex As Exception
            log.Error("CData.RollBackTransaction", ex)
            Throw
        Finally
            DisposeTransaction()
        End Try
    End Sub
    Public Sub CommitTransaction()
        Try
            ' DisposeTransaction runs only when Commit succeeds; if Commit throws, the connection
            ' stays open until the caller calls RollBackTransaction or DisposeTransaction.
            _sqlTransaction.Commit()
            DisposeTransaction()
        Catch ex As Exception
            log.Error("CData.CommitTransaction", ex)
            Throw
        End Try
    End Sub
    Public Sub DisposeTransaction()
        Try
            ' Each step checks for Nothing, so calling this twice or before BeginTransaction does
            ' nothing; the transaction is disposed before its connection is closed.
            If _sqlTransaction IsNot Nothing Then
                _sqlTransaction.Dispose()
                _sqlTransaction = Nothing
            End If

            If _sqlConnection IsNot Nothing Then
                _sqlConnection.Close()
                _sqlConnection.Dispose()
                _sqlConnection = Nothing
            End If
        Catch ex As Exception
            log.Error("CData.DisposeTransaction", ex)
            Throw
        End Try

    End Sub

#End Region

#Region "Get Datasets and Datatables - SqlClient"
    Public Function GetDataSet(ByVal query As String) As DataSet
        Dim command As SqlClient.SqlCommand = Nothing, dataAdapter As SqlClient.SqlDataAdapter = Nothing, dataSet As DataSet = Nothing
        Dim sqlConnection As SqlClient.SqlConnection = Nothing

        Try
            EstablishSQLClientConnection(sqlConnection)
            command = New SqlClient.SqlCommand(query, sqlConnection)
            dataAdapter = New SqlClient.SqlDataAdapter(command)
            dataSet = New DataSet()
            ' Fill copies all result sets into memory, so the DataSet returned stays readable
            ' after the Finally block has closed the connection.
            dataAdapter.Fill(dataSet)

            Return dataSet
        Catch ex As Exception
            log.Error("CData.GetDataSet", ex)
            Throw
        Finally
            ' Runs after the return value is taken, and also when EstablishSQLClientConnection
            ' fails after assigning the connection.
            If sqlConnection IsNot Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
                sqlConnection = Nothing
            End If

            If command IsNot Nothing Then
                command.Dispose()
                command = Nothing
            End If

            If dataAdapter IsNot Nothing Then
                dataAdapter.Dispose()
                dataAdapter = Nothing
            End If
        End Try
    End Function
    Public Function GetDataTable(ByVal query As String) As DataTable
        Dim command As SqlClient.SqlCommand = Nothing, dataAdapter As SqlClient.SqlDataAdapter = Nothing, dataTable As DataTable = Nothing
        Dim sqlConnection As SqlClient.SqlConnection = Nothing

        Try
            EstablishSQLClientConnection(sqlConnection)
            command = New SqlClient.SqlCommand(query, sqlConnection)
            dataAdapter = New SqlClient.SqlDataAdapter(command)
            dataTable = New DataTable()
            ' Only the first result set of the query is loaded into the table.
            dataAdapter.Fill(dataTable)
            Return dataTable
        Catch ex As Exception
            log.Error("CData.GetDataTable", ex)
            Throw
        Finally
            If sqlConnection IsNot Nothing Then
                sqlConnection.Close()
                sqlConnection.Dispose()
                sqlConnection = Nothing
            End If

            If command IsNot Nothing Then
                command.Dispose()
                command = Nothing
            End If

            If dataAdapter IsNot Nothing Then
                dataAdapter.Dispose()
                dataAdapter = Nothing
            End If
        End Try
    End Function
    Public Function GetDataTableReader(ByVal query As String) As DataTableReader
        Dim dataTable As DataTable = Nothing

        Try
            dataTable = GetDataTable(query)
            ' The reader walks the in-memory table returned by GetDataTable, whose connection is
            ' already closed, so closing the reader frees no database resources.
            Return dataTable.CreateDataReader
        Catch ex As Exception
            log.Error("CData.GetDataTableReader", ex)
            Throw
        End Try
    End Function
#End Region

#End Region
End Class
