' Looks up carrier base shipping charges in rate tables in the local database. Each lookup is
' keyed by service class, by a zone or country column, and by a package-weight key.
' GetIntlBaseRate checks the destination country or package type, then routes the shipment by
' class to a USPS, UPS, FedEx or DHL helper. Each helper that builds a query turns the package
' into a weight key ("Envelope" or total pounds), picks a table name from the residential,
' custom-rate, JAN2010 and international flags, and returns the first column of the first matching
' row. A result of 0 means no applicable rate; errors are logged and rethrown.
Imports AlvoTor.CBase
Imports System.Data.OleDb
Imports System.Math
Imports MOSUSPSRates
Imports EllaNex.CCheckDigit
Imports System.Web


Partial Public Class CCarrier


    ''' <summary>
    ''' Picks the international lookup for a class and returns its base rate, or 0 when the class or
    ''' destination does not qualify. Any class not listed falls to Case Else and returns 0. A
    ''' _shipToCountry shorter than two characters makes Substring throw, and the exception is
    ''' logged and rethrown.
    ''' </summary>
    Private Function GetIntlBaseRate(ByVal carrierCode As Integer, ByVal classID As Integer) As Decimal
        Dim countryCode As String
        Dim baseRate As Decimal = 0
        countryCode = String.Empty

        Try

            Select Case classID

                ' These class codes skip the country-code step and go straight to the USPS helper,
                ' with 0 passed as its second argument.
                Case 2535, 2536, 2580, 2581, 2584, 2585, 2587, 2588, 2593, 2600
                    baseRate = GetUSPSBaseRate(classID, 0)

                Case Carrier.UPS_Express, Carrier.UPS_Worldwide_Expedited, Carrier.UPS_Worldwide_Express, Carrier.UPS_Worldwide_Express_Plus
                    ' Shipments to Canada swap each of these classes for its _to_Canada
                    ' counterpart. GetUPSIntlBaseRate later maps that counterpart back to the base
                    ' class for the table row.
                    If (_shipToCountry.Substring(0, 2).ToUpper = "CA") Then
                        Select Case classID
                            Case Carrier.UPS_Express
                                countryCode = GetIntlCountryCode(CCarrier.Carrier.UPS, CCarrier.Carrier.UPS_Express_to_Canada)
                                baseRate = GetUPSIntlBaseRate(CCarrier.Carrier.UPS_Express_to_Canada, countryCode)
                            Case Carrier.UPS_Worldwide_Expedited
                                countryCode = GetIntlCountryCode(CCarrier.Carrier.UPS, CCarrier.Carrier.UPS_Worldwide_Expedited)
                                baseRate = GetUPSIntlBaseRate(CCarrier.Carrier.UPS_Worldwide_Expedited_to_Canada, countryCode)
                            Case Carrier.UPS_Worldwide_Express
                                countryCode = GetIntlCountryCode(CCarrier.Carrier.UPS, CCarrier.Carrier.UPS_Worldwide_Express_to_Canada)
                                baseRate = GetUPSIntlBaseRate(CCarrier.Carrier.UPS_Worldwide_Express_to_Canada, countryCode)
                        End Select
                    Else
                        countryCode = GetIntlCountryCode(CCarrier.Carrier.UPS, classID)
                        baseRate = GetUPSIntlBaseRate(classID, countryCode)
                    End If
                    ' Express Plus is priced as the base rate plus a separate surcharge, added
                    ' after whichever lookup branch ran.
                    If (classID = Carrier.UPS_Worldwide_Express_Plus) Then
                        baseRate += GetUPSIntlExpressPlusSurcharge()
                    End If
                Case Carrier.UPS_Standard
                    ' UPS_Standard is rated here only for Canada or Mexico; any other country
                    ' returns 0 at once, without a lookup.
                    If _shipToCountry.Substring(0, 2).ToUpper <> "CA" And _
                        _shipToCountry.Substring(0, 2).ToUpper <> "MX" Then
                        Return 0.0
                    End If
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.UPS, classID)
                    baseRate = GetUPSIntlBaseRate(classID, countryCode)
                Case CCarrier.Carrier.UPS_Express_to_Canada, CCarrier.Carrier.UPS_Worldwide_Expedited_to_Canada, CCarrier.Carrier.UPS_Worldwide_Express_to_Canada
                    ' The explicit _to_Canada classes are only valid when the destination starts
                    ' with "CA".
                    If (_shipToCountry.Substring(0, 2).ToUpper <> "CA") Then
                        Return 0.0
                    End If
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.UPS, classID)
                    baseRate = GetUPSIntlBaseRate(classID, countryCode)
                Case 1002
                    ' The empty "CA", "PR" arm lets those two destinations fall through to the
                    ' lookup; every other country returns 0.
                    Select Case _shipToCountry.Substring(0, 2).ToUpper
                        Case "CA", "PR"
                        Case Else
                            Return 0.0
                    End Select
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.FedEx, classID)
                    baseRate = GetFedExIntlBaseRate(classID, countryCode)
                Case Carrier.fedex_international_economy_IN _
                    , Carrier.fedex_international_priority_express_IN _
                    , Carrier.fedex_international_economy_freight_IN
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.FedEx, classID)
                    baseRate = GetFedExIntlBaseRate(classID, countryCode)

                Case Carrier.dhl_global_express_document_IN
                    ' This DHL document class is priced only for carrier-envelope packages; any
                    ' other package type returns 0.
                    If _packageType <> ShipmentType.CarrierEnvelope Then
                        Return 0.0
                    End If
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.DHL, classID)
                    baseRate = GetDHLIntlBaseRate(classID, countryCode)
                Case Carrier.dhl_global_express_domestic_IN
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.DHL, classID)
                    baseRate = GetDHLIntlBaseRate(classID, countryCode)
                Case Else
            End Select

            log.Debug("Base Rate: " & baseRate.ToString)
            Return baseRate
        Catch ex As Exception
            log.Error("CCarrier.GetIntlBaseRate", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the UPS domestic rate for a class and zone by reading the zone-named column of the
    ''' row that matches the class and weight key. A blank or "0" zone means the destination could
    ''' not be zoned, so 0 is returned without touching the database.
    ''' </summary>
    Private Function GetUPSDomesticBaseRate(ByVal classID As Integer, ByVal zone As String) As Decimal
        Dim sql As String = String.Empty
        Dim wt As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Try

            If zone.Trim = String.Empty Or zone.Trim = "0" Then Return 0.0

            log.Debug("Attempting to get UPS base rate")

            Select Case classID

                Case Carrier.UPS_2nd_Day_Air, Carrier.UPS_3_Day_Select
                    ' Envelopes over 16 oz are rated by weight. For example, 1 lb 0 oz gives 16,
                    ' which is not above 16, so the key is "Envelope"; 1 lb 1 oz gives 17, so the
                    ' key is the total pounds.
                    If _packageType = ShipmentType.CarrierEnvelope Then 'adding heat letter process.
                        If Decimal.Add(_wtLbs * 16, _wtOzs) > 16 Then
                            wt = GetTotalWeightInPounds.ToString
                        Else
                            wt = "Envelope"
                        End If
                    Else
                        wt = GetTotalWeightInPounds.ToString
                    End If


                Case 1, 16, 20

                    ' For these classes an envelope always uses the "Envelope" row, whatever it
                    ' weighs.
                    If _packageType = ShipmentType.CarrierEnvelope Then
                        wt = "Envelope"
                    Else
                        wt = GetTotalWeightInPounds.ToString
                    End If

                Case Else

                    wt = GetTotalWeightInPounds.ToString

            End Select

            ' Custom tables carry the session ShipperId in their name, so each shipper reads its
            ' own table. If the session holds no ShipperId, CInt(Nothing) yields 0. Custom rates
            ' take precedence over the JAN2010 book tables.
            Dim dtRef As String = String.Empty
            Dim sessionShipperId = CInt(HttpContext.Current.Session("ShipperId"))
            If _residentialFlag Then
                If _useUPSCustomRates Then
                    dtRef = String.Format("UPS_Domestic_Custom_RES_Rates_{0}_T", sessionShipperId)
                Else
                    If _jan2010RateTables Then
                        dtRef = "JAN2010_UPS_Domestic_Book_RES_Rates_T"
                    Else
                        dtRef = "UPS_Domestic_Book_RES_Rates_T"
                    End If
                End If
            Else
                If _useUPSCustomRates Then
                    dtRef = String.Format("UPS_Domestic_Custom_Rates_{0}_T", sessionShipperId)
                Else
                    If _jan2010RateTables Then
                        dtRef = "JAN2010_UPS_Domestic_Book_Rates_T"
                    Else
                        dtRef = "UPS_Domestic_Book_Rates_T"
                    End If
                End If
            End If
            ' The zone becomes the selected column, quoted by QuoteColumnName, and the weight key
            ' must match Pkg_Weight_VC exactly as text.
            sql = String.Format("SELECT {0} FROM {1} WHERE Carrier_Class_Code_IN = {2} AND Pkg_Weight_VC = '{3}'", QuoteColumnName(zone), dtRef, classID, wt)
            dt = _localData.GetDataTable(sql)
            ' Only the first row's first column is used; an empty result falls through to return
            ' 0.
            For Each dr In dt.Rows
                Return dr(0)
            Next

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetUPSDomesticBaseRate", ex)
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the UPS international rate using the country code as the column name. A blank or
    ''' "XXX" code returns 0 without a query.
    ''' </summary>
    Private Function GetUPSIntlBaseRate(ByVal classID As Integer, ByVal countryCode As String) As Decimal
        Dim sql As String = String.Empty
        Dim wt As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Try

            If countryCode.Trim = String.Empty Or countryCode.Trim.ToUpper = "XXX" Then Return 0.0

            log.Debug("Attempting to get UPS base rate")

            Select Case classID

                ' Express to Canada and Express Plus share the UPS_Express rows. For Express Plus,
                ' the surcharge is added by GetIntlBaseRate, not here.
                Case Carrier.UPS_Express_to_Canada, Carrier.UPS_Express, Carrier.UPS_Worldwide_Express_Plus
                    classID = Carrier.UPS_Express
                    If _packageType = ShipmentType.CarrierEnvelope Then
                        wt = "Envelope"
                    Else
                        wt = GetTotalWeightInPounds.ToString
                    End If

                ' Worldwide Expedited to Canada reads the Worldwide Expedited rows and is always
                ' keyed by weight, even for envelopes.
                Case Carrier.UPS_Worldwide_Expedited_to_Canada
                    classID = Carrier.UPS_Worldwide_Expedited
                    wt = GetTotalWeightInPounds.ToString
                Case Carrier.UPS_Worldwide_Express_to_Canada
                    classID = Carrier.UPS_Worldwide_Express
                    If _packageType = ShipmentType.CarrierEnvelope Then
                        wt = "Envelope"
                    Else
                        wt = GetTotalWeightInPounds.ToString
                    End If
                Case Else
                    wt = GetTotalWeightInPounds.ToString
            End Select

            ' International UPS tables have no residential variant; only the custom and JAN2010
            ' flags choose the table.
            Dim dtRef As String = String.Empty
            Dim sessionShipperId = CInt(HttpContext.Current.Session("ShipperId"))
            If (_useUPSCustomRates) Then
                dtRef = String.Format("UPS_Intl_Custom_Rates_{0}_T", sessionShipperId)
            Else
                If _jan2010RateTables Then
                    dtRef = "JAN2010_UPS_Intl_Book_Rates_T"
                Else
                    dtRef = "UPS_Intl_Book_Rates_T"
                End If
            End If
            sql = String.Format("SELECT {0} FROM {1} WHERE Carrier_Class_Code_IN = {2} AND Pkg_Weight_VC = '{3}'", QuoteColumnName(countryCode), dtRef, classID, wt)
            dt = _localData.GetDataTable(sql)
            For Each dr In dt.Rows
                Return dr(0)
            Next
            Return 0.0
        Catch ex As Exception
            log.Error("CCarrier.GetUPSIntlBaseRate", ex)
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the FedEx domestic rate for a class and zone. Some classes first reject the shipment
    ''' based on residential status or weight, setting _msg for the caller.
    ''' </summary>
    Private Function GetFedExDomesticBaseRate(ByVal classID As Integer, ByVal zone As String) As Decimal
        Dim sql As String = String.Empty
        Dim wt As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing

        Try

            If zone.Trim = String.Empty Or zone.Trim = "0" Then Return 0.0

            log.Debug("Attempting to get FedEx base rate")

            Select Case classID 
                ' An envelope of 8 oz or less uses the "Envelope" row. For example, 0 lb 7 oz uses
                ' "Envelope", while 0 lb 9 oz (9 > 8) uses total pounds. Non-envelope packages
                ' leave wt empty and are filled by the fallback after the Select.
                Case 3000, 3001, 3002, 3003, 3004, 3005
                    If _packageType = ShipmentType.CarrierEnvelope Then
                        If Decimal.Add(_wtLbs * 16, _wtOzs) > 8 Then
                            wt = GetTotalWeightInPounds.ToString
                        Else
                            wt = "Envelope"
                        End If
                    End If


                Case 1000
                    ' A residential shipment of 70 lb or less is refused for class 1000, with a
                    ' message steering the user to the other service.
                    If _residentialFlag And GetTotalWeightInPounds <= 70 Then
                        _msg = "Please select FedEx Home Delivery® service to ship to this address"
                        Return 0.0
                    End If
                Case 1001
                    ' Class 1001 requires a residential address and a total weight of at most 70
                    ' lb; a heavier package returns 0 without a message.
                    If _residentialFlag = False Then
                        _msg = "A Residential Address must be selected with FedEx Home Delivery®"
                        Return 0.0
                    Else
                        If GetTotalWeightInPounds > 70 Then Return 0.0
                    End If
            End Select

            If wt = String.Empty Then wt = GetTotalWeightInPounds.ToString

            Dim dtRef As String = String.Empty
            Dim sessionShipperId = CInt(HttpContext.Current.Session("ShipperId"))
            ' Classes 1001 and 1002 always read the non-residential tables, even when the
            ' residential flag is set.
            If _residentialFlag And classID <> 1001 And classID <> 1002 Then
                If _useFedExCustomRates Then
                    dtRef = String.Format("FedEx_Domestic_Custom_RES_Rates_{0}_T", sessionShipperId)
                Else
                    If _jan2010RateTables Then
                        dtRef = "JAN2010_FedEx_Domestic_Book_RES_Rates_T"
                    Else
                        dtRef = "FedEx_Domestic_Book_RES_Rates_T"
                    End If
                End If
            Else
                If _useFedExCustomRates Then
                    dtRef = String.Format("FedEx_Domestic_Custom_Rates_{0}_T", sessionShipperId)
                Else
                    If _jan2010RateTables Then
                        dtRef = "JAN2010_FedEx_Domestic_Book_Rates_T"
                    Else
                        dtRef = "FedEx_Domestic_Book_Rates_T"
                    End If
                End If
            End If

            sql = String.Format("SELECT {0} FROM {1} WHERE Carrier_Class_Code_IN = {2} AND Pkg_Weight_VC = '{3}'", QuoteColumnName(zone), dtRef, classID, wt)
            dt = _localData.GetDataTable(sql)
            For Each dr In dt.Rows
                Return dr(0)
            Next

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetFedExDomesticBaseRate", ex)
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns a FedEx SmartPost rate, with the column chosen by GetSmartpostDestinationZone. The
    ''' session ShipperId is read before the Try, so a failure there is not logged by this method.
    ''' </summary>
    Public Function GetSmartPostRate(ByVal SmartpostClass As Integer, ByVal zone As String) As Decimal
        Dim sql As String
        Dim wt As String
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing
        Dim sessionShipperId = CInt(HttpContext.Current.Session("ShipperId"))
        Try

            ' The SmartPost first class is keyed by the ounce field alone. For example, 0 lb 12 oz
            ' gives the key "12"; all other classes use total pounds.
            If SmartpostClass = CCarrier.Carrier.fedex_smartpost_first Then
                wt = _wtOzs
            Else
                wt = GetTotalWeightInPounds.ToString
            End If

            Dim SPDestZone As String = GetSmartpostDestinationZone(_shipToZipCode, zone, _shipToCountry)
            ' An empty destination zone means the zone could not be resolved (including a
            ' swallowed error), so the rate is 0.
            If SPDestZone = String.Empty Then Return 0.0
            If _useFedExCustomRates Then
                sql = String.Format("SELECT {0} FROM FedEx_SmartPost_Custom_Rates_{1}_T WHERE [Carrier_Class_Code_IN] = {2} AND [Pkg_Weight_VC] = '{3}'", QuoteColumnName(SPDestZone), sessionShipperId, SmartpostClass, wt)
            Else
                If _jan2010RateTables Then
                    sql = String.Format("SELECT {0} FROM JAN2010_FedEx_SmartPost_Book_Rates_T WHERE [Carrier_Class_Code_IN] = {1} AND [Pkg_Weight_VC] = '{2}'", QuoteColumnName(SPDestZone), SmartpostClass, wt)
                Else
                    sql = String.Format("SELECT {0} FROM FedEx_SmartPost_Book_Rates_T WHERE [Carrier_Class_Code_IN] = {1} AND [Pkg_Weight_VC] = '{2}'", QuoteColumnName(SPDestZone), SmartpostClass, wt)
                End If
            End If

            dt = _localData.GetDataTable(sql)
            For Each dr In dt.Rows
                Return dr(0)

            Next

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetSmartPostRate", ex)
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Maps a destination to a SmartPost zone column. Checks run in order and each later match
    ''' overwrites the earlier one: first the three-digit ZIP prefix, then a "PR" country, then the
    ''' numeric ZIP ranges. If none match, the caller's zone is kept. Any exception returns an empty
    ''' string.
    ''' </summary>
    Public Function GetSmartpostDestinationZone(ByVal ZipCode As String, ByVal CurrentZipZone As String, ByVal DestinationCountry As String) As String
        Try

            Dim bSmartpostHub As String = ""
            Dim sZipCode3 As String = Trim(Left(Trim(ZipCode), 3))

            ' 9/9/2011 Preserve SmartPost Hub logic for Hawaii and Alaska
            Select Case sZipCode3
                Case 967, 968 'Hawaii Smartpost Hub
                    bSmartpostHub = "H"
                Case 995 To 999 'Alaska Smartpost Hub
                    bSmartpostHub = "A"
            End Select
            Dim sCountryCode As String = Left(Trim(DestinationCountry), 2)

            If sCountryCode = "PR" Then    ' 10/18/2012 - Puerto Rico SmartPost Hub
                bSmartpostHub = "P"
            End If

            ' Val reads the leading digits of the first five characters. For example, "09012"
            ' becomes 9012, which falls in 9000–9899 and gives "M", while non-numeric text becomes
            ' 0. "96701" has prefix 967 and gives "H", but "96250" gives "M" because the range
            ' check runs last.
            Dim iZipCode As Double = Val(Mid(Trim(ZipCode), 1, 5))
            If (iZipCode >= 9000 AndAlso iZipCode <= 9899) OrElse (iZipCode >= 34000 AndAlso iZipCode <= 34099) OrElse (iZipCode >= 96200 AndAlso iZipCode <= 96699) Then
                bSmartpostHub = "M"
            End If

            If bSmartpostHub = "" Then
                bSmartpostHub = CurrentZipZone
            End If

            Return bSmartpostHub

        Catch ex As Exception
            log.Error("GetSmartpostDestinationZone", ex)
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Returns the FedEx international rate using the country code as the column. Class 1002 is
    ''' handed to the domestic helper with the country code used as its zone column.
    ''' </summary>
    Private Function GetFedExIntlBaseRate(ByVal classID As Integer, ByVal countryCode As String) As Decimal
        Dim sql As String = String.Empty
        Dim wt As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing

        Try

            If countryCode.Trim = String.Empty Or countryCode.Trim.ToUpper = "XXX" Then Return 0.0

            log.Debug("Attempting to get FedEx base rate")
            If classID = 1002 Then
                Return GetFedExDomesticBaseRate(classID, countryCode)
            End If
            ' Envelopes of 8 oz or less use "Envelope", except for international economy, which is
            ' looked up under the "1" weight row instead.
            If _packageType = ShipmentType.CarrierEnvelope Then
                If Decimal.Add(_wtLbs * 16, _wtOzs) > 8 Then
                    wt = GetTotalWeightInPounds.ToString
                Else
                    If classID = Carrier.fedex_international_economy_IN Then
                        wt = "1"
                    Else
                        wt = "Envelope"
                    End If
                End If
            Else
                wt = GetTotalWeightInPounds.ToString
            End If


            Dim dtRef As String = String.Empty
            Dim sessionShipperId = CInt(HttpContext.Current.Session("ShipperId"))
            If _useFedExCustomRates Then
                dtRef = String.Format("FedEx_Intl_Custom_Rates_{0}_T", sessionShipperId)
            Else
                If _jan2010RateTables Then
                    dtRef = "JAN2010_FedEx_Intl_Book_Rates_T"
                Else
                    dtRef = "FedEx_Intl_Book_Rates_T"
                End If
            End If
            sql = String.Format("SELECT {0} FROM {1} WHERE Carrier_Class_Code_IN = {2} AND Pkg_Weight_VC = '{3}'", QuoteColumnName(countryCode), dtRef, classID, wt)
            dt = _localData.GetDataTable(sql)
            For Each dr In dt.Rows
                Return dr(0)
            Next

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetFedExIntlBaseRate", ex)
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Despite the name, this helper also serves international DHL: the _intl flag switches the
    ''' lookup to the Intl tables. The table name is chosen from the residential, custom-rate and
    ''' _intl flags; there is no JAN2010 variant.
    ''' </summary>
    Private Function GetDHLDomesticBaseRate(ByVal classID As Integer, ByVal zone As String) As Decimal
        Dim sql As String = String.Empty
        Dim wt As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim dr As DataRow = Nothing

        Try

            If zone.Trim = String.Empty Or zone.Trim = "0" Then Return 0.0

            log.Debug("Attempting to get DHL base rate")

            Select Case classID
                ' For these classes, an envelope of 8 oz or less uses the "Envelope" row; anything
                ' heavier or not an envelope is keyed by total pounds.
                Case Carrier.dhl_global_express_document_DOM, Carrier.dhl_express_domestic_IN, Carrier.dhl_global_mail_priority_DOM, Carrier.dhl_global_express_NONdocument_DOM
                    If _packageType = ShipmentType.CarrierEnvelope Then
                        If Decimal.Add(_wtLbs * 16, _wtOzs) > 8 Then
                            wt = GetTotalWeightInPounds.ToString
                        Else
                            wt = "Envelope"
                        End If
                    Else
                        wt = GetTotalWeightInPounds.ToString
                    End If
                Case Else
                    wt = GetTotalWeightInPounds.ToString
            End Select


            Dim dtRef As String = String.Empty
            Dim sessionShipperId = CInt(HttpContext.Current.Session("ShipperId"))
            If _residentialFlag Then
                If _useDHLCustomRates Then
                    If _intl Then
                        dtRef = String.Format("DHL_Intl_Custom_RES_Rates_{0}_T", sessionShipperId)
                    Else
                        dtRef = String.Format("DHL_Domestic_Custom_RES_Rates_{0}_T", sessionShipperId)
                    End If
                Else
                    If _intl Then
                        dtRef = "DHL_Intl_Book_RES_Rates_T"
                    Else
                        dtRef = "DHL_Domestic_Book_RES_Rates_T"
                    End If
                End If
            Else
                If _useDHLCustomRates Then
                    If _intl Then
                        dtRef = String.Format("DHL_Intl_Custom_Rates_{0}_T", sessionShipperId)
                    Else
                        dtRef = String.Format("DHL_Domestic_Custom_Rates_{0}_T", sessionShipperId)
                    End If
                Else
                    If _intl Then
                        dtRef = "DHL_Intl_Book_Rates_T"
                    Else
                        dtRef = "DHL_Domestic_Book_Rates_T"
                    End If
                End If
            End If
            sql = String.Format("SELECT {0} FROM {1} WHERE Carrier_Class_Code_IN = {2} AND Pkg_Weight_VC = '{3}'", QuoteColumnName(zone), dtRef, classID, wt)
            dt = _localData.GetDataTable(sql)
            For Each dr In dt.Rows
                Return dr(0)
            Next

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetDHLDomesticBaseRate", ex)
            Throw
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Wraps a zone or country code in square brackets for use as a column name and doubles any "]"
    ''' inside it. For example, "5" becomes "[5]" and "A]B" becomes "[A]]B]".
    ''' </summary>
    Private Shared Function QuoteColumnName(ByVal name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

End Class
