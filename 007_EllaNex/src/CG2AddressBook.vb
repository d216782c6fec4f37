Imports System.Data.SqlClient


''' <summary>
''' ComClass exposes this class to COM under the three GUIDs below. COM clients that have registered
''' the class depend on them staying the same.
''' </summary>
<ComClass(CG2AddressBook.ClassId, CG2AddressBook.InterfaceId, CG2AddressBook.EventsId)> _
Public Class CG2AddressBook

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs must stay fixed once clients are registered against them.
    ''' </summary>
    Public Const ClassId As String = "53d191d2-2675-4404-a28d-66d011c9df26"
    ''' <summary>
    ''' InterfaceId identifies the COM class interface that ComClass builds from this class's public
    ''' properties and the UpdateAddressBook function, so the public member list and this ID go
    ''' together for registered clients.
    ''' </summary>
    Public Const InterfaceId As String = "b54924f1-bfd2-46e0-b55a-20627b5c88e6"
    ''' <summary>
    ''' EventsId names the COM events interface. The class declares no events, so that interface has
    ''' no members.
    ''' </summary>
    Public Const EventsId As String = "532a61cf-7b68-4590-bf9f-38a0a1910ab2"
#End Region

#Region "Variables and Initialization"
    '*******************************************
    '*****   SYSTEM LEVEL VARIABLES
    '*******************************************
    Private _odlFlag As Boolean = False
    ''' <summary>
    ''' These XML fields are set only through write-only properties. When the caller sets nothing,
    ''' they are sent as empty text, not as NULL.
    ''' </summary>
    Private _gEmailXML As String = String.Empty
    Private _attnXML As String = String.Empty
    Private _attnPhXML As String = String.Empty
    Private _attnEmailXML As String = String.Empty
    Private _message As String = String.Empty


    '*******************************************
    '***** CONNECTION STRING VARIABLES
    '*******************************************
    Private _connectionString As String = ""
    ''' <summary>
    ''' IntegratedSecurity starts False, so the User ID and Password form of the connection string
    ''' is used unless the caller turns it on.
    ''' </summary>
    Private _integratedSecurity As Boolean = False
    ''' <summary>
    ''' This is the only security setting used when IntegratedSecurity is True.
    ''' </summary>
    Private _security As String = "Integrated Security=SSPI"
    ''' <summary>
    ''' Each of these three fields holds only its bare keyword until its setter runs, and
    ''' BuildConnectionString treats a value still equal to the bare keyword as never set. For
    ''' example, _dataSource stays "Data Source=" until DataSource is given "srv", and then it
    ''' becomes "Data Source=srv".
    ''' </summary>
    Private _dataSource As String = "Data Source="
    Private _catalog As String = "Initial Catalog="
    Private _user As String = "User ID="
    ''' <summary>
    ''' Unlike the three fields above, the password starts as empty text without its keyword. If
    ''' Password is never set, the user form comes out as "Data Source=srv;Initial Catalog=db;User
    ''' ID=u;;".
    ''' </summary>
    Private _password As String = ""

    '***************************************
    '*****   ADDRESSBOOK INFORMATION  *****
    '***************************************
    Private _shipToID As Int64 = 0
    Private _shipToNumber As String = ""
    ''' <summary>
    ''' _shipToName through _shipToCountry are stored upper-cased, because each of their setters
    ''' calls ToUpper before storing. They start as empty text, so none of them is Nothing unless a
    ''' setter throws.
    ''' </summary>
    Private _shipToName As String = ""
    Private _shipToAddress1 As String = ""
    Private _shipToAddress2 As String = ""
    Private _shipToAddress3 As String = ""
    Private _shipToCity As String = ""
    Private _shipToState As String = ""
    Private _shipToZipCode As String = ""
    Private _shipToAttentionName As String = ""
    ''' <summary>
    ''' TestForUSTerritory may rewrite _shipToCountry during a save. After that, reading
    ''' ShipTo_Country can return a territory entry instead of the text that was set.
    ''' </summary>
    Private _shipToCountry As String = ""
    Private _shipToResidentialFlag As Boolean = False
    Private _shipToOrderDownloadFlag As Boolean = False
    Private _shipToPhoneNumber As String = ""
    Private _shipToPhoneExtension As String = ""
    Private _shipToFaxNumber As String = ""
    ''' <summary>
    ''' The tax ID is the shortest ship-to text field sent. It is cut to 15 characters at save time,
    ''' against 25 for phone, extension and fax.
    ''' </summary>
    Private _shipToTaxID As String = ""
    Private _shipToCompanyID As Integer = 0
    Private _shipToAvailToName As String = "G2Public"

    '***************************************
    '*****    DHL BILLING FIELDS       *****
    '***************************************
    Private _dhlBillingBSTPaymentType As Integer = 0
    ''' <summary>
    ''' The DHL payment and charge types are Integer fields sent as SmallInt parameters. The DHL
    ''' account, card and approval fields go out as VarChar(50), and UpdateAddressBook neither
    ''' truncates nor upper-cases them.
    ''' </summary>
    Private _dhlBillingBSTAccountNumber As String = ""
    Private _dhlBillingBDTPaymentType As Integer = 0
    Private _dhlBillingBDTAccountNumber As String = ""
    Private _dhlBillingBDTChargeCard As String = ""                 'Charge Card Number
    Private _dhlBillingBDTChargeType As Integer = 0                 'Charge Card Type
    Private _dhlBillingBDTChargeApprovalNumber As String = ""       'Approval Number
    Private _dhlBillingBDTChargeExpirationDate As String = ""       'Charge Expiration
    Private _dhlBillingDomesticPaymentType As Integer = 0
    Private _dhlBillingDomesticAccountNumber As String = ""

    '***************************************
    '*****    FEDEX BILLING FIELDS     *****
    '***************************************
    Private _fedexBillingBSTPaymentType As Integer = 0
    Private _fedexBillingBSTAccountNumber As String = ""
    Private _fedexBillingBST3rdPartyCountry As String = ""
    Private _fedexBillingBDTPaymentType As Integer = 0
    Private _fedexBillingBDTAccountNumber As String = ""
    Private _fedexBillingBDT3rdPartyCountry As String = ""
    Private _fedexBillingCreditCardNumber As String = ""            'FedEx Credit Card
    Private _fedexBillingCreditCardExpirationDate As String = ""    'FedEx Credit Card Expiration Date
    Private _fedexBillingCreditCardType As String = ""  'FedEx Credit Card Type

    '***************************************
    '*****    FEDEX EMAIL GLOBAL INFORMATION     *****
    '***************************************
    Private _fedexEmailReleaseFlag As Boolean = False
    Private _fedexEmailReleaseNumber As String = ""
    Private _fedexEmailShipAlertFlag As Boolean = False
    Private _fedexEmailSenderEmail As String = ""
    Private _fedexEmailRecipientEmail As String = ""
    Private _fedexEmailOtherEmail1 As String = ""
    Private _fedexEmailOtherEmail2 As String = ""
    Private _fedexEmailEmailMessage As String = ""


    '***************************************
    '*****    UPS MISC FIELDS          *****
    '***************************************
    Private _upsMiscVerbalConfirmationName As String = ""
    Private _upsMiscVerbalConfirmationPhoneNumber As String = ""
    Private _upsMiscAddressValidationStatus As Integer = 0
    Private _upsMiscAddressValidationDate As String = ""


    '***************************************
    '*****    UPS BILLING FIELDS      *****
    '***************************************
    Private _upsBillingPaymentType As Integer = 0
    Private _upsBillingChargeType As Integer = 0
    Private _upsBillingCreditCardNumber As String = ""
    Private _upsBillingCreditCardExpirationDate As String = ""
    Private _upsBillingAccountNumber As String = ""
    Private _upsBillingThirdPartyBillingNumber As String = ""
    Private _upsBillingTaxID As String = ""

    '***************************************
    '*****    UPS QUANTUM VIEW FIELDS     *****
    '***************************************
    Private _upsQuantumViewEmail1 As String = ""
    Private _upsQuantumViewEmail2 As String = ""
    Private _upsQuantumViewEmail3 As String = ""
    Private _upsQuantumViewEmail4 As String = ""
    Private _upsQuantumViewEmail5 As String = ""
    Private _upsQuantumViewEmailType1 As Integer = 0
    Private _upsQuantumViewEmailType2 As Integer = 0
    Private _upsQuantumViewEmailType3 As Integer = 0
    Private _upsQuantumViewEmailType4 As Integer = 0
    Private _upsQuantumViewEmailType5 As Integer = 0
    Private _upsQuantumViewEmailLevel1 As Integer = 0
    Private _upsQuantumViewEmailLevel2 As Integer = 0
    Private _upsQuantumViewEmailLevel3 As Integer = 0
    Private _upsQuantumViewEmailLevel4 As Integer = 0
    Private _upsQuantumViewEmailLevel5 As Integer = 0
    ''' <summary>
    ''' Quantum View has two fax slots. Each fax has its own type and level, indexed the same way as
    ''' the e-mail slots.
    ''' </summary>
    Private _upsQuantumViewFax1 As String = ""
    Private _upsQuantumViewFax2 As String = ""
    Private _upsQuantumViewFaxType1 As Integer = 0
    Private _upsQuantumViewFaxType2 As Integer = 0
    Private _upsQuantumViewFaxLevel1 As Integer = 0
    Private _upsQuantumViewFaxLevel2 As Integer = 0
    Private _upsQuantumViewAttnName As String = ""
    Private _upsQuantumViewAttnPhoneNumber As String = ""
    Private _upsQuantumViewSubjectCode As Integer = 0
    Private _upsQuantumViewReplyEmail As String = ""
    Private _upsQuantumViewFailureEmail As String = ""
    Private _upsQuantumViewLocationID As String = "" 'LEFT FOR ADDINAL USES

    '***************************************
    '*****    UPS TOOLS FIELDS        *****
    '***************************************
    Private _upsToolsBSTPaymentType As Integer = 0
    ''' <summary>
    ''' The UPS Tools fields go to parameters with a UPSTools prefix. They are kept apart from the
    ''' UPSBilling payment and charge values.
    ''' </summary>
    Private _upsToolsBSTAccountNumber As String = ""
    Private _upsToolsBSTChargeType As Integer = 0
    Private _upsToolsBSTCreditCardNumber As String = ""
    Private _upsToolsBSTCreditCardExpirationDate As String = ""
    Private _upsToolsBDTPaymentType As Integer = 0
    Private _upsToolsBDTAccountNumber As String = ""
    ''' <summary>
    ''' Third-party country and postal code fields exist for both the BST and BDT sides. Charge type
    ''' and card details exist for the BST side only.
    ''' </summary>
    Private _upsToolsBST3rdPartyCountry As String = ""
    Private _upsToolsBST3rdPartyPostalCode As String = ""
    Private _upsToolsBDT3rdPartyCountry As String = ""
    Private _upsToolsBDT3rdPartyPostalCode As String = ""

    '***************************************
    '*****    MISC FIELDS             *****
    '***************************************
    Private _miscPreferredCarrier As Integer = -1
    Private _miscCODOnlyFlag As Boolean = False
    Private _miscCODCashOnlyFlag As Boolean = False      'Set when shipping amount Cash Only vs Cash or Money Order 
    Private _miscGlobalEmailFlag As Boolean = False
    Private _miscAttnEmailFlag As Boolean = False
    Private _miscAddressValidated As Integer = 0
    Private _miscAddressValidationDate As String = ""


