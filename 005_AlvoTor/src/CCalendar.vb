' Turns one shipment into either a three-week calendar of domestic carrier rates or a sorted list
' of international rates. GetCalendarData copies the shipment fields onto a new CCarrier and has
' CData fill its best-way rates. Domestic runs then build a 21-slot open/closed day table, a rates
' table grouped by service type, and the calendar rows. The loaders pass the slot counter, week
' counter and slot date ByRef, so each service group lands on the open slot after the previous
' group. They share one rates view, whose filter each loader sets and then clears, and per-class
' USPS flags that keep a class to a single day.
Imports log4net
Imports MOSUSPSRates

Public Class CCalendar

    Private log As ILog = LogManager.GetLogger(GetType(CCalendar))

#Region "Class Fields"
    Private _connectionFilePath As String = String.Empty
    ''' <summary>
    ''' Created only by the three-argument constructor and left Nothing by the parameterless one. It
    ''' serves both the best-way rate lookups and the non-delivery-day query.
    ''' </summary>
    Private _localData As CData = Nothing
    ''' <summary>
    ''' Rebuilt on every GetCalendarData call from the current shipment fields. Every loader reads
    ''' rates, class names, fees, surcharges, delivery times and transit counts from it.
    ''' </summary>
    Private _carrier As CCarrier = Nothing
    ''' <summary>
    ''' Calendar rows, one or more per slot. A slot without any service holds a placeholder row
    ''' whose ClassID is -1.
    ''' </summary>
    Private _calendarTable As DataTable = Nothing
    Private _calendarView As DataView = Nothing
    Private _intlTable As DataTable = Nothing
    Private _intlView As DataView = Nothing
    ''' <summary>
    ''' Every priced domestic service, tagged with a ServiceType that names the day group it is
    ''' placed in. _ratesView over it is re-filtered by each calendar loader, so only one loader may
    ''' hold a filter at a time.
    ''' </summary>
    Private _ratesTable As DataTable = Nothing
    Private _ratesView As DataView = Nothing
    ''' <summary>
    ''' One row per slot 1..21 in Monday-first weeks, saying whether deliveries happen that day.
    ''' NonDeliveryDay reads it.
    ''' </summary>
    Private _nonDeliveryDaysTable As DataTable = Nothing
    ''' <summary>
    ''' Chooses the international surcharge path in GetBaseRate.
    ''' </summary>
    Private _intl As Boolean = False
    ''' <summary>
    ''' Running RecordID for calendar rows. It is reset to 0 per build, so the first row added gets
    ''' 1.
    ''' </summary>
    Private _recordIdentity As Integer = 0
    ''' <summary>
    ''' One flag per tracked USPS class. IsServiceAlreadyAdded sets it the first time the class is
    ''' placed, and any later row for that class is dropped.
    ''' </summary>
    Private _usedUSPSFirstClass As Boolean = False
    Private _usedUSPSExpress As Boolean = False
    Private _usedUSPSExpFlatEnv As Boolean = False
    Private _usedUSPSExpLglFlatEnv As Boolean = False
    Private _usedUSPSFlatEnv As Boolean = False
    Private _usedUSPSPriority As Boolean = False
    Private _usedUSPSFlatBox As Boolean = False
    Private _usedUSPSLrgFlatBox As Boolean = False
    Private _usedUSPSSmallFlatBox As Boolean = False
    Private _usedUSPSParcelPost As Boolean = False
    Private _usedUSPSMedia As Boolean = False
    Private _usedUSPSLibrary As Boolean = False
    ''' <summary>
    ''' Lowest TotalRate in the rates table; Nothing gives 0 for a Decimal. A value of 0 means no
    ''' calendar row is marked cheapest.
    ''' </summary>
    Private _cheapestRate As Decimal = Nothing
    ''' <summary>
    ''' Keeps the CheapestRate mark to the first calendar row whose total equals _cheapestRate.
    ''' </summary>
    Private _cheapestRateSet As Boolean = False
    Private _uspsXMLFileDir As String = String.Empty
    Private _xmlFilePath As String = String.Empty

    Private _userName As String = String.Empty
    ''' <summary>
    ''' Defaults to the current date and time. GetCalendarData moves a Sunday to the following
    ''' Monday in this field, so ShipDate returns the moved date afterwards.
    ''' </summary>
    Private _shipDate As Date = Date.Now
    Private _shipperId As Integer = 0
    Private _shipFromState As String = String.Empty
    Private _shipFromZipCode As String = String.Empty
    Private _shipToZipCode As String = String.Empty
    Private _shipToCountry As String = String.Empty
    Private _wtLbs As Integer = 0
    Private _wtOzs As Decimal = 0.0
    ''' <summary>
    ''' The pound and ounce parts go to the carrier and to the handling surcharge. This total-ounce
    ''' value is only stored here and returned through WeightTotalOzs.
    ''' </summary>
    Private _wtTotalOzs As Decimal = 0.0
    Private _residentialFlag As Boolean = False
    Private _packageType As ShipmentType = ShipmentType.Package
#End Region

#Region "Public Enumerations"
    ''' <summary>
    ''' Copied onto the carrier as its PackageType before rates are fetched.
    ''' </summary>
    Enum ShipmentType
        Package
        Letter
    End Enum
#End Region

#Region "Public Properties"

    Public Property UserName() As String
        Get
            Return _userName
        End Get
        Set(ByVal value As String)
            _userName = value
        End Set
    End Property

    Public Property ShipDate() As Date
        Get
            Return _shipDate
        End Get
        Set(ByVal value As Date)
            _shipDate = value
        End Set
    End Property

    Public Property ShipperId() As Integer
        Get
            Return _shipperId
        End Get
        Set(ByVal value As Integer)
            _shipperId = value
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
            Return _shipFromZipCode
        End Get
        Set(ByVal value As String)
            _shipFromZipCode = value
        End Set
    End Property

    Public Property ShipToZipCode() As String
        Get
            Return _shipToZipCode
        End Get
        Set(ByVal value As String)
            _shipToZipCode = value
        End Set
    End Property

    Public Property ShipToCountry() As String
        Get
            Return _shipToCountry
        End Get
        Set(ByVal value As String)
            _shipToCountry = value
        End Set
    End Property

    Public Property WeightLbs() As Integer
        Get
            Return _wtLbs
        End Get
        Set(ByVal value As Integer)
            _wtLbs = value
        End Set
    End Property

    Public Property WeightOzs() As Decimal
        Get
            Return _wtOzs
        End Get
        Set(ByVal value As Decimal)
            _wtOzs = value
        End Set
    End Property

    Public Property WeightTotalOzs() As Decimal
        Get
            Return _wtTotalOzs
        End Get
        Set(ByVal value As Decimal)
            _wtTotalOzs = value
        End Set
    End Property

    Public Property ResidentialFlag() As Boolean
        Get
            Return _residentialFlag
        End Get
        Set(ByVal value As Boolean)
            _residentialFlag = value
        End Set
    End Property

    Public Property PackageType() As ShipmentType
        Get
            Return _packageType
        End Get
        Set(ByVal value As ShipmentType)
            _packageType = value
        End Set
    End Property

    ''' <summary>
    ''' Filled only by a domestic run. International runs leave it untouched, so it keeps the last
    ''' domestic calendar.
    ''' </summary>
    Public ReadOnly Property CalendarTable() As DataTable
        Get
            Return _calendarTable
        End Get
    End Property

    Public ReadOnly Property CalendarView() As DataView
        Get
            Return _calendarView
        End Get
    End Property

    ''' <summary>
    ''' Filled only by an international run. It keeps its previous contents across domestic runs.
    ''' </summary>
    Public ReadOnly Property InternationalTable() As DataTable
        Get
            Return _intlTable
        End Get
    End Property

    Public ReadOnly Property InternationalView() As DataView
        Get
            Return _intlView
        End Get
    End Property

#End Region

#Region "Constructor Methods"

    ''' <summary>
    ''' Leaves the data source unset. GetCalendarData needs the CData that only the other
    ''' constructor creates.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Keeps the paths that each new CCarrier receives and opens the CData used for rates and
    ''' non-delivery days.
    ''' </summary>
    Public Sub New(ByVal connectionFilePath As String, ByVal xmlFilePath As String, ByVal uspsXMLFileDir As String)
        _xmlFilePath = xmlFilePath
        _uspsXMLFileDir = uspsXMLFileDir
        _connectionFilePath = connectionFilePath
        _localData = New CData(_connectionFilePath)
    End Sub

#End Region

    ''' <summary>
    ''' Reset the class fields before loading calendar data
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeClassFields()
        ' Clears per-run state so one instance can build several calendars. Without resetting the
        ' USPS flags, classes shown in a previous run would be suppressed in the next one. The
        ' tables are not cleared here because their Create methods replace them.
        log.Debug("Initializing class fields")
        _intl = False
        _usedUSPSFirstClass = False
        _usedUSPSExpress = False
        _usedUSPSExpFlatEnv = False
        _usedUSPSExpLglFlatEnv = False
        _usedUSPSPriority = False
        _usedUSPSFlatBox = False
        _usedUSPSLrgFlatBox = False
        _usedUSPSSmallFlatBox = False
        _usedUSPSFlatEnv = False
        _usedUSPSParcelPost = False
        _usedUSPSMedia = False
        _usedUSPSLibrary = False
        _cheapestRate = 0.0
        _cheapestRateSet = False
        _recordIdentity = 0
    End Sub

