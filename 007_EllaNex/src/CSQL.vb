' Runs SQL Server queries for COM callers and uses WMI to check which SQL Server services are
' installed locally. ReadG2INI parses the connection settings from a fixed INI file into protected
' fields, or the write-only properties set them. On each call, GetDataSet and GetDataTable rebuild
' the connection string from those fields, open a fresh connection, fill the result and close
' everything. The settings must be in place before querying, because nothing is checked until the
' connection opens.
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports System.Management

<ComClass(CSQL.ClassId, CSQL.InterfaceId, CSQL.EventsId)> _
Public Class CSQL
#Region "COM GUIDs"
    Public Const ClassId As String = "3cbeac8d-7493-4e70-84d4-b04d98126f18"
    Public Const InterfaceId As String = "6a3e4d0a-baa5-4140-8c77-bcdfe0bc7296"
    Public Const EventsId As String = "3171e08f-0c7b-48e6-929c-cf9f3d186783"
#End Region

    Protected _connection As SqlConnection
    ''' <summary>
    ''' BuildConnectionString rebuilds this from the fields below before every connection, so a
    ''' changed property takes effect on the next query.
    ''' </summary>
    Protected _connectionString As String = ""
    Protected _integratedSecurity As Boolean = False
    Protected _dataSource As String = ""
    Protected _catalog As String = ""
    Protected _user As String = ""
    Protected _password As String = ""
    Public WriteOnly Property IntegratedSecurity() As Boolean
        Set(ByVal value As Boolean)
            _integratedSecurity = value
        End Set
    End Property
    Public WriteOnly Property DataSource() As String
        Set(ByVal value As String)
            ' Setters trim surrounding spaces, and assigning Nothing throws
            ' NullReferenceException.
            _dataSource = value.Trim()
        End Set
    End Property
    Public WriteOnly Property InitialCatalog() As String
        Set(ByVal value As String)
            _catalog = value.Trim()
        End Set
    End Property
    Public WriteOnly Property UserID() As String
        Set(ByVal value As String)
            _user = value.Trim()
        End Set
    End Property
    Public WriteOnly Property Password() As String
        Set(ByVal value As String)
            _password = value.Trim()
        End Set
    End Property

    Public Function IsSQLInstalled() As Boolean
        'Checks WMI services to see of MS SQL is installed.
        Dim isInstalled As Boolean = False

        ' Queries the SQL Server WMI provider for the SKUNAME and SPLEVEL rows of service type 1,
        ' and any match counts as installed. If the namespace is absent the query throws and the
        ' method returns False.
        Try
            Dim WMIsearch As ManagementObjectSearcher

            ' Get all the sql services
            WMIsearch = New ManagementObjectSearcher("root\Microsoft\SqlServer\ComputerManagement", "select * from SqlServiceAdvancedProperty where SQLServiceType = 1 and (PropertyName = 'SKUNAME' or PropertyName = 'SPLEVEL')")

            If WMIsearch.Get().Count = 0 Then
                isInstalled = False
            Else
                isInstalled = True
            End If

            WMIsearch.Dispose()

            Return isInstalled
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when a non-empty instance name matches a service named MSSQL$ plus that
    ''' name, so the default instance never matches. The ByRef instanceList is appended to, not
    ''' replaced.
    ''' </summary>
    Public Function IsInstanceInstalled(Optional ByVal instance As String = "", Optional ByRef instanceList As String = "") As Boolean
        'checks WMI services to see if sql instance is installed.

        Dim isInstalled As Boolean = False


        Dim curService As String = ""
        Dim curServicePropName As String
        Dim loopCount As Short = 0
        Dim curSKUNAME As String = ""
        Dim curSPLEVEL As String = ""
        Dim curInstanceFound As String = ""

        Try
            Dim WMIsearch As ManagementObjectSearcher
            Dim WMIprops As ManagementObject

            ' Get all the sql services
            WMIsearch = New ManagementObjectSearcher("root\Microsoft\SqlServer\ComputerManagement", "select * from SqlServiceAdvancedProperty where SQLServiceType = 1 and (PropertyName = 'SKUNAME' or PropertyName = 'SPLEVEL')")

            If WMIsearch.Get().Count = 0 Then
                Return False
            End If

            For Each WMIprops In WMIsearch.Get()
                ' Process the property

                curServicePropName = WMIprops("PropertyName").ToString()
                ' loopCount counts property rows, and at 2 the latest SKUNAME and SPLEVEL are
                ' paired with the current service name, which relies on a service's two rows
                ' arriving together.
                If curServicePropName = "SKUNAME" Then
                    loopCount += 1
                    curSKUNAME = WMIprops("PropertyStrValue").ToString()
                ElseIf curServicePropName = "SPLEVEL" Then
                    loopCount += 1
                    curSPLEVEL = WMIprops("PropertyNumValue").ToString()
                End If

                If instance <> "" Then
                    If WMIprops("ServiceName").ToString() = "MSSQL$" & instance Then isInstalled = True
                End If


                curService = WMIprops("ServiceName").ToString()

                If Not instanceList Is Nothing Then
                    If loopCount = 2 Then
                        ' For service MSSQL$SHIP with SKUNAME "Express Edition" and SPLEVEL 2, an
                        ' empty list becomes "^SHIP|Express Edition|2", and each entry starts with
                        ' ^.
                        curInstanceFound = Replace(curService, "MSSQL$", "") & "|" & curSKUNAME & "|" & curSPLEVEL
                        instanceList = instanceList.Trim() & "^" & curInstanceFound.Trim()
                        loopCount = 0
                    End If
                End If

            Next

            Return isInstalled
        Catch ex As Exception
            ' Any WMI failure, including a missing property value, yields False instead of an
            ' exception.
            Return False
        End Try

    End Function

    Private Sub BuildConnectionString()
        Try
            ' With integrated security the user and password are left out, so source SRV and
            ' catalog Ship give "Data Source=SRV;Initial Catalog=Ship;Integrated Security=SSPI;".
            If _integratedSecurity Then
                _connectionString = "Data Source=" + _dataSource + ";Initial Catalog=" + _catalog + ";Integrated Security=SSPI;"
            Else
                _connectionString = "Data Source=" + _dataSource + ";Initial Catalog=" + _catalog + ";User ID=" + _user + ";Password=" + _password + ";"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub ReadG2INI()
        Dim fileLocation As String = "C:\MCMG2\MCMG2.INI"
        Dim FS As FileStream = Nothing
        Dim SR As StreamReader = Nothing
        Dim strPlain As String = ""
        Dim strRet() As String
        Try
            ' A missing file surfaces as FileNotFoundException from OpenRead and is rethrown after
            ' the Finally cleanup.
            FS = File.OpenRead(fileLocation)
            SR = New StreamReader(FS)

            strPlain = SR.ReadToEnd()

            ' Text containing the <E> marker is first passed through CEncryption.DecryptData, and
            ' the split below then works on its result.
            If strPlain.Contains("<E>") Then
                Dim e As New CEncryption
                strPlain = e.DecryptData(strPlain)
            End If

            strRet = strPlain.Split(New Char() {";"c})
            ' The split fields are used by position: index 1 is the exact security marker. With
            ' SSPI, 3 is the catalog and 4 the data source; otherwise 2 is the user, 3 the
            ' password, 4 the catalog and 5 the data source. Fewer fields throw
            ' IndexOutOfRangeException. For ";Integrated Security=SSPI;x;Initial Catalog=Ship;Data
            ' Source=SRV" the catalog becomes "Ship" and the source "SRV".
            If strRet(1) = "Integrated Security=SSPI" Then
                _integratedSecurity = True
                ' Replacing with Nothing strips the key prefix and leaves only the value; a field
                ' without the prefix passes through unchanged.
                _dataSource = strRet(4).Replace("Data Source=", Nothing)
                _catalog = strRet(3).Replace("Initial Catalog=", Nothing)
            Else
                _integratedSecurity = False
                _dataSource = strRet(5).Replace("Data Source=", Nothing)
                _catalog = strRet(4).Replace("Initial Catalog=", Nothing)
                _user = strRet(2).Replace("User ID=", Nothing)
                _password = strRet(3).Replace("Password=", Nothing)
            End If

        Catch ex As Exception
            Throw
        Finally
            ' The reader is closed before the stream it wraps.
            If Not SR Is Nothing Then
                SR.Close()
                SR.Dispose()
            End If
            If Not FS Is Nothing Then
                FS.Close()
                FS.Dispose()
            End If
        End Try
    End Sub
    Public Function GetDataSet(ByVal query As String) As DataSet
        Dim connection As SqlConnection = Nothing
        Dim sqlCommand As SqlCommand = Nothing
        Dim sqlDataAdapter As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing

        Try
            ' The ByRef connection is assigned before Open runs, so if Open throws, Finally still
            ' disposes it.
            EstablishSQLClientConnection(connection)
            sqlCommand = New SqlCommand(query, connection)
            sqlDataAdapter = New SqlDataAdapter(sqlCommand)
            ds = New DataSet
            ' Fill creates one table per result set, and the DataSet is returned disconnected
            ' after Finally closes the connection; the query text runs exactly as passed.
            sqlDataAdapter.Fill(ds)

            Return ds
        Catch ex As Exception
            Throw
        Finally
            If Not connection Is Nothing Then
                connection.Close()
                connection.Dispose()
                connection = Nothing
            End If
            If Not sqlCommand Is Nothing Then
                sqlCommand.Dispose()
                sqlCommand = Nothing
            End If
            If Not sqlDataAdapter Is Nothing Then
                sqlDataAdapter.Dispose()
                sqlDataAdapter = Nothing
            End If
        End Try
    End Function
    Public Function GetDataTable(ByVal query As String) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim sqlCommand As SqlCommand = Nothing
        Dim sqlDataAdapter As SqlDataAdapter = Nothing
        Dim dt As DataTable = Nothing
        Try
            EstablishSQLClientConnection(connection)
            sqlCommand = New SqlCommand(query, connection)
            sqlDataAdapter = New SqlDataAdapter(sqlCommand)
            dt = New DataTable
            ' Same lifecycle as GetDataSet, except that only the first result set is loaded into
            ' the table.
            sqlDataAdapter.Fill(dt)
            Return dt
        Catch ex As Exception
            Throw
        Finally
            If Not connection Is Nothing Then
                connection.Close()
                connection.Dispose()
                connection = Nothing
            End If
            If Not sqlCommand Is Nothing Then
                sqlCommand.Dispose()
                sqlCommand = Nothing
            End If
            If Not sqlDataAdapter Is Nothing Then
                sqlDataAdapter.Dispose()
                sqlDataAdapter = Nothing
            End If
        End Try
    End Function
    Private Sub EstablishSQLClientConnection(ByRef connection As SqlConnection)
        Try
            ' The string is rebuilt from the current fields on every call, so settings changed
            ' after ReadG2INI or through the properties are picked up.
            BuildConnectionString()
            connection = New SqlClient.SqlConnection(_connectionString)
            connection.Open()
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