#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Joins the prefixed pieces stored by the DataSource, InitialCatalog, UserID and Password
    ''' setters into _connectionString. It returns True or throws an ArgumentException.
    ''' </summary>
    Private Function BuildConnectionString() As Boolean
        '*******************************************
        '*****   Build Connection String        *****
        '*******************************************
        Try
            ' With integrated security, any User ID and Password that were set are left out of the
            ' string.
            If _integratedSecurity Then
                'Since we are using Integrated Security set the 
                'security to include an empty password.
                If _dataSource.Trim = "Data Source=" Then
                    ' The DataSource setter rejects Nothing and blank text, so this only fires
                    ' when DataSource was never set on this instance and the bare keyword is still
                    ' in place.
                    Throw New ArgumentException("Data Source can NOT be an empty string!")
                End If
                ' The same test applies to InitialCatalog, which is required in both branches.
                If _catalog.Trim = "Initial Catalog=" Then
                    Throw New ArgumentException("Initial Catalog can NOT be an empty string!")
                End If

                ' For example, DataSource "srv" and InitialCatalog "db" give "Data
                ' Source=srv;Initial Catalog=db;Integrated Security=SSPI;".
                _connectionString = _dataSource & ";" & _catalog & ";" & _security & ";"
            Else
                'Since we are using User ID and Password we must include
                'both fields.  However, the password can be empty.
                If _dataSource.Trim = "Data Source=" Then
                    ' The data source and catalog checks repeat here because each branch builds
                    ' its own string.
                    Throw New ArgumentException("Data Source can NOT be an empty string!")
                End If
                If _catalog.Trim = "Initial Catalog=" Then
                    Throw New ArgumentException("Initial Catalog can NOT be an empty string!")
                End If
                ' Only this branch requires a user. With IntegratedSecurity True, an unset UserID
                ' is allowed and ignored.
                If _user.Trim = "User ID=" Then
                    Throw New ArgumentException("User ID can NOT be an empty string!")
                End If

                ' For example, "Data Source=srv;Initial Catalog=db;User ID=u;Password=p;". An
                ' empty password gives "...;Password=;".
                _connectionString = _dataSource & ";" & _catalog & ";" & _user & ";" & _password & ";"
            End If

            ' There is no False path. Every failure leaves through a throw, so a caller loses
            ' nothing by ignoring the result.
            Return True
        Catch ex As Exception
            'Pass to the calling routine.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the country to a territory entry when a US address carries a territory code as its
    ''' state. The state itself is left unchanged. For example, country "US..." with state "pr"
    ''' becomes country "PR-PUERTO RICO". The field is changed in place, and the new value no longer
    ''' starts with "US", so a second call leaves it alone.
    ''' </summary>
    Private Sub TestForUSTerritory()
        ' A blank country leaves the entry unchanged.
        If _shipToCountry.Trim = String.Empty Then Exit Sub
        ' The prefix test is case-sensitive. The ShipTo_Country setter upper-cases its input, so a
        ' value set through it, such as "us", still matches.
        If Not _shipToCountry.Trim.StartsWith("US", StringComparison.Ordinal) Then Exit Sub
        ' The state is trimmed and upper-cased only for this comparison. Any state not listed
        ' leaves the country as it was.
        Select Case _shipToState.Trim.ToUpper
            ' Because of the Trim, a state stored as " PR " still matches. The state field itself
            ' keeps its spaces and is sent that way.
            Case "PR" : _shipToCountry = "PR-PUERTO RICO"
            Case "AS" : _shipToCountry = "AS-AMERICAM SAMOA"
            Case "VI" : _shipToCountry = "VI-U.S. VIRGIN ISLANDS"
            Case "GU" : _shipToCountry = "GU-GUAM"
            Case "FM" : _shipToCountry = "FM-MICRONESIA"
            Case "MH" : _shipToCountry = "MH-MARSHALL ISLANDS"
            Case "PW" : _shipToCountry = "PW-PALAU"
            ' This replacement is the longest at 30 characters, under the 50-character country
            ' limit applied afterwards, so no rewrite is ever cut short.
            Case "MP" : _shipToCountry = "MP-N. MARIANA ISLANDS (SAIPAN)"
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' This property is write-only, and nothing in the class resets it after a save. A value set
    ''' once is sent again on every later UpdateAddressBook call on the same instance, and the same
    ''' holds for every field here.
    ''' </summary>
    Public WriteOnly Property OrderDownloadFlag() As Boolean
        Set(ByVal value As Boolean)
            Me._odlFlag = value
        End Set
    End Property
    Public WriteOnly Property GlobalEmailXML() As String
        Set(ByVal value As String)
            Me._gEmailXML = value
        End Set
    End Property
    Public WriteOnly Property AttentionXML() As String
        Set(ByVal value As String)
            Me._attnXML = value
        End Set
    End Property
    Public WriteOnly Property AttnPhoneXML() As String
        Set(ByVal value As String)
            Me._attnPhXML = value
        End Set
    End Property
    Public WriteOnly Property AttnEmailXML() As String
        Set(ByVal value As String)
            Me._attnEmailXML = value
        End Set
    End Property
    ''' <summary>
    ''' Message is written only when UpdateAddressBook returns False, and it keeps that text until
    ''' the next failed save.
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            ' Reading this before any failed save returns empty text, the field's starting value.
            Return Me._message
        End Get
    End Property

