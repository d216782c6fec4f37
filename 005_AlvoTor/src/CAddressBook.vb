' Holds one address-book entry in memory, moves it to and from the database, and provides shared
' format checks for postal codes, state codes, email addresses and phone numbers. A constructor
' that takes a connection path opens `CData` and then creates the three contact collections; a
' `FindAddressBookRecord` overload loads the main row into the backing fields. Loading then fills
' the attention details, the per-attention emails and the global emails. `SaveAddressBookRecord`
' passes the object and its collections back to `CData`. The Shared validators need no instance or
' connection.
Imports System.Text
Imports System.Text.RegularExpressions

Public Class CAddressBook

#Region "Class Variables"

    ''' <summary>
    ''' Database gateway used by every query, save and delete. It stays Nothing when the
    ''' parameterless constructor is used, so on such an instance only the properties and the Shared
    ''' validators can be used.
    ''' </summary>
    Private _localData As AlvoTor.CData = Nothing
    ''' <summary>
    ''' Per-class log4net logger. Every method logs its failures here; many of them then return a
    ''' default value instead of rethrowing.
    ''' </summary>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AlvoTor.CAddressBook))

#End Region

#Region "Property Declarations"

    ' Attention Detail collection
    Private _attnDetail As ArrayList = Nothing
    ''' <summary>
    ''' Each element is a String(3) array for one attention row: name, phone number, phone
    ''' extension, fax number. The loaders append to it in name order, and an element's position is
    ''' the key used in AttnEmail.
    ''' </summary>
    Public Property AttnDetail() As ArrayList
        Get
            Return _attnDetail
        End Get
        Set(ByVal value As ArrayList)
            _attnDetail = value
        End Set
    End Property

    ' Attention Email collection
    Private _attnEmail As Hashtable = Nothing
    ''' <summary>
    ''' Keyed by the Integer position of an attention in AttnDetail. Each value is an ArrayList of
    ''' String(1) arrays {email address, event code}, or Nothing when that attention has no emails.
    ''' AttnDetail and AttnEmail must therefore be replaced together, or the keys stop lining up.
    ''' </summary>
    Public Property AttnEmail() As Hashtable
        Get
            Return _attnEmail
        End Get
        Set(ByVal value As Hashtable)
            _attnEmail = value
        End Set
    End Property

    ' Global Email collection
    Private _globalEmail As ArrayList = Nothing
    ''' <summary>
    ''' Each element is a String(2) array {contact name, email address, event code}. The rows are
    ''' added in contact-name order.
    ''' </summary>
    Public Property GlobalEmail() As ArrayList
        Get
            Return _globalEmail
        End Get
        Set(ByVal value As ArrayList)
            _globalEmail = value
        End Set
    End Property

    ' Ship To ID
    Private _shipToID As Long = 0
    Public Property ShipTo_ID() As Long
        Get
            Return _shipToID
        End Get
        Set(ByVal value As Long)
            _shipToID = value
        End Set
    End Property

    ' Ship To Number
    Private _shipToNumber As String = ""
    ''' <summary>
    ''' The setter upper-cases its input, so assigning Nothing throws a NullReferenceException.
    ''' Values the loaders read from the database go straight into the backing field and keep their
    ''' stored casing.
    ''' </summary>
    Public Property ShipTo_Number() As String
        Get
            Return _shipToNumber
        End Get
        Set(ByVal value As String)
            _shipToNumber = value.ToUpper
        End Set
    End Property
    ' Ship To Name
    Private _shipToName As String = ""
    Public Property ShipTo_Name() As String
        Get
            Return _shipToName
        End Get
        Set(ByVal value As String)
            _shipToName = value.ToUpper
        End Set
    End Property
    ' Ship To Address 1
    Private _shipToAddress1 As String = ""
    Public Property ShipTo_Address1() As String
        Get
            Return _shipToAddress1
        End Get
        Set(ByVal value As String)
            _shipToAddress1 = value.ToUpper
        End Set
    End Property
    ' Ship To Address 2
    Private _shipToAddress2 As String = ""
    Public Property ShipTo_Address2() As String
        Get
            Return _shipToAddress2
        End Get
        Set(ByVal value As String)
            _shipToAddress2 = value.ToUpper
        End Set
    End Property
    ' Ship To Address 3
    Private _shipToAddress3 As String = ""
    Public Property ShipTo_Address3() As String
        Get
            Return _shipToAddress3
        End Get
        Set(ByVal value As String)
            _shipToAddress3 = value.ToUpper
        End Set
    End Property
    ' Ship To City
    Private _shipToCity As String = ""
    Public Property ShipTo_City() As String
        Get
            Return _shipToCity
        End Get
        Set(ByVal value As String)
            _shipToCity = value.ToUpper
        End Set
    End Property
    ' Ship To State
    Private _shipToState As String = ""
    Public Property ShipTo_State() As String
        Get
            Return _shipToState
        End Get
        Set(ByVal value As String)
            _shipToState = value.ToUpper
        End Set
    End Property
    ' Ship To Zip Code
    Private _shipToZipCode As String = ""
    Public Property ShipTo_ZipCode() As String
        Get
            Return _shipToZipCode
        End Get
        Set(ByVal value As String)
            _shipToZipCode = value.ToUpper
        End Set
    End Property
    ' Ship To Contact Name
    Private _shipToAttentionName As String = ""
    Public Property ShipTo_AttentionName() As String
        Get
            Return _shipToAttentionName
        End Get
        Set(ByVal value As String)
            _shipToAttentionName = value.ToUpper
        End Set
    End Property
    ' Ship To Country
    Private _shipToCountry As String = ""
    Public Property ShipTo_Country() As String
        Get
            Return _shipToCountry
        End Get
        Set(ByVal value As String)
            _shipToCountry = value.ToUpper
        End Set
    End Property
    ' Ship To Residential Flag
    Private _shipToResidentialFlag As Boolean = False
    Public Property ShipTo_ResidentialFlag() As Boolean
        Get
            Return _shipToResidentialFlag
        End Get
        Set(ByVal value As Boolean)
            _shipToResidentialFlag = value
        End Set
    End Property
    ' Ship To Order Download Flag
    Private _shipToOrderDownloadFlag As Boolean = False
    Public Property ShipTo_OrderDownloadFlag() As Boolean
        Get
            Return _shipToOrderDownloadFlag
        End Get
        Set(ByVal value As Boolean)
            _shipToOrderDownloadFlag = value
        End Set
    End Property
    ' Ship To Phone Number
    Private _shipToPhoneNumber As String = ""
    ''' <summary>
    ''' Unlike the name and address fields above, the phone, fax and tax values are stored exactly
    ''' as given, with no upper-casing.
    ''' </summary>
    Public Property ShipTo_PhoneNumber() As String
        Get
            Return _shipToPhoneNumber
        End Get
        Set(ByVal value As String)
            _shipToPhoneNumber = value
        End Set
    End Property
    ' Ship To Phone Extension
    Private _shipToPhoneExtension As String = ""
    Public Property ShipTo_PhoneExtension() As String
        Get
            Return _shipToPhoneExtension
        End Get
        Set(ByVal value As String)
            _shipToPhoneExtension = value
        End Set
    End Property
    ' Ship To Fax Number
    Private _shipToFaxNumber As String = ""
    Public Property ShipTo_FaxNumber() As String
        Get
            Return _shipToFaxNumber
        End Get
        Set(ByVal value As String)
            _shipToFaxNumber = value
        End Set
    End Property
    ' Ship To Tax ID
    Private _shipToTaxID As String = ""
    Public Property ShipTo_TaxID() As String
        Get
            Return _shipToTaxID
        End Get
        Set(ByVal value As String)
            _shipToTaxID = value
        End Set
    End Property
    ' Ship To Company
    Private _shipToCompanyID As Integer = 0
    Public Property ShipTo_CompanyID() As Integer
        Get
            Return _shipToCompanyID
        End Get
        Set(ByVal value As Integer)
            _shipToCompanyID = value
        End Set
    End Property
    ' Available To User Name
    Private _shipToAvailToName As String = "G2Public"
    Public Property ShipTo_AvailableToName() As String
        Get
            Return _shipToAvailToName
        End Get
        Set(ByVal value As String)
            _shipToAvailToName = value
        End Set
    End Property

    ' DHL Billing - BST Payment Type
    Private _dhlBillingBSTPaymentType As Integer = 0
    Public Property DHLBilling_BSTPaymentType() As Integer
        Get
            Return _dhlBillingBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBSTPaymentType = value
        End Set
    End Property
    ' DHL Billing - BST Account Number
    Private _dhlBillingBSTAccountNumber As String = ""
    Public Property DHLBilling_BSTAccountNumber() As String
        Get
            Return _dhlBillingBSTAccountNumber
        End Get
        Set(ByVal value As String)
            _dhlBillingBSTAccountNumber = value
        End Set
    End Property
    ' DHL Billing - BDT Payment Type
    Private _dhlBillingBDTPaymentType As Integer = 0
    Public Property DHLBilling_BDTPaymentType() As Integer
        Get
            Return _dhlBillingBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBDTPaymentType = value
        End Set
    End Property
    ' DHL Billing - BDT Account Number
    Private _dhlBillingBDTAccountNumber As String = ""
    Public Property DHLBilling_BDTAccountNumber() As String
        Get
            Return _dhlBillingBDTAccountNumber
        End Get
        Set(ByVal value As String)
            _dhlBillingBDTAccountNumber = value
        End Set
    End Property
    ' DHL Billing - BDT Charge Card
    Private _dhlBillingBDTChargeCard As String = ""
    Public Property DHLBilling_BDTChargeCard() As String
        Get
            Return _dhlBillingBDTChargeCard
        End Get
        Set(ByVal value As String)
            _dhlBillingBDTChargeCard = value
        End Set
    End Property
    ' DHL Billing - BDT Type
    Private _dhlBillingBDTChargeType As Integer = 0
    Public Property DHLBilling_BDTChargeType() As Integer
        Get
            Return _dhlBillingBDTChargeType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBDTChargeType = value
        End Set
    End Property
    ' DHL Billing - BDT Approval Number
    Private _dhlBillingBDTChargeApprovalNumber As String = ""
    Public Property DHLBilling_BDTChargeApprovalNumber() As String
        Get
            Return _dhlBillingBDTChargeApprovalNumber
        End Get
        Set(ByVal value As String)
            _dhlBillingBDTChargeApprovalNumber = value
        End Set
    End Property
    ' DHL Billing - BDT Expiration Date
    Private _dhlBillingBDTChargeExpirationDate As String = ""
    Public Property DHLBilling_BDTChargeExpirationDate() As String
        Get
            Return _dhlBillingBDTChargeExpirationDate
        End Get
        Set(ByVal value As String)
            _dhlBillingBDTChargeExpirationDate = value
        End Set
    End Property
    ' DHL Billing - Domestic Payment Type
    Private _dhlBillingDomesticPaymentType As Integer = 0
    Public Property DHLBilling_DomesticPaymentType() As Integer
        Get
            Return _dhlBillingDomesticPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingDomesticPaymentType = value
        End Set
    End Property
    ' DHL Billing - Domestic Account Number
    Private _dhlBillingDomesticAccountNumber As String = ""
    Public Property DHLBilling_DomesticAccountNumber() As String
        Get
            Return _dhlBillingDomesticAccountNumber
        End Get
        Set(ByVal value As String)
            _dhlBillingDomesticAccountNumber = value
        End Set
    End Property

    ' Fedex Billing - BST Payment Type
    Private _fedexBillingBSTPaymentType As Integer = 0
    Public Property FedexBilling_BSTPaymentType() As Integer
        Get
            Return _fedexBillingBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _fedexBillingBSTPaymentType = value
        End Set
    End Property
    ' Fedex Billing - BST Account Number
    Private _fedexBillingBSTAccountNumber As String = ""
    Public Property FedexBilling_BSTAccountNumber() As String
        Get
            Return _fedexBillingBSTAccountNumber
        End Get
        Set(ByVal value As String)
            _fedexBillingBSTAccountNumber = value
        End Set
    End Property
    ' Fedex Billing - BST 3rd Party Country
    Private _fedexBillingBST3rdPartyCountry As String = ""
    Public Property FedexBilling_BST3rdPartyCountry() As String
        Get
            Return _fedexBillingBST3rdPartyCountry
        End Get
        Set(ByVal value As String)
            _fedexBillingBST3rdPartyCountry = value
        End Set
    End Property
    ' Fedex Billing - BDT Payment Type
    Private _fedexBillingBDTPaymentType As Integer = 0
    Public Property FedexBilling_BDTPaymentType() As Integer
        Get
            Return _fedexBillingBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _fedexBillingBDTPaymentType = value
        End Set
    End Property
    ' Fedex Billing - BDT Account Number
    Private _fedexBillingBDTAccountNumber As String = ""
    Public Property FedexBilling_BDTAccountNumber() As String
        Get
            Return _fedexBillingBDTAccountNumber
        End Get
        Set(ByVal value As String)
            _fedexBillingBDTAccountNumber = value
        End Set
    End Property
    ' Fedex Billing - BDT 3rd Party Country
    Private _fedexBillingBDT3rdPartyCountry As String = ""
    Public Property FedexBilling_BDT3rdPartyCountry() As String
        Get
            Return _fedexBillingBDT3rdPartyCountry
        End Get
        Set(ByVal value As String)
            _fedexBillingBDT3rdPartyCountry = value
        End Set
    End Property
    ' Fedex Billing - Credit Card Number
    Private _fedexBillingCreditCardNumber As String = ""
    Public Property FedexBilling_CreditCardNumber() As String
        Get
            Return _fedexBillingCreditCardNumber
        End Get
        Set(ByVal value As String)
            _fedexBillingCreditCardNumber = value
        End Set
    End Property
    ' Fedex Billing - Credit Card Expiration Date
    Private _fedexBillingCreditCardExpirationDate As String = ""
    Public Property FedexBilling_CreditCardExpirationDate() As String
        Get
            Return _fedexBillingCreditCardExpirationDate
        End Get
        Set(ByVal value As String)
            _fedexBillingCreditCardExpirationDate = value
        End Set
    End Property
    ' Fedex Billing - Credit Card Type
    Private _fedexBillingCreditCardType As String = ""
    Public Property FedexBilling_CreditCardType() As String
        Get
            Return _fedexBillingCreditCardType
        End Get
        Set(ByVal value As String)
            _fedexBillingCreditCardType = value
        End Set
    End Property

    ' Fedex Email Release Flag
    Private _fedexEmailReleaseFlag As Boolean = False
    Public Property FedExEmail_ReleaseFlag() As Boolean
        Get
            Return _fedexEmailReleaseFlag
        End Get
        Set(ByVal value As Boolean)
            _fedexEmailReleaseFlag = value
        End Set
    End Property
    ' Fedex Email Release Number
    Private _fedexEmailReleaseNumber As String = ""
    Public Property FedExEmail_ReleaseNumber() As String
        Get
            Return _fedexEmailReleaseNumber
        End Get
        Set(ByVal value As String)
            _fedexEmailReleaseNumber = value
        End Set
    End Property
    ' Fedex Email Charge Flag
    Private _fedexEmailShipAlertFlag As Boolean = False
    Public Property FedExEmail_ShipAlertFlag() As Boolean
        Get
            Return _fedexEmailShipAlertFlag
        End Get
        Set(ByVal value As Boolean)
            _fedexEmailShipAlertFlag = value
        End Set
    End Property
    ' Fedex Email Sender Email
    Private _fedexEmailSenderEmail As String = ""
    Public Property FedExEmail_SenderEmail() As String
        Get
            Return _fedexEmailSenderEmail
        End Get
        Set(ByVal value As String)
            _fedexEmailSenderEmail = value
        End Set
    End Property
    ' Fedex Email Recipient Email
    Private _fedexEmailRecipientEmail As String = ""
    Public Property FedExEmail_RecipientEmail() As String
        Get
            Return _fedexEmailRecipientEmail
        End Get
        Set(ByVal value As String)
            _fedexEmailRecipientEmail = value
        End Set
    End Property
    ' Fedex Email Other Email 1
    Private _fedexEmailOtherEmail1 As String = ""
    Public Property FedExEmail_OtherEmail1() As String
        Get
            Return _fedexEmailOtherEmail1
        End Get
        Set(ByVal value As String)
            _fedexEmailOtherEmail1 = value
        End Set
    End Property
    ' Fedex Email Other Email 2
    Private _fedexEmailOtherEmail2 As String = ""
    Public Property FedExEmail_OtherEmail2() As String
        Get
            Return _fedexEmailOtherEmail2
        End Get
        Set(ByVal value As String)
            _fedexEmailOtherEmail2 = value
        End Set
    End Property
    ' Fedex Email Message
    Private _fedexEmailEmailMessage As String = ""
    Public Property FedExEmail_EmailMessage() As String
        Get
            Return _fedexEmailEmailMessage
        End Get
        Set(ByVal value As String)
            _fedexEmailEmailMessage = value
        End Set
    End Property

    ' UPS Verbal Confirmation Name
    Private _upsMiscVerbalConfirmationName As String = ""
    Public Property UPSMisc_VerbalConfirmationName() As String
        Get
            Return _upsMiscVerbalConfirmationName
        End Get
        Set(ByVal value As String)
            _upsMiscVerbalConfirmationName = value
        End Set
    End Property
    ' UPS Verbal Confirmation Phone Number
    Private _upsMiscVerbalConfirmationPhoneNumber As String = ""
    Public Property UPSMisc_VerbalConfirmationPhone() As String
        Get
            Return _upsMiscVerbalConfirmationPhoneNumber
        End Get
        Set(ByVal value As String)
            _upsMiscVerbalConfirmationPhoneNumber = value
        End Set
    End Property
    ' UPS Address Validation Status
    Private _upsMiscAddressValidationStatus As Integer = 0
    Public Property UPSMisc_AddressValidationStatus() As Integer
        Get
            Return _upsMiscAddressValidationStatus
        End Get
        Set(ByVal value As Integer)
            _upsMiscAddressValidationStatus = value
        End Set
    End Property
    ' UPS Address Validation Date
    Private _upsMiscAddressValidationDate As String = ""
    Public Property UPSMisc_AddrssValidationDate() As String
        Get
            Return _upsMiscAddressValidationDate
        End Get
        Set(ByVal value As String)
            _upsMiscAddressValidationDate = value
        End Set
    End Property

    ' UPS Billing Payment Type
    Private _upsBillingPaymentType As Integer = 0
    Public Property UPSBilling_PaymentType() As Integer
        Get
            Return _upsBillingPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsBillingPaymentType = value
        End Set
    End Property
    ' UPS Billing Charge Type
    Private _upsBillingChargeType As Integer = 0
    Public Property UPSBilling_ChargeType() As Integer
        Get
            Return _upsBillingChargeType
        End Get
        Set(ByVal value As Integer)
            _upsBillingChargeType = value
        End Set
    End Property
    ' UPS Billing Credit Card Number
    Private _upsBillingCreditCardNumber As String = ""
    Public Property UPSBilling_CreditCardNumber() As String
        Get
            Return _upsBillingCreditCardNumber
        End Get
        Set(ByVal value As String)
            _upsBillingCreditCardNumber = value
        End Set
    End Property
    ' UPS Billing Credit Card Expiration Date
    Private _upsBillingCreditCardExpirationDate As String = ""
    Public Property UPSBilling_CreditCardExpirationDate() As String
        Get
            Return _upsBillingCreditCardExpirationDate
        End Get
        Set(ByVal value As String)
            _upsBillingCreditCardExpirationDate = value
        End Set
    End Property
    ' UPS Billing Account Number
    Private _upsBillingAccountNumber As String = ""
    Public Property UPSBilling_AccountNumber() As String
        Get
            Return _upsBillingAccountNumber
        End Get
        Set(ByVal value As String)
            _upsBillingAccountNumber = value
        End Set
    End Property
    ' UPS Billing 3rd Party Biiling Number
    Private _upsBillingThirdPartyBillingNumber As String = ""
    Public Property UPSBilling_ThirdPartyBillingNumber() As String
        Get
            Return _upsBillingThirdPartyBillingNumber
        End Get
        Set(ByVal value As String)
            _upsBillingThirdPartyBillingNumber = value
        End Set
    End Property
    ' UPS Billing Tax Pin (ID)
    Private _upsBillingTaxID As String = ""
    Public Property UPSBilling_TaxID() As String
        Get
            Return _upsBillingTaxID
        End Get
        Set(ByVal value As String)
            _upsBillingTaxID = value
        End Set
    End Property

    ' UPS Quantum View - Email 1
    Private _upsQuantumViewEmail1 As String = ""
    Public Property UPSQV_Email1() As String
        Get
            Return _upsQuantumViewEmail1
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail1 = value
        End Set
    End Property
    ' UPS Quantum View - Email 2
    Private _upsQuantumViewEmail2 As String = ""
    Public Property UPSQV_Email2() As String
        Get
            Return _upsQuantumViewEmail2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail2 = value
        End Set
    End Property
    ' UPS Quantum View - Email 3
    Private _upsQuantumViewEmail3 As String = ""
    Public Property UPSQV_Email3() As String
        Get
            Return _upsQuantumViewEmail3
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail3 = value
        End Set
    End Property
    ' UPS Quantum View - Email 4
    Private _upsQuantumViewEmail4 As String = ""
    Public Property UPSQV_Email4() As String
        Get
            Return _upsQuantumViewEmail4
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail4 = value
        End Set
    End Property
    ' UPS Quantum View - Email 5
    Private _upsQuantumViewEmail5 As String = ""
    Public Property UPSQV_Email5() As String
        Get
            Return _upsQuantumViewEmail5
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmail5 = value
        End Set
    End Property
    ' UPS Quantum View - EmailType 1
    Private _upsQuantumViewEmailType1 As Integer = 0
    ''' <summary>
    ''' The backing field is an Integer while the property is a String, so VB converts the value in
    ''' both directions. Setting "3" stores 3, and getting returns "3". Setting a non-numeric string
    ''' such as "x" throws an InvalidCastException.
    ''' </summary>
    Public Property UPSQV_EmailType1() As String
        Get
            Return _upsQuantumViewEmailType1
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType1 = value
        End Set
    End Property
    ' UPS Quantum View - EmailType 2
    Private _upsQuantumViewEmailType2 As Integer = 0
    Public Property UPSQV_EmailType2() As String
        Get
            Return _upsQuantumViewEmailType2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType2 = value
        End Set
    End Property
    ' UPS Quantum View - EmailType 3
    Private _upsQuantumViewEmailType3 As Integer = 0
    Public Property UPSQV_EmailType3() As String
        Get
            Return _upsQuantumViewEmailType3
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType3 = value
        End Set
    End Property
    ' UPS Quantum View - EmailType 4
    Private _upsQuantumViewEmailType4 As Integer = 0
    Public Property UPSQV_EmailType4() As String
        Get
            Return _upsQuantumViewEmailType4
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType4 = value
        End Set
    End Property
    ' UPS Quantum View - EmailType 5
    Private _upsQuantumViewEmailType5 As Integer = 0
    Public Property UPSQV_EmailType5() As String
        Get
            Return _upsQuantumViewEmailType5
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailType5 = value
        End Set
    End Property
    ' UPS Quantum View - EmailLevel 1
    Private _upsQuantumViewEmailLevel1 As Integer = 0
    Public Property UPSQV_EmailLevel1() As String
        Get
            Return _upsQuantumViewEmailLevel1
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel1 = value
        End Set
    End Property
    ' UPS Quantum View - EmailLevel 2
    Private _upsQuantumViewEmailLevel2 As Integer = 0
    Public Property UPSQV_EmailLevel2() As String
        Get
            Return _upsQuantumViewEmailLevel2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel2 = value
        End Set
    End Property
    ' UPS Quantum View - EmailLevel 3
    Private _upsQuantumViewEmailLevel3 As Integer = 0
    Public Property UPSQV_EmailLevel3() As String
        Get
            Return _upsQuantumViewEmailLevel3
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel3 = value
        End Set
    End Property
    ' UPS Quantum View - EmailLevel 4
    Private _upsQuantumViewEmailLevel4 As Integer = 0
    Public Property UPSQV_EmailLevel4() As String
        Get
            Return _upsQuantumViewEmailLevel4
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel4 = value
        End Set
    End Property
    ' UPS Quantum View - EmailLevel 5
    Private _upsQuantumViewEmailLevel5 As Integer = 0
    Public Property UPSQV_EmailLevel5() As String
        Get
            Return _upsQuantumViewEmailLevel5
        End Get
        Set(ByVal value As String)
            _upsQuantumViewEmailLevel5 = value
        End Set
    End Property
    ' UPS Quantum View - Fax 1
    Private _upsQuantumViewFax1 As String = ""
    Public Property UPSQV_Fax1() As String
        Get
            Return _upsQuantumViewFax1
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFax1 = value
        End Set
    End Property
    ' UPS Quantum View - Fax 2
    Private _upsQuantumViewFax2 As String = ""
    Public Property UPSQV_Fax2() As String
        Get
            Return _upsQuantumViewFax2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFax2 = value
        End Set
    End Property
    ' UPS Quantum View - FaxType 1
    Private _upsQuantumViewFaxType1 As Integer = 0
    ''' <summary>
    ''' Same String-to-Integer conversion as the email type and level properties. A non-numeric
    ''' value throws when it is assigned.
    ''' </summary>
    Public Property UPSQV_FaxType1() As String
        Get
            Return _upsQuantumViewFaxType1
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxType1 = value
        End Set
    End Property
    ' UPS Quantum View - FaxType 2
    Private _upsQuantumViewFaxType2 As Integer = 0
    Public Property UPSQV_FaxType2() As String
        Get
            Return _upsQuantumViewFaxType2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxType2 = value
        End Set
    End Property
    ' UPS Quantum View - FaxLevel 1
    Private _upsQuantumViewFaxLevel1 As Integer = 0
    Public Property UPSQV_FaxLevel1() As String
        Get
            Return _upsQuantumViewFaxLevel1
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxLevel1 = value
        End Set
    End Property
    ' UPS Quantum View - FaxLevel 2
    Private _upsQuantumViewFaxLevel2 As Integer = 0
    Public Property UPSQV_FaxLevel2() As String
        Get
            Return _upsQuantumViewFaxLevel2
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFaxLevel2 = value
        End Set
    End Property
    ' UPS Quantum View - Attention Name
    Private _upsQuantumViewAttnName As String = ""
    Public Property UPSQV_AttnName() As String
        Get
            Return _upsQuantumViewAttnName
        End Get
        Set(ByVal value As String)
            _upsQuantumViewAttnName = value
        End Set
    End Property
    ' UPS Quantum View - Attention Phone Number
    Private _upsQuantumViewAttnPhoneNumber As String = ""
    Public Property UPSQV_AttnPhone() As String
        Get
            Return _upsQuantumViewAttnPhoneNumber
        End Get
        Set(ByVal value As String)
            _upsQuantumViewAttnPhoneNumber = value
        End Set
    End Property
    ' UPS Quantum View - Subject Code
    Private _upsQuantumViewSubjectCode As Integer = 0
    ''' <summary>
    ''' Stored as an Integer behind a String property, so the subject code must be numeric text.
    ''' </summary>
    Public Property UPSQV_SubjectCode() As String
        Get
            Return _upsQuantumViewSubjectCode
        End Get
        Set(ByVal value As String)
            _upsQuantumViewSubjectCode = value
        End Set
    End Property
    ' UPS Quantum View - Reply-To Email
    Private _upsQuantumViewReplyEmail As String = ""
    Public Property UPSQV_ReplyEmail() As String
        Get
            Return _upsQuantumViewReplyEmail
        End Get
        Set(ByVal value As String)
            _upsQuantumViewReplyEmail = value
        End Set
    End Property
    ' UPS Quantum View - Failure Email
    Private _upsQuantumViewFailureEmail As String = ""
    Public Property UPSQV_FailureEmail() As String
        Get
            Return _upsQuantumViewFailureEmail
        End Get
        Set(ByVal value As String)
            _upsQuantumViewFailureEmail = value
        End Set
    End Property
    ' UPS Quantum View - Location ID
    Private _upsQuantumViewLocationID As String = ""
    Public Property UPSQV_LocationID() As String
        Get
            Return _upsQuantumViewLocationID
        End Get
        Set(ByVal value As String)
            _upsQuantumViewLocationID = value
        End Set
    End Property

    ' UPS Tools Billing - BST Payment Type
    Private _upsToolsBSTPaymentType As Integer = 0
    Public Property UPSTools_BSTPaymentType() As Integer
        Get
            Return _upsToolsBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBSTPaymentType = value
        End Set
    End Property
    ' UPS Tools Billing - BST Account Number
    Private _upsToolsBSTAccountNumber As String = ""
    Public Property UPSTools_BSTAccountNumber() As String
        Get
            Return _upsToolsBSTAccountNumber
        End Get
        Set(ByVal value As String)
            _upsToolsBSTAccountNumber = value
        End Set
    End Property
    ' UPS Tools Billing - BST Charge Type
    Private _upsToolsBSTChargeType As Integer = 0
    Public Property UPSTools_BSTChargeType() As Integer
        Get
            Return _upsToolsBSTChargeType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBSTChargeType = value
        End Set
    End Property
    ' UPS Tools Billing - BST Credit Card Number
    Private _upsToolsBSTCreditCardNumber As String = ""
    Public Property UPSTools_BSTCreditCardNumber() As String
        Get
            Return _upsToolsBSTCreditCardNumber
        End Get
        Set(ByVal value As String)
            _upsToolsBSTCreditCardNumber = value
        End Set
    End Property
    ' UPS Tools Billing - BST Credit Card Expiration Date
    Private _upsToolsBSTCreditCardExpirationDate As String = ""
    Public Property UPSTools_BSTCreditCardExpirationDate() As String
        Get
            Return _upsToolsBSTCreditCardExpirationDate
        End Get
        Set(ByVal value As String)
            _upsToolsBSTCreditCardExpirationDate = value
        End Set
    End Property
    ' UPS Tools Billing - BDT Payment Type
    Private _upsToolsBDTPaymentType As Integer = 0
    Public Property UPSTools_BDTPaymentType() As Integer
        Get
            Return _upsToolsBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBDTPaymentType = value
        End Set
    End Property
    ' UPS Tools Billing - BDT Account Number
    Private _upsToolsBDTAccountNumber As String = ""
    Public Property UPSTools_BDTAccountNumber() As String
        Get
            Return _upsToolsBDTAccountNumber
        End Get
        Set(ByVal value As String)
            _upsToolsBDTAccountNumber = value
        End Set
    End Property
    ' UPS Tools Billing - BST 3rd Party Country
    Private _upsToolsBST3rdPartyCountry As String = ""
    Public Property UPSTools_BSTThirdPartyCountry() As String
        Get
            Return _upsToolsBST3rdPartyCountry
        End Get
        Set(ByVal value As String)
            _upsToolsBST3rdPartyCountry = value
        End Set
    End Property
    ' UPS Tools Billing - BST 3rd Party Postal Code
    Private _upsToolsBST3rdPartyPostalCode As String = ""
    Public Property UPSTools_BSTThirdPartyPostalCode() As String
        Get
            Return _upsToolsBST3rdPartyPostalCode
        End Get
        Set(ByVal value As String)
            _upsToolsBST3rdPartyPostalCode = value
        End Set
    End Property
    ' UPS Tools Billing - BDT 3rd Party Country
    Private _upsToolsBDT3rdPartyCountry As String = ""
    Public Property UPSTools_BDTThirdPartyCountry() As String
        Get
            Return _upsToolsBDT3rdPartyCountry
        End Get
        Set(ByVal value As String)
            _upsToolsBDT3rdPartyCountry = value
        End Set
    End Property
    ' UPS Tools Billing - BDT 3rd Party Postal Code
    Private _upsToolsBDT3rdPartyPostalCode As String = ""
    Public Property UPSTools_BDTThirdPartyPostalCode() As String
        Get
            Return _upsToolsBDT3rdPartyPostalCode
        End Get
        Set(ByVal value As String)
            _upsToolsBDT3rdPartyPostalCode = value
        End Set
    End Property

    ' Misc - Preffered Carrier
    Private _miscPreferredCarrier As Integer = 9999
    Public Property Misc_PrefferredCarrier() As Integer
        Get
            Return _miscPreferredCarrier
        End Get
        Set(ByVal value As Integer)
            _miscPreferredCarrier = value
        End Set
    End Property
    ' Misc - COD Only Flag
    Private _miscCODOnlyFlag As Boolean = False
    Public Property Misc_CODOnlyFlag() As Boolean
        Get
            Return _miscCODOnlyFlag
        End Get
        Set(ByVal value As Boolean)
            _miscCODOnlyFlag = value
        End Set
    End Property
    ' Misc - COD Cash Only Flag
    Private _miscCODCashOnlyFlag As Boolean = False
    Public Property Misc_CODCashOnlyFlag() As Boolean
        Get
            Return _miscCODCashOnlyFlag
        End Get
        Set(ByVal value As Boolean)
            _miscCODCashOnlyFlag = value
        End Set
    End Property
    ' Misc - Global Email Flag
    Private _miscGlobalEmailFlag As Boolean = False
    Public Property Misc_GlobalEmailFlag() As Boolean
        Get
            Return _miscGlobalEmailFlag
        End Get
        Set(ByVal value As Boolean)
            _miscGlobalEmailFlag = value
        End Set
    End Property
    ' Misc - Attention Level Email Flag
    Private _miscAttnEmailFlag As Boolean = False
    Public Property Misc_AttentionEmailFlag() As Boolean
        Get
            Return _miscAttnEmailFlag
        End Get
        Set(ByVal value As Boolean)
            _miscAttnEmailFlag = value
        End Set
    End Property
    ' Misc - Address Validation Flag
    Private _miscAddressValidated As Integer = 0
    Public Property Misc_AddressValidated() As Integer
        Get
            Return _miscAddressValidated
        End Get
        Set(ByVal value As Integer)
            _miscAddressValidated = value
        End Set
    End Property
    ' Misc - Address Validation Date
    Private _miscAddressValidationDate As String = ""
    Public Property Misc_AddressValidationDate() As String
        Get
            Return _miscAddressValidationDate
        End Get
        Set(ByVal value As String)
            _miscAddressValidationDate = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates only the collections, without a database connection. Any method that queries
    ''' `_localData` will fail on such an instance.
    ''' </summary>
    Public Sub New()

        InitializeNewAddressBookRecord()

    End Sub

    ''' <summary>
    ''' Opens the data gateway before creating the collections. The loaders call Add on the
    ''' collections, so they must exist before any Find call.
    ''' </summary>
    Public Sub New(ByVal connectionFilePath As String)

        ' connect to the database
        Me._localData = New AlvoTor.CData(connectionFilePath)

        ' Initilize object
        InitializeNewAddressBookRecord()

    End Sub

    ''' <summary>
    ''' After initialising, this loads the record with the given ID. The Boolean result is
    ''' discarded, so an ID that is not found leaves every field at its default.
    ''' </summary>
    Public Sub New(ByVal connectionFilePath As String, ByVal shipToID As Integer)

        ' connect to the database
        Me._localData = New AlvoTor.CData(connectionFilePath)

        ' Initilize object
        InitializeNewAddressBookRecord()

        ' locate the record corresponding to supplied ID
        FindAddressBookRecord(shipToID)

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns the shared SELECT with no WHERE clause. The text ends in a space when top1 is False,
    ''' so callers can append "WHERE ..." directly. With top1 True it ends in ORDER BY, which only
    ''' the parameterless FindAddressBookRecord uses and which must not have a WHERE appended.
    ''' </summary>
    Private Function BuildAddressBookSelectionQuery(ByVal top1 As Boolean) As String

        Dim selectQuery As StringBuilder = Nothing

        Try

            log.Debug("Building FindAddressBookRecord query string")

            ' initialize the strings
            selectQuery = New StringBuilder()

            ' TOP 1 together with the ORDER BY on Ship_To_Number_VC picks the entry with the
            ' lowest ship-to number in string order, so "10" sorts before "9".
            If top1 Then selectQuery.Append("SELECT TOP 1 ") Else selectQuery.Append("SELECT ")
            selectQuery.Append("Address_Book_T.Ship_To_ID, Address_Book_T.Ship_To_Number_VC, Address_Book_T.Ship_To_Name_VC, ")
            selectQuery.Append("Address_Book_T.Ship_To_Address_1_VC, Address_Book_T.Ship_To_Address_2_VC, Address_Book_T.Ship_To_Address_3_VC, ")
            selectQuery.Append("Address_Book_T.Ship_To_City_VC, Address_Book_T.Ship_To_State_VC, Address_Book_T.Ship_To_Zip_Code_VC, ")
            selectQuery.Append("Address_Book_T.Ship_To_Attn_Name_VC, Address_Book_T.Ship_To_Country_VC, Address_Book_T.Ship_To_Phone_VC, ")
            selectQuery.Append("Address_Book_T.Ship_To_Phone_Ext_VC, Address_Book_T.Ship_To_Fax_Number_VC, Address_Book_T.Ship_To_Residential_Flag_BT, Address_Book_T.Available_To_Name_VC, ")
            ' The misc table is on the optional side of the RIGHT OUTER JOIN, so an address
            ' without a misc row yields NULLs. ISNULL turns them into 0 or '' so the CBool, CInt
            ' and CStr conversions in LoadAddressBookRecord do not fail.
            selectQuery.Append("ISNULL(Address_Book_Misc_T.Attn_Email_Flag_BT, 0) AS Attn_Email_Flag_BT, ISNULL(Address_Book_Misc_T.Global_Email_Flag_BT, 0) AS Global_Email_Flag_BT, ")
            selectQuery.Append("ISNULL(Address_Book_Misc_T.Address_Validation_SI, 0) AS Address_Validation_SI, ")
            selectQuery.Append("ISNULL(Address_Book_Misc_T.Address_Validation_Date_VC, '') AS Address_Validation_Date_VC ")
            ' The RIGHT OUTER JOIN keeps every Address_Book_T row whether or not a matching
            ' Address_Book_Misc_T row exists.
            selectQuery.Append("FROM Address_Book_Misc_T RIGHT OUTER JOIN Address_Book_T ON Address_Book_Misc_T.Ship_To_ID = Address_Book_T.Ship_To_ID ")
            If top1 Then selectQuery.Append("ORDER BY Address_Book_T.Ship_To_Number_VC")

            Return selectQuery.ToString

        Catch ex As Exception

            log.Error("CAddressBook.BuildAddressBookSelectionQuery", ex)

            ' Any failure while building the string is logged and yields an empty query, which the
            ' caller then passes on to the database.
            Return String.Empty

        Finally

            selectQuery = Nothing


        End Try

    End Function

    ''' <summary>
    ''' Copies the first row of the reader into the backing fields, then loads the attention and
    ''' global-email collections for that ID. The reader is passed ByRef and closed and set to
    ''' Nothing here, so the caller's variable is Nothing afterwards and its own Finally skips a
    ''' second Close.
    ''' </summary>
    Private Sub LoadAddressBookRecord(ByRef dr As System.Data.DataTableReader)

        Try

            log.Debug("Address Book Record found - Loading CAddressBook fields")

            ' Only one row is read because of the Exit Do at the end of the loop body. When a
            ' query matches several rows, every row after the first is ignored.
            Do While dr.Read()

                ' These columns come from Address_Book_T without ISNULL, so a NULL in any of them
                ' makes CStr or CLng throw. The exception is caught below and logged. Fields
                ' assigned before the failing column keep their new values, and the collection
                ' loads are skipped.
                _shipToID = CLng(dr.Item("Ship_To_ID"))
                _shipToResidentialFlag = Convert.ToBoolean(dr.Item("Ship_To_Residential_Flag_BT"))
                _shipToCountry = CStr(dr.Item("Ship_To_Country_VC"))

                _shipToNumber = CStr(dr.Item("Ship_To_Number_VC"))
                _shipToName = CStr(dr.Item("Ship_To_Name_VC"))
                _shipToAddress1 = CStr(dr.Item("Ship_To_Address_1_VC"))
                _shipToAddress2 = CStr(dr.Item("Ship_To_Address_2_VC"))
                _shipToAddress3 = CStr(dr.Item("Ship_To_Address_3_VC"))
                _shipToCity = CStr(dr.Item("Ship_To_City_VC"))
                _shipToState = CStr(dr.Item("Ship_To_State_VC"))
                _shipToZipCode = CStr(dr.Item("Ship_To_Zip_Code_VC"))
                _shipToAttentionName = CStr(dr.Item("Ship_To_Attn_Name_VC"))
                _shipToPhoneNumber = CStr(dr.Item("Ship_To_Phone_VC"))
                _shipToPhoneExtension = CStr(dr.Item("Ship_To_Phone_Ext_VC"))
                _shipToFaxNumber = CStr(dr.Item("Ship_To_Fax_Number_VC"))
                _shipToAvailToName = CStr(dr.Item("Available_To_Name_VC"))

                ' These four values are safe to convert because the query guarantees them through
                ' ISNULL.
                _miscAttnEmailFlag = CBool(dr.Item("Attn_Email_Flag_BT"))
                _miscGlobalEmailFlag = CBool(dr.Item("Global_Email_Flag_BT"))
                _miscAddressValidated = CInt(dr.Item("Address_Validation_SI"))
                _miscAddressValidationDate = CStr(dr.Item("Address_Validation_Date_VC"))

                Exit Do

            Loop

            ' This runs even when Read returned no row, in which case `_shipToID` still holds its
            ' prior value.
            LoadAddBookAttention(_shipToID)
            ' `_shipToID` is a Long but this method takes an Integer, so the value is narrowed on
            ' the call. An ID outside the Integer range throws an OverflowException, which the
            ' surrounding Catch logs. Both loaders append to the existing collections, so loading
            ' a second record into the same instance adds to the first record's entries.
            LoadAddBookGlobalEmail(_shipToID)

            log.Debug("Address Book Record loaded")

        Catch ex As Exception

            log.Error("CAddressBook.LoadAddressBookRecord", ex)

        Finally

            ' Closing happens here on every path, including failures, because the caller handed
            ' ownership of the reader over.
            If dr IsNot Nothing Then

                dr.Close()
                dr = Nothing

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs one batch of four statements for an ID: attention names with phone data, attention
    ''' emails, the entry's selected attention name, and its available-to name. It fills AttnDetail
    ''' and AttnEmail, then passes the last two values back through the optional ByRef arguments.
    ''' The ID is concatenated as a number, so no quoting is needed.
    ''' </summary>
    Public Sub LoadAddBookAttention(ByVal shipToID As Long, Optional ByRef selectedAttn As String = "", Optional ByRef availName As String = "")

        Dim dsAttentions As DataSet = Nothing
        Dim detailDR As DataRow
        Dim availNameDR As DataRow

        Try

            log.Debug("Loading Address Book Record Attention relations by ShipToNumber: " + shipToID.ToString)

            ' The RIGHT OUTER JOIN on both ID and attention name lists every attention even
            ' without a phone row. In that case ISNULL supplies '' for its phone, extension and
            ' fax. Both the attention list and the email list are ordered, which fixes the
            ' positions used as AttnEmail keys.
            dsAttentions = _localData.GetDataSet( _
                           "SELECT Address_Book_Attention_T.Attn_Name_VC, " + _
                           "ISNULL(Address_Book_Attn_Phone_T.Phone_Number_VC,'') AS Phone_Number_VC, " + _
                           "ISNULL(Address_Book_Attn_Phone_T.Phone_Extension_VC,'') AS Phone_Extension_VC, " + _
                           "ISNULL(Address_Book_Attn_Phone_T.Fax_Number_VC,'') AS Fax_Number_VC " + _
                           "FROM Address_Book_Attn_Phone_T RIGHT OUTER JOIN Address_Book_Attention_T ON " + _
                           "Address_Book_Attn_Phone_T.Ship_To_ID = Address_Book_Attention_T.Ship_To_ID AND " + _
                           "Address_Book_Attn_Phone_T.Attn_Name_VC = Address_Book_Attention_T.Attn_Name_VC " + _
                           "WHERE Address_Book_Attention_T.Ship_To_ID = " + CStr(shipToID) + " " + _
                           "ORDER BY Address_Book_Attention_T.Attn_Name_VC; " + _
                           "SELECT * FROM Address_Book_Attn_Email_T WHERE Ship_To_ID = " + CStr(shipToID) + " ORDER BY Attn_Email_Address_VC; " + _
                           "SELECT Ship_To_Attn_Name_VC FROM Address_Book_T WHERE Ship_To_ID = " + CStr(shipToID) + ";" + _
                           "SELECT Available_To_Name_VC FROM Address_Book_T WHERE Ship_To_ID = " + CStr(shipToID))

            ' Nothing is loaded unless all four result tables came back, one per statement in the
            ' batch.
            If dsAttentions.Tables.Count = 4 Then

                ' load the detail, attention, and mail tables
                LoadAddBookAttentionDetails(dsAttentions)

                ' get the selectedAttn
                For Each detailDR In dsAttentions.Tables(2).Rows
                    ' Only the first row is taken. When the entry does not exist, the table is
                    ' empty and the ByRef value keeps whatever the caller passed in.
                    selectedAttn = CStr(detailDR("Ship_To_Attn_Name_VC"))
                    Exit For
                Next detailDR

                ' Same first-row rule for the available-to name. An empty result leaves the
                ' caller's value unchanged.
                For Each availNameDR In dsAttentions.Tables(3).Rows
                    availName = CStr(availNameDR("Available_To_Name_VC"))
                    Exit For
                Next availNameDR

            End If


        Catch ex As Exception

            log.Error("CAddressBook.LoadAddBookAttention(" + shipToID.ToString + ")", ex)

        Finally

            ' The DataSet is disposed on every path because its tables were already copied into
            ' string arrays.
            If dsAttentions IsNot Nothing Then

                dsAttentions.Dispose()
                dsAttentions = Nothing

            End If

        End Try

    End Sub

    ''' <summary>
    ''' String-keyed twin of the overload above. The ship-to number is trimmed and single quotes are
    ''' doubled before it is embedded in SQL, so O'NEIL becomes 'O''NEIL'. The attention and email
    ''' queries resolve IDs through an IN subquery on Address_Book_T.
    ''' </summary>
    Public Sub LoadAddBookAttention(ByVal shipToNumber As String, Optional ByRef selectedAttn As String = "", Optional ByRef availName As String = "")

        Dim dsAttentions As DataSet = Nothing
        Dim detailDR As DataRow
        Dim availNameDR As DataRow

        Try

            log.Debug("Loading Address Book Record Attention relations by ShipToNumber: " + shipToNumber)

            ' The same ship-to-number expression is repeated in all four statements. Any change to
            ' the matching rule must be made in each of them.
            dsAttentions = _localData.GetDataSet( _
                           "SELECT Address_Book_Attention_T.Attn_Name_VC, " + _
                           "ISNULL(Address_Book_Attn_Phone_T.Phone_Number_VC,'') AS Phone_Number_VC, " + _
                           "ISNULL(Address_Book_Attn_Phone_T.Phone_Extension_VC,'') AS Phone_Extension_VC, " + _
                           "ISNULL(Address_Book_Attn_Phone_T.Fax_Number_VC,'') AS Fax_Number_VC " + _
                           "FROM Address_Book_Attn_Phone_T RIGHT OUTER JOIN Address_Book_Attention_T ON " + _
                           "Address_Book_Attn_Phone_T.Ship_To_ID = Address_Book_Attention_T.Ship_To_ID AND " + _
                           "Address_Book_Attn_Phone_T.Attn_Name_VC = Address_Book_Attention_T.Attn_Name_VC " + _
                           "WHERE Address_Book_Attention_T.Ship_To_ID IN " + _
                           "(SELECT Ship_To_ID FROM Address_Book_T WHERE Ship_To_Number_VC = '" + Replace(shipToNumber.Trim, "'", "''") + "') " + _
                           "ORDER BY Address_Book_Attention_T.Attn_Name_VC; " + _
                           "SELECT * FROM Address_Book_Attn_Email_T WHERE Ship_To_ID IN " + _
                           "(SELECT Ship_To_ID FROM Address_Book_T WHERE Ship_To_Number_VC = '" + Replace(shipToNumber.Trim, "'", "''") + "') ORDER BY Attn_Email_Address_VC; " + _
                           "SELECT Ship_To_Attn_Name_VC FROM Address_Book_T WHERE Ship_To_Number_VC = '" + Replace(shipToNumber.Trim, "'", "''") + "';" + _
                           "SELECT Available_To_Name_VC FROM Address_Book_T WHERE Ship_To_Number_VC = '" + Replace(shipToNumber.Trim, "'", "''") + "'")

            If dsAttentions.Tables.Count = 4 Then

                ' load the detail, attention, and mail tables
                LoadAddBookAttentionDetails(dsAttentions)

                ' get the selectedAttn
                For Each detailDR In dsAttentions.Tables(2).Rows
                    selectedAttn = CStr(detailDR("Ship_To_Attn_Name_VC"))
                    Exit For
                Next detailDR

                For Each availNameDR In dsAttentions.Tables(3).Rows
                    availName = CStr(availNameDR("Available_To_Name_VC"))
                    Exit For
                Next availNameDR

            End If


        Catch ex As Exception

            log.Error("CAddressBook.LoadAddBookAttention(" + shipToNumber + ")", ex)

        Finally

            If dsAttentions IsNot Nothing Then

                dsAttentions.Dispose()
                dsAttentions = Nothing

            End If

        End Try

    End Sub

    ''' <summary>
    ''' For each attention row it appends a detail array and records its position. It then collects
    ''' that attention's emails from the second table into a list stored under that position. For
    ''' attentions X and Y where only Y has two emails, the result is AttnDetail(0)=X,
    ''' AttnDetail(1)=Y, AttnEmail(0)=Nothing, and AttnEmail(1)=a list of two {address, event}
    ''' arrays.
    ''' </summary>
    Private Sub LoadAddBookAttentionDetails(ByVal dataSet As System.Data.DataSet)

        Dim detailDR As DataRow
        Dim attnIndex As Integer = 0
        Dim outerArray As ArrayList = Nothing

        Dim attnEmailDR() As DataRow = Nothing
        Dim emailDR As DataRow

        Try

            log.Debug("Loading Address Book Attention Record details")

            ' Table 0 is already sorted by attention name in the query, which gives AttnDetail its
            ' order.
            For Each detailDR In dataSet.Tables(0).Rows

                ' load the details (attention/phone/fax) first
                _attnDetail.Add(New String() { _
                                CStr(detailDR("Attn_Name_VC")), _
                                CStr(detailDR("Phone_Number_VC")), _
                                CStr(detailDR("Phone_Extension_VC")), _
                                CStr(detailDR("Fax_Number_VC")) _
                   })
                ' The key is the detail's actual position in the list, so it stays correct even
                ' when the list already held entries. For example, with three existing entries the
                ' next key is 3.
                attnIndex = _attnDetail.Count - 1

                ' DataTable.Select takes a filter expression in which string literals are quoted,
                ' so embedded single quotes are doubled just as they are for SQL.
                attnEmailDR = dataSet.Tables(1).Select("Attn_Name_VC = '" + Replace(CStr(detailDR("Attn_Name_VC")), "'", "''") + "'")

                ' Select returns an empty array, not Nothing, when no emails match. In that case
                ' the list is never created.
                If attnEmailDR.Count() > 0 Then

                    outerArray = New ArrayList(10)

                    For Each emailDR In attnEmailDR

                        ' create the attention array of emails
                        outerArray.Add(New String() { _
                                        CStr(emailDR("Attn_Email_Address_VC")), _
                                        CStr(emailDR("Attn_Email_Event_SI")) _
                           })

                    Next emailDR

                End If

                ' add the array for collection at the current attention
                _attnEmail.Add(attnIndex, outerArray)

                ' The list is reset after each attention so that the next attention without emails
                ' stores Nothing rather than the previous attention's list.
                outerArray = Nothing

            Next detailDR

        Catch ex As Exception

            ' Hashtable.Add throws an ArgumentException on a key that already exists. Such an
            ' error, or a NULL column hit by CStr, ends the loop here with whatever was added so
            ' far.
            log.Error("CAddressBook.LoadAddBookAttentionDetails", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Appends a {contact name, address, event code} array for each Address_Book_Email_T row of the
    ''' ID, in contact-name order. A CStr on a NULL column stops the loop and is logged, leaving the
    ''' rows already added in place.
    ''' </summary>
    Public Sub LoadAddBookGlobalEmail(ByVal shipToID As Integer)

        Dim dTable As DataTable = Nothing
        Dim emailDR As DataRow

        Try

            log.Debug("Loading Address Book Record Global Emails")

            ' The Integer ID is concatenated directly into the SQL text.
            dTable = _localData.GetDataTable("SELECT * FROM Address_Book_Email_T WHERE Ship_To_ID = " + CStr(shipToID) + " ORDER BY Contact_Name_VC")

            If dTable.Rows.Count > 0 Then

                For Each emailDR In dTable.Rows

                    ' create the global email collection
                    _globalEmail.Add(New String() { _
                                        CStr(emailDR("Contact_Name_VC")), _
                                        CStr(emailDR("Email_Address_VC")), _
                                        CStr(emailDR("Email_Event_SI")) _
                                     })

                Next emailDR

            End If

        Catch ex As Exception

            log.Error("CAddressBook.LoadAddBookGlobalEmail", ex)

        Finally

            If dTable IsNot Nothing Then

                dTable.Dispose()
                dTable = Nothing

            End If

        End Try

    End Sub