#Region "Public Methods"

#Region "Calendar Data Methods"

    ''' <summary>
    ''' Retrieving calendar data
    ''' </summary>
    ''' <param name="intl">Boolean value indicates whether to pull domestic or international rates</param>
    ''' <param name="carrierProfile">Boolean value indicates whether to pull direct client rates</param>
    ''' <returns>Boolean value</returns>
    ''' <remarks></remarks>
    Public Function GetCalendarData(ByVal intl As Boolean, ByVal carrierProfile As Boolean) As Boolean
        ' Returns False only when CData reports no best-way rates. Any exception is logged and
        ' rethrown. Domestic order matters: the non-delivery slots and the rates, including the
        ' cheapest rate, must exist before LoadCalendarTable places rows.
        Try
            InitializeClassFields()
            _intl = intl

            'If shipping on a Sunday, move to the following Monday
            If Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday) = 7 Then
                ' Monday-based Weekday gives 7 for Sunday, so a Sunday date becomes the next day
                ' with weekday 1. The field itself changes, so every later Weekday(_shipDate) call
                ' sees the Monday.
                _shipDate = _shipDate.AddDays(1)
            End If

            ' A new carrier per call, built with the destination zip and the intl switch so its
            ' rate loads match this request. The shipment fields are then copied onto it.
            _carrier = New CCarrier(_connectionFilePath, _xmlFilePath, _uspsXMLFileDir, intl, _shipToZipCode)
            With _carrier
                .UserName = _userName
                .ShipperId = _shipperId
                .ShipFromZipCode = _shipFromZipCode
                .ShipFromState = _shipFromState
                .ShipToZipCode = _shipToZipCode
                .ShipToCountry = _shipToCountry
                .WeightLbs = _wtLbs
                .WeightOzs = _wtOzs
                .ResidentialFlag = _residentialFlag
                .PackageType = _packageType
                .CarrierProfile = carrierProfile
            End With
            ' International runs fill only the international table and view. The calendar tables
            ' and views are not touched.
            If intl Then
                If _localData.GetIntlBestWayRates(_carrier) Then
                    log.Debug("Successfully retrieved Intl Best Way rates")
                    ' USPS international rates go into the carrier after CData fills the other
                    ' carriers, and LoadInterationalRates then copies all of them into rows.
                    _carrier.LoadUSPSIntlRatesForCalendar()
                    LoadInterationalRates()
                    Return True
                Else
                    log.Warn("Unable to get Intl Best Way rates")
                    Return False
                End If
            Else
                If _localData.GetBestWayRates(_carrier) Then
                    log.Debug("Successfully retrieved Best Way rates")
                    ' USPS domestic rates must be in the carrier before LoadCalendarRates reads
                    ' them. The non-delivery slots must exist before the table walk queries them,
                    ' and the rates table must exist before calendar rows are built.
                    _carrier.LoadUSPSDomRatesForCalendar()
                    LoadNonDeliveryDays()
                    LoadCalendarRates()
                    LoadCalendarTable()
                    Return True
                Else
                    log.Warn("Unable to get Best Way rates")
                    Return False
                End If
            End If

        Catch ex As Exception
            log.Error("CCalendar.GetCalendarData")
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Load all rates into datatable
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCalendarRates()
        ' The first argument is the day group: 1, 2 and 3 for the express tiers, and the carrier's
        ' transit-day count for ground, USPS and Smartpost classes. A ground transit of 4
        ' therefore lands in the group placed by LoadFourDayServices, and groups above 14 are
        ' never placed. The second argument is the class ID used for names, surcharges and
        ' deduplication.
        Try
            log.Debug("Loading all rates into datatable")
            CreateCalendarRateTableStructure()
            With _carrier
                'Next Day - Service Type = 1
                AddCalendarRateRecord(1, 1, .UPSNextDay)
                AddCalendarRateRecord(1, 20, .UPSNextDayAM)
                AddCalendarRateRecord(1, 16, .UPSNextDaySaver)
                AddCalendarRateRecord(1, 3003, .FedexFirst)
                AddCalendarRateRecord(1, 3001, .FedexPriority)
                AddCalendarRateRecord(1, 3002, .FedexStandard)
                AddCalendarRateRecord(1, 2160, .UspsExpress)
                AddCalendarRateRecord(1, 2163, .UspsExpressFlatRateEnvelope)
                AddCalendarRateRecord(1, 2200, .UspsExpressLegalFlatRateEnvelope)
                AddCalendarRateRecord(1, 9002, .DHLNextDayAM)
                AddCalendarRateRecord(1, 9003, .DHLNextDayPM)
                AddCalendarRateRecord(1, 9005, .DHLNextDayNoon)

                'Two Day - Service Type = 2
                AddCalendarRateRecord(2, 14, .UPS2DayAM)
                AddCalendarRateRecord(2, 3, .UPS2Day)
                AddCalendarRateRecord(2, 3000, .Fedex2Day)
                AddCalendarRateRecord(2, 9004, .DHL2Day)
                AddCalendarRateRecord(2, 3005, .Fedex2DayAM)

                'Three Day - Service Type = 3
                AddCalendarRateRecord(3, 11, .UPS3Day)
                AddCalendarRateRecord(3, 3004, .Fedex3Day)

                'Ground and other services - Service Type = transit days
                AddCalendarRateRecord(.UpsGroundTransit, 0, .UPSGround)
                AddCalendarRateRecord(.FedexGroundTransit, 1000, .FedexGround)
                AddCalendarRateRecord(.FedexGroundTransit, 1001, .FedexHome)
                AddCalendarRateRecord(.DHLGroundTransit, 9008, .DHLGround)
                AddCalendarRateRecord(.UspsPriorityTransit, 2051, .UspsPriority)
                AddCalendarRateRecord(.UspsPriorityTransit, 2052, .USPSFlatBox)
                AddCalendarRateRecord(.UspsPriorityTransit, 2053, .USPSLrgFlatBox)
                AddCalendarRateRecord(.UspsPriorityTransit, 2054, .USPSSmallFlatBox)
                AddCalendarRateRecord(.UspsPriorityTransit, 2050, .USPSFlatEnvelope)
                AddCalendarRateRecord(.UspsParcelPostTransit, 2440, .UspsParcelPost)
                AddCalendarRateRecord(.UspsFirstClassTransit, 2000, .UspsFirstClassLtr)
                AddCalendarRateRecord(.UspsFirstClassTransit, 2003, .UspsFirstClassFlat)
                AddCalendarRateRecord(.UspsFirstClassTransit, 2004, .UspsFirstClass)
                AddCalendarRateRecord(.UspsFirstClassTransit, 2008, .UspsFirstClassMixed)
                AddCalendarRateRecord(.UspsMediaTransit, 2510, .UspsMedia)
                AddCalendarRateRecord(.UspsMediaTransit, 2520, .UspsLibrary)

                ' Smartpost classes reuse the USPS transit counts for their grouping.
                AddCalendarRateRecord(.UspsParcelPostTransit, 2473, .USPSBPMSinglePcParcel)
                AddCalendarRateRecord(.UspsFirstClassTransit, 3030, .SmartpostStd)
                AddCalendarRateRecord(.UspsParcelPostTransit, 3031, .SmartpostParcelpost)
                AddCalendarRateRecord(.UspsParcelPostTransit, 3032, .SmartpostBRM)
                AddCalendarRateRecord(.UspsMediaTransit, 3033, .SmartpostMedia)
            End With

            ' The view is created over the finished table. HoldCheapestRate sorts it by TotalRate,
            ' then the final sort orders rows by group, cheapest first, which is the order they
            ' are later copied into each calendar day.
            _ratesView = New DataView(_ratesTable)
            'need to save the cheapest rate before sorting to display the transit days
            HoldCheapestRate()
            _ratesView.Sort = "ServiceType, TotalRate, ShortClassName"
            log.Debug("Calendar Rates loaded into datatable")
        Catch ex As Exception
            log.Error("CCalendar.LoadCalendarRates", ex)
            Throw
        End Try
    End Sub

    Private Sub LoadInterationalRates()
        Dim MOSUSPSIntlRates As MOSUSPSRates.CInternational = Nothing
        Dim strIntlCountryCode As String = String.Empty
        Try
            ' The USPS country code must convert to Int32. A non-numeric code throws, and the
            ' exception is logged and rethrown.
            strIntlCountryCode = _carrier.GetIntlCountryCode(CCarrier.Carrier.USPS, _shipToCountry)

            ' Reads the per-country USPS file from the XML directory so MaximumWtLimit can answer
            ' for each class.
            MOSUSPSIntlRates = New MOSUSPSRates.CInternational(_uspsXMLFileDir)
            MOSUSPSIntlRates.ReadIntlCntyFile(Convert.ToInt32(strIntlCountryCode))

            CreateIntlTableStructure()
            With _carrier
                ' USPS limits come from the country file and are formatted from ounces by
                ' GetMaxWeightDisplay. The other carriers' limits come straight from the carrier.
                ' A class without a positive rate is skipped inside AddIntlRecord.
                AddIntlRecord(2535, .USPSFirstClassFlatIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2535)))
                AddIntlRecord(2536, .USPSFirstClassParcelIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2536)))
                AddIntlRecord(2580, .USPSExpressIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2580)))
                AddIntlRecord(2581, .USPSExpressFlatRateEnvIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2581)))
                AddIntlRecord(2584, .USPSPriorityIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2584)))
                AddIntlRecord(2585, .USPSPriorityFlatRateEnvIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2585)))
                AddIntlRecord(2587, .USPSPriorityFlatRateBoxIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2587)))
                AddIntlRecord(2588, .USPSPriorityLrgFlatRateBoxIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2588)))
                AddIntlRecord(2593, .USPSPrioritySmlFlatRateBoxIntl, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2593)))
                AddIntlRecord(2600, .USPSGlobalExpressGuaranteed, GetMaxWeightDisplay(MOSUSPSIntlRates.MaximumWtLimit(2600)))
                AddIntlRecord(4, .UPSStandardToCanada, _carrier.GetClassWeightLimit(4))
                AddIntlRecord(5, .UPSWorldwideExpressCanada, _carrier.GetClassWeightLimit(5))
                AddIntlRecord(7, .UPSWorldwideExpress, _carrier.GetClassWeightLimit(7))
                AddIntlRecord(18, .UPSWorldwideExpedited, _carrier.GetClassWeightLimit(18))
                AddIntlRecord(19, CDec(.UPSWorldwideExpeditedCanada), _carrier.GetClassWeightLimit(19))
                AddIntlRecord(21, .UPSWorldwideExpressSaver, _carrier.GetClassWeightLimit(21))
                AddIntlRecord(22, .UPSWorldwideExpressPlus, _carrier.GetClassWeightLimit(22))
                AddIntlRecord(23, .UPSWorldwideExpressSaverCanada, _carrier.GetClassWeightLimit(23))
                AddIntlRecord(1002, .FedExIntlGround, _carrier.GetClassWeightLimit(1002))
                AddIntlRecord(3010, .FedExIntlFirst, _carrier.GetClassWeightLimit(3010))
                AddIntlRecord(3011, .FedExIntlPriority, _carrier.GetClassWeightLimit(3011))
                AddIntlRecord(3012, .FedExIntlEconomy, _carrier.GetClassWeightLimit(3012))
                AddIntlRecord(8000, .DHLIntlDocument, _carrier.GetClassWeightLimit(8000))
                AddIntlRecord(8001, .DHLWorldwidePriortyExpress, _carrier.GetClassWeightLimit(8001))
            End With

            _intlView = New DataView(_intlTable)
            ' Cheapest first, with ties ordered by screen name.
            _intlView.Sort = "TotalRate,ClassScreenName"

        Catch ex As Exception
            log.Error("CCalendar.LoadInterationalRates", ex)
            Throw
        Finally
            MOSUSPSIntlRates = Nothing
        End Try
    End Sub

    Private Sub AddIntlRecord(ByVal classID As Integer,
                              ByVal rate As Decimal,
                              ByVal maxWt As String)
        ' A row is added only for a positive rate. GetBaseRate adds the north-Canada surcharge
        ' when the carrier's check accepts the class and zip. GetTotalRate then adds the fuel
        ' percentage and returns the fuel amount through its ByRef argument, which is why
        ' TotalRate is assigned before FuelSurcharge is read. Example: base 20 with a 10 percent
        ' fuel rate gives FuelSurcharge 2 and TotalRate 22.
        Try
            If rate > 0 Then
                Dim rateRow As DataRow = _intlTable.NewRow
                Dim baseRate As Decimal = rate
                Dim fuelSurcharge, totalRate As Decimal
                fuelSurcharge = 0.0
                totalRate = 0.0

                rateRow("ClassID") = classID
                rateRow("Carrier") = _carrier.GetCarrierName(classID)
                rateRow("ClassScreenName") = _carrier.GetLongClassName(classID)
                baseRate = GetBaseRate(rate, classID)
                rateRow("BaseRate") = baseRate
                rateRow("TotalRate") = GetTotalRate(baseRate, classID, fuelSurcharge)
                rateRow("FuelSurcharge") = fuelSurcharge
                ' International delivery times always use the non-Saturday variant.
                rateRow("DeliveryBy") = _carrier.GetClassDeliveryTime(classID, False)
                rateRow("WeightLimit") = maxWt
                rateRow("ImageURL") = _carrier.GetCarrierLogoURL(classID)
                _intlTable.Rows.Add(rateRow)
                log.Debug("ClassID: " & classID.ToString & "; ClassName: " & rateRow("ClassScreenName") & "; " & "Base Rate: " & baseRate.ToString)
                rateRow = Nothing
            End If

        Catch ex As Exception
            log.Error("CCalendar.AddIntlRecord", ex)
            Throw
        End Try
    End Sub

    Private Function GetMaxWeightDisplay(ByVal wt As Integer) As String
        GetMaxWeightDisplay = String.Empty
        Try
            ' The value is treated as ounces: -1 means no limit, anything under 16 is shown in
            ' ounces, exactly 16 is one pound, and larger values are divided by 16 as a floating
            ' value. So 40 gives "2.5 lbs." and 64 gives "4 lbs.". Any exception yields "Not
            ' Avail".
            Select Case wt
                Case -1
                    GetMaxWeightDisplay = "No Limit"
                Case Is < 16
                    GetMaxWeightDisplay = wt & " ozs."
                Case Is = 16
                    GetMaxWeightDisplay = "1 lb."
                Case Is > 16
                    GetMaxWeightDisplay = Convert.ToString(wt / 16) & " lbs."
                Case Else
                    GetMaxWeightDisplay = "Not Avail"
            End Select

        Catch ex As Exception
            log.Error("CCalendar.GetMaxWeightDisplay", ex)
            GetMaxWeightDisplay = "Not Avail"
        End Try
    End Function

    Private Sub AddCalendarRateRecord(ByVal serviceType As Integer,
                                      ByVal classID As Integer,
                                      ByVal rate As Decimal)
        Try
            ' Only positive rates become rows, so a service the carrier could not price never
            ' reaches any calendar day. BaseRate stores the surcharged base, TotalRate adds the
            ' fuel percentage, and FuelSurcharge receives that amount through GetTotalRate's ByRef
            ' argument.
            If rate > 0 Then
                Dim rateRow As DataRow = _ratesTable.NewRow
                Dim baseRate As Decimal = rate
                Dim fuelSurcharge, totalRate As Decimal
                fuelSurcharge = 0.0
                totalRate = 0.0

                rateRow("ServiceType") = serviceType
                rateRow("ClassID") = classID
                rateRow("ShortClassName") = _carrier.GetShortClassName(classID)
                baseRate = GetBaseRate(rate, classID)
                rateRow("BaseRate") = baseRate
                rateRow("TotalRate") = GetTotalRate(baseRate, classID, fuelSurcharge)
                rateRow("FuelSurcharge") = fuelSurcharge
                _ratesTable.Rows.Add(rateRow)
                log.Debug("ClassID: " & classID.ToString & "; ClassName: " & rateRow("ShortClassName") & "; " & "Base Rate: " & baseRate.ToString)
                rateRow = Nothing
            End If

        Catch ex As Exception
            log.Error("CCalendar.AddCalendarRateRecord", ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loading all calendar data into datatable
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCalendarTable()
        Dim dayCounter As Integer = 0
        Dim weekCounter As Integer = 0
        Dim cat As String = ""
        Dim sequence As Integer = 0
        Dim calDate As Date
        Dim wkDay As Integer
        Try
            log.Debug("Loading Calendar Data into datatable")
            CreateCalendarDataTableStructure()
            ' Slots are numbered 1..21 across three Monday-first weeks. dayCounter, weekCounter
            ' and calDate are shared ByRef by every loader, so each loader resumes at the slot
            ' after the last one used.
            dayCounter = 0
            weekCounter = 1
            calDate = _shipDate
            wkDay = Weekday(calDate, FirstDayOfWeek.Monday)

            'Get the calendar structure back to the day before the beginning of the week
            Do Until wkDay < 1
                ' Steps back as many days as the ship weekday. A Wednesday (3) lands on the Sunday
                ' before, so the first increment makes Monday slot 1 with its own date.
                calDate = calDate.AddDays(-1)
                wkDay = wkDay - 1
            Loop

            'Load up to the ship date
            LoadUpToShipDate(dayCounter, weekCounter, calDate)

            'Load the rest of the calendar data
            LoadOneDayServices(dayCounter, weekCounter, calDate)
            ' Each stage puts one service group on its next open slot. A stage that finds the
            ' counter already at 21 adds nothing, so groups that do not fit in three weeks are
            ' left out.
            LoadTwoDayServices(dayCounter, weekCounter, calDate)
            LoadThreeDayServices(dayCounter, weekCounter, calDate)
            LoadFourDayServices(dayCounter, weekCounter, calDate)
            LoadFiveDayServices(dayCounter, weekCounter, calDate)
            LoadServicesGreaterThanFiveDays(dayCounter, weekCounter, calDate)
            _calendarView = New DataView(_calendarTable)
            ' Within a day, cheapest first, then by short name.
            _calendarView.Sort = "Day, TotalRate, ShortClassName"

            log.Debug("Calendar Data loaded into datatable")
        Catch ex As Exception
            log.Error("CCalendar.LoadCalendarTable", ex)
            Throw
        End Try
    End Sub

    Private Sub LoadUpToShipDate(ByRef dayCnt As Integer,
                                 ByRef wkCnt As Integer,
                                 ByRef calDate As Date)

        ' Adds placeholder rows from Monday through the ship day, and AddCalendarRecord flags the
        ' ship slot's row as ShipDay. Example: a Thursday ship date adds slots 1..4 and leaves the
        ' counter at 4.
        Do Until dayCnt >= 21
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)
            AddCalendarRecord(False, dayCnt, wkCnt, calDate)

            If dayCnt = Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday) Then
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Loading only one day services
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadOneDayServices(ByRef dayCnt As Integer,
                                   ByRef wkCnt As Integer,
                                   ByRef calDate As Date)
        ' The slot right after the ship day is handled first. If NonDeliveryDay marks it closed,
        ' the counter moves onto it and it gets the USPS Express classes, or a placeholder. Those
        ' classes are then flagged and do not reappear on the next open day. Example: for a
        ' Saturday ship date, slot 7 is always closed and receives them.
        Dim userDefNonDeliveryDay As Boolean = False

        If NonDeliveryDay(dayCnt + 1, userDefNonDeliveryDay) Then 'saturday
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)
            LoadUSPSExpress(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
        End If

        'ONE'S
        _ratesView.RowFilter = "ServiceType = 1"

        ' Closed slots get a placeholder that carries the user-defined flag, and the first open
        ' slot normally receives the one-day group before the loop exits. The Saturday slots 6, 13
        ' and 20 depend on the ship weekday. A Friday ship date fills them with Saturday-delivery
        ' rates and keeps going. A Saturday ship date sends the next open slot to the pickup
        ' loader. Any other ship day leaves them as placeholders.
        Do Until dayCnt >= 21
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)

            If NonDeliveryDay(dayCnt, userDefNonDeliveryDay) Then
                AddCalendarRecord(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
            Else
                Select Case Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
                    Case 5
                        'add calendar row for this delivery day
                        Select Case dayCnt
                            Case 6, 13, 20
                                'LOAD EXPRESS DELIVERY COLUMN WITH MAIL
                                LoadSaturdayDeliveryFromFriday(dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                    Case 6
                        ' A Saturday ship date puts the group, priced with Saturday pickup fees,
                        ' on the first open slot and ends the stage.
                        LoadSaturdayPickupOneDayServices(dayCnt, wkCnt, calDate)
                        Exit Do
                    Case Else
                        Select Case dayCnt
                            Case 6, 13, 20
                                'Don't load delivery services on NonDeliveryDay
                                AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                End Select
            End If
        Loop

        ' Cleared so the next stage's filter starts from the full table.
        _ratesView.RowFilter = String.Empty
    End Sub

    ''' <summary>
    ''' Loading two day services
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadTwoDayServices(ByRef dayCnt As Integer,
                                   ByRef wkCnt As Integer,
                                   ByRef calDate As Date)
        ' Same walk as the one-day stage, but Saturday delivery applies to a Thursday ship date
        ' (4). On that date slot 6 gets the FedEx two-day classes with the Saturday fee, plus the
        ' listed USPS and Smartpost classes in this group at their stored rates.
        Dim userDefNonDeliveryDay As Boolean = False
        Dim drv As DataRowView = Nothing

        'TWO'S
        _ratesView.RowFilter = "ServiceType = 2"

        Do Until dayCnt >= 21
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)

            If NonDeliveryDay(dayCnt, userDefNonDeliveryDay) Then
                AddCalendarRecord(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
            Else
                Select Case Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
                    Case 4
                        'add calendar row for this delivery day
                        Select Case dayCnt
                            Case 6, 13, 20
                                'LOAD EXPRESS DELIVERY COLUMN WITH MAIL
                                LoadSaturdayDeliveryFromThursday(dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                    Case 6
                        ' A Saturday ship date puts the two-day group, with pickup fees for the
                        ' listed express classes, on the next open slot.
                        LoadSaturdayPickupTwoDayServices(dayCnt, wkCnt, calDate)
                        Exit Do
                    Case Else
                        Select Case dayCnt
                            Case 6, 13, 20
                                'Don't load delivery services on NonDeliveryDay
                                AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                End Select
            End If
        Loop

        _ratesView.RowFilter = String.Empty
        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading three day services
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadThreeDayServices(ByRef dayCnt As Integer,
                                     ByRef wkCnt As Integer,
                                     ByRef calDate As Date)
        ' Here Saturday delivery applies to a Wednesday ship date (3) and carries only the listed
        ' USPS classes at their normal rates. The other carriers' three-day rows wait for the next
        ' open slot, where the USPS classes already shown are skipped.
        Dim userDefNonDeliveryDay As Boolean = False
        Dim drv As DataRowView = Nothing

        'THREE'S
        _ratesView.RowFilter = "ServiceType = 3"
        Do Until dayCnt >= 21
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)

            If NonDeliveryDay(dayCnt, userDefNonDeliveryDay) Then
                AddCalendarRecord(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
            Else
                Select Case Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
                    Case 3
                        'add calendar row for this delivery day
                        Select Case dayCnt
                            Case 6, 13, 20
                                'LOAD EXPRESS DELIVERY COLUMN WITH MAIL
                                LoadSaturdayDeliveryUSPSFromMonThruWed(dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                    Case 6
                        ' For a Saturday ship date only class 3004 is placed, priced with its
                        ' Saturday pickup fee.
                        LoadSaturdayPickupThreeDayServices(dayCnt, wkCnt, calDate)
                        Exit Do
                    Case Else
                        Select Case dayCnt
                            Case 6, 13, 20
                                'Don't load delivery services on NonDeliveryDay
                                AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                End Select
            End If
        Loop

        _ratesView.RowFilter = String.Empty
        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading four day services
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadFourDayServices(ByRef dayCnt As Integer,
                                    ByRef wkCnt As Integer,
                                    ByRef calDate As Date)
        ' Saturday delivery applies to a Tuesday ship date (2). For a Saturday ship date every
        ' open slot gets a placeholder without leaving the loop, so the counter reaches 21 and no
        ' four-day or longer group is placed.
        Dim userDefNonDeliveryDay As Boolean = False
        Dim drv As DataRowView = Nothing

        'FOUR'S
        _ratesView.RowFilter = "ServiceType = 4"
        Do Until dayCnt >= 21
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)

            If NonDeliveryDay(dayCnt, userDefNonDeliveryDay) Then
                AddCalendarRecord(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
            Else
                Select Case Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
                    Case 2
                        'add calendar row for this delivery day
                        Select Case dayCnt
                            Case 6, 13, 20
                                'LOAD EXPRESS DELIVERY COLUMN WITH MAIL
                                LoadSaturdayDeliveryUSPSFromMonThruWed(dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                    Case 6
                        AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                    Case Else
                        Select Case dayCnt
                            Case 6, 13, 20
                                'Don't load delivery services on NonDeliveryDay
                                AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                End Select
            End If
        Loop

        _ratesView.RowFilter = String.Empty
        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading five day services
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadFiveDayServices(ByRef dayCnt As Integer,
                                    ByRef wkCnt As Integer,
                                    ByRef calDate As Date)
        ' Saturday delivery applies to a Monday ship date (1). The Saturday ship case again fills
        ' placeholders through slot 21.
        Dim userDefNonDeliveryDay As Boolean = False
        Dim drv As DataRowView = Nothing

        'FIVE'S
        _ratesView.RowFilter = "ServiceType = 5"
        Do Until dayCnt >= 21
            IncrementDayWeekCount(wkCnt, dayCnt, calDate)

            If NonDeliveryDay(dayCnt, userDefNonDeliveryDay) Then
                AddCalendarRecord(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
            Else
                Select Case Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
                    Case 1
                        'add calendar row for this delivery day
                        Select Case dayCnt
                            Case 6, 13, 20
                                'LOAD EXPRESS DELIVERY COLUMN WITH MAIL
                                LoadSaturdayDeliveryUSPSFromMonThruWed(dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                    Case 6
                        AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                    Case Else
                        Select Case dayCnt
                            Case 6, 13, 20
                                'Don't load delivery services on NonDeliveryDay
                                AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                            Case Else
                                'load calendar table with delivery services
                                LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                Exit Do
                        End Select
                End Select
            End If
        Loop

        _ratesView.RowFilter = String.Empty
        drv = Nothing
    End Sub

    ''' <summary>
    ''' Load services greater than five days
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadServicesGreaterThanFiveDays(ByRef dayCnt As Integer,
                                                ByRef wkCnt As Integer,
                                                ByRef calDate As Date)
        Dim serviceCnt As Integer = 0
        Dim userDefNonDeliveryDay As Boolean = False
        Dim drv As DataRowView = Nothing

        'GREATER THAN FIVE'S
        serviceCnt = 6

        ' Groups 6 through 14 each take the next open slot in turn, even when a group has no rows,
        ' so group 7 lands one open slot after group 6. Saturday ship dates get only placeholders,
        ' and none of these lengths has a Saturday-delivery case.
        Do Until serviceCnt > 14
            _ratesView.RowFilter = "ServiceType = " & serviceCnt
            Do Until dayCnt >= 21
                IncrementDayWeekCount(wkCnt, dayCnt, calDate)

                If NonDeliveryDay(dayCnt, userDefNonDeliveryDay) Then
                    AddCalendarRecord(userDefNonDeliveryDay, dayCnt, wkCnt, calDate)
                Else
                    Select Case Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
                        Case 6
                            AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                        Case Else
                            Select Case dayCnt
                                Case 6, 13, 20
                                    'Don't load delivery services on NonDeliveryDay
                                    AddCalendarRecord(False, dayCnt, wkCnt, calDate)
                                Case Else
                                    'load calendar table with delivery services
                                    LoadDeliveryServices(dayCnt, wkCnt, calDate)
                                    Exit Do
                            End Select
                    End Select
                End If
            Loop

            _ratesView.RowFilter = String.Empty
            serviceCnt += 1
        Loop

        'add some empty days if needed
        If dayCnt < 21 Then
            Do Until dayCnt >= 21
                IncrementDayWeekCount(wkCnt, dayCnt, calDate)
                AddCalendarRecord(False, dayCnt, wkCnt, calDate)
            Loop
        End If

        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading USPS Express delivery day classes
    ''' </summary>
    ''' <param name="userDefinedNonDeliveryDay"></param>
    ''' <param name="dayCount"></param>
    ''' <param name="weekCount"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadUSPSExpress(ByVal userDefinedNonDeliveryDay As Boolean,
                                ByVal dayCount As Integer,
                                ByVal weekCount As Integer,
                                ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayDeliveryCharge As Decimal = 0.0

        ' Filters by class instead of by group, so the three USPS Express classes can sit on a
        ' closed slot. The flags set while adding them keep them off later days. If none is
        ' priced, the slot gets a placeholder that carries the user-defined flag.
        _ratesView.RowFilter = "ClassID = 2160 OR ClassID = 2163 OR ClassID = 2200"

        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                AddCalendarRecord(userDefinedNonDeliveryDay, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
            Next
        Else
            AddCalendarRecord(userDefinedNonDeliveryDay, dayCount, weekCount, calDate)
        End If

        _ratesView.RowFilter = String.Empty
        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading Saturday delivery from Friday ship date
    ''' </summary>
    ''' <param name="dayCount"></param>
    ''' <param name="weekCount"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadSaturdayDeliveryFromFriday(ByVal dayCount As Integer,
                                               ByVal weekCount As Integer,
                                               ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayDeliveryCharge, totalRate As Decimal

        ' Rows of the current one-day view are split by class. The listed UPS, FedEx and DHL
        ' classes are re-priced with the carrier's Saturday delivery fee, the listed USPS classes
        ' keep their stored rates, and any other class is left off the Saturday slot. A view with
        ' no rows still produces a placeholder.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                Select Case drv.Row("ClassID")
                    Case 1, 20, 3001, 9002, 9005
                        saturdayDeliveryCharge = 0.0
                        totalRate = 0.0
                        ' The Saturday fee is added to the base before the fuel percentage.
                        ' saturdayDeliveryCharge receives the resulting fuel surcharge, which is
                        ' what the row stores, while BaseRate stays the weekday base. Example:
                        ' base 30, fee 15 and fuel 10 percent give a fuel surcharge of 4.50 and a
                        ' total of 49.50.
                        totalRate = GetTotalRate(drv.Row("BaseRate"),
                                                 0,
                                                 GetSaturdayDeliveryCharge(drv.Row("ClassID")),
                                                 drv.Row("ClassID"),
                                                 saturdayDeliveryCharge)
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), saturdayDeliveryCharge, totalRate)
                    Case 2004, 2050, 2051, 2052, 2053, 2054, 2440, 2510, 2520, 2160, 2163, 2200
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
                End Select

            Next
        Else
            AddCalendarRecord(False, dayCount, weekCount, calDate)
        End If

        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading Saturday delivery from Thursday ship date
    ''' </summary>
    ''' <param name="dayCount"></param>
    ''' <param name="weekCount"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadSaturdayDeliveryFromThursday(ByVal dayCount As Integer,
                                                 ByVal weekCount As Integer,
                                                 ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayDeliveryCharge, totalRate As Decimal

        ' Only FedEx classes 3000 and 3005 are re-priced for Saturday delivery here, in the same
        ' way as the Friday case. The listed USPS and Smartpost classes keep their stored rates,
        ' and every other class waits for the next open slot.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                ''Only show Saturday Fedex Delivery if shipping on Thursday
                Select Case drv.Row("ClassID")
                    Case 3000, 3005
                        saturdayDeliveryCharge = 0.0
                        totalRate = 0.0
                        totalRate = GetTotalRate(drv.Row("BaseRate"),
                                                 0,
                                                 GetSaturdayDeliveryCharge(drv.Row("ClassID")),
                                                 drv.Row("ClassID"),
                                                 saturdayDeliveryCharge)
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), saturdayDeliveryCharge, totalRate)
                    Case 2004, 2050, 2051, 2052, 2053, 2054, 2440, 2510, 2520, 3030 To 3033
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
                End Select
            Next
        Else
            AddCalendarRecord(False, dayCount, weekCount, calDate)
        End If

        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading Saturday delivery from Monday-Wednesday ship date
    ''' </summary>
    ''' <param name="dayCount"></param>
    ''' <param name="weekCount"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadSaturdayDeliveryUSPSFromMonThruWed(ByVal dayCount As Integer,
                                                       ByVal weekCount As Integer,
                                                       ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayDeliveryCharge As Decimal = 0.0

        ' For these ship days only USPS classes are shown on Saturday, at their stored rates. The
        ' IsServiceAlreadyAdded flags keep them from reappearing when LoadDeliveryServices fills
        ' the next open slot.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                Select Case drv.Row("ClassID")
                    Case 2004, 2050, 2051, 2052, 2053, 2054, 2440, 2510, 2520, 2160
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
                End Select
            Next
        Else
            AddCalendarRecord(False, dayCount, weekCount, calDate)
        End If

        drv = Nothing
    End Sub

    Private Sub LoadSaturdayPickupOneDayServices(ByVal dayCount As Integer,
                                                 ByVal weekCount As Integer,
                                                 ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayPickupCharge, totalRate As Decimal

        ' Saturday pickup re-prices the listed express classes, with GetSaturdayPickupCharge as
        ' the added fee and 0 as the delivery fee. saturdayPickupCharge again ends up holding the
        ' fuel surcharge on that total. The listed USPS classes keep their stored rates, and other
        ' classes are not shown.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                Select Case drv.Row("ClassID")
                    Case 1, 16, 20, 3001, 3002, 3003, 9002, 9003, 9005
                        saturdayPickupCharge = 0.0
                        totalRate = 0.0
                        totalRate = GetTotalRate(drv.Row("BaseRate"),
                                                 GetSaturdayPickupCharge(drv.Row("ClassID")),
                                                 0,
                                                 drv.Row("ClassID"),
                                                 saturdayPickupCharge)
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), saturdayPickupCharge, totalRate)
                    Case 2004, 2050, 2051, 2052, 2053, 2054, 2440, 2510, 2520, 2160
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
                End Select
            Next
        Else
            AddCalendarRecord(False, dayCount, weekCount, calDate)
        End If

        drv = Nothing
    End Sub

    Private Sub LoadSaturdayPickupTwoDayServices(ByVal dayCount As Integer,
                                                 ByVal weekCount As Integer,
                                                 ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayPickupCharge, totalRate As Decimal

        ' Priced the same way as the one-day pickup loader, for the listed UPS, FedEx and DHL
        ' two-day classes. Smartpost 3030 to 3033 and the listed USPS classes are carried at their
        ' stored rates.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                Select Case drv.Row("ClassID")
                    Case 3, 14, 3000, 3005, 9004
                        saturdayPickupCharge = 0.0
                        totalRate = 0.0
                        totalRate = GetTotalRate(drv.Row("BaseRate"),
                                                 GetSaturdayPickupCharge(drv.Row("ClassID")),
                                                 0,
                                                 drv.Row("ClassID"),
                                                 saturdayPickupCharge)
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), saturdayPickupCharge, totalRate)
                    Case 2004, 2050, 2051, 2052, 2053, 2054, 2440, 2510, 2520, 3030 To 3033
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
                End Select
            Next
        Else
            AddCalendarRecord(False, dayCount, weekCount, calDate)
        End If

        drv = Nothing
    End Sub

    Private Sub LoadSaturdayPickupThreeDayServices(ByVal dayCount As Integer,
                                                   ByVal weekCount As Integer,
                                                   ByVal calDate As Date)
        Dim drv As DataRowView = Nothing
        Dim saturdayPickupCharge, totalRate As Decimal
        ' Only FedEx 3004 is placed for this group, with the Saturday pickup fee added to its base
        ' before fuel.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                Select Case drv.Row("ClassID")
                    Case 3004
                        saturdayPickupCharge = 0.0
                        totalRate = 0.0
                        totalRate = GetTotalRate(drv.Row("BaseRate"),
                                                 GetSaturdayPickupCharge(drv.Row("ClassID")),
                                                 0,
                                                 drv.Row("ClassID"),
                                                 saturdayPickupCharge)
                        AddCalendarRecord(False, dayCount, weekCount, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), saturdayPickupCharge, totalRate)
                End Select
            Next
        Else
            AddCalendarRecord(False, dayCount, weekCount, calDate)
        End If

        drv = Nothing
    End Sub

    ''' <summary>
    ''' Loading delivery services of the current rates filter
    ''' </summary>
    ''' <param name="dayCnt"></param>
    ''' <param name="wkCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub LoadDeliveryServices(ByRef dayCnt As Integer,
                                     ByRef wkCnt As Integer,
                                     ByRef calDate As Date)
        Dim drv As DataRowView = Nothing

        ' Copies every row of the current filter into the slot in the view's sort order, cheapest
        ' first. An empty group still uses up the slot with a placeholder, which is why each stage
        ' moves the calendar one open slot forward even when it has no services.
        If _ratesView.Count > 0 Then
            For Each drv In _ratesView
                AddCalendarRecord(False, dayCnt, wkCnt, calDate, drv.Row("ClassID"), drv.Row("BaseRate"), drv.Row("FuelSurcharge"), drv.Row("TotalRate"))
            Next
        Else
            AddCalendarRecord(False, dayCnt, wkCnt, calDate)
        End If

        drv = Nothing
    End Sub

    ''' <summary>
    ''' Add record to calendar datatable
    ''' </summary>
    ''' <param name="userDefinedNonDeliveryDay"></param>
    ''' <param name="dayCnt"></param>
    ''' <param name="weekCnt"></param>
    ''' <param name="calDate"></param>
    ''' <remarks></remarks>
    Private Sub AddCalendarRecord(ByVal userDefinedNonDeliveryDay As Boolean,
                                  ByVal dayCnt As Integer,
                                  ByVal weekCnt As Integer,
                                  ByVal calDate As Date,
                                  Optional ByVal classID As Integer = -1,
                                  Optional ByVal baseRate As Decimal = 0.0,
                                  Optional ByVal fuelSurcharge As Decimal = 0.0,
                                  Optional ByVal totalRate As Decimal = 0.0)
        Dim calendarRow As DataRow = Nothing

        ' The check also claims the class: the first call for a tracked USPS ID sets its flag, so
        ' the same ID is dropped on any later day. Placeholders use ClassID -1, which is never
        ' tracked.
        If IsServiceAlreadyAdded(classID) Then
            ' Don't load the rate
            Exit Sub
        End If

        calendarRow = _calendarTable.NewRow
        ' RecordIDs follow insertion order: slot by slot, and cheapest first within a group.
        _recordIdentity += 1
        calendarRow("RecordID") = _recordIdentity
        calendarRow("Day") = dayCnt
        calendarRow("Week") = weekCnt
        ' Only week-one slots can match, because the ship weekday is 1..7 and later weeks use
        ' slots 8..21.
        If dayCnt = Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday) Then
            calendarRow("ShipDay") = True
        Else
            calendarRow("ShipDay") = False
        End If
        calendarRow("UserDefinedNonDeliveryDay") = userDefinedNonDeliveryDay
        calendarRow("ClassID") = classID
        calendarRow("LongClassName") = _carrier.GetLongClassName(classID)
        calendarRow("ShortClassName") = _carrier.GetShortClassName(classID)
        calendarRow("CarrierName") = _carrier.GetCarrierName(classID)
        ' Saturday slots ask the carrier for its Saturday delivery time.
        If Microsoft.VisualBasic.Weekday(calDate, FirstDayOfWeek.Monday) = 6 Then
            calendarRow("DeliveryBy") = _carrier.GetClassDeliveryTime(classID, True)
        Else
            calendarRow("DeliveryBy") = _carrier.GetClassDeliveryTime(classID, False)
        End If
        calendarRow("WeightLimit") = _carrier.GetClassWeightLimit(classID)
        ' Amounts are rounded to two places through FormatNumber's string and converted back into
        ' the decimal columns.
        calendarRow("BaseRate") = FormatNumber(baseRate, 2)
        calendarRow("FuelSurcharge") = FormatNumber(fuelSurcharge, 2)
        calendarRow("TotalRate") = FormatNumber(totalRate, 2)
        ' The comparison uses the unrounded totalRate against the value HoldCheapestRate read, so
        ' only a row placed at its stored total can match, and Saturday re-priced rows differ.
        ' Example: with a cheapest rate of 12.40, the earliest row added at 12.40 is marked, and
        ' later rows at 12.40 are not.
        If _cheapestRate = 0 Then
            calendarRow("CheapestRate") = False
        Else
            If totalRate = _cheapestRate And Not _cheapestRateSet Then
                calendarRow("CheapestRate") = True
                _cheapestRateSet = True
            Else
                calendarRow("CheapestRate") = False
            End If
        End If
        ' CalendarMonth is the full month name and CalendarDate the day of month, both taken from
        ' the slot's own date.
        calendarRow("CalendarMonth") = MonthName(Microsoft.VisualBasic.Month(calDate), False)
        calendarRow("CalendarDate") = Microsoft.VisualBasic.Day(calDate)
        calendarRow("ImageURL") = _carrier.GetCarrierLogoURL(classID)
        _calendarTable.Rows.Add(calendarRow)
        calendarRow = Nothing
    End Sub

    Private Function IsServiceAlreadyAdded(ByVal classID As Integer) As Boolean
        ' Flags are kept for twelve USPS classes. Every other class returns False and can appear
        ' more than once, such as a UPS next-day row on a Saturday slot and again on the next open
        ' slot. True is returned only for a tracked class already placed in this run.
        Select Case classID
            Case Is = 2004
                If _usedUSPSFirstClass Then
                    Return True
                Else
                    _usedUSPSFirstClass = True
                End If
            Case Is = 2160
                If _usedUSPSExpress Then
                    Return True
                Else
                    _usedUSPSExpress = True
                End If
            Case Is = 2163
                If _usedUSPSExpFlatEnv Then
                    Return True
                Else
                    _usedUSPSExpFlatEnv = True
                End If
            Case Is = 2200
                If _usedUSPSExpLglFlatEnv Then
                    Return True
                Else
                    _usedUSPSExpLglFlatEnv = True
                End If
            Case Is = 2050
                If _usedUSPSFlatEnv Then
                    Return True
                Else
                    _usedUSPSFlatEnv = True
                End If
            Case Is = 2051
                If _usedUSPSPriority Then
                    Return True
                Else
                    _usedUSPSPriority = True
                End If
            Case Is = 2052
                If _usedUSPSFlatBox Then
                    Return True
                Else
                    _usedUSPSFlatBox = True
                End If
            Case Is = 2053
                If _usedUSPSLrgFlatBox Then
                    Return True
                Else
                    _usedUSPSLrgFlatBox = True
                End If
            Case Is = 2054
                If _usedUSPSSmallFlatBox Then
                    Return True
                Else
                    _usedUSPSSmallFlatBox = True
                End If
            Case Is = 2440
                If _usedUSPSParcelPost Then
                    Return True
                Else
                    _usedUSPSParcelPost = True
                End If
            Case Is = 2510
                If _usedUSPSMedia Then
                    Return True
                Else
                    _usedUSPSMedia = True
                End If
            Case Is = 2520
                If _usedUSPSLibrary Then
                    Return True
                Else
                    _usedUSPSLibrary = True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Creating data structure for non delivery days data table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateNonDeliveryDaysTableStructure()
        ' CalendarDay is the 1..21 slot and Open says whether deliveries happen. Month and Date
        ' give the slot's date, or 0 for slots up to the ship day. UserDef says whether the
        ' closure came from the database.
        log.Debug("Creating Non Delivery Days datatable structure")
        _nonDeliveryDaysTable = New DataTable("NonDelivery")
        _nonDeliveryDaysTable.Columns.Add("CalendarDay", GetType(System.Int16))
        _nonDeliveryDaysTable.Columns.Add("Open", GetType(System.Boolean))
        _nonDeliveryDaysTable.Columns.Add("Month", GetType(System.Int16))
        _nonDeliveryDaysTable.Columns.Add("Date", GetType(System.Int16))
        _nonDeliveryDaysTable.Columns.Add("UserDef", GetType(System.Boolean))
    End Sub

    Private Function NonDeliveryDay(ByVal calendarDay As Integer,
                                    ByRef userDefined As Boolean) As Boolean
        Dim returnVal As Boolean = False
        Dim drs() As DataRow = Nothing
        Dim dr As DataRow = Nothing
        ' A slot with no row counts as open. If a slot has several rows, the last one decides.
        ' userDefined is written only for a closed result, so callers read it only when True comes
        ' back.
        drs = _nonDeliveryDaysTable.Select("CalendarDay = " & calendarDay)
        For Each dr In drs
            If dr("Open") Then
                'open day
                returnVal = False
            Else
                'closed day
                returnVal = True
                userDefined = dr("UserDef")
            End If
        Next
        drs = Nothing
        dr = Nothing
        Return returnVal
    End Function

    ''' <summary>
    ''' Apply surcharges to the base rates
    ''' </summary>
    ''' <param name="baseRate"></param>
    ''' <param name="classID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetBaseRate(ByVal baseRate As Decimal,
                                 ByVal classID As Integer) As Decimal
        Dim returnVal As Decimal = baseRate
        Try
            ' For international runs only the north-Canada surcharge can be added. For domestic
            ' runs the area surcharge for the zip and residential flag and the additional-handling
            ' surcharge for the weight are added. Example: base 10.00, area 2.50 and handling 0
            ' give 12.50. On error the input rate comes back unchanged.
            If _intl Then
                If _carrier.CheckFedExNorthCanadaSurcharge(classID, _shipToZipCode) Then
                    returnVal = baseRate + _carrier.GetFedExNorthCanadaSurcharge(classID)
                End If
            Else
                returnVal = baseRate +
                    _carrier.CalculateAreaSurcharge(classID, _shipToZipCode, _residentialFlag) +
                    _carrier.GetUPSDomesticAddHandlingSurcharge(classID, _wtLbs, _wtOzs)
            End If
            Return returnVal
        Catch ex As Exception
            log.Error("CCarrier.GetBaseRate", ex)
            Return baseRate
        End Try
    End Function

    Private Function GetTotalRate(ByVal baseRate As Decimal,
                                  ByVal classID As Integer,
                                  ByRef fuelSurcharge As Decimal) As Decimal
        Dim returnVal As Decimal = baseRate
        Try
            ' The class's fuel surcharge is a percentage, so 8 on a base of 25.00 gives 2.00 and a
            ' total of 27.00. On error the base is returned and fuelSurcharge keeps its previous
            ' value.
            fuelSurcharge = returnVal * (_carrier.GetClassFuelSurcharge(classID) / 100)
            returnVal += fuelSurcharge
            Return returnVal
        Catch ex As Exception
            log.Error("CCarrier.GetTotalRate", ex)
            Return baseRate
        End Try
    End Function

    Private Function GetTotalRate(ByVal baseRate As Decimal,
                                  ByVal saturdayPickup As Decimal,
                                  ByVal saturdayDelivery As Decimal,
                                  ByVal classID As Integer,
                                  ByRef fuelSurcharge As Decimal) As Decimal
        Dim newBaseRate As Decimal = 0.0
        Try
            ' Saturday fees are added to the base before fuel is applied, so the fuel percentage
            ' is charged on them too.
            newBaseRate = baseRate + saturdayPickup + saturdayDelivery
            Return GetTotalRate(newBaseRate, classID, fuelSurcharge)
        Catch ex As Exception
            log.Error("CCarrier.GetTotalRate", ex)
            Return baseRate
        End Try
    End Function

    Private Function GetSaturdayDeliveryCharge(ByVal classID As Integer) As Decimal
        GetSaturdayDeliveryCharge = 0.0
        ' Picks the carrier's fee by class-ID range: 0..99 for UPS; 1000..1002, 3000..3005 and
        ' 3010..3012 for FedEx; 8000, 8001, 9000..9005 and 9008 for DHL. Any other ID, USPS
        ' included, gets 0.
        Select Case classID
            Case 0 To 99
                'ups classes
                GetSaturdayDeliveryCharge = _carrier.UpsSatDeliveryFee
            Case 1000 To 1002, 3000 To 3005
                'fedex ground/fedex express
                GetSaturdayDeliveryCharge = _carrier.FedexSatDeliveryFee
            Case 3010 To 3012
                'fedex intl
                GetSaturdayDeliveryCharge = _carrier.FedexSatDeliveryFee
            Case 8000, 8001, 9000 To 9005
                'dhl express
                GetSaturdayDeliveryCharge = _carrier.DHLSatDeliveryFee
            Case 9008
                'dhl ground
                GetSaturdayDeliveryCharge = _carrier.DHLSatDeliveryFee
        End Select
    End Function

    Private Function GetSaturdayPickupCharge(ByVal classID As Integer) As Decimal
        GetSaturdayPickupCharge = 0.0
        ' Uses the same class-ID ranges as the Saturday delivery fee, but reads each carrier's
        ' pickup fee.
        Select Case classID
            Case 0 To 99
                'ups classes
                GetSaturdayPickupCharge = _carrier.UpsSatPickupFee
            Case 1000 To 1002, 3000 To 3005
                'fedex ground/fedex express
                GetSaturdayPickupCharge = _carrier.FedexSatPickupFee
            Case 3010 To 3012
                'fedex intl
                GetSaturdayPickupCharge = _carrier.FedexSatPickupFee
            Case 8000, 8001, 9000 To 9005
                'dhl express
                GetSaturdayPickupCharge = _carrier.DHLSatPickupFee
            Case 9008
                'dhl ground
                GetSaturdayPickupCharge = _carrier.DHLSatPickupFee
        End Select
    End Function

    Private Sub IncrementDayWeekCount(ByRef weekCount As Integer,
                                      ByRef dayCount As Integer,
                                      ByRef calDate As Date)
        ' Advances the slot and its date together. Week is 1 for slots 1..7, 2 for 8..14 and 3 for
        ' 15..21, and stays unchanged past 21.
        dayCount += 1
        calDate = calDate.AddDays(1)
        Select Case dayCount
            Case 1 To 7
                weekCount = 1
            Case 8 To 14
                weekCount = 2
            Case 15 To 21
                weekCount = 3
        End Select
    End Sub

    Private Function LoadUserDefinedNonDeliveryDays() As DataSet
        Try
            log.Debug("Attempting to retrieve Best Way Non Delivery days from database")
            ' Looks at the date (20 minus the ship weekday) days ahead, which is slot 20's date.
            ' If it is in the ship month, only later days of that month are fetched; otherwise all
            ' of that next month's rows are added too. Example: a Wednesday on day 25 of a 30-day
            ' month looks 17 days ahead into the next month, so both months are queried. Rows come
            ' back in date order, which the single pointer in LoadNonDeliveryDays needs.
            If Microsoft.VisualBasic.Month(_shipDate.AddDays(20 - Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday))) = Microsoft.VisualBasic.Month(_shipDate) Then
                Return _localData.GetDataSet("SELECT * FROM Best_Way_NonDelivery_Days_T WHERE Month = " & Microsoft.VisualBasic.Month(_shipDate) & " AND Day > " & Microsoft.VisualBasic.Day(_shipDate) & " ORDER BY Month, Day")
            Else
                ' A December window runs into January, so December's rows come first there.
                Return _localData.GetDataSet("SELECT * FROM Best_Way_NonDelivery_Days_T WHERE (Month = " & Microsoft.VisualBasic.Month(_shipDate) & " AND Day > " & Microsoft.VisualBasic.Day(_shipDate) & ") OR Month = " & Microsoft.VisualBasic.Month(_shipDate.AddDays(20 - Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday))) & " ORDER BY Month" & If(Microsoft.VisualBasic.Month(_shipDate) = 12, " DESC", "") & ", Day")
            End If

        Catch ex As Exception
            log.Error("CCalendar.LoadUserDefinedNonDeliveryDays", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loading all non delivery days into datatable
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadNonDeliveryDays()
        Dim ds As DataSet = Nothing
        Dim wkDay As Integer = 0
        Dim dr, drNew, drMissing As DataRow
        Dim calDay As Integer = 0
        Dim userDefCnt As Integer = 0
        Try
            log.Debug("Attempting to load Best Way Non Delivery days into datatable")
            CreateNonDeliveryDaysTableStructure()

            'FILL DAYS BEFORE SHIP DATE WITH CLOSED DAYS
            wkDay = Microsoft.VisualBasic.Weekday(_shipDate, FirstDayOfWeek.Monday)
            Do Until wkDay < 1
                drMissing = _nonDeliveryDaysTable.NewRow
                drMissing("CalendarDay") = wkDay
                drMissing("Open") = False
                drMissing("Month") = 0
                drMissing("Date") = 0
                drMissing("UserDef") = False
                _nonDeliveryDaysTable.Rows.Add(drMissing)
                drMissing = Nothing
                wkDay -= 1
            Loop

            'FILL DAYS PASSED SHIP DATE WITH CLOSED/OPEN DAYS
            'Check for user defined non delivery dates
            ds = LoadUserDefinedNonDeliveryDays()
            ' An empty result table also works in this branch, because the userDefCnt bound check
            ' fails and every slot falls through to the Sunday rule.
            If ds.Tables.Count > 0 Then
                log.Debug("Non Delivery days retrieved from database")
                ' Slot numbers start right after the ship weekday, and calDay counts days from the
                ' ship date, so slot wkDay always has the date shipDate + calDay. A database row
                ' matches only on day of month, and userDefCnt moves forward only on a match, so
                ' rows must arrive in date order.
                calDay = 1
                userDefCnt = 0
                wkDay = Microsoft.VisualBasic.Weekday(_shipDate.AddDays(1), FirstDayOfWeek.Monday)
                Do Until wkDay > 21
                    drNew = _nonDeliveryDaysTable.NewRow
                    ' A matched date is closed and user-defined, even on a weekday. Otherwise
                    ' Sundays (slots 7, 14 and 21) are closed and every other slot is open,
                    ' Saturdays included.
                    If userDefCnt < ds.Tables(0).Rows.Count AndAlso
                            Microsoft.VisualBasic.Day(_shipDate.AddDays(calDay)) = ds.Tables(0).Rows(userDefCnt).Item("Day") Then
                        'implement user defined actual dates
                        drNew("CalendarDay") = wkDay
                        drNew("Open") = False
                        drNew("Month") = ds.Tables(0).Rows(userDefCnt).Item("Month")
                        drNew("Date") = ds.Tables(0).Rows(userDefCnt).Item("Day")
                        drNew("UserDef") = True
                        _nonDeliveryDaysTable.Rows.Add(drNew)
                        userDefCnt += 1
                    Else
                        Select Case wkDay
                            Case 7, 14, 21
                                'sunday - non delivery day
                                drNew("CalendarDay") = wkDay
                                drNew("Open") = False
                                drNew("Month") = Microsoft.VisualBasic.DateAndTime.Month(_shipDate.AddDays(calDay))
                                drNew("Date") = Microsoft.VisualBasic.Day(_shipDate.AddDays(calDay))
                                drNew("UserDef") = False
                                _nonDeliveryDaysTable.Rows.Add(drNew)
                            Case Else
                                'other days - open
                                drNew("CalendarDay") = wkDay
                                drNew("Open") = True
                                drNew("Month") = Microsoft.VisualBasic.DateAndTime.Month(_shipDate.AddDays(calDay))
                                drNew("Date") = Microsoft.VisualBasic.Day(_shipDate.AddDays(calDay))
                                drNew("UserDef") = False
                                _nonDeliveryDaysTable.Rows.Add(drNew)
                        End Select
                    End If
                    drNew = Nothing
                    calDay += 1
                    wkDay += 1
                Loop

            Else
                'NO USER DEFINED NON DELIVERY DAYS FOUND
                log.Debug("No Non Delivery days found in database")
                ' Same Sunday rule when no result table comes back, with every other slot open.
                calDay = 1
                wkDay = Microsoft.VisualBasic.Weekday(_shipDate.AddDays(1), FirstDayOfWeek.Monday)
                Do Until wkDay > 21
                    dr = _nonDeliveryDaysTable.NewRow
                    Select Case wkDay
                        Case 7, 14, 21
                            'sunday - non delivery day
                            dr("CalendarDay") = wkDay
                            dr("Open") = False
                            dr("Month") = Microsoft.VisualBasic.Month(_shipDate.AddDays(calDay))
                            dr("Date") = Microsoft.VisualBasic.Day(_shipDate.AddDays(calDay))
                            dr("UserDef") = False
                            _nonDeliveryDaysTable.Rows.Add(dr)
                        Case Else
                            'other days - open
                            dr("CalendarDay") = wkDay
                            dr("Open") = True
                            dr("Month") = Microsoft.VisualBasic.Month(_shipDate.AddDays(calDay))
                            dr("Date") = Microsoft.VisualBasic.Day(_shipDate.AddDays(calDay))
                            dr("UserDef") = False
                            _nonDeliveryDaysTable.Rows.Add(dr)
                    End Select

                    dr = Nothing
                    calDay += 1
                    wkDay += 1
                Loop
            End If
            log.Debug("Non Delivery Days loaded into datatable")
        Catch ex As Exception
            log.Error("CCalendar.LoadNonDeliveryDays", ex)
            Throw
        Finally
            ' The data set is disposed on both success and failure, after its rows have been
            ' copied into the slot table.
            If ds IsNot Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try
    End Sub

    Private Sub CreateCalendarRateTableStructure()
        log.Debug("Creating Calendar Rates datatable structure")
        _ratesTable = New DataTable
        _ratesTable.Columns.Add("ServiceType", GetType(System.Int32))
        _ratesTable.Columns.Add("ClassID", GetType(System.Int32))
        _ratesTable.Columns.Add("ShortClassName", GetType(System.String))
        _ratesTable.Columns.Add("BaseRate", GetType(System.Decimal))
        _ratesTable.Columns.Add("TotalRate", GetType(System.Decimal))
        _ratesTable.Columns.Add("FuelSurcharge", GetType(System.Decimal))
    End Sub

    Private Sub CreateIntlTableStructure()
        Try
            ' Errors here are logged but not rethrown, unlike in the calendar table builder.
            log.Debug("Creating Calendar Rates datatable structure")
            _intlTable = New DataTable
            _intlTable.Columns.Add("ClassID", GetType(System.Int32))
            _intlTable.Columns.Add("Carrier", GetType(System.String))
            _intlTable.Columns.Add("ClassScreenName", GetType(System.String))
            _intlTable.Columns.Add("BaseRate", GetType(System.Decimal))
            _intlTable.Columns.Add("TotalRate", GetType(System.Decimal))
            _intlTable.Columns.Add("FuelSurcharge", GetType(System.Decimal))
            _intlTable.Columns.Add("DeliveryBy", GetType(System.String))
            _intlTable.Columns.Add("WeightLimit", GetType(System.String))
            _intlTable.Columns.Add("ImageURL", GetType(System.String))
        Catch ex As Exception
            log.Error("CCalendar.CreateIntlTableStructure", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Save the cheapest total rate of all loaded rates
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HoldCheapestRate()
        Dim drv As DataRowView = Nothing
        _cheapestRate = 0.0
        Try
            ' Sorting by TotalRate puts the lowest first, so only the first row is read. An empty
            ' table leaves 0, which AddCalendarRecord treats as having no cheapest rate. The
            ' caller replaces this sort afterwards.
            _ratesView.Sort = "TotalRate"
            For Each drv In _ratesView
                _cheapestRate = drv.Row("TotalRate")
                log.Debug("Cheapest Rate: " & _cheapestRate.ToString)
                Exit For
            Next
        Catch ex As Exception
            log.Error("CCalendar.HoldCheapestRate", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Create data structure for calendar data table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateCalendarDataTableStructure()
        Try
            log.Debug("Creating Calendar Data datatable structure")
            ' These column names are the ones AddCalendarRecord fills and the CalendarView sort
            ' reads. Renaming one means changing both.
            _calendarTable = New DataTable("CalendarDays")
            _calendarTable.Columns.Add("RecordID", GetType(System.Int32))
            _calendarTable.Columns.Add("Day", GetType(System.Int32))
            _calendarTable.Columns.Add("Week", GetType(System.Int32))
            _calendarTable.Columns.Add("ShipDay", GetType(System.Boolean))
            _calendarTable.Columns.Add("UserDefinedNonDeliveryDay", GetType(System.Boolean))
            _calendarTable.Columns.Add("ClassID", GetType(System.Int32))
            _calendarTable.Columns.Add("LongClassName", GetType(System.String))
            _calendarTable.Columns.Add("ShortClassName", GetType(System.String))
            _calendarTable.Columns.Add("CarrierName", GetType(System.String))
            _calendarTable.Columns.Add("DeliveryBy", GetType(System.String))
            _calendarTable.Columns.Add("WeightLimit", GetType(System.String))
            _calendarTable.Columns.Add("BaseRate", GetType(System.Decimal))
            _calendarTable.Columns.Add("FuelSurcharge", GetType(System.Decimal))
            _calendarTable.Columns.Add("TotalRate", GetType(System.Decimal))
            _calendarTable.Columns.Add("CheapestRate", GetType(System.Boolean))
            _calendarTable.Columns.Add("CalendarMonth", GetType(System.String))
            _calendarTable.Columns.Add("CalendarDate", GetType(System.Int32))
            _calendarTable.Columns.Add("ImageURL", GetType(System.String))
        Catch ex As Exception
            log.Error("CCalendar.CreateCalendarDataTableStructure", ex)
            Throw
        End Try
    End Sub

#End Region

#End Region

End Class
