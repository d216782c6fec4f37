Imports System.IO
Imports System.Drawing
Imports System.Text

Imports EllaNex

''' <summary>
''' Holds the tool's settings in memory and mirrors them to one XML file at the path given to the
''' constructor. Property setters change memory only; nothing is written until UpdateConfigFile
''' runs.
''' </summary>
Public Class CConfig

#Region "Declarations"
    ''' <summary>
    ''' Named after CConfig, so the log4net settings for this type control what it writes. Each
    ''' method here sends its failures to this logger with a tag naming the method. In
    ''' LoadConfigFile the tag also names the element and attribute. The exception is not passed on
    ''' to the caller.
    ''' </summary>
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CConfig))

    ''' <summary>
    ''' Written to the root ver attribute and compared with System.Version, so it must stay in
    ''' dotted numeric form with two to four parts. Raising it makes every file with a lower version
    ''' be rebuilt on the next construction. The rebuild keeps values for the elements
    ''' LoadConfigFile recognises and defaults for the rest. A new setting needs a default in
    ''' RestoreDefaultConfiguration, a write in CreateConfigFile, a read case in LoadConfigFile and
    ''' an update in UpdateConfigFile.
    ''' </summary>
    Private Const CONFIG_VER As String = "10.10.01"

    ''' <summary>
    ''' Set once by the constructor. Every read, write and delete in this class uses this path.
    ''' </summary>
    Private _configFilePath As String = String.Empty

    Private Const RENTARA_DEFAULT_DOM_CAR As Integer = 1
    ''' <summary>
    ''' Used in four places: the initializer of _defaultDomClassID, RestoreDefaultConfiguration, the
    ''' fallback when defaultDomesticClass fails to convert, and the RentaRaDefaultDomClass
    ''' property. Changing it moves all four together.
    ''' </summary>
    Private Const RENTARA_DEFAULT_DOM_CLASS As Integer = 2000
    Private Const RENTARA_DEFAULT_INTL_CAR As Integer = 1
    ''' <summary>
    ''' Plays the same four roles for the international class ID. It is the initializer of
    ''' _defaultIntlClassID, the value RestoreDefaultConfiguration sets, the fallback for a bad
    ''' defaultIntlClass attribute and the value of RentaRaDefaultIntlClass.
    ''' </summary>
    Private Const RENTARA_DEFAULT_INTL_CLASS As Integer = 2534

    ''' <summary>
    ''' Read-only and never stored in the XML file, so no load, update or reset changes what it
    ''' returns.
    ''' </summary>
    Public ReadOnly Property RentaRaDefaultDomCarrier() As Integer
        Get
            ' Returns 1, the same value as RENTARA_DEFAULT_DOM_CAR.
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Always the built-in constant, whatever the file says. The value loaded from classOfService
    ''' is exposed by DefaultDomesticClassID, so the two can differ after a load.
    ''' </summary>
    Public ReadOnly Property RentaRaDefaultDomClass() As Integer
        Get
            Return RENTARA_DEFAULT_DOM_CLASS
        End Get
    End Property

    ''' <summary>
    ''' Like the domestic carrier property, this has no backing field and no entry in the file.
    ''' Callers always get 1.
    ''' </summary>
    Public ReadOnly Property RentaRaDefaultIntlCarrier() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Gives the compiled-in international class. DefaultInternationalClassID is the property that
    ''' holds the value read from or saved to the file.
    ''' </summary>
    Public ReadOnly Property RentaRaDefaultIntlClass() As Integer
        Get
            Return RENTARA_DEFAULT_INTL_CLASS
        End Get
    End Property

