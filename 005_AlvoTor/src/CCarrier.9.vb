' Shipping cost and eligibility logic for the CCarrier class, covering USPS, UPS, FedEx and DHL.
' The private rate helpers run in a fixed order: a base rate comes from DHL database tables or
' USPS XML rate files and is kept in _baseRate. The domestic or international total then adds
' surcharges and a fuel percentage, and writes the fuel figures back into shared fields. The
' overweight checks set _msg when they reject a weight. The shared helpers work from the class ID
' alone: its thousands digit picks the carrier, and fixed lists decide Saturday pickup, certified
' forms, class type, domestic reach by country code, and the tracking URL from web.config.
Imports log4net
Imports System.Data.SqlClient
Imports AlvoTor.CData
Imports System.Web.HttpContext
Imports System.Web.Configuration

Partial Public Class CCarrier

#Region "Enumerators"
    'Order IS important here 
    Public Enum Carrier
        USPS = 1
        UPS = 2
        FedEx = 3
        DHL = 4
        'Class IDs
        UPS_2nd_Day_Air = 3
        UPS_3_Day_Select = 11
        UPS_Standard = 4
        UPS_Express_to_Canada = 5
        UPS_Express = 7
        UPS_Worldwide_Expedited = 18
        UPS_Worldwide_Expedited_to_Canada = 19
        UPS_Worldwide_Express = 21
        UPS_Worldwide_Express_Plus = 22
        UPS_Worldwide_Express_to_Canada = 23
        fedex_international_economy_freight_IN = 3010
        fedex_international_priority_express_IN = 3011
        fedex_international_economy_IN = 3012
        fedex_smartpost_first = 3030
        dhl_global_express_document_IN = 8000
        dhl_global_express_domestic_IN = 8001
        dhl_global_express_document_DOM = 9002
        dhl_express_domestic_IN = 9003
        dhl_global_mail_priority_DOM = 9004
        dhl_global_express_NONdocument_DOM = 9005
    End Enum

    Public Enum ShipmentType
        Package = 0
        CarrierEnvelope = 1
        BatchOfMail = 2
    End Enum

    ''' <summary>
    ''' Used by IsValidClassType to choose which list of class IDs is checked.
    ''' </summary>
    Public Enum ClassType
        Domestic = 0
        International = 1
    End Enum
#End Region
#Region "Variables"
#End Region
#Region "Local Properties"
#End Region
#Region "Local Methods"
    ''' <summary>
    ''' Looks up one DHL international base rate, using the country code as the column name and the
    ''' class code plus a weight label as the row key. Returns zero when the country code is blank
    ''' or "XXX", or when no row matches. Errors are logged and rethrown.
    ''' </summary>
    Private Function GetDHLIntlBaseRate(ByVal classID As Integer, ByVal countryCode As String) As Decimal

        Dim dt As DataTable = Nothing
        Dim pkgWeight As String = String.Empty

        Try
            If countryCode.Trim = String.Empty Or countryCode.Trim.ToUpper = "XXX" Then
                'Without a country code there is no rate
                Return 0
            End If
            log.Debug("Attempting to get DHL base rate")
            'Get raw data
            Select Case classID
                ' Class 8000 is priced from the row labelled "Envelope", whatever the package
                ' weighs; every other class is priced by whole-pound weight.
                Case 8000
                    pkgWeight = "Envelope"
                Case Else
                    pkgWeight = GetTotalWeightInPounds().ToString
                    'If package weighs over 150 lbs, use base rate for 151 lbs.
                    If Convert.ToInt32(pkgWeight) > 150 Then pkgWeight = "151"
            End Select

            Dim cmd As String = String.Empty
            Dim rateTableName As String = String.Empty

            ' The shipper ID comes from the web session, so each shipper with custom rates reads
            ' its own table, e.g. shipper 42 reads DHL_Intl_Custom_Rates_42_T.
            Dim currentShipperId As Integer = CInt(System.Web.HttpContext.Current.Session("ShipperId"))
            If _useDHLCustomRates Then
                rateTableName = String.Format("DHL_Intl_Custom_Rates_{0}_T", currentShipperId)
            Else
                rateTableName = "DHL_Intl_Book_Rates_T"
            End If

            ' The country code is written inside square brackets as a column name, so any "]" in
            ' it is doubled to keep the identifier closed.
            cmd = String.Format("SELECT [{0}] FROM {1} WHERE Carrier_Class_Code_IN = {2} AND Pkg_Weight_VC = '{3}'", _
                countryCode.Replace("]", "]]"), rateTableName, classID, pkgWeight)
            dt = _localData.GetDataTable(cmd)
            ' Only the first column of the first row is returned; the loop exits on its first
            ' pass.
            For Each row As DataRow In dt.Rows
                Return row(0)
            Next
            Return Decimal.Zero

        Catch ex As Exception
            log.Error("CCarrier.GetDHLIntlBaseRate", ex)
            Throw
        Finally
            ' Runs on success and on error alike, so the table is disposed after the value has
            ' been read.
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Gets a USPS base rate from the XML rate files in _uspsXMLFileDir. _intl decides which reader
    ''' is built: domestic class IDs need _intl False so that uspsD exists, and international class
    ''' IDs need it True for uspsI. Zone defaults to 0 when it is not passed. Any class ID not
    ''' listed here returns 0.
    ''' </summary>
    Private Function GetUSPSBaseRate(ByVal classID As Integer, Optional ByVal zone As Integer = Nothing) As Decimal

        'Early initialization
        Dim uspsD As MOSUSPSRates.CDomestic = Nothing
        Dim uspsI As MOSUSPSRates.CInternational = Nothing

        Try

            log.Debug("Attempting to get USPS base rate")

            'Rates are read from the XML files
            If _intl Then
                uspsI = New MOSUSPSRates.CInternational(_uspsXMLFileDir)
            Else
                uspsD = New MOSUSPSRates.CDomestic(_uspsXMLFileDir)
            End If

            Dim countryCode As String

            Select Case classID

                Case 2000
                    Return uspsD.GetBaseRate( _
                        2000, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                Case 2003
                    Return uspsD.GetBaseRate( _
                        2003, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                Case 2004
                    Return uspsD.GetBaseRate( _
                        2004, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                Case 2008
                    Return uspsD.GetBaseRate( _
                        2008, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                ' This class and 2052, 2053 and 2054 ignore the package weight and always price 1
                ' lb 0 oz. 2050 passes a fixed zone of 1, and 2052 and 2054 pass zone 0.
                Case 2050
                    Return uspsD.GetBaseRate( _
                        2050, 1, 0, "RATEUSER", 0, 0, 1, "")

                Case 2051
                    Return uspsD.GetBaseRate( _
                        2051, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                Case 2052
                    Return uspsD.GetBaseRate( _
                        2052, 1, 0, "RATEUSER", 0, 0, 0, "")

                Case 2053
                    Return uspsD.GetBaseRate( _
                        2053, 1, 0, "RATEUSER", 0, 0, zone, "")

                Case 2054
                    Return uspsD.GetBaseRate( _
                        2054, 1, 0, "RATEUSER", 0, 0, 0, "")

                Case 2160
                    Return uspsD.GetBaseRate( _
                        2160, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                Case 2163
                    Return uspsD.GetBaseRate( _
                        2163, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                Case 2200
                    Return uspsD.GetBaseRate( _
                        2200, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                ' Example: a ship-from ZIP of "90210" and a ship-to ZIP of "10001" pass 902 and
                ' 100. Both ZIPs need at least three digits.
                Case 2440
                    'Historically Parcel Post Zone Rates are determined by the Ship From (ZipCode digits 1-3) and the Ship To (ZipCode digits 4-6)
                    'This is reduced here to the Ship From (ZipCode digits 1-3) and the Ship To (ZipCode digits 1-3)
                    Return uspsD.GetBaseRate( _
                        2440, _wtLbs, _wtOzs, "RATEUSER", _
                        Convert.ToInt32(_shipFromZipCode.Substring(0, 3)), Convert.ToInt32(_shipToZipCode.Substring(0, 3)), zone, "")

                Case 2473
                    Return uspsD.GetBaseRate( _
                        2473, _wtLbs, _wtOzs, "RATEUSER", 0, 0, zone, "")

                ' 2510 and 2520 are priced by weight with zone 0, whatever zone the caller passed.
                Case 2510
                    Return uspsD.GetBaseRate( _
                        2510, _wtLbs, _wtOzs, "RATEUSER", 0, 0, 0, "")

                Case 2520
                    Return uspsD.GetBaseRate( _
                        2520, _wtLbs, _wtOzs, "RATEUSER", 0, 0, 0, "")

                ' For international classes the destination's country file is loaded first. The
                ' rate is looked up only if the service is offered there, using the rate group
                ' that file gives for the class. Otherwise control falls through and the method
                ' returns 0.
                Case 2535, 2536, 2580, 2581, 2584, 2585, 2587, 2588, 2593, 2600

                    'Get the Country Code
                    countryCode = GetIntlCountryCode(CCarrier.Carrier.USPS, _shipToCountry)

                    'Read the Single Country Zone file
                    uspsI.ReadIntlCntyFile(Convert.ToInt32(countryCode))

                    'If we find the service available...
                    If uspsI.ServiceAvailable(classID) Then
                        Return uspsI.GetBaseRate(classID, _wtLbs, _wtOzs, uspsI.RateGroup(classID), "RATEUSER", "")
                    End If

            End Select
            'Default
            Return 0

        Catch ex As Exception
            log.Error("CCarrier.GetUSPSBaseRate", ex)
            Throw
        Finally
            uspsD = Nothing
            uspsI = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Domestic total, in this order: area and UPS additional-handling surcharges, then _baseRate,
    ''' then fuel on that subtotal. _baseRate must already be set. The method also stores the fuel
    ''' percent and amount in fields for later display.
    ''' </summary>
    Private Function GetDomesticTotalRate(ByVal shipCarrier As CCarrier.Carrier, ByVal classID As Integer) As Decimal

        Dim total As Decimal = Decimal.Zero

        Try
            '-- Add surcharges
            total += CalculateAreaSurcharge(classID, _shipToZipCode, _residentialFlag) _
                    + GetUPSDomesticAddHandlingSurcharge(classID, _wtLbs, _wtOzs)

            '-- Add the base rate
            total += _baseRate

            '-- Apply fuel surcharge
            _fuelSurchargePercent = GetClassFuelSurcharge(classID)

            ' Fuel is charged on surcharges plus base. Example: 2.00 surcharges plus a 10.00 base
            ' is 12.00; at 5% fuel is 0.60, so the total is 12.60.
            _fuelSurchargeAmount = total * (_fuelSurchargePercent / 100)
            log.Debug("Applying fuel surcharge amount: " + _fuelSurchargeAmount.ToString)

            total += _fuelSurchargeAmount
            Return total
        Catch ex As Exception
            log.Error("CCarrier.GetDomesticTotalRate", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' International total: fuel is charged on _baseRate alone, then an optional north Canada
    ''' surcharge is added. Like the domestic total, it depends on _baseRate already being set and
    ''' writes the fuel fields.
    ''' </summary>
    Private Function GetIntlTotalRate(ByVal shipCarrier As CCarrier.Carrier, ByVal classID As Integer) As Decimal

        Dim total As Decimal = Decimal.Zero
        Try
            '-- Add the base rate
            total += _baseRate

            '-- Apply fuel surcharge
            _fuelSurchargePercent = GetClassFuelSurcharge(classID)

            ' Example: a 40.00 base at 10% fuel gives 4.00, so the total is 44.00 before any north
            ' Canada surcharge.
            _fuelSurchargeAmount = total * (_fuelSurchargePercent / 100)
            log.Debug("Applying fuel surcharge amount: " + _fuelSurchargeAmount.ToString)
            '-- Add fuel surcharge to total
            total += _fuelSurchargeAmount

            '---- OPTIONAL -----------------------------------------------------------
            '-- Apply North CA Surcharges
            If classID = 1002 And _applyNorthCASurcharge Then total += GetFedExNorthCanadaSurcharge(1002)
            '-------------------------------------------------------------------------

            Return total
        Catch ex As Exception
            log.Error("CCarrier.GetIntlTotalRate", ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Checks the package weight against the per-country USPS limit in IntlCntyRules.xml. The rule
    ''' row is matched on the first two letters of ShipToCountry, in upper case, and the class's
    ''' MaxWeight column is read as whole pounds. With no matching country row the package counts as
    ''' not overweight, and any error is logged and also reported as not overweight.
    ''' </summary>
    Private Function IsOverWeightForIntlUSPS(ByVal classID As Integer) As Boolean
        Try
            Dim ozWeight As Decimal = (16 * _wtLbs) + _wtOzs
            Dim maxWeightLbs As Decimal = 0 'lbs
            Dim maxWeightOzs As Decimal = 0 'ozs
            Dim check As Boolean = False

            Dim countryRules As DataSet
            countryRules = New DataSet
            ' The file path is plain concatenation, so _uspsXMLFileDir must end with a path
            ' separator.
            Dim weightFile As String = _uspsXMLFileDir & "IntlCntyRules.xml"
            countryRules.ReadXml(weightFile)
            Dim countryRows() As DataRow = countryRules.Tables(0).Select("CountryISOCode = '" & ShipToCountry.ToUpper.Substring(0, 2) & "'")
            Dim weightfield As String = "MaxWeight" & classID.ToString

            If countryRows.Length > 0 Then
                check = True
                maxWeightLbs = Convert.ToInt32(countryRows(0)(weightfield))
                maxWeightOzs = maxWeightLbs * 16
            End If

            If check Then
                ' Example: a 4 lb limit is 64 oz. A 4 lb 1 oz package is 65 oz, so it is rejected
                ' and _msg reads "Overweight, Max = 4 lbs.".
                If ozWeight > maxWeightOzs Then
                    _msg = "Overweight, Max = " & Convert.ToString(maxWeightOzs / 16) & " lbs."
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            log.Error("CCarrier.TestForOverweight", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compares the package weight with MaxWeight_Ozs_FL from the first _carrierClassTable row
    ''' whose Carrier_ID equals the class ID. A missing table or no matching row means no limit is
    ''' enforced. Errors are logged and treated as not overweight.
    ''' </summary>
    Private Function IsOverweight(ByVal classID As Integer) As Boolean

        Try

            '---- OPTIONAL --------------------------------------------------
            'BEGIN OVERWEIGHT CHECK
            Dim ozWeight As Decimal = (16 * _wtLbs) + _wtOzs
            Dim maxWeightOzs As Decimal = 0 'ozs
            Dim check As Boolean = False
            Dim dr As DataRow

            If _carrierClassTable IsNot Nothing Then
                Dim maxWeights As DataRow() = _carrierClassTable.Select("Carrier_ID = '" & classID & "'")

                For Each dr In maxWeights
                    maxWeightOzs = dr("MaxWeight_Ozs_FL")
                    check = True
                    Exit For
                Next dr
            End If

            If check Then
                If ozWeight > maxWeightOzs Then
                    ' Class 3030 has its own message stating a limit under one pound, in place of
                    ' the computed pound figure.
                    If classID = 3030 Then
                        _msg = "Overweight, Max < 1 lb. "
                    Else
                        _msg = "Overweight, Max = " & Convert.ToString(maxWeightOzs / 16) & " lbs."
                    End If
                    Return True
                End If
            End If
            'END OVERWEIGHT CHECK

            Return False

        Catch ex As Exception
            log.Error("CCarrier.TestForOverweight", ex)
            Return False
        End Try
    End Function

#End Region
#Region "Shared Methods"
    ''' <summary>
    ''' Home delivery requires the residential flag and a weight of 70 lb or less, with any ounces
    ''' rounding up to the next pound. Example: 70 lb 0 oz counts as 70 and qualifies; 70 lb 0.5 oz
    ''' counts as 71 and does not.
    ''' </summary>
    Public Shared Function IsFedExHomeDelivery(ByVal wtLbs As Integer, ByVal wtOzs As Decimal, ByVal residentialFlag As Boolean) As Boolean
        Dim wtLbsFdx As Integer = 0
        Try
            'FedEx has a Maximum Weight Limit for Home Delivery Services
            'Round Up to the next Lb. if Oz.
            If wtOzs > 0 Then
                wtLbsFdx = wtLbs + 1
            Else
                wtLbsFdx = wtLbs
            End If

            If residentialFlag = True And wtLbsFdx <= 70 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Maps a class ID to its carrier by the thousands digit, using integer division. Examples: 23
    ''' \ 1000 = 0 gives UPS, 2440 gives USPS, 1002 and 3030 give FedEx, and 8000 and 9004 give DHL.
    ''' Any other range, or an error, returns -1, which matches no Carrier member.
    ''' </summary>
    Public Shared Function GetCarrierNumber(ByVal classID As Integer) As Carrier
        Try
            Select Case classID \ 1000
                Case 0
                    Return Carrier.UPS
                Case 2
                    Return Carrier.USPS
                Case 1, 3 ' FedEx and GND
                    Return Carrier.FedEx
                Case 8, 9
                    Return Carrier.DHL
                Case Else
                    Return -1
            End Select

        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Class IDs that carry a Saturday pickup charge; every other ID returns False.
    ''' </summary>
    Public Shared Function EligibleForSaturdayPickupCharge(ByVal classID As Integer) As Boolean
        Try
            Select Case classID
                Case 1, 16, 20, 3001, 3002, 3003, 9002, 9003, 9005
                    Return True
                Case 3, 14, 3000, 9004, 3005
                    Return True
                Case 3004
                    Return True
            End Select

            Return False

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' True when at least one carrier treats the destination as domestic. An empty country means
    ''' mass shipping and is always accepted. Otherwise the value needs at least two characters,
    ''' because each check reads the first two as an ISO country code.
    ''' </summary>
    Public Shared Function IsAvailableForDomesticShipping(ByVal shipToCountry As String) As Boolean
        Try
            'If we are doing Mass Shipping, then all final destinations are available    
            If shipToCountry = String.Empty Then Return True

            Return _
                IsAvailableForUSPSDomesticShipping(shipToCountry) _
                Or IsAvailableForUPSDomesticShipping(shipToCountry) _
                Or IsAvailableForFedExDomesticShipping(shipToCountry) _
                Or IsAvailableForDHLDomesticShipping(shipToCountry)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Function IsAvailableForUSPSDomesticShipping(ByVal shipToCountry As String) As Boolean
        Try
            'If we are doing Mass Shipping, then all final destinations are available    
            If shipToCountry = String.Empty Then Return True

            ' Besides the US, USPS treats the listed US territories and freely associated states
            ' as domestic.
            Dim countryISOCode As String = shipToCountry.ToUpper.Substring(0, 2)

            Select Case countryISOCode
                Case "US" _
                    , "VI", "WK", "AS", "GU", "PR", "PW", "MP", "FM", "MH" 'Virgin_Island, Wake Island, American_Samoa, US_Guam, Puerto_Rico, Palau, N_Mariana_Islands, Micronesia, Marshall_Islands
                    Return True

            End Select

            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Function IsAvailableForUPSDomesticShipping(ByVal shipToCountry As String) As Boolean
        Try
            'If we are doing Mass Shipping, then all final destinations are available    
            If shipToCountry = String.Empty Then Return True

            Dim countryISOCode As String = shipToCountry.ToUpper.Substring(0, 2)

            ' UPS treats only the US and Puerto Rico as domestic.
            Select Case countryISOCode
                Case "US" _
                    , "PR"
                    Return True

            End Select

            Return False


        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Function IsAvailableForFedExDomesticShipping(ByVal shipToCountry As String) As Boolean
        Try
            'If we are doing Mass Shipping, then all final destinations are available    
            If shipToCountry = String.Empty Then Return True

            Dim countryISOCode As String = shipToCountry.ToUpper.Substring(0, 2)

            ' FedEx and DHL share the same list: US, Wake Island and Palau.
            Select Case countryISOCode
                Case "US" _
                , "WK" _
                , "PW" 'Wake Island, Palau 
                    Return True
            End Select

            Return False

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Function IsAvailableForDHLDomesticShipping(ByVal shipToCountry As String) As Boolean
        Try
            'If we are doing Mass Shipping, then all final destinations are available    
            If shipToCountry = String.Empty Then Return True

            Dim countryISOCode As String = shipToCountry.ToUpper.Substring(0, 2)

            Select Case countryISOCode
                Case "US" _
                , "WK" _
                , "PW" 'Wake Island, Palau 
                    Return True
            End Select

            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Checks one carrier. Any destination starting with "US" is accepted before the carrier is
    ''' looked at. Unlike the single-argument overload, there is no empty-string shortcut, so the
    ''' input must have at least two characters.
    ''' </summary>
    Public Shared Function IsAvailableForDomesticShipping(ByVal car As Carrier, ByVal shipToCountry As String) As Boolean
        Try
            If shipToCountry.ToUpper.Substring(0, 2) = "US" Then Return True

            Select Case car
                Case CCarrier.Carrier.USPS
                    Return IsAvailableForUSPSDomesticShipping(shipToCountry)
                Case CCarrier.Carrier.UPS
                    Return IsAvailableForUPSDomesticShipping(shipToCountry)
                Case CCarrier.Carrier.FedEx
                    Return IsAvailableForFedExDomesticShipping(shipToCountry)
                Case CCarrier.Carrier.DHL
                    Return IsAvailableForDHLDomesticShipping(shipToCountry)
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Tests a class ID against fixed lists for the requested type. International: USPS 2534 to
    ''' 2601, the listed UPS IDs, FedEx 1002 and 3010 to 3012, and DHL 8000 and 8001. Domestic: USPS
    ''' 2000 to 2522 and 2700 to 2991, UPS low IDs, FedEx 1000, 1001, 3000 to 3005 and 3030 to 3033,
    ''' and DHL 9002 to 9008 as listed. An ID not listed for its type returns False.
    ''' </summary>
    Public Shared Function IsValidClassType(ByVal type As CCarrier.ClassType, ByVal classID As Integer) As Boolean
        Try
            If type = ClassType.International Then
                Select Case classID
                    Case 2534 To 2601
                        Return True
                End Select

                Select Case classID
                    Case 4, 5, 7, 18, 19, 21, 22, 23
                        Return True
                End Select

                Select Case classID
                    Case 1002, 3010, 3011, 3012
                        Return True
                End Select

                Select Case classID
                    Case 8000, 8001
                        Return True
                End Select

            Else
                'Domestic Classes 
                Select Case classID
                    'USPS Packages Below.
                    Case 2000 To 2522, 2700 To 2991
                        Return True
                End Select

                Select Case classID
                    'UPS Packages Below.
                    Case 0, 1, 3, 11, 14, 16, 20
                        Return True
                End Select

                Select Case classID
                    'FedEx Packages
                    Case 1000, 1001, 3000, 3001, 3002, 3003, 3004, 3005, 3030 To 3033
                        Return True
                End Select

                Select Case classID
                    'DHL Packages
                    Case 9002, 9003, 9004, 9005, 9008
                        Return True
                End Select

            End If

            Return False

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Certified Forms Methods"
    ''' <summary>
    ''' Only USPS classes qualify. The class ID is offset by 2000, so 2050 becomes 50 and qualifies,
    ''' while 2160 becomes 160 and does not.
    ''' </summary>
    Public Shared Function IsCertifiedFormsAvailableForClass(ByVal classId As Integer) As Boolean

        If GetCarrierNumber(classId) <> Carrier.USPS Then Return False

        'These are certified forms available/not available for USPS classes
        Select Case classId - 2000

            Case 0, 3, 4, 8, 50, 51, 52, 53, 54

                Return True

        End Select

        Return False
    End Function

    ''' <summary>
    ''' Each fee helper builds a fresh domestic rate reader from the given XML directory and returns
    ''' one fee from it; errors pass to the caller.
    ''' </summary>
    Public Shared Function GetUSPSCertifiedMailFee(ByVal uspsXmlFileDir As String) As Decimal
        Dim uspsD As MOSUSPSRates.CDomestic = Nothing
        Try
            uspsD = New MOSUSPSRates.CDomestic(uspsXmlFileDir)
            Return uspsD.CertifiedMailFee()

        Catch ex As Exception
            Throw
        Finally
            uspsD = Nothing
        End Try
    End Function

    Public Shared Function GetUSPSReturnReceiptFee(ByVal uspsXmlFileDir As String, ByVal electronic As Boolean) As Decimal
        Dim uspsD As MOSUSPSRates.CDomestic = Nothing
        Try
            uspsD = New MOSUSPSRates.CDomestic(uspsXmlFileDir)
            Return uspsD.ReturnReceiptFee(electronic)

        Catch ex As Exception
            Throw
        Finally
            uspsD = Nothing
        End Try
    End Function

    Public Shared Function GetUSPSRestrictedDeliveryFee(ByVal uspsXmlFileDir As String) As Decimal
        Dim uspsD As MOSUSPSRates.CDomestic = Nothing
        Try
            uspsD = New MOSUSPSRates.CDomestic(uspsXmlFileDir)
            Return uspsD.RestrictedDeliveryFee()

        Catch ex As Exception
            Throw
        Finally
            uspsD = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Picks the tracking URL app setting by the class ID's carrier, and returns an empty string
    ''' when GetCarrierNumber finds no carrier. The matching web.config key must be present, or
    ''' ToString fails on the missing value.
    ''' </summary>
    Public Shared Function GetCarrierTrackingUrl(ByVal classId As Integer) As String
        Try
            Select Case GetCarrierNumber(classId)
                Case Carrier.USPS
                    Return WebConfigurationManager.AppSettings("USPSTrackingUrl").ToString
                Case Carrier.UPS
                    Return WebConfigurationManager.AppSettings("UPSTrackingUrl").ToString
                Case Carrier.FedEx
                    Return WebConfigurationManager.AppSettings("FedExTrackingUrl").ToString
                Case Carrier.DHL
                    Return WebConfigurationManager.AppSettings("DHLTrackingUrl").ToString
                Case Else
                    Return String.Empty
            End Select

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

End Class