#End Region

#Region "Public Methods"

#Region "Database Acess"

    ''' <summary>
    ''' Loads the address-book entry with the lowest ship-to number. It returns True when a row was
    ''' loaded and False when there are none. If an exception occurs, it is logged and the function
    ''' ends without a Return, so the caller receives False.
    ''' </summary>
    Public Function FindAddressBookRecord() As Boolean

        Dim dr As DataTableReader = Nothing

        Try

            log.Debug("Searching for Address Book Record - Top1")

            ' The top1 form of the query carries ORDER BY, which is why no WHERE clause is
            ' appended in this overload.
            dr = _localData.GetDataTableReader(BuildAddressBookSelectionQuery(True))

            ' HasRows is checked before loading so the "not found" case can return False without
            ' touching any field.
            If dr.HasRows Then

                LoadAddressBookRecord(dr)
                Return True

            Else

                log.Debug("No Address Book Records found")

                Return False

            End If

        Catch ex As Exception

            ' When LoadAddressBookRecord has run, it has already closed the reader, so nothing
            ' remains open on that path.
            log.Error("CAddressBook.FindAddressBook()", ex)

        End Try

    End Function

    ''' <summary>
    ''' Loads the entry with this exact ID and reports whether a row existed. Any error is logged
    ''' and falls through to a False result.
    ''' </summary>
    Public Function FindAddressBookRecord(ByVal shipToID As Integer) As Boolean

        Dim dr As DataTableReader = Nothing

        Try

            log.Debug("Searching for Address Book Record by ShipToID: " + shipToID.ToString)

            ' The appended WHERE clause relies on the trailing space left by
            ' BuildAddressBookSelectionQuery(False).
            dr = _localData.GetDataTableReader(BuildAddressBookSelectionQuery(False) + "WHERE Address_Book_T.Ship_To_ID = " + CStr(shipToID))

            If dr.HasRows Then

                LoadAddressBookRecord(dr)
                Return True

            Else

                log.Debug("No Address Book Records found")

                Return False

            End If

        Catch ex As Exception

            log.Error("CAddressBook.FindAddressBook(" + shipToID.ToString + ")", ex)

        Finally

            If dr IsNot Nothing Then

                dr.Close()
                dr = Nothing

            End If

        End Try

    End Function

    ''' <summary>
    ''' Loads by ship-to number after trimming it. On a successful load LoadAddressBookRecord has
    ''' closed the reader and set it to Nothing, so this Finally only closes it on the not-found or
    ''' failure paths.
    ''' </summary>
    Public Function FindAddressBookRecord(ByVal shipToNumber As String) As Boolean

        Dim dr As DataTableReader = Nothing

        Try

            log.Debug("Searching for Address Book Record by ShipToNumber: " + shipToNumber)

            ' Single quotes in the number are doubled so the value stays inside the SQL literal.
            dr = _localData.GetDataTableReader(BuildAddressBookSelectionQuery(False) + "WHERE Address_Book_T.Ship_To_Number_VC = '" + Replace(shipToNumber.Trim, "'", "''") + "'")

            If dr.HasRows Then

                LoadAddressBookRecord(dr)
                Return True

            Else

                log.Debug("No Address Book Records found")

                Return False

            End If

        Catch ex As Exception

            log.Error("CAddressBook.FindAddressBook(" + shipToNumber + ")", ex)

        Finally

            If dr IsNot Nothing Then

                dr.Close()
                dr = Nothing

            End If

        End Try

    End Function

    ''' <summary>
    ''' Returns an open reader over the country table, sorted by country name. The caller owns the
    ''' reader and must close it. Errors are logged and rethrown rather than swallowed.
    ''' </summary>
    Public Function GetShipToCountries() As DataTableReader

        Try

            log.Debug("Attempting to retrieve Countries from database")

            ' The reader is returned without being closed; this method has no Finally.
            Return _localData.GetDataTableReader("SELECT * FROM Country_Codes_T ORDER BY Country_Name_VC ASC")

        Catch ex As Exception

            log.Error("CAddressBook.GetShipToCountries", ex)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Hands this object and its three collections to CData.UpdateAddressBook. When that returns
    ''' False, the gateway's Message is copied into msg and False is returned. Exceptions are logged
    ''' and rethrown, so callers see either a Boolean result or an exception.
    ''' </summary>
    Public Function SaveAddressBookRecord(ByRef msg As String) As Boolean

        Try

            log.Debug("Attempting to save/update Address Book Record")

            ' The collections are passed as they currently stand, so whatever the loaders
            ' appended, or callers set through the properties, is what gets saved.
            If _localData.UpdateAddressBook(Me, _attnDetail, _attnEmail, _globalEmail, False) Then

                log.Debug("Successfully saved/updated Address Book Record")

                Return True

            Else

                ' return the error message from the database
                msg = _localData.Message
                log.Warn("Unable to save/update Address Book Record - " & msg)

                Return False

            End If

        Catch ex As Exception

            log.Error("CAddressBook.SaveAddressBookRecord", ex)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Declared without an As clause, so the result is an Object holding True or False. When the
    ''' delete fails, msg receives the gateway's message. Exceptions are logged and rethrown.
    ''' </summary>
    Public Function DeleteAddressBook(ByVal shipToID As Integer, ByRef msg As String)

        Try

            log.Debug("Attempting to delete Address Book Record [ShipToID: " + shipToID.ToString + "]")

            If _localData.DeleteAddressBook(shipToID) Then

                log.Debug("Successfully deleted Address Book Record")

                Return True

            Else

                ' return the error message from the database
                msg = _localData.Message
                log.Warn("Unable to delete Address Book Record - " & msg)

                Return False

            End If

        Catch ex As Exception

            log.Error("CAddressBook.DeleteAddressBook", ex)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Uses only the first five characters of the ZIP code; for example, "12345-6789" is looked up
    ''' as "12345". Inputs shorter than five characters return False without a query. On a match,
    ''' the ByRef city and state receive the first row's values and the function returns True. When
    ''' nothing matches, those values are left untouched.
    ''' </summary>
    Public Function ProcessCityStateLookup(ByVal zipCode As String, ByRef city As String, ByRef state As String) As Boolean

        Dim dr As DataTableReader = Nothing
        Dim zipCode5 As String = String.Empty

        Try

            ' check zipcode length
            If zipCode.Length < 5 Then

                log.Warn("Invalid ZIP Code length [less than 5]")
                Return False

            Else

                ' Trim is applied only after this cut. A value such as " 1234" passes the length
                ' check as " 1234" and is then queried as "1234".
                If zipCode.Length > 5 Then zipCode5 = zipCode.Substring(0, 5) Else zipCode5 = zipCode

            End If

            log.Debug("Processing City/State lookup for ZIPCode: " + zipCode)

            ' Single quotes are doubled before the value is embedded in the SQL literal.
            dr = _localData.GetDataTableReader("SELECT * FROM City_State_Reference_T WHERE Zip_Code_VC = '" + Replace(zipCode5.Trim, "'", "''") + "'")

            If dr.HasRows Then

                ' The Return inside the loop means only the first matching row is used.
                Do While dr.Read

                    city = CStr(dr.Item("City_Name_VC"))
                    state = CStr(dr.Item("State_VC"))

                    log.Debug("City/State found for ZIP Code: " + zipCode + " [" + city + ", " + state + "]")
                    Return True

                Loop

            Else

                log.Debug("City/State not found for ZIP Code: " + zipCode)
                Return False

            End If

        Catch ex As Exception

            ' A Nothing zipCode fails at the Length check and ends up here as a
            ' NullReferenceException. Like database errors, it is logged and rethrown.
            log.Error("CAddressBook.ProcessCityStateLookup", ex)
            Throw

        Finally

            If dr IsNot Nothing Then

                dr.Close()
                dr = Nothing

            End If

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Creates the three collections that every loader appends to. Every constructor calls this
    ''' first, so the collections exist before any Find or Load method runs.
    ''' </summary>
    Private Sub InitializeNewAddressBookRecord()

        Try

            log.Debug("Initializing class collections")

            _attnDetail = New ArrayList
            _attnEmail = New Hashtable
            _globalEmail = New ArrayList(10)

        Catch ex As Exception

            log.Error("CAddressBook.InitializeNewAddressBookRecord", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True when no Address_Book_T row has this exact ship-to number. Unlike the Find and
    ''' Load overloads, it does not trim the input, so "A1 " and "A1" are checked as different
    ''' numbers. On a database error it logs and returns the Boolean default, False.
    ''' </summary>
    Public Function IsShipToNumberUnique(ByVal shipToNumber As String) As Boolean

        Dim dr As DataTableReader = Nothing

        Try

            ' Only the existence of a row matters, so only the ID column is selected.
            dr = _localData.GetDataTableReader( _
                        "SELECT Ship_To_ID FROM Address_Book_T WHERE Ship_To_Number_VC = '" + Replace(shipToNumber, "'", "''") + "'")

            If dr.HasRows Then

                Return False

            Else

                Return True

            End If

        Catch ex As Exception

            log.Error("CAddressBook.IsShipToNumberUnique", ex)

        Finally

            If dr IsNot Nothing Then

                dr.Close()
                dr = Nothing

            End If

        End Try

    End Function

