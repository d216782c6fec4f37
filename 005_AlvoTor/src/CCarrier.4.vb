' Prepares the carrier data used when rating a shipment. It maps a ship-from state to a numbered
' UPS origin region for Canada, checks Florida origin zip codes against per-carrier tables, and
' fills instance fields with USPS domestic and international base rates for the best way calendar.
' It also loads the fee, carrier class, best way and custom carrier tables into shared fields.
' Every method reads instance state such as the ship-from and ship-to zip codes, the weight in
' pounds and ounces, the user name and the rate-table flags, so callers must set those first.
' Database reads all go through _localData.
#Region "Imports Statements"
Imports System.Data.SqlClient
Imports System.Text
Imports AlvoTor.CommonCode
Imports MOS.COM
Imports MOSErrorHandling
imports MOSUSPSRates
#End Region

Partial Public Class CCarrier

#Region " Public Methods "
#Region " General Methods "

    ''' <summary>
    ''' Determines the UPS origin region for a shipment to Canada from the state the package ships from.
    ''' </summary>
    ''' <param name="shipFromState">State that package originates.</param>
    ''' <returns>Integer value representing UPS origin, 0 for none</returns>
    ''' <remarks></remarks>
    Public Function UPSOriginToCanada(ByVal shipFromState As String) As Integer

        ' The function name serves as the return variable. A state that matches none of the cases
        ' falls out of the Select and returns this 0, as AK or HI do.
        UPSOriginToCanada = 0 'Initialize to None

        Try
            ' Only the first two characters after trimming are compared, without regard to case,
            ' so "ny " and "NYC" both give region 1. A trimmed value shorter than two characters
            ' makes Substring throw, and so does a Nothing argument; both go to the Catch and
            ' return 0.
            Select Case shipFromState.Trim.Substring(0, 2).ToUpper()
                ' Each state code appears in exactly one list, so the order of the cases does not
                ' affect the result. Region numbers run from 1 to 10.
                Case "CT", _
                     "DC", _
                     "DE", _
                     "MA", _
                     "MD", _
                     "ME", _
                     "NH", _
                     "NJ", _
                     "NY", _
                     "PA", _
                     "RI", _
                     "VT", _
                     "WV"
                    Return 1 'New Jersey / Delaware
                Case "AZ", _
                     "CA", _
                     "NV", _
                     "UT"
                    Return 2 'California
                Case "IL", _
                     "IN", _
                     "KY"
                    Return 3 'Kentucky
                Case "IA", _
                     "MN", _
                     "WI"
                    Return 4 'Minnesota
                Case "MI", _
                     "OH"
                    Return 5 'Ohio
                Case "CO", _
                     "MT", _
                     "WY"
                    Return 6 'Colorado
                Case "ID", _
                     "OR", _
                     "WA"
                    Return 7 'Oregon
                Case "ND", _
                     "NE", _
                     "SD"
                    Return 8 'South Dakota
                Case "NM", _
                     "TX"
                    Return 9 'Texas
                Case "AL", _
                     "AR", _
                     "FL", _
                     "GA", _
                     "KS", _
                     "LA", _
                     "MO", _
                     "MS", _
                     "NC", _
                     "OK", _
                     "SC", _
                     "TN", _
                     "VA"
                    Return 10 ' Atlanta
            End Select
        Catch e As Exception
            ' The error is logged but not rethrown, so a caller cannot tell a bad argument from an
            ' unlisted state; both give 0.
            log.Error("CCarrier.UPSOriginToCanada", e)
            UPSOriginToCanada = 0 'Set to none
        End Try

    End Function

    ''' <summary>
    ''' Determines whether the ship-from zip code is a Florida origin for the given carrier.
    ''' </summary>
    ''' <param name="car">Carrier to check</param>
    ''' <returns>Boolean denoting is a florida origin</returns>
    ''' <remarks></remarks>
    Public Function IsFloridaOrigin(ByVal car As Carrier) As Boolean

        ' Starts as Nothing so the Finally block can tell whether a reader was ever opened.
        Dim carReader As DataTableReader = Nothing

        Try
            ' Only UPS and DHL have a Florida zip table. For any other carrier, carReader stays
            ' Nothing, reading HasRows throws, and the Catch returns False.
            Select Case car
                Case Carrier.UPS
                    ' Only the first five characters of the ship-from zip are matched, so a ZIP+4
                    ' such as 32801-1234 is looked up as 32801. Single quotes are doubled before
                    ' the value goes into the SQL literal. A zip shorter than five characters
                    ' throws, which gives False.
                    carReader = _localData.GetDataTableReader("SELECT FL_Zip_Codes_VC FROM UPS_FL_Origin_Zip_Codes_T WHERE FL_Zip_Codes_VC = '" & _shipFromZipCode.Substring(0, 5).Replace("'", "''") & "'")
                Case Carrier.DHL
                    carReader = _localData.GetDataTableReader("SELECT FL_Zip_Codes_VC FROM DHL_FL_Origin_Zip_Codes_T WHERE FL_Zip_Codes_VC = '" & _shipFromZipCode.Substring(0, 5).Replace("'", "''") & "'")
            End Select

            'Return results of query.
            IsFloridaOrigin = carReader.HasRows

        Catch ex As Exception
            ' Any failure is logged and reported as "not a Florida origin" rather than passed on
            ' to the caller.
            log.Error("CCarrier.IsFloridaOrigin", ex)
            IsFloridaOrigin = False
        Finally
            ' The reader is closed on success and on failure alike, so the connection behind it is
            ' released either way.
            If Not carReader Is Nothing Then
                carReader.Close()
                carReader = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Loads the USPS zone key file tables for domestic shipments used for best way widget
    ''' </summary>
    ''' <remarks></remarks>
    Public Function LoadUSPSDomRatesForCalendar() As Boolean

        Dim cZone As Integer = 0
        Dim carsTable As DataTable = Nothing
        Dim uspsDomestic As CDomestic = Nothing
        Dim qrybuilder As StringBuilder

        Try
            ' The zone is computed once from the ship-from and ship-to zip codes. It is then
            ' reused for every class below that prices by zone.
            log.Debug("Loading USPS rates for best way calendar")
            ' Gets the zone.
            cZone = GetUSPSZone(_shipFromZipCode, _shipToZipCode)

            'Instantiate the class
            uspsDomestic = New CDomestic(_uspsXMLFileDir)


            'Select carriers and class to work with
            qrybuilder = New StringBuilder

            log.Debug("Building query string to get available usps classes for best way")
            ' Only carriers flagged for best way are candidates. The optional profile filter and
            ' the USPS class condition are both added with AND.
            qrybuilder.Append("SELECT Carrier_ID FROM Carrier_Data_T WHERE Carrier_Data_T.BestWay_BT = 1")
            ' When a carrier profile is active, rows are further limited to the carriers in the
            ' current user's profile. Quotes in the user name are doubled for the SQL literal.
            If _carrierProfile Then
                qrybuilder.Append(" AND Carrier_ID IN (SELECT Carrier_ID FROM vwProfileCarrierByUser WHERE User_Name_VC = '" & Replace(_userName, "'", "''") & "')")
            End If
            qrybuilder.Append(" AND (")
            ' The condition returned here is wrapped in parentheses, so any OR terms inside it
            ' stay joined by AND to the best way and profile filters.
            qrybuilder.Append(GetUSPSDomesticClassesQuery())
            qrybuilder.Append(")")

            carsTable = _localData.GetDataTable(qrybuilder.ToString)

            log.Debug("Loading USPS rates from DLL")
            With uspsDomestic
                For Each row As DataRow In carsTable.Rows
                    ' Each returned Carrier_ID stores its base rate in its own field. IDs with no
                    ' case are ignored. Fields for classes that the query does not return are not
                    ' reset, so they keep whatever value they held before.
                    Select Case row("Carrier_ID")
                        Case 2000
                            ' The parentheses around _wtLbs pass it by value, so GetBaseRate
                            ' cannot change the field even if its parameter is ByRef. Weight-based
                            ' classes pass pounds, ounces and the computed zone, with zeros for
                            ' the two zip arguments.
                            _uspsFirstClassLtr = .GetBaseRate(2000, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2003
                            _uspsFirstClassFlat = .GetBaseRate(2003, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2004
                            _uspsFirstClass = .GetBaseRate(2004, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2008
                            _uspsFirstClassMixed = .GetBaseRate(2008, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2050 'Flat-Rate Envelope
                            ' Fixed-price items use a fixed weight of 1 lb 0 oz instead of the
                            ' shipment weight. This case passes zone 1, 2052 and 2054 pass zone 0,
                            ' and 2053 passes the computed zone.
                            _uspsFlatEnvelope = .GetBaseRate(2050, 1, 0, "RATEUSER", 0, 0, 1, "")
                        Case 2051
                            _uspsPriority = .GetBaseRate(2051, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2052 'Flat-Rate Padded Envelope
                            _uspsFlatbox = .GetBaseRate(2052, 1, 0, "RATEUSER", 0, 0, 0, "")
                        Case 2053 'Large Flat-Rate Box.
                            _uspsLrgFlatbox = .GetBaseRate(2053, 1, 0, "RATEUSER", 0, 0, cZone, "")
                        Case 2054
                            _uspsSmallFlatbox = .GetBaseRate(2054, 1, 0, "RATEUSER", 0, 0, 0, "")
                        Case 2160
                            _uspsExpress = .GetBaseRate(2160, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2163 'Express Mail Flat-Rate Envelope
                            _uspsExpFlatEnv = .GetBaseRate(2163, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2200
                            _uspsExpLegalFlatEnv = .GetBaseRate(2200, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2440
                            ' 2440 is the only class that passes the first three digits of each
                            ' zip, so 90210 is sent as 902. A non-numeric prefix makes
                            ' Convert.ToInt32 throw, which aborts the whole load after the earlier
                            ' fields have already been written.
                            _uspsParcelPost = .GetBaseRate(2440, (_wtLbs), _wtOzs, "RATEUSER", Convert.ToInt32(_shipFromZipCode.Substring(0, 3)), Convert.ToInt32(_shipToZipCode.Substring(0, 3)), cZone, "")
                        Case 2473
                            _uspsBPMSinglePcParcel = .GetBaseRate(2473, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, cZone, "")
                        Case 2510
                            ' 2510 and 2520 use the shipment weight but pass zone 0 instead of the
                            ' computed zone.
                            _uspsMedia = .GetBaseRate(2510, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, 0, "")
                        Case 2520
                            _uspsLibrary = .GetBaseRate(2520, (_wtLbs), _wtOzs, "RATEUSER", 0, 0, 0, "")
                    End Select
                Next 'End For Loop.
            End With
            log.Debug("Finished loading USPS rates for best way calendar")
            ' The function either returns True here or throws. The Catch rethrows, so False is
            ' never returned.
            LoadUSPSDomRatesForCalendar = True
        Catch ex As Exception
            log.Error("CCarrier.LoadUSPSDomRatesForCalendar", ex)
            Throw
        Finally
            ' The classes table is disposed on both paths. Rate fields set before a failure keep
            ' their new values.
            uspsDomestic = Nothing
            If Not (carsTable Is Nothing) Then
                carsTable.Dispose()
                carsTable = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads the USPS zone key file tables for international shipments used for best way widget
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadUSPSIntlRatesForCalendar()

        Dim carsTable As DataTable = Nothing
        Dim uspsIntl As CInternational = Nothing
        Dim qrybuilder As StringBuilder

        Try
            ' The ship-to country is converted to the USPS country code. That code must be
            ' numeric, because the next line converts it to an Integer; a non-numeric code throws
            ' and is rethrown.
            Dim countryCode As String = GetIntlCountryCode(Carrier.USPS, _shipToCountry)

            uspsIntl = New CInternational(_uspsXMLFileDir)
            ' The country file is read before the loop, which then calls ServiceAvailable,
            ' RateGroup and GetBaseRate on this same instance.
            uspsIntl.ReadIntlCntyFile(Convert.ToInt32(countryCode))

            'Select carriers and class to work with
            qrybuilder = New StringBuilder

            log.Debug("Building query string to get available USPS Intl classes for best way")
            qrybuilder.Append("SELECT Carrier_ID FROM Carrier_Data_T WHERE Carrier_Data_T.BestWay_BT = 1")
            If _carrierProfile Then
                qrybuilder.Append(" AND Carrier_ID IN (SELECT Carrier_ID FROM vwProfileCarrierByUser WHERE User_Name_VC = '" & Replace(_userName, "'", "''") & "')")
            End If
            ' Limits the rows to the same ten international class IDs that the Select Case below
            ' assigns.
            qrybuilder.Append(" AND (Carrier_ID = 2535 OR Carrier_ID = 2536 OR Carrier_ID = 2580 OR Carrier_ID = 2581 OR Carrier_ID = 2584 OR Carrier_ID = 2585 OR Carrier_ID = 2587 OR Carrier_ID = 2588 OR Carrier_ID = 2593 OR Carrier_ID = 2600)")

            carsTable = _localData.GetDataTable(qrybuilder.ToString)

            log.Debug("Loading USPS Intl rates from DLL")
            carsTable = _localData.GetDataTable(qrybuilder.ToString)

            log.Debug("Loading USPS Intl rates from DLL")
            With uspsIntl
                For Each carRow As DataRow In carsTable.Rows

                    ' Classes that are not available for the destination are skipped, and their
                    ' fields keep their previous values.
                    If .ServiceAvailable(carRow("Carrier_ID")) Then
                        ' The rate is computed once, before the Select, using the class's rate
                        ' group for the loaded country. Each case then only copies it into its
                        ' field.
                        Dim baseRate As Decimal = .GetBaseRate(carRow("Carrier_ID"), (_wtLbs), _wtOzs, .RateGroup(carRow("Carrier_ID")), "RATEUSER", "")
                        Select Case carRow("Carrier_ID")
                            Case 2535
                                _uspsFirstFlatIntl = baseRate
                            Case 2536
                                _uspsFirstParcelIntl = baseRate
                            Case 2580
                                _uspsExpressIntl = baseRate
                            Case 2581
                                _uspsExpressFlatEnvIntl = baseRate
                            Case 2584
                                _uspsPriorityIntl = baseRate
                            Case 2585
                                _uspsPriorFlatEnvIntl = baseRate
                            Case 2587
                                _uspsPriorFlatBoxIntl = baseRate
                            Case 2588
                                _uspsPriorLrgFlatBoxIntl = baseRate
                            Case 2593
                                _uspsPriorSmlFlatBoxIntl = baseRate
                            Case 2600
                                _uspsGlobalExpress = baseRate
                        End Select
                    End If

                Next 'End For Loop
            End With
            log.Debug("Finished loading USPS Intl rates for best way calendar")

        Catch ex As Exception
            log.Error("CCarrier.LoadUSPSIntlRatesForCalendar", ex)
            ' The error is logged and rethrown, so the caller sees the failure after the Finally
            ' block has run.
            Throw
        Finally
            uspsIntl = Nothing
            If Not (carsTable Is Nothing) Then
                carsTable.Dispose()
                carsTable = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Loads the fees datatable
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCarrierFees()

        ' The shipper id is read from the current web session and becomes part of the custom fee
        ' table name. For example, shipper 42 with UPS custom rates reads UPS_Custom_Fees_42_T.
        Dim shipperId As Integer = System.Web.HttpContext.Current.Session("ShipperId")

        Try
            ' For each carrier, a custom-rates flag chooses the shipper's own fee table over a
            ' book table. UPS and FedEx then pick one of two book tables based on
            ' _jan2010RateTables, while DHL has a single book table.
            log.Debug("Attempting to load Carrier Fees datatables")
            'The below tables occasionally get updated by the table resync cron.pl file.  So we want them to actually be pulling from the actual table and not a copy.
            If _useUPSCustomRates Then
                _upsFees = _localData.GetDataTable(String.Format("SELECT * FROM UPS_Custom_Fees_{0}_T", shipperId))
            Else
                If _jan2010RateTables Then
                    _upsFees = _localData.GetDataTable("SELECT * FROM JAN2010_UPS_Book_Fees_T")
                Else
                    _upsFees = _localData.GetDataTable("SELECT * FROM UPS_Book_Fees_T")
                End If
            End If
            If _useFedExCustomRates Then
                _fedexFees = _localData.GetDataTable(String.Format("SELECT * FROM FedEx_Custom_Fees_{0}_T", shipperId))
            Else
                If _jan2010RateTables Then
                    _fedexFees = _localData.GetDataTable("SELECT * FROM JAN2010_FedEx_Book_Fees_T")
                Else
                    _fedexFees = _localData.GetDataTable("SELECT * FROM FedEx_Book_Fees_T")
                End If
            End If
            If _useDHLCustomRates Then
                _dhlFees = _localData.GetDataTable(String.Format("SELECT * FROM DHL_Custom_Fees_{0}_T", shipperId))
            Else
                _dhlFees = _localData.GetDataTable("SELECT * FROM DHL_Book_Fees_T")
            End If
        Catch ex As Exception
            log.Error("CCarrier.LoadCarrierFees", ex)
            ' Any failed table load is logged and rethrown, so fee fields loaded earlier in this
            ' method stay set while the later ones keep their old values.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads the Carrier Class info datatables
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCarrierClassInfo()

        Dim qrybuilder As StringBuilder = Nothing

        Try
            log.Debug("Attempting to load Carrier Class info datatable")
            qrybuilder = New StringBuilder
            With qrybuilder
                ' Carrier_ID is cast to VARCHAR, so the resulting column holds text. The LEFT
                ' JOINs keep carriers that have no info or fee row: ISNULL turns a missing fuel
                ' surcharge or custom-rate flag into 0, while a missing MaxWeight stays NULL.
                .Append("SELECT CAST(Carrier_Data_T.Carrier_ID AS VARCHAR) AS Carrier_ID, Carrier_Data_T.Carrier_VC, Carrier_Data_T.Class_VC, ISNULL(Carrier_User_Fees_0_T.FuelSurcharge_FL,0) AS FuelSurcharge_FL, ISNULL(Carrier_User_Fees_0_T.Use_Custom_Rates_BT,0) AS Use_Custom_Rates_BT, Carrier_Info_T.MaxWeight AS MaxWeight_Ozs_FL, Carrier_Data_T.BestWay_BT")
                .Append(" FROM Carrier_Data_T")
                .Append(" LEFT OUTER JOIN Carrier_Info_T ON Carrier_Data_T.Carrier_ID = Carrier_Info_T.CarrierNumber")
                ' The fee join always uses the fixed table Carrier_User_Fees_0_T, not a
                ' per-shipper table.
                .Append(" LEFT OUTER JOIN Carrier_User_Fees_0_T ON Carrier_Data_T.Carrier_ID = Carrier_User_Fees_0_T.Carrier_ID")
                ' _intl selects one of two fixed ID lists. Every term is joined with OR, so no
                ' other condition narrows the rows.
                If _intl Then
                    .Append(" WHERE Carrier_Data_T.Carrier_ID = 2535 OR Carrier_Data_T.Carrier_ID = 2536 OR Carrier_Data_T.Carrier_ID = 2580 OR Carrier_Data_T.Carrier_ID = 2581 OR Carrier_Data_T.Carrier_ID = 2584 OR Carrier_Data_T.Carrier_ID = 2585 OR Carrier_Data_T.Carrier_ID = 2587 OR Carrier_Data_T.Carrier_ID = 2588 OR Carrier_Data_T.Carrier_ID = 2593 OR Carrier_Data_T.Carrier_ID = 2600")
                    .Append(" OR Carrier_Data_T.Carrier_ID = 4 OR Carrier_Data_T.Carrier_ID = 5 OR Carrier_Data_T.Carrier_ID = 7 OR Carrier_Data_T.Carrier_ID = 18 OR Carrier_Data_T.Carrier_ID = 19 OR Carrier_Data_T.Carrier_ID = 21 OR Carrier_Data_T.Carrier_ID = 22 OR Carrier_Data_T.Carrier_ID = 23")
                    .Append(" OR Carrier_Data_T.Carrier_ID = 1002 OR Carrier_Data_T.Carrier_ID = 3010 OR Carrier_Data_T.Carrier_ID = 3011 OR Carrier_Data_T.Carrier_ID = 3012")
                    .Append(" OR Carrier_Data_T.Carrier_ID = 8000 OR Carrier_Data_T.Carrier_ID = 8001")
                Else
                    .Append(" WHERE Carrier_Data_T.Carrier_ID = 2004 OR Carrier_Data_T.Carrier_ID = 2050 OR Carrier_Data_T.Carrier_ID = 2051 OR Carrier_Data_T.Carrier_ID = 2052 OR Carrier_Data_T.Carrier_ID = 2053 OR Carrier_Data_T.Carrier_ID = 2054 OR Carrier_Data_T.Carrier_ID = 2160 OR Carrier_Data_T.Carrier_ID = 2440 OR Carrier_Data_T.Carrier_ID = 2450 OR Carrier_Data_T.Carrier_ID = 2510 OR Carrier_Data_T.Carrier_ID = 2520 OR Carrier_Data_T.Carrier_ID = 2473")
                    .Append(" OR Carrier_Data_T.Carrier_ID = 0 OR Carrier_Data_T.Carrier_ID = 11 OR Carrier_Data_T.Carrier_ID = 3 OR Carrier_Data_T.Carrier_ID = 14 OR Carrier_Data_T.Carrier_ID = 1 OR Carrier_Data_T.Carrier_ID = 20 OR Carrier_Data_T.Carrier_ID = 16 OR Carrier_Data_T.Carrier_ID = 9 OR Carrier_Data_T.Carrier_ID = 15 OR Carrier_Data_T.Carrier_ID = 2")
                    .Append(" OR Carrier_Data_T.Carrier_ID = 3005 OR Carrier_Data_T.Carrier_ID = 3006 OR Carrier_Data_T.Carrier_ID = 3007 OR Carrier_Data_T.Carrier_ID = 3008 OR Carrier_Data_T.Carrier_ID = 3009 OR Carrier_Data_T.Carrier_ID = 1000 OR Carrier_Data_T.Carrier_ID = 1001 OR Carrier_Data_T.Carrier_ID = 3000  OR Carrier_Data_T.Carrier_ID = 3001 OR Carrier_Data_T.Carrier_ID = 3002 OR Carrier_Data_T.Carrier_ID = 3003 OR Carrier_Data_T.Carrier_ID = 3004 OR Carrier_Data_T.Carrier_ID = 3030 OR Carrier_Data_T.Carrier_ID = 3031 OR Carrier_Data_T.Carrier_ID = 3032 OR Carrier_Data_T.Carrier_ID = 3033 ")
                    .Append(" OR Carrier_Data_T.Carrier_ID = 9002 OR Carrier_Data_T.Carrier_ID = 9003 OR Carrier_Data_T.Carrier_ID = 9004 OR Carrier_Data_T.Carrier_ID = 9005 OR Carrier_Data_T.Carrier_ID = 9008")
                End If
            End With
            _carrierClassTable = _localData.GetDataTable(qrybuilder.ToString)
            ' The table is named CarrierClass, and that name is what appears if it is placed in a
            ' DataSet or written as XML.
            _carrierClassTable.TableName = "CarrierClass"

        Catch ex As Exception
            log.Error("CCarrier.LoadCarrierClassInfo", ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Loads the Best Way info datatables
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadBestWayInfo()

        Dim ds As DataSet = Nothing
        Dim bwTable As DataTable = Nothing
        Dim rdr As DataView = Nothing
        Dim relation As DataRelation = Nothing
        Dim qrybuilder As StringBuilder = Nothing

        Try
            log.Debug("Attempting to load Best Way info datatable")
            ds = New DataSet
            ' Best way data comes from the XML file at _xmlFilePath, not from the database. Only
            ' the first table read from the file is kept.
            ds.ReadXml(_xmlFilePath)

            ' A copy is kept because the DataSet is disposed in the Finally block. The copied
            ' table belongs to no DataSet.
            _bestWayTable = ds.Tables(0).Copy

        Catch ex As Exception
            log.Error("CCarrier.LoadBestWayInfo", ex)
            Throw
        Finally
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads the custom carrier table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadCustomCarrierInfo()

        Try
            ' Only enabled custom carriers are loaded, with their key, name and logo columns.
            ' Unlike the other loaders, this one rethrows exceptions unchanged without logging
            ' them.
            _customCarrierTable = _localData.GetDataTable("SELECT FKey_ID, Carrier_Name_VC, Logo_IG FROM Custom_Carrier_Settings_T WHERE Enabled_Carrier_BT = 1")
            _customCarrierTable.TableName = "CustomCarrier"
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region
#End Region

End Class
