' Holds the settings and shipment details for one shipping notification, turns them into a
' plain-text or HTML message, and sends it over SMTP. Both sending functions first call
' LoadEmailPbag, which reloads the sender, server, credential and layout settings from a
' late-bound COM settings object. The shipment fields (package, address, tracking, charges,
' comments, lateness and version) are never loaded there, so the caller must set them before
' sending. The HTML path joins small fragment builders in document order, starting with
' EmailHeader and ending with SubFooter. An iShipDelv of 0 selects the shipped subject and layout,
' and any other value selects the delivered ones. Exceptions caught by the Try blocks are written
' through CErrorLog and become a False result or an empty body.
Option Strict Off
Option Explicit On
''' <summary>
''' The three GUIDs in the ComClass attribute are the class, interface and events identifiers COM
''' clients bind to. The constants below repeat them and must stay identical to the attribute, and
''' changing any of them detaches clients registered against the old identifiers.
''' </summary>
<Microsoft.VisualBasic.ComClass("8d63bd99-9dd7-498b-85dd-3f8815252c89", "b3f12075-bf42-4783-9961-d4a26f768b24", "d487d931-466e-4e9d-aa38-26b0a80c647a")> Public Class CEmailNote

    ''' <summary>
    ''' These constants carry the same values as the ComClass attribute arguments, in the same
    ''' order: class, interface, events.
    ''' </summary>
    Public Const ClassId As String = "8d63bd99-9dd7-498b-85dd-3f8815252c89"
    Public Const InterfaceId As String = "b3f12075-bf42-4783-9961-d4a26f768b24"
    Public Const EventsId As String = "d487d931-466e-4e9d-aa38-26b0a80c647a"

    ''' <summary>
    ''' LoadEmailPbag fills this and every setting field down to the additional-header group. The
    ''' shipment fields starting at the package ID are left alone there, and only callers set them.
    ''' </summary>
    Private _sServerName As String = ""
    '- Name of the person sending G2
    Private _sName As String = ""
    '- Name of Organization sending the G2
    Private _sOrganization As String = ""
    '- Sender's email address
    Private _sEmailAddr As String = ""
    '- Sender's reply email address
    Private _sReplyEmailAddr As String = ""
    '- POP3 host
    Private _sPOP3 As String = ""
    '- SMTP host
    Private _sSMTP As String = ""
    '- Incoming account name
    Private _sInAcctName As String = ""
    '- Incoming account password
    Private _sInAcctPassword As String = ""
    '- Remember the incoming password?
    Private _bInRememberPassword As Boolean = False
    '- Secure the incoming password?
    Private _bInSecurePassword As Boolean = False
    '- Use incoming settings for outgoing?
    Private _bUseInSettings As Boolean = False
    '- Outgoing email account name
    Private _sOutAcctName As String = ""
    '- Outgoing email account password
    Private _sOutAcctPassword As String = ""
    '- Remember the outgoing email password?
    Private _bOutRememberPassword As Boolean = False
    '- secure the outgoing email password?
    Private _bOutSecurePassword As Boolean = False
    '- SMTP Port to be used
    Private _sSMTPPort As String = ""
    '- POP3 Port to be used
    Private _sPOP3Port As String = ""
    '- Flag for SSL on SMTP
    Private _bSSLSMTP As Boolean = False
    '- Flag for SSL on POP3
    Private _bSSLPOP3 As Boolean = False
    '- Email Subject Line
    Private _sSubjectLineLate As String = ""
    ''' <summary>
    ''' QuickiG2EMail and HTMLG2Email use the shipped subject for iShipDelv 0 and the delivered
    ''' subject for every other value.
    ''' </summary>
    Private _sSubjectLineDelivered As String = ""
    Private _sSubjectLineShipped As String = ""
    '- Use email Logos in HTML emails
    Private _bUseLogoShipped As Boolean = False
    ''' <summary>
    ''' A logo flag only decides whether BuildHTMLBody calls EmailLogo. The plain-text builder does
    ''' not look at logos.
    ''' </summary>
    Private _bUseLogoDelivered As Boolean = False
    Private _bUseLogoLate As Boolean = False
    '- Email Logo
    Private _sLogoShipped As String = ""
    ''' <summary>
    ''' EmailLogo only tests these values for being blank. The markup it inserts is read from a
    ''' fixed file path, not from this text.
    ''' </summary>
    Private _sLogoDelivered As String = ""
    Private _sLogoLate As String = ""
    '- Email Header
    Private _sHeaderShipped As String = ""
    ''' <summary>
    ''' Header text is placed into the HTML body without encoding, so configured markup renders as
    ''' HTML. In plain text it is trimmed and followed by a blank line.
    ''' </summary>
    Private _sHeaderDelivered As String = ""
    Private _sHeaderLate As String = ""
    '- Email Footer
    Private _sFooterShipped As String = ""
    ''' <summary>
    ''' Footer text, like the header, goes into the HTML body unencoded inside a large bold italic
    ''' paragraph. A footer that is blank after trimming produces nothing.
    ''' </summary>
    Private _sFooterDelivered As String = ""
    Private _sFooterLate As String = ""
    '- Additional Footer
    Private _sAddFooterShipped As String = ""
    ''' <summary>
    ''' The additional footer follows the footer in both bodies and is skipped when blank after
    ''' trimming.
    ''' </summary>
    Private _sAddFooterDelivered As String = ""
    Private _sAddFooterLate As String = ""
    '- Display Charges
    Private _bDisplayChrgsShipped As Boolean = False
    ''' <summary>
    ''' A charge flag decides whether EstTotalCharges is printed, formatted with the dollar pattern.
    ''' Nothing checks that a charge was computed, so an amount of 0 prints as $0.00.
    ''' </summary>
    Private _bDisplayChrgsDelivered As Boolean = False
    Private _bDisplayChrgsLate As Boolean = False
    '- Display Comment 1
    Private _bDisplayComments1Shipped As Boolean = False
    '- Display Comment 2
    Private _bDisplayComments2Shipped As Boolean = False
    '- Display Comment 3
    Private _bDisplayComments3Shipped As Boolean = False
    '- Display Comment 4
    Private _bDisplayComments4Shipped As Boolean = False
    '- Display Comment 5
    Private _bDisplayComments5Shipped As Boolean = False
    '- Display Comment 1
    Private _bDisplayComments1Delivered As Boolean = False
    '- Display Comment 2
    Private _bDisplayComments2Delivered As Boolean = False
    '- Display Comment 3
    Private _bDisplayComments3Delivered As Boolean = False
    '- Display Comment 4
    Private _bDisplayComments4Delivered As Boolean = False
    '- Display Comment 5
    Private _bDisplayComments5Delivered As Boolean = False
    '- Display Comment 1
    Private _bDisplayComments1Late As Boolean = False
    '- Display Comment 2
    Private _bDisplayComments2Late As Boolean = False
    '- Display Comment 3
    Private _bDisplayComments3Late As Boolean = False
    '- Display Comment 4
    Private _bDisplayComments4Late As Boolean = False
    '- Display Comment 5
    Private _bDisplayComments5Late As Boolean = False
    '- Display the shipped to information
    Private _bDisplayShipToShipped As Boolean = False
    ''' <summary>
    ''' When a ship-to flag is false, both builders leave out the address lines. The HTML body still
    ''' prints the Shipped To label through StaticBody, with an empty attention name.
    ''' </summary>
    Private _bDisplayShipToDelivered As Boolean = False
    Private _bDisplayShipToLate As Boolean = False
    '- Additional Email Header
    Private _sAddHeaderShipped As String = ""
    ''' <summary>
    ''' The additional header follows the main header. Each is skipped on its own when blank after
    ''' trimming.
    ''' </summary>
    Private _sAddHeaderDelivered As String = ""
    Private _sAddHeaderLate As String = ""
    '- Email Package ID
    Private _sPackageID As String = ""
    '- Email Ship date
    Private _sShipDate As String = ""
    '- Email Estimated DeliveryDate
    Private _sEstDeliveryDate As String = ""
    '- Class of Service
    Private _sClassOfService As String = ""
    '- Attention Name
    Private _sAttn As String = ""
    '- Email Ship to Company Name
    Private _sShipName As String = ""
    '- Email Address Line 1
    Private _sAddr1 As String = ""
    '- Email Address Line 2
    Private _sAddr2 As String = ""
    '- Email Address Line 3
    Private _sAddr3 As String = ""
    '- Email City
    Private _sCity As String = ""
    '- Email State
    Private _sState As String = ""
    '- Email Zip Code
    Private _sZip As String = ""
    '- Email Tracking Number
    Private _sTrackingNum As String = ""
    '- Email Est. Total Charges
    Private _cEstTotalCharges As Decimal = 0
    '- Email Comment 1
    Private _sEComment1 As String = ""
    '- Email Comment 2
    Private _sEComment2 As String = ""
    '- Email Comment 3
    Private _sEComment3 As String = ""
    '- Email Comment 4
    Private _sEComment4 As String = ""
    '- Email Comment 5
    Private _sEComment5 As String = ""
    '- send void notice
    Private _bEVoid As Boolean = False
    '- Email send to contact name
    Private _sSendToName As String = ""
    '- Email sent to contact email address
    Private _sSendToEmailAddr As String = ""
    '- email G2 Version
    Private _sG2Version As String = ""
    '- CarrierCode for which carrier really
    Private _iCarrierCode As Integer = 0
    '- Actual Delivery Date
    Private _sActualDeliveryDate As String = ""
    '- Actual Delivery Time
    Private _sActualDeliveryTime As String = ""
    '- Signed by
    Private _sSignedBy As String = ""
    '- Late Variables
    Private _iDaysLate As Integer = 0 'Number of Days Early/Late
    ''' <summary>
    ''' Only the delivered HTML layout reads the three lateness counts. Any one of them above zero
    ''' makes BuildHTMLBody call ELate, which then prints only if their sum is above zero.
    ''' </summary>
    Private _iHoursLate As Integer = 0 'Number of Hours Early/Late
    Private _iMinutesLate As Integer = 0 'Number of Minutes Early/Late

    ''' <summary>
    ''' LoadEmailPbag overwrites every property from here through AddHeaderLate whenever a send
    ''' starts. Values set directly on them therefore do not reach a sent message.
    ''' </summary>
    Public Property ServerName() As String
        Get
            ServerName = _sServerName
        End Get
        Set(ByVal Value As String)
            _sServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Name is the display part of the From address, written as Name followed by EmailAddr in angle
    ''' brackets. A blank Name leaves only a space before the bracketed address.
    ''' </summary>
    Public Property Name() As String
        Get
            Name = _sName
        End Get
        Set(ByVal Value As String)
            _sName = Value
        End Set
    End Property

    Public Property Organization() As String
        Get
            Organization = _sOrganization
        End Get
        Set(ByVal Value As String)
            _sOrganization = Value
        End Set
    End Property

    ''' <summary>
    ''' EmailAddr is also the SMTP user name when credentials are needed but OutAcctName is empty.
    ''' </summary>
    Public Property EmailAddr() As String
        Get
            EmailAddr = _sEmailAddr
        End Get
        Set(ByVal Value As String)
            _sEmailAddr = Value
        End Set
    End Property

    Public Property ReplyEmailAddr() As String
        Get
            ReplyEmailAddr = _sReplyEmailAddr
        End Get
        Set(ByVal Value As String)
            _sReplyEmailAddr = Value
        End Set
    End Property

    Public Property POP3Host() As String
        Get
            POP3Host = _sPOP3
        End Get
        Set(ByVal Value As String)
            _sPOP3 = Value
        End Set
    End Property

    ''' <summary>
    ''' SMTPHost is passed unchanged to the SmtpClient constructor in both send functions.
    ''' </summary>
    Public Property SMTPHost() As String
        Get
            SMTPHost = _sSMTP
        End Get
        Set(ByVal Value As String)
            _sSMTP = Value
        End Set
    End Property

    Public Property InAcctName() As String
        Get
            InAcctName = _sInAcctName
        End Get
        Set(ByVal Value As String)
            _sInAcctName = Value
        End Set
    End Property

    ''' <summary>
    ''' When UseInSettings is true, LoadEmailPbag copies this password into OutAcctPassword.
    ''' </summary>
    Public Property InAcctPassword() As String
        Get
            InAcctPassword = _sInAcctPassword
        End Get
        Set(ByVal Value As String)
            _sInAcctPassword = Value
        End Set
    End Property

    Public Property InRememberPassword() As Boolean
        Get
            InRememberPassword = _bInRememberPassword
        End Get
        Set(ByVal Value As Boolean)
            _bInRememberPassword = Value
        End Set
    End Property

    Public Property InSecurePassword() As Boolean
        Get
            InSecurePassword = _bInSecurePassword
        End Get
        Set(ByVal Value As Boolean)
            _bInSecurePassword = Value
        End Set
    End Property

    ''' <summary>
    ''' LoadEmailPbag reads UseInSettings back right after assigning it, to choose which credential
    ''' set fills the outgoing properties.
    ''' </summary>
    Public Property UseInSettings() As Boolean
        Get
            UseInSettings = _bUseInSettings
        End Get
        Set(ByVal Value As Boolean)
            _bUseInSettings = Value
        End Set
    End Property

    Public Property OutAcctName() As String
        Get
            OutAcctName = _sOutAcctName
        End Get
        Set(ByVal Value As String)
            _sOutAcctName = Value
        End Set
    End Property

    ''' <summary>
    ''' If OutAcctName is empty and this password is not, the send code logs in with EmailAddr as
    ''' the user name and this password.
    ''' </summary>
    Public Property OutAcctPassword() As String
        Get
            OutAcctPassword = _sOutAcctPassword
        End Get
        Set(ByVal Value As String)
            _sOutAcctPassword = Value
        End Set
    End Property

    Public Property OutRememberPassword() As Boolean
        Get
            OutRememberPassword = _bOutRememberPassword
        End Get
        Set(ByVal Value As Boolean)
            _bOutRememberPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Either this flag or SSLSMTP turns on SSL and the credential choice in both send functions.
    ''' When both are false, the client sends without SSL and sets no credentials.
    ''' </summary>
    Public Property OutSecurePassword() As Boolean
        Get
            OutSecurePassword = _bOutSecurePassword
        End Get
        Set(ByVal Value As Boolean)
            _bOutSecurePassword = Value
        End Set
    End Property

    ''' <summary>
    ''' SMTPPort is held as text but passed as the integer port of SmtpClient. Option Strict Off
    ''' lets the conversion happen at run time: "587" becomes 587, and a blank or non-numeric value
    ''' throws inside the send Try, where it is logged.
    ''' </summary>
    Public Property SMTPPort() As String
        Get
            SMTPPort = _sSMTPPort
        End Get
        Set(ByVal Value As String)
            _sSMTPPort = Value
        End Set
    End Property

    Public Property POP3Port() As String
        Get
            POP3Port = _sPOP3Port
        End Get
        Set(ByVal Value As String)
            _sPOP3Port = Value
        End Set
    End Property

    ''' <summary>
    ''' SSLSMTP is combined with OutSecurePassword using Or, so setting either one enables SSL.
    ''' </summary>
    Public Property SSLSMTP() As Boolean
        Get
            SSLSMTP = _bSSLSMTP
        End Get
        Set(ByVal Value As Boolean)
            _bSSLSMTP = Value
        End Set
    End Property

    Public Property SSLPOP3() As Boolean
        Get
            SSLPOP3 = _bSSLPOP3
        End Get
        Set(ByVal Value As Boolean)
            _bSSLPOP3 = Value
        End Set
    End Property

    Public Property SubjectLineLate() As String
        Get
            SubjectLineLate = _sSubjectLineLate
        End Get
        Set(ByVal Value As String)
            _sSubjectLineLate = Value
        End Set
    End Property

    Public Property SubjectLineDelivered() As String
        Get
            SubjectLineDelivered = _sSubjectLineDelivered
        End Get
        Set(ByVal Value As String)
            _sSubjectLineDelivered = Value
        End Set
    End Property

    Public Property SubjectLineShipped() As String
        Get
            SubjectLineShipped = _sSubjectLineShipped
        End Get
        Set(ByVal Value As String)
            _sSubjectLineShipped = Value
        End Set
    End Property

    Public Property UseLogoShipped() As Boolean
        Get
            UseLogoShipped = _bUseLogoShipped
        End Get
        Set(ByVal Value As Boolean)
            _bUseLogoShipped = Value
        End Set
    End Property

    Public Property UseLogoDelivered() As Boolean
        Get
            UseLogoDelivered = _bUseLogoDelivered
        End Get
        Set(ByVal Value As Boolean)
            _bUseLogoDelivered = Value
        End Set
    End Property

    Public Property UseLogoLate() As Boolean
        Get
            UseLogoLate = _bUseLogoLate
        End Get
        Set(ByVal Value As Boolean)
            _bUseLogoLate = Value
        End Set
    End Property

    Public Property LogoShipped() As String
        Get
            LogoShipped = _sLogoShipped
        End Get
        Set(ByVal Value As String)
            _sLogoShipped = Value
        End Set
    End Property

    Public Property LogoDelivered() As String
        Get
            LogoDelivered = _sLogoDelivered
        End Get
        Set(ByVal Value As String)
            _sLogoDelivered = Value
        End Set
    End Property

    Public Property LogoLate() As String
        Get
            LogoLate = _sLogoLate
        End Get
        Set(ByVal Value As String)
            _sLogoLate = Value
        End Set
    End Property

    Public Property HeaderShipped() As String
        Get
            HeaderShipped = _sHeaderShipped
        End Get
        Set(ByVal Value As String)
            _sHeaderShipped = Value
        End Set
    End Property

    Public Property HeaderDelivered() As String
        Get
            HeaderDelivered = _sHeaderDelivered
        End Get
        Set(ByVal Value As String)
            _sHeaderDelivered = Value
        End Set
    End Property

    Public Property HeaderLate() As String
        Get
            HeaderLate = _sHeaderLate
        End Get
        Set(ByVal Value As String)
            _sHeaderLate = Value
        End Set
    End Property

    Public Property FooterShipped() As String
        Get
            FooterShipped = _sFooterShipped
        End Get
        Set(ByVal Value As String)
            _sFooterShipped = Value
        End Set
    End Property

    Public Property FooterDelivered() As String
        Get
            FooterDelivered = _sFooterDelivered
        End Get
        Set(ByVal Value As String)
            _sFooterDelivered = Value
        End Set
    End Property

    Public Property FooterLate() As String
        Get
            FooterLate = _sFooterLate
        End Get
        Set(ByVal Value As String)
            _sFooterLate = Value
        End Set
    End Property

    Public Property AddFooterShipped() As String
        Get
            AddFooterShipped = _sAddFooterShipped
        End Get
        Set(ByVal Value As String)
            _sAddFooterShipped = Value
        End Set
    End Property

    Public Property AddFooterDelivered() As String
        Get
            AddFooterDelivered = _sAddFooterDelivered
        End Get
        Set(ByVal Value As String)
            _sAddFooterDelivered = Value
        End Set
    End Property

    Public Property AddFooterLate() As String
        Get
            AddFooterLate = _sAddFooterLate
        End Get
        Set(ByVal Value As String)
            _sAddFooterLate = Value
        End Set
    End Property

    Public Property DisplayChrgsShipped() As Boolean
        Get
            DisplayChrgsShipped = _bDisplayChrgsShipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayChrgsShipped = Value
        End Set
    End Property

    Public Property DisplayChrgsDelivered() As Boolean
        Get
            DisplayChrgsDelivered = _bDisplayChrgsDelivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayChrgsDelivered = Value
        End Set
    End Property

    Public Property DisplayChrgsLate() As Boolean
        Get
            DisplayChrgsLate = _bDisplayChrgsLate
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayChrgsLate = Value
        End Set
    End Property

    ''' <summary>
    ''' Each comment flag pairs with the CommentN property of the same number. A set flag whose
    ''' comment is blank still brings in the Comments heading, but it adds no comment line.
    ''' </summary>
    Public Property DisplayComments1Shipped() As Boolean
        Get
            DisplayComments1Shipped = _bDisplayComments1Shipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments1Shipped = Value
        End Set
    End Property

    Public Property DisplayComments2Shipped() As Boolean
        Get
            DisplayComments2Shipped = _bDisplayComments2Shipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments2Shipped = Value
        End Set
    End Property

    Public Property DisplayComments3Shipped() As Boolean
        Get
            DisplayComments3Shipped = _bDisplayComments3Shipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments3Shipped = Value
        End Set
    End Property

    Public Property DisplayComments4Shipped() As Boolean
        Get
            DisplayComments4Shipped = _bDisplayComments4Shipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments4Shipped = Value
        End Set
    End Property

    Public Property DisplayComments5Shipped() As Boolean
        Get
            DisplayComments5Shipped = _bDisplayComments5Shipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments5Shipped = Value
        End Set
    End Property

    Public Property DisplayComments1Delivered() As Boolean
        Get
            DisplayComments1Delivered = _bDisplayComments1Delivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments1Delivered = Value
        End Set
    End Property

    Public Property DisplayComments2Delivered() As Boolean
        Get
            DisplayComments2Delivered = _bDisplayComments2Delivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments2Delivered = Value
        End Set
    End Property

    Public Property DisplayComments3Delivered() As Boolean
        Get
            DisplayComments3Delivered = _bDisplayComments3Delivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments3Delivered = Value
        End Set
    End Property

    Public Property DisplayComments4Delivered() As Boolean
        Get
            DisplayComments4Delivered = _bDisplayComments4Delivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments4Delivered = Value
        End Set
    End Property

    Public Property DisplayComments5Delivered() As Boolean
        Get
            DisplayComments5Delivered = _bDisplayComments5Delivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments5Delivered = Value
        End Set
    End Property

    Public Property DisplayComments1Late() As Boolean
        Get
            DisplayComments1Late = _bDisplayComments1Late
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments1Late = Value
        End Set
    End Property

    Public Property DisplayComments2Late() As Boolean
        Get
            DisplayComments2Late = _bDisplayComments2Late
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments2Late = Value
        End Set
    End Property

    Public Property DisplayComments3Late() As Boolean
        Get
            DisplayComments3Late = _bDisplayComments3Late
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments3Late = Value
        End Set
    End Property

    Public Property DisplayComments4Late() As Boolean
        Get
            DisplayComments4Late = _bDisplayComments4Late
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments4Late = Value
        End Set
    End Property

    Public Property DisplayComments5Late() As Boolean
        Get
            DisplayComments5Late = _bDisplayComments5Late
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayComments5Late = Value
        End Set
    End Property

    Public Property DisplayShipToShipped() As Boolean
        Get
            DisplayShipToShipped = _bDisplayShipToShipped
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayShipToShipped = Value
        End Set
    End Property

    Public Property DisplayShipToDelivered() As Boolean
        Get
            DisplayShipToDelivered = _bDisplayShipToDelivered
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayShipToDelivered = Value
        End Set
    End Property

    Public Property DisplayShipToLate() As Boolean
        Get
            DisplayShipToLate = _bDisplayShipToLate
        End Get
        Set(ByVal Value As Boolean)
            _bDisplayShipToLate = Value
        End Set
    End Property

    Public Property AddHeaderShipped() As String
        Get
            AddHeaderShipped = _sAddHeaderShipped
        End Get
        Set(ByVal Value As String)
            _sAddHeaderShipped = Value
        End Set
    End Property

    Public Property AddHeaderDelivered() As String
        Get
            AddHeaderDelivered = _sAddHeaderDelivered
        End Get
        Set(ByVal Value As String)
            _sAddHeaderDelivered = Value
        End Set
    End Property

    Public Property AddHeaderLate() As String
        Get
            AddHeaderLate = _sAddHeaderLate
        End Get
        Set(ByVal Value As String)
            _sAddHeaderLate = Value
        End Set
    End Property

    ''' <summary>
    ''' When PackageID is blank, the plain-text detail line drops the order number. The HTML body
    ''' prints the "Your Order #:" label even when the value is empty.
    ''' </summary>
    Public Property PackageID() As String
        Get
            PackageID = _sPackageID
        End Get
        Set(ByVal Value As String)
            _sPackageID = Value
        End Set
    End Property

    ''' <summary>
    ''' ShipDate is stored as text and printed exactly as given, without trimming, in both bodies.
    ''' </summary>
    Public Property ShipDate() As String
        Get
            ShipDate = _sShipDate
        End Get
        Set(ByVal Value As String)
            _sShipDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The plain-text builder shows the exact value "&lt;N/A&gt;" as "Not Available". The HTML body
    ''' prints the value encoded, as it is.
    ''' </summary>
    Public Property EstDeliveryDate() As String
        Get
            EstDeliveryDate = _sEstDeliveryDate
        End Get
        Set(ByVal Value As String)
            _sEstDeliveryDate = Value
        End Set
    End Property

    Public Property ClassOfService() As String
        Get
            ClassOfService = _sClassOfService
        End Get
        Set(ByVal Value As String)
            _sClassOfService = Value
        End Set
    End Property

    ''' <summary>
    ''' The attention name becomes the first line of the ship-to block in both bodies, trimmed.
    ''' </summary>
    Public Property Attn() As String
        Get
            Attn = _sAttn
        End Get
        Set(ByVal Value As String)
            _sAttn = Value
        End Set
    End Property

    Public Property ShipName() As String
        Get
            ShipName = _sShipName
        End Get
        Set(ByVal Value As String)
            _sShipName = Value
        End Set
    End Property

    Public Property Addr1() As String
        Get
            Addr1 = _sAddr1
        End Get
        Set(ByVal Value As String)
            _sAddr1 = Value
        End Set
    End Property

    Public Property Addr2() As String
        Get
            Addr2 = _sAddr2
        End Get
        Set(ByVal Value As String)
            _sAddr2 = Value
        End Set
    End Property

    Public Property Addr3() As String
        Get
            Addr3 = _sAddr3
        End Get
        Set(ByVal Value As String)
            _sAddr3 = Value
        End Set
    End Property

    Public Property City() As String
        Get
            City = _sCity
        End Get
        Set(ByVal Value As String)
            _sCity = Value
        End Set
    End Property

    Public Property State() As String
        Get
            State = _sState
        End Get
        Set(ByVal Value As String)
            _sState = Value
        End Set
    End Property

    Public Property ZipCode() As String
        Get
            ZipCode = _sZip
        End Get
        Set(ByVal Value As String)
            _sZip = Value
        End Set
    End Property

    ''' <summary>
    ''' The value "[TRACKING NUMBER]", in any letter case and after trimming, is treated as a
    ''' placeholder and shown without a tracking link.
    ''' </summary>
    Public Property TrackingNum() As String
        Get
            TrackingNum = _sTrackingNum
        End Get
        Set(ByVal Value As String)
            _sTrackingNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Both bodies format EstTotalCharges with the pattern $###,###,##0.00. For example, 1234.5
    ''' becomes $1,234.50 under a culture that groups with commas, and 0 becomes $0.00.
    ''' </summary>
    Public Property EstTotalCharges() As Decimal
        Get
            EstTotalCharges = _cEstTotalCharges
        End Get
        Set(ByVal Value As Decimal)
            _cEstTotalCharges = Value
        End Set
    End Property

    Public Property Comment1() As String
        Get
            Comment1 = _sEComment1
        End Get
        Set(ByVal Value As String)
            _sEComment1 = Value
        End Set
    End Property

    Public Property Comment2() As String
        Get
            Comment2 = _sEComment2
        End Get
        Set(ByVal Value As String)
            _sEComment2 = Value
        End Set
    End Property

    Public Property Comment3() As String
        Get
            Comment3 = _sEComment3
        End Get
        Set(ByVal Value As String)
            _sEComment3 = Value
        End Set
    End Property

    Public Property Comment4() As String
        Get
            Comment4 = _sEComment4
        End Get
        Set(ByVal Value As String)
            _sEComment4 = Value
        End Set
    End Property

    Public Property Comment5() As String
        Get
            Comment5 = _sEComment5
        End Get
        Set(ByVal Value As String)
            _sEComment5 = Value
        End Set
    End Property

    Public Property EVoid() As Boolean
        Get
            EVoid = _bEVoid
        End Get
        Set(ByVal Value As Boolean)
            _bEVoid = Value
        End Set
    End Property

    ''' <summary>
    ''' When SendToName is blank after trimming, the recipient is the bare SendToEmailAddr.
    ''' Otherwise the name is wrapped in double quotes, so commas or other separators in it stay
    ''' part of one display name.
    ''' </summary>
    Public Property SendToName() As String
        Get
            SendToName = _sSendToName
        End Get
        Set(ByVal Value As String)
            _sSendToName = Value
        End Set
    End Property

    Public Property SendToEmailAddr() As String
        Get
            SendToEmailAddr = _sSendToEmailAddr
        End Get
        Set(ByVal Value As String)
            _sSendToEmailAddr = Value
        End Set
    End Property

    ''' <summary>
    ''' The version is printed at the end of both bodies. LoadEmailPbag does not load it, so the
    ''' caller supplies it.
    ''' </summary>
    Public Property G2Version() As String
        Get
            G2Version = _sG2Version
        End Get
        Set(ByVal Value As String)
            _sG2Version = Value
        End Set
    End Property

    ''' <summary>
    ''' CarrierCode picks the tracking-link format by range: 0–100, 2000–2999, 1000–1005 with
    ''' 3000–3020, and 8000–8001 with 9000–9008. Any other value, including negatives and 101–999,
    ''' shows the number without a link.
    ''' </summary>
    Public Property CarrierCode() As Integer
        Get
            CarrierCode = _iCarrierCode
        End Get
        Set(ByVal Value As Integer)
            _iCarrierCode = Value
        End Set
    End Property

    ''' <summary>
    ''' In the plain-text body, a non-blank value replaces the expected-delivery line. In HTML it
    ''' adds an actual-date line and a signer line after the expected date.
    ''' </summary>
    Public Property ActualDeliveryDate() As String
        Get
            ActualDeliveryDate = _sActualDeliveryDate
        End Get
        Set(ByVal Value As String)
            _sActualDeliveryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the plain-text body shows the time, two spaces after the actual delivery date.
    ''' </summary>
    Public Property ActualDeliveryTime() As String
        Get
            ActualDeliveryTime = _sActualDeliveryTime
        End Get
        Set(ByVal Value As String)
            _sActualDeliveryTime = Value
        End Set
    End Property

    ''' <summary>
    ''' The signer line is written whenever an actual delivery date exists, even if SignedBy is
    ''' blank.
    ''' </summary>
    Public Property SignedBy() As String
        Get
            SignedBy = _sSignedBy
        End Get
        Set(ByVal Value As String)
            _sSignedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' The caller sets the lateness counts, since LoadEmailPbag does not load them. Only the
    ''' delivered HTML body uses them.
    ''' </summary>
    Public Property DaysLate() As Integer
        Get
            DaysLate = _iDaysLate
        End Get
        Set(ByVal Value As Integer)
            _iDaysLate = Value
        End Set
    End Property

    Public Property HoursLate() As Integer
        Get
            HoursLate = _iHoursLate
        End Get
        Set(ByVal Value As Integer)
            _iHoursLate = Value
        End Set
    End Property

    Public Property MinutesLate() As Integer
        Get
            MinutesLate = _iMinutesLate
        End Get
        Set(ByVal Value As Integer)
            _iMinutesLate = Value
        End Set
    End Property

    ''' <summary>
    ''' Sends the caller-supplied strBody as a plain-text message. Settings are reloaded first, and
    ''' a load failure returns False before any SMTP work starts. iShipDelv 0 takes the shipped
    ''' subject and any other value the delivered subject. The result is True only when Send returns
    ''' without an exception.
    ''' </summary>
    Public Function QuickiG2EMail(ByVal iShipDelv As Integer, ByVal strBody As String) As Boolean
        Dim sFrom As String
        Dim sTo As String
        ' The client is declared before the Try and set to Nothing, so Finally can tell whether it
        ' was ever created before disposing it.
        Dim smtpClient As System.Net.Mail.SmtpClient = Nothing
        '- Build the Email contents

        If (LoadEmailPbag() = False) Then
            QuickiG2EMail = False
            Exit Function
        End If

        Try
            ' The From text takes the form Name <EmailAddr>. SmtpClient.Send parses it, so a
            ' malformed value throws into the Catch below.
            sFrom = Me.Name() & " <" & Me.EmailAddr() & ">"
            Dim sSubject As String = ""
            sTo = ""
            ' Because of the Trim, a name made only of spaces counts as blank and the bare address
            ' is used.
            If Trim(Me.SendToName()) = "" Then
                sTo = Me.SendToEmailAddr()
            Else
                ' Chr(34) is the double quote. A SendToName of Receiving Dept gives "Receiving
                ' Dept" followed by the address in angle brackets.
                sTo = chr(34) & (Me.SendToName()) & chr(34) & " <" & Me.SendToEmailAddr() & ">"
            End If

            ' Only 0 means shipped. For example, 1, 2 or -1 all select the delivered subject.
            If iShipDelv = 0 Then
                sSubject = Me.SubjectLineShipped()
            Else
                sSubject = Me.SubjectLineDelivered()
            End If

            ' SMTPPort is converted to an integer here at run time. Creating the client inside the
            ' Try means a bad port is logged instead of raised.
            smtpClient = New System.Net.Mail.SmtpClient(SMTPHost, SMTPPort)
            ' Or evaluates both flags, and either one enables SSL. Credentials are only chosen
            ' inside this branch, so without SSL the client sends with no credentials at all.
            If OutSecurePassword Or SSLSMTP Then
                smtpClient.EnableSsl = True
                ' With both the outgoing name and password empty, the client sends the Windows
                ' credentials of the account running the code.
                If Len(Me.OutAcctName) = 0 AndAlso Len(Me.OutAcctPassword) = 0 Then
                    smtpClient.UseDefaultCredentials = True
                Else
                    ' Len of an empty name is 0, CBool(0) is False, and Not makes it True, so
                    ' EmailAddr becomes the user name. A name of length 5 gives CBool True, Not
                    ' gives False, and OutAcctName is used.
                    If Not CBool(Len(Me.OutAcctName)) Then
                        smtpClient.Credentials = New System.Net.NetworkCredential(EmailAddr(), OutAcctPassword(), Nothing)
                    Else
                        smtpClient.Credentials = New System.Net.NetworkCredential(OutAcctName(), OutAcctPassword(), Nothing)
                    End If
                End If
            Else
                smtpClient.EnableSsl = False
            End If

            ' Send blocks until the server accepts or rejects the message. Address-parsing and
            ' SMTP errors both end up in the Catch.
            smtpClient.Send(sFrom, sTo, sSubject, strBody)

        Catch ex As Exception
            ' Log entries from this function carry the label QuickG2EMail, so search the error log
            ' for that name.
            Dim ErrLog As New CErrorLog
            ErrLog.ErrorMsgLog("QuickG2EMail", "CEmailNote", ex.Message, ex.StackTrace)
            ErrLog = Nothing
            '- Clean Up
            QuickiG2EMail = False
            Exit Function
        Finally
            ' Finally runs on the normal path and on the Exit Function inside the Catch, so the
            ' SMTP connection is released either way.
            If smtpClient IsNot Nothing Then smtpClient.Dispose()
        End Try

        ' This line is reached only after Send has returned normally.
        QuickiG2EMail = True
    End Function

    ''' <summary>
    ''' Builds the HTML body with BuildHTMLBody and sends it as one MailMessage. The steps run in
    ''' this order: reload settings, form the recipient and sender, build the body, stop on an empty
    ''' body, then connect and send. Sender and recipient parsing happen before the Try, so a
    ''' malformed address raises to the caller instead of being logged here.
    ''' </summary>
    Public Function HTMLG2Email(ByVal iShipDelv As Integer) As Boolean

        Dim mailMyMail As System.Net.Mail.MailMessage
        Dim sTo As String
        Dim smtpSmtpMail As System.Net.Mail.SmtpClient = Nothing

        ' Settings must be reloaded before the subject, layout flags and SMTP values are read
        ' below.
        If LoadEmailPbag() = False Then
            HTMLG2Email = False
            Exit Function
        End If

        '- Build the Email contents
        sTo = ""
        ' Same recipient rule as QuickiG2EMail: a blank name gives the bare address, otherwise a
        ' quoted display name.
        If Trim(Me.SendToName()) = "" Then
            sTo = Me.SendToEmailAddr()
        Else
            sTo = chr(34) & (Me.SendToName()) & chr(34) & " <" & Me.SendToEmailAddr() & ">"
        End If

        ' The message is created before the Try. The early exit on an empty body must therefore
        ' dispose it itself, and the Finally block disposes it on the later paths.
        mailMyMail = New System.Net.Mail.MailMessage

        With mailMyMail
            ' MailAddress parses Name <EmailAddr> here. A string it cannot parse throws at this
            ' point, where no handler is active.
            .From = New System.Net.Mail.MailAddress(Me.Name() & " <" & Me.EmailAddr() & ">")
            ' To.Add parses the string, accepting the quoted-name form built above. A
            ' comma-separated list would add several recipients.
            .To.Add(sTo)
            If iShipDelv = 0 Then
                .Subject = Me.SubjectLineShipped()
            Else
                .Subject = Me.SubjectLineDelivered()
            End If

            ' If BuildHTMLBody fails, it logs the error and returns an empty string, and the
            ' message is then not sent.
            .Body = BuildHTMLBody(iShipDelv)
            ' IsBodyHtml tells mail clients to render the markup rather than show the tags as
            ' text.
            .IsBodyHtml = True
        End With
        ' An empty body is the failure signal from BuildHTMLBody. Nothing is sent, and the message
        ' is disposed here because Finally does not cover this exit.
        If mailMyMail.Body = "" Then
            mailMyMail.Dispose()
            HTMLG2Email = False
            Exit Function
        End If
        ' From here on, exceptions are logged and turn into a False result.
        Try
            smtpSmtpMail = New System.Net.Mail.SmtpClient(SMTPHost, SMTPPort)
            ' The SSL and credential rules match QuickiG2EMail exactly, so change both blocks
            ' together.
            If OutSecurePassword Or SSLSMTP Then
                smtpSmtpMail.EnableSsl = True
                If Len(OutAcctName) = 0 AndAlso Len(OutAcctPassword) = 0 Then
                    smtpSmtpMail.UseDefaultCredentials = True
                Else
                    If Not CBool(Len(OutAcctName)) Then
                        smtpSmtpMail.Credentials =
                            New System.Net.NetworkCredential(EmailAddr(), OutAcctPassword())
                    Else
                        smtpSmtpMail.Credentials = New System.Net.NetworkCredential(OutAcctName, OutAcctPassword())
                    End If
                End If
            Else
                smtpSmtpMail.EnableSsl = False
            End If
            ' Send(MailMessage) sends the From, To, Subject and HTML body set above in one call.
            smtpSmtpMail.Send(mailMyMail)

        Catch ex As Exception
            Dim ErrLog As New CErrorLog
            ' Entries from this function are logged under the label SendFullEmail.
            ErrLog.ErrorMsgLog("SendFullEmail", "CEmailNote", ex.Message, ex.StackTrace)
            ErrLog = Nothing
            '- Clean Up
            HTMLG2Email = False
            Exit Function
        Finally
            ' The client is disposed first, then the message. Both run whether Send succeeded or
            ' threw.
            If smtpSmtpMail IsNot Nothing Then smtpSmtpMail.Dispose()
            mailMyMail.Dispose()
        End Try

        ' True means the SMTP server accepted the message.
        HTMLG2Email = True

    End Function

    ''' <summary>
    ''' Returns a plain-text notification built from the current property values. It neither reloads
    ''' settings nor sends anything, so headers, footers and display flags are whatever was last
    ''' loaded or set. iShipDelv 0 uses the shipped settings, and any other value uses the delivered
    ''' settings with the same layout. Sections are divided by lines of equals signs, and each
    ''' optional part is skipped when blank after trimming.
    ''' </summary>
    Public Function BuildSimpleEmailText(ByVal iShipDelv As Integer) As String
        Dim sRtnVal As String = ""
        ' Holds the tracking link for whichever carrier range matches. It stays empty when no link
        ' is built.
        Dim sUPSTracking As String = ""
        If (iShipDelv = 0) Then
            '- Header
            If (Trim(HeaderShipped) <> "") Then
                ' Only the trimmed header is written, followed by a blank line. A header of only
                ' spaces is skipped entirely.
                sRtnVal = sRtnVal & Trim(HeaderShipped) & vbCrLf & vbCrLf
            End If
            '- Additional Header
            If (Trim(AddHeaderShipped) <> "") Then
                ' The additional header is written independently of the header, so either one can
                ' appear alone.
                sRtnVal = sRtnVal & Trim(AddHeaderShipped) & vbCrLf & vbCrLf
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Notification of Shipment
            sRtnVal = sRtnVal & "Notification of Shipment" & vbCrLf
            ' Under the title comes a dashed rule and a blank line, before the order details.
            sRtnVal = sRtnVal & "----------------------------------" & vbCrLf & vbCrLf
            '- Details
            If (Trim(PackageID) <> "") Then
                ' With PackageID "A17" and ClassOfService "Ground", the line reads: Your Order #:
                ' [A17] shipped on [ShipDate as given] via [Ground]. ShipDate is inserted without
                ' trimming.
                sRtnVal = sRtnVal & "Your Order #: [" & Trim(PackageID) & "] shipped on [" & ShipDate & "] via [" & Trim(ClassOfService) & "]" & vbCrLf & vbCrLf
            Else
                ' When there is no order number, the same sentence is written without it.
                sRtnVal = sRtnVal & "Your Order shipped on [" & ShipDate & "] via [" & Trim(ClassOfService) & "]" & vbCrLf & vbCrLf
            End If
            '- Shipped To
            If DisplayShipToShipped Then
                ' The block starts with a heading and rule, then lists only the non-blank parts,
                ' each on its own line.
                sRtnVal = sRtnVal & "Shipped To:" & vbCrLf
                sRtnVal = sRtnVal & "------------------" & vbCrLf
                ' Attention, company and the three address lines each appear only when non-blank
                ' after trimming.
                If (Trim(Attn) <> "") Then
                    sRtnVal = sRtnVal & Trim(Attn) & vbCrLf
                End If
                '- Company
                If (Trim(ShipName) <> "") Then
                    sRtnVal = sRtnVal & Trim(ShipName) & vbCrLf
                End If
                '- Address
                If (Trim(Addr1) <> "") Then
                    sRtnVal = sRtnVal & Trim(Addr1) & vbCrLf
                End If
                If (Trim(Addr2) <> "") Then
                    sRtnVal = sRtnVal & Trim(Addr2) & vbCrLf
                End If
                If (Trim(Addr3) <> "") Then
                    sRtnVal = sRtnVal & Trim(Addr3) & vbCrLf
                End If
                '- City, State Zip
                If (Trim(City) <> "") Then
                    ' The city line is written only when City is non-blank, and State and ZipCode
                    ' are then added even if blank. City "Springfield", State "" and ZipCode
                    ' "62701" give "Springfield,   62701". A blank City drops State and ZipCode as
                    ' well.
                    sRtnVal = sRtnVal & Trim(City) & ", " & Trim(State) & "  " & Trim(ZipCode) & vbCrLf & vbCrLf
                End If
            End If
            '- Tracking Number
            If (Trim(TrackingNum) <> "") Then
                ' UCase makes the placeholder test case-insensitive. The placeholder is printed as
                ' entered, with no link.
                If (Trim(UCase(TrackingNum)) = "[TRACKING NUMBER]") Then
                    sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                Else
                    ' Select Case ranges include both ends and do not overlap, so exactly one
                    ' branch matches any code.
                    Select Case CarrierCode
                        Case 0 To 100 '- UPS Tracking info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            ' Inside the link the number is upper-cased. The line above shows it
                            ' trimmed, in its entered case.
                            sUPSTracking = "http://wwwapps.ups.com/WebTracking/processInputRequest?HTMLVersion=5.0&loc=en_US&Requester=UPSHome&tracknum=" _
                                & Trim(UCase(TrackingNum)) & "&AgreeToTermsAndConditions=yes&track.x=24&track.y=8"
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        ' For 2000–2999 the number is appended to the link as is, after
                        ' upper-casing.
                        Case 2000 To 2999 '- USPS Tracking Info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://trkcnfrm1.smi.usps.com/PTSInternetWeb/InterLabelInquiry.do?origTrackNum=" _
                                & Trim(UCase(TrackingNum))
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        ' Two separate ranges share this link format.
                        Case 1000 To 1005, 3000 To 3020 '- FedEx Tracking Info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://www.fedex.com/Tracking?ascend_header=1&clienttype=dotcom&cntry_code=us&language=english&tracknumbers=" _
                                & Trim(UCase(TrackingNum))
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        ' Two separate ranges share this link format as well.
                        Case 8000 To 8001, 9000 To 9008 '- DHL Tracking Info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://track.dhl-usa.com/TrackByNbr.asp?ShipmentNumber=" _
                                & Trim(UCase(TrackingNum))
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        ' Codes such as 150 or -1 reach this branch and print only the number.
                        Case Else '- No tracking link for this carrier
                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                    End Select
                End If
            End If
            '- Expected/Actual Delivery
            If (Trim(ActualDeliveryDate) <> "") Then
                ' An actual delivery date takes precedence. When it is present, the expected date
                ' is not printed at all.
                sRtnVal = sRtnVal & "Actual Delivery: " & Trim(ActualDeliveryDate) & "  " & Trim(ActualDeliveryTime) & vbCrLf
                ' The signer line is written even when SignedBy is blank.
                sRtnVal = sRtnVal & "Signed By: " & Trim(SignedBy) & vbCrLf & vbCrLf
            ElseIf (Trim(EstDeliveryDate) <> "") Then
                ' "<N/A>" must match exactly after trimming, including case. Any other value is
                ' printed as given.
                If (Trim(EstDeliveryDate) <> "<N/A>") Then
                    sRtnVal = sRtnVal & "Expected Delivery: " & Trim(EstDeliveryDate) & vbCrLf & vbCrLf
                Else
                    sRtnVal = sRtnVal & "Expected Delivery: Not Available" & vbCrLf & vbCrLf
                End If
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Shipping Charges
            If DisplayChrgsShipped Then
                ' Format uses the literal dollar sign and the current culture's separators. For
                ' example, 1234.5 gives $1,234.50.
                sRtnVal = sRtnVal & "Shipping Charges: " & Format(EstTotalCharges, "$###,###,##0.00") & vbCrLf & vbCrLf
            End If
            '- Comments
            If (Me.DisplayComments1Shipped Or Me.DisplayComments2Shipped Or _
                Me.DisplayComments3Shipped Or Me.DisplayComments4Shipped Or _
                Me.DisplayComments5Shipped) Then
                ' The heading appears when any of the five flags is set, even if every enabled
                ' comment turns out blank.
                sRtnVal = sRtnVal & "Comments" & vbCrLf
                sRtnVal = sRtnVal & "----------------" & vbCrLf

                ' And evaluates both sides on Booleans. A comment is written only when its flag is
                ' set and its text is non-blank.
                If (Me.DisplayComments1Shipped And Trim(Comment1) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment1) & vbCrLf
                End If
                If (Me.DisplayComments2Shipped And Trim(Comment2) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment2) & vbCrLf
                End If
                If (Me.DisplayComments3Shipped And Trim(Comment3) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment3) & vbCrLf
                End If
                If (Me.DisplayComments4Shipped And Trim(Comment4) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment4) & vbCrLf
                End If
                If (Me.DisplayComments5Shipped And Trim(Comment5) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment5) & vbCrLf
                End If

                ' A blank line closes the comment list before the next break line.
                sRtnVal = sRtnVal & vbCrLf
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Footer
            If (Trim(FooterShipped) <> "") Then
                sRtnVal = sRtnVal & Trim(FooterShipped) & vbCrLf
            End If
            '- Additional Footer
            If (Trim(AddFooterShipped) <> "") Then
                sRtnVal = sRtnVal & Trim(AddFooterShipped) & vbCrLf
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Sub Footer
            sRtnVal = sRtnVal & " " & vbCrLf
            ' A single-space line comes before the version line. The version ends the text with no
            ' line break after it, and a blank version leaves "iMCM G2 Version" plus a space,
            ' which the final Trim removes.
            sRtnVal = sRtnVal & "iMCM G2 Version " & Trim(G2Version())
        Else '- Delivery Confirmation
            '- Header
            If (Trim(HeaderDelivered) <> "") Then
                ' The delivered branch repeats the shipped branch line for line, reading the
                ' Delivered header, footer, ship-to, charge and comment settings. The title still
                ' says shipment, and the lateness counts are not used in plain text. Keep both
                ' branches in step when changing either one.
                sRtnVal = sRtnVal & Trim(HeaderDelivered) & vbCrLf & vbCrLf
            End If
            '- Additional Header
            If (Trim(AddHeaderDelivered) <> "") Then
                sRtnVal = sRtnVal & Trim(AddHeaderDelivered) & vbCrLf & vbCrLf
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Notification of Shipment
            sRtnVal = sRtnVal & "Notification of Shipment" & vbCrLf
            sRtnVal = sRtnVal & "----------------------------------" & vbCrLf & vbCrLf
            '- Details
            If (Trim(PackageID) <> "") Then
                sRtnVal = sRtnVal & "Your Order #: [" & Trim(PackageID) & "] shipped on [" & ShipDate & "] via [" & Trim(ClassOfService) & "]" & vbCrLf & vbCrLf
            Else
                sRtnVal = sRtnVal & "Your Order shipped on [" & ShipDate & "] via [" & Trim(ClassOfService) & "]" & vbCrLf & vbCrLf
            End If
            '- Shipped To
            If DisplayShipToDelivered Then
                sRtnVal = sRtnVal & "Shipped To:" & vbCrLf
                sRtnVal = sRtnVal & "------------------" & vbCrLf
                If (Trim(Attn) <> "") Then
                    sRtnVal = sRtnVal & Trim(Attn) & vbCrLf
                End If
                '- Company
                If (Trim(ShipName) <> "") Then
                    sRtnVal = sRtnVal & Trim(ShipName) & vbCrLf
                End If
                '- Address
                If (Trim(Addr1) <> "") Then
                    sRtnVal = sRtnVal & Trim(Addr1) & vbCrLf
                End If
                If (Trim(Addr2) <> "") Then
                    sRtnVal = sRtnVal & Trim(Addr2) & vbCrLf
                End If
                If (Trim(Addr3) <> "") Then
                    sRtnVal = sRtnVal & Trim(Addr3) & vbCrLf
                End If
                '- City, State Zip
                If (Trim(City) <> "") Then
                    sRtnVal = sRtnVal & Trim(City) & ", " & Trim(State) & "  " & Trim(ZipCode) & vbCrLf & vbCrLf
                End If
            End If
            '- Tracking Number
            If (Trim(TrackingNum) <> "") Then
                If (Trim(UCase(TrackingNum)) = "[TRACKING NUMBER]") Then
                    sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                Else
                    ' Uses the same carrier ranges and link formats as the shipped branch above.
                    Select Case CarrierCode
                        Case 0 To 100 '- UPS Tracking info


                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://wwwapps.ups.com/WebTracking/processInputRequest?HTMLVersion=5.0&loc=en_US&Requester=UPSHome&tracknum=" _
                                & Trim(UCase(TrackingNum)) & "&AgreeToTermsAndConditions=yes&track.x=24&track.y=8"
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        Case 2000 To 2999 '- USPS Tracking Info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://trkcnfrm1.smi.usps.com/PTSInternetWeb/InterLabelInquiry.do?origTrackNum=" _
                                & Trim(UCase(TrackingNum))
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        Case 1000 To 1005, 3000 To 3020 '- FedEx Tracking Info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://www.fedex.com/Tracking?ascend_header=1&clienttype=dotcom&cntry_code=us&language=english&tracknumbers=" _
                                & Trim(UCase(TrackingNum))
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        Case 8000 To 8001, 9000 To 9008 '- DHL Tracking Info

                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                            sUPSTracking = "http://track.dhl-usa.com/TrackByNbr.asp?ShipmentNumber=" _
                                & Trim(UCase(TrackingNum))
                            sRtnVal = sRtnVal & "(for online tracking, paste the following link in your browser):" & vbCrLf _
                                & Trim(sUPSTracking) & vbCrLf & vbCrLf

                        Case Else '- No tracking link for this carrier
                            sRtnVal = sRtnVal & "Tracking Number: " & Trim(TrackingNum) & vbCrLf
                    End Select
                End If
            End If
            '- Expected/Actual Delivery
            If (Trim(ActualDeliveryDate) <> "") Then
                ' Actual delivery again replaces the expected date, exactly as in the shipped
                ' branch.
                sRtnVal = sRtnVal & "Actual Delivery: " & Trim(ActualDeliveryDate) & "  " & Trim(ActualDeliveryTime) & vbCrLf
                sRtnVal = sRtnVal & "Signed By: " & Trim(SignedBy) & vbCrLf & vbCrLf
            ElseIf (Trim(EstDeliveryDate) <> "") Then
                If (Trim(EstDeliveryDate) <> "<N/A>") Then
                    sRtnVal = sRtnVal & "Expected Delivery: " & Trim(EstDeliveryDate) & vbCrLf & vbCrLf
                Else
                    sRtnVal = sRtnVal & "Expected Delivery: Not Available" & vbCrLf & vbCrLf
                End If
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Shipping Charges
            If DisplayChrgsDelivered Then
                ' Uses the delivered charge flag with the same amount pattern.
                sRtnVal = sRtnVal & "Shipping Charges: " & Format(EstTotalCharges, "$###,###,##0.00") & vbCrLf & vbCrLf
            End If
            '- Comments
            If (DisplayComments1Delivered Or DisplayComments2Delivered Or _
                DisplayComments3Delivered Or DisplayComments4Delivered Or _
                DisplayComments5Delivered) Then
                ' Uses the delivered comment flags. The heading appears when any of them is set.
                sRtnVal = sRtnVal & "Comments" & vbCrLf
                sRtnVal = sRtnVal & "----------------" & vbCrLf

                If (DisplayComments1Delivered And Trim(Comment1) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment1) & vbCrLf
                End If
                If (DisplayComments2Delivered And Trim(Comment2) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment2) & vbCrLf
                End If
                If (DisplayComments3Delivered And Trim(Comment3) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment3) & vbCrLf
                End If
                If (DisplayComments4Delivered And Trim(Comment4) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment4) & vbCrLf
                End If
                If (DisplayComments5Delivered And Trim(Comment5) <> "") Then
                    sRtnVal = sRtnVal & Trim(Comment5) & vbCrLf
                End If

                sRtnVal = sRtnVal & vbCrLf
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Footer
            If (Trim(FooterDelivered) <> "") Then
                sRtnVal = sRtnVal & Trim(FooterDelivered) & vbCrLf
            End If
            '- Additional Footer
            If (Trim(AddFooterDelivered) <> "") Then
                sRtnVal = sRtnVal & Trim(AddFooterDelivered) & vbCrLf
            End If
            '- Break Line
            sRtnVal = sRtnVal & "==================================================" & vbCrLf & vbCrLf
            '- Sub Footer
            sRtnVal = sRtnVal & " " & vbCrLf
            sRtnVal = sRtnVal & "iMCM G2 Version " & Trim(G2Version())
        End If

        ' Trim strips leading and trailing whitespace from the whole text, such as a trailing
        ' space left by an empty version.
        BuildSimpleEmailText = Trim(sRtnVal)

    End Function
    ''' <summary>
    ''' Copies the sender, server, credential, subject and layout settings from a settings object
    ''' created through its COM ProgID into this instance's properties. Its members are read
    ''' late-bound, which Option Strict Off at the top of the file allows. An unregistered ProgID or
    ''' a missing member raises an exception, which is logged and turned into False. The result is
    ''' True once every assignment has run.
    ''' </summary>
    Private Function LoadEmailPbag() As Boolean
        '- Populate email variables


        Dim oEmailpBag As Object

        Try
            ' A new settings object is created on every call rather than cached, so each send
            ' reads the settings afresh.
            oEmailpBag = CreateObject("G2UserSetups.clsG2EmailNote")
            With oEmailpBag
                ' Each late-bound value is converted at run time to the property's type. A value
                ' that cannot convert, such as text into a Boolean property, throws into the
                ' Catch.
                ServerName() = .sServerName
                Name() = .sName
                Organization() = .sOrganization
                EmailAddr() = .sEmailAddr
                ReplyEmailAddr() = .sReplyEmailAddr
                POP3Host() = .sPOP3
                SMTPHost() = .sSMTP
                InAcctName() = .sInAcctName
                InAcctPassword() = .sInAcctPassword
                InRememberPassword() = .bInRememberPassword
                InSecurePassword() = .bInSecurePassword
                UseInSettings() = .bUseInSettings
                ' UseInSettings is tested only after it is assigned on the line above. Testing it
                ' earlier would use the value left over from the previous load.
                If UseInSettings() Then
                    ' With UseInSettings on, the outgoing name, password and both password flags
                    ' come from the incoming account, and the separate outgoing values are
                    ' ignored.
                    OutAcctName() = .sInAcctName
                    OutAcctPassword() = .sInAcctPassword
                    OutRememberPassword() = .bInRememberPassword
                    OutSecurePassword() = .bInSecurePassword
                Else
                    ' Otherwise the outgoing account's own four values are copied.
                    OutAcctName() = .sOutAcctName
                    OutAcctPassword() = .sOutAcctPassword
                    OutRememberPassword() = .bOutRememberPassword
                    OutSecurePassword() = .bOutSecurePassword
                End If
                ' Ports arrive as text and stay text until SmtpClient needs an integer.
                SMTPPort() = .sSMTPPort
                POP3Port() = .sPOP3Port
                SSLSMTP() = .bSSLSMTP
                SSLPOP3() = .bSSLPOP3

                ' The shipped, delivered and late groups are loaded side by side so that each
                ' layout has its own subject, logo, header, footer and display flags.
                SubjectLineLate() = .sSubjectLineLate
                SubjectLineDelivered() = .sSubjectLineDelivered
                SubjectLineShipped() = .sSubjectLineShipped

                ' Logo flags and logo values are loaded as separate settings. EmailLogo only
                ' checks whether the value is blank.
                UseLogoShipped() = .bUseLogoShipped
                UseLogoDelivered() = .bUseLogoDelivered
                UseLogoLate() = .bUseLogoLate

                LogoShipped() = .sLogoShipped
                LogoDelivered() = .sLogoDelivered
                LogoLate() = .sLogoLate

                HeaderShipped() = .sHeaderShipped
                HeaderDelivered() = .sHeaderDelivered
                HeaderLate() = .sHeaderLate

                FooterShipped() = .sFooterShipped
                FooterDelivered() = .sFooterDelivered
                FooterLate() = .sFooterLate

                AddFooterShipped() = .sAddFooterShipped
                AddFooterDelivered() = .sAddFooterDelivered
                AddFooterLate() = .sAddFooterLate

                DisplayChrgsShipped() = .bDisplayChrgsShipped
                DisplayChrgsDelivered() = .bDisplayChrgsDelivered
                DisplayChrgsLate() = .bDisplayChrgsLate

                DisplayComments1Shipped() = .bDisplayComments1Shipped
                DisplayComments2Shipped() = .bDisplayComments2Shipped
                DisplayComments3Shipped() = .bDisplayComments3Shipped
                DisplayComments4Shipped() = .bDisplayComments4Shipped
                DisplayComments5Shipped() = .bDisplayComments5Shipped

                DisplayComments1Delivered() = .bDisplayComments1Delivered
                DisplayComments2Delivered() = .bDisplayComments2Delivered
                DisplayComments3Delivered() = .bDisplayComments3Delivered
                DisplayComments4Delivered() = .bDisplayComments4Delivered
                DisplayComments5Delivered() = .bDisplayComments5Delivered

                DisplayComments1Late() = .bDisplayComments1Late
                DisplayComments2Late() = .bDisplayComments2Late
                DisplayComments3Late() = .bDisplayComments3Late
                DisplayComments4Late() = .bDisplayComments4Late
                DisplayComments5Late() = .bDisplayComments5Late

                DisplayShipToShipped() = .bDisplayShipToShipped
                DisplayShipToDelivered() = .bDisplayShipToDelivered
                DisplayShipToLate() = .bDisplayShipToLate

                AddHeaderShipped() = .sAddHeaderShipped
                AddHeaderDelivered() = .sAddHeaderDelivered
                AddHeaderLate() = .sAddHeaderLate
            End With
        Catch ex As Exception
            Dim ErrLog As New CErrorLog
            ' Load failures are logged under the label SimpleEmailSend.
            ErrLog.ErrorMsgLog("SimpleEmailSend", "CEmailNote", ex.Message, ex.StackTrace)
            ErrLog = Nothing
            '- Clean Up
            LoadEmailPbag = False
            ' If a failure happens midway, the properties assigned so far keep their new values
            ' and the rest keep their old ones.
            Exit Function
        Finally
            ' The local reference to the COM object is dropped whether or not loading succeeded.
            oEmailpBag = Nothing
        End Try

        ' True tells both send functions that they may go on to build and send.
        LoadEmailPbag = True

    End Function
    ''' <summary>
    ''' Assembles the HTML document by joining fragment builders in document order. EmailHeader
    ''' opens the html and body elements, SubFooter closes them, and what lies between depends on
    ''' the shipped or delivered flags. Any exception, including a failure to read the logo file, is
    ''' logged and produces an empty string.
    ''' </summary>
    Private Function BuildHTMLBody(ByVal iShipDelv As Integer) As String
        Dim rtnBody As String
        Try
            Dim strBody As String = ""
            ' 0 selects the shipped layout. Every other value selects the delivered one, which
            ' alone adds the lateness paragraph.
            If iShipDelv = 0 Then
                '- Email Header
                strBody = EmailHeader()
                '- Email Logo
                If UseLogoShipped() Then strBody = strBody & EmailLogo(Me.LogoShipped())
                '- Subheader
                strBody = strBody & SubHeader(Trim(HeaderShipped()))
                '-- Do they want to include an additional header line
                strBody = strBody & AddHeader(Trim(AddHeaderShipped()))
                '- Break Line
                strBody = strBody & HtmlLine()
                '-- Add the Tracking Number to the email
                If DisplayShipToShipped Then
                    '- Static Email body text
                    strBody = strBody &
                    StaticBody(PackageID(), ShipDate(), Trim(ClassOfService()), Trim(Attn())) & _
                    AddressInfo(ShipName()) & _
                    AddressInfo(Addr1()) & _
                    AddressInfo(Addr2()) & _
                    AddressInfo(Addr3()) & _
                    AddressInfo(Trim(City()) & If(Trim(City()) = "", "", ",") & Trim(State()) & " " & Trim(ZipCode())) & _
                    ETracking(TrackingNum(), EstDeliveryDate(), ActualDeliveryDate(), SignedBy(), CarrierCode())
                Else
                    ' Without the address block, the attention name is passed as empty. StaticBody
                    ' still prints the Shipped To label with nothing after it.
                    strBody = strBody &
                    StaticBody(PackageID(), ShipDate(), Trim(ClassOfService()), "") & _
                    ETracking(TrackingNum(), EstDeliveryDate(), ActualDeliveryDate(), SignedBy(), CarrierCode())
                End If

                '- Display Shipping Charges if so selected
                '-- Were shipping charges actually calculated???
                If DisplayChrgsShipped Then
                    ' ShipCharges receives the formatted amount, which is never blank, so the line
                    ' always appears when the flag is set.
                    strBody = strBody &
                    ShipCharges(Format(EstTotalCharges(), "$###,###,##0.00"))
                End If
                '- Add the Comments 1-5 if they want it
                If (Me.DisplayComments1Shipped() Or _
                    Me.DisplayComments2Shipped() Or _
                    Me.DisplayComments3Shipped() Or _
                    Me.DisplayComments4Shipped() Or _
                    Me.DisplayComments5Shipped()) Then
                    ' The header and footer wrap the enabled comments. EComments drops blank
                    ' comments itself, so the flags alone decide whether the wrapper appears.
                    strBody = strBody & ECommentsHeader()
                    If Me.DisplayComments1Shipped() Then
                        strBody = strBody & _
                        EComments(Comment1())
                    End If
                    If Me.DisplayComments2Shipped() Then
                        strBody = strBody & _
                        EComments(Comment2())
                    End If
                    If Me.DisplayComments3Shipped() Then
                        strBody = strBody & _
                        EComments(Comment3())
                    End If
                    If Me.DisplayComments4Shipped() Then
                        strBody = strBody & _
                        EComments(Comment4())
                    End If
                    If Me.DisplayComments5Shipped() Then
                        strBody = strBody & _
                        EComments(Comment5())
                    End If
                    ' ECommentsFooter closes the paragraph that the comment lines were written
                    ' into.
                    strBody = strBody & ECommentsFooter()
                End If
                '- Footer
                strBody = strBody & _
                    HtmlLine() & _
                    EFooter(Trim(FooterShipped())) & _
                    AddlFooter(Trim(AddFooterShipped())) & _
                    HtmlLine() & _
                    SubFooter(G2Version, False)
            Else

                '- Email Header
                strBody = EmailHeader()
                '- Email Logo
                If UseLogoDelivered() Then strBody = strBody & EmailLogo(Me.LogoDelivered)
                '- Subheader
                strBody = strBody & SubHeader(Trim(HeaderDelivered()))
                '-- Do they want to include an additional header line
                strBody = strBody & AddHeader(Trim(AddHeaderDelivered()))
                '- Break Line
                strBody = strBody & HtmlLine()
                '-- Add the Tracking Number to the email
                If DisplayShipToDelivered Then
                    '- Static Email body text
                    strBody = strBody & StaticBody(PackageID(), ShipDate(), Trim(ClassOfService()), Trim(Attn())) & _
                    AddressInfo(ShipName()) & _
                    AddressInfo(Addr1()) & _
                    AddressInfo(Addr2()) & _
                    AddressInfo(Addr3()) & _
                    AddressInfo(Trim(City()) & If(Trim(City()) = "", "", ",") & Trim(State()) & " " & Trim(ZipCode())) & _
                    ETracking(TrackingNum(), EstDeliveryDate(), ActualDeliveryDate(), SignedBy(), CarrierCode())
                Else
                    ' This is the delivered version of the layout without an address block, with
                    ' the same empty attention name.
                    strBody = strBody & StaticBody(PackageID(), ShipDate(), Trim(ClassOfService()), "") & _
                    ETracking(TrackingNum(), EstDeliveryDate(), ActualDeliveryDate(), SignedBy(), CarrierCode())
                End If
                '- Is this a late delivery confirmation????
                If (DaysLate() > 0 Or HoursLate() > 0 Or MinutesLate() > 0) Then
                    ' This check passes if any count is positive, but ELate sums them. For
                    ' example, 1 day, -30 hours and 0 minutes pass this test, sum to -29, and add
                    ' nothing.
                    strBody = strBody & ELate()
                End If
                '- Display Shipping Charges if so selected
                '-- Were shipping charges actually calculated???
                If DisplayChrgsDelivered Then
                    ' Uses the delivered charge flag with the same amount pattern as the shipped
                    ' layout.
                    strBody = strBody & _
                    ShipCharges(Format(EstTotalCharges(), "$###,###,##0.00"))
                End If
                '- Add the Comments 1-5 if they want it
                If (DisplayComments1Delivered Or DisplayComments2Delivered Or _
                    DisplayComments3Delivered Or DisplayComments4Delivered Or _
                    DisplayComments5Delivered) Then
                    ' The delivered comment flags drive the same header, lines and footer
                    ' sequence.
                    strBody = strBody & ECommentsHeader()
                    If DisplayComments1Delivered() Then
                        strBody = strBody & _
                        EComments(Comment1())
                    End If
                    If DisplayComments2Delivered Then
                        strBody = strBody & _
                        EComments(Comment2())
                    End If
                    If DisplayComments3Delivered Then
                        strBody = strBody & _
                        EComments(Comment3())
                    End If
                    If DisplayComments4Delivered Then
                        strBody = strBody & _
                        EComments(Comment4())
                    End If
                    If DisplayComments5Delivered Then
                        strBody = strBody & _
                        EComments(Comment5())
                    End If
                    strBody = strBody & ECommentsFooter()
                End If
                '- Footer
                strBody = strBody & _
                    HtmlLine() & _
                    EFooter(Trim(FooterDelivered())) & _
                    AddlFooter(Trim(AddFooterDelivered())) & _
                    HtmlLine() & _
                    SubFooter(G2Version, False)
            End If

            ' rtnBody is assigned only after the whole body is built, so a partly built document
            ' never leaves this function.
            rtnBody = strBody
        Catch ex As Exception
            Dim ErrLog As New CErrorLog
            ' Body-building failures are logged under the label BuildHTMLBody.
            ErrLog.ErrorMsgLog("BuildHTMLBody", "CEmailNote", ex.Message, ex.StackTrace)
            ErrLog = Nothing
            ' The caller does not send the mail when this returns empty.
            BuildHTMLBody = ""
            Exit Function
        End Try

        ' The caller receives the complete document.
        BuildHTMLBody = rtnBody
    End Function
    ''' <summary>
    ''' Opens the html, head and body elements that SubFooter closes. The charset in the meta tag is
    ''' only a declaration for the reader and does not change how MailMessage encodes the body.
    ''' </summary>
    Private Function EmailHeader() As String
        '- Standard Email Header
        EmailHeader = "<html>" & vbCrLf & _
        "<head>" & vbCrLf & _
        "<meta http-equiv=""Content-Language"" content=""en-us"">" & vbCrLf & _
        "<meta http-equiv=""Content-Type"" content=""text/html; charset=windows-1252"">" & vbCrLf & _
        "<title>Date</title>" & vbCrLf & _
        "</head>" & vbCrLf & _
        "<body>" & vbCrLf
    End Function
    ''' <summary>
    ''' Returns logo markup read line by line from a fixed file path, or an empty string when sELogo
    ''' is blank. The argument only decides whether the file is read.
    ''' </summary>
    Private Function EmailLogo(Optional ByVal sELogo As String = " ", Optional ByVal bPreview As Boolean = False) As String
        Dim strHTMLLine As String = ""
        Dim strHTMLLogo As String = ""

        '- Email Logo
        If Trim(sELogo) = "" Then
            ' A blank logo setting returns before any file access.
            EmailLogo = ""
            Exit Function
        End If

        ' The code uses the fixed file number 44. If that number is already open or the file is
        ' missing, FileOpen throws, and BuildHTMLBody's handler returns an empty body, so nothing
        ' is sent.
        FileOpen(44, "C:\MCMG2\Email\Preview\Logos\Company.fef", OpenMode.Input)
        ' LineInput strips each line ending, so vbCrLf is added back as each line is appended.
        Do While Not EOF(44)
            strHTMLLine = LineInput(44)
            strHTMLLogo = strHTMLLogo & strHTMLLine & vbCrLf
        Loop
        FileClose(44)
        ' Trim removes the final added line break and any surrounding whitespace.
        EmailLogo = Trim(strHTMLLogo)
    End Function
    ''' <summary>
    ''' Wraps the header in a large bold italic paragraph. The text is inserted as raw HTML.
    ''' </summary>
    Private Function SubHeader(Optional ByVal sSHead As String = " ") As String
        '- Subheader
        If Trim(sSHead) = "" Then
            SubHeader = ""
            Exit Function
        End If
        ' The caller has already trimmed the header. Blank text returns nothing, so no empty
        ' paragraph appears.
        SubHeader = "<p><font size=""6""><i><b>" & _
            sSHead & "</i></b><BR>" & vbCrLf & _
            "</font></p>" & vbCrLf
    End Function
    ''' <summary>
    ''' The additional header becomes a plain paragraph. Its text is inserted as raw HTML.
    ''' </summary>
    Private Function AddHeader(Optional ByVal sAHead As String = " ") As String
        '- Additional Header
        If Trim(sAHead) = "" Then
            AddHeader = ""
            Exit Function
        End If
        AddHeader = "<p>" & _
        sAHead & "</p>" & vbCrLf

    End Function
    ''' <summary>
    ''' Emits the horizontal rule used as a section break in both layouts.
    ''' </summary>
    Private Function HtmlLine() As String
        '- Email Break Line
        HtmlLine = "<HR>" & vbCrLf
    End Function
    ''' <summary>
    ''' Encodes every argument with HtmlEncode, so characters such as &lt; and &amp; in order
    ''' numbers, dates, service names or attention names show as text rather than markup. The
    ''' Shipped To paragraph it opens is continued by AddressInfo lines and the tracking block.
    ''' </summary>
    Private Function StaticBody(Optional ByVal sPackageID As String = " ", _
            Optional ByVal sShipDate As String = " ", _
            Optional ByVal sCarrier As String = " ", _
            Optional ByVal sAttn As String = " " _
            ) As String
        '- Email Static Body
        StaticBody = "<p><u><b>Notification of Shipment</u></b></p>" & vbCrLf & _
        "<p>" & vbCrLf & _
        "Your Order #: " & System.Net.WebUtility.HtmlEncode(sPackageID) & " shipped on " & System.Net.WebUtility.HtmlEncode(sShipDate) & " via " & System.Net.WebUtility.HtmlEncode(sCarrier) & "</b></p>" & vbCrLf & _
        "<BR>" & vbCrLf & _
        "<p><b>Shipped To:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & vbCrLf & _
        "</b>" & System.Net.WebUtility.HtmlEncode(sAttn) & "<BR>" & vbCrLf


    End Function
    ''' <summary>
    ''' Emits one indented, encoded address line, or nothing when the line is blank after trimming.
    ''' BuildHTMLBody builds the city line as City, a comma only if City is non-blank, State, a
    ''' space and ZipCode. "Springfield", "IL" and "62701" give "Springfield,IL 62701". All three
    ''' blank give a single space, which this test drops.
    ''' </summary>
    Private Function AddressInfo(Optional ByVal sAddrLine As String = " ") As String
        '- Email address line
        If Trim(sAddrLine) = "" Then
            AddressInfo = ""
            Exit Function
        End If

        ' The run of non-breaking spaces indents the line under the Shipped To label, because
        ' ordinary spaces would collapse in HTML.
        AddressInfo = "&nbsp;&nbsp;" & vbCrLf & _
            "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & vbCrLf & _
            System.Net.WebUtility.HtmlEncode(sAddrLine) & "<BR>" & vbCrLf
    End Function
    ''' <summary>
    ''' Builds the tracking and delivery block. A blank tracking number returns an empty string at
    ''' once, so the expected date, actual date and signer are then left out of the HTML body
    ''' entirely. Otherwise the number becomes a link for a known carrier range or plain encoded
    ''' text. One of four layouts is then chosen by whether a link was built and whether an actual
    ''' delivery date was given.
    ''' </summary>
    Private Function ETracking(Optional ByVal sTrackNum As String = "", Optional ByVal sDelvDate As String = "", Optional ByVal sDelvStuff As String = "", Optional ByVal sSBy As String = "", Optional ByVal iCarrierCode As Integer = 0) As String
        '- Email Tracking Information
        Dim sUPSTracking As String = ""

        If Trim(sTrackNum) = "" Then
            ETracking = ""
            Exit Function
        Else
            ' The placeholder is shown as encoded text without a link.
            If Trim(UCase(sTrackNum)) = "[TRACKING NUMBER]" Then
                sUPSTracking = System.Net.WebUtility.HtmlEncode(Trim(sTrackNum))
            Else
                Select Case iCarrierCode
                    ' Uri.EscapeDataString percent-escapes the number for the query string, so a
                    ' space becomes %20 and & becomes %26. HtmlEncode protects the visible link
                    ' text. The link uses the upper-cased number, while the text keeps the case as
                    ' entered.
                    Case 0 To 100

                        '- HTML for a UPS link
                        sUPSTracking = "<a href=""" & _
                            "http://wwwapps.ups.com/WebTracking/processInputRequest?HTMLVersion=5.0&loc=en_US&Requester=UPSHome&tracknum=" & _
                            Uri.EscapeDataString(Trim(UCase(sTrackNum))) & "&AgreeToTermsAndConditions=yes&track.x=24&track.y=8" & """>" & _
                            System.Net.WebUtility.HtmlEncode(Trim(sTrackNum)) & "</a>"

                    ' Same escaping rules as above. Only the base address differs.
                    Case 2000 To 2999

                        '- HTML for a USPS link
                        sUPSTracking = "<a href=""" & _
                            "http://trkcnfrm1.smi.usps.com/PTSInternetWeb/InterLabelInquiry.do?strOrigTrackNum=" & _
                            Uri.EscapeDataString(Trim(UCase(sTrackNum))) & """>" & _
                            System.Net.WebUtility.HtmlEncode(Trim(sTrackNum)) & "</a>"

                    ' Two separate ranges share this link, escaped the same way.
                    Case 1000 To 1005, 3000 To 3020

                        '- HTML for a FedEx Link
                        sUPSTracking = "<a href=""" & _
                            "http://www.fedex.com/Tracking?ascend_header=1&clienttype=dotcom&cntry_code=us&language=english&tracknumbers=" & _
                            Uri.EscapeDataString(Trim(UCase(sTrackNum))) & """>" & _
                            System.Net.WebUtility.HtmlEncode(Trim(sTrackNum)) & "</a>"

                    ' Two separate ranges share this link as well.
                    Case 8000 To 8001, 9000 To 9008

                        '- HTML for a DHL Link
                        sUPSTracking = "<a href=""" & _
                            "http://track.dhl-usa.com/TrackByNbr.asp?ShipmentNumber=" & _
                            Uri.EscapeDataString(Trim(UCase(sTrackNum))) & """>" & _
                            System.Net.WebUtility.HtmlEncode(Trim(sTrackNum)) & "</a>"

                    ' Codes outside every listed range get the encoded number with no link, which
                    ' selects the red-text layouts below.
                    Case Else '- No tracking link for this carrier

                        '- Plain tracking number
                        sUPSTracking = System.Net.WebUtility.HtmlEncode(Trim(sTrackNum))

                End Select
            End If
        End If

        ' The dates and signer are encoded before the empty test. A blank actual date stays empty
        ' and selects the expected-delivery layouts, while a value of only spaces is non-empty and
        ' selects the actual-delivery layouts.
        sDelvDate = System.Net.WebUtility.HtmlEncode(sDelvDate)
        sDelvStuff = System.Net.WebUtility.HtmlEncode(sDelvStuff)
        sSBy = System.Net.WebUtility.HtmlEncode(sSBy)

        ' sDelvStuff holds the actual delivery date passed by BuildHTMLBody. Only its emptiness
        ' picks the layout pair.
        If sDelvStuff = "" Then
            '- for future Expected delivery tracking info
            If Left(Trim(sUPSTracking), 8) = "<a href=" Then
                ' This layout test depends on every link starting exactly with "<a href=". A plain
                ' number cannot match, because HtmlEncode turns a leading "<" into "&lt;".
                ETracking = "<p><b>Tracking Number:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & _
                    Trim(sUPSTracking) & "</b></p>" & vbCrLf & _
                    "<p><b>Expected Delivery:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & _
                    sDelvDate & "</b></p>" & vbCrLf & _
                    "<BR>" & vbCrLf
            Else
                ' Without a link, the number is shown in red, and the tracking and
                ' expected-delivery lines share one paragraph.
                ETracking = "<p><b>Tracking Number:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<font color=""#FF0000"">&nbsp;&nbsp;&nbsp;&nbsp; " & _
                    Trim(sUPSTracking) & "</font><BR>" & vbCrLf & _
                    "Expected Delivery:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & _
                    sDelvDate & "</b></p>" & vbCrLf & _
                    "<BR>" & vbCrLf
            End If
        Else
            '- for tracking info
            If Left(Trim(sUPSTracking), 8) = "<a href=" Then
                ' With a link and an actual date, the block lists the expected date, the actual
                ' date and the trimmed signer, each on its own line.
                ETracking = "<p><b>Tracking Number:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & _
                Trim(sUPSTracking) & "</b></p>" & vbCrLf & _
                    "<p><b>Expected Delivery:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & sDelvDate & vbCrLf & "<BR>" & vbCrLf & _
                    "Actual Delivery Date:&nbsp;&nbsp;&nbsp;" & sDelvStuff & vbCrLf & "<BR>" & vbCrLf & _
                    "Signed By:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & _
                    Trim(sSBy) & "</b></p>" & vbCrLf & _
                    "<BR>" & vbCrLf
            Else
                ' Without a link but with an actual date, the red number is followed by the same
                ' three delivery lines.
                ETracking = "<p><b>Tracking Number:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;<font color=""#FF0000"">&nbsp;&nbsp;&nbsp;&nbsp; " & _
                Trim(sUPSTracking) & "</font><BR>" & vbCrLf & _
                    "Expected Delivery:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & sDelvDate & vbCrLf & "<BR>" & vbCrLf & _
                    "Actual Delivery Date:&nbsp;&nbsp;&nbsp;" & sDelvStuff & vbCrLf & "<BR>" & vbCrLf & _
                    "Signed By:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & _
                    Trim(sSBy) & "</b></p>" & vbCrLf & _
                    "<BR>" & vbCrLf
            End If
        End If

    End Function

    ''' <summary>
    ''' Emits the charge line. BuildHTMLBody always passes a formatted amount, so the blank guard
    ''' does not trigger from there.
    ''' </summary>
    Private Function ShipCharges(Optional ByVal sChrg As String = " ") As String
        '- Shipping Charges
        If Trim(sChrg) = "" Then
            ShipCharges = ""
            Exit Function
        End If

        ' The bold paragraph opened here ends with a line break. The comments header that may
        ' follow writes its text inside the same paragraph.
        ShipCharges = "<p><b>Shipping Charges:&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " & _
            sChrg & "<BR>" & vbCrLf
    End Function
    ''' <summary>
    ''' Writes the Comments label and the line break before the indented comment lines.
    ''' </summary>
    Private Function ECommentsHeader() As String
        '- Email Comments
        ECommentsHeader = "Comments:" & vbCrLf & "</b><BR>"
    End Function
    ''' <summary>
    ''' Emits one indented, HTML-encoded comment line. A blank comment produces nothing, so an
    ''' enabled but empty comment adds no line.
    ''' </summary>
    Private Function EComments(Optional ByVal sComt As String = " ") As String
        '- Email Comment Text
        If Trim(sComt) = "" Then
            EComments = ""
            Exit Function
        End If

        ' The non-breaking spaces indent the comment under the label, because plain spaces would
        ' collapse.
        EComments = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & vbCrLf & _
            System.Net.WebUtility.HtmlEncode(sComt) & "<BR>" & vbCrLf
    End Function
    ''' <summary>
    ''' Closes the paragraph that holds the comment lines.
    ''' </summary>
    Private Function ECommentsFooter() As String
        '- Close the Email Comments
        ECommentsFooter = "</p>" & vbCrLf
    End Function
    ''' <summary>
    ''' Wraps the footer in a large bold italic paragraph. The text is inserted as raw HTML.
    ''' </summary>
    Private Function EFooter(Optional ByVal sHFoot As String = " ") As String
        '- Email Footer
        If Trim(sHFoot) = "" Then
            EFooter = ""
            Exit Function
        End If

        EFooter = "<p><font size=""5""><b><i>" & _
                sHFoot & "</i></b></font></p>" & vbCrLf
    End Function
    ''' <summary>
    ''' The additional footer becomes a plain paragraph of raw HTML, or nothing when blank.
    ''' </summary>
    Private Function AddlFooter(Optional ByVal sAFoot As String = " ") As String
        If Trim(sAFoot) = "" Then
            AddlFooter = ""
            Exit Function
        End If

        '- Additional Footer
        AddlFooter = "<p>" & _
                sAFoot & "</p>" & vbCrLf
    End Function
    ''' <summary>
    ''' Closes the document, so it must be the last fragment: it emits the closing body and html
    ''' tags after a small-font version line.
    ''' </summary>
    Private Function SubFooter(ByVal sVersion As String, Optional ByVal bPreview As Boolean = False) As String
        Dim sSubFooter As String = ""
        '- G2 Version
        sSubFooter = sSubFooter & "<font size=""2""><i> </i><BR>" & vbCrLf
        ' The version is trimmed and shown in the smallest font size, just before the document
        ' closes.
        sSubFooter = sSubFooter & "</p>" & vbCrLf & _
            "<p><font size=""1"">iMCM Version " & Trim(sVersion) & "</font></p>" & vbCrLf & _
            "</body>" & vbCrLf & _
            "</html>"
        SubFooter = sSubFooter
    End Function
    ''' <summary>
    ''' Sums the three counts instead of testing each one, so mixed signs can cancel out. Str puts a
    ''' leading space before non-negative numbers, which Trim removes: 2 days, 3 hours and 15
    ''' minutes read as "2 Days, 3 Hrs, 15 Mins".
    ''' </summary>
    Private Function ELate() As String
        '- Display Lateness
        If DaysLate + HoursLate + MinutesLate > 0 Then
            ' The lateness sentence becomes its own paragraph after the tracking block and before
            ' the charges.
            ELate = "<p>" & vbCrLf & _
            "* According to our calculations, this package was delivered late by: " & _
            "" & Trim(Str(DaysLate)) & " Days, " & Trim(Str(HoursLate)) & " Hrs, " & _
            Trim(Str(MinutesLate)) & " Mins</b></p>"
        Else
            ELate = ""
        End If
        Exit Function
    End Function
End Class