#Region "Validation"

    ''' <summary>
    ''' Picks a country-specific pattern from the first two characters of the upper-cased, trimmed
    ''' country and tests the ZIP code against it. "us" with "12345-6789" returns True, while "CA"
    ''' with "A1B2C3" returns False because a whitespace character is required in the middle. A
    ''' country shorter than two characters throws an ArgumentOutOfRangeException.
    ''' </summary>
    Public Shared Function ValidZIPCodeFormat(ByVal zipCode As String, ByVal country As String) As Boolean

        Dim rgx As Text.RegularExpressions.Regex = Nothing

        Try

            ' Only the first two characters count, so any country string that begins with a listed
            ' code takes that code's branch. "USA" is treated as "US".
            Select Case country.Trim.ToUpper.Substring(0, 2)

                Case "AU"

                    rgx = New Text.RegularExpressions.Regex("^\d{4}$") ' NNNN

                Case "AT"

                    rgx = New Text.RegularExpressions.Regex("^((a|A)-)?\d{4}$") ' NNNN or A-NNNN

                Case "BE"

                    rgx = New Text.RegularExpressions.Regex("^((b|B)-)?\d{4}$") ' NNNN or B-NNNN

                Case "BR"

                    rgx = New Text.RegularExpressions.Regex("^\d{8}$") ' NNNNNNNN

                Case "CA"

                    ' The \s allows exactly one whitespace character between the two halves.
                    ' Letters are accepted in either case.
                    rgx = New Text.RegularExpressions.Regex("^[a-zA-Z]\d[a-zA-Z]\s\d[a-zA-Z]\d$") ' ANA NAN

                Case "CN"

                    rgx = New Text.RegularExpressions.Regex("^((c|C)(n|N)-)?\d{6}$") ' NNNNNN or CN-NNNNNN

                Case "DK"

                    rgx = New Text.RegularExpressions.Regex("^((d|D)(k|K)-)?\d{4}$") ' NNNN or DK-NNNN

                Case "FR"

                    rgx = New Text.RegularExpressions.Regex("^((f|F)-)?\d{5}$") ' NNNNN or F-NNNNN

                Case "DE"

                    rgx = New Text.RegularExpressions.Regex("^((d|D)-)?\d{5}$") ' NNNNN or D-NNNNN

                Case "GR"

                    rgx = New Text.RegularExpressions.Regex("^((g|G)(r|R)-)?\d{5}$") ' NNNNN or GR-NNNNN

                Case "IN"

                    rgx = New Text.RegularExpressions.Regex("^((i|I)(n|N)-)?\d{6}$") ' NNNNNN or IN-NNNNNN

                Case "ID"

                    rgx = New Text.RegularExpressions.Regex("^\d{5}$") ' NNNNN

                Case "IT"

                    rgx = New Text.RegularExpressions.Regex("^((i|I)-)?\d{5}$") ' NNNNN or I-NNNNN

                Case "JP"

                    rgx = New Text.RegularExpressions.Regex("^\d{7}$") ' NNNNNNN

                Case "MY"

                    rgx = New Text.RegularExpressions.Regex("^\d{5}$") ' NNNNN

                Case "MX"

                    rgx = New Text.RegularExpressions.Regex("^((c|C)(p|P)-)?\d{5}$") ' NNNNN or CP-NNNNN

                Case "NL"

                    rgx = New Text.RegularExpressions.Regex("^((n|N)(l|L)-)?\d{4}$") ' NNNN or NL-NNNN

                Case "NO"

                    ' The optional O lets this match "1234", "N-1234" and "NO-1234".
                    rgx = New Text.RegularExpressions.Regex("^((n|N)(o|O)?-)?\d{4}$") ' NNNN or N-NNNN or NO-NNNN

                Case "PH"

                    rgx = New Text.RegularExpressions.Regex("^\d{4}$") ' NNNN

                Case "PR"

                    rgx = New Text.RegularExpressions.Regex("^\d{5}(-\d{4})?$") ' NNNNN or NNNNN-NNNN

                Case "SG"

                    rgx = New Text.RegularExpressions.Regex("^\d{6}$") ' NNNNNN

                Case "ES"

                    rgx = New Text.RegularExpressions.Regex("^\d{5}$") ' NNNNN

                Case "SE"

                    rgx = New Text.RegularExpressions.Regex("^((s|S)(e|E)-)?\d{5}$") ' NNNNN or SE-NNNNN

                Case "CH"

                    rgx = New Text.RegularExpressions.Regex("^((c|C)(h|H)-)?\d{4}$") ' NNNN or CH-NNNN

                Case "TH"

                    rgx = New Text.RegularExpressions.Regex("^\d{5}$") ' NNNNN

                ' Entries without a pattern accept any ZIP code, so True here means "not checked"
                ' rather than "valid".
                Case "GB"

                    Return True ' invalid/unavailable

                Case "US"

                    rgx = New Text.RegularExpressions.Regex("^\d{5}(-\d{4})?$") ' NNNNN or NNNNN-NNNN

                ' Every country not listed above is also accepted without a check.
                Case Else

                    Return True ' invalid/unavailable

            End Select

            ' The ZIP code is not trimmed, so a leading or trailing space makes every pattern
            ' fail. A Nothing ZIP code throws an ArgumentNullException.
            Return rgx.IsMatch(zipCode)

        Catch ex As Exception

            Throw

        Finally

            rgx = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Rejects inputs shorter than three characters after trimming. Otherwise it reads the first
    ''' three characters as a number and rejects the prefixes listed below. "12345" gives 123 and is
    ''' accepted, "00501" gives 0 and is rejected, and "AB123" throws a FormatException from
    ''' Convert.ToInt32, which is rethrown.
    ''' </summary>
    Public Shared Function ValidUSZIPCode(ByVal zip As String) As Boolean

        Try

            ' The length check runs on the trimmed value, so "  12" counts as two characters and
            ' returns False.
            Select Case zip.Trim.Length

                Case Is < 3
                    Return False

                Case Else

                    ' The prefix is converted to an integer, so leading zeros vanish: "099" and
                    ' "99" give the same value.
                    Dim zip3 As Integer = Convert.ToInt32(zip.Trim.Substring(0, 3))

                    ' Every prefix listed in these four groups returns False, and every other
                    ' prefix returns True. The split into groups has no effect on the result.
                    Select Case zip3

                        Case 0, 1, 2, 3, 4, 99, 213, 269, 343, 345, _
                             348, 353, 419, 428, 429, 517, 518, 519, 529

                            Return False

                        Case 533, 536, 568, 569, 578, 579, 589, 621, 643, 659, _
                             682, 694, 695, 696, 697, 698, 699

                            Return False

                        Case 702, 709, 715, 732, 742, 817, 818, 819, 839, 848, _
                             849, 851, 854, 858, 861, 862, 866

                            Return False


                        Case 867, 868, 869, 876, 886, 887, 888, 892, 896, 899, _
                             909, 929, 987

                            Return False

                        Case Else

                            Return True

                    End Select

            End Select

        Catch ex As Exception

            Throw

        End Try


    End Function

    ''' <summary>
    ''' Returns a human-readable pattern for the same two-character country codes that
    ''' ValidZIPCodeFormat checks, with N for a digit and A for a letter. The two Select Case lists
    ''' have to be kept in step, or the text shown will disagree with the check applied.
    ''' </summary>
    Public Shared Function GetCountryZIPCodeFormat(ByVal country As String) As String

        Dim result As String = String.Empty

        Try

            ' Same first-two-characters rule as ValidZIPCodeFormat, and the same
            ' ArgumentOutOfRangeException for inputs shorter than two characters.
            Select Case country.Trim.ToUpper.Substring(0, 2)

                Case "AU"

                    result = "NNNN"

                Case "AT"

                    result = "NNNN or A-NNNN"

                Case "BE"

                    result = "NNNN or B-NNNN"

                Case "BR"

                    result = "NNNNNNNN"

                Case "CA"

                    result = "ANA NAN"

                Case "CN"

                    result = "NNNNNN or CN-NNNNNN"

                Case "DK"

                    result = "NNNN or DK-NNNN"

                Case "FR"

                    result = "NNNNN or F-NNNNN"

                Case "DE"

                    result = "NNNNN or D-NNNNN"

                Case "GR"

                    result = "NNNNN or GR-NNNNN"

                Case "IN"

                    result = "NNNNNN or IN-NNNNNN"

                Case "ID"

                    result = "NNNNN"

                Case "IT"

                    result = "NNNNN or I-NNNNN"

                Case "JP"

                    result = "NNNNNNN"

                Case "MY"

                    result = "NNNNN"

                Case "MX"

                    result = "NNNNN or CP-NNNNN"

                Case "NL"

                    result = "NNNN or NL-NNNN"

                Case "NO"

                    result = "NNNN or N-NNNN or NO-NNNN"

                Case "PH"

                    result = "NNNN"

                Case "PR"

                    result = "NNNNN or NNNNN-NNNN"

                Case "SG"

                    result = "NNNNNN"

                Case "ES"

                    result = "NNNNN"

                Case "SE"

                    result = "NNNNN or SE-NNNNN"

                Case "CH"

                    result = "NNNN or CH-NNNN"

                Case "TH"

                    result = "NNNNN"

                Case "GB"

                    result = "Not Available"

                Case "US"

                    result = "NNNNN or NNNNN-NNNN"

                Case Else

                    result = "Not Available"

            End Select

            Return result

        Catch ex As Exception

            Throw

        End Try


    End Function

    ''' <summary>
    ''' Returns True only for the two-letter codes listed, compared after trimming and upper-casing,
    ''' so " ny" is accepted. Anything else, including an empty string, returns False. A Nothing
    ''' state throws a NullReferenceException, which is rethrown.
    ''' </summary>
    Public Shared Function ValidUSState(ByVal state As String) As Boolean

        Try

            ' The Case groups are only for layout. A match in any of them returns True.
            Select Case state.Trim.ToUpper

                Case "AA", "AE", "AP"

                    Return True

                Case "AS", "MP", "PW", "VI"

                    Return True

                Case "AL", "AK", "AZ", "AR", "CA", _
                     "CO", "CT", "DE", "DC", "FL", _
                     "FM", "GA"

                    Return True

                Case "GU", "HI", "ID", "IL", "IN", _
                     "IA", "KS", "KY", "LA", "ME", _
                     "MH", "MD"

                    Return True

                Case "MA", "MI", "MN", "MS", "MO", "MT", _
                     "NE", "NV", "NH", "NJ", "NM"

                    Return True

                Case "NY", "NC", "ND", "OH", "OK", "OR", _
                     "PA", "PR", "RI", "SC", "SD"

                    Return True

                Case "TN", "TX", "UT", "VT", "VA", "WA", _
                      "WV", "WI", "WY"

                    Return True

            End Select

            Return False

        Catch ex As Exception

            Throw

        End Try


    End Function

    ''' <summary>
    ''' Accepts the listed two-letter codes plus the separately checked NF and PQ, all compared
    ''' after trimming and upper-casing.
    ''' </summary>
    Public Shared Function ValidCanadaState(ByVal state As String) As Boolean

        Try

            Select Case state.Trim.ToUpper

                Case "AB", "BC", "MB", "NB", "NL", _
                     "NS", "NT", "NU", "ON", "PE", _
                     "QC", "SK", "YT"

                    Return True

            End Select

            ' These two codes are tested outside the Select Case but behave the same way as the
            ' listed ones.
            If state.Trim.ToUpper = "NF" Then

                Return True

            End If

            If state.Trim.ToUpper = "PQ" Then

                Return True

            End If

            Return False

        Catch ex As Exception

            Throw

        End Try


    End Function

    ''' <summary>
    ''' Accepts the listed two-letter codes, including OT, after trimming and upper-casing. Any
    ''' other value returns False.
    ''' </summary>
    Public Shared Function ValidMexicoStates(ByVal state As String) As Boolean

        Try

            Select Case state.Trim.ToUpper

                Case "AG", "BC", "BN", "BS", "CH", _
                     "CL", "CM", "CO", "CS", "DF", _
                     "DG", "GR", "GT", "HG", "JA", _
                     "MI", "MO", "MX"

                    Return True

                Case "NA", "NL", "OA", "PU", "QR", _
                     "QT", "SI", "SL", "SO", "TB", _
                     "TL", "TM", "VE", "YU", "ZA"

                    Return True

                Case "OT"

                    Return True

            End Select

            Return False

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Only "PR", in any case and with any surrounding spaces, is accepted.
    ''' </summary>
    Public Shared Function ValidPuertoRicoStates(ByVal state As String) As Boolean

        Try

            Select Case state.Trim.ToUpper

                Case "PR"

                    Return True

            End Select

            Return False

        Catch ex As Exception

            Throw

        End Try


    End Function

    ' validate email address format
    Public Shared Function ValidEmailFormat(ByVal email As String) As Boolean

        Try

            Dim emailRgx As New System.Text.RegularExpressions.Regex( _
                "^([a-zA-Z0-9_\-\.]+)@(([a-zA-Z0-9-]+(\.[a-zA-Z0-9-]+)*(\.[a-zA-Z]{2,}))|" + _
            "(([01]?\d\d?|2[0-4]\d|25[0-5])\.){3}([01]?\d\d?|25[0-5]|2[0-4]\d))$")

            Return emailRgx.IsMatch(email)

        Catch ex As Exception

            Throw

        End Try


    End Function

    ''' <summary>
    ''' Accepts exactly three digits, a hyphen, three digits, a hyphen and four digits.
    ''' "555-123-4567" passes, while "(555) 123-4567" and "5551234567" fail. The input is not
    ''' trimmed.
    ''' </summary>
    Public Shared Function ValidUSTelephoneFormat(ByVal phoneNumber As String) As Boolean

        Try

            Dim phoneRgx As New System.Text.RegularExpressions.Regex( _
                "^\d{3}-\d{3}-\d{4}$")

            Return phoneRgx.IsMatch(phoneNumber)

        Catch ex As Exception

            Throw

        End Try

    End Function

#End Region

#End Region

End Class
