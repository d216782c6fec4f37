' Data-access methods for address book records, address validation and a global certified-forms
' setting, each running one stored procedure or SQL statement against SQL Server through
' _connectionString. Each method opens its own SqlConnection, runs the command, reads the return
' value or output parameters, and closes and disposes its objects in a Finally block. A stored
' procedure signals failure with a RETURN_VALUE above zero, which can set the shared _message
' field and makes the method return False. Exceptions are logged through log and then either
' rethrown or turned into a fallback value, depending on the method. The two search methods
' rebuild the connection string first and can take the paging start row from the ASP.NET session,
' while the validation methods copy their results back into the CAddressValidation passed by
' reference.
Imports EllaNex.CDBHelper
Imports EllaNex.CError
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class CData

#Region "Address Book"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method deletes an Address Book Record
    ''' </summary>
    ''' <param name="shipToID">Ship To ID</param>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	7/25/2007	Created
    ''' 	11/3/2010	Changed return message
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function DeleteAddressBook(ByVal shipToID As Integer) As Boolean
        ' The connection uses _connectionString as it stands; unlike the search methods, this
        ' method does not call BuildConnectionString first.
        Dim cnn As New SqlConnection(_connectionString)
        Dim scom As New SqlCommand("sp_Delete_Address", cnn)

        Try
            With scom
                .CommandType = CommandType.StoredProcedure

                'New method of adding SqlParameter - used to avoid the Obsolete warning
                With .Parameters
                    ' This parameter receives the procedure's RETURN result, which the check after
                    ' execution treats as a failure when it is above zero.
                    .Add(New SqlParameter("RETURN_VALUE", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
                    .Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
                    ' The output message may be up to 300 characters; the failure branch splits it
                    ' on '^' and keeps only the first part.
                    .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
                End With

                'Assign parameter values
                With .Parameters
                    .Item("@ShipToID").Value = shipToID
                End With

                'Open the connection and execute the query
                cnn.Open()
                ' Output and return parameters are only filled once ExecuteNonQuery has completed,
                ' so they can be read only after this call.
                .ExecuteNonQuery()
                ' Close is repeated in Finally; calling Close on an already closed SqlConnection
                ' has no effect, so both paths end the same way.
                cnn.Close()

                'Get the return value from the stored procedure
                If .Parameters("RETURN_VALUE").Value > 0 Then
                    'This is an error
                    Dim msg() As String = .Parameters("@Message").Value.ToString.Split(CChar("^"))
                    ' Only the text before the first '^' is kept, so a message of "In use^detail"
                    ' sets _message to "In use". A DBNull message becomes an empty string through
                    ' ToString, and the split still yields one element, so msg(0) always exists.
                    _message = msg(0)
                    log.Warn("Unable to delete Address Book Record [" & shipToID.ToString & "] - " & msg(0).Trim)

                    Return False

                Else
                    ' Any return value of zero or below counts as a successful delete, so callers
                    ' see False only for a positive code.
                    log.Debug("Successfully deleted Address Book Record [" & shipToID.ToString & "]")

                    Return True

                End If 'Number of records deleted

            End With 'sCom

        Catch ex As Exception
            ' The bare Throw rethrows the original exception with its stack trace after it is
            ' logged, so callers must handle database errors themselves.
            log.Error("CData.DeleteAddressBook", ex)

            Throw

        Finally
            'Clean up
            If Not scom Is Nothing Then
                scom.Dispose()
                scom = Nothing
            End If
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            End If

        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method searches the Address Book and returns a Dataset based on what was found
    ''' </summary>
    ''' <param name="searchValue">Value to search Address Book</param>
    ''' <param name="searchBy">Search By Type</param>
    ''' <param name="matchBy">Match By Type</param>
    ''' <param name="userName">User who is searching</param>
    ''' <param name="sortExpression">Expression for which to sort by</param>
    ''' <param name="startRowIndex">Starting row index (For Paging)</param>
    ''' <param name="maximumRows">Maximum rows (For Paging)</param>
    ''' <returns>DataSet</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	08/25/2008	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function SearchAddressBook(ByVal searchValue As String, _
                        ByVal searchBy As Integer, _
                        ByVal matchBy As Integer, _
                        ByVal userName As String, _
                        ByVal sortExpression As String, _
                        ByVal startRowIndex As Integer, _
                        ByVal maximumRows As Integer) As DataSet

        'Create objects
        Dim cnn As SqlConnection = Nothing
        ' These start as Nothing so that the Finally block can tell which objects were actually
        ' created before a failure.
        Dim scom As SqlCommand = Nothing
        Dim adp As SqlDataAdapter = Nothing
        Dim ds As DataSet = Nothing

        Try
            'If searchValue is either Nothing or empty, drop out.
            If searchValue Is Nothing Then
                ' In Visual Basic, comparing Nothing with String.Empty gives True, so this returns
                ' only when searchValue is Nothing; an empty string is not Nothing and goes on to
                ' the query.
                If searchValue = String.Empty Then
                    Return Nothing
                End If
            End If

            ' The session decides which search screen is active and holds that screen's remembered
            ' paging position, so this method needs a current HttpContext with a session.
            Dim current As HttpContext = HttpContext.Current
            Dim value = current.Session("AddressSearch")

            ' Any other session value keeps the caller's startRowIndex, and so does a missing entry.
            If value = "Address" Then
                If current.Session("AddressSorting") IsNot Nothing Then
                    Dim Sort As Boolean = CType(current.Session("AddressSorting"), Boolean)
                    If Sort = True Then
                        ' While the user's sorting flag is True, the stored row index replaces
                        ' the caller's startRowIndex. A missing AddressRowIndex entry converts to 0.
                        startRowIndex = CType(current.Session("AddressRowIndex"), Integer)
                    End If
                End If
            ElseIf value = "AddressBook" Then
                ' The AddressBook screen keeps its own flag and row index keys, separate from
                ' those of the Address screen. For example, AddressSearch = "AddressBook",
                ' AddBookSorting = True and AddBookRowIndex = 20 send 20 as @StartRowIndex even
                ' when the caller passed 0.
                If current.Session("AddBookSorting") IsNot Nothing Then
                    Dim Sort As Boolean = CType(current.Session("AddBookSorting"), Boolean)
                    If Sort = True Then
                        startRowIndex = CType(current.Session("AddBookRowIndex"), Integer)
                    End If
                End If
            End If
            'Build the string that make up the database connection
            BuildConnectionString()

            'Set up the objects.
            cnn = New SqlConnection(_connectionString)
            scom = New SqlCommand
            scom.Connection = cnn
            scom.CommandType = CommandType.StoredProcedure
            ' The procedure receives the filter values plus sort and paging values. The count
            ' procedure takes the same four filter values, so both calls should get the same ones
            ' for the total to match these rows.
            scom.CommandText = "GetAddressSearchResultsSorted"
            scom.Parameters.AddWithValue("@SearchValue", searchValue)
            scom.Parameters.AddWithValue("@SearchBy", searchBy)
            scom.Parameters.AddWithValue("@MatchBy", matchBy)
            scom.Parameters.AddWithValue("@UserName", userName)
            scom.Parameters.AddWithValue("@SortExpression", sortExpression)
            ' startRowIndex may at this point be the session value chosen above rather than the
            ' argument the caller passed.
            scom.Parameters.AddWithValue("@StartRowIndex", startRowIndex)
            scom.Parameters.AddWithValue("@MaximumRows", maximumRows)

            cnn.Open()
            adp = New SqlDataAdapter(scom)
            ds = New DataSet
            ' Fill adds one DataTable for each result set the procedure returns. Because the
            ' connection is already open, Fill leaves it open and the Finally block closes it.
            adp.Fill(ds)

            'All done
            log.Debug("Successfully searched Address Book Records")
            Return ds

        Catch ex As Exception
            log.Error("CData.SearchAddressBook", ex)

            Throw

        Finally
            'Clean up
            If Not cnn Is Nothing Then
                ' Cleanup runs on success, early return and exception alike, and each object is
                ' checked for Nothing because a failure can happen before that object is created.
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            End If
            If Not scom Is Nothing Then
                scom.Dispose()
                scom = Nothing
            End If
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
            If Not adp Is Nothing Then
                adp.Dispose()
                adp = Nothing
            End If

        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method searches the Address Book and returns the count
    ''' </summary>
    ''' <param name="searchValue">Value to search Address Book</param>
    ''' <param name="searchBy">Search By Type</param>
    ''' <param name="matchBy">Match By Type</param>
    ''' <param name="userName">User who is searching</param>
    ''' <returns>Integer</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	08/25/2008	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function GetAddressSearchResultsCount(ByVal searchValue As String, _
                        ByVal searchBy As Integer, _
                        ByVal matchBy As Integer, _
                        ByVal userName As String) As Integer

        'Create objects
        Dim cnn As SqlConnection = Nothing
        Dim scom As SqlCommand = Nothing

        Try
            'If searchValue is either Nothing or empty, drop out.
            If searchValue Is Nothing Then
                If searchValue = String.Empty Then
                    ' The function returns an Integer, so Return Nothing yields 0; a Nothing
                    ' searchValue therefore reports a count of zero without querying the database.
                    Return Nothing
                End If
            End If

            'Build the string that make up the database connection
            BuildConnectionString()

            'Set up the objects.
            cnn = New SqlConnection(_connectionString)
            scom = New SqlCommand
            scom.Connection = cnn
            scom.CommandType = CommandType.StoredProcedure
            scom.CommandText = "GetAddressSearchResultsCount"
            scom.Parameters.AddWithValue("@SearchValue", searchValue)
            scom.Parameters.AddWithValue("@SearchBy", searchBy)
            scom.Parameters.AddWithValue("@MatchBy", matchBy)
            scom.Parameters.AddWithValue("@UserName", userName)
            cnn.Open()

            'All done
            log.Debug("Successfully retrieved Address Book Search Results Count")
            ' ExecuteScalar returns the first column of the first row. If no row comes back it
            ' yields Nothing, which CInt turns into 0.
            Return CInt(scom.ExecuteScalar)

        Catch ex As Exception
            log.Error("CData.GetAddressSearchResultsCount", ex)

            Throw

        Finally
            'Clean up
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            End If
            If Not scom Is Nothing Then
                scom.Dispose()
                scom = Nothing
            End If

        End Try
    End Function

