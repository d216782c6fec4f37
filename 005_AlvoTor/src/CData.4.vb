' Fetches international shipping rates with one stored procedure call and copies its output
' parameters onto a carrier object. It also runs a paged, sorted account search, either through
' SQL Server stored procedures or through a QuariTia.CMDI Db Interchange whose XML result is
' sorted, filtered and paged in memory. SearchAccounts calls UsingAcctDbInterchange, which also
' stores the option in _usingAcctDbInterchange. GetAccountSearchResultsCount later reads that
' field, and on the Db Interchange path it reads the count cached by ExecuteAccountDbInterchange,
' so the search must run before the count for the same criteria. Session state can replace the
' start row while the user is re-sorting. Methods with a Try block log any error and rethrow it.
Imports AlvoTor.Common
Imports System.Text
Imports System.Security.Cryptography
Imports System.Collections.Generic
Imports System.Linq.Expressions
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports System.Data.Common
Imports System.Web
Imports AlvoTor.Enumerations
Imports MOSUSPSRates

Partial Public Class CData


#Region " Class-level Variables "

#End Region


#Region " Class Interface "

#Region " Shipping "

    ' Get Best Way rates from Internation
    Public Function GetIntlBestWayRates(ByRef carrier As CCarrier) As Boolean
        ' Success is the only path that returns, and it returns True; every failure is logged and
        ' rethrown, so the method never returns False. Outputs that come back DBNull leave the
        ' matching carrier property unchanged.
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim i As Integer = 0

        Try

            ' This method never calls Open, so ExecuteNonQuery relies on
            ' EstablishSQLClientConnection to leave conn ready for use.
            Me.EstablishSQLClientConnection(conn)
            cmd = New SqlClient.SqlCommand("GetInternationalBestWay", conn)
            cmd.CommandType = CommandType.StoredProcedure

            ' The Add order fixes parameter indexes: the 17 inputs take 0 to 16 and the 14 outputs
            ' take 17 to 30. The read loop after the call depends on that layout.
            With cmd.Parameters
                .Add("@b2010Rates", SqlDbType.Bit).Direction = ParameterDirection.Input

                .Add("canadaZip", SqlDbType.VarChar, 6).Direction = ParameterDirection.Input
                .Add("originState", SqlDbType.VarChar, 2).Direction = ParameterDirection.Input

                .Add("useUspsCommercialRates", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("sUserName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("vcOriginZip", SqlDbType.VarChar, 5).Direction = ParameterDirection.Input
                .Add("vcDestinationCountry", SqlDbType.VarChar, 5).Direction = ParameterDirection.Input
                .Add("iWeightOutside", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("dWeightOutOzs", SqlDbType.Decimal).Direction = ParameterDirection.Input
                .Add("bResidential", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("bLetter", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("UFDCoId", SqlDbType.VarChar, 2).Direction = ParameterDirection.Input
                .Add("uspsPackagingType", SqlDbType.Int, 2).Direction = ParameterDirection.Input
                .Add("upsIntlZone", SqlDbType.VarChar, 4).Direction = ParameterDirection.Input
                .Add("upsPackagingType", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("FedexPackagingType", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("DHLPackagingType", SqlDbType.Int).Direction = ParameterDirection.Input

                ' Add Outputs
                .Add("smTUPSStandardCA", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpressCA", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpress", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpedited", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpeditedCA", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpressSaver", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpressPlus", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTUPSExpressSaverCA", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTFedexSGround", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTFedexFirst", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTFedexPriority", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTFedexEconomy", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTDHLDocument", SqlDbType.Money).Direction = ParameterDirection.Output
                .Add("smTDHLPriorityExpress", SqlDbType.Money).Direction = ParameterDirection.Output

            End With

            ' Inputs are set by name, so the order of these assignments is free.
            With carrier
                cmd.Parameters("@b2010Rates").Value = .Jan2010Rates

                cmd.Parameters("canadaZip").Value = .ShipToZipCode
                cmd.Parameters("originState").Value = .ShipFromState

                ' Commercial USPS rates are always off, and all four packaging types are always 2,
                ' whatever the carrier object holds.
                cmd.Parameters("useUspsCommercialRates").Value = 0
                cmd.Parameters("sUserName").Value = .UserName
                cmd.Parameters("vcOriginZip").Value = .ShipFromZipCode
                ' Only the first two characters are sent, so both "CA" and "CAN" give "CA". A
                ' country shorter than two characters makes Substring throw, and that error is
                ' logged and rethrown.
                cmd.Parameters("vcDestinationCountry").Value = .ShipToCountry.Substring(0, 2)
                cmd.Parameters("iWeightOutside").Value = .WeightLbs
                cmd.Parameters("dWeightOutOzs").Value = .WeightOzs
                cmd.Parameters("bResidential").Value = .ResidentialFlag
                cmd.Parameters("bLetter").Value = .PackageType
                cmd.Parameters("UFDCoId").Value = .ShipperId
                cmd.Parameters("uspsPackagingType").Value = 2
                ' The carrier derives the UPS zone from the origin zip before the call.
                cmd.Parameters("upsIntlZone").Value = .GetUPSIntlSourceZone(.ShipFromZipCode)
                cmd.Parameters("upsPackagingType").Value = 2
                cmd.Parameters("FedexPackagingType").Value = 2
                cmd.Parameters("DHLPackagingType").Value = 2

            End With

            ' Output parameter values are only filled in once ExecuteNonQuery has finished.
            cmd.ExecuteNonQuery()

            With carrier

                ' Indexes 17 to 30 cover exactly the 14 outputs, and matching by ParameterName
                ' makes their order within that range irrelevant. Adding an input above would push
                ' the last output to index 31, which this loop never reaches.
                For i = 17 To 30
                    ' Skipping DBNull keeps CDec from ever receiving DBNull.
                    If cmd.Parameters(i).Value IsNot DBNull.Value Then
                        Select Case cmd.Parameters(i).ParameterName
                            Case "smTUPSStandardCA"
                                .UPSStandardToCanada = CDec(cmd.Parameters(i).Value)
                            Case "smTUPSExpressCA"
                                .UPSWorldwideExpressCanada = CDec(cmd.Parameters(i).Value)
                            Case "smTUPSExpress"
                                .UPSWorldwideExpress = CDec(cmd.Parameters(i).Value)
                            Case "smTUPSExpedited"
                                .UPSWorldwideExpedited = CDec(cmd.Parameters(i).Value)
                            Case "smTUPSExpeditedCA"
                                .UPSWorldwideExpeditedCanada = cmd.Parameters(i).Value
                            Case "smTUPSExpressSaver"
                                .UPSWorldwideExpressSaver = CDec(cmd.Parameters(i).Value)
                            Case "smTUPSExpressPlus"
                                .UPSWorldwideExpressPlus = CDec(cmd.Parameters(i).Value)
                            Case "smTUPSExpressSaverCA"
                                .UPSWorldwideExpressSaverCanada = CDec(cmd.Parameters(i).Value)
                            Case "smTFedexSGround"
                                .FedExIntlGround = CDec(cmd.Parameters(i).Value)
                            Case "smTFedexFirst"
                                .FedExIntlFirst = CDec(cmd.Parameters(i).Value)
                            Case "smTFedexPriority"
                                .FedExIntlPriority = CDec(cmd.Parameters(i).Value)
                            Case "smTFedexEconomy"
                                .FedExIntlEconomy = CDec(cmd.Parameters(i).Value)
                            Case "smTDHLDocument"
                                .DHLIntlDocument = CDec(cmd.Parameters(i).Value)
                            Case "smTDHLPriorityExpress"
                                .DHLWorldwidePriortyExpress = CDec(cmd.Parameters(i).Value)
                        End Select
                    End If
                Next
            End With

            log.Debug("Successfully retrieved Intl Best Way rates")

            Return True

        Catch ex As Exception
            log.Error("CData.GetIntlBestWayRates", ex)

            ' A bare Throw keeps the original exception and stack trace for the caller after
            ' logging.
            Throw

        Finally
            ' Finally runs on success and on rethrow, so the command and the connection are
            ' released either way.
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
        End Try
    End Function

#End Region

#Region " Accounts / Profiles "

    ''' <summary>
    ''' Returns one page of account search results. A Nothing or empty search value returns Nothing
    ''' without touching the database. When the global Db Interchange option is on,
    ''' ExecuteAccountDbInterchange handles the search. Otherwise GetAcctSearchResultsSorted sorts
    ''' and pages on the server.
    ''' </summary>
    Public Function SearchAccounts(ByVal searchValue As String, _
                                   ByVal searchBy As Integer, _
                                   ByVal matchBy As Integer, _
                                   ByVal acctLevel As Integer, _
                                   ByVal acctProfile As Boolean, _
                                   ByVal userName As String, _
                                   ByVal sortExpression As String, _
                                   ByVal startRowIndex As Integer, _
                                   ByVal maximumRows As Integer) As DataSet

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing

        Try
            If searchValue Is Nothing Then Return Nothing
            If searchValue = String.Empty Then Return Nothing

            ' Get sort and startRowIndex values from context variables, if applicable
            With HttpContext.Current
                ' The paging state is kept per user in the session, by account level. When the
                ' sorting flag is set, the stored row index replaces the startRowIndex passed in.
                If .Session("Acct" + acctLevel.ToString() + "Sorting") IsNot Nothing Then
                    ' For example, with acctLevel 2 the code reads Acct2Sorting, and when it is
                    ' True, startRowIndex becomes CInt(Session("Acct2RowIndex")); a missing row
                    ' index converts to 0. This block needs a current HttpContext with a session.
                    If CBool(.Session("Acct" + acctLevel.ToString() + "Sorting")) = True Then
                        startRowIndex = CInt(.Session("Acct" + acctLevel.ToString() + "RowIndex"))
                    End If
                End If
            End With

            ' UsingAcctDbInterchange also refreshes _usingAcctDbInterchange, which
            ' GetAccountSearchResultsCount reads later. The start row passed on here is the
            ' session-adjusted one.
            If UsingAcctDbInterchange() Then Return Me.ExecuteAccountDbInterchange(searchValue, searchBy, matchBy, acctLevel, acctProfile, userName, sortExpression, startRowIndex, maximumRows)

            ' BuildConnectionString fills _connectionString, so it must run before the connection
            ' is constructed.
            BuildConnectionString()
            conn = New SqlClient.SqlConnection(_connectionString)
            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "GetAcctSearchResultsSorted"
            cmd.Parameters.AddWithValue("@SearchValue", searchValue)
            cmd.Parameters.AddWithValue("@SearchBy", searchBy)
            cmd.Parameters.AddWithValue("@MatchBy", matchBy)
            cmd.Parameters.AddWithValue("@AcctLevel", acctLevel)
            cmd.Parameters.AddWithValue("@AcctProfile", acctProfile)
            cmd.Parameters.AddWithValue("@UserName", userName)
            cmd.Parameters.AddWithValue("@SortExpression", sortExpression)
            cmd.Parameters.AddWithValue("@StartRowIndex", startRowIndex)
            cmd.Parameters.AddWithValue("@MaximumRows", maximumRows)
            ' The connection is open before Fill, so Fill leaves it open, and the Finally block
            ' closes it.
            conn.Open()

            da = New SqlClient.SqlDataAdapter(cmd)
            ds = New DataSet
            da.Fill(ds)

            log.Debug("Successfully searched Account Records")

            Return ds

        Catch ex As Exception
            log.Error("CData.SearchAccounts", ex)

            Throw

        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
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
    ''' Returns the total number of matches for the same criteria, without sort or paging. A Nothing
    ''' or empty search value returns 0.
    ''' </summary>
    Public Function GetAccountSearchResultsCount(ByVal searchValue As String, _
                                                 ByVal searchBy As Integer, _
                                                 ByVal matchBy As Integer, _
                                                 ByVal acctLevel As Integer, _
                                                 ByVal acctProfile As Boolean, _
                                                 ByVal userName As String) As Integer

        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing

        Try
            If searchValue Is Nothing OrElse searchValue = String.Empty Then Return 0

            ' This reads the shared flag set by the last UsingAcctDbInterchange call instead of
            ' querying again. The count comes from the cache entry written by
            ' ExecuteAccountDbInterchange, so the search must run first for these criteria. A missing
            ' entry converts to 0.
            If _usingAcctDbInterchange Then
                With HttpContext.Current
                    ' The key is built from the same six inputs that ExecuteAccountDbInterchange
                    ' uses when it writes the count, so the criteria must be identical for the
                    ' lookup to hit.
                    Return CInt(.Cache(AccountCountCacheKey(acctLevel, searchValue, searchBy, matchBy, acctProfile, userName)))
                End With
            End If

            BuildConnectionString()
            conn = New SqlClient.SqlConnection(_connectionString)
            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "GetAcctSearchResultsCount"
            cmd.Parameters.AddWithValue("@SearchValue", searchValue)
            cmd.Parameters.AddWithValue("@SearchBy", searchBy)
            cmd.Parameters.AddWithValue("@MatchBy", matchBy)
            cmd.Parameters.AddWithValue("@AcctLevel", acctLevel)
            cmd.Parameters.AddWithValue("@AcctProfile", acctProfile)
            cmd.Parameters.AddWithValue("@UserName", userName)
            conn.Open()

            log.Debug("Successfully retrieved Account Search Results Count")

            ' If the procedure returns no rows, ExecuteScalar yields Nothing, and CInt turns that
            ' into 0. The debug line above is written before the query runs.
            Return CInt(cmd.ExecuteScalar())

        Catch ex As Exception
            log.Error("CData.GetAccountSearchResultsCount", ex)

            Throw

        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs the search as CMDI event 4 and loads the XML result into a DataSet. It renames the
    ''' columns, sorts the rows, optionally keeps only the user's profile accounts, caches the
    ''' filtered count, and returns just the requested page. It returns Nothing when the event is
    ''' inactive, the search column is unmapped, the profile has no matches, CMDI does not finish,
    ''' or the XML is empty.
    ''' </summary>
    Private Function ExecuteAccountDbInterchange(ByVal searchValue As String, _
                                                 ByVal searchBy As Integer, _
                                                 ByVal matchBy As Integer, _
                                                 ByVal acctLevel As Integer, _
                                                 ByVal acctProfile As Boolean, _
                                                 ByVal userName As String, _
                                                 ByVal sortExpression As String, _
                                                 ByVal startRowIndex As Integer, _
                                                 ByVal maximumRows As Integer) As DataSet

        Dim cmdi As QuariTia.CMDI = Nothing
        Dim xml As String = String.Empty
        Dim ds As DataSet = Nothing
        Dim dt As DataTable = Nothing

        Try
            Dim searchByStr As String
            ' searchBy 0 means Number and any other value means Name, which is the same split
            ' GetAccountsInProfile uses.
            If searchBy = 0 Then
                searchByStr = "Number"
            Else
                searchByStr = "Name"
            End If

            cmdi = New QuariTia.CMDI(_log4netFile, _connFilePath)
            cmdi.FromWebView = True

            If Not cmdi.IsEventActive(4) Then
                log.Debug("Account Event Profile not active")
                Return Nothing
            End If

            If Not cmdi.IsSearchByColumnMapped(4, searchByStr) Then
                log.Debug("Account 'Search By' column [" + searchByStr + "] not mapped")
                Return Nothing
            End If

            ' Get Account profile records to set user search parameters
            If acctProfile Then
                ' dt is only filled when acctProfile is True, and it is only read later under that
                ' same condition.
                dt = GetAccountsInProfile(userName, searchValue, searchBy, matchBy)

                If dt.Rows.Count = 0 Then
                    log.Debug("Account Profile enabled for User [" + userName + "] - No accounts found in Account Profile records, based on user entered search criteria.")
                    Return Nothing
                End If
            End If

            cmdi.AccountPromptLevel = acctLevel.ToString

            ' xml is read only after this call returns True. Blank XML or a lone self-closing
            ' EnhancedDBI element counts as no results.
            If Not cmdi.ExecuteEnhancedDBI(4, searchValue, xml, searchByStr, matchBy) Then
                log.Debug("Account Db Interchange did not finish executing")
                Return Nothing
            End If

            If xml.Trim() = String.Empty Or xml.Trim() = "<EnhancedDBI />" Then
                log.Error("No Accounts found in Db Interchange search")
                Return Nothing
            Else
                log.Error("Accounts found in Db Interchange search")
            End If

            ds = New DataSet
            Dim stringReader As New System.IO.StringReader(xml)
            ds.ReadXml(stringReader)

            ' Rename Db Interchange columns to match Arguments Db result columns
            Dim col As DataColumn
            ' Renaming to Number and Name gives the columns the names that the default sort and
            ' the profile filter below use. Other columns keep their XML names.
            For Each col In ds.Tables(0).Columns
                Select Case col.ColumnName.Trim()
                    Case "AccountNumber"
                        col.ColumnName = "Number"
                    Case "AccountName"
                        col.ColumnName = "Name"
                End Select
            Next

            Dim dv As DataView = ds.Tables(0).DefaultView
            ' An empty sort expression falls back to Number ascending. The Trim call means
            ' sortExpression must not be Nothing.
            If sortExpression.Trim() <> String.Empty Then
                dv.Sort = sortExpression
            Else
                dv.Sort = "Number asc"
            End If

            Dim i As Integer

            If acctProfile Then
                ' The loop goes backwards because removing a row from the table also drops it from
                ' the sorted view and shifts the later positions. For example, with 5 rows,
                ' removing index 3 leaves indexes 0 to 2 still valid for the next steps.
                For i = dv.Count - 1 To 0 Step -1
                    If Not AccountInProfile(CStr(dv(i).Row("Number")), dt) Then
                        dv.Table.Rows.Remove(dv(i).Row)
                    End If
                Next
            End If

            With HttpContext.Current
                log.Debug("Search Results Count: " + dv.Count.ToString)
                ' The cached count is taken after profile filtering and before paging, so
                ' GetAccountSearchResultsCount reports the full filtered total.
                .Cache.Insert(AccountCountCacheKey(acctLevel, searchValue, searchBy, matchBy, acctProfile, userName), dv.Count)
            End With

            ' Clone copies only the schema, so the page table starts empty with the same columns.
            Dim tbl As DataTable = dv.Table.Clone()

            ' For example, with startRowIndex 20, maximumRows 10 and 25 rows in the view, rows 20
            ' to 24 are imported and the loop exits at 25. Rows are copied in sorted view order.
            For i = startRowIndex To startRowIndex + (maximumRows - 1)
                If i <= dv.Count - 1 Then
                    tbl.ImportRow(dv(i).Row)
                Else
                    Exit For
                End If
            Next

            ' The returned DataSet holds only the page table, not the full XML result.
            ds = New DataSet
            ds.Tables.Add(tbl)

            Return ds

        Catch ex As Exception
            log.Error("CData.ExecuteAccountDbInterchange", ex)
            Throw
        Finally
            cmdi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the user's profile accounts matching the search. searchBy picks the number or name
    ''' column, and matchBy 0, 1 or 2 means contains, starts with or exact. For example, a search
    ''' for "AB_1" with matchBy 1 is sent as "AB[_]1%".
    ''' </summary>
    Private Function GetAccountsInProfile(ByVal user As String, ByVal searchValue As String, ByVal searchBy As Integer, ByVal matchBy As Integer) As DataTable
        Dim sb As StringBuilder = Nothing
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        ' A Nothing search value is treated as an empty string.
        Dim matchValue As String = If(searchValue, String.Empty)

        Try
            sb = New StringBuilder

            sb.Append("SELECT Acct_Number_VC, Acct_Name_VC FROM vwProfileDBIAccountByUser WHERE ")

            If searchBy = 0 Then
                sb.Append("Acct_Number_VC ")
            Else
                sb.Append("Acct_Name_VC ")
            End If

            Select Case matchBy
                Case 0
                    ' Contains
                    sb.Append("LIKE @SearchValue AND User_Name_VC = @UserName")
                    ' For example, "50%" becomes "%50[%]%", so the percent sign is matched
                    ' literally.
                    matchValue = "%" + EscapeLikeValue(matchValue) + "%"
                Case 1
                    ' Starts With
                    sb.Append("LIKE @SearchValue AND User_Name_VC = @UserName")
                    matchValue = EscapeLikeValue(matchValue) + "%"
                Case 2
                    ' Exact
                    sb.Append("= @SearchValue AND User_Name_VC = @UserName")
            End Select

            BuildConnectionString()
            conn = New SqlClient.SqlConnection(_connectionString)
            cmd = New SqlClient.SqlCommand(sb.ToString(), conn)
            cmd.CommandType = CommandType.Text
            ' The SQL text changes only through the fixed column and operator strings; the
            ' user-supplied values always travel as parameters.
            cmd.Parameters.AddWithValue("@SearchValue", matchValue)
            cmd.Parameters.AddWithValue("@UserName", If(user, String.Empty))

            da = New SqlClient.SqlDataAdapter(cmd)
            Dim result As New DataTable
            ' The connection is closed when Fill starts, so Fill opens it and closes it again.
            da.Fill(result)

            Return result

        Catch ex As Exception
            log.Error("CData.GetAccountsInProfile", ex)
            Throw
        Finally
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If da IsNot Nothing Then
                da.Dispose()
                da = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Brackets turn each LIKE wildcard into a literal, so "a_b%" becomes "a[_]b[%]". The "[" is
    ''' replaced first so that the brackets added for % and _ are not escaped again.
    ''' </summary>
    Private Shared Function EscapeLikeValue(ByVal value As String) As String
        Return value.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
    End Function

    ''' <summary>
    ''' For example, level 1, searchBy 1, matchBy 0, profile True, user "jo" and search "Smith" give
    ''' "Acct1Count|1|0|True|2|jo|Smith". The user-length field keeps keys distinct when values
    ''' contain "|": user "a|b" with search "c" gives "3|a|b|c", while user "a" with search "b|c"
    ''' gives "1|a|b|c".
    ''' </summary>
    Private Shared Function AccountCountCacheKey(ByVal acctLevel As Integer, ByVal searchValue As String, ByVal searchBy As Integer, ByVal matchBy As Integer, ByVal acctProfile As Boolean, ByVal userName As String) As String
        Dim user As String = If(userName, String.Empty)
        Return "Acct" & acctLevel.ToString() & "Count|" & searchBy.ToString() & "|" & matchBy.ToString() & "|" & acctProfile.ToString() & "|" & user.Length.ToString() & "|" & user & "|" & If(searchValue, String.Empty)
    End Function

    ''' <summary>
    ''' Quotes are doubled so the account number stays inside the filter literal; "O'Neil" becomes
    ''' 'O''Neil'. Any matching row gives True.
    ''' </summary>
    Private Function AccountInProfile(ByVal acctNum As String, ByRef dataTable As DataTable) As Boolean
        Try
            Dim foundRows() As DataRow
            foundRows = dataTable.Select("Acct_Number_VC = '" + Replace(acctNum, "'", "''") + "'")

            If foundRows.Count > 0 Then Return True
            Return False

        Catch ex As Exception
            log.Error("CData.AccountInProfile", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the first row is read, because the loop returns on it. When the table has no rows the
    ''' method returns False but leaves _usingAcctDbInterchange at its previous value, which
    ''' GetAccountSearchResultsCount will still read.
    ''' </summary>
    Private Function UsingAcctDbInterchange() As Boolean
        Dim dtr As DataTableReader = Nothing

        Try
            dtr = GetDataTableReader("SELECT Account_Db_Interchange_BT FROM G2_Global_Options_T")

            If dtr.HasRows Then
                While dtr.Read
                    _usingAcctDbInterchange = CBool(dtr("Account_Db_Interchange_BT"))
                    Return _usingAcctDbInterchange
                End While
            End If

            Return False

        Catch ex As Exception
            log.Error("CData.UsingAcctDbInterchange", ex)
            Throw
        Finally
            dtr = Nothing
        End Try
    End Function

#End Region

#End Region

End Class