#Region "RTS Form"
#Region "Appsettings"
    ''' <summary>
    ''' 0 is also the value used when the file holds non-numeric text for the default shipper.
    ''' </summary>
    Private _defaultShipper As Integer = 0
    ''' <summary>
    ''' Mapped to the default attribute of the shipper element. The setter accepts any Integer,
    ''' including negatives. Both CreateConfigFile and UpdateConfigFile write the value back as
    ''' plain integer text.
    ''' </summary>
    Public Property DefaultShipper() As Integer
        Get
            Return _defaultShipper
        End Get
        Set(ByVal Value As Integer)
            _defaultShipper = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as False from the Boolean default, while RestoreDefaultConfiguration and the load
    ''' fallback both use True. On the load-only constructor path, a current file without a display
    ''' attribute on rates therefore leaves this False.
    ''' </summary>
    Private _displayRates As Boolean
    ''' <summary>
    ''' Stored as the display attribute of rates and written as "true" or "false".
    ''' </summary>
    Public Property DisplayRates() As Boolean
        Get
            Return _displayRates
        End Get
        Set(ByVal Value As Boolean)
            _displayRates = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at the same constant that RestoreDefaultConfiguration and the load fallback use, so
    ''' the value is set even when the file has no classOfService element.
    ''' </summary>
    Private _defaultDomClassID As Integer = RENTARA_DEFAULT_DOM_CLASS
    ''' <summary>
    ''' Round-trips through the defaultDomesticClass attribute of classOfService. The file value
    ''' replaces the constant until RestoreDefaultConfiguration runs.
    ''' </summary>
    Public Property DefaultDomesticClassID() As Integer
        Get
            Return _defaultDomClassID
        End Get
        Set(ByVal Value As Integer)
            _defaultDomClassID = Value
        End Set
    End Property

    ''' <summary>
    ''' Initialised from the constant, so a file without defaultIntlClass leaves the compiled-in
    ''' class in place.
    ''' </summary>
    Private _defaultIntlClassID As Integer = RENTARA_DEFAULT_INTL_CLASS
    ''' <summary>
    ''' Saved to the defaultIntlClass attribute of classOfService, as integer text that
    ''' LoadConfigFile converts back with Convert.ToInt32.
    ''' </summary>
    Public Property DefaultInternationalClassID() As Integer
        Get
            Return _defaultIntlClassID
        End Get
        Set(ByVal Value As Integer)
            _defaultIntlClassID = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/shipmentType,weight"
    ''' <summary>
    ''' Matches the type attribute of shipmentType. Both writers save it in lower case, so a value
    ''' set as "Package" is stored as "package". Memory keeps the mixed-case text until a later load
    ''' brings the lower-case form back.
    ''' </summary>
    Private _defaultShipmentType As String = "package"
    ''' <summary>
    ''' No list of allowed values is checked. Whatever string is set here is saved.
    ''' </summary>
    Public Property DefaultShipmentType() As String
        Get
            Return _defaultShipmentType
        End Get
        Set(ByVal Value As String)
            _defaultShipmentType = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True in RestoreDefaultConfiguration and in the load fallback, but the field
    ''' itself starts False. This matters only on the load-only path, when shipmentType has no
    ''' displayPackage attribute.
    ''' </summary>
    Private _displayPackageType As Boolean
    ''' <summary>
    ''' Persisted as the displayPackage attribute on shipmentType.
    ''' </summary>
    Public Property DisplayPackageType() As Boolean
        Get
            Return _displayPackageType
        End Get
        Set(ByVal Value As Boolean)
            _displayPackageType = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern: the field starts False, while reset and fallback give True. It is
    ''' read from and saved to displayCarrierEnvelope on shipmentType.
    ''' </summary>
    Private _displayCarEnvType As Boolean
    Public Property DisplayCarrierEnvelopeType() As Boolean
        Get
            Return _displayCarEnvType
        End Get
        Set(ByVal Value As Boolean)
            _displayCarEnvType = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs displayBatchOfMail on shipmentType. Reset and the load fallback give True, but the
    ''' bare field starts False.
    ''' </summary>
    Private _displayBatchType As Boolean
    Public Property DisplayBatchOfMailType() As Boolean
        Get
            Return _displayBatchType
        End Get
        Set(ByVal Value As Boolean)
            _displayBatchType = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as the display attribute of weight. The loader tells it apart from the other display
    ''' attributes only because it is read inside the WEIGHT branch.
    ''' </summary>
    Private _displayWeight As Boolean
    Public Property DisplayWeight() As Boolean
        Get
            Return _displayWeight
        End Get
        Set(ByVal Value As Boolean)
            _displayWeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Whole pounds only. Fractional text in the file is rounded when it is read.
    ''' </summary>
    Private _defaultWtLbs As Integer = 1
    ''' <summary>
    ''' Saved with Integer.ToString as whole digits in the lbs attribute of weight, so no fraction
    ''' ever reaches the file from this property.
    ''' </summary>
    Public Property DefaultWeightLbs() As Integer
        Get
            Return _defaultWtLbs
        End Get
        Set(ByVal Value As Integer)
            _defaultWtLbs = Value
        End Set
    End Property

    ''' <summary>
    ''' Cut to one decimal place when read from the file. A value set through the property is kept
    ''' and saved as given.
    ''' </summary>
    Private _defaultWtOzs As Decimal = 0D
    ''' <summary>
    ''' Saved in the ozs attribute of weight. A value with two decimals set here is written in full
    ''' but is cut to one place when read back. For example, 2.45 is saved as 2.45 and loads as 2.4.
    ''' </summary>
    Public Property DefaultWeightOzs() As Decimal
        Get
            Return _defaultWtOzs
        End Get
        Set(ByVal Value As Decimal)
            _defaultWtOzs = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/uspsCertifiedForms"
    ''' <summary>
    ''' Backs the enable attribute of uspsCertifiedForms. Its start value, its reset value and its
    ''' load fallback are all False.
    ''' </summary>
    Private _uspsCertForms As Boolean
    Public Property USPSCertifiedForms() As Boolean
        Get
            Return _uspsCertForms
        End Get
        Set(ByVal Value As Boolean)
            _uspsCertForms = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer. It stays Nothing until RestoreDefaultConfiguration or
    ''' ResetUSPSCertifiedFormsConfig runs, or the file supplies a url attribute.
    ''' </summary>
    Private _uspsCertUrl As String
    ''' <summary>
    ''' Written to the url attribute of website and read back trimmed. UpdateConfigFile calls Trim
    ''' on it, so it must hold a string before a save.
    ''' </summary>
    Public Property USPSCertifiedFormsURL() As String
        Get
            Return _uspsCertUrl
        End Get
        Set(ByVal Value As String)
            _uspsCertUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, so it is Nothing until a reset or a loginId attribute sets it.
    ''' UpdateConfigFile calls Trim on it, so it needs a value before any save.
    ''' </summary>
    Private _uspsCertLoginId As String
    ''' <summary>
    ''' Persisted as loginId on website. The loader matches the attribute name in any letter case.
    ''' </summary>
    Public Property USPSCertifiedFormsLoginId() As String
        Get
            Return _uspsCertLoginId
        End Get
        Set(ByVal Value As String)
            _uspsCertLoginId = Value
        End Set
    End Property

    ''' <summary>
    ''' Has the same lifecycle as the login ID: it is Nothing until a reset or a load. Saved as
    ''' senderId on website.
    ''' </summary>
    Private _uspsCertSenderId As String
    Public Property USPSCertifiedFormsSenderId() As String
        Get
            Return _uspsCertSenderId
        End Get
        Set(ByVal Value As String)
            _uspsCertSenderId = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from the email attribute of website, not from the email element, which holds only
    ''' send and onDemandOption.
    ''' </summary>
    Private _uspsCertEmail As String
    Public Property USPSCertifiedFormsEmail() As String
        Get
            Return _uspsCertEmail
        End Get
        Set(ByVal Value As String)
            _uspsCertEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as duns on the uspsCertifiedForms element itself, next to enable. An empty attribute
    ''' loads as an empty string.
    ''' </summary>
    Private _uspsCertDuns As String
    Public Property USPSCertifiedFormsDUNS() As String
        Get
            Return _uspsCertDuns
        End Get
        Set(ByVal Value As String)
            _uspsCertDuns = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as optionalLabel on forms. The reset value is the string "3", which is kept as text
    ''' and never parsed here.
    ''' </summary>
    Private _uspsCertOptionLabel As String
    Public Property USPSCertifiedFormsOptionalLabel() As String
        Get
            Return _uspsCertOptionLabel
        End Get
        Set(ByVal Value As String)
            _uspsCertOptionLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Enable flag of the lcd811 element, which sits inside forms in the file CreateConfigFile
    ''' writes. Text that does not convert loads as False.
    ''' </summary>
    Private _uspsCertLcd811 As Boolean
    Public Property USPSCertifiedFormsLCD811Form() As Boolean
        Get
            Return _uspsCertLcd811
        End Get
        Set(ByVal Value As Boolean)
            _uspsCertLcd811 = Value
        End Set
    End Property

    ''' <summary>
    ''' Text from the version attribute of lcd811. A reset gives the string "1". The loader only
    ''' trims it, so no numeric check applies.
    ''' </summary>
    Private _uspsCertLcd811Ver As String
    Public Property USPSCertifiedFormsLCD811Version() As String
        Get
            Return _uspsCertLcd811Ver
        End Get
        Set(ByVal Value As String)
            _uspsCertLcd811Ver = Value
        End Set
    End Property

    ''' <summary>
    ''' Enable flag of cel43, the sibling of lcd811 inside forms. It starts False, resets to False
    ''' and falls back to False.
    ''' </summary>
    Private _uspsCertCel43 As Boolean
    Public Property USPSCertifiedFormsCEL43Form() As Boolean
        Get
            Return _uspsCertCel43
        End Get
        Set(ByVal Value As Boolean)
            _uspsCertCel43 = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/email"
    ''' <summary>
    ''' Maps to the send attribute on the email element. False is the start value, the reset value
    ''' and the fallback, so all three paths agree.
    ''' </summary>
    Private _sendEmail As Boolean
    Public Property SendEmail() As Boolean
        Get
            Return _sendEmail
        End Get
        Set(ByVal Value As Boolean)
            _sendEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to onDemandOption on email. It is False whenever no valid value is read.
    ''' </summary>
    Private _emailOnDemandOpt As Boolean
    Public Property EmailOnDemandOption() As Boolean
        Get
            Return _emailOnDemandOpt
        End Get
        Set(ByVal Value As Boolean)
            _emailOnDemandOpt = Value
        End Set
    End Property

    ''' <summary>
    ''' Read from the from attribute of address. CreateConfigFile writes it as held and
    ''' UpdateConfigFile writes it trimmed. The loader trims too, so memory holds trimmed text after
    ''' any load.
    ''' </summary>
    Private _fromEmailAdd As String
    Public Property FromEmailAddress() As String
        Get
            Return _fromEmailAdd
        End Get
        Set(ByVal Value As String)
            _fromEmailAdd = Value
        End Set
    End Property

    ''' <summary>
    ''' The to attribute of address, handled like the sender address. No address format is checked
    ''' anywhere in this class.
    ''' </summary>
    Private _toEmailAdd As String
    Public Property ToEmailAddress() As String
        Get
            Return _toEmailAdd
        End Get
        Set(ByVal Value As String)
            _toEmailAdd = Value
        End Set
    End Property

    ''' <summary>
    ''' The cc attribute of address. An empty string is saved as an empty attribute, not left out.
    ''' </summary>
    Private _ccEmailAdd As String
    Public Property CCEmailAddress() As String
        Get
            Return _ccEmailAdd
        End Get
        Set(ByVal Value As String)
            _ccEmailAdd = Value
        End Set
    End Property

    ''' <summary>
    ''' The initializer and RestoreDefaultConfiguration give "normal", but the load fallback in the
    ''' MESSAGE branch gives an empty string. UpdateConfigFile saves it lower-cased and untrimmed,
    ''' and CreateConfigFile saves it as held.
    ''' </summary>
    Private _msgPriority As String = "normal"
    Public Property MessagePriority() As String
        Get
            Return _msgPriority
        End Get
        Set(ByVal Value As String)
            _msgPriority = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as subject on message. CreateConfigFile writes it untrimmed, and UpdateConfigFile
    ''' writes it trimmed.
    ''' </summary>
    Private _msgSubject As String = "EMS WebView RTS Submitted"
    Public Property MessageSubject() As String
        Get
            Return _msgSubject
        End Get
        Set(ByVal Value As String)
            _msgSubject = Value
        End Set
    End Property

    ''' <summary>
    ''' The host attribute of smtp. It is Nothing until a reset or a load, and a reset gives an
    ''' empty string.
    ''' </summary>
    Private _smtpHost As String
    Public Property SMTPHost() As String
        Get
            Return _smtpHost
        End Get
        Set(ByVal Value As String)
            _smtpHost = Value
        End Set
    End Property

    ''' <summary>
    ''' Also the value used when the file's port is non-numeric or out of Int32 range.
    ''' </summary>
    Private _smtpPort As Integer = 25
    ''' <summary>
    ''' Saved as port on smtp with Integer.ToString. The extra Trim in UpdateConfigFile leaves that
    ''' digit text unchanged.
    ''' </summary>
    Public Property SMTPPort() As Integer
        Get
            Return _smtpPort
        End Get
        Set(ByVal Value As Integer)
            _smtpPort = Value
        End Set
    End Property

    ''' <summary>
    ''' The ssl attribute of smtp, stored as "true" or "false".
    ''' </summary>
    Private _smtpSSL As Boolean
    Public Property SMTPSSL() As Boolean
        Get
            Return _smtpSSL
        End Get
        Set(ByVal Value As Boolean)
            _smtpSSL = Value
        End Set
    End Property

    ''' <summary>
    ''' The authentication attribute of smtp. The domain, user name and password are stored whether
    ''' or not this flag is set.
    ''' </summary>
    Private _smtpAuth As Boolean
    Public Property SMTPAuthentication() As Boolean
        Get
            Return _smtpAuth
        End Get
        Set(ByVal Value As Boolean)
            _smtpAuth = Value
        End Set
    End Property

    ''' <summary>
    ''' authDomain on smtp. It is trimmed on load and on update, and written as held on create.
    ''' </summary>
    Private _smtpAuthDomain As String
    Public Property SMTPAuthenticationDomain() As String
        Get
            Return _smtpAuthDomain
        End Get
        Set(ByVal Value As String)
            _smtpAuthDomain = Value
        End Set
    End Property

    ''' <summary>
    ''' authUserName on smtp, with the same trimming rules as the domain.
    ''' </summary>
    Private _smtpAuthUserName As String
    Public Property SMTPAuthenticationUserName() As String
        Get
            Return _smtpAuthUserName
        End Get
        Set(ByVal Value As String)
            _smtpAuthUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Read from and written to the authPassword attribute as given. This class applies no encoding
    ''' to it.
    ''' </summary>
    Private _smtpAuthPassword As String
    ''' <summary>
    ''' authPassword on smtp. The loader trims it, so leading or trailing spaces in the stored text
    ''' do not survive a load.
    ''' </summary>
    Public Property SMTPAuthenticationPassword() As String
        Get
            Return _smtpAuthPassword
        End Get
        Set(ByVal Value As String)
            _smtpAuthPassword = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/SectionCustomization"
    ''' <summary>
    ''' The display attribute of shipToAddressSection. Reset and fallback give True, while the bare
    ''' field starts False.
    ''' </summary>
    Private _displayShipToSection As Boolean
    Public Property DisplayShipToAddressSection() As Boolean
        Get
            Return _displayShipToSection
        End Get
        Set(ByVal Value As Boolean)
            _displayShipToSection = Value
        End Set
    End Property

    ''' <summary>
    ''' The required attribute of shipToAddressSection. It is False after a reset and after a bad
    ''' value.
    ''' </summary>
    Private _shipToRequired As Boolean
    Public Property ShipToAddressRequired() As Boolean
        Get
            Return _shipToRequired
        End Get
        Set(ByVal Value As Boolean)
            _shipToRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' The required attribute of carrierSection. Other sections use the same attribute name, and
    ''' the loader keeps them apart by the element branch it is in.
    ''' </summary>
    Private _carrierRequired As Boolean
    Public Property CarrierRequired() As Boolean
        Get
            Return _carrierRequired
        End Get
        Set(ByVal Value As Boolean)
            _carrierRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' displayDropDownList on carrierSection. It is True after a reset and after a bad value.
    ''' </summary>
    Private _displayCarrierDDL As Boolean
    Public Property DisplayCarrierDropDownList() As Boolean
        Get
            Return _displayCarrierDDL
        End Get
        Set(ByVal Value As Boolean)
            _displayCarrierDDL = Value
        End Set
    End Property

    ''' <summary>
    ''' displayBestWay on carrierSection. It is True after a reset and after a bad value.
    ''' </summary>
    Private _displayCarrierBestWay As Boolean
    Public Property DisplayCarrierBestWay() As Boolean
        Get
            Return _displayCarrierBestWay
        End Get
        Set(ByVal Value As Boolean)
            _displayCarrierBestWay = Value
        End Set
    End Property

    ''' <summary>
    ''' display on account1Section. Like the other display flags, the bare field starts False while
    ''' reset and fallback give True.
    ''' </summary>
    Private _displayAcct1Section As Boolean
    Public Property DisplayAccount1Section() As Boolean
        Get
            Return _displayAcct1Section
        End Get
        Set(ByVal Value As Boolean)
            _displayAcct1Section = Value
        End Set
    End Property

    ''' <summary>
    ''' required on account1Section. It is False after a reset and after text that does not convert.
    ''' </summary>
    Private _acct1Required As Boolean
    Public Property Account1Required() As Boolean
        Get
            Return _acct1Required
        End Get
        Set(ByVal Value As Boolean)
            _acct1Required = Value
        End Set
    End Property

    ''' <summary>
    ''' rename on account1Section. A reset gives an empty string. Any text is accepted and is
    ''' trimmed on load and on save.
    ''' </summary>
    Private _acct1Rename As String
    Public Property RenameAccount1() As String
        Get
            Return _acct1Rename
        End Get
        Set(ByVal Value As String)
            _acct1Rename = Value
        End Set
    End Property

    ''' <summary>
    ''' display on account2Section, with the same start, reset and fallback values as the first
    ''' account section.
    ''' </summary>
    Private _displayAcct2Section As Boolean
    Public Property DisplayAccount2Section() As Boolean
        Get
            Return _displayAcct2Section
        End Get
        Set(ByVal Value As Boolean)
            _displayAcct2Section = Value
        End Set
    End Property

    ''' <summary>
    ''' required on account2Section. It is False after a reset and after a bad value.
    ''' </summary>
    Private _acct2Required As Boolean
    Public Property Account2Required() As Boolean
        Get
            Return _acct2Required
        End Get
        Set(ByVal Value As Boolean)
            _acct2Required = Value
        End Set
    End Property

    ''' <summary>
    ''' rename on account2Section, free text trimmed on load and save.
    ''' </summary>
    Private _acct2Rename As String
    Public Property RenameAccount2() As String
        Get
            Return _acct2Rename
        End Get
        Set(ByVal Value As String)
            _acct2Rename = Value
        End Set
    End Property

    ''' <summary>
    ''' display on account3Section. Reset and fallback give True.
    ''' </summary>
    Private _displayAcct3Section As Boolean
    Public Property DisplayAccount3Section() As Boolean
        Get
            Return _displayAcct3Section
        End Get
        Set(ByVal Value As Boolean)
            _displayAcct3Section = Value
        End Set
    End Property

    ''' <summary>
    ''' required on account3Section. It is False after a reset and after a bad value.
    ''' </summary>
    Private _acct3Required As Boolean
    Public Property Account3Required() As Boolean
        Get
            Return _acct3Required
        End Get
        Set(ByVal Value As Boolean)
            _acct3Required = Value
        End Set
    End Property

    ''' <summary>
    ''' rename on account3Section. A reset gives an empty string, and the text is trimmed on load
    ''' and save.
    ''' </summary>
    Private _acct3Rename As String
    Public Property RenameAccount3() As String
        Get
            Return _acct3Rename
        End Get
        Set(ByVal Value As String)
            _acct3Rename = Value
        End Set
    End Property

    ''' <summary>
    ''' display on shippingNotesSection. That element has no required attribute in the file.
    ''' </summary>
    Private _displayNotesSection As Boolean
    Public Property DisplayShippingNotesSection() As Boolean
        Get
            Return _displayNotesSection
        End Get
        Set(ByVal Value As Boolean)
            _displayNotesSection = Value
        End Set
    End Property

    ''' <summary>
    ''' rename on shippingNotesSection. It is trimmed on load and save, and empty after a reset.
    ''' </summary>
    Private _notesRename As String
    Public Property RenameNotes() As String
        Get
            Return _notesRename
        End Get
        Set(ByVal Value As String)
            _notesRename = Value
        End Set
    End Property
#End Region
#End Region

#Region "AddressBook Form"
#Region "ConfigSections/addressBook"
    ''' <summary>
    ''' The edit attribute of addressBook. The loader's ADDRESSBOOK case compares the whole name, so
    ''' it never fires for address, and the ADDRESS case never fires for addressBook.
    ''' </summary>
    Private _editAddressbookRecords As Boolean
    Public Property EnableEditAddressBook() As Boolean
        Get
            Return _editAddressbookRecords
        End Get
        Set(ByVal Value As Boolean)
            _editAddressbookRecords = Value
        End Set
    End Property

    ''' <summary>
    ''' display on attention, which CreateConfigFile writes as a child of addressBook. It is True
    ''' after a reset and after a bad value.
    ''' </summary>
    Private _displayAttention As Boolean
    Public Property DisplayAttention() As Boolean
        Get
            Return _displayAttention
        End Get
        Set(ByVal Value As Boolean)
            _displayAttention = Value
        End Set
    End Property

    ''' <summary>
    ''' display on additionalEmails, the other child of addressBook. It is True after a reset and
    ''' after a bad value.
    ''' </summary>
    Private _displayGlobalEmail As Boolean
    Public Property DisplayAdditionalEmails() As Boolean
        Get
            Return _displayGlobalEmail
        End Get
        Set(ByVal Value As Boolean)
            _displayGlobalEmail = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/userDefinedLinks/link1"
    ''' <summary>
    ''' display on link1 inside userDefinedLinks. Unlike the section flags, False is the start
    ''' value, the reset value and the fallback.
    ''' </summary>
    Private _link1Display As Boolean
    Public Property Link1Display() As Boolean
        Get
            Return _link1Display
        End Get
        Set(ByVal Value As Boolean)
            _link1Display = Value
        End Set
    End Property

    ''' <summary>
    ''' url on link1. It is trimmed on load and on update, and written as held on create.
    ''' </summary>
    Private _link1URL As String
    Public Property Link1URL() As String
        Get
            Return _link1URL
        End Get
        Set(ByVal Value As String)
            _link1URL = Value
        End Set
    End Property

    ''' <summary>
    ''' text on link1, with the same trimming rules as its URL.
    ''' </summary>
    Private _link1Text As String
    Public Property Link1Text() As String
        Get
            Return _link1Text
        End Get
        Set(ByVal Value As String)
            _link1Text = Value
        End Set
    End Property

    ''' <summary>
    ''' tooltip on link1, spelled in lower case in the file. UpdateConfigFile looks up that exact
    ''' spelling.
    ''' </summary>
    Private _link1ToolTip As String
    Public Property Link1ToolTip() As String
        Get
            Return _link1ToolTip
        End Get
        Set(ByVal Value As String)
            _link1ToolTip = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/userDefinedLinks/link2"
    ''' <summary>
    ''' display on link2. It is False at start, after a reset and after a bad value.
    ''' </summary>
    Private _link2Display As Boolean
    Public Property Link2Display() As Boolean
        Get
            Return _link2Display
        End Get
        Set(ByVal Value As Boolean)
            _link2Display = Value
        End Set
    End Property

    ''' <summary>
    ''' url on link2, trimmed on load and update.
    ''' </summary>
    Private _link2URL As String
    Public Property Link2URL() As String
        Get
            Return _link2URL
        End Get
        Set(ByVal Value As String)
            _link2URL = Value
        End Set
    End Property

    ''' <summary>
    ''' text on link2, trimmed on load and update.
    ''' </summary>
    Private _link2Text As String
    Public Property Link2Text() As String
        Get
            Return _link2Text
        End Get
        Set(ByVal Value As String)
            _link2Text = Value
        End Set
    End Property

    ''' <summary>
    ''' tooltip on link2. Its lower-case attribute name must match for UpdateConfigFile to find it.
    ''' </summary>
    Private _link2ToolTip As String
    Public Property Link2ToolTip() As String
        Get
            Return _link2ToolTip
        End Get
        Set(ByVal Value As String)
            _link2ToolTip = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/userDefinedLinks/link3"
    ''' <summary>
    ''' display on link3. It is False at start, after a reset and after a bad value.
    ''' </summary>
    Private _link3Display As Boolean
    Public Property Link3Display() As Boolean
        Get
            Return _link3Display
        End Get
        Set(ByVal Value As Boolean)
            _link3Display = Value
        End Set
    End Property

    ''' <summary>
    ''' url on link3, trimmed on load and update.
    ''' </summary>
    Private _link3URL As String
    Public Property Link3URL() As String
        Get
            Return _link3URL
        End Get
        Set(ByVal Value As String)
            _link3URL = Value
        End Set
    End Property

    ''' <summary>
    ''' text on link3, trimmed on load and update.
    ''' </summary>
    Private _link3Text As String
    Public Property Link3Text() As String
        Get
            Return _link3Text
        End Get
        Set(ByVal Value As String)
            _link3Text = Value
        End Set
    End Property

    ''' <summary>
    ''' tooltip on link3, looked up in lower case when saving.
    ''' </summary>
    Private _link3ToolTip As String
    Public Property Link3ToolTip() As String
        Get
            Return _link3ToolTip
        End Get
        Set(ByVal Value As String)
            _link3ToolTip = Value
        End Set
    End Property
#End Region

#Region "ConfigSections/userDefinedLinks/link4"
    ''' <summary>
    ''' display on link4. It is False at start, after a reset and after a bad value.
    ''' </summary>
    Private _link4Display As Boolean
    Public Property Link4Display() As Boolean
        Get
            Return _link4Display
        End Get
        Set(ByVal Value As Boolean)
            _link4Display = Value
        End Set
    End Property

    ''' <summary>
    ''' url on link4, trimmed on load and update.
    ''' </summary>
    Private _link4URL As String
    Public Property Link4URL() As String
        Get
            Return _link4URL
        End Get
        Set(ByVal Value As String)
            _link4URL = Value
        End Set
    End Property

    ''' <summary>
    ''' text on link4, trimmed on load and update.
    ''' </summary>
    Private _link4Text As String
    Public Property Link4Text() As String
        Get
            Return _link4Text
        End Get
        Set(ByVal Value As String)
            _link4Text = Value
        End Set
    End Property

    ''' <summary>
    ''' tooltip on link4, looked up in lower case when saving.
    ''' </summary>
    Private _link4ToolTip As String
    Public Property Link4ToolTip() As String
        Get
            Return _link4ToolTip
        End Get
        Set(ByVal Value As String)
            _link4ToolTip = Value
        End Set
    End Property
#End Region
#End Region

#End Region

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Takes one of three paths. A current file is loaded. A file with an older or unreadable
    ''' version is rebuilt, carrying over the values LoadConfigFile recognises. A missing file is
    ''' created with defaults. On the load-only path defaults are not restored first, so an
    ''' attribute absent from the file leaves the field initializer in place, which for most string
    ''' settings is Nothing. Each step logs its own errors instead of throwing, so no exception
    ''' leaves these steps.
    ''' </summary>
    Public Sub New(ByVal configFilePath As String)
        ' Stored before anything else because DoesConfigFileExist, CheckConfigXMLVer,
        ' LoadConfigFile and CreateConfigFile all read this field instead of taking a path
        ' argument.
        _configFilePath = configFilePath

        'Check if the config file exists
        If DoesConfigFileExist() Then
            'Check if version number matches
            If CheckConfigXMLVer() Then
                'If version matches then load the file
                LoadConfigFile()
            Else
                'If out of date then save current settings then create new config file
                CreateConfigFile(True)
            End If
        Else
            'If it doesn't exist, create it from scratch
            CreateConfigFile(False)
        End If
    End Sub

    ''' <summary>
    ''' With restoreDefaults True, only the in-memory values are reset. The file is not read,
    ''' checked or written. UpdateConfigFile saves them, but only if the file already exists. With
    ''' False this behaves like the one-argument constructor.
    ''' </summary>
    Public Sub New(ByVal configFilePath As String, ByVal restoreDefaults As Boolean)
        ' Set first, as in the one-argument constructor. On the restoreDefaults path it is kept so
        ' that a later UpdateConfigFile knows which file to rewrite.
        _configFilePath = configFilePath

        'Based on conditions below reset all values to default
        Select Case restoreDefaults
            ' Selects on a Boolean. True takes the reset branch, and False falls to Case Else.
            Case True
                ' After this call every string field is non-Nothing, so an UpdateConfigFile that
                ' follows does not fail on Trim or ToLower.
                RestoreDefaultConfiguration()
            ' Runs the same sequence as the one-argument constructor: load a current file, rebuild
            ' an older one, or create a missing one.
            Case Else
                'Check if the config file exists
                If DoesConfigFileExist() Then
                    'Check if version number matches
                    If CheckConfigXMLVer() Then
                        'If version matches then load the file
                        LoadConfigFile()
                    Else
                        'If out of date then save current settings then create new config file
                        CreateConfigFile(True)
                    End If
                Else
                    'If it doesn't exist, create it from scratch
                    CreateConfigFile(False)
                End If
        End Select
    End Sub
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' File.Exists returns False instead of throwing for a null, empty or invalid path, or one the
    ''' process cannot access. All of these lead the constructors to try to create the file.
    ''' </summary>
    Private Function DoesConfigFileExist() As Boolean
        ' Guards File.Exists. Any exception it raises is logged and treated as no file.
        Try
            Return File.Exists(_configFilePath)
        Catch ex As Exception
            log.Error("CConfig.DoesConfigFileExist", ex)
            ' False makes the constructors create the file and makes DeleteConfigXMLFile skip its
            ' delete.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets every setting to its default without touching the file. After this call all string
    ''' settings are non-Nothing, which the .Trim and .ToLower calls in UpdateConfigFile and
    ''' CreateConfigFile rely on.
    ''' </summary>
    Public Sub RestoreDefaultConfiguration()
        Try
            ' Logged at debug level, so a reset can be told apart from a load in the log.
            log.Debug("Restoring default config values")

            'appSettings settings
            _defaultShipper = 0
            ' Set to True here although the field starts as False. A reset and a load-only
            ' construction can therefore disagree for a file that lacks this attribute.
            _displayRates = True
            ' Uses the same constants as the field initializers, so a reset gives the same class
            ' IDs as a new object.
            _defaultDomClassID = RENTARA_DEFAULT_DOM_CLASS
            _defaultIntlClassID = RENTARA_DEFAULT_INTL_CLASS

            'configSection/shipmentType
            _defaultShipmentType = "package"
            ' The three shipment-type flags all reset to True.
            _displayPackageType = True
            _displayCarEnvType = True
            _displayBatchType = True

            'configSection/weight
            _displayWeight = True
            ' One pound and zero ounces, matching the initializers and the load fallbacks for lbs
            ' and ozs.
            _defaultWtLbs = 1
            _defaultWtOzs = 0D

            'configSections/uspsCertifiedForms
            ResetUSPSCertifiedFormsConfig()

            'configSections/email
            _sendEmail = False
            ' Both email switches reset to False.
            _emailOnDemandOpt = False
            ' Set to empty strings rather than Nothing, so the writers and UpdateConfigFile can
            ' call Trim on every address.
            _fromEmailAdd = String.Empty
            _toEmailAdd = String.Empty
            _ccEmailAdd = String.Empty
            ' Reset to "normal" here, while a failed priority load in LoadConfigFile gives an
            ' empty string.
            _msgPriority = "normal"
            _msgSubject = "EMS WebView RTS Submitted"
            _smtpHost = String.Empty
            ' Port 25 also matches the initializer and the fallback for a bad port attribute.
            _smtpPort = 25
            _smtpSSL = False
            _smtpAuth = False
            _smtpAuthDomain = String.Empty
            _smtpAuthUserName = String.Empty
            ' Emptied together with the authentication domain and user name.
            _smtpAuthPassword = String.Empty

            'configSections/sectionCustomization
            'configSection/shipToAddressSection
            _displayShipToSection = True
            ' The ship-to section resets to displayed but not required.
            _shipToRequired = False
            'configSection/carrierSection
            _carrierRequired = False
            ' The carrier section resets to displayed drop-down and best-way options, with
            ' required False.
            _displayCarrierDDL = True
            _displayCarrierBestWay = True
            'configSection/account1Section
            _displayAcct1Section = True
            _acct1Required = False
            ' Each rename text resets to an empty string, not Nothing.
            _acct1Rename = String.Empty
            'configSection/account2Section
            _displayAcct2Section = True
            _acct2Required = False
            _acct2Rename = String.Empty
            'configSection/account3Section
            _displayAcct3Section = True
            _acct3Required = False
            _acct3Rename = String.Empty
            'configSection/shippingNotesSection
            _displayNotesSection = True
            ' Notes reset to displayed with an empty rename.
            _notesRename = String.Empty

            'addressBook
            _editAddressbookRecords = True
            'addressBook/attention
            _displayAttention = True
            'addressBook/additionalEmails
            _displayGlobalEmail = True

            'userDefinedLinks/link1
            _link1Display = False
            ' Text, URL and tooltip are cleared for each of the four links, and each link's
            ' display flag is set to False.
            _link1Text = String.Empty
            _link1URL = String.Empty
            _link1ToolTip = String.Empty
            'userDefinedLinks/link2
            _link2Display = False
            _link2Text = String.Empty
            _link2URL = String.Empty
            _link2ToolTip = String.Empty
            'userDefinedLinks/link3
            _link3Display = False
            _link3Text = String.Empty
            _link3URL = String.Empty
            _link3ToolTip = String.Empty
            'userDefinedLinks/link4
            _link4Display = False
            _link4Text = String.Empty
            _link4URL = String.Empty
            _link4ToolTip = String.Empty
        Catch ex As Exception
            ' Only logged, so a reset that fails part-way keeps the fields assigned before the
            ' error, and the caller is not told.
            log.Error("CConfig.RestoreDefaultConfiguration", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file forward-only and matches every element by its upper-cased name alone,
    ''' whatever its parent, so element and attribute names are case-insensitive here. Each setting
    ''' is overwritten wherever its attribute appears, and if an element occurs twice the last one
    ''' wins. An absent attribute leaves the field as it was before the call. A value that fails to
    ''' convert is logged and replaced by that field's fallback, and reading goes on. Malformed XML
    ''' or an unreadable file throws out of Read into the outer catch.
    ''' </summary>
    Private Sub LoadConfigFile()
        ' Declared outside the Try so that the Finally can close the reader on every exit path.
        Dim xmlReader As System.Xml.XmlTextReader = Nothing
        Try
            ' Opens the configuration file at the stored path. Any failure to open or parse it
            ' surfaces as an exception handled by the outer catch.
            xmlReader = New System.Xml.XmlTextReader(_configFilePath)
            ' With no resolver, DTDs and external entities referenced by the file are not fetched.
            xmlReader.XmlResolver = Nothing

            ' Visits every node in document order, including nested children and end tags, until
            ' the end of the file.
            While xmlReader.Read
                Select Case xmlReader.NodeType
                    ' Acts only on element start tags. Text, comments, whitespace and end tags
                    ' fall through. Container elements such as appSettings, configSections and
                    ' userDefinedLinks match no case and are passed over.
                    Case System.Xml.XmlNodeType.Element
                        ' Elements are matched by name only, never by position. A name added
                        ' anywhere in the file that equals one of these cases would also set the
                        ' fields below, so element names must stay unique across the whole file.
                        Select Case xmlReader.Name.ToUpper
                            Case "SHIPPER" 'The EMS WebView default shipper (when user first signs in)
                                ' An element with no attributes is skipped, and the fields it
                                ' would set keep their current values.
                                If xmlReader.HasAttributes Then
                                    ' Walks the attributes of the current element. The next outer
                                    ' Read then moves on to the following node from the attribute
                                    ' the reader stands on.
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            ' Attribute names are upper-cased as well, so default,
                                            ' Default and DEFAULT all match. Any other attribute
                                            ' on shipper is ignored.
                                            Case "DEFAULT"
                                                Try
                                                    ' Convert.ToInt32 rejects empty text, non-numeric
                                                    ' text, decimal text such as "1.5" and values
                                                    ' outside the Int32 range. Each of these falls back
                                                    ' to 0.
                                                    _defaultShipper = Convert.ToInt32(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [shipper.default]", ex)
                                                    ' 0 matches the field initializer and the reset
                                                    ' value.
                                                    _defaultShipper = 0
                                                End Try
                                        End Select
                                    End While
                                End If
                            ' Only the display attribute is read here. The same name on other
                            ' elements is handled in their own branches.
                            Case "RATES"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    ' Convert.ToBoolean accepts "true" or "false" in any
                                                    ' case, with surrounding spaces. Text such as "1",
                                                    ' "0", "yes" or an empty string throws and takes the
                                                    ' fallback.
                                                    _displayRates = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [rates.display]", ex)
                                                    ' True matches RestoreDefaultConfiguration, not the
                                                    ' False the field starts with.
                                                    _displayRates = True
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Reads both class IDs. Each attribute is converted on its own, so a
                            ' bad domestic value does not affect the international one.
                            Case "CLASSOFSERVICE"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            ' Same rules as the shipper value. A bad value falls
                                            ' back to the same constant the field starts with.
                                            Case "DEFAULTDOMESTICCLASS"
                                                Try
                                                    _defaultDomClassID = Convert.ToInt32(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [carrier.defaultDomesticClass]", ex)
                                                    _defaultDomClassID = RENTARA_DEFAULT_DOM_CLASS
                                                End Try
                                            ' International class, with the same conversion and
                                            ' fallback rules as the domestic one.
                                            Case "DEFAULTINTLCLASS"
                                                Try
                                                    _defaultIntlClassID = Convert.ToInt32(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [carrier.defaultIntlClass]", ex)
                                                    _defaultIntlClassID = RENTARA_DEFAULT_INTL_CLASS
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' The name ENABLE appears on uspsCertifiedForms, lcd811 and cel43.
                            ' Each is handled inside its own element branch, so the three flags
                            ' never overwrite each other.
                            Case "USPSCERTIFIEDFORMS"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "ENABLE"
                                                Try
                                                    _uspsCertForms = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [uspsCertifiedForms.enable]", ex)
                                                    ' False is also the reset value for this flag.
                                                    _uspsCertForms = False
                                                End Try
                                            Case "DUNS"
                                                ' Text values are only trimmed. An empty attribute
                                                ' yields an empty string, and no fallback applies.
                                                _uspsCertDuns = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' website holds four text attributes. None is converted, so each is
                            ' taken as trimmed text.
                            Case "WEBSITE"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "URL"
                                                ' Replaces the reset URL even when the attribute is
                                                ' present but blank, leaving an empty string.
                                                _uspsCertUrl = xmlReader.Value.Trim
                                            Case "LOGINID"
                                                _uspsCertLoginId = xmlReader.Value.Trim
                                            Case "SENDERID"
                                                _uspsCertSenderId = xmlReader.Value.Trim
                                            Case "EMAIL"
                                                _uspsCertEmail = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' Only optionalLabel is read from forms. Its children lcd811 and cel43
                            ' are reached by later Read calls and handled in their own cases.
                            Case "FORMS"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "OPTIONALLABEL"
                                                _uspsCertOptionLabel = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' Reads the enable flag and version text of lcd811.
                            Case "LCD811"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "ENABLE"
                                                Try
                                                    _uspsCertLcd811 = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [uspsCertifiedForms.lcd811.enable]", ex)
                                                    _uspsCertLcd811 = False
                                                End Try
                                            ' Kept as text after trimming. No numeric form is
                                            ' required.
                                            Case "VERSION"
                                                _uspsCertLcd811Ver = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' Only enable is read from cel43.
                            Case "CEL43"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "ENABLE"
                                                Try
                                                    _uspsCertCel43 = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [uspsCertifiedForms.cel43.enable]", ex)
                                                    _uspsCertCel43 = False
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Matches only the email element. The email attribute of website is
                            ' handled in the WEBSITE branch, because attribute names are compared
                            ' only inside each element's own attribute loop.
                            Case "EMAIL" 'The Email section
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            ' send and onDemandOption are the only attributes read
                                            ' from email.
                                            Case "SEND"
                                                Try
                                                    _sendEmail = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [email.send]", ex)
                                                    _sendEmail = False
                                                End Try
                                            ' Converted with the same Boolean rules as send, with
                                            ' False as the fallback.
                                            Case "ONDEMANDOPTION"
                                                Try
                                                    _emailOnDemandOpt = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [email.onDemandOption]", ex)
                                                    _emailOnDemandOpt = False
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Each address is free text. No format check is done, so any string,
                            ' including an empty one, is stored.
                            Case "ADDRESS"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "FROM"
                                                Try
                                                    _fromEmailAdd = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [address.from]", ex)
                                                    _fromEmailAdd = String.Empty
                                                End Try
                                            Case "TO"
                                                Try
                                                    _toEmailAdd = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [address.to]", ex)
                                                    _toEmailAdd = String.Empty
                                                End Try
                                            Case "CC"
                                                Try
                                                    _ccEmailAdd = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [address.cc]", ex)
                                                    _ccEmailAdd = String.Empty
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' priority is kept in the case found in the file. UpdateConfigFile
                            ' lowercases it when saving.
                            Case "MESSAGE"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "PRIORITY"
                                                Try
                                                    _msgPriority = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [message.priority]", ex)
                                                    ' The fallback here is an empty string, not the
                                                    ' "normal" that RestoreDefaultConfiguration sets.
                                                    _msgPriority = String.Empty
                                                End Try
                                            Case "SUBJECT"
                                                Try
                                                    _msgSubject = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [message.subject]", ex)
                                                    _msgSubject = String.Empty
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Seven attributes are read from smtp. Any of them may be absent,
                            ' which leaves that field unchanged.
                            Case "SMTP"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "HOST"
                                                Try
                                                    _smtpHost = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.host]", ex)
                                                    _smtpHost = String.Empty
                                                End Try
                                            Case "PORT"
                                                Try
                                                    ' Any Int32 is accepted, with no range check against
                                                    ' valid port numbers. Non-numeric text, or text that
                                                    ' overflows Int32, gives 25.
                                                    _smtpPort = Convert.ToInt32(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.port]", ex)
                                                    _smtpPort = 25
                                                End Try
                                            ' ssl and authentication are the two Boolean
                                            ' attributes on smtp, and both fall back to False.
                                            Case "SSL"
                                                Try
                                                    _smtpSSL = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.ssl]", ex)
                                                    _smtpSSL = False
                                                End Try
                                            Case "AUTHENTICATION"
                                                Try
                                                    _smtpAuth = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.authentication]", ex)
                                                    _smtpAuth = False
                                                End Try
                                            ' The three authentication strings are taken as
                                            ' trimmed text.
                                            Case "AUTHDOMAIN"
                                                Try
                                                    _smtpAuthDomain = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.authDomain]", ex)
                                                    _smtpAuthDomain = String.Empty
                                                End Try
                                            Case "AUTHUSERNAME"
                                                Try
                                                    _smtpAuthUserName = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.authUserName]", ex)
                                                    _smtpAuthUserName = String.Empty
                                                End Try
                                            Case "AUTHPASSWORD"
                                                Try
                                                    _smtpAuthPassword = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [smtp.authPassword]", ex)
                                                    _smtpAuthPassword = String.Empty
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' The type attribute and three display flags share this one element.
                            Case "SHIPMENTTYPE"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            ' The attribute is named type, although the field and
                                            ' the log tag speak of a default.
                                            Case "TYPE"
                                                Try
                                                    _defaultShipmentType = xmlReader.Value.Trim
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [shipmentType.default]", ex)
                                                    ' Same as the initializer and the reset value.
                                                    _defaultShipmentType = "package"
                                                End Try
                                            ' Each display flag on shipmentType falls back to True
                                            ' when its text does not convert.
                                            Case "DISPLAYPACKAGE"
                                                Try
                                                    _displayPackageType = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [package.display]", ex)
                                                    _displayPackageType = True
                                                End Try
                                            Case "DISPLAYCARRIERENVELOPE"
                                                Try
                                                    _displayCarEnvType = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [carrierEnvelope.display]", ex)
                                                    _displayCarEnvType = True
                                                End Try
                                            Case "DISPLAYBATCHOFMAIL"
                                                Try
                                                    _displayBatchType = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [batchOfMail.display]", ex)
                                                    _displayBatchType = True
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Reads a display flag and the two parts of the default weight.
                            Case "WEIGHT"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            ' Falls back to True, the reset value.
                                            Case "DISPLAY"
                                                Try
                                                    _displayWeight = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [weight.display]", ex)
                                                    _displayWeight = True
                                                End Try
                                            Case "LBS"
                                                Try
                                                    ' The text is read as a decimal and then converted
                                                    ' with Convert.ToInt32, which rounds half to even:
                                                    ' "2.5" gives 2, "3.5" gives 4 and "2.6" gives 3.
                                                    ' Parsing uses the current culture's decimal
                                                    ' separator.
                                                    _defaultWtLbs = Convert.ToInt32(Convert.ToDecimal(xmlReader.Value.Trim))
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [weight.lbs]", ex)
                                                    _defaultWtLbs = 1
                                                End Try
                                            Case "OZS"
                                                Try
                                                    ' Keeps one decimal place by truncating toward zero.
                                                    ' For "3.79": 3.79 × 10 = 37.9, truncated to 37,
                                                    ' divided by 10 gives 3.7. For "-1.25" the result is
                                                    ' -1.2. Decimal arithmetic keeps these results
                                                    ' exact.
                                                    _defaultWtOzs = Math.Truncate(Convert.ToDecimal(xmlReader.Value.Trim) * 10) / 10
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [weight.ozs]", ex)
                                                    _defaultWtOzs = 0D
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Reads display and required for the ship-to section. Display falls
                            ' back to True and required to False.
                            Case "SHIPTOADDRESSSECTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayShipToSection = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [shipToAddressSection.display]", ex)
                                                    _displayShipToSection = True
                                                End Try
                                            Case "REQUIRED"
                                                Try
                                                    _shipToRequired = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [shipToAddressSection.required]", ex)
                                                    _shipToRequired = False
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' Reads the required flag and two display flags for the carrier
                            ' section.
                            Case "CARRIERSECTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "REQUIRED"
                                                Try
                                                    _carrierRequired = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [carrierSection.required]", ex)
                                                    _carrierRequired = False
                                                End Try
                                            ' Falls back to True, like the other display flags of
                                            ' this section.
                                            Case "DISPLAYDROPDOWNLIST"
                                                Try
                                                    _displayCarrierDDL = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [carrierSection.displayDropDownList]", ex)
                                                    _displayCarrierDDL = True
                                                End Try
                                            Case "DISPLAYBESTWAY"
                                                Try
                                                    _displayCarrierBestWay = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [carrierSection.displayBestWay]", ex)
                                                    _displayCarrierBestWay = True
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' The three account sections are handled alike. display and required
                            ' are Booleans, and rename is trimmed text with no fallback.
                            Case "ACCOUNT1SECTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayAcct1Section = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [account1Section.display]", ex)
                                                    _displayAcct1Section = True
                                                End Try
                                            Case "REQUIRED"
                                                Try
                                                    _acct1Required = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [account1Section.required]", ex)
                                                    _acct1Required = False
                                                End Try
                                            ' Stored even when empty, replacing any earlier
                                            ' rename.
                                            Case "RENAME"
                                                _acct1Rename = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If

                            ' Same handling as account1Section, for the second account fields.
                            Case "ACCOUNT2SECTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayAcct2Section = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [account2Section.display]", ex)
                                                    _displayAcct2Section = True
                                                End Try
                                            Case "REQUIRED"
                                                Try
                                                    _acct2Required = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [account2Section.required]", ex)
                                                    _acct2Required = False
                                                End Try
                                            Case "RENAME"
                                                _acct2Rename = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If

                            ' Same handling as account1Section, for the third account fields.
                            Case "ACCOUNT3SECTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayAcct3Section = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [account3Section.display]", ex)
                                                    _displayAcct3Section = True
                                                End Try
                                            Case "REQUIRED"
                                                Try
                                                    _acct3Required = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [account3Section.required]", ex)
                                                    _acct3Required = False
                                                End Try
                                            Case "RENAME"
                                                _acct3Rename = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If

                            ' Has display and rename but no required attribute.
                            Case "SHIPPINGNOTESSECTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayNotesSection = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [shippingNotesSection.display]", ex)
                                                    _displayNotesSection = True
                                                End Try
                                            Case "RENAME"
                                                _notesRename = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If

                            ' The full upper-cased name must match, so ADDRESSBOOK and ADDRESS
                            ' never catch each other's element.
                            Case "ADDRESSBOOK"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "EDIT"
                                                Try
                                                    _editAddressbookRecords = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [addressBook.edit]", ex)
                                                    _editAddressbookRecords = True
                                                End Try
                                        End Select
                                    End While
                                End If
                            ' attention is a child of addressBook in files this class writes, but
                            ' this case would match it anywhere in the document.
                            Case "ATTENTION"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayAttention = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [attention.display]", ex)
                                                    _displayAttention = True
                                                End Try
                                        End Select
                                    End While
                                End If
                            ' Reads only display from additionalEmails. It falls back to True.
                            Case "ADDITIONALEMAILS"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _displayGlobalEmail = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [additionalEmails.display]", ex)
                                                    _displayGlobalEmail = True
                                                End Try
                                        End Select
                                    End While
                                End If

                            ' The four link branches are identical apart from the fields they set.
                            ' display is a Boolean with False as its fallback, while text, url and
                            ' tooltip are trimmed text.
                            Case "LINK1"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _link1Display = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [link1.display]", ex)
                                                    _link1Display = False
                                                End Try
                                            ' The attribute names are compared upper-cased, so
                                            ' tooltip, toolTip and TOOLTIP all match here, while
                                            ' UpdateConfigFile needs the exact lower-case name.
                                            Case "TEXT"
                                                _link1Text = xmlReader.Value.Trim
                                            Case "URL"
                                                _link1URL = xmlReader.Value.Trim
                                            Case "TOOLTIP"
                                                _link1ToolTip = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' Same handling as link1, for the second link's fields.
                            Case "LINK2"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _link2Display = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [link2.display]", ex)
                                                    _link2Display = False
                                                End Try
                                            Case "TEXT"
                                                _link2Text = xmlReader.Value.Trim
                                            Case "URL"
                                                _link2URL = xmlReader.Value.Trim
                                            Case "TOOLTIP"
                                                _link2ToolTip = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' Same handling as link1, for the third link's fields.
                            Case "LINK3"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _link3Display = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [link3.display]", ex)
                                                    _link3Display = False
                                                End Try
                                            Case "TEXT"
                                                _link3Text = xmlReader.Value.Trim
                                            Case "URL"
                                                _link3URL = xmlReader.Value.Trim
                                            Case "TOOLTIP"
                                                _link3ToolTip = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                            ' Same handling as link1, for the fourth link's fields.
                            Case "LINK4"
                                If xmlReader.HasAttributes Then
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToUpper
                                            Case "DISPLAY"
                                                Try
                                                    _link4Display = Convert.ToBoolean(xmlReader.Value.Trim)
                                                Catch ex As Exception
                                                    log.Error("CConfig.LoadConfigFile [link4.display]", ex)
                                                    _link4Display = False
                                                End Try
                                            Case "TEXT"
                                                _link4Text = xmlReader.Value.Trim
                                            Case "URL"
                                                _link4URL = xmlReader.Value.Trim
                                            Case "TOOLTIP"
                                                _link4ToolTip = xmlReader.Value.Trim
                                        End Select
                                    End While
                                End If
                        End Select
                End Select
            End While

            ' Logged only when the whole document was read without an exception reaching the outer
            ' catch.
            log.Debug("Config File loaded")
        Catch ex As Exception
            ' Logs the parse or file error before the defaults replace every value read so far.
            log.Error("CConfig.LoadConfigFile", ex)

            ' Resets every field, including those already read from the file, so a parse error
            ' late in the file also discards the values before it.
            RestoreDefaultConfiguration()
        Finally
            ' Checked because the reader's own construction may be what failed.
            If xmlReader IsNot Nothing Then
                ' Releases the file handle, so a following delete or rewrite of the same path can
                ' open it.
                xmlReader.Close()
                xmlReader = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the existing file with the current property values. It reads the file from disk
    ''' first, so the file must already exist; if it does not, GetXMLString throws, the error is
    ''' logged and False is returned. Only attributes already present are changed and none are
    ''' added. Attributes(...) and GetElementsByTagName are case-sensitive. An element missing
    ''' entirely is skipped because its node list is empty. A missing or differently cased attribute
    ''' makes the lookup return Nothing, and the save fails with False. String properties must not
    ''' be Nothing, because .Trim and .ToLower on Nothing throw and the save then returns False.
    ''' </summary>
    Public Function UpdateConfigFile() As Boolean
        ' Declared before the Try so that the Finally can release both references on every exit
        ' path.
        Dim xmlDOC As System.Xml.XmlDocument = Nothing
        Dim xmlNodeList As System.Xml.XmlNodeList = Nothing

        Try
            xmlDOC = New System.Xml.XmlDocument
            ' No resolver, so DTDs and external entities in the file are not fetched while the
            ' document loads.
            xmlDOC.XmlResolver = Nothing
            ' The file is parsed in full before any change. XML that is not well-formed stops the
            ' update here, and the file is left as it was.
            xmlDOC.LoadXml(GetXMLString())
            ' Set after LoadXml, so whitespace between elements was already dropped when the
            ' document was built. The indented writer below lays the file out again.
            xmlDOC.PreserveWhitespace = True
            log.Debug("XML Doc loaded for updating")

            'Shipper
            xmlNodeList = xmlDOC.GetElementsByTagName("shipper")
            ' For Each with Exit For takes the first element of that name in document order. When
            ' none exists the body never runs.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating default shipper node")
                ' Written as integer text, which Convert.ToInt32 in LoadConfigFile reads back.
                xNode.Attributes("default").Value = _defaultShipper.ToString
                ' Only the first element of each name is changed. LoadConfigFile reads every
                ' occurrence and keeps the last one, so when an element is duplicated the saved
                ' value is not the one read back.
                Exit For
            Next

            'Rates
            xmlNodeList = xmlDOC.GetElementsByTagName("rates")
            ' Changes only the display attribute of the first rates element.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating rates node")
                ' Booleans are written in lower case, which Convert.ToBoolean reads back.
                xNode.Attributes("display").Value = _displayRates.ToString.ToLower
                Exit For
            Next

            'Class of Service
            xmlNodeList = xmlDOC.GetElementsByTagName("classOfService")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating carrier node")
                ' Both attributes must exist on the first classOfService element. Otherwise the
                ' lookup returns Nothing and the update stops with False.
                xNode.Attributes("defaultDomesticClass").Value = _defaultDomClassID.ToString
                xNode.Attributes("defaultIntlClass").Value = _defaultIntlClassID.ToString
                Exit For
            Next

            'uspsCertifiedForms
            xmlNodeList = xmlDOC.GetElementsByTagName("uspsCertifiedForms")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating USPS Certified Forms node")
                ' Written as "true" or "false", replacing the "True" or "False" that
                ' CreateConfigFile first wrote.
                xNode.Attributes("enable").Value = _uspsCertForms.ToString.ToLower
                xNode.Attributes("duns").Value = _uspsCertDuns.Trim
                Exit For
            Next
            ' Looked up across the whole document, not only below uspsCertifiedForms, so the first
            ' website element anywhere is the one changed.
            xmlNodeList = xmlDOC.GetElementsByTagName("website")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating USPS Certified Forms/website node")
                ' All four website attributes must be present, and each backing field must hold a
                ' string.
                xNode.Attributes("url").Value = _uspsCertUrl.Trim
                xNode.Attributes("loginId").Value = _uspsCertLoginId.Trim
                xNode.Attributes("senderId").Value = _uspsCertSenderId.Trim
                xNode.Attributes("email").Value = _uspsCertEmail.Trim
                Exit For
            Next
            ' Changes only optionalLabel. The nested lcd811 and cel43 elements are updated by
            ' their own lookups.
            xmlNodeList = xmlDOC.GetElementsByTagName("forms")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating USPS Certified Forms/forms node")
                xNode.Attributes("optionalLabel").Value = _uspsCertOptionLabel.Trim
                Exit For
            Next
            ' lcd811 and cel43 are found by name alone, so their nesting inside forms does not
            ' matter here.
            xmlNodeList = xmlDOC.GetElementsByTagName("lcd811")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating USPS Certified Forms/forms/lcd811 node")
                xNode.Attributes("enable").Value = _uspsCertLcd811.ToString.ToLower
                xNode.Attributes("version").Value = _uspsCertLcd811Ver.Trim
                Exit For
            Next
            xmlNodeList = xmlDOC.GetElementsByTagName("cel43")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating USPS Certified Forms/forms/cel43 node")
                xNode.Attributes("enable").Value = _uspsCertCel43.ToString.ToLower
                Exit For
            Next

            'Email
            xmlNodeList = xmlDOC.GetElementsByTagName("email")
            ' Matches only elements named email. The email attribute on website is not an element,
            ' and this loop does not touch it.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating email node")
                xNode.Attributes("send").Value = _sendEmail.ToString.ToLower
                xNode.Attributes("onDemandOption").Value = _emailOnDemandOpt.ToString.ToLower
                Exit For
            Next
            ' The name must equal address exactly, so addressBook is not matched here.
            xmlNodeList = xmlDOC.GetElementsByTagName("address")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating email address node")
                xNode.Attributes("from").Value = _fromEmailAdd.Trim
                xNode.Attributes("to").Value = _toEmailAdd.Trim
                xNode.Attributes("cc").Value = _ccEmailAdd.Trim
                Exit For
            Next
            xmlNodeList = xmlDOC.GetElementsByTagName("message")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating email message node")
                ' Lower-cased but not trimmed, unlike the other text values.
                xNode.Attributes("priority").Value = _msgPriority.ToLower
                xNode.Attributes("subject").Value = _msgSubject.Trim
                Exit For
            Next
            ' All seven smtp attributes must already exist on the first smtp element.
            xmlNodeList = xmlDOC.GetElementsByTagName("smtp")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating email smtp node")
                xNode.Attributes("host").Value = _smtpHost.Trim
                ' Integer text for the port, read back with Convert.ToInt32.
                xNode.Attributes("port").Value = _smtpPort.ToString.Trim
                xNode.Attributes("ssl").Value = _smtpSSL.ToString.ToLower
                xNode.Attributes("authentication").Value = _smtpAuth.ToString.ToLower
                xNode.Attributes("authDomain").Value = _smtpAuthDomain.Trim
                xNode.Attributes("authUserName").Value = _smtpAuthUserName.Trim
                xNode.Attributes("authPassword").Value = _smtpAuthPassword.Trim
                Exit For
            Next

            'shipmentType
            xmlNodeList = xmlDOC.GetElementsByTagName("shipmentType")
            ' Updates the type and the three display flags on the first shipmentType element.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating shipmentType node")
                ' Saved in lower case. The loader keeps the case it finds, so "Package" in the
                ' file reads as "Package" until the next save.
                xNode.Attributes("type").Value = _defaultShipmentType.ToLower
                xNode.Attributes("displayPackage").Value = _displayPackageType.ToString.ToLower
                xNode.Attributes("displayCarrierEnvelope").Value = _displayCarEnvType.ToString.ToLower
                xNode.Attributes("displayBatchOfMail").Value = _displayBatchType.ToString.ToLower
                Exit For
            Next

            'weight
            xmlNodeList = xmlDOC.GetElementsByTagName("weight")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating weight node")
                xNode.Attributes("display").Value = _displayWeight.ToString.ToLower
                ' Integer text with no fraction, which the loader's decimal step reads unchanged.
                xNode.Attributes("lbs").Value = _defaultWtLbs.ToString
                ' Decimal.ToString uses the current culture, as does Convert.ToDecimal when the
                ' file is read back. The value therefore round-trips only under the same culture.
                xNode.Attributes("ozs").Value = _defaultWtOzs.ToString
                Exit For
            Next

            'shipToAddressSection
            xmlNodeList = xmlDOC.GetElementsByTagName("shipToAddressSection")
            ' Needs both display and required on shipToAddressSection.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Ship To Address Section node")
                xNode.Attributes("display").Value = _displayShipToSection.ToString.ToLower
                xNode.Attributes("required").Value = _shipToRequired.ToString.ToLower
                Exit For
            Next

            'carrierSection
            xmlNodeList = xmlDOC.GetElementsByTagName("carrierSection")
            ' Needs required, displayDropDownList and displayBestWay on carrierSection.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Carrier Section node")
                xNode.Attributes("required").Value = _carrierRequired.ToString.ToLower
                xNode.Attributes("displayDropDownList").Value = _displayCarrierDDL.ToString.ToLower
                xNode.Attributes("displayBestWay").Value = _displayCarrierBestWay.ToString.ToLower
                Exit For
            Next

            'account1Section
            xmlNodeList = xmlDOC.GetElementsByTagName("account1Section")
            ' Each account section needs display, required and rename present, or the save fails.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Account 1 Section node")
                xNode.Attributes("display").Value = _displayAcct1Section.ToString.ToLower
                xNode.Attributes("required").Value = _acct1Required.ToString.ToLower
                xNode.Attributes("rename").Value = _acct1Rename.Trim
                Exit For
            Next

            'account2Section
            xmlNodeList = xmlDOC.GetElementsByTagName("account2Section")
            ' Same three attributes for the second account section.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Account 2 Section node")
                xNode.Attributes("display").Value = _displayAcct2Section.ToString.ToLower
                xNode.Attributes("required").Value = _acct2Required.ToString.ToLower
                xNode.Attributes("rename").Value = _acct2Rename.Trim
                Exit For
            Next

            'account3Section
            xmlNodeList = xmlDOC.GetElementsByTagName("account3Section")
            ' Same three attributes for the third account section.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Account 3 Section node")
                xNode.Attributes("display").Value = _displayAcct3Section.ToString.ToLower
                xNode.Attributes("required").Value = _acct3Required.ToString.ToLower
                xNode.Attributes("rename").Value = _acct3Rename.Trim
                Exit For
            Next

            'shippingNotesSection
            xmlNodeList = xmlDOC.GetElementsByTagName("shippingNotesSection")
            ' Needs display and rename on shippingNotesSection.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Shipping Notes Section node")
                xNode.Attributes("display").Value = _displayNotesSection.ToString.ToLower
                xNode.Attributes("rename").Value = _notesRename.Trim
                Exit For
            Next

            'addressBook
            xmlNodeList = xmlDOC.GetElementsByTagName("addressBook")
            ' Only edit is set on addressBook. Its children attention and additionalEmails are
            ' found by their own lookups below.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Address Book node")
                xNode.Attributes("edit").Value = _editAddressbookRecords.ToString.ToLower
                Exit For
            Next
            'attention
            xmlNodeList = xmlDOC.GetElementsByTagName("attention")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Attention node")
                xNode.Attributes("display").Value = _displayAttention.ToString.ToLower
                Exit For
            Next
            'additionalEmails
            xmlNodeList = xmlDOC.GetElementsByTagName("additionalEmails")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Additional Emails node")
                xNode.Attributes("display").Value = _displayGlobalEmail.ToString.ToLower
                Exit For
            Next

            'userDefinedLinks/link1
            xmlNodeList = xmlDOC.GetElementsByTagName("link1")
            ' The four link lookups use the element names link1 to link4 and set the same four
            ' attributes on each.
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Link1 node")
                xNode.Attributes("display").Value = _link1Display.ToString.ToLower
                xNode.Attributes("url").Value = _link1URL.Trim
                xNode.Attributes("text").Value = _link1Text.Trim
                ' The attribute name is all lower case, the spelling CreateConfigFile writes.
                xNode.Attributes("tooltip").Value = _link1ToolTip.Trim
                Exit For
            Next
            'userDefinedLinks/link2
            xmlNodeList = xmlDOC.GetElementsByTagName("link2")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Link2 node")
                xNode.Attributes("display").Value = _link2Display.ToString.ToLower
                xNode.Attributes("url").Value = _link2URL.Trim
                xNode.Attributes("text").Value = _link2Text.Trim
                xNode.Attributes("tooltip").Value = _link2ToolTip.Trim
                Exit For
            Next
            'userDefinedLinks/link3
            xmlNodeList = xmlDOC.GetElementsByTagName("link3")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Link3 node")
                xNode.Attributes("display").Value = _link3Display.ToString.ToLower
                xNode.Attributes("url").Value = _link3URL.Trim
                xNode.Attributes("text").Value = _link3Text.Trim
                xNode.Attributes("tooltip").Value = _link3ToolTip.Trim
                Exit For
            Next
            'userDefinedLinks/link4
            xmlNodeList = xmlDOC.GetElementsByTagName("link4")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                log.Debug("Updating Link4 node")
                xNode.Attributes("display").Value = _link4Display.ToString.ToLower
                xNode.Attributes("url").Value = _link4URL.Trim
                xNode.Attributes("text").Value = _link4Text.Trim
                xNode.Attributes("tooltip").Value = _link4ToolTip.Trim
                Exit For
            Next

            ' The writer is opened only after every attribute has been set in memory, so a failure
            ' in the edits above leaves the file on disk unchanged. Opening the writer on the path
            ' replaces the existing contents.
            Dim xmlTxtWriter As System.Xml.XmlTextWriter = Nothing
            Try
                ' Encoding.UTF8 writes a byte-order mark, which File.OpenText in GetXMLString
                ' recognises when the file is read again.
                xmlTxtWriter = New System.Xml.XmlTextWriter(_configFilePath, System.Text.Encoding.UTF8)
                ' Uses the writer's default indentation of two spaces, the same width
                ' CreateConfigFile sets explicitly.
                xmlTxtWriter.Formatting = System.Xml.Formatting.Indented
                ' Writes the whole in-memory document, including any elements and attributes this
                ' class does not know, so unknown content survives an update.
                xmlDOC.Save(xmlTxtWriter)
                log.Debug("Successfully updated EMS WebView config file")

                ' The Finally below still runs before the caller receives True, so the writer is
                ' flushed and closed first.
                Return True
            Catch ex As Exception
                log.Error("CConfig.UpdateConfigFile", ex)

                ' A failure while writing is logged here. The file may already have been opened
                ' for writing by then.
                Return False
            Finally
                If xmlTxtWriter IsNot Nothing Then
                    ' Runs even when Save failed, pushing any buffered output to the file before
                    ' it is closed.
                    xmlTxtWriter.Flush()
                    xmlTxtWriter.Close()
                    xmlTxtWriter = Nothing
                End If
            End Try
        Catch ex As Exception
            ' Reached for failures before the writer opens: a missing or unreadable file, XML that
            ' does not parse, a missing attribute or a Nothing string. In all of these the file on
            ' disk is unchanged.
            log.Error("CConfig.UpdateConfigFile", ex)

            Return False
        Finally
            xmlDOC = Nothing
            xmlNodeList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a complete new file from the current field values, with CONFIG_VER on the root. With
    ''' updatingVer True, the old file's values are read over the defaults before it is replaced.
    ''' Errors are logged and not thrown.
    ''' </summary>
    Private Sub CreateConfigFile(ByVal updatingVer As Boolean)
        ' Declared outside the Try so that the Finally can close it if writing fails part-way.
        Dim xmlTxtWriter As System.Xml.XmlTextWriter = Nothing

        Try
            ' Order matters here. Defaults go in first so that any element or attribute the old
            ' file lacks keeps its default. The old file is then read over them, and it is deleted
            ' only after that read. If the old file cannot be parsed, LoadConfigFile falls back to
            ' defaults, so the rebuilt file holds defaults only.
            RestoreDefaultConfiguration()
            ' True only on the version-rebuild path taken by the constructors.
            If updatingVer Then
                ' Reads the old file over the defaults just set. Its own errors are caught inside
                ' it and end in another reset.
                LoadConfigFile()
                ' The old file is removed before the new one is opened. If the write below then
                ' fails, the path may hold no file or a partial one. The next construction then
                ' either creates a file from defaults or fails the version check and rebuilds.
                DeleteConfigXMLFile()
            End If

            log.Debug("Creating RentaRaConfig.xml file")
            ' Replaces any file at this path.
            xmlTxtWriter = New System.Xml.XmlTextWriter(_configFilePath, System.Text.Encoding.UTF8)
            ' Writes one element tree. Each WriteStartElement needs a matching WriteEndElement, in
            ' the same order.
            With xmlTxtWriter
                .Formatting = System.Xml.Formatting.Indented
                ' Two spaces per nesting level.
                .Indentation = 2
                ' Passing True writes standalone="yes" in the XML declaration.
                .WriteStartDocument(True)
                ' The root name must match, including its case, the name CheckConfigXMLVer looks
                ' up.
                .WriteStartElement("RentaRaConfiguration")
                ' The version written here is what lets the next construction take the load-only
                ' path.
                .WriteAttributeString("ver", CONFIG_VER)
                ' The layout is the root, then appSettings. appSettings holds shipper, rates,
                ' classOfService, uspsCertifiedForms (with website and forms, and lcd811 and cel43
                ' inside forms) and email (with address, message and smtp).
                .WriteStartElement("appSettings")
                'Shipper
                .WriteStartElement("shipper")
                ' ToLower leaves integer text unchanged.
                .WriteAttributeString("default", _defaultShipper.ToString.ToLower)
                .WriteEndElement()
                'Rates
                .WriteStartElement("rates")
                .WriteAttributeString("display", _displayRates.ToString.ToLower)
                .WriteEndElement()
                'Class of Service
                .WriteStartElement("classOfService")
                ' Both class IDs are written as integer text on one element.
                .WriteAttributeString("defaultDomesticClass", _defaultDomClassID.ToString)
                .WriteAttributeString("defaultIntlClass", _defaultIntlClassID.ToString)
                .WriteEndElement()
                'uspsCertifiedForms
                .WriteStartElement("uspsCertifiedForms")
                ' The enable flags in this group are written as "True" or "False".
                ' Convert.ToBoolean reads either case, and UpdateConfigFile rewrites them in lower
                ' case.
                .WriteAttributeString("enable", _uspsCertForms.ToString)
                ' Every string is non-Nothing here, because RestoreDefaultConfiguration ran first
                ' and the loader only assigns trimmed strings.
                .WriteAttributeString("duns", _uspsCertDuns.Trim)
                .WriteStartElement("website")
                .WriteAttributeString("url", _uspsCertUrl.Trim)
                .WriteAttributeString("loginId", _uspsCertLoginId.Trim)
                .WriteAttributeString("senderId", _uspsCertSenderId.Trim)
                .WriteAttributeString("email", _uspsCertEmail.Trim)
                .WriteEndElement()
                .WriteStartElement("forms")
                .WriteAttributeString("optionalLabel", _uspsCertOptionLabel.Trim)
                .WriteStartElement("lcd811")
                .WriteAttributeString("enable", _uspsCertLcd811.ToString)
                .WriteAttributeString("version", _uspsCertLcd811Ver.Trim)
                .WriteEndElement()
                .WriteStartElement("cel43")
                .WriteAttributeString("enable", _uspsCertCel43.ToString)
                .WriteEndElement()
                ' Closes forms. The next line closes uspsCertifiedForms.
                .WriteEndElement()
                ' After this call appSettings is the open element again, ready for email.
                .WriteEndElement()

                'Email
                .WriteStartElement("email")
                ' The email switches are written in lower case, unlike the certified-forms enable
                ' flags above.
                .WriteAttributeString("send", _sendEmail.ToString.ToLower)
                .WriteAttributeString("onDemandOption", _emailOnDemandOpt.ToString.ToLower)
                .WriteStartElement("address")
                ' The addresses are written as held, without Trim, unlike in UpdateConfigFile.
                .WriteAttributeString("from", _fromEmailAdd)
                .WriteAttributeString("to", _toEmailAdd)
                .WriteAttributeString("cc", _ccEmailAdd)
                .WriteEndElement()
                .WriteStartElement("message")
                ' Priority and subject are written as held. UpdateConfigFile later lowercases the
                ' priority and trims the subject.
                .WriteAttributeString("priority", _msgPriority)
                .WriteAttributeString("subject", _msgSubject)
                .WriteEndElement()
                .WriteStartElement("smtp")
                .WriteAttributeString("host", _smtpHost)
                ' Integer text, read back with Convert.ToInt32.
                .WriteAttributeString("port", _smtpPort.ToString)
                .WriteAttributeString("ssl", _smtpSSL.ToString.ToLower)
                .WriteAttributeString("authentication", _smtpAuth.ToString.ToLower)
                .WriteAttributeString("authDomain", _smtpAuthDomain)
                .WriteAttributeString("authUserName", _smtpAuthUserName)
                ' Written as plain text, like every other attribute.
                .WriteAttributeString("authPassword", _smtpAuthPassword)
                .WriteEndElement()
                ' Closes email. The next line closes appSettings.
                .WriteEndElement()

                ' Closes appSettings, so configSections becomes its sibling under the root.
                .WriteEndElement()

                ' Holds the shipment, weight and section settings that follow.
                .WriteStartElement("configSections")
                'shipmentType
                .WriteStartElement("shipmentType")
                ' Lower-cased, as in UpdateConfigFile.
                .WriteAttributeString("type", _defaultShipmentType.ToLower)
                .WriteAttributeString("displayPackage", _displayPackageType.ToString.ToLower)
                .WriteAttributeString("displayCarrierEnvelope", _displayCarEnvType.ToString.ToLower)
                .WriteAttributeString("displayBatchOfMail", _displayBatchType.ToString.ToLower)
                .WriteEndElement()
                'weight
                .WriteStartElement("weight")
                .WriteAttributeString("display", _displayWeight.ToString.ToLower)
                .WriteAttributeString("lbs", _defaultWtLbs.ToString)
                ' Decimal text in the current culture, so the separator depends on the culture
                ' settings of the process that writes the file.
                .WriteAttributeString("ozs", _defaultWtOzs.ToString)
                .WriteEndElement()

                'shipToAddressSection
                .WriteStartElement("shipToAddressSection")
                ' The section elements each carry only flat attributes and no children.
                .WriteAttributeString("display", _displayShipToSection.ToString.ToLower)
                .WriteAttributeString("required", _shipToRequired.ToString.ToLower)
                .WriteEndElement()

                'carrierSection
                .WriteStartElement("carrierSection")
                .WriteAttributeString("required", _carrierRequired.ToString.ToLower)
                .WriteAttributeString("displayDropDownList", _displayCarrierDDL.ToString.ToLower)
                .WriteAttributeString("displayBestWay", _displayCarrierBestWay.ToString.ToLower)
                .WriteEndElement()

                ' The three account sections share one layout: display, required and rename.
                .WriteStartElement("account1Section")
                .WriteAttributeString("display", _displayAcct1Section.ToString.ToLower)
                .WriteAttributeString("required", _acct1Required.ToString.ToLower)
                .WriteAttributeString("rename", _acct1Rename.Trim)
                .WriteEndElement()

                .WriteStartElement("account2Section")
                .WriteAttributeString("display", _displayAcct2Section.ToString.ToLower)
                .WriteAttributeString("required", _acct2Required.ToString.ToLower)
                .WriteAttributeString("rename", _acct2Rename.Trim)
                .WriteEndElement()

                .WriteStartElement("account3Section")
                .WriteAttributeString("display", _displayAcct3Section.ToString.ToLower)
                .WriteAttributeString("required", _acct3Required.ToString.ToLower)
                .WriteAttributeString("rename", _acct3Rename.Trim)
                .WriteEndElement()

                ' No required attribute is written for notes, matching the attributes the loader
                ' reads.
                .WriteStartElement("shippingNotesSection")
                .WriteAttributeString("display", _displayNotesSection.ToString.ToLower)
                .WriteAttributeString("rename", _notesRename.Trim)
                .WriteEndElement()

                ' Closes configSections. The addressBook and userDefinedLinks elements that follow
                ' sit directly under the root.
                .WriteEndElement()

                'addressBook
                .WriteStartElement("addressBook")
                ' The edit attribute must be written before the first child element. Once
                ' attention is started, the writer can no longer add attributes to addressBook.
                .WriteAttributeString("edit", _editAddressbookRecords.ToString.ToLower)

                'attention
                .WriteStartElement("attention")
                .WriteAttributeString("display", _displayAttention.ToString.ToLower)
                .WriteEndElement()
                'additionalEmails
                .WriteStartElement("additionalEmails")
                .WriteAttributeString("display", _displayGlobalEmail.ToString.ToLower)
                .WriteEndElement()

                ' Closes addressBook, so attention and additionalEmails are its children.
                .WriteEndElement()

                ' Placed directly under the root, after addressBook.
                .WriteStartElement("userDefinedLinks")
                'link1
                .WriteStartElement("link1")
                ' Link URL, text and tooltip are written untrimmed here. The loader trims them on
                ' the next read.
                .WriteAttributeString("display", _link1Display.ToString.ToLower)
                .WriteAttributeString("url", _link1URL)
                .WriteAttributeString("text", _link1Text)
                .WriteAttributeString("tooltip", _link1ToolTip)
                .WriteEndElement()
                'link2
                .WriteStartElement("link2")
                .WriteAttributeString("display", _link2Display.ToString.ToLower)
                .WriteAttributeString("url", _link2URL)
                .WriteAttributeString("text", _link2Text)
                .WriteAttributeString("tooltip", _link2ToolTip)
                .WriteEndElement()
                'link3
                .WriteStartElement("link3")
                .WriteAttributeString("display", _link3Display.ToString.ToLower)
                .WriteAttributeString("url", _link3URL)
                .WriteAttributeString("text", _link3Text)
                .WriteAttributeString("tooltip", _link3ToolTip)
                .WriteEndElement()
                'link4
                .WriteStartElement("link4")
                .WriteAttributeString("display", _link4Display.ToString.ToLower)
                .WriteAttributeString("url", _link4URL)
                .WriteAttributeString("text", _link4Text)
                .WriteAttributeString("tooltip", _link4ToolTip)
                .WriteEndElement()
                .WriteEndElement() 'userDefinedLinks

                ' WriteEndDocument also closes the root element, which is still open at this
                ' point.
                .WriteEndDocument()
                ' Closing flushes the document to the file before the success message is logged.
                .Close()
            End With
            log.Debug("RentaRaConfig.xml file created")
        Catch ex As Exception
            ' The error is only logged. The constructor that called this method carries on with
            ' the fields as they stand.
            log.Error("CConfig.CreateConfigFile", ex)
        Finally
            ' Closes the writer on the error path too, so the file handle is released.
            If xmlTxtWriter IsNot Nothing Then xmlTxtWriter.Close()
            xmlTxtWriter = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the file's version is at least CONFIG_VER. Any read or parse error returns
    ''' False, which makes the constructor rebuild the file. For a file that is not well-formed XML,
    ''' the load during the rebuild also fails, so the new file holds defaults.
    ''' </summary>
    Private Function CheckConfigXMLVer() As Boolean
        Dim xmlDOC As System.Xml.XmlDocument = Nothing
        Dim xmlNodeList As System.Xml.XmlNodeList = Nothing

        Try
            xmlDOC = New System.Xml.XmlDocument
            xmlDOC.XmlResolver = Nothing
            ' A missing file would throw from GetXMLString into the catch, but the constructors
            ' call this only after DoesConfigFileExist returned True.
            xmlDOC.LoadXml(GetXMLString())
            ' Has no bearing on the check, which reads only the root element and its ver
            ' attribute.
            xmlDOC.PreserveWhitespace = True
            log.Debug("XML Doc loaded for version check")

            ' GetElementsByTagName is case-sensitive. If no root element with this exact name
            ' exists, the loop body never runs and the file is reported as current.
            xmlNodeList = xmlDOC.GetElementsByTagName("RentaRaConfiguration")
            For Each xNode As System.Xml.XmlNode In xmlNodeList
                ' System.Version compares each part as a number, so "10.10.01" reads as 10.10.1
                ' and a file at "10.9" counts as older. A file at an equal or higher version
                ' counts as current. If the ver attribute is missing or is text Version cannot
                ' parse, this throws into the catch, which reports the file as out of date and so
                ' triggers a rebuild.
                If New Version(xNode.Attributes("ver").Value) < New Version(CONFIG_VER) Then
                    ' An older version makes the constructor call CreateConfigFile(True).
                    Return False
                Else
                    ' Only the first element with the root name is compared.
                    Exit For
                End If
            Next

            ' Reached when the version is equal or higher, or when no element carries the root
            ' name.
            Return True
        Catch ex As Exception
            log.Error("CConfig.CheckConfigXMLVer", ex)

            Return False
        Finally
            xmlDOC = Nothing
            xmlNodeList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file as text. File.OpenText honours a byte-order mark and otherwise reads
    ''' UTF-8. Errors are logged and rethrown, so the caller's catch decides the outcome:
    ''' CheckConfigXMLVer reports the file as out of date and UpdateConfigFile returns False.
    ''' </summary>
    Private Function GetXMLString() As String
        Dim strmRdr As StreamReader = Nothing

        Try
            log.Debug("Reading config xml file")
            ' A missing file raises FileNotFoundException here, which is logged and rethrown
            ' below.
            strmRdr = File.OpenText(_configFilePath)

            ' Returns the full text, which the callers pass to XmlDocument.LoadXml.
            Return strmRdr.ReadToEnd()
        Catch ex As Exception
            log.Error("CConfig.GetXMLString", ex)

            ' A bare Throw keeps the original stack trace for the caller's own log entry.
            Throw
        Finally
            If strmRdr IsNot Nothing Then
                log.Debug("Closing streamreader")
                ' Closed in the Finally, so the file is free again before the caller may open it
                ' for writing.
                strmRdr.Close()
                strmRdr.Dispose()
                strmRdr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' A failed delete is only logged. CreateConfigFile still opens the same path for writing,
    ''' which replaces its contents.
    ''' </summary>
    Private Sub DeleteConfigXMLFile()
        Try
            ' Checked first, so a missing file is not treated as an error.
            If DoesConfigFileExist Then
                ' Runs only on the rebuild path, after LoadConfigFile has read and closed the old
                ' file.
                File.Delete(_configFilePath)
            End If
        Catch ex As Exception
            log.Error("CConfig.DeleteConfigXMLFile", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets only the certified-forms settings in memory. The file is unchanged until
    ''' UpdateConfigFile runs. RestoreDefaultConfiguration calls this for its certified-forms group.
    ''' </summary>
    Public Sub ResetUSPSCertifiedFormsConfig()
        ' These values match the uspsCertifiedForms group that CreateConfigFile writes after a
        ' reset.
        _uspsCertForms = False
        ' The only non-empty default among the website attributes. It replaces Nothing, so the
        ' save code can call Trim on it.
        _uspsCertUrl = "http://www.certifiedforms.example"
        ' Login, sender, email and DUNS all reset to empty strings rather than Nothing.
        _uspsCertLoginId = String.Empty
        _uspsCertSenderId = String.Empty
        _uspsCertEmail = String.Empty
        _uspsCertDuns = String.Empty
        ' Kept as the string "3", not a number. The loader and the writers treat it as text.
        _uspsCertOptionLabel = "3"
        _uspsCertLcd811 = False
        ' Also a string, and no part of this class parses it.
        _uspsCertLcd811Ver = "1"
        _uspsCertCel43 = False
    End Sub
#End Region

End Class