#End Region

#Region "Address Validation"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method validate an address.
    ''' </summary>
    ''' <param name="address">Validation Address</param>
    ''' <param name="accumail">Accumail</param>
    ''' <param name="dpvWithRDI">DPV With RDI</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	11/2/2012	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function ProcessSQLServerAddressValidation(ByRef address As CAddressValidation, ByVal accumail As Boolean, ByVal dpvWithRDI As Boolean)

        'Create connection and command objects to run the proc
        Dim cnn As New SqlConnection(_connectionString)
        Dim scom As New SqlCommand("sp_AddressValidation", cnn)

        ' The function declares no return type, so it returns an Object holding True or False; the
        ' validated address travels back through the ByRef address argument.
        Try
            log.Debug("Processing SQL Server Address Validation")

            'Setup the sp call
            With scom
                .CommandType = CommandType.StoredProcedure

                'Add in the parameters for the sp
                With .Parameters
                    .Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                    ' For input parameters, SqlClient sends at most the declared Size, so longer
                    ' address text is limited to these VarChar lengths.
                    .Add("@InCompanyName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InAddress1", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@InAddress2", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@InAddress3", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@InCity", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InState", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InZip", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InPlus4", SqlDbType.VarChar, 4).Direction = ParameterDirection.Input
                    .Add("@Accumail", SqlDbType.Bit).Direction = ParameterDirection.Input
                    .Add("@UseDPVRDI", SqlDbType.Bit).Direction = ParameterDirection.Input
                    ' Output parameters need a Size because SqlClient uses it to hold the value
                    ' the procedure writes back; for example, @OutZipPlus4 can return at most 4
                    ' characters.
                    .Add("@OutCompanyName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutAddress1", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutAddress2", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutAddress3", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutCity", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutState", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutZip", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutZipPlus4", SqlDbType.VarChar, 4).Direction = ParameterDirection.Output
                    .Add("@OutResidential", SqlDbType.Bit).Direction = ParameterDirection.Output
                    .Add("@OutExpirationDays", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutCorrections", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutDPVCodes", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutDPVNotes", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutErrorCodes", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutErrorMessage", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@Message", SqlDbType.VarChar, 500).Direction = ParameterDirection.Output
                    .Add("@Error", SqlDbType.Bit).Direction = ParameterDirection.Output
                End With

                'Fill in the parameters
                With .Parameters
                    ' Inputs come from the In properties of address, and results later go to its
                    ' Out and AV properties, so one object carries both the request and the
                    ' response.
                    .Item("@InCompanyName").Value = address.InCompanyName
                    .Item("@InAddress1").Value = address.InAddress1
                    .Item("@InAddress2").Value = address.InAddress2
                    .Item("@InAddress3").Value = address.InAddress3
                    .Item("@InCity").Value = address.InCity
                    .Item("@InState").Value = address.InState
                    .Item("@InZip").Value = address.InZIPCode
                    .Item("@InPlus4").Value = address.InPlus4
                    ' accumail and dpvWithRDI are passed straight through as bit flags without any
                    ' check here.
                    .Item("@Accumail").Value = accumail
                    .Item("@UseDPVRDI").Value = dpvWithRDI
                End With

                'Open the connection 
                cnn.Open()

                'Run the command
                .ExecuteNonQuery()

                'Close the connection
                cnn.Close()

                'Check the return value
                If .Parameters("RETURN_VALUE").Value > 0 Then
                    ' Codes 100 and 200 set fixed messages, 300 stores the procedure's error codes
                    ' on address, and any other positive code uses the text before the first '^'
                    ' of @Message.
                    Select Case .Parameters("RETURN_VALUE").Value
                        Case 100
                            _message = "Cannot create instance of the Address Validation Object."
                        Case 200
                            _message = "Failed to initialize the Address Validation Object."
                        Case 300
                            ' For code 300, _message is not assigned, so the warning below shows
                            ' whatever _message already held, and AVResultCode is the only address
                            ' property written.
                            address.AVResultCode = .Parameters("@OutErrorCodes").Value
                        Case Else
                            Dim msg() As String = scom.Parameters("@Message").Value.ToString.Split(CChar("^"))

                            _message = msg(0)
                    End Select

                    If _message <> String.Empty Then
                        log.Warn("Unable to process SQL Server Address Validation - " & _message)
                    Else
                        log.Warn("Unable to process SQL Server Address Validation")
                    End If
                    ' On any positive code the Out properties of address are left unchanged, so
                    ' callers must check for a False result before reading them.
                    Return False
                End If

                'If we have reached here, assign the output values
                address.OutCompanyName = .Parameters("@OutCompanyName").Value
                ' Every output, including @OutErrorCodes into AVResultCode, is copied only after a
                ' return value of zero or below.
                address.OutAddress1 = .Parameters("@OutAddress1").Value
                address.OutAddress2 = .Parameters("@OutAddress2").Value
                address.OutAddress3 = .Parameters("@OutAddress3").Value
                address.OutCity = .Parameters("@OutCity").Value
                address.OutState = .Parameters("@OutState").Value
                address.OutZIPCode = .Parameters("@OutZip").Value
                address.OutPlus4 = .Parameters("@OutZipPlus4").Value
                ' @OutResidential is a bit, so OutResidentialFlag receives a Boolean value.
                address.OutResidentialFlag = .Parameters("@OutResidential").Value
                address.AVExpirationDays = .Parameters("@OutExpirationDays").Value
                address.AVCorrectionCodes = .Parameters("@OutCorrections").Value
                address.AVDPVCode = .Parameters("@OutDPVCodes").Value
                address.AVDPVCodeMessage = .Parameters("@OutDPVNotes").Value
                address.AVResultCode = .Parameters("@OutErrorCodes").Value

                log.Debug("Successfully processed SQL Server Address Validation")

                'All done
                Return True
            End With

        Catch ex As Exception
            log.Error("CData.ProcessSQLServerAddressValidation", ex)

            Throw

        Finally
            'Clean up
            If Not scom Is Nothing Then
                scom.Dispose()
                scom = Nothing
            End If
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            End If

        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method validates an address using Satori.
    ''' </summary>
    ''' <param name="address">Validation Address</param>
    ''' <param name="dpv">DPV</param>
    ''' <param name="remote">Remote</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	12/5/2014	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function ProcessSatoriSQLServerAddressValidation(ByRef address As CAddressValidation, ByVal dpv As Boolean, ByVal remote As Boolean)

        'Create connection and command objects to run the proc
        Dim cnn As New SqlConnection(_connectionString)
        Dim scom As New SqlCommand("sp_SatoriAddressValidation", cnn)

        Try
            log.Debug("Processing Satori SQL Server Address Validation")

            'Setup the sp call
            With scom
                .CommandType = CommandType.StoredProcedure

                'Add in the parameters for the sp
                With .Parameters
                    .Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                    .Add("@InCompanyName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InAddress1", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@InAddress2", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@InAddress3", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@InCity", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InState", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InZip", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                    .Add("@InPlus4", SqlDbType.VarChar, 4).Direction = ParameterDirection.Input
                    .Add("@Accumail", SqlDbType.Bit).Direction = ParameterDirection.Input
                    .Add("@UseDPVRDI", SqlDbType.Bit).Direction = ParameterDirection.Input
                    ' Besides the inputs of sp_AddressValidation, this procedure takes @Remote,
                    ' @RemoteServer and @RemotePort, which carry the address object's remote
                    ' server settings when remote is True.
                    .Add("@Remote", SqlDbType.Bit).Direction = ParameterDirection.Input
                    .Add("@RemoteServer", SqlDbType.VarChar, 100).Direction = ParameterDirection.Input
                    .Add("@RemotePort", SqlDbType.Int).Direction = ParameterDirection.Input
                    .Add("@OutCompanyName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutAddress1", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutAddress2", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutAddress3", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutCity", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutState", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutZip", SqlDbType.VarChar, 50).Direction = ParameterDirection.Output
                    .Add("@OutZipPlus4", SqlDbType.VarChar, 4).Direction = ParameterDirection.Output
                    .Add("@OutResidential", SqlDbType.Bit).Direction = ParameterDirection.Output
                    .Add("@OutExpirationDays", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutCorrections", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutDPVCodes", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutDPVNotes", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutErrorCodes", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@OutErrorMessage", SqlDbType.VarChar, 100).Direction = ParameterDirection.Output
                    .Add("@Message", SqlDbType.VarChar, 500).Direction = ParameterDirection.Output
                    .Add("@Error", SqlDbType.Bit).Direction = ParameterDirection.Output
                End With

                'Fill in the parameters
                With .Parameters
                    .Item("@InCompanyName").Value = address.InCompanyName
                    .Item("@InAddress1").Value = address.InAddress1
                    .Item("@InAddress2").Value = address.InAddress2
                    .Item("@InAddress3").Value = address.InAddress3
                    .Item("@InCity").Value = address.InCity
                    .Item("@InState").Value = address.InState
                    .Item("@InZip").Value = address.InZIPCode
                    .Item("@InPlus4").Value = address.InPlus4
                    ' @Accumail is always sent as False here; the dpv argument drives @UseDPVRDI
                    ' instead.
                    .Item("@Accumail").Value = False
                    .Item("@UseDPVRDI").Value = dpv

                    ' When remote is False, the server is sent as an empty string and the port as
                    ' 0, and RemoteServerName and RemotePortNumber on address are not read.
                    If remote = True Then
                        .Item("@Remote").Value = True
                        .Item("@RemoteServer").Value = address.RemoteServerName
                        .Item("@RemotePort").Value = address.RemotePortNumber
                    Else
                        .Item("@Remote").Value = False
                        .Item("@RemoteServer").Value = String.Empty
                        .Item("@RemotePort").Value = 0
                    End If
                End With

                'Open the connection 
                cnn.Open()

                'Run the command
                .ExecuteNonQuery()

                'Close the connection
                cnn.Close()

                'Check the return value
                If .Parameters("RETURN_VALUE").Value > 0 Then
                    ' Here @Message is taken whole, without the '^' split used by the other
                    ' procedures, and assigned straight to _message.
                    _message = .Parameters("@Message").Value

                    If _message <> String.Empty Then
                        log.Warn("Unable to process Satori SQL Server Address Validation - " & _message)
                    Else
                        log.Warn("Unable to process Satori SQL Server Address Validation")
                    End If
                    
                    Return False
                End If

                'If we have reached here, assign the output values
                address.OutCompanyName = .Parameters("@OutCompanyName").Value

                ' When the procedure fills the second address line, the two lines are swapped on
                ' the way back. For example, @OutAddress1 = "A" and @OutAddress2 = "B" give
                ' OutAddress1 = "B" and OutAddress2 = "A". If @OutAddress2 is blank or DBNull,
                ' only OutAddress1 is set and OutAddress2 keeps its earlier value.
                If .Parameters("@OutAddress2").Value.ToString.Trim <> String.Empty Then
                    address.OutAddress1 = .Parameters("@OutAddress2").Value
                    address.OutAddress2 = .Parameters("@OutAddress1").Value
                Else
                    address.OutAddress1 = .Parameters("@OutAddress1").Value
                End If

                address.OutAddress3 = .Parameters("@OutAddress3").Value
                address.OutCity = .Parameters("@OutCity").Value
                address.OutState = .Parameters("@OutState").Value
                ' OutPlus4 is not assigned by this method, unlike the sp_AddressValidation path.
                address.OutZIPCode = .Parameters("@OutZip").Value

                ' The residential flag, DPV code and DPV footnote are copied only when dpv was
                ' requested; otherwise those properties keep their previous values.
                If dpv = True Then
                    address.OutResidentialFlag = .Parameters("@OutResidential").Value
                    address.AVDPVCode = .Parameters("@OutDPVCodes").Value
                    address.AVDPVFootNote = .Parameters("@OutDPVNotes").Value
                End If
                ' Here @OutErrorCodes goes into AVCorrectionCodes, whereas the other validation
                ' method puts it into AVResultCode and reads @OutCorrections for the correction
                ' codes.
                address.AVCorrectionCodes = .Parameters("@OutErrorCodes").Value

                log.Debug("Successfully processed Satori SQL Server Address Validation")

                'All done
                Return True
            End With

        Catch ex As Exception
            log.Error("CData.ProcessSatoriSQLServerAddressValidation", ex)

            Throw

        Finally
            'Clean up
            If Not scom Is Nothing Then
                scom.Dispose()
                scom = Nothing
            End If
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            End If

        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method checks if Satori is installed as part of the global options.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	12/18/2014	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function CheckForSatoriSQLServer() As Boolean

        'Create connection and command objects to run the proc
        Dim cnn As New SqlConnection(_connectionString)
        Dim scom As New SqlCommand("sp_CheckForSatori", cnn)

        ' Every failure gives False, whether it is a positive return code or an exception, so
        ' callers cannot tell "not installed" from a database error; exceptions are logged but not
        ' rethrown.
        Try
            log.Debug("Checking if Satori SQL Server Address Validation is available")

            'Setup the sp call
            With scom
                .CommandType = CommandType.StoredProcedure

                'Add in the parameters for the sp
                With .Parameters
                    .Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                    ' The procedure reports availability through this bit output, which is read
                    ' only after a return value of zero or below.
                    .Add("@Satori", SqlDbType.Bit).Direction = ParameterDirection.Output
                End With

                'Open the connection 
                cnn.Open()

                'Run the command
                .ExecuteNonQuery()

                'Close the connection
                cnn.Close()

                'Check the return value
                If .Parameters("RETURN_VALUE").Value > 0 Then
                    Return False
                End If

                'If we have reached here, assign the output values
                Return .Parameters("@Satori").Value

            End With

        Catch ex As Exception
            log.Error("CData.CheckForSatoriSQLServer", ex)

            Return False

        Finally
            'Clean up
            If Not scom Is Nothing Then
                scom.Dispose()
                scom = Nothing
            End If
            If Not cnn Is Nothing Then
                cnn.Close()
                cnn.Dispose()
                cnn = Nothing
            End If

        End Try
    End Function

#End Region

#Region "Certified Forms Configuration"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method returns the USPS Certified Configuration Type from the G2_Global_Options_T table.
    ''' The default value is 1.
    ''' </summary>
    ''' <returns>Integer >= 0</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	4/8/2017	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function GetUSPSCertifiedFormsConfigType() As Integer

        'Create objects
        Dim dr As DataTableReader = Nothing

        Try
            ' The SELECT has no WHERE clause, and only the first row it returns is used.
            dr = GetDataTableReader("SELECT USPS_Certified_Forms_Config_Type_IN FROM G2_Global_Options_T")

            With dr
                If .HasRows Then
                    ' The loop returns on its first pass, so at most one row is read. A DBNull
                    ' value gives 0, and an empty result falls out of the function, which for an
                    ' Integer function returns the default 0.
                    While .Read
                        If Not IsDBNull(dr.Item("USPS_Certified_Forms_Config_Type_IN")) Then
                            Return CInt(dr.Item("USPS_Certified_Forms_Config_Type_IN"))
                        Else
                            Return 0
                        End If
                    End While
                End If
            End With
        Catch ex As Exception
            log.Error("CData.GetUSPSCertifiedFormsConfigType", ex)

            ' An exception returns 1, so 1 comes back only on error or when 1 is stored; a null
            ' value or a missing row gives 0.
            Return 1

        Finally
            dr = Nothing
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' This method is used to update the USPS Certified Config value field in the G2_Global_Options_T table.
    ''' </summary>
    ''' <param name="configType">Config Type</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' 	4/8/2017	Created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    Public Function UpdateUSPSCertifiedFormsConfigType(Optional ByVal configType As Integer = -1) As Boolean

        Dim cmd As SqlCommand = Nothing
        Dim cnn As SqlConnection = Nothing
        Dim sql As String = String.Empty

        Try
            'Get the current value
            If configType = -1 Then
                ' With the default of -1, the current stored value is read first; any value other
                ' than 1, including the 0 given for a null or missing row, leads to 0 being
                ' written.
                If Not GetUSPSCertifiedFormsConfigType() = 1 Then
                    configType = 0
                End If
            End If

            'Create the query string
            sql = String.Format("UPDATE G2_Global_Options_T " + _
                              "SET USPS_Certified_Forms_Config_Type_IN = {0}", _
                              configType.ToString)

            'Create and open the connection
            cnn = New SqlConnection(_connectionString)
            ' configType is an Integer formatted into the text, so the UPDATE carries no
            ' parameters. Because it has no WHERE clause, it changes every row of
            ' G2_Global_Options_T.
            cnn.Open()

            'Create the command object
            cmd = New SqlCommand(sql, cnn)

            'Run the command and see if any rows were affected
            If cmd.ExecuteNonQuery > 0 Then
                ' True requires at least one affected row; an empty options table affects 0 rows
                ' and gives False.
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            log.Error("CData.UpdateUSPSCertifiedFormsConfigType", ex)

            ' Exceptions are logged and reported as False, which is the same result an empty table
            ' gives.
            Return False

        Finally
            'Clean up
            If Not cnn Is Nothing Then
                ' The state check means Close runs only on a connection that is open; Dispose is
                ' called in every case.
                If cnn.State = ConnectionState.Open Then
                    cnn.Close()
                End If
                cnn.Dispose()
                cnn = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Function

#End Region

End Class
