' Runs the stored procedures and ad hoc SELECT statements behind user creation and transaction
' lookup. The search and count dispatchers send searchType 0 to the pending pair of workers and
' every other value to the shipped pair. Each pair calls a sorted-results procedure and a count
' procedure with the same user name, all-users flag and date range, so a grid's page data and its
' total count come from the same filter. The two Find methods fill a CTransaction passed ByRef
' from one row fetched through GetDataTableReader. Shared state is _connectionString, which the
' search and count workers rebuild before use, plus _message and log.
Imports System.Data.SqlClient
Imports QuariTia.Classes.Common
Imports AlvoTor.Classes.User.MasterConnectivity
Imports AlvoTor.Classes.Transaction

Partial Public Class CData

#Region "Security Stored Procedures"

    ''' <summary>
    ''' Creates a new user record with the default permission flags
    ''' </summary>
    ''' <param name="userName">A String to hold the User UserName</param>
    ''' <param name="userPass">A String to hold the User Password</param>
    ''' <returns>Returns True if successful, False otherwise</returns>
    Public Function InsertNewUser(ByVal userName As String, ByVal userPass As String) As Object
        ' This method opens _connectionString as it stands and does not call BuildConnectionString
        ' first, so the field must already hold a valid connection string when it is called.
        Dim conn As SqlConnection = New SqlConnection(_connectionString)
        Dim cmd As New SqlCommand("sp_Insert_Security", conn)
        Dim carray() As String
        Try

            ' Every parameter is declared here with its type and size, and values are assigned by
            ' name in the next block, so a name in the two blocks must match exactly, including
            ' "@DifferntialWeightFlag", or the lookup by name throws.
            cmd.CommandType = CommandType.StoredProcedure
            With cmd.Parameters
                ' SQL Server puts the procedure's RETURN code into this parameter, and 0 when the
                ' procedure returns no code. The name "RETURN_VALUE" is only the key used to read
                ' it back after execution.
                .Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                .Add("@UserName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@Password", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@HelpFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@PieceCountFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@USPSFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@UPSFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@FedExGroundFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@FedExAirFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AirborneFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@OtherCarrierFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@InquiryFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@VoidFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ReportsFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@DataManagerFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@UserSetupFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ShipInfoFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@QuickOpenCloseFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@OpenCloseFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@LetterCountFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@PrintLabelsFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@DifferntialWeightFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@RecordFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AutoLogoff", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AutoInterval", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("@PromptsProcessFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ConnectivityFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@UserItems", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AccountItems", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AllItems", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@GroupItems", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@UserGroup", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@GroupException", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@CollectorUserID", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                ' This output parameter carries the procedure's failure text, up to 300
                ' characters. It is split on "^" after execution.
                .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
            End With

            ' These are the fixed permission defaults that every user created here receives. Help,
            ' piece count, FedExAir, print labels, auto logoff and the user, account and group
            ' item scopes are off; AllItems is on, UserGroup is empty and CollectorUserID is 0.
            ' Changing a value here changes every future new user, not existing ones.
            With cmd
                .Parameters("@UserName").Value = userName
                .Parameters("@Password").Value = userPass
                .Parameters("@HelpFlag").Value = False
                .Parameters("@PieceCountFlag").Value = False
                .Parameters("@USPSFlag").Value = True
                .Parameters("@UPSFlag").Value = True
                .Parameters("@FedExGroundFlag").Value = True
                .Parameters("@FedExAirFlag").Value = False
                .Parameters("@AirborneFlag").Value = True
                .Parameters("@OtherCarrierFlag").Value = True
                .Parameters("@InquiryFlag").Value = True
                .Parameters("@VoidFlag").Value = True
                .Parameters("@ReportsFlag").Value = True
                .Parameters("@DataManagerFlag").Value = True
                .Parameters("@UserSetupFlag").Value = True
                .Parameters("@ShipInfoFlag").Value = True
                .Parameters("@QuickOpenCloseFlag").Value = True
                .Parameters("@OpenCloseFlag").Value = True
                .Parameters("@LetterCountFlag").Value = True
                .Parameters("@PrintLabelsFlag").Value = False
                .Parameters("@DifferntialWeightFlag").Value = True
                .Parameters("@RecordFlag").Value = True
                .Parameters("@AutoLogoff").Value = False
                ' The interval is stored as 5 even though AutoLogoff is False, so the value only
                ' matters if logoff is later switched on for the user.
                .Parameters("@AutoInterval").Value = 5
                .Parameters("@PromptsProcessFlag").Value = True
                .Parameters("@ConnectivityFlag").Value = True
                .Parameters("@UserItems").Value = False
                .Parameters("@AccountItems").Value = False
                .Parameters("@AllItems").Value = True
                .Parameters("@GroupItems").Value = False
                .Parameters("@UserGroup").Value = String.Empty
                .Parameters("@CollectorUserID").Value = 0
                .Parameters("@GroupException").Value = False
            End With

            ' The return and output parameters are filled when ExecuteNonQuery finishes. Closing
            ' the connection before reading them is therefore fine, because the values already sit
            ' on the parameter objects.
            conn.Open()
            cmd.ExecuteNonQuery()
            conn.Close()
            ' Only a return code greater than zero counts as failure; 0 or a negative code is
            ' treated as success. The comparison is late-bound on the Object Value.
            If cmd.Parameters("RETURN_VALUE").Value > 0 Then
                ' Only the text before the first "^" is kept. For example "Duplicate name^extra"
                ' stores and logs "Duplicate name". If @Message comes back DBNull, ToString gives
                ' an empty string and carray(0) is "".
                carray = cmd.Parameters("@Message").Value.ToString.Split("^")
                ' _message holds the failure text for callers to read after a False result. It is
                ' not cleared on success, so an earlier message can remain.
                _message = carray(0)
                log.Warn("Unable to create new User Record [" & userName & "] - " & carray(0).Trim)
                ' The Boolean result is returned boxed in the declared Object return type.
                Return False
            Else
                log.Debug("Successfully created new User Record [" & userName & "]")
                Return True
            End If

        Catch ex As Exception
            ' The exception is logged and then rethrown unchanged, so callers see the original
            ' error. The Finally block still disposes the command and connection.
            log.Error("CData.InsertNewUser", ex)
            Throw
        Finally
            ' The command is disposed before the connection. Calling Close on a connection that
            ' was already closed after execution has no effect.
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
        End Try
    End Function

#End Region

#Region "Transaction Stored Procedures"

    ''' <summary>
    ''' Retrieves the transaction search results for the specified time frame
    ''' </summary>
    ''' <returns>Returns a dataset containing the transaction search results</returns>
    Public Function SearchTransactions(ByVal searchType As Integer, _
                                       ByVal userName As String, _
                                       ByVal adminAllTrans As Boolean, _
                                       ByVal fromDate As Date, _
                                       ByVal toDate As Date, _
                                       ByVal sortExpression As String, _
                                       ByVal startRowIndex As Integer, _
                                       ByVal maximumRows As Integer) As DataSet
        ' searchType 0 selects pending results. Every other value, including negative ones, falls
        ' to shipped. The workers log and rethrow, so a failure is logged twice and arrives here
        ' as Nothing, which callers must check for.
        Try
            Select Case searchType
                Case 0 'Pending Transactions
                    Return SearchPendingTransactions(userName, adminAllTrans, fromDate, toDate, _
                                                     sortExpression, startRowIndex, maximumRows)

                Case Else 'Shipped Transactions
                    Return SearchShippedTransactions(userName, adminAllTrans, fromDate, toDate, _
                                                     sortExpression, startRowIndex, maximumRows)
            End Select
        Catch ex As Exception
            log.Error("CData.SearchTransactions", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sorting and paging happen inside the stored procedure. sortExpression, startRowIndex and
    ''' maximumRows are passed through as parameter values, with startRowIndex possibly replaced
    ''' from session state first.
    ''' </summary>
    Public Function SearchPendingTransactions(ByVal userName As String, _
                                              ByVal adminAllTrans As Boolean, _
                                              ByVal fromDate As Date, _
                                              ByVal toDate As Date, _
                                              ByVal sortExpression As String, _
                                              ByVal startRowIndex As Integer, _
                                              ByVal maximumRows As Integer) As DataSet
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Try
            ' HttpContext.Current is Nothing outside a web request. This method must run inside
            ' one, or the Session access throws and the error is logged and rethrown.
            Dim context As System.Web.HttpContext = System.Web.HttpContext.Current

            ' The paging state is kept per user in the session. When "InquirySorting" is True, the
            ' caller's startRowIndex is replaced by the stored "InquiryRowIndex", so a re-sort
            ' returns the page stored there, not the one requested. If "InquiryRowIndex" is
            ' missing, CInt gives 0 and paging starts at the first row.
            If Not context.Session("InquirySorting") Is Nothing Then
                If CBool(context.Session("InquirySorting")) Then
                    startRowIndex = CInt(context.Session("InquiryRowIndex"))
                End If
            End If

            ' The connection string is rebuilt on every call, so each search uses whatever
            ' settings BuildConnectionString reads at that moment.
            BuildConnectionString()
            conn = New SqlConnection(_connectionString)
            cmd = New SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "GetPendingTransSearchResultsSorted"
                .Parameters.AddWithValue("@UserName", userName)
                .Parameters.AddWithValue("@AllUsers", adminAllTrans)
                .Parameters.AddWithValue("@StartTransDate", fromDate)
                ' The end date is made inclusive by turning it into text and appending the last
                ' second of the day. VB prints a midnight Date without a time part, so a date-only
                ' toDate becomes that day at 23:59:59. If toDate carries a time of day, the text
                ' has two times and Convert.ToDateTime throws. The text is also formatted and
                ' parsed with the current culture.
                .Parameters.AddWithValue("@EndTransDate", Convert.ToDateTime(toDate & " 23:59:59"))
                .Parameters.AddWithValue("@SortExpression", sortExpression)
                .Parameters.AddWithValue("@StartRowIndex", startRowIndex)
                .Parameters.AddWithValue("@MaximumRows", maximumRows)
            End With
            ' The connection is opened explicitly before Fill. Fill then leaves it open, and the
            ' Finally block closes it.
            conn.Open()
            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            ' Each result set the procedure returns becomes its own table in ds, in order,
            ' starting with "Table".
            da.Fill(ds)
            log.Debug("Successfully searched '" & "Pending" & "' Transaction Records")
            Return ds
        Catch ex As Exception
            log.Error("CData.SearchPendingTransactions", ex)
            Throw
        Finally
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
            If Not da Is Nothing Then
                da.Dispose()
                da = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Mirrors SearchPendingTransactions apart from the procedure name and log text, including the
    ''' session override of startRowIndex. A change to one usually needs the same change to the
    ''' other.
    ''' </summary>
    Public Function SearchShippedTransactions(ByVal userName As String, _
                                              ByVal adminAllTrans As Boolean, _
                                              ByVal fromDate As Date, _
                                              ByVal toDate As Date, _
                                              ByVal sortExpression As String, _
                                              ByVal startRowIndex As Integer, _
                                              ByVal maximumRows As Integer) As DataSet
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing
        Try
            Dim context As System.Web.HttpContext = System.Web.HttpContext.Current

            ' The same session rule applies here: when "InquirySorting" is True, the stored
            ' "InquiryRowIndex" replaces the caller's startRowIndex.
            If Not context.Session("InquirySorting") Is Nothing Then
                If CBool(context.Session("InquirySorting")) Then
                    startRowIndex = CInt(context.Session("InquiryRowIndex"))
                End If
            End If

            BuildConnectionString()
            conn = New SqlConnection(_connectionString)
            cmd = New SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "GetShippedTransSearchResultsSorted"
                .Parameters.AddWithValue("@UserName", userName)
                .Parameters.AddWithValue("@AllUsers", adminAllTrans)
                .Parameters.AddWithValue("@StartTransDate", fromDate)
                ' Like the pending search, the end date is extended to 23:59:59 through
                ' culture-formatted text, so toDate must carry no time of day.
                .Parameters.AddWithValue("@EndTransDate", Convert.ToDateTime(toDate & " 23:59:59"))
                .Parameters.AddWithValue("@SortExpression", sortExpression)
                .Parameters.AddWithValue("@StartRowIndex", startRowIndex)
                .Parameters.AddWithValue("@MaximumRows", maximumRows)
            End With
            conn.Open()
            da = New SqlDataAdapter(cmd)
            ds = New DataSet()
            da.Fill(ds)
            log.Debug("Successfully searched '" & "Shipped" & "' Transaction Records")
            Return ds
        Catch ex As Exception
            log.Error("CData.SearchShippedTransactions", ex)
            Throw
        Finally
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
            If Not da Is Nothing Then
                da.Dispose()
                da = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' This must use the same searchType mapping as SearchTransactions, with 0 for pending and
    ''' anything else for shipped, so the count matches the rows being paged. Any error returns 0,
    ''' which callers cannot tell apart from an empty result.
    ''' </summary>
    Public Function GetTransactionsSearchResultsCount(ByVal searchType As Integer, _
                                                      ByVal userName As String, _
                                                      ByVal adminAllTrans As Boolean, _
                                                      ByVal fromDate As Date, _
                                                      ByVal toDate As Date) As Integer
        Try
            Select Case searchType
                Case 0 'Pending Transactions
                    Return GetPendingTransactionsSearchResultsCounts(userName, adminAllTrans, _
                                                                     fromDate, toDate)

                Case Else 'Shipped Transactions
                    Return GetShippedTransactionsSearchResultsCounts(userName, adminAllTrans, _
                                                                     fromDate, toDate)
            End Select
        Catch ex As Exception
            log.Error("CData.GetTransactionsSearchResultsCounts", ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The count takes no sort or paging arguments because it counts the whole filtered set. Its
    ''' four filter values match those passed to GetPendingTransSearchResultsSorted.
    ''' </summary>
    Public Function GetPendingTransactionsSearchResultsCounts(ByVal userName As String, _
                                                              ByVal adminAllTrans As Boolean, _
                                                              ByVal fromDate As Date, _
                                                              ByVal toDate As Date) As Integer
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Try
            BuildConnectionString()
            conn = New SqlConnection(_connectionString)
            cmd = New SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "GetPendingTransSearchResultsCount"
                .Parameters.AddWithValue("@UserName", userName)
                .Parameters.AddWithValue("@AllUsers", adminAllTrans)
                .Parameters.AddWithValue("@StartTransDate", fromDate)
                .Parameters.AddWithValue("@EndTransDate", Convert.ToDateTime(toDate & " 23:59:59"))
            End With
            conn.Open()
            ' This debug line is written before ExecuteScalar runs, so its presence in the log
            ' does not show that the count succeeded.
            log.Debug("Successfully retrieved Pending Transaction Search Results Count")
            ' ExecuteScalar returns the first column of the first row as Object, which is
            ' converted implicitly to Integer. With no row it returns Nothing, which converts to
            ' 0. A DBNull value fails the conversion; that error is logged and rethrown.
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            log.Error("CData.GetPendingTransactionsSearchResultsCounts", ex)
            Throw
        Finally
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the pending count apart from the procedure name and log text, and must keep the same
    ''' filter parameters as SearchShippedTransactions.
    ''' </summary>
    Public Function GetShippedTransactionsSearchResultsCounts(ByVal userName As String, _
                                                              ByVal adminAllTrans As Boolean, _
                                                              ByVal fromDate As Date, _
                                                              ByVal toDate As Date) As Integer
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Try
            BuildConnectionString()
            conn = New SqlConnection(_connectionString)
            cmd = New SqlCommand
            With cmd
                .Connection = conn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "GetShippedTransSearchResultsCount"
                .Parameters.AddWithValue("@UserName", userName)
                .Parameters.AddWithValue("@AllUsers", adminAllTrans)
                .Parameters.AddWithValue("@StartTransDate", fromDate)
                ' The end date follows the same 23:59:59 text rule as the searches, so both count
                ' methods and both search methods cover the same date range.
                .Parameters.AddWithValue("@EndTransDate", Convert.ToDateTime(toDate & " 23:59:59"))
            End With
            conn.Open()
            log.Debug("Successfully retrieved Shipped Transaction Search Results Count")
            Return cmd.ExecuteScalar()
        Catch ex As Exception
            log.Error("CData.GetShippedTransactionsSearchResultsCounts", ex)
            Throw
        Finally
            If Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Function

#Region "Transaction Class"

    ''' <summary>
    ''' Retrieves the entire RTS Transaction row from the vwRTSTransactions view.
    ''' </summary>
    Public Function FindRTSTransaction(ByRef rts As CTransaction) As Boolean
        ' rts.Main_ID must be set before the call; it is the only input, and every other filled
        ' field comes from the row. The query joins the company table to supply the ship-from
        ' fields. Any error is logged and reported as False, the same result as no matching row.
        Dim DR As DataTableReader = Nothing
        Dim blnFound As Boolean
        Dim strSQL As String = String.Empty
        Try
            Dim sql As New System.Text.StringBuilder()
            ' Each column is appended with a trailing comma except the last one, so the SELECT
            ' list stays valid. A column added at the end must move the comma onto the line before
            ' it.
            sql.Append("System_Date_Time_DT,")
            sql.Append("Manifest_Date_Time_DT,")
            sql.Append("Carrier_ID,")
            sql.Append("Carrier_Name_VC,")
            sql.Append("Class_VC,")
            sql.Append("Ship_To_Name_VC,")
            sql.Append("Ship_To_Attention_Name_VC,")
            sql.Append("Ship_To_Address_1_VC,")
            sql.Append("Ship_To_Address_2_VC,")
            sql.Append("Ship_To_Address_3_VC,")
            sql.Append("Ship_To_Address_3_VC,")
            sql.Append("Ship_To_City_VC,")
            sql.Append("Ship_To_State_VC,")
            sql.Append("Ship_To_Zip_Code_VC,")
            sql.Append("Ship_To_Country_VC,")
            sql.Append("Ounces_FL,")
            sql.Append("Total_Charges_MN,")
            sql.Append("Tracking_Number_VC,")
            sql.Append("Package_Number_VC,")
            sql.Append("Acct_Number1_VC,")
            sql.Append("Acct_Name1_VC,")
            sql.Append("Acct_Number2_VC,")
            sql.Append("Acct_Name2_VC,")
            sql.Append("Acct_Number3_VC,")
            sql.Append("Acct_Name3_VC,")
            sql.Append("Notes_VC,")
            sql.Append("Comment10_VC,")
            sql.Append("Company_Name_VC,")
            sql.Append("State_VC,")
            sql.Append("Zip_VC,")
            sql.Append("Machine_Operator_VC")
            ' Main_ID is formatted into the statement text as it stands, unquoted, so the
            ' comparison with Trans_ID relies on it being a number.
            strSQL = String.Format("SELECT {0} FROM vwRTSTransactions INNER JOIN UFD_Company_T ON vwRTSTransactions.Company_ID = UFD_Company_T.Company_ID WHERE Trans_ID = {1}", sql.ToString(), rts.Main_ID)
            DR = GetDataTableReader(strSQL)
            ' Only the first row is used. Exit Do stops after one pass, so if several rows match,
            ' the rest are ignored.
            If DR.HasRows Then
                Do While DR.Read
                    With rts
                        ' The fields from here to the ship-from block are read with no DBNull
                        ' check. A null in any of them fails or stores DBNull, depending on the
                        ' property type, and an exception there is caught and returned as False
                        ' after some fields are already set.
                        .Main_SystemDateTime = DR.Item("System_Date_Time_DT")
                        .Main_CarrierID = DR.Item("Carrier_ID")
                        .ClassName = DR.Item("Class_VC")
                        .CarrierName = DR.Item("Carrier_Name_VC")
                        .ShipTo_Name = DR.Item("Ship_To_Name_VC")
                        .ShipTo_AttentionName = DR.Item("Ship_To_Attention_Name_VC")
                        .ShipTo_Address1 = DR.Item("Ship_To_Address_1_VC")
                        .ShipTo_Address2 = DR.Item("Ship_To_Address_2_VC")
                        .ShipTo_Address3 = DR.Item("Ship_To_Address_3_VC")
                        .ShipTo_City = DR.Item("Ship_To_City_VC")
                        .ShipTo_State = DR.Item("Ship_To_State_VC")
                        .ShipTo_ZipCode = DR.Item("Ship_To_Zip_Code_VC")
                        .ShipTo_Country = DR.Item("Ship_To_Country_VC")
                        .Main_Ounces = DR.Item("Ounces_FL")
                        .Main_TotalCharge = DR.Item("Total_Charges_MN")
                        .Strings_TrackingNumber = DR.Item("Tracking_Number_VC")
                        .Strings_PackageNumber = DR.Item("Package_Number_VC")
                        ' The account, notes and comment columns are optional. When one is DBNull,
                        ' the matching property is left as it was, so rts keeps any value it held
                        ' before the call.
                        If DR("Acct_Number1_VC") IsNot System.DBNull.Value Then .Account_Number1 = DR.Item("Acct_Number1_VC")
                        If DR("Acct_Name1_VC") IsNot System.DBNull.Value Then .Account_Name1 = DR.Item("Acct_Name1_VC")
                        If DR("Acct_Number2_VC") IsNot System.DBNull.Value Then .Account_Number2 = DR.Item("Acct_Number2_VC")
                        If DR("Acct_Name2_VC") IsNot System.DBNull.Value Then .Account_Name2 = DR.Item("Acct_Name2_VC")
                        If DR("Acct_Number3_VC") IsNot System.DBNull.Value Then .Account_Number3 = DR.Item("Acct_Number3_VC")
                        If DR("Acct_Name3_VC") IsNot System.DBNull.Value Then .Account_Name3 = DR.Item("Acct_Name3_VC")
                        If DR("Notes_VC") IsNot System.DBNull.Value Then .TransactionNotes = DR.Item("Notes_VC")
                        If DR("Comment10_VC") IsNot System.DBNull.Value Then .Comment10 = DR.Item("Comment10_VC")
                        ' The operator and ship-from company columns are read without a DBNull
                        ' check, like the core transaction columns above.
                        .Strings_MachineOperator = DR.Item("Machine_Operator_VC")
                        .ShipFromCompanyName = DR.Item("Company_Name_VC")
                        .ShipFromState = DR.Item("State_VC")
                        .ShipFromZIPCode = DR.Item("Zip_VC")
                        blnFound = True
                    End With
                    Exit Do
                Loop
            Else
                blnFound = False
            End If
            Return blnFound
        Catch ex As Exception
            log.Error("CData.FindRTSTransaction", ex)
            Return False
        Finally
            DR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves the Transaction row in the vwTransactions view associated to the specified Transaction ID.
    ''' </summary>
    ''' <param name="trans">A CTransaction object to hold the Transaction data</param>
    ''' <returns>Returns True if successful, False otherwise</returns>
    Public Function FindTransaction(ByRef trans As CTransaction) As Boolean
        ' Follows the same pattern as FindRTSTransaction: one row by trans.Main_ID, first row
        ' only, and False on no row or on error. It reads vwTransactions without the company join
        ' and fills the RTS id fields instead of the carrier name and ship-from data.
        Dim DR As DataTableReader = Nothing
        Dim blnFound As Boolean
        Dim strSQL As String = String.Empty
        Try
            Dim sql As New System.Text.StringBuilder()
            sql.Append("System_Date_Time_DT,")
            sql.Append("Carrier_ID,")
            sql.Append("Class_VC,")
            sql.Append("Ship_To_Name_VC,")
            sql.Append("Ship_To_Attention_Name_VC,")
            sql.Append("Ship_To_Address_1_VC,")
            sql.Append("Ship_To_Address_2_VC,")
            sql.Append("Ship_To_Address_3_VC,")
            sql.Append("Ship_To_Address_3_VC,")
            sql.Append("Ship_To_City_VC,")
            sql.Append("Ship_To_State_VC,")
            sql.Append("Ship_To_Zip_Code_VC,")
            sql.Append("Ship_To_Country_VC,")
            sql.Append("Ounces_FL,")
            sql.Append("Total_Charges_MN,")
            sql.Append("Tracking_Number_VC,")
            sql.Append("Package_Number_VC,")
            sql.Append("RTS_ID_VC,")
            sql.Append("RTS_Create_Date_VC")
            ' As in FindRTSTransaction, Main_ID is placed unquoted into the WHERE clause, so it
            ' must be numeric for the comparison with Trans_ID.
            strSQL = String.Format("SELECT {0} FROM vwTransactions WHERE Trans_ID = {1}", sql.ToString(), trans.Main_ID)
            DR = GetDataTableReader(strSQL)
            If DR.HasRows Then
                Do While DR.Read
                    With trans
                        .Main_SystemDateTime = DR.Item("System_Date_Time_DT")
                        .Main_CarrierID = DR.Item("Carrier_ID")
                        .ClassName = DR.Item("Class_VC")
                        .ShipTo_Name = DR.Item("Ship_To_Name_VC")
                        .ShipTo_AttentionName = DR.Item("Ship_To_Attention_Name_VC")
                        .ShipTo_Address1 = DR.Item("Ship_To_Address_1_VC")
                        .ShipTo_Address2 = DR.Item("Ship_To_Address_2_VC")
                        .ShipTo_Address3 = DR.Item("Ship_To_Address_3_VC")
                        .ShipTo_City = DR.Item("Ship_To_City_VC")
                        .ShipTo_State = DR.Item("Ship_To_State_VC")
                        .ShipTo_ZipCode = DR.Item("Ship_To_Zip_Code_VC")
                        .ShipTo_Country = DR.Item("Ship_To_Country_VC")
                        .Main_Ounces = DR.Item("Ounces_FL")
                        .Main_TotalCharge = DR.Item("Total_Charges_MN")
                        .Strings_TrackingNumber = DR.Item("Tracking_Number_VC")
                        .Strings_PackageNumber = DR.Item("Package_Number_VC")
                        ' RTS_ID_VC is read without a DBNull check, unlike the create date that
                        ' follows it.
                        .Strings_RTSId = DR.Item("RTS_ID_VC")
                        ' An empty create date leaves Strings_RTSCreateDate unchanged. Any other
                        ' value is copied into it.
                        If DR.Item("RTS_Create_Date_VC") <> String.Empty Then .Strings_RTSCreateDate = DR.Item("RTS_Create_Date_VC")
                        blnFound = True
                    End With
                    Exit Do
                Loop
            Else
                blnFound = False
            End If
            Return blnFound
        Catch ex As Exception
            log.Error("CData.FindTransaction", ex)
            Return False
        Finally
            DR = Nothing
        End Try
    End Function

#End Region

#End Region

End Class
