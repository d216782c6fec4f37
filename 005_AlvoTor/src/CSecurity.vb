Imports EllaNex

Public Class CSecurity
    ''' <summary>
    ''' Shared by every query method, so the instance must be built with the connection-file
    ''' constructor before any of them is called; the parameterless constructor leaves this Nothing.
    ''' </summary>
    Private _localData As CData = Nothing
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CSecurity))
    ''' <summary>
    ''' Filled only by IsThereUFDData, which copies the first row of the company table into this
    ''' structure; until then every member keeps its default, and CheckForWebView reads UFD right
    ''' after calling it.
    ''' </summary>
    Private _ufd As UFDStruct
    Public ReadOnly Property UFD() As UFDStruct
        Get
            Return _ufd
        End Get
    End Property
    ''' <summary>
    ''' Set by CheckForWebView from the decrypted option string: 0, 50, 100 or 250, or -1 which
    ''' CheckNumberOfTransPerDay treats as no daily limit.
    ''' </summary>
    Private _transPerDay As Integer = 0
    Public ReadOnly Property TransactionsPerDay() As Integer
        Get
            Return _transPerDay
        End Get
    End Property
    ''' <summary>
    ''' Set by CheckForWebView to 0 through 3; any unrecognised code in the option string leaves it
    ''' at 0.
    ''' </summary>
    Private _addressValidation As Integer = 0
    Public ReadOnly Property AddressValidation() As Integer
        Get
            Return _addressValidation
        End Get
    End Property
    ''' <summary>
    ''' Written by GetSystemConfiguredAVTool from the AV_Options_IN column of the first AVOptions_T
    ''' row, or reset to 0 when that table has no rows.
    ''' </summary>
    Private _sysConfigAVTool As Integer = 0
    Public ReadOnly Property SystemConfiguredAddressValidationTool() As Integer
        Get
            Return _sysConfigAVTool
        End Get
    End Property
    ''' <summary>
    ''' Written with the tool value from AV_Database_Options_IN, but left unchanged when AVOptions_T
    ''' has no rows.
    ''' </summary>
    Private _sysConfigAVType As Integer = 0
    Public ReadOnly Property SystemConfiguredAddressValidationType() As Integer
        Get
            Return _sysConfigAVType
        End Get
    End Property
    ''' <summary>
    ''' Set by CheckForWebView from the fifth caret-separated field, where "K" means True.
    ''' </summary>
    Private _certifiedForms As Boolean = False
    Public ReadOnly Property USPSCertifiedForms() As Boolean
        Get
            Return _certifiedForms
        End Get
    End Property
    ''' <summary>
    ''' Set by CheckForWebView from the sixth caret-separated field, where "L" means True; the
    ''' letters are the opposite of the certified-forms field.
    ''' </summary>
    Private _intlShipping As Boolean = False
    Public ReadOnly Property InternationalShipping() As Boolean
        Get
            Return _intlShipping
        End Get
    End Property
    ''' <summary>
    ''' Set by CheckForExtraShippers, which falls back to 0 when the option row is missing, the
    ''' count does not parse or any error occurs.
    ''' </summary>
    Private _extraShippers As Integer = 0
    Public ReadOnly Property ExtraShippers() As Integer
        Get
            Return _extraShippers
        End Get
    End Property
    ''' <summary>
    ''' Loaded by IsThereUFDData from the second result table (Electronic_RR_With_Certified_BT).
    ''' </summary>
    Private _g2Err As Boolean = False
    Public ReadOnly Property G2UspsElectronicReturnReceipt() As Boolean
        Get
            Return _g2Err
        End Get
    End Property
    ''' <summary>
    ''' Loaded by IsThereUFDData from the third result table (Use_Certified_Form_NRR_BT).
    ''' </summary>
    Private _g2CertFormsNRR As Boolean = False
    Public ReadOnly Property G2CertifiedFormsNoReturnReceipt() As Boolean
        Get
            Return _g2CertFormsNRR
        End Get
    End Property
    ''' <summary>
    ''' Leaves _localData as Nothing, so only the property getters and the three-argument
    ''' CheckWebViewAddressValidation are usable on an instance built this way.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The path is handed to CData, which every query in this class then goes through.
    ''' </summary>
    Public Sub New(ByVal connectionFilePath As String)
        _localData = New CData(connectionFilePath)
    End Sub
    ''' <summary>
    ''' Values are sent as integers in the Profile_Type_IN filter of DoesUserHaveProfile, so they
    ''' must match that column's codes.
    ''' </summary>
    Public Enum ProfileType
        Accounts = 1
        Carrier = 2
    End Enum
    ''' <summary>
    ''' Logs a user into the application.
    ''' </summary>
    ''' <param name="userName">Login username</param>
    ''' <param name="userPassword">Login password</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Calls FindG2User and if that is successful then we check to see if the user is setup with a 
    ''' Carrier Profile or Account Profile</remarks>
    Public Function LogIn(ByVal userName As String, ByVal userPassword As String, ByRef acctProfile As Boolean, ByRef carProfile As Boolean, ByVal auto As Boolean) As Boolean
        ' Kept outside the Try so the Finally block can close whatever reader FindG2User returned,
        ' on success or on error.
        Dim dtr As DataTableReader = Nothing
        Try
            ' If we have a password over 10 characters truncate it to 10
            If userPassword.Length > 10 Then
                ' Trim runs only on the truncated text, and EncryptPassword then counts characters
                ' of the trimmed value, so trailing spaces never reach the encoded form.
                userPassword = userPassword.Substring(0, 10).Trim()
            End If
            ' The lookup compares the encoded text against User_Password_BN, so stored passwords
            ' must hold the same digit encoding; CreateNewUser is also given this encoded value.
            userPassword = EncryptPassword(userPassword)
            dtr = FindG2User(userName, userPassword)
            ' Any matching row counts as a login; the two profile flags are then looked up
            ' separately and returned through the ByRef arguments.
            If dtr.HasRows Then
                log.Debug("EMS user found based on user entered password")

                acctProfile = DoesUserHaveProfile(ProfileType.Accounts, userName)
                carProfile = DoesUserHaveProfile(ProfileType.Carrier, userName)

                Return True
            Else
                log.Debug("Unable to find EMS user based on user entered password")

                ' Auto-creation happens only when no row matched; CreateNewUser refuses a name
                ' that already exists, so a wrong password for an existing user still returns
                ' False.
                If auto Then
                    If CreateNewUser(userName, userPassword) Then
                        Return True
                    End If
                End If

                Return False
            End If
        Catch ex As Exception
            log.Error("CSecurity.LogIn", ex)
            ' Errors are logged and rethrown rather than turned into a False result, so callers
            ' must handle exceptions themselves.
            Throw
        Finally
            If dtr IsNot Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns False without inserting when the trimmed name is already present, otherwise returns
    ''' whatever InsertNewUser reports.
    ''' </summary>
    Private Function CreateNewUser(ByVal userName As String, ByVal userPassword As String) As Boolean
        Try
            If DoesUserNameExist(userName) Then
                Return False
            End If
            Return _localData.InsertNewUser(userName, userPassword)
        Catch ex As Exception
            log.Error("CSecurity.CreateNewUser", ex)
            Throw
        End Try
    End Function
    Private Function DoesUserNameExist(ByVal userName As String) As Boolean
        Dim dtr As DataTableReader = Nothing
        Try
            ' The name is trimmed and each single quote doubled before being placed in the
            ' literal, for example O'Neil becomes O''Neil.
            dtr = _localData.GetDataTableReader("SELECT * FROM Security_T WHERE User_Name_VC = '" & userName.Trim().Replace("'", "''") & "'")
            Return dtr.HasRows
        Catch ex As Exception
            log.Error("CSecurity.DoesUserNameExist", ex)
            Throw
        Finally
            If dtr IsNot Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Tries to find the supplied G2 user and password in the Security table
    ''' </summary>
    ''' <param name="userName">Login username</param>
    ''' <param name="userPassword">Login password</param>
    ''' <returns>DataTableReader</returns>
    Private Function FindG2User(ByVal userName As String, ByVal userPassword As String) As DataTableReader
        Try
            ' The password is placed in the literal as given; coming from LogIn it is the digit
            ' string made by EncryptPassword.
            Return _localData.GetDataTableReader("SELECT * FROM Security_T WHERE User_Name_VC = '" & userName.Trim().Replace("'", "''") & "' AND User_Password_BN = '" & userPassword & "'")
        Catch ex As Exception
            log.Error("CSecurity.FindG2User", ex)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Gets all of the EMS user names from the Security table
    ''' </summary>
    ''' <returns>DataTableReader</returns>
    Public Function GetG2Users() As DataTableReader
        Try
            ' Every user except the literal 'Admin' name, sorted by name; the caller receives the
            ' open reader and is responsible for closing it.
            Return _localData.GetDataTableReader("SELECT User_Name_VC FROM Security_T WHERE User_Name_VC <> 'Admin' ORDER BY User_Name_VC")
        Catch ex As Exception
            log.Error("CSecurity.GetG2Users", ex)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks to see if a the specified user has a specified profile.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function DoesUserHaveProfile(ByVal type As ProfileType, ByVal userName As String) As Boolean
        Dim dtr As DataTableReader = Nothing
        Try
            ' Reads the profile-to-user view, filtering by trimmed, quote-doubled name and the
            ' enum's integer value; any row means the profile is attached.
            dtr = _localData.GetDataTableReader("SELECT * FROM vwProfileUserAttached WHERE User_Name_VC = '" & userName.Trim().Replace("'", "''") & "' AND Profile_Type_IN = " & CInt(type))
            If dtr.HasRows Then
                log.Debug("User [" & userName & "] is assigned to " & type.ToString() & " profile")
                Return True
            Else
                log.Debug("User [" & userName & "] is not assigned to " & type.ToString() & " profile")
                Return False
            End If
        Catch ex As Exception
            log.Error("CSecurity.DoesUserHaveProfile", ex)
            Throw
        Finally
            If dtr IsNot Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works in a fixed order: the WebView option row, then company data through IsThereUFDData,
    ''' then a ZIP match, then decoding the licence fields, refreshing the AV tool and counting
    ''' extra shippers. Any False return leaves a reason in message.
    ''' </summary>
    Public Function CheckForWebView(ByRef message As String) As Boolean
        Dim tmpStr As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim enc As CEncryption = Nothing
        Try
            ' Option 3 holds one encrypted caret-delimited string, and only the first row is used.
            dt = _localData.GetDataTable("SELECT * FROM G2_Options_T WHERE G2_Option_SI = 3")
            If dt.Rows.Count <= 0 Then
                message = "EMS WebView has NOT been enabled on this EMS System"
                Return False
            Else
                ' This must run before the ZIP check because it fills _ufd, which UFD returns; it
                ' queries company 0 only.
                If Not IsThereUFDData(message) Then
                    Return False
                End If
                enc = New CEncryption
                tmpStr = enc.DecryptData(dt.Rows(0).Item("G2_Data_VC"))
                ' Fields 1 to 5 are read below; field 0 is not used here.
                Dim wvInfo() = tmpStr.Split("^")

                ' Only the first five characters are compared, so "12345-6789" matches "12345";
                ' either value shorter than five characters throws and ends in the Catch.
                If UFD.CompanyZIPCode.Trim().Substring(0, 5) <> wvInfo(3).Trim().Substring(0, 5) Then
                    message = "Networked Company ZIP doesn't match WebView Company ZIP!"
                    Return False
                End If

                ' Licence tier codes: "0", "1" and "2" give 50, 100 and 250 per day, "9" gives -1
                ' for no limit, and "F" or anything else gives 0.
                Select Case wvInfo(1).Trim().ToUpper()
                    Case "F"
                        _transPerDay = 0
                    Case "0"
                        _transPerDay = 50
                    Case "1"
                        _transPerDay = 100
                    Case "2"
                        _transPerDay = 250
                    Case "9"
                        _transPerDay = -1
                    Case Else
                        _transPerDay = 0
                End Select

                log.Debug("RentaRa RTS Transactions Per Day: " & _transPerDay.ToString())

                ' Each code keeps its own number in _addressValidation; unknown codes fall back to
                ' 0, the same as "0".
                Select Case wvInfo(2).Trim().ToUpper()
                    Case "0"
                        _addressValidation = 0
                        log.Debug("RentaRa Address Validation: None")
                    Case "1"
                        _addressValidation = 1
                        log.Debug("RentaRa Address Validation: Accumail CASS")
                    Case "2"
                        _addressValidation = 2
                        log.Debug("RentaRa Address Validation: StreetRite")
                    Case "3"
                        _addressValidation = 3
                        log.Debug("RentaRa Address Validation: DPV with RDI")
                    Case Else
                        _addressValidation = 0
                        log.Debug("RentaRa Address Validation: None")
                End Select
                ' Only "K" enables certified forms; "L" and any other value disable them.
                Select Case wvInfo(4).Trim().ToUpper()
                    Case "K"
                        _certifiedForms = True
                    Case "L"
                        _certifiedForms = False
                    Case Else
                        _certifiedForms = False
                End Select
                If _certifiedForms Then
                    log.Debug("USPS Certified Forms available")
                Else
                    log.Debug("USPS Certified Forms NOT available")
                End If
                ' Called for its side effect of refreshing _sysConfigAVTool and _sysConfigAVType;
                ' the returned value is ignored here.
                GetSystemConfiguredAVTool()
                ' This field uses the reverse letters from field 4: "L" enables international
                ' shipping.
                Select Case wvInfo(5).Trim().ToUpper()
                    Case "L"
                        _intlShipping = True
                    Case "K"
                        _intlShipping = False
                    Case Else
                        _intlShipping = False
                End Select
                If _intlShipping Then
                    log.Debug("International Shipping available")
                Else
                    log.Debug("International Shipping NOT available")
                End If
                ' Called only to refresh _extraShippers, which is logged next.
                CheckForExtraShippers()
                If _extraShippers > 0 Then
                    log.Debug(String.Format("Extra Shippers: {0}", _extraShippers.ToString()))
                Else
                    log.Debug("Extra Shippers NOT available")
                End If
                Return True
            End If
        Catch ex As Exception
            log.Error("CSecurity.CheckForWebView", ex)
            Throw
        Finally
            ' Any message set on the way out, including one already in the ByRef argument on
            ' entry, is logged as a warning.
            If message <> String.Empty Then
                log.Warn(message)
            End If
            enc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Company details copied from UFD_Company_T by IsThereUFDData; CompanyZIPCode is what
    ''' CheckForWebView compares against the licence.
    ''' </summary>
    Public Structure UFDStruct
        Public CompanyName As String
        Public CompanyAddress1 As String
        Public CompanyAddress2 As String
        Public CompanyAddress3 As String
        Public CompanyCity As String
        Public CompanyState As String
        Public CompanyZIPCode As String
        Public CompanyContact As String
        Public CompanyPhone As String
        Public ShipperId As Integer
    End Structure
    ''' <summary>
    ''' Reads three result sets for one company in one batch, with the same companyId in each WHERE
    ''' clause. It returns True even when those tables hold no rows, leaving the old values in
    ''' place.
    ''' </summary>
    Public Function IsThereUFDData(ByRef message As String, Optional companyId As Integer = 0) As Boolean
        Dim dtSet As DataSet = Nothing
        Try
            dtSet = _localData.GetDataSet(String.Format("SELECT * FROM [UFD_Company_T] WHERE Company_ID = {0}; SELECT Electronic_RR_With_Certified_BT FROM [UFD_USPS_T] WHERE Company_ID = {0}; SELECT Use_Certified_Form_NRR_BT FROM [UFD_Setups_T] WHERE Company_ID = {0}", companyId.ToString()))
            ' This path is taken only when the batch returns no tables at all, not when the tables
            ' are empty.
            If dtSet.Tables.Count <= 0 Then
                message = "No active EMS system for WebView to connect to!"
                Return False
            Else
                For intDT = 0 To dtSet.Tables.Count - 1
                    ' Each table index maps to one statement in the batch: 0 for company, 1 for
                    ' the return-receipt flag and 2 for the certified-form flag.
                    Select Case intDT
                        Case 0
                            For Each rw As DataRow In dtSet.Tables(intDT).Rows
                                _ufd.CompanyName = rw("Company_Name_VC")
                                _ufd.CompanyAddress1 = rw("Address1_VC")
                                _ufd.CompanyAddress2 = rw("Address2_VC")
                                _ufd.CompanyAddress3 = rw("Address3_VC")
                                _ufd.CompanyCity = rw("City_VC")
                                _ufd.CompanyState = rw("State_VC")
                                _ufd.CompanyZIPCode = rw("Zip_VC")
                                _ufd.CompanyContact = rw("Contact_VC")
                                _ufd.CompanyPhone = rw("Phone_VC")
                                _ufd.ShipperId = rw("Shipper_ID")
                                log.Debug("EMS Company data loaded")
                                ' Only the first company row is copied; later rows are ignored.
                                Exit For
                            Next
                        Case 1
                            For Each rw As DataRow In dtSet.Tables(intDT).Rows
                                ' The column value is converted to Boolean on assignment, so a
                                ' DBNull here throws and goes to the Catch.
                                _g2Err = rw("Electronic_RR_With_Certified_BT")
                                log.Debug("EMS USPS Electronic Return Receipt config loaded")
                                Exit For
                            Next
                        Case 2
                            For Each rw As DataRow In dtSet.Tables(intDT).Rows
                                ' As with the company table, only the first row's flag is kept.
                                _g2CertFormsNRR = rw("Use_Certified_Form_NRR_BT")
                                log.Debug("EMS Certified Forms type config loaded")
                                Exit For
                            Next
                    End Select
                Next
            End If
            Return True
        Catch ex As Exception
            log.Error("CSecurity.IsThereUFDData", ex)
            Throw
        Finally
            If message <> String.Empty Then
                log.Warn(message)
            End If
            If dtSet IsNot Nothing Then
                dtSet.Dispose()
                dtSet = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Compares today's recorded transaction count against the licensed tier. Only -1, 0, 50, 100
    ''' and 250 have cases; any other tier falls through and the function returns its default False
    ''' with no message.
    ''' </summary>
    Public Function CheckNumberOfTransPerDay(ByRef message As String, ByVal transPerDay As Integer) As Boolean
        Dim dt As DataTable = Nothing
        Dim intCount As Integer = 0
        Try
            ' Counts rows timestamped from 00:00:00 to 23:59:59 of the local current date, with
            ' the date written as M/d/yyyy text.
            dt = _localData.GetDataTable("SELECT COUNT(System_Date_Time_DT) AS TPD FROM RTS_Transaction_Main_T as d WHERE d.System_Date_Time_DT >= '" & Date.Today.ToString("M/d/yyyy") & " 00:00:00' AND d.System_Date_Time_DT <= '" & Date.Today.ToString("M/d/yyyy") & " 23:59:59'")
            If dt.Rows.Count <= 0 Then
                log.Warn("Unable to retrieve Transaction count")
                Return False
            Else
                ' The count is of items already recorded; the warning band starts at 90% of the
                ' tier, so at 45, 90 or 225.
                intCount = dt.Rows(0).Item("TPD")
                Select Case transPerDay
                    Case -1
                        Return True
                    Case 0
                        message = "The item can NOT be recorded! The EMS WebView has reached its licensed capacity of [0] for daily requests. Please notify your System Administrator. A license upgrade to provide more capacity is available."
                        Return False
                    Case 50
                        ' Example for tier 50: a count of 46 sets "You may record [4] more items
                        ' today" and returns True, a count of 50 still returns True with the
                        ' last-item notice, and 51 or more returns False.
                        Select Case intCount
                            Case 0 To 44
                                Return True
                            Case 45 To 48
                                message = "The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [" & (transPerDay - intCount).ToString() & "] more items today."
                                Return True
                            Case 49
                                message = "The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [1] more item today."
                                Return True
                            Case 50
                                message = "The EMS WebView has reached its licensed daily capacity of [50]. This is the LAST item that you may record for today!"
                                Return True
                            Case Is > 50
                                message = "The item can NOT be recorded! The EMS WebView has reached its licensed capacity of [50] for daily requests. Please notify your System Administrator. A license upgrade to provide more capacity is available."
                                Return False
                        End Select
                    Case 100
                        ' Same shape as tier 50: up to 89 is silent, 90 to 98 reports 100 minus
                        ' the count, 99 and 100 warn but allow, and above 100 refuses.
                        Select Case intCount
                            Case 0 To 89
                                Return True
                            Case 90 To 98
                                message = "The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [" & (transPerDay - intCount).ToString() & "] more items today."
                                Return True
                            Case 99
                                message = "The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [1] more item today."
                                Return True
                            Case 100
                                message = "The EMS WebView has reached its licensed daily capacity of [100]. This is the LAST item that you may record for today!"
                                Return True
                            Case Is > 100
                                message = "The item can NOT be recorded! The EMS WebView has reached its licensed capacity of [100] for daily requests. Please notify your System Administrator. A license upgrade to provide more capacity is available."
                                Return False
                        End Select
                    Case 250
                        ' Up to 224 is silent, 225 to 248 reports 250 minus the count, 249 and 250
                        ' warn but allow, and above 250 refuses.
                        Select Case intCount
                            Case 0 To 224
                                Return True
                            Case 225 To 248
                                message = "The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [" & (transPerDay - intCount).ToString() & "] more items today."
                                Return True
                            Case 249
                                message = "The EMS WebView has exceeded 90% of its licensed daily capacity. You may record [1] more item today."
                                Return True
                            Case 250
                                message = "The EMS WebView has reached its licensed daily capacity of [250]. This is the LAST item that you may record for today!"
                                Return True
                            Case Is > 250
                                message = "The item can NOT be recorded! The EMS WebView has reached its licensed capacity of [250] for daily requests. Please notify your System Administrator. A license upgrade to provide more capacity is available."
                                Return False
                        End Select
                End Select
            End If
        Catch ex As Exception
            log.Error("CSecurity.CheckNumberOfTransPerDay", ex)
            Throw
        Finally
            ' A message means a warning or refusal, while an empty one is logged as being within
            ' capacity, including the -1 case and the silent ranges.
            If message <> String.Empty Then
                log.Warn(message)
            Else
                log.Debug("EMS WebView within daily transaction capacity")
            End If
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Checks the WebView tool against the system tool read from the database. A WebView tool of 0
    ''' is logged at debug level, while the other refusals are logged as warnings; errors return
    ''' False instead of being rethrown.
    ''' </summary>
    Public Function CheckWebViewAddressValidation(ByRef message As String, ByVal webViewAVTool As Integer) As Boolean
        Dim dtr As DataTableReader = Nothing
        Dim bMsgDebug As Boolean = False
        Dim sysAvTool As Integer

        Try
            If webViewAVTool = 0 Then
                message = "Address Validation is NOT available for EMS WebView."
                bMsgDebug = True
                Return False
            End If

            ' Also refreshes _sysConfigAVTool and _sysConfigAVType as a side effect.
            sysAvTool = GetSystemConfiguredAVTool()

            ' A system tool of 0 or 1 refuses every WebView tool; only 2 through 5 can pass.
            If sysAvTool = 0 Or sysAvTool = 1 Then
                message = "EMS WebView has NOT been configured for Address Validation."
                Return False
            End If

            ' System tool 3 accepts every WebView tool except 2.
            If sysAvTool = 3 And webViewAVTool = 2 Then
                message = "Accumail Gold is NOT available for EMS WebView."
                Return False
            End If

            ' System tools 4 and 5 accept only WebView tools other than 1 and 2, for example 3;
            ' every other pairing not caught above returns True.
            If (sysAvTool = 4 Or sysAvTool = 5) And (webViewAVTool = 1 Or webViewAVTool = 2) Then
                message = "The DPV with RDI option has NOT been activated at the EMS system."
                Return False
            End If

            Return True
        Catch ex As Exception
            log.Error("CSecurity.CheckWebViewAddressValidation", ex)
            Return False
        Finally
            If message <> String.Empty Then
                If bMsgDebug Then
                    log.Debug(message)
                Else
                    log.Warn(message)
                End If
            End If
            If dtr IsNot Nothing Then
                dtr.Close()
                dtr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Applies the same rules as the two-argument overload but takes the system tool from the
    ''' caller and does no database read, so both overloads must be changed together.
    ''' </summary>
    Public Function CheckWebViewAddressValidation(ByRef message As String, ByVal webViewAVTool As Integer, ByVal sysConfiguredAVTool As Integer) As Boolean
        Dim bMsgDebug As Boolean = False
        Try
            If webViewAVTool = 0 Then
                message = "Address Validation is NOT available for EMS WebView."
                bMsgDebug = True
                Return False
            End If

            If sysConfiguredAVTool = 0 Or sysConfiguredAVTool = 1 Then
                message = "EMS WebView has NOT been configured for Address Validation."
                Return False
            End If

            If sysConfiguredAVTool = 3 And webViewAVTool = 2 Then
                message = "Accumail Gold is NOT available for EMS WebView."
                Return False
            End If

            If (sysConfiguredAVTool = 4 Or sysConfiguredAVTool = 5) And (webViewAVTool = 1 Or webViewAVTool = 2) Then
                message = "The DPV with RDI option has NOT been activated at the EMS system."
                Return False
            End If

            Return True
        Catch ex As Exception
            log.Error("CSecurity.CheckWebViewAddressValidation", ex)
            Return False
        Finally
            If message <> String.Empty Then
                If bMsgDebug Then
                    log.Debug(message)
                Else
                    log.Warn(message)
                End If
            End If
        End Try
    End Function

    Private Function GetSystemConfiguredAVTool() As Integer
        Dim dtr As DataTableReader = Nothing
        Try
            ' Only the first row of AVOptions_T is read; Exit While stops after it.
            dtr = _localData.GetDataTableReader("SELECT * FROM AVOptions_T")
            If dtr.HasRows Then
                While dtr.Read()
                    _sysConfigAVTool = dtr("AV_Options_IN")
                    _sysConfigAVType = dtr("AV_Database_Options_IN")
                    log.Debug("AV Configured Tool: " & _sysConfigAVTool.ToString())
                    log.Debug("AV Configured Type: " & _sysConfigAVType.ToString())
                    Exit While
                End While
            Else
                ' With no rows only the tool is reset, so _sysConfigAVType keeps whatever value it
                ' held before.
                _sysConfigAVTool = 0
                log.Debug("RentaRa AV Tool not configured in EMS System")
            End If
            Return _sysConfigAVTool
        Catch ex As Exception
            ' After an error nothing is returned explicitly, so the caller gets the Integer
            ' default 0.
            log.Error("CSecurity.GetSystemConfiguredAVTool", ex)
        End Try
    End Function
    ''' <summary>
    ''' Turns each character into its character code plus 3, written as decimal text and joined with
    ''' no separator. For example "ab" gives 97+3 and 98+3, which is "100101". On error the input
    ''' comes back unchanged.
    ''' </summary>
    Private Function EncryptPassword(ByVal password As String) As String
        Dim intLength As Integer = 0
        Dim i As Integer = 0
        Dim sngAscii As String = String.Empty
        Try
            log.Debug("Attempting to encrypt user entered password with EMS Encryption")

            ' Uses the trimmed length, but the loop below reads from position 1 of the untrimmed
            ' string.
            intLength = Len(Trim(password))

            ' Modify the login password from 1 to its full length or as many characters
            ' that the user has entered.
            For i = 1 To intLength
                ' Mid will extract each letter from the string for ASC to change.  Each letter gets changed
                ' to a number which is then encrypted by adding 3 to it.
                sngAscii = sngAscii & CStr(Asc(Mid$(password, i, 1)) + 3)
            Next
            EncryptPassword = sngAscii
        Catch ex As Exception
            log.Error("Login.EncryptPassword", ex)
            Return password
        End Try
    End Function
    ''' <summary>
    ''' Reads option 5's first row, decrypts it and parses caret field 1 as the extra-shipper count.
    ''' A missing row, unparsable text or any error gives 0, and nothing is rethrown.
    ''' </summary>
    Private Function CheckForExtraShippers() As Integer
        Dim dt As DataTable = Nothing
        Dim enc As CEncryption = Nothing
        Try
            dt = _localData.GetDataTable("SELECT * FROM G2_Options_T WHERE G2_Option_SI = 5")
            If dt.Rows.Count <= 0 Then
                _extraShippers = 0
            Else
                enc = New CEncryption
                Dim tmpStr = enc.DecryptData(dt.Rows(0).Item("G2_Data_VC"))
                Dim infoValue() = tmpStr.Split("^")
                Dim extraShipperCount As Integer = 0
                If Integer.TryParse(infoValue(1).Trim(), extraShipperCount) Then
                    _extraShippers = extraShipperCount
                Else
                    _extraShippers = 0
                End If
            End If
            Return _extraShippers
        Catch ex As Exception
            log.Error("CSecurity.CheckForExtraShippers", ex)
            _extraShippers = 0
            Return _extraShippers
        Finally
            enc = Nothing
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Refreshes the stored count from the option row, then lists companies with the overload
    ''' below.
    ''' </summary>
    Public Function GetExtraShippers() As DataTableReader
        Try
            Dim cnt As Integer = CheckForExtraShippers()
            Return GetExtraShippers(cnt)
        Catch ex As Exception
            log.Error("CSecurity.GetExtraShippers", ex)
            Throw
        End Try
    End Function
    Public Function GetExtraShippers(ByVal cnt As Integer) As DataTableReader
        Try
            ' Adding one makes the upper bound inclusive: a count of 2 gives IDs 0, 1 and 2, and a
            ' count of 0 gives company 0 only.
            cnt = cnt + 1
            ' Rows whose name is exactly 'NOT CONFIGURED' are skipped; the open reader is returned
            ' to the caller to close.
            Dim sql As String = String.Format("SELECT * FROM [UFD_Company_T] WHERE ([Company_ID] >= 0 AND [Company_ID] < {0}) AND [Company_Name_VC] <> 'NOT CONFIGURED' ORDER BY Company_ID", cnt)
            Return _localData.GetDataTableReader(sql)
        Catch ex As Exception
            log.Error("CSecurity.GetExtraShippers", ex)
            Throw
        End Try
    End Function
End Class
