' Holds one shipping rate request: shipment inputs such as origin and destination ZIP codes,
' weight, residential flag and package type, plus many per-carrier, per-class result slots for
' shipping rate calculations. The five-argument constructor prepares an instance for rating. It
' stores the XML paths, creates the CData database object and then calls the carrier class,
' best-way, custom-rate and fee loaders in a fixed order. It adds the UPS air commit and area
' surcharge steps only for domestic requests. GetAvailableCarriers builds one SQL statement from
' per-carrier class-condition helpers, chosen by destination country and optionally narrowed to a
' user's carrier profile, and returns its rows through the same CData object. Inputs and results
' are plain fields behind properties, so an instance carries state from setting inputs, through a
' rate seek, to reading results.
Imports GALDEZOAdmin
Imports System.Web
Partial Public Class CCarrier

    ''' <summary>
    ''' Database access object used by GetAvailableCarriers; only the constructors taking a
    ''' connection file path create it, so an instance built with the parameterless constructor has
    ''' none and cannot run that query.
    ''' </summary>
    Private _localData As CData = Nothing
    ''' <summary>
    ''' Read back through Jan2010Rates; it starts False, and every constructor calls
    ''' CheckForJan2010RateTables before doing anything else.
    ''' </summary>
    Private _jan2010RateTables As Boolean = False
    ''' <summary>
    ''' Compile-time Date literal set to the last second of its day rather than to midnight.
    ''' </summary>
    Private Const JAN_2012_RATE_CHANGE As Date = #1/1/2012 11:59:59 PM#
    'Domestic shipping to Canada and Mexico
    Private _intl As Boolean = False
    ''' <summary>
    ''' Backing value for the read-only Message property; it starts empty.
    ''' </summary>
    Private _msg As String = String.Empty

    'properties used for carrier rate information
    Private _upsFees As DataTable = Nothing
    ''' <summary>
    ''' These carrier tables all start as Nothing; no constructor assigns them directly, and the
    ''' five-argument constructor is the only one that runs the loader calls.
    ''' </summary>
    Private _fedexFees As DataTable = Nothing
    Private _dhlFees As DataTable = Nothing
    Private _carrierClassTable As DataTable = Nothing
    Private _bestWayTable As DataTable = Nothing
    Private _customCarrierTable As DataTable = Nothing
    Private _customCarrierClassTable As DataTable = Nothing
    Private _upsAirCommitTable As DataTable = Nothing

    ''' <summary>
    ''' The custom-rate and area surcharge switches all default to off and _upsAreaSurchargeType to
    ''' 0; the five-argument constructor calls CheckForCustomRates after LoadCarrierClassInfo and
    ''' LoadBestWayInfo, and CheckCarrierAreaSurcharge only for domestic requests.
    ''' </summary>
    Private _useUPSCustomRates As Boolean = False
    Private _useFedExCustomRates As Boolean = False
    Private _useDHLCustomRates As Boolean = False
    Private _applyUPSAreaSurcharge As Boolean = False
    Private _upsAreaSurchargeType As Integer = 0
    Private _applyFedExAreaSurcharge As Boolean = False
    Private _applyDHLAreaSurcharge As Boolean = False
    Private _applyNorthCASurcharge As Boolean = False
    ''' <summary>
    ''' Directory and file paths stored unchanged by the five-argument constructor; the other
    ''' constructors leave both empty.
    ''' </summary>
    Private _uspsXMLFileDir As String = String.Empty
    Private _xmlFilePath As String = String.Empty

    'Carrier Constants
    Private Const UPS_CARRIER As Integer = 0
    ''' <summary>
    ''' Numeric carrier codes; the values are not contiguous (4, 5 and 7 have no constant here), so
    ''' code should refer to the constants rather than loop over a numeric range.
    ''' </summary>
    Private Const FEDEX_GRD_CARRIER As Integer = 1
    Private Const USPS_CARRIER As Integer = 2
    Private Const FEDEX_AIR_CARRIER As Integer = 3
    Private Const CUSTOM_CARRIER As Integer = 6
    Private Const DHL_INTL_CARRIER As Integer = 8
    Private Const DHL_CARRIER As Integer = 9
    '--------------------

    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CCarrier))

    '------------------------------------------------------------
    '   Define basic properties needed to initiate rate seeks
    '------------------------------------------------------------

    Private _userName As String = String.Empty
    ''' <summary>
    ''' Defaults to the moment the instance is created, not the time a rate seek runs, so a
    ''' long-lived instance keeps an old date unless ShipDate is set.
    ''' </summary>
    Private _shipDate As Date = Date.Now
    Private _shipperId As Integer = 0
    Private _shipFromZipCode As String = String.Empty
    ''' <summary>
    ''' Stored as given; unlike the ZIP codes, the state gets no trimming or length cut.
    ''' </summary>
    Private _shipFromState As String = String.Empty
    Private _shipToZipCode As String = String.Empty
    Private _shipToCountry As String = String.Empty
    ''' <summary>
    ''' Weight is kept three ways, and each property stores its value as given, so setting WeightLbs
    ''' to 2 and WeightOzs to 3 leaves WeightTotalOzs at 0 until it is set to 35 separately.
    ''' </summary>
    Private _wtLbs As Integer = 0
    Private _wtOzs As Decimal = 0
    Private _wtTotalOzs As Decimal = 0
    Private _residentialFlag As Boolean = False
    ''' <summary>
    ''' Defaults to ShipmentType.Package when the caller never sets PackageType.
    ''' </summary>
    Private _packageType As ShipmentType = ShipmentType.Package
    ''' <summary>
    ''' Set only through the write-only CarrierProfile; GetAvailableCarriers takes its own
    ''' userCarrierProfile argument and does not read this field.
    ''' </summary>
    Private _carrierProfile As Boolean = False
    Public ReadOnly Property Jan2010Rates() As Boolean
        Get
            ' Assigning to the property name inside Get sets the value returned, the same as
            ' Return; most getters here use this form.
            Jan2010Rates = _jan2010RateTables
        End Get
    End Property
    Public ReadOnly Property Message() As String
        Get
            Message = _msg
        End Get
    End Property
    ''' <summary>
    ''' Stored as given, without trimming; GetAvailableCarriers uses its own userName argument, not
    ''' this property.
    ''' </summary>
    Public Property UserName() As String
        Get
            UserName = _userName
        End Get
        Set(ByVal userid As String)
            _userName = userid
        End Set
    End Property
    Public Property ShipDate() As Date
        Get
            ShipDate = _shipDate
        End Get
        Set(ByVal sdate As Date)
            _shipDate = sdate
        End Set
    End Property
    Public Property ShipperId() As Integer
        Get
            ShipperId = _shipperId
        End Get
        Set(ByVal shipperno As Integer)
            _shipperId = shipperno
        End Set
    End Property
    Public Property ShipFromState() As String
        Get
            Return _shipFromState
        End Get
        Set(ByVal value As String)
            _shipFromState = value
        End Set
    End Property
    Public Property ShipFromZipCode() As String
        Get
            ShipFromZipCode = _shipFromZipCode
        End Get
        Set(ByVal zipcode As String)
            ' Keeps at most the first five characters, so a ZIP+4 value such as 12345-6789 becomes
            ' 12345 and a shorter value is stored unchanged; the value must not be Nothing because
            ' Length is read before any other check.
            If zipcode.Length >= 5 Then
                _shipFromZipCode = zipcode.Substring(0, 5)
            Else
                _shipFromZipCode = zipcode
            End If
        End Set
    End Property
    Public Property ShipToZipCode() As String
        Get
            ShipToZipCode = _shipToZipCode
        End Get
        Set(ByVal zipcode As String)
            ' Same five-character cut as ShipFromZipCode, e.g. 98765-4321 becomes 98765; the
            ' constructor's shipToZIPCode argument never passes through this setter.
            If zipcode.Length >= 5 Then
                _shipToZipCode = zipcode.Substring(0, 5)
            Else
                _shipToZipCode = zipcode
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; GetAvailableCarriers takes a separate country argument rather than reading
    ''' this value.
    ''' </summary>
    Public Property ShipToCountry() As String
        Get
            ShipToCountry = _shipToCountry
        End Get
        Set(ByVal ctry As String)
            _shipToCountry = ctry
        End Set
    End Property
    Public Property WeightLbs() As Integer
        Get
            WeightLbs = _wtLbs
        End Get
        Set(ByVal pounds As Integer)
            _wtLbs = pounds
        End Set
    End Property
    Public Property WeightOzs() As Decimal
        Get
            WeightOzs = _wtOzs
        End Get
        Set(ByVal ounces As Decimal)
            _wtOzs = ounces
        End Set
    End Property
    Public Property WeightTotalOzs() As Decimal
        Get
            WeightTotalOzs = _wtTotalOzs
        End Get
        Set(ByVal totalOzs As Decimal)
            _wtTotalOzs = totalOzs
        End Set
    End Property
    Public Property ResidentialFlag() As Boolean
        Get
            ResidentialFlag = _residentialFlag
        End Get
        Set(ByVal resid As Boolean)
            _residentialFlag = resid
        End Set
    End Property
    Public Property PackageType() As ShipmentType
        Get
            PackageType = _packageType
        End Get
        Set(ByVal pkg As ShipmentType)
            _packageType = pkg
        End Set
    End Property
    ''' <summary>
    ''' Write-only: callers can set the flag but cannot read it back through this class's public
    ''' members.
    ''' </summary>
    Public WriteOnly Property CarrierProfile() As Boolean
        Set(ByVal carrier_profile As Boolean)
            _carrierProfile = carrier_profile
        End Set
    End Property

    '----------------------------------------------------------------------
    '  Define results properties returned from shipping rate calculations
    '----------------------------------------------------------------------
    Private _estDelivery As String = String.Empty
    ''' <summary>
    ''' With no access modifier this property is Public, because Visual Basic class properties
    ''' default to Public; the same holds for MaxWeight and the Saturday fee and UPS air properties
    ''' below.
    ''' </summary>
    Property EstimatedDelivery() As String
        Get
            EstimatedDelivery = _estDelivery
        End Get
        Set(ByVal value As String)
            _estDelivery = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a String, not a number, so a caller comparing it with a weight has to convert it
    ''' first.
    ''' </summary>
    Private _maxWeight As String = String.Empty
    Property MaxWeight() As String
        Get
            MaxWeight = _maxWeight
        End Get
        Set(ByVal value As String)
            _maxWeight = value
        End Set
    End Property

    ''' <summary>
    ''' These result values start at zero and are plain storage; nothing here recomputes TotalCharge
    ''' from BaseRate, FuelSurchargePercent or FuelSurchargeAmount when one of them changes.
    ''' </summary>
    Private _baseRate As Decimal = 0
    Public Property BaseRate() As Decimal
        Get
            BaseRate = _baseRate
        End Get
        Set(ByVal base_rate As Decimal)
            _baseRate = base_rate
        End Set
    End Property
    Private _fuelSurchargePercent As Decimal = 0
    Public Property FuelSurchargePercent() As Decimal
        Get
            FuelSurchargePercent = _fuelSurchargePercent
        End Get
        Set(ByVal value As Decimal)
            _fuelSurchargePercent = value
        End Set
    End Property
    Private _fuelSurchargeAmount As Decimal = 0
    Public Property FuelSurchargeAmount() As Decimal
        Get
            FuelSurchargeAmount = _fuelSurchargeAmount
        End Get
        Set(ByVal value As Decimal)
            _fuelSurchargeAmount = value
        End Set
    End Property
    Private _totalCharge As Decimal = 0
    Public Property TotalCharge() As Decimal
        Get
            TotalCharge = _totalCharge
        End Get
        Set(ByVal value As Decimal)
            _totalCharge = value
        End Set
    End Property

    ''' <summary>
    ''' Carrier and class names are free strings stored as given, with no check against the carrier
    ''' constants above.
    ''' </summary>
    Private _carName As String = String.Empty
    Public Property CarrierName() As String
        Get
            CarrierName = _carName
        End Get
        Set(ByVal name As String)
            _carName = name
        End Set
    End Property
    Private _className As String = String.Empty
    Public Property ClassName() As String
        Get
            ClassName = _className
        End Get
        Set(ByVal name As String)
            _className = name
        End Set
    End Property

    ''' <summary>
    ''' Each transit value starts at 10 rather than 0 and keeps that value until a caller overwrites
    ''' it.
    ''' </summary>
    Private _upsGroundTransit As Integer = 10
    Public Property UpsGroundTransit() As Integer
        Get
            UpsGroundTransit = _upsGroundTransit
        End Get
        Set(ByVal value As Integer)
            _upsGroundTransit = value
        End Set
    End Property
    Private _fedexGroundTransit As Integer = 10
    Public Property FedexGroundTransit() As Integer
        Get
            FedexGroundTransit = _fedexGroundTransit
        End Get
        Set(ByVal value As Integer)
            _fedexGroundTransit = value
        End Set
    End Property
    Private _uspsMediaTransit As Integer = 10
    Public Property UspsMediaTransit() As Integer
        Get
            UspsMediaTransit = _uspsMediaTransit
        End Get
        Set(ByVal value As Integer)
            _uspsMediaTransit = value
        End Set
    End Property
    Private _uspsParcelPostTransit As Integer = 10
    Public Property UspsParcelPostTransit() As Integer
        Get
            UspsParcelPostTransit = _uspsParcelPostTransit
        End Get
        Set(ByVal value As Integer)
            _uspsParcelPostTransit = value
        End Set
    End Property
    Private _uspsPriorityTransit As Integer = 10
    Public Property UspsPriorityTransit() As Integer
        Get
            UspsPriorityTransit = _uspsPriorityTransit
        End Get
        Set(ByVal value As Integer)
            _uspsPriorityTransit = value
        End Set
    End Property
    Private _uspsFirstClassTransit As Integer = 10
    Public Property UspsFirstClassTransit() As Integer
        Get
            UspsFirstClassTransit = _uspsFirstClassTransit
        End Get
        Set(ByVal value As Integer)
            _uspsFirstClassTransit = value
        End Set
    End Property
    Private _dhlGroundTransit As Integer = 10
    Public Property DHLGroundTransit() As Integer
        Get
            DHLGroundTransit = _dhlGroundTransit
        End Get
        Set(ByVal value As Integer)
            _dhlGroundTransit = value
        End Set
    End Property
    ''' <summary>
    ''' Declared with upper bound 119, so it holds 120 entries indexed 0 to 119; any other index
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Private _customCarrierClassTransit(119) As Integer
    ''' <summary>
    ''' Default property with no declared type, so it reads and writes Object, and instance(5) reads
    ''' entry 5; a set value is converted to Integer on assignment, so 2.5 is stored as 2 by
    ''' banker's rounding and non-numeric text throws InvalidCastException.
    ''' </summary>
    Default Public Property CustomCarrierClassTransit(ByVal index As Integer)
        Get
            Return _customCarrierClassTransit(index)
        End Get
        Set(ByVal value)
            _customCarrierClassTransit(index) = value
        End Set
    End Property
    '----------------------------------------------------------------------
    '  Define shipping surcharge results properties
    '----------------------------------------------------------------------
    'USPS COD charges handled in frmCompareCost
    Private _upsSatPickupFee As Decimal
    ''' <summary>
    ''' Saturday fee values for each carrier start at zero because their Decimal fields have no
    ''' initializer.
    ''' </summary>
    Property UpsSatPickupFee() As Decimal
        Get
            UpsSatPickupFee = _upsSatPickupFee
        End Get
        Set(ByVal value As Decimal)
            _upsSatPickupFee = value
        End Set
    End Property

    Private _upsSatDeliveryFee As Decimal
    Property UpsSatDeliveryFee() As Decimal
        Get
            UpsSatDeliveryFee = _upsSatDeliveryFee
        End Get
        Set(ByVal value As Decimal)
            _upsSatDeliveryFee = value
        End Set
    End Property

    Private _fedexSatPickupFee As Decimal
    Property FedexSatPickupFee() As Decimal
        Get
            FedexSatPickupFee = _fedexSatPickupFee
        End Get
        Set(ByVal value As Decimal)
            _fedexSatPickupFee = value
        End Set
    End Property

    Private _fedexSatDeliveryFee As Decimal
    Property FedexSatDeliveryFee() As Decimal
        Get
            FedexSatDeliveryFee = _fedexSatDeliveryFee
        End Get
        Set(ByVal value As Decimal)
            _fedexSatDeliveryFee = value
        End Set
    End Property

    Private _dhlSatPickupFee As Decimal
    Property DHLSatPickupFee() As Decimal
        Get
            DHLSatPickupFee = _dhlSatPickupFee
        End Get
        Set(ByVal value As Decimal)
            _dhlSatPickupFee = value
        End Set
    End Property

    Private _dhlSatDeliveryFee As Decimal
    Property DHLSatDeliveryFee() As Decimal
        Get
            DHLSatDeliveryFee = _dhlSatDeliveryFee
        End Get
        Set(ByVal value As Decimal)
            _dhlSatDeliveryFee = value
        End Set
    End Property

    '----------------------------------------------------------------------
    '  Define shipping rate results for all available classes and carriers
    '----------------------------------------------------------------------

    'UPS Air rates
    Private _upsNextDay As Decimal ' UPS Next Day Air
    ''' <summary>
    ''' Rate result slots from here on are Decimal fields that start at zero, so a zero read back
    ''' can mean either that no rate was stored or that a zero rate was set.
    ''' </summary>
    Property UPSNextDay() As Decimal
        Get
            UPSNextDay = _upsNextDay
        End Get
        Set(ByVal value As Decimal)
            _upsNextDay = value
        End Set
    End Property

    Private _upsNextDayAM As Decimal ' UPS Next Day Air AM
    Property UPSNextDayAM() As Decimal
        Get
            UPSNextDayAM = _upsNextDayAM
        End Get
        Set(ByVal value As Decimal)
            _upsNextDayAM = value
        End Set
    End Property

    Private _upsNextDaySaver As Decimal ' UPS Next Day Air Saver
    Property UPSNextDaySaver() As Decimal
        Get
            UPSNextDaySaver = _upsNextDaySaver
        End Get
        Set(ByVal value As Decimal)
            _upsNextDaySaver = value
        End Set
    End Property

    'Fedex Air rates
    Private _fedexFirst As Decimal ' FedEx Next Day Air
    Public Property FedexFirst() As Decimal
        Get
            FedexFirst = _fedexFirst
        End Get
        Set(ByVal value As Decimal)
            _fedexFirst = value
        End Set
    End Property

    Private _fedexPriority As Decimal
    Public Property FedexPriority() As Decimal
        Get
            FedexPriority = _fedexPriority
        End Get
        Set(ByVal value As Decimal)
            _fedexPriority = value
        End Set
    End Property

    Private _fedexStandard As Decimal
    Public Property FedexStandard() As Decimal
        Get
            FedexStandard = _fedexStandard
        End Get
        Set(ByVal value As Decimal)
            _fedexStandard = value
        End Set
    End Property

    'USPS Air rates
    Private _uspsExpress As Decimal
    Public Property UspsExpress() As Decimal
        Get
            UspsExpress = _uspsExpress
        End Get
        Set(ByVal value As Decimal)
            _uspsExpress = value
        End Set
    End Property

    Private _uspsExpFlatEnv As Decimal
    Public Property UspsExpressFlatRateEnvelope() As Decimal
        Get
            UspsExpressFlatRateEnvelope = _uspsExpFlatEnv
        End Get
        Set(ByVal value As Decimal)
            _uspsExpFlatEnv = value
        End Set
    End Property

    Private _uspsExpLegalFlatEnv As Decimal
    Public Property UspsExpressLegalFlatRateEnvelope() As Decimal
        Get
            UspsExpressLegalFlatRateEnvelope = _uspsExpLegalFlatEnv
        End Get
        Set(ByVal value As Decimal)
            _uspsExpLegalFlatEnv = value
        End Set
    End Property

    'DHL Air rates
    Private _dhlNextDayAM As Decimal
    Public Property DHLNextDayAM() As Decimal
        Get
            DHLNextDayAM = _dhlNextDayAM
        End Get
        Set(ByVal dhlNextDayAM As Decimal)
            _dhlNextDayAM = dhlNextDayAM
        End Set
    End Property

    Private _dhlNextDayPM As Decimal
    Public Property DHLNextDayPM() As Decimal
        Get
            DHLNextDayPM = _dhlNextDayPM
        End Get
        Set(ByVal value As Decimal)
            _dhlNextDayPM = value
        End Set
    End Property

    Private _dhlNextDayNoon As Decimal
    Public Property DHLNextDayNoon() As Decimal
        Get
            DHLNextDayNoon = _dhlNextDayNoon
        End Get
        Set(ByVal value As Decimal)
            _dhlNextDayNoon = value
        End Set
    End Property

    'Air 2 Day
    Private _ups2DayAM As Decimal
    ''' <summary>
    ''' Listed beside the UPS field, yet the getter and setter use _fedex2DayAM declared further
    ''' down; the parameter name ups_2dayAM does not change which field is written.
    ''' </summary>
    Public Property Fedex2DayAM() As Decimal
        Get
            Fedex2DayAM = _fedex2DayAM
        End Get
        Set(ByVal ups_2dayAM As Decimal)
            _fedex2DayAM = ups_2dayAM
        End Set
    End Property
    ''' <summary>
    ''' Writes _ups2DayAM despite the parameter being named fedex2dayAM, so the two 2-day AM
    ''' properties keep separate values.
    ''' </summary>
    Public Property UPS2DayAM() As Decimal
        Get
            UPS2DayAM = _ups2DayAM
        End Get
        Set(ByVal fedex2dayAM As Decimal)
            _ups2DayAM = fedex2dayAM
        End Set
    End Property
    Private _ups2Day As Decimal
    Public Property UPS2Day() As Decimal
        Get
            UPS2Day = _ups2Day
        End Get
        Set(ByVal value As Decimal)
            _ups2Day = value
        End Set
    End Property

    Private _fedex2Day As Decimal
    Public Property Fedex2Day() As Decimal
        Get
            Fedex2Day = _fedex2Day
        End Get
        Set(ByVal value As Decimal)
            _fedex2Day = value
        End Set
    End Property
    ''' <summary>
    ''' Backing field for Fedex2DayAM, declared after the property that uses it, which Visual Basic
    ''' allows for class fields.
    ''' </summary>
    Private _fedex2DayAM As Decimal

    Private _dhl2Day As Decimal
    Public Property DHL2Day() As Decimal
        Get
            DHL2Day = _dhl2Day
        End Get
        Set(ByVal dhl_2day As Decimal)
            _dhl2Day = dhl_2day
        End Set
    End Property

    Private _ups3Day As Decimal
    Public Property UPS3Day() As Decimal
        Get
            UPS3Day = _ups3Day
        End Get
        Set(ByVal value As Decimal)
            _ups3Day = value
        End Set
    End Property

    Private _fedex3Day As Decimal
    Public Property Fedex3Day() As Decimal
        Get
            Fedex3Day = _fedex3Day
        End Get
        Set(ByVal value As Decimal)
            _fedex3Day = value
        End Set
    End Property

    'FedEx Smartpost rates 
    Private _smartpostStd As Decimal
    Public Property SmartpostStd() As Decimal
        Get
            SmartpostStd = _smartpostStd
        End Get
        Set(ByVal value As Decimal)
            _smartpostStd = value
        End Set
    End Property

    Private _smartpostParcelpost As Decimal
    Public Property SmartpostParcelpost() As Decimal
        Get
            SmartpostParcelpost = _smartpostParcelpost
        End Get
        Set(ByVal value As Decimal)
            _smartpostParcelpost = value
        End Set
    End Property

    Private _smartpostBRM As Decimal
    Public Property SmartpostBRM() As Decimal
        Get
            SmartpostBRM = _smartpostBRM
        End Get
        Set(ByVal value As Decimal)
            _smartpostBRM = value
        End Set
    End Property

    Private _smartpostMedia As Decimal
    Public Property SmartpostMedia() As Decimal
        Get
            SmartpostMedia = _smartpostMedia
        End Get
        Set(ByVal value As Decimal)
            _smartpostMedia = value
        End Set
    End Property

    'UPS Ground rates
    Private _upsGround As Decimal
    Public Property UPSGround() As Decimal
        Get
            UPSGround = _upsGround
        End Get
        Set(ByVal value As Decimal)
            _upsGround = value
        End Set
    End Property

    'FedEx Ground rate
    Private _fedexGround As Decimal
    Public Property FedexGround() As Decimal
        Get
            FedexGround = _fedexGround
        End Get
        Set(ByVal value As Decimal)
            _fedexGround = value
        End Set
    End Property

    Private _dhlGround As Decimal
    Public Property DHLGround() As Decimal
        Get
            DHLGround = _dhlGround
        End Get
        Set(ByVal value As Decimal)
            _dhlGround = value
        End Set
    End Property

    'USPS Next Day rates
    Private _uspsPriority As Decimal
    Public Property UspsPriority() As Decimal
        Get
            UspsPriority = _uspsPriority
        End Get
        Set(ByVal value As Decimal)
            _uspsPriority = value
        End Set
    End Property
    Private _uspsPriorLegalFlatEnv As Decimal
    Public Property UspsPriorityLegalFlatRateEnvelope() As Decimal
        Get
            UspsPriorityLegalFlatRateEnvelope = _uspsPriorLegalFlatEnv
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorLegalFlatEnv = value
        End Set
    End Property
    Private _uspsPriorPadFlatEnv As Decimal
    Public Property UspsPriorityPaddedFlatRateEnvelope() As Decimal
        Get
            UspsPriorityPaddedFlatRateEnvelope = _uspsPriorPadFlatEnv
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorPadFlatEnv = value
        End Set
    End Property

    'USPS Groud rates
    Private _uspsParcelPost As Decimal
    Public Property UspsParcelPost() As Decimal
        Get
            UspsParcelPost = _uspsParcelPost
        End Get
        Set(ByVal value As Decimal)
            _uspsParcelPost = value
        End Set
    End Property

    Private _uspsMedia As Decimal
    Public Property UspsMedia() As Decimal
        Get
            UspsMedia = _uspsMedia
        End Get
        Set(ByVal value As Decimal)
            _uspsMedia = value
        End Set
    End Property

    Private _uspsLibrary As Decimal
    Public Property UspsLibrary() As Decimal
        Get
            UspsLibrary = _uspsLibrary
        End Get
        Set(ByVal value As Decimal)
            _uspsLibrary = value
        End Set
    End Property

    Private _uspsFirstClass As Decimal
    Public Property UspsFirstClass() As Decimal
        Get
            UspsFirstClass = _uspsFirstClass
        End Get
        Set(ByVal value As Decimal)
            _uspsFirstClass = value
        End Set
    End Property

    'First class mail from PC Post
    Private _uspsFirstClassMixed As Decimal
    Public Property UspsFirstClassMixed() As Decimal
        Get
            UspsFirstClassMixed = _uspsFirstClassMixed
        End Get
        Set(ByVal value As Decimal)
            _uspsFirstClassMixed = value
        End Set
    End Property

    'First class flat rate letters
    Private _uspsFirstClassLtr As Decimal
    Public Property UspsFirstClassLtr() As Decimal
        Get
            UspsFirstClassLtr = _uspsFirstClassLtr
        End Get
        Set(ByVal value As Decimal)
            _uspsFirstClassLtr = value
        End Set
    End Property

    Private _uspsFirstClassFlat As Decimal
    Public Property UspsFirstClassFlat() As Decimal
        Get
            UspsFirstClassFlat = _uspsFirstClassFlat
        End Get
        Set(ByVal value As Decimal)
            _uspsFirstClassFlat = value
        End Set
    End Property

    'USPS Flat Rate Boxes (Domestic and International)
    Private _uspsFlatbox As Decimal
    Public Property USPSFlatBox() As Decimal
        Get
            USPSFlatBox = _uspsFlatbox
        End Get
        Set(ByVal value As Decimal)
            _uspsFlatbox = value
        End Set
    End Property
    Private _uspsLrgFlatbox As Decimal
    Public Property USPSLrgFlatBox() As Decimal
        Get
            USPSLrgFlatBox = _uspsLrgFlatbox
        End Get
        Set(ByVal value As Decimal)
            _uspsLrgFlatbox = value
        End Set
    End Property
    Private _uspsSmallFlatbox As Decimal
    Public Property USPSSmallFlatBox() As Decimal
        Get
            USPSSmallFlatBox = _uspsSmallFlatbox
        End Get
        Set(ByVal value As Decimal)
            _uspsSmallFlatbox = value
        End Set
    End Property
    Private _uspsFlatEnvelope As Decimal
    Public Property USPSFlatEnvelope() As Decimal
        Get
            USPSFlatEnvelope = _uspsFlatEnvelope
        End Get
        Set(ByVal value As Decimal)
            _uspsFlatEnvelope = value
        End Set
    End Property

    Private _uspsBPMSinglePcParcel As Decimal
    Public Property USPSBPMSinglePcParcel() As Decimal
        Get
            USPSBPMSinglePcParcel = _uspsBPMSinglePcParcel
        End Get
        Set(ByVal value As Decimal)
            _uspsBPMSinglePcParcel = value
        End Set
    End Property
    Private _fedexHome As Decimal
    Public Property FedexHome() As Decimal
        Get
            FedexHome = _fedexHome
        End Get
        Set(ByVal value As Decimal)
            _fedexHome = value
        End Set
    End Property

    'International postage calc additional rate values
    'USPS Intl classes
    Private _uspsFirstFlatIntl As Decimal
    Public Property USPSFirstClassFlatIntl() As Decimal
        Get
            USPSFirstClassFlatIntl = _uspsFirstFlatIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsFirstFlatIntl = value
        End Set
    End Property

    Private _uspsFirstParcelIntl As Decimal
    Public Property USPSFirstClassParcelIntl() As Decimal
        Get
            USPSFirstClassParcelIntl = _uspsFirstParcelIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsFirstParcelIntl = value
        End Set
    End Property

    Private _uspsExpressIntl As Decimal
    Public Property USPSExpressIntl() As Decimal
        Get
            USPSExpressIntl = _uspsExpressIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsExpressIntl = value
        End Set
    End Property

    'Flat rate box shipping only available as Express and Priority classes
    '     Intl rate seek does not check for intl flat rate box method availability
    Private _uspsExpressFlatEnvIntl As Decimal
    Public Property USPSExpressFlatRateEnvIntl() As Decimal
        Get
            USPSExpressFlatRateEnvIntl = _uspsExpressFlatEnvIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsExpressFlatEnvIntl = value
        End Set
    End Property

    Private _uspsPriorityIntl As Decimal
    Public Property USPSPriorityIntl() As Decimal
        Get
            USPSPriorityIntl = _uspsPriorityIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorityIntl = value
        End Set
    End Property

    Private _uspsPriorFlatEnvIntl As Decimal
    Public Property USPSPriorityFlatRateEnvIntl() As Decimal
        Get
            USPSPriorityFlatRateEnvIntl = _uspsPriorFlatEnvIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorFlatEnvIntl = value
        End Set
    End Property
    Private _uspsPriorFlatBoxIntl As Decimal
    Public Property USPSPriorityFlatRateBoxIntl() As Decimal
        Get
            USPSPriorityFlatRateBoxIntl = _uspsPriorFlatBoxIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorFlatBoxIntl = value
        End Set
    End Property
    Private _uspsPriorLrgFlatBoxIntl As Decimal
    Public Property USPSPriorityLrgFlatRateBoxIntl() As Decimal
        Get
            USPSPriorityLrgFlatRateBoxIntl = _uspsPriorLrgFlatBoxIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorLrgFlatBoxIntl = value
        End Set
    End Property
    Private _uspsPriorSmlFlatBoxIntl As Decimal
    Public Property USPSPrioritySmlFlatRateBoxIntl() As Decimal
        Get
            USPSPrioritySmlFlatRateBoxIntl = _uspsPriorSmlFlatBoxIntl
        End Get
        Set(ByVal value As Decimal)
            _uspsPriorSmlFlatBoxIntl = value
        End Set
    End Property
    Private _uspsGlobalExpress As Decimal
    Public Property USPSGlobalExpressGuaranteed() As Decimal
        Get
            USPSGlobalExpressGuaranteed = _uspsGlobalExpress
        End Get
        Set(ByVal value As Decimal)
            _uspsGlobalExpress = value
        End Set
    End Property

    'UPS Intl classes
    Private _upsStandardToCanada As Decimal
    Public Property UPSStandardToCanada() As Decimal
        Get
            UPSStandardToCanada = _upsStandardToCanada
        End Get
        Set(ByVal value As Decimal)
            _upsStandardToCanada = value
        End Set
    End Property
    Private _upsExpress As Decimal
    Public Property UPSWorldwideExpress() As Decimal
        Get
            UPSWorldwideExpress = _upsExpress
        End Get
        Set(ByVal value As Decimal)
            _upsExpress = value
        End Set
    End Property
    Private _upsExpressCanada As Decimal
    Public Property UPSWorldwideExpressCanada() As Decimal
        Get
            UPSWorldwideExpressCanada = _upsExpressCanada
        End Get
        Set(ByVal value As Decimal)
            _upsExpressCanada = value
        End Set
    End Property
    Private _upsExpressPlus As Decimal
    Public Property UPSWorldwideExpressPlus() As Decimal
        Get
            UPSWorldwideExpressPlus = _upsExpressPlus
        End Get
        Set(ByVal value As Decimal)
            _upsExpressPlus = value
        End Set
    End Property
    Private _upsExpressSaver As Decimal
    Public Property UPSWorldwideExpressSaver() As Decimal
        Get
            UPSWorldwideExpressSaver = _upsExpressSaver
        End Get
        Set(ByVal value As Decimal)
            _upsExpressSaver = value
        End Set
    End Property
    Private _upsExpressSaverCanada As Decimal
    Public Property UPSWorldwideExpressSaverCanada() As Decimal
        Get
            UPSWorldwideExpressSaverCanada = _upsExpressSaverCanada
        End Get
        Set(ByVal value As Decimal)
            _upsExpressSaverCanada = value
        End Set
    End Property
    Private _upsExpedited As Decimal
    Public Property UPSWorldwideExpedited() As Decimal
        Get
            UPSWorldwideExpedited = _upsExpedited
        End Get
        Set(ByVal value As Decimal)
            _upsExpedited = value
        End Set
    End Property
    Private _upsExpeditedCanada As Decimal
    ''' <summary>
    ''' Declared without a type, so this property is Object; the getter hands back the Decimal
    ''' boxed, and the setter converts the assigned value to Decimal, throwing InvalidCastException
    ''' when it cannot.
    ''' </summary>
    Public Property UPSWorldwideExpeditedCanada()
        Get
            UPSWorldwideExpeditedCanada = _upsExpeditedCanada
        End Get
        Set(ByVal value)
            _upsExpeditedCanada = value
        End Set
    End Property

    'FEDEX Intl classes
    Private _fedexIntlFirst As Decimal
    Public Property FedExIntlFirst() As Decimal
        Get
            FedExIntlFirst = _fedexIntlFirst
        End Get
        Set(ByVal value As Decimal)
            _fedexIntlFirst = value
        End Set
    End Property
    Private _fedexIntlPriority As Decimal
    Public Property FedExIntlPriority() As Decimal
        Get
            FedExIntlPriority = _fedexIntlPriority
        End Get
        Set(ByVal value As Decimal)
            _fedexIntlPriority = value
        End Set
    End Property
    Private _fedexIntlEconomy As Decimal
    Public Property FedExIntlEconomy() As Decimal
        Get
            FedExIntlEconomy = _fedexIntlEconomy
        End Get
        Set(ByVal value As Decimal)
            _fedexIntlEconomy = value
        End Set
    End Property
    Private _fedexIntlGround As Decimal
    Public Property FedExIntlGround() As Decimal
        Get
            FedExIntlGround = _fedexIntlGround
        End Get
        Set(ByVal value As Decimal)
            _fedexIntlGround = value
        End Set
    End Property
    'DHL Intl classes
    Private _dhlIntlDocument As Decimal
    Public Property DHLIntlDocument() As Decimal
        Get
            DHLIntlDocument = _dhlIntlDocument
        End Get
        Set(ByVal value As Decimal)
            _dhlIntlDocument = value
        End Set
    End Property
    Private _dhlIntlPriorExpress As Decimal
    Public Property DHLWorldwidePriortyExpress() As Decimal
        Get
            DHLWorldwidePriortyExpress = _dhlIntlPriorExpress
        End Get
        Set(ByVal value As Decimal)
            _dhlIntlPriorExpress = value
        End Set
    End Property

    '---------------------------------------------
    '   Define properties for user's custom rates
    '---------------------------------------------

    Private _customCarrierClassRate(119) As Decimal
    ''' <summary>
    ''' Covers the same 0 to 119 index range as CustomCarrierClassTransit but is typed Decimal and
    ''' is not the default property, so it must be called by name.
    ''' </summary>
    Public Property CustomCarrierClassRate(ByVal index As Integer) As Decimal
        Get
            Return _customCarrierClassRate(index)
        End Get
        Set(ByVal value As Decimal)
            _customCarrierClassRate(index) = value
        End Set
    End Property

    'Empty constructor
    Public Sub New()
        ' Only the rate table check runs; no CData object is created and no carrier data is
        ' loaded, so the instance can hold inputs and results but cannot query the database.
        Me.CheckForJan2010RateTables()
    End Sub
    Public Sub New(ByVal connectionFilePath As String)
        ' At the time of this check _localData is still Nothing, because CData is created on the
        ' next line.
        Me.CheckForJan2010RateTables()
        ' Creates the database object only; none of the carrier loaders run, so the tables and
        ' surcharge flags stay at their defaults.
        _localData = New CData(connectionFilePath)
    End Sub
    ''' <summary>
    ''' Full setup for a rate seek: xmlFilePath and uspsXMLFileDir are stored unchanged,
    ''' connectionFilePath builds the CData object, intl decides whether the domestic-only steps
    ''' run, and shipToZIPCode feeds only those steps.
    ''' </summary>
    Public Sub New(ByVal connectionFilePath As String, ByVal xmlFilePath As String, _
            ByVal uspsXMLFileDir As String, ByVal intl As Boolean, ByVal shipToZIPCode As String)
        ' Order matters: the rate check runs first, then the paths, CData object and intl flag are
        ' assigned, and only after that do the loaders run, so every loader call finds those
        ' fields already set.
        Me.CheckForJan2010RateTables()
        Me._xmlFilePath = xmlFilePath
        Me._uspsXMLFileDir = uspsXMLFileDir
        Me._localData = New CData(connectionFilePath)
        Me._intl = intl
        ' Debug-level entry written through the class's log4net logger before loading starts.
        log.Debug("Loading carrier data in class cstruct")
        ' The loaders run in a fixed sequence: carrier classes, best-way data, custom rate check,
        ' then carrier fees.
        Me.LoadCarrierClassInfo()
        Me.LoadBestWayInfo()
        Me.CheckForCustomRates()
        Me.LoadCarrierFees()
        ' Branches on the intl argument itself; shipToZIPCode is used only inside this branch and
        ' is never copied into ShipToZipCode, so international requests ignore it entirely.
        If Not intl Then
            Me.LoadUPSAirCommitTimes(shipToZIPCode)
            Me.CheckCarrierAreaSurcharge(shipToZIPCode)
        End If
    End Sub
    ''' <summary>
    ''' Returns carriers numbered below 5 that have best-way rows matching the chosen class
    ''' conditions, optionally limited to the user's carrier profile, ordered by Carrier_Number_ID.
    ''' It needs a constructor that created CData. The country argument must not be Nothing, since
    ''' it is trimmed before any check. userName is read only when userCarrierProfile is True, and
    ''' in that case it must not be Nothing.
    ''' </summary>
    Public Function GetAvailableCarriers( _
                           ByVal userCarrierProfile As Boolean, ByVal userName As String, ByVal country As String) As DataTableReader
        ' Declared before Try so the Finally block can reach it.
        Dim gacStmt As Text.StringBuilder = Nothing

        Try
            gacStmt = New Text.StringBuilder
            gacStmt.Append("SELECT Carrier_Number_ID,Carrier_Name_VC FROM Carrier_Number_T WHERE Carrier_Number_ID < 5")
            If userCarrierProfile Then
                ' Doubles each single quote so the trimmed name stays inside the SQL string
                ' literal, e.g. ab'c becomes ab''c; this branch opens two parentheses, one for
                ' each IN subquery.
                gacStmt.Append(" AND Carrier_Name_VC IN (SELECT Carrier_VC FROM vwProfileCarrierByUser WHERE User_Name_VC = '" _
                                & userName.Trim.Replace("'", "''") & "' AND Carrier_ID IN ")
                ' The inner subquery limits the profile carriers to Carrier_ID values flagged
                ' BestWay_BT = 1 in Carrier_Data_T.
                gacStmt.Append(" (SELECT Carrier_ID FROM Carrier_Data_T WHERE BestWay_BT = 1")
            Else
                ' Without a profile only one IN subquery opens, matching carriers by name against
                ' rows flagged BestWay_BT = 1.
                gacStmt.Append(" AND Carrier_Name_VC IN (SELECT DISTINCT(Carrier_VC) FROM Carrier_Data_T WHERE BestWay_BT = 1")
            End If

            'Add in the carrier seeking on intl shpping
            If country.Trim = String.Empty Then
                ' A blank or all-space country ORs together both the domestic and the
                ' international class conditions for all four carriers, so no destination narrows
                ' the list; each helper must return a complete SQL condition because its text is
                ' appended raw.
                gacStmt.Append(" AND (" & GetUSPSDomesticClassesQuery())
                gacStmt.Append(" OR " & GetUSPSIntlClassesQuery())
                gacStmt.Append(" OR " & GetUPSDomesticClassesQuery())
                gacStmt.Append(" OR " & GetUPSIntlClassesQuery())
                gacStmt.Append(" OR " & GetFedExDomesticClassesQuery())
                gacStmt.Append(" OR " & GetFedExIntlClassesQuery())
                gacStmt.Append(" OR " & GetDHLDomesticClassesQuery())
                ' This closing parenthesis ends the group opened by " AND (", leaving only the
                ' subquery parentheses to close further down.
                gacStmt.Append(" OR " & GetDHLIntlClassesQuery() & ")")
            Else

                ' With a country given, each carrier contributes exactly one condition: its
                ' domestic classes when its own IsAvailableFor...DomesticShipping check accepts
                ' the country, otherwise its international classes; the four checks are
                ' independent, so carriers can differ for the same country.
                If IsAvailableForUSPSDomesticShipping(country) Then
                    gacStmt.Append(" AND (" & GetUSPSDomesticClassesQuery())
                Else
                    ' Only the USPS branches open the " AND (" group, so the USPS test has to stay
                    ' first for the parentheses to balance.
                    gacStmt.Append(" AND (" & GetUSPSIntlClassesQuery())
                End If
                If IsAvailableForUPSDomesticShipping(country) Then
                    gacStmt.Append(" OR " & GetUPSDomesticClassesQuery())
                Else
                    gacStmt.Append(" OR " & GetUPSIntlClassesQuery())
                End If
                If IsAvailableForFedExDomesticShipping(country) Then
                    gacStmt.Append(" OR " & GetFedExDomesticClassesQuery())
                Else
                    gacStmt.Append(" OR " & GetFedExIntlClassesQuery())
                End If
                If IsAvailableForDHLDomesticShipping(country) Then
                    ' Both DHL branches close the group, whichever condition is chosen.
                    gacStmt.Append(" OR " & GetDHLDomesticClassesQuery() & ")")
                Else
                    gacStmt.Append(" OR " & GetDHLIntlClassesQuery() & ")")
                End If
            End If
            ' Closes the subqueries opened above: two for the profile form, one otherwise. Traced
            ' for no profile and a blank country, the text is SELECT ... WHERE Carrier_Number_ID <
            ' 5 AND Carrier_Name_VC IN (SELECT DISTINCT(Carrier_VC) ... BestWay_BT = 1 AND (eight
            ' conditions joined by OR)) ORDER BY Carrier_Number_ID.
            If userCarrierProfile Then
                gacStmt.Append("))")
            Else
                gacStmt.Append(")")
            End If
            gacStmt.Append(" ORDER BY Carrier_Number_ID")
            ' The finished text goes to this instance's CData object, whose DataTableReader is
            ' handed straight back to the caller.
            Return Me._localData.GetDataTableReader(gacStmt.ToString)
        Catch ex As Exception
            ' Rethrows with the original stack trace intact, so the caller sees the same exception
            ' that was raised.
            Throw
        Finally
            ' Only drops the builder reference; the statement text has already been passed on, so
            ' this does not affect the returned reader.
            gacStmt = Nothing
        End Try
    End Function
End Class