#Region "Connection String Properties"
    ''' <summary>
    ''' This value is only read when UpdateAddressBook calls BuildConnectionString. The order in
    ''' which this and the credential setters run does not matter, and the last value set wins.
    ''' </summary>
    Public WriteOnly Property IntegratedSecurity() As Boolean
        Set(ByVal value As Boolean)
            Me._integratedSecurity = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the trimmed value with its "Data Source=" keyword, ready for BuildConnectionString to
    ''' join with ';'. Nothing or blank text throws an ArgumentException.
    ''' </summary>
    Public WriteOnly Property DataSource() As String
        Set(ByVal value As String)
            If value Is Nothing Then
                Throw New ArgumentException("Data Source can NOT be a NULL string!")
            ElseIf value.Trim = "" Then
                Throw New ArgumentException("Data Source can NOT be an empty string!")
            Else
                ' For example, "  srv01  " is stored as "Data Source=srv01". A later call replaces
                ' the earlier value, because the keyword is joined again each time.
                Me._dataSource = "Data Source=" & value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stores the trimmed value with its "Initial Catalog=" keyword. Nothing or blank text throws
    ''' an ArgumentException.
    ''' </summary>
    Public WriteOnly Property InitialCatalog() As String
        Set(ByVal value As String)
            If value Is Nothing Then
                Throw New ArgumentException("Initial Catalog can NOT be a NULL string!")
            ElseIf value.Trim = "" Then
                Throw New ArgumentException("Initial Catalog can NOT be an empty string!")
            Else
                ' For example, " db " is stored as "Initial Catalog=db". The catalog is required
                ' whether or not integrated security is used.
                Me._catalog = "Initial Catalog=" & value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Used only when IntegratedSecurity is False. Nothing or blank text throws an
    ''' ArgumentException.
    ''' </summary>
    Public WriteOnly Property UserID() As String
        Set(ByVal value As String)
            If value Is Nothing Then
                Throw New ArgumentException("User ID can NOT be a NULL string!")
            ElseIf value.Trim = "" Then
                Throw New ArgumentException("User ID can NOT be an empty string!")
            Else
                ' The stored value is ignored in the integrated branch. Setting it while
                ' IntegratedSecurity is True has no effect on the connection.
                Me._user = "User ID=" & value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing is accepted and stored as an empty password. Any other value is trimmed, so leading
    ''' and trailing spaces in a password are dropped.
    ''' </summary>
    Public WriteOnly Property Password() As String
        Set(ByVal value As String)
            If value Is Nothing Then
                ' Setting Nothing gives "Password=" in the user form, the same result as setting
                ' empty text.
                Me._password = "Password="
            Else
                ' For example, " pw " gives "Password=pw".
                Me._password = "Password=" & value.Trim
            End If
        End Set
    End Property
#End Region


    '******************************************************************************************************
    '*****   Property definitions for all ShipToAddress level properties
    '******************************************************************************************************
    Public Property ShipTo_ID() As Int64
        Get
            ' After a successful save, this returns the ID read from @OutShipToID and widened to
            ' Int64 by CLng.
            Return _shipToID
        End Get
        Set(ByVal Value As Int64)
            ' The value set here is sent as @ShipToID, whose parameter is declared as a 32-bit
            ' Int, though the field is Int64.
            _shipToID = Value
        End Set
    End Property
    Public Property ShipTo_Number() As String
        Get
            Return _shipToNumber
        End Get
        Set(ByVal Value As String)
            ' The text is upper-cased here, and Nothing throws because ToUpper is called on it. A
            ' successful save replaces this value with @OutShipToNumber as returned.
            _shipToNumber = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_Name() As String
        Get
            Return _shipToName
        End Get
        Set(ByVal Value As String)
            ' Like ShipTo_Number, Nothing throws here. Text such as "main st" is stored as "MAIN
            ' ST".
            _shipToName = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_Address1() As String
        Get
            Return _shipToAddress1
        End Get
        Set(ByVal Value As String)
            ' The line is upper-cased here and cut to 50 characters at save time, the same as
            ' Address2 and Address3.
            _shipToAddress1 = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_Address2() As String
        Get
            Return _shipToAddress2
        End Get
        Set(ByVal Value As String)
            _shipToAddress2 = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_Address3() As String
        Get
            Return _shipToAddress3
        End Get
        Set(ByVal Value As String)
            _shipToAddress3 = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_City() As String
        Get
            Return _shipToCity
        End Get
        Set(ByVal Value As String)
            ' ToUpper follows the current culture, so the stored form of letters such as the
            ' Turkish dotted i depends on the culture of the thread that sets the value.
            _shipToCity = Value.ToUpper()
        End Set
    End Property
    ''' <summary>
    ''' The state is upper-cased here and compared again, trimmed, in TestForUSTerritory.
    ''' </summary>
    Public Property ShipTo_State() As String
        Get
            Return _shipToState
        End Get
        Set(ByVal Value As String)
            _shipToState = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_ZipCode() As String
        Get
            Return _shipToZipCode
        End Get
        Set(ByVal Value As String)
            ' Postal codes with letters are upper-cased too, so "k1a 0b1" becomes "K1A 0B1". At
            ' save time the code is cut to 10 characters.
            _shipToZipCode = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_AttentionName() As String
        Get
            Return _shipToAttentionName
        End Get
        Set(ByVal Value As String)
            ' This value is sent as @ShipToAttnName, a parameter name that differs from the
            ' property name.
            _shipToAttentionName = Value.ToUpper()
        End Set
    End Property
    ''' <summary>
    ''' Upper-casing here lets TestForUSTerritory match a lower-case "us" prefix.
    ''' </summary>
    Public Property ShipTo_Country() As String
        Get
            Return _shipToCountry
        End Get
        Set(ByVal Value As String)
            _shipToCountry = Value.ToUpper()
        End Set
    End Property
    Public Property ShipTo_ResidentialFlag() As Boolean
        Get
            Return _shipToResidentialFlag
        End Get
        Set(ByVal Value As Boolean)
            _shipToResidentialFlag = Value
        End Set
    End Property
    Public Property ShipTo_OrderDownloadFlag() As Boolean
        Get
            Return _shipToOrderDownloadFlag
        End Get
        Set(ByVal Value As Boolean)
            ' This value is sent as Bit @OrderDownloadFlag. It is not the write-only
            ' OrderDownloadFlag property, which feeds @FromODLFlag.
            _shipToOrderDownloadFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the name and address fields, the phone, fax, tax ID and available-to fields keep the
    ''' caller's casing.
    ''' </summary>
    Public Property ShipTo_PhoneNumber() As String
        Get
            Return _shipToPhoneNumber
        End Get
        Set(ByVal Value As String)
            ' Nothing stored here stays Nothing in the getter until a save replaces it with empty
            ' text.
            _shipToPhoneNumber = Value
        End Set
    End Property
    Public Property ShipTo_PhoneExtension() As String
        Get
            Return _shipToPhoneExtension
        End Get
        Set(ByVal Value As String)
            _shipToPhoneExtension = Value
        End Set
    End Property
    Public Property ShipTo_FaxNumber() As String
        Get
            Return _shipToFaxNumber
        End Get
        Set(ByVal Value As String)
            _shipToFaxNumber = Value
        End Set
    End Property
    Public Property ShipTo_TaxID() As String
        Get
            Return _shipToTaxID
        End Get
        Set(ByVal Value As String)
            ' This value is sent as @ShipToTaxID with a 15-character limit. It is distinct from
            ' UPSBilling_TaxID, which goes to @UPSTaxID with 25.
            _shipToTaxID = Value
        End Set
    End Property
    Public Property ShipTo_CompanyID() As Integer
        Get
            ' The save does not change this value. Only the ship-to ID and number are read back
            ' from the procedure.
            Return _shipToCompanyID
        End Get
        Set(ByVal Value As Integer)
            _shipToCompanyID = Value
        End Set
    End Property
    Public Property ShipTo_AvailableToName() As String
        Get
            Return _shipToAvailToName
        End Get
        Set(ByVal Value As String)
            ' Setting this replaces the "G2Public" default for every later save on the instance.
            _shipToAvailToName = Value
        End Set
    End Property
    '******************************************************************************************************
    '*****   Property definitions for all DHLBilling level properties
    '******************************************************************************************************
    Public Property DHLBilling_BSTPaymentType() As Integer
        Get
            Return _dhlBillingBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted here. The value is sent in a SmallInt parameter.
            _dhlBillingBSTPaymentType = value
        End Set
    End Property
    Public Property DHLBilling_BSTAccountNumber() As String
        Get
            Return _dhlBillingBSTAccountNumber
        End Get
        Set(ByVal value As String)
            ' The text is stored as given. Unlike the ship-to name and address fields, it gets no
            ' upper-casing, trimming or truncation before the save.
            _dhlBillingBSTAccountNumber = value
        End Set
    End Property
    Public Property DHLBilling_BDTPaymentType() As Integer
        Get
            Return _dhlBillingBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBDTPaymentType = value
        End Set
    End Property
    Public Property DHLBilling_BDTAccountNumber() As String
        Get
            Return _dhlBillingBDTAccountNumber
        End Get
        Set(ByVal value As String)
            _dhlBillingBDTAccountNumber = value
        End Set
    End Property
    Public Property DHLBilling_BDTChargeCard() As String
        Get
            Return _dhlBillingBDTChargeCard
        End Get
        Set(ByVal value As String)
            _dhlBillingBDTChargeCard = value
        End Set
    End Property
    Public Property DHLBilling_BDTChargeType() As Integer
        Get
            Return _dhlBillingBDTChargeType
        End Get
        Set(ByVal value As Integer)
            ' This value is stored as an Integer and sent as SmallInt @DHLBDTChargeCardType.
            _dhlBillingBDTChargeType = value
        End Set
    End Property
    Public Property DHLBilling_BDTChargeApprovalNumber() As String
        Get
            Return _dhlBillingBDTChargeApprovalNumber
        End Get
        Set(ByVal value As String)
            ' The approval number is sent as @DHLBDTCardApproval, VarChar(50).
            _dhlBillingBDTChargeApprovalNumber = value
        End Set
    End Property
    Public Property DHLBilling_BDTChargeExpirationDate() As String
        Get
            Return _dhlBillingBDTChargeExpirationDate
        End Get
        Set(ByVal value As String)
            ' The expiration is text, sent unparsed as @DHLBDTCardExpiration.
            _dhlBillingBDTChargeExpirationDate = value
        End Set
    End Property
    Public Property DHLBilling_DomesticPaymentType() As Integer
        Get
            Return _dhlBillingDomesticPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingDomesticPaymentType = value
        End Set
    End Property
    Public Property DHLBilling_DomesticAccountNumber() As String
        Get
            Return _dhlBillingDomesticAccountNumber
        End Get
        Set(ByVal value As String)
            _dhlBillingDomesticAccountNumber = value
        End Set
    End Property
    '******************************************************************************************************
    '*****   Property definitions for all FedexBilling level properties
    '******************************************************************************************************
    Public Property FedexBilling_BSTPaymentType() As Integer
        Get
            Return _fedexBillingBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _fedexBillingBSTPaymentType = value
        End Set
    End Property
    Public Property FedexBilling_BSTAccountNumber() As String
        Get
            Return _fedexBillingBSTAccountNumber
        End Get
        Set(ByVal value As String)
            _fedexBillingBSTAccountNumber = value
        End Set
    End Property

    Public Property FedexBilling_BST3rdPartyCountry() As String
        Get
            Return _fedexBillingBST3rdPartyCountry
        End Get
        Set(ByVal value As String)
            ' This value is sent as @BST3rdCountry. No country check or case change is made,
            ' unlike ShipTo_Country.
            _fedexBillingBST3rdPartyCountry = value
        End Set
    End Property

    Public Property FedexBilling_BDTPaymentType() As Integer
        Get
            Return _fedexBillingBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _fedexBillingBDTPaymentType = value
        End Set
    End Property
    Public Property FedexBilling_BDTAccountNumber() As String
        Get
            Return _fedexBillingBDTAccountNumber
        End Get
        Set(ByVal value As String)
            _fedexBillingBDTAccountNumber = value
        End Set
    End Property
    Public Property FedexBilling_BDT3rdPartyCountry() As String
        Get
            Return _fedexBillingBDT3rdPartyCountry
        End Get
        Set(ByVal value As String)
            ' This value is sent as @BDT3rdCountry, independently of the BST country.
            _fedexBillingBDT3rdPartyCountry = value
        End Set
    End Property
    Public Property FedexBilling_CreditCardNumber() As String
        Get
            Return _fedexBillingCreditCardNumber
        End Get
        Set(ByVal value As String)
            _fedexBillingCreditCardNumber = value
        End Set
    End Property
    Public Property FedexBilling_CreditCardExpirationDate() As String
        Get
            Return _fedexBillingCreditCardExpirationDate
        End Get
        Set(ByVal value As String)
            ' The value goes to @FXCreditCardExpire, declared with 10 characters, shorter than
            ' most text parameters in the call.
            _fedexBillingCreditCardExpirationDate = value
        End Set
    End Property
    Public Property FedexBilling_CreditCardType() As String
        Get
            Return _fedexBillingCreditCardType
        End Get
        Set(ByVal value As String)
            _fedexBillingCreditCardType = value
        End Set
    End Property
    '******************************************************************************************************
    '*****   Property definitions for all FedExEmail level properties
    '******************************************************************************************************
    Public Property FedExEmail_ReleaseFlag() As Boolean
        Get
            Return _fedexEmailReleaseFlag
        End Get
        Set(ByVal value As Boolean)
            ' This value is sent as Bit @ReleaseFlag. ReleaseNumber is sent whether or not this
            ' flag is set.
            _fedexEmailReleaseFlag = value
        End Set
    End Property
    Public Property FedExEmail_ReleaseNumber() As String
        Get
            Return _fedexEmailReleaseNumber
        End Get
        Set(ByVal value As String)
            _fedexEmailReleaseNumber = value
        End Set
    End Property
    Public Property FedExEmail_ShipAlertFlag() As Boolean
        Get
            Return _fedexEmailShipAlertFlag
        End Get
        Set(ByVal value As Boolean)
            ' This value is sent as Bit @ShipAlert. The e-mail addresses are sent regardless of
            ' this flag.
            _fedexEmailShipAlertFlag = value
        End Set
    End Property
    Public Property FedExEmail_SenderEmail() As String
        Get
            Return _fedexEmailSenderEmail
        End Get
        Set(ByVal value As String)
            _fedexEmailSenderEmail = value
        End Set
    End Property
    Public Property FedExEmail_RecipientEmail() As String
        Get
            Return _fedexEmailRecipientEmail
        End Get
        Set(ByVal value As String)
            _fedexEmailRecipientEmail = value
        End Set
    End Property
    Public Property FedExEmail_OtherEmail1() As String
        Get
            Return _fedexEmailOtherEmail1
        End Get
        Set(ByVal value As String)
            _fedexEmailOtherEmail1 = value
        End Set
    End Property
    Public Property FedExEmail_OtherEmail2() As String
        Get
            Return _fedexEmailOtherEmail2
        End Get
        Set(ByVal value As String)
            _fedexEmailOtherEmail2 = value
        End Set
    End Property
    Public Property FedExEmail_EmailMessage() As String
        Get
            Return _fedexEmailEmailMessage
        End Get
        Set(ByVal value As String)
            _fedexEmailEmailMessage = value
        End Set
    End Property
    '******************************************************************************************************
    '*****   Property definitions for all UPSMisc level properties
    '******************************************************************************************************
    Public Property UPSMisc_VerbalConfirmationName() As String
        Get
            Return _upsMiscVerbalConfirmationName
        End Get
        Set(ByVal value As String)
            ' The name is sent as @UPSVerbalConfirmName, VarChar(50).
            _upsMiscVerbalConfirmationName = value
        End Set
    End Property
    Public Property UPSMisc_VerbalConfirmationPhone() As String
        Get
            Return _upsMiscVerbalConfirmationPhoneNumber
        End Get
        Set(ByVal value As String)
            ' The phone is sent as @UPSVerbalConfirmPhone, declared with 25 characters.
            _upsMiscVerbalConfirmationPhoneNumber = value
        End Set
    End Property
    Public Property UPSMisc_AddressValidationStatus() As Integer
        Get
            Return _upsMiscAddressValidationStatus
        End Get
        Set(ByVal value As Integer)
            _upsMiscAddressValidationStatus = value
        End Set
    End Property
    Public Property UPSMisc_AddrssValidationDate() As String
        Get
            Return _upsMiscAddressValidationDate
        End Get
        Set(ByVal value As String)
            ' UPSMisc_AddrssValidationDate reads and writes _upsMiscAddressValidationDate, which
            ' is sent as @UPSAddrValidDate.
            _upsMiscAddressValidationDate = value
        End Set
    End Property

    '******************************************************************************************************
    '*****   Property definitions for all UPSBilling level properties
    '******************************************************************************************************
    Public Property UPSBilling_PaymentType() As Integer
        Get
            Return _upsBillingPaymentType
        End Get
        Set(ByVal value As Integer)
            ' This value is sent as SmallInt @UPSPaymentType.
            _upsBillingPaymentType = value
        End Set
    End Property
    Public Property UPSBilling_ChargeType() As Integer
        Get
            Return _upsBillingChargeType
        End Get
        Set(ByVal value As Integer)
            _upsBillingChargeType = value
        End Set
    End Property
    Public Property UPSBilling_CreditCardNumber() As String
        Get
            Return _upsBillingCreditCardNumber
        End Get
        Set(ByVal value As String)
            _upsBillingCreditCardNumber = value
        End Set
    End Property
    Public Property UPSBilling_CreditCardExpirationDate() As String
        Get
            Return _upsBillingCreditCardExpirationDate
        End Get
        Set(ByVal value As String)
            ' @UPSCreditExpire allows 12 characters, unlike the 50 allowed for the UPS Tools BST
            ' expiration.
            _upsBillingCreditCardExpirationDate = value
        End Set
    End Property
    Public Property UPSBilling_AccountNumber() As String
        Get
            Return _upsBillingAccountNumber
        End Get
        Set(ByVal value As String)
            _upsBillingAccountNumber = value
        End Set
    End Property
    Public Property UPSBilling_ThirdPartyBillingNumber() As String
        Get
            Return _upsBillingThirdPartyBillingNumber
        End Get
        Set(ByVal value As String)
            ' This value is sent as @UPSThirdPartyNumber, VarChar(25).
            _upsBillingThirdPartyBillingNumber = value
        End Set
    End Property
    Public Property UPSBilling_TaxID() As String
        Get
            Return _upsBillingTaxID
        End Get
        Set(ByVal value As String)
            _upsBillingTaxID = value
        End Set
    End Property
    '******************************************************************************************************
    '*****   Property definitions for all UPSQuantumView level properties
    '******************************************************************************************************
    Public Property UPSQV_Email1() As String
        Get
            Return _upsQuantumViewEmail1
        End Get
        Set(ByVal value As String)
            ' Each e-mail slot is sent on its own. An unused slot goes out as empty text, the
            ' field's starting value.
            _upsQuantumViewEmail1 = value
        End Set
    End Property
    Public Property UPSQV_Email2() As String
        Get
            Return _upsQuantumViewEmail2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail2 = value
        End Set
    End Property
    Public Property UPSQV_Email3() As String
        Get
            Return _upsQuantumViewEmail3
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail3 = value
        End Set
    End Property
    Public Property UPSQV_Email4() As String
        Get
            Return _upsQuantumViewEmail4
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail4 = value
        End Set
    End Property
    Public Property UPSQV_Email5() As String
        Get
            Return _upsQuantumViewEmail5
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail5 = value
        End Set
    End Property
    ''' <summary>
    ''' The property is exposed as text but stored as an Integer. The setter converts with Visual
    ''' Basic rules, so "3" gives 3, while empty or non-numeric text throws an InvalidCastException.
    ''' </summary>
    Public Property UPSQV_EmailType1() As String
        Get
            ' Before any set, this returns "0", since the field starts at 0.
            Return CStr(_upsQuantumViewEmailType1)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType1 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailType2() As String
        Get
            Return CStr(_upsQuantumViewEmailType2)
        End Get
        Set(ByVal value As String)
            ' Fractional text is rounded to the nearest even number, so "2.5" gives 2 and "3.5"
            ' gives 4.
            _upsQuantumViewEmailType2 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailType3() As String
        Get
            Return CStr(_upsQuantumViewEmailType3)
        End Get
        Set(ByVal value As String)
            ' Setting Nothing stores 0, because Visual Basic converts a Nothing string to 0 for
            ' Integer. Setting "" throws instead.
            _upsQuantumViewEmailType3 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailType4() As String
        Get
            Return CStr(_upsQuantumViewEmailType4)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType4 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailType5() As String
        Get
            Return CStr(_upsQuantumViewEmailType5)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType5 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailLevel1() As String
        Get
            Return CStr(_upsQuantumViewEmailLevel1)
        End Get
        Set(ByVal value As String)
            ' Levels are converted the same way as types. Any Integer fits the field, but the
            ' value is sent as SmallInt.
            _upsQuantumViewEmailLevel1 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailLevel2() As String
        Get
            Return CStr(_upsQuantumViewEmailLevel2)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel2 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailLevel3() As String
        Get
            Return CStr(_upsQuantumViewEmailLevel3)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel3 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailLevel4() As String
        Get
            Return CStr(_upsQuantumViewEmailLevel4)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel4 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_EmailLevel5() As String
        Get
            Return CStr(_upsQuantumViewEmailLevel5)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel5 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_Fax1() As String
        Get
            Return _upsQuantumViewFax1
        End Get
        Set(ByVal value As String)
            ' The fax number is sent as @QVFax1, VarChar(25).
            _upsQuantumViewFax1 = value
        End Set
    End Property
    Public Property UPSQV_Fax2() As String
        Get
            Return _upsQuantumViewFax2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFax2 = value
        End Set
    End Property
    Public Property UPSQV_FaxType1() As String
        Get
            Return CStr(_upsQuantumViewFaxType1)
        End Get
        Set(ByVal value As String)
            ' Fax types and levels use the same text-to-Integer conversion as the e-mail ones.
            _upsQuantumViewFaxType1 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_FaxType2() As String
        Get
            Return CStr(_upsQuantumViewFaxType2)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxType2 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_FaxLevel1() As String
        Get
            Return CStr(_upsQuantumViewFaxLevel1)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxLevel1 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_FaxLevel2() As String
        Get
            Return CStr(_upsQuantumViewFaxLevel2)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxLevel2 = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_AttnName() As String
        Get
            Return _upsQuantumViewAttnName
        End Get
        Set(ByVal value As String)
            _upsQuantumViewAttnName = value
        End Set
    End Property
    Public Property UPSQV_AttnPhone() As String
        Get
            Return _upsQuantumViewAttnPhoneNumber
        End Get
        Set(ByVal value As String)
            ' The phone is sent as @QVAttnPhone with 25 characters.
            _upsQuantumViewAttnPhoneNumber = value
        End Set
    End Property
    ''' <summary>
    ''' The subject code follows the same text-to-Integer conversion as the Quantum View type and
    ''' level properties.
    ''' </summary>
    Public Property UPSQV_SubjectCode() As String
        Get
            Return CStr(_upsQuantumViewSubjectCode)
        End Get
        Set(ByVal value As String)
            _upsQuantumViewSubjectCode = CType(value, Integer)
        End Set
    End Property
    Public Property UPSQV_ReplyEmail() As String
        Get
            Return _upsQuantumViewReplyEmail
        End Get
        Set(ByVal value As String)
            ' The address is sent as @QVReplyEmail, VarChar(50).
            _upsQuantumViewReplyEmail = value
        End Set
    End Property
    Public Property UPSQV_FailureEmail() As String
        Get
            Return _upsQuantumViewFailureEmail
        End Get
        Set(ByVal value As String)
            ' The address is sent as @QVFailureEmail, VarChar(50).
            _upsQuantumViewFailureEmail = value
        End Set
    End Property
    Public Property UPSQV_LocationID() As String
        Get
            Return _upsQuantumViewLocationID
        End Get
        Set(ByVal value As String)
            ' The value is sent as @QVLocationID with 25 characters. Nothing else in the class
            ' reads it.
            _upsQuantumViewLocationID = value
        End Set
    End Property

    '******************************************************************************************************
    '*****   Property definitions for all UPSTools level properties
    '******************************************************************************************************
    Public Property UPSTools_BSTPaymentType() As Integer
        Get
            Return _upsToolsBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            ' This value is sent as SmallInt @UPSToolsBSTPaymentType, apart from
            ' UPSBilling_PaymentType.
            _upsToolsBSTPaymentType = value
        End Set
    End Property
    Public Property UPSTools_BSTAccountNumber() As String
        Get
            Return _upsToolsBSTAccountNumber
        End Get
        Set(ByVal value As String)
            _upsToolsBSTAccountNumber = value
        End Set
    End Property
    Public Property UPSTools_BSTChargeType() As Integer
        Get
            Return _upsToolsBSTChargeType
        End Get
        Set(ByVal value As Integer)
            ' This value is stored as an Integer and sent as SmallInt @UPSToolsBSTChargeType.
            _upsToolsBSTChargeType = value
        End Set
    End Property
    Public Property UPSTools_BSTCreditCardNumber() As String
        Get
            Return _upsToolsBSTCreditCardNumber
        End Get
        Set(ByVal value As String)
            _upsToolsBSTCreditCardNumber = value
        End Set
    End Property
    Public Property UPSTools_BSTCreditCardExpirationDate() As String
        Get
            Return _upsToolsBSTCreditCardExpirationDate
        End Get
        Set(ByVal value As String)
            ' @UPSToolsBSTCreditCardExpirationDate allows 50 characters, unlike the 12 allowed for
            ' UPSBilling_CreditCardExpirationDate.
            _upsToolsBSTCreditCardExpirationDate = value
        End Set
    End Property
    Public Property UPSTools_BDTPaymentType() As Integer
        Get
            Return _upsToolsBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBDTPaymentType = value
        End Set
    End Property
    Public Property UPSTools_BDTAccountNumber() As String
        Get
            Return _upsToolsBDTAccountNumber
        End Get
        Set(ByVal value As String)
            _upsToolsBDTAccountNumber = value
        End Set
    End Property
    Public Property UPSTools_BSTThirdPartyCountry() As String
        Get
            Return _upsToolsBST3rdPartyCountry
        End Get
        Set(ByVal value As String)
            ' The BST and BDT third-party country and postal code pairs are independent. Setting
            ' one side does not fill the other.
            _upsToolsBST3rdPartyCountry = value
        End Set
    End Property
    Public Property UPSTools_BSTThirdPartyPostalCode() As String
        Get
            Return _upsToolsBST3rdPartyPostalCode
        End Get
        Set(ByVal value As String)
            _upsToolsBST3rdPartyPostalCode = value
        End Set
    End Property
    Public Property UPSTools_BDTThirdPartyCountry() As String
        Get
            Return _upsToolsBDT3rdPartyCountry
        End Get
        Set(ByVal value As String)
            _upsToolsBDT3rdPartyCountry = value
        End Set
    End Property
    Public Property UPSTools_BDTThirdPartyPostalCode() As String
        Get
            Return _upsToolsBDT3rdPartyPostalCode
        End Get
        Set(ByVal value As String)
            _upsToolsBDT3rdPartyPostalCode = value
        End Set
    End Property
    '******************************************************************************************************
    '*****   Property definitions for all Misc level properties
    '******************************************************************************************************
    Public Property Misc_PrefferredCarrier() As Integer
        Get
            ' The field starts at -1, not 0, so -1 is sent as @PreferredCarrier when the caller
            ' never chose a carrier.
            Return _miscPreferredCarrier
        End Get
        Set(ByVal Value As Integer)
            _miscPreferredCarrier = Value
        End Set
    End Property
    Public Property Misc_CODOnlyFlag() As Boolean
        Get
            Return _miscCODOnlyFlag
        End Get
        Set(ByVal Value As Boolean)
            ' This value is sent as @CODFlagOnlyFlag. It and Misc_CODCashOnlyFlag are sent as they
            ' stand, with no rule linking them.
            _miscCODOnlyFlag = Value
        End Set
    End Property
    Public Property Misc_CODCashOnlyFlag() As Boolean
        Get
            Return _miscCODCashOnlyFlag
        End Get
        Set(ByVal Value As Boolean)
            _miscCODCashOnlyFlag = Value
        End Set
    End Property
    Public Property Misc_GlobalEmailFlag() As Boolean
        Get
            Return _miscGlobalEmailFlag
        End Get
        Set(ByVal value As Boolean)
            ' This value is sent as Bit @GlobalEmailFlag. It does not depend on whether
            ' GlobalEmailXML was set.
            _miscGlobalEmailFlag = value
        End Set
    End Property
    Public Property Misc_AttentionEmailFlag() As Boolean
        Get
            Return _miscAttnEmailFlag
        End Get
        Set(ByVal value As Boolean)
            ' This value is sent as Bit @AttnEmailFlag. It does not depend on whether AttnEmailXML
            ' was set.
            _miscAttnEmailFlag = value
        End Set
    End Property
    Public Property Misc_AddressValidated() As Integer
        Get
            Return _miscAddressValidated
        End Get
        Set(ByVal Value As Integer)
            ' This value is sent as SmallInt @AddressValidate.
            _miscAddressValidated = Value
        End Set
    End Property
    Public Property Misc_AddressValidationDate() As String
        Get
            Return _miscAddressValidationDate
        End Get
        Set(ByVal Value As String)
            ' This value is plain text, sent unparsed as @AddressValidateDate, VarChar(25).
            _miscAddressValidationDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Saves this address book entry through sp_Update_Address on a connection opened for this call
    ''' only. It returns True on success, with ShipTo_ID and ShipTo_Number replaced by the
    ''' procedure's outputs. It returns False when the procedure reports failure, with Message set.
    ''' Errors building the connection string, opening the connection or executing the procedure are
    ''' thrown to the caller.
    ''' </summary>
    Public Function UpdateAddressBook() As Boolean
        '******************************************************************************************************
        '* Update Address Book Records                                                                        *
        '*                                                                                                    *
        '* This routine adds or updates the ship-to address record by calling the "sp_Update_Address"         *
        '* stored procedure.                                                                                  *
        '******************************************************************************************************
        Dim connect As SqlConnection = Nothing
        ' Both variables start as Nothing so the Finally block can tell which objects were created
        ' before a failure. If BuildConnectionString throws, neither is disposed because neither
        ' exists yet.
        Dim command As SqlCommand = Nothing

        ' The Catch only rethrows with a bare Throw, which keeps the original stack trace. The Try
        ' is there so the Finally block runs.
        Try
            ' BuildConnectionString either returns True or throws, so its result needs no check.
            Call BuildConnectionString()

            'First make sure we are currently connected to the database.
            connect = New SqlConnection
            ' The connection string is rebuilt on every call, so connection properties changed
            ' between calls take effect on the next save.
            connect.ConnectionString = _connectionString
            ' A server or login failure throws here and reaches the caller. The Finally block then
            ' closes and disposes the connection object, which was already created.
            connect.Open()

            'Build the command object with the stored procedure wrapper.
            command = New SqlCommand("sp_Update_Address", connect)
            ' With a stored procedure, SqlClient matches parameters by name, so each name below
            ' must match a parameter of sp_Update_Address.
            command.CommandType = CommandType.StoredProcedure

            'Reset all parameters sent to the SQL Server to adjust for the US Territory Logic.
            Call TestForUSTerritory()

            ' This runs after TestForUSTerritory, because the territory rewrite can change the
            ' country text. Each limit matches the size of the parameter declared below, so a
            ' change to one must be made to both. For example, a 35-character ship-to number keeps
            ' only its first 30 characters. The truncation changes the fields themselves, so the
            ' properties show the shortened values afterwards, whether or not the save succeeds.
            If _shipToNumber.Length > 30 Then _shipToNumber = _shipToNumber.Substring(0, 30)
            ' The fields in this first group need no Nothing check. They start as empty text, and
            ' their setters throw on Nothing before storing.
            If _shipToName.Length > 50 Then _shipToName = _shipToName.Substring(0, 50)
            If _shipToAddress1.Length > 50 Then _shipToAddress1 = _shipToAddress1.Substring(0, 50)
            If _shipToAddress2.Length > 50 Then _shipToAddress2 = _shipToAddress2.Substring(0, 50)
            If _shipToAddress3.Length > 50 Then _shipToAddress3 = _shipToAddress3.Substring(0, 50)
            If _shipToCity.Length > 50 Then _shipToCity = _shipToCity.Substring(0, 50)
            ' The state is cut after TestForUSTerritory has read it, so the territory match uses
            ' the full, untruncated state text.
            If _shipToState.Length > 50 Then _shipToState = _shipToState.Substring(0, 50)
            ' Zip codes keep at most 10 characters. For example, "12345-67890" becomes
            ' "12345-6789".
            If _shipToZipCode.Length > 10 Then _shipToZipCode = _shipToZipCode.Substring(0, 10)
            ' The attention name shares the 50-character limit of the name and address lines.
            If _shipToAttentionName.Length > 50 Then _shipToAttentionName = _shipToAttentionName.Substring(0, 50)
            If _shipToCountry.Length > 50 Then _shipToCountry = _shipToCountry.Substring(0, 50)
            ' The phone, extension, fax, tax ID and available-to name setters accept Nothing
            ' without conversion. Nothing is replaced with empty text here before their Length is
            ' read.
            If _shipToPhoneNumber Is Nothing Then _shipToPhoneNumber = String.Empty
            If _shipToPhoneExtension Is Nothing Then _shipToPhoneExtension = String.Empty
            If _shipToFaxNumber Is Nothing Then _shipToFaxNumber = String.Empty
            If _shipToTaxID Is Nothing Then _shipToTaxID = String.Empty
            If _shipToAvailToName Is Nothing Then _shipToAvailToName = String.Empty
            ' Phone, extension and fax each keep 25 characters. For example, a 30-character phone
            ' number loses its last 5.
            If _shipToPhoneNumber.Length > 25 Then _shipToPhoneNumber = _shipToPhoneNumber.Substring(0, 25)
            If _shipToPhoneExtension.Length > 25 Then _shipToPhoneExtension = _shipToPhoneExtension.Substring(0, 25)
            If _shipToFaxNumber.Length > 25 Then _shipToFaxNumber = _shipToFaxNumber.Substring(0, 25)
            ' For example, an 18-character tax ID keeps its first 15.
            If _shipToTaxID.Length > 15 Then _shipToTaxID = _shipToTaxID.Substring(0, 15)
            ' The "G2Public" default is 8 characters, so only a caller-set value can be cut here.
            If _shipToAvailToName.Length > 50 Then _shipToAvailToName = _shipToAvailToName.Substring(0, 50)

            'Get the input and output params on the call.
            With command.Parameters
                ' The return code read after execution comes from this parameter.
                .Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue
                .Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("@ShipToNumber", SqlDbType.VarChar, 30).Direction = ParameterDirection.Input
                .Add("@ShipToName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToAddress1", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToAddress2", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToAddress3", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToCity", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToState", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToZipCode", SqlDbType.VarChar, 10).Direction = ParameterDirection.Input
                .Add("@ShipToAttnName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                ' Bit parameters take the Boolean fields directly, so True goes out as 1 and False
                ' as 0.
                .Add("@ShipToResidentialFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@OrderDownloadFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ShipToPhone", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@ShipToPhoneExt", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@ShipToFax", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@ShipToTaxID", SqlDbType.VarChar, 15).Direction = ParameterDirection.Input
                .Add("@CompanyID", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("@AvailableToName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input

                ' The DHL text parameters all allow 50 characters, and their type codes are
                ' SmallInt.
                .Add("@DHLBSTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBSTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBDTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTChargeCard", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                ' @DHLBDTChargeCardType is fed from the DHLBilling_BDTChargeType property.
                .Add("@DHLBDTChargeCardType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBDTCardApproval", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTCardExpiration", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBSTDomesticPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBSTDomesticAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input

                ' These FedEx billing parameters carry no carrier prefix, unlike the @FX ones that
                ' follow.
                .Add("@BSTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@BSTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@BST3rdCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@BDTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@BDTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@BDT3rdCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                ' @FXCreditCardNumber allows 50 characters, while @UPSCreditCardNum allows 25.
                .Add("@FXCreditCardNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXCreditCardExpire", SqlDbType.VarChar, 10).Direction = ParameterDirection.Input
                .Add("@FXCreditCardType", SqlDbType.VarChar, 5).Direction = ParameterDirection.Input

                .Add("@ReleaseFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ReleaseNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipAlert", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@FXSenderEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXRecipientEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXOtherEmail1", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXOtherEmail2", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXEmailMsg", SqlDbType.VarChar, 120).Direction = ParameterDirection.Input

                .Add("@UPSVerbalConfirmName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSVerbalConfirmPhone", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSAddrValid", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                ' @UPSAddrValidDate and @AddressValidateDate both take their dates as 25-character
                ' text.
                .Add("@UPSAddrValidDate", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                .Add("@UPSPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSChargeType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSCreditCardNum", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSCreditExpire", SqlDbType.VarChar, 12).Direction = ParameterDirection.Input
                .Add("@UPSAccountNumber", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSThirdPartyNumber", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSTaxID", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                ' Quantum View has five e-mail slots and two fax slots, and each slot has its own
                ' type and level parameter.
                .Add("@QVEmail1", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail2", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail3", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail4", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail5", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmailType1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType3", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType4", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType5", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel3", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel4", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel5", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFax1", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVFax2", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVFaxType1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFaxType2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFaxLevel1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFaxLevel2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVAttnName", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVAttnPhone", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVSubjectCode", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVReplyEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVFailureEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVLocationID", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                .Add("@UPSToolsBSTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTChargeType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTCreditCardNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTCreditCardExpirationDate", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBST3rdPartyCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBST3rdPartyPostalCode", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDT3rdPartyCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDT3rdPartyPostalCode", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input

                ' The field's default of -1 fits this signed SmallInt parameter.
                .Add("@PreferredCarrier", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                ' The parameter name @CODFlagOnlyFlag differs from the property name
                ' Misc_CODOnlyFlag.
                .Add("@CODFlagOnlyFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@CODCashOnlyFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@GlobalEmailFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AttnEmailFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AddressValidate", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@AddressValidateDate", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                .Add("@FromODLFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                ' Each XML document travels in a VarChar of at most 8000 characters.
                .Add("@EmailXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input
                .Add("@AttnXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input
                .Add("@AttnPhoneXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input
                .Add("@AttnEmailXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input

                ' Output values can be read only after ExecuteNonQuery has finished. @OutShipToID
                ' and @OutShipToNumber are read only on success.
                .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
                ' CLng after execution widens this Int output into the Int64 _shipToID.
                .Add("@OutShipToID", SqlDbType.Int).Direction = ParameterDirection.Output
                ' The output number has the same 30-character size as the input number, so the
                ' returned value fits the same limit.
                .Add("@OutShipToNumber", SqlDbType.VarChar, 30).Direction = ParameterDirection.Output

            End With

            'Create the Command object and get the values from the object's public properties.
            With command
                ' Parameters are looked up by name, so each name here must match one added above.
                ' An unknown name throws before the procedure runs.
                .Parameters("@ShipToID").Value = _shipToID
                ' The values below are read after truncation and the territory rewrite, so they
                ' match what the properties return after the call.
                .Parameters("@ShipToNumber").Value = _shipToNumber
                .Parameters("@ShipToName").Value = _shipToName
                .Parameters("@ShipToAddress1").Value = _shipToAddress1
                .Parameters("@ShipToAddress2").Value = _shipToAddress2
                .Parameters("@ShipToAddress3").Value = _shipToAddress3
                .Parameters("@ShipToCity").Value = _shipToCity
                .Parameters("@ShipToState").Value = _shipToState
                .Parameters("@ShipToZipCode").Value = _shipToZipCode
                .Parameters("@ShipToAttnName").Value = _shipToAttentionName
                .Parameters("@ShipToCountry").Value = _shipToCountry
                .Parameters("@ShipToResidentialFlag").Value = _shipToResidentialFlag
                .Parameters("@OrderDownloadFlag").Value = _shipToOrderDownloadFlag
                .Parameters("@ShipToPhone").Value = _shipToPhoneNumber
                .Parameters("@ShipToPhoneExt").Value = _shipToPhoneExtension
                .Parameters("@ShipToFax").Value = _shipToFaxNumber
                .Parameters("@ShipToTaxID").Value = _shipToTaxID
                .Parameters("@CompanyID").Value = _shipToCompanyID
                .Parameters("@AvailableToName").Value = _shipToAvailToName

                .Parameters("@DHLBSTPaymentType").Value = _dhlBillingBSTPaymentType
                .Parameters("@DHLBSTAccountNumber").Value = _dhlBillingBSTAccountNumber
                .Parameters("@DHLBDTPaymentType").Value = _dhlBillingBDTPaymentType
                .Parameters("@DHLBDTAccountNumber").Value = _dhlBillingBDTAccountNumber
                .Parameters("@DHLBDTChargeCard").Value = _dhlBillingBDTChargeCard
                .Parameters("@DHLBDTChargeCardType").Value = _dhlBillingBDTChargeType
                .Parameters("@DHLBDTCardApproval").Value = _dhlBillingBDTChargeApprovalNumber
                .Parameters("@DHLBDTCardExpiration").Value = _dhlBillingBDTChargeExpirationDate
                .Parameters("@DHLBSTDomesticPaymentType").Value = _dhlBillingDomesticPaymentType
                .Parameters("@DHLBSTDomesticAccountNumber").Value = _dhlBillingDomesticAccountNumber

                .Parameters("@BSTPaymentType").Value = _fedexBillingBSTPaymentType
                .Parameters("@BSTAccountNumber").Value = _fedexBillingBSTAccountNumber
                .Parameters("@BST3rdCountry").Value = _fedexBillingBST3rdPartyCountry
                .Parameters("@BDTPaymentType").Value = _fedexBillingBDTPaymentType
                .Parameters("@BDTAccountNumber").Value = _fedexBillingBDTAccountNumber
                .Parameters("@BDT3rdCountry").Value = _fedexBillingBDT3rdPartyCountry
                .Parameters("@FXCreditCardNumber").Value = _fedexBillingCreditCardNumber
                .Parameters("@FXCreditCardExpire").Value = _fedexBillingCreditCardExpirationDate
                .Parameters("@FXCreditCardType").Value = _fedexBillingCreditCardType

                .Parameters("@ReleaseFlag").Value = _fedexEmailReleaseFlag
                .Parameters("@ReleaseNumber").Value = _fedexEmailReleaseNumber
                .Parameters("@ShipAlert").Value = _fedexEmailShipAlertFlag
                .Parameters("@FXSenderEmail").Value = _fedexEmailSenderEmail
                .Parameters("@FXRecipientEmail").Value = _fedexEmailRecipientEmail
                .Parameters("@FXOtherEmail1").Value = _fedexEmailOtherEmail1
                .Parameters("@FXOtherEmail2").Value = _fedexEmailOtherEmail2
                .Parameters("@FXEmailMsg").Value = _fedexEmailEmailMessage

                .Parameters("@UPSVerbalConfirmName").Value = _upsMiscVerbalConfirmationName
                .Parameters("@UPSVerbalConfirmPhone").Value = _upsMiscVerbalConfirmationPhoneNumber
                .Parameters("@UPSAddrValid").Value = _upsMiscAddressValidationStatus
                .Parameters("@UPSAddrValidDate").Value = _upsMiscAddressValidationDate

                .Parameters("@UPSPaymentType").Value = _upsBillingPaymentType
                .Parameters("@UPSChargeType").Value = _upsBillingChargeType
                .Parameters("@UPSCreditCardNum").Value = _upsBillingCreditCardNumber
                .Parameters("@UPSCreditExpire").Value = _upsBillingCreditCardExpirationDate
                .Parameters("@UPSAccountNumber").Value = _upsBillingAccountNumber
                .Parameters("@UPSThirdPartyNumber").Value = _upsBillingThirdPartyBillingNumber
                .Parameters("@UPSTaxID").Value = _upsBillingTaxID

                .Parameters("@QVEmail1").Value = _upsQuantumViewEmail1
                .Parameters("@QVEmail2").Value = _upsQuantumViewEmail2
                .Parameters("@QVEmail3").Value = _upsQuantumViewEmail3
                .Parameters("@QVEmail4").Value = _upsQuantumViewEmail4
                .Parameters("@QVEmail5").Value = _upsQuantumViewEmail5
                ' These Integer fields were filled by converting text in the UPSQV properties.
                ' They are assigned as Integers to SmallInt parameters.
                .Parameters("@QVEmailType1").Value = _upsQuantumViewEmailType1
                .Parameters("@QVEmailType2").Value = _upsQuantumViewEmailType2
                .Parameters("@QVEmailType3").Value = _upsQuantumViewEmailType3
                .Parameters("@QVEmailType4").Value = _upsQuantumViewEmailType4
                .Parameters("@QVEmailType5").Value = _upsQuantumViewEmailType5
                .Parameters("@QVEmailLevel1").Value = _upsQuantumViewEmailLevel1
                .Parameters("@QVEmailLevel2").Value = _upsQuantumViewEmailLevel2
                .Parameters("@QVEmailLevel3").Value = _upsQuantumViewEmailLevel3
                .Parameters("@QVEmailLevel4").Value = _upsQuantumViewEmailLevel4
                .Parameters("@QVEmailLevel5").Value = _upsQuantumViewEmailLevel5
                .Parameters("@QVFax1").Value = _upsQuantumViewFax1
                .Parameters("@QVFax2").Value = _upsQuantumViewFax2
                .Parameters("@QVFaxType1").Value = _upsQuantumViewFaxType1
                .Parameters("@QVFaxType2").Value = _upsQuantumViewFaxType2
                .Parameters("@QVFaxLevel1").Value = _upsQuantumViewFaxLevel1
                .Parameters("@QVFaxLevel2").Value = _upsQuantumViewFaxLevel2
                .Parameters("@QVAttnName").Value = _upsQuantumViewAttnName
                .Parameters("@QVAttnPhone").Value = _upsQuantumViewAttnPhoneNumber
                .Parameters("@QVSubjectCode").Value = _upsQuantumViewSubjectCode
                .Parameters("@QVReplyEmail").Value = _upsQuantumViewReplyEmail
                .Parameters("@QVFailureEmail").Value = _upsQuantumViewFailureEmail
                .Parameters("@QVLocationID").Value = _upsQuantumViewLocationID

                .Parameters("@UPSToolsBSTPaymentType").Value = _upsToolsBSTPaymentType
                .Parameters("@UPSToolsBSTAccountNumber").Value = _upsToolsBSTAccountNumber
                .Parameters("@UPSToolsBSTChargeType").Value = _upsToolsBSTChargeType
                .Parameters("@UPSToolsBSTCreditCardNumber").Value = _upsToolsBSTCreditCardNumber
                .Parameters("@UPSToolsBSTCreditCardExpirationDate").Value = _upsToolsBSTCreditCardExpirationDate
                .Parameters("@UPSToolsBDTPaymentType").Value = _upsToolsBDTPaymentType
                .Parameters("@UPSToolsBDTAccountNumber").Value = _upsToolsBDTAccountNumber
                .Parameters("@UPSToolsBST3rdPartyCountry").Value = _upsToolsBST3rdPartyCountry
                .Parameters("@UPSToolsBST3rdPartyPostalCode").Value = _upsToolsBST3rdPartyPostalCode
                .Parameters("@UPSToolsBDT3rdPartyCountry").Value = _upsToolsBDT3rdPartyCountry
                .Parameters("@UPSToolsBDT3rdPartyPostalCode").Value = _upsToolsBDT3rdPartyPostalCode

                .Parameters("@PreferredCarrier").Value = _miscPreferredCarrier
                .Parameters("@CODFlagOnlyFlag").Value = _miscCODOnlyFlag
                .Parameters("@CODCashOnlyFlag").Value = _miscCODCashOnlyFlag
                .Parameters("@GlobalEmailFlag").Value = _miscGlobalEmailFlag
                .Parameters("@AttnEmailFlag").Value = _miscAttnEmailFlag
                .Parameters("@AddressValidate").Value = _miscAddressValidated
                .Parameters("@AddressValidateDate").Value = _miscAddressValidationDate

                ' _odlFlag comes from the OrderDownloadFlag property, not from
                ' ShipTo_OrderDownloadFlag.
                .Parameters("@FromODLFlag").Value = _odlFlag
                .Parameters("@EmailXMLdoc").Value = _gEmailXML
                .Parameters("@AttnXMLdoc").Value = _attnXML
                .Parameters("@AttnPhoneXMLdoc").Value = _attnPhXML
                .Parameters("@AttnEmailXMLdoc").Value = _attnEmailXML


            End With

            'Execute the Stored Procedure
            command.ExecuteNonQuery()

            ' Only a positive return code from sp_Update_Address counts as failure. Zero or a
            ' negative value falls through to reading the output parameters as a success.
            If command.Parameters("RETURN_VALUE").Value > 0 Then
                ' @Message may carry several parts joined by '^', and only the text before the
                ' first '^' is kept. For example, "Ship-to exists^extra" becomes "Ship-to exists".
                ' A null @Message gives an empty message, because DBNull converts to an empty
                ' string.
                Dim temp() As String = command.Parameters("@Message").Value.ToString.Split(CChar("^"))
                ' Split always returns at least one element, so temp(0) exists even for empty
                ' text, because "" splits into a single empty string.
                _message = temp(0)
                ' On failure the output ID and number are not read. The object keeps the values it
                ' sent, including any territory rewrite and truncation made before the call.
                Return False
            End If

            'Repack all new data into the object.
            _shipToID = CLng(command.Parameters("@OutShipToID").Value)
            ' The returned number replaces the one sent, so the caller sees the procedure's value
            ' rather than the truncated input.
            _shipToNumber = CStr(command.Parameters("@OutShipToNumber").Value)

            Return True
        Catch ex As Exception
            'Pass back to the calling routine.
            Throw
        Finally
            ' This runs on every path, including the early Return False and thrown exceptions, so
            ' the command and connection are always released.
            If Not command Is Nothing Then
                ' The command is disposed before the connection is closed.
                command.Dispose()
                command = Nothing
            End If

            If Not connect Is Nothing Then
                ' Close is called before Dispose. With SqlClient's default pooling, closing hands
                ' the physical connection back to the pool.
                connect.Close()
                connect.Dispose()
                connect = Nothing
            End If
        End Try
    End Function


End Class
