' Works out carrier-specific destination zone and country codes, USPS domestic zones and a
' package's total rate by querying the local reference tables through _localData, using the
' ship-to and ship-from fields the class holds. GetRate is the entry point that checks weight and
' destination, then stores its results in _baseRate and _totalCharge, so callers read those fields
' after it returns True. GetIntlCountryCode and GetUPSIntlSourceZone read _shipToCountry,
' _shipToZipCode, _shipFromZipCode and _shipFromState, which must be filled in first. Each lookup
' logs failures and rethrows, except GetUPSIntlSourceZone, which logs and returns an empty string.
Imports log4net

Partial Public Class CCarrier

#Region "Properties"

#End Region


#Region "Non-shared Methods"
#Region "Utilities"
    ''' <summary>
    ''' Returns the first matching code from the carrier's table, or an empty string when no row
    ''' matches or the carrier or class has no branch; for UPS, classID is compared against Carrier
    ''' members, and for FedEx, 1002 selects the Canada ground table.
    ''' </summary>
    Public Function GetIntlCountryCode(ByVal carrier As Carrier, Optional ByVal classID As Int32 = -1) As String
        Dim dt As DataTable = Nothing

        Try
            Select Case carrier
                Case Carrier.USPS
                    '  Just use the first two chars of country unless there are exceptions
                    '  First, handle the British Commonwealth exceptions....
                    Dim countryCode As String = String.Empty
                    ' _shipToCountry holds a two-letter ISO code at the front, and from index 3
                    ' onward a name that the PT and SH branches compare in upper case.
                    Select Case _shipToCountry.Substring(0, 2)
                        ' These territories are priced under the code of another country, so the
                        ' lookup below runs with the substituted ISO code, e.g. "NF" is looked up
                        ' as "AU".
                        Case "CK", "NU"
                            countryCode = "NZ"
                        Case "NF"
                            countryCode = "AU"
                        Case "MC"
                            countryCode = "FR"

                        ' Only the three listed names return here; any other text in the PT or SH
                        ' branch leaves countryCode unassigned and continues to the table lookup.
                        Case "PT"   '  Portugal or the Azores or Madeira Islands
                            Select Case _shipToCountry.ToUpper.Substring(3)
                                Case "AZORES"
                                    Return "258"
                                Case "MADEIRA ISLANDS"
                                    Return "258"
                                Case "PORTUGAL"
                                    Return "258"
                            End Select

                        Case "SH"   '   St. Helena, Tristan da Cunha, or Ascension
                            Select Case _shipToCountry.ToUpper.Substring(3)
                                Case "ST. HELENA"
                                    Return "267"
                                Case "TRISTAN DA CUNHA"
                                    Return "295"
                                Case "ASCENSION"
                                    Return "110"
                            End Select

                        Case Else   '   All other countries

                            countryCode = _shipToCountry.Substring(0, 2)

                    End Select

                    ' Doubling single quotes keeps the concatenated value inside its SQL string
                    ' literal.
                    dt = _localData.GetDataTable("SELECT USPS_Code_VC FROM Country_Codes_T WHERE [ISO_Code_VC] = '" & _
                        countryCode.Replace("'", "''") & "'")

                    ' The loop returns on its first row; with no rows it falls through to the
                    ' final Return String.Empty.
                    For Each thisRow As DataRow In dt.Rows
                        ' Just use the first one
                        Return CStr(thisRow.Item("USPS_Code_VC"))
                    Next

                Case Carrier.UPS
                    Select Case classID
                        Case Carrier.UPS_Standard
                            ' Here Mexico is told apart from every other destination, and every
                            ' non-Mexico destination is treated as Canada and keyed by postal
                            ' code.
                            If _shipToCountry.Trim.Substring(0, 2).ToUpper = "MX" Then

                                ' The origin ZIP's first five digits are compared numerically
                                ' against each row's low/high range, so "07001" becomes 7001 and
                                ' matches a row whose bounds convert to a range containing 7001.
                                dt = _localData.GetDataTable("SELECT Standard_VC FROM UPS_Mexico_Zones_T WHERE CONVERT(int," & _
                                    Convert.ToInt32(_shipFromZipCode.Substring(0, 5)).ToString & ") BETWEEN CONVERT(int,US_Origin_Zip_Low_VC) and CONVERT(int,US_Origin_Zip_High_VC)")
                                For Each thisRow As DataRow In dt.Rows
                                    Return CStr(thisRow.Item("Standard_VC"))
                                Next
                            Else
                                ' The zone column is picked per origin state, e.g. a destCode of 3
                                ' reads Standard_State_3_VC, and the destination's first three
                                ' postal characters select the row.
                                Dim destCode As Int32 = UPSOriginToCanada(_shipFromState)
                                dt = _localData.GetDataTable("SELECT Standard_State_" & destCode.ToString & _
                                  "_VC FROM UPS_Canada_Zones_T WHERE Canada_Zip_VC = '" & _
                                    _shipToZipCode.Substring(0, 3).Replace("'", "''") & "'")

                                For Each thisRow As DataRow In dt.Rows
                                    Return CStr(thisRow.Item("Standard_State_" & destCode.ToString & "_VC"))
                                Next
                            End If
                        Case Carrier.UPS_Express_to_Canada
                            dt = _localData.GetDataTable("SELECT Express_VC FROM UPS_Canada_Zones_T WHERE Canada_Zip_VC = '" & _
                                _shipToZipCode.Substring(0, 3).Replace("'", "''") & "'")

                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item("Express_VC"))
                            Next

                        Case Carrier.UPS_Express
                            Dim destColName As String = String.Empty
                            ' A Florida origin switches to the separate _FL column of
                            ' Country_Codes_T.
                            If IsFloridaOrigin(CCarrier.Carrier.UPS) Then
                                destColName = "UPS_Express_FL_VC"
                            Else
                                destColName = "UPS_Express_VC"
                            End If

                            dt = _localData.GetDataTable("SELECT " & destColName & " FROM Country_Codes_T WHERE ISO_Code_VC = '" & _
                                _shipToCountry.Substring(0, 2).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item(destColName))
                            Next

                        Case Carrier.UPS_Worldwide_Expedited
                            Dim destColName As String = String.Empty
                            ' Expedited columns depend on whether the origin ZIP falls in the east
                            ' or west range; an origin outside both returns an empty string
                            ' without querying.
                            Dim thisZone As String = GetUPSIntlSourceZone(_shipFromZipCode)
                            If thisZone = "east" Then
                                If IsFloridaOrigin(CCarrier.Carrier.UPS) Then
                                    destColName = "UPS_Expedited_East_FL_VC"
                                Else
                                    destColName = "UPS_Expedited_East_VC"
                                End If
                            ElseIf thisZone = "west" Then
                                destColName = "UPS_Expedited_West_VC"
                            End If
                            If destColName = String.Empty Then
                                Return String.Empty
                            End If

                            dt = _localData.GetDataTable("SELECT " & destColName & " FROM Country_Codes_T WHERE ISO_Code_VC = '" & _
                                _shipToCountry.Substring(0, 2).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item(destColName))
                            Next
                        Case Carrier.UPS_Worldwide_Expedited_to_Canada
                            dt = _localData.GetDataTable("SELECT Expedited_VC FROM UPS_Canada_Zones_T WHERE Canada_Zip_VC = '" & _
                             _shipToZipCode.Substring(0, 3).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item("Expedited_VC"))
                            Next

                        Case Carrier.UPS_Worldwide_Express
                            Dim destColName As String = String.Empty
                            If IsFloridaOrigin(CCarrier.Carrier.UPS) Then
                                destColName = "UPS_Express_Saver_FL_VC"
                            Else
                                destColName = "UPS_Express_Saver_VC"
                            End If

                            dt = _localData.GetDataTable("SELECT " & destColName & " FROM Country_Codes_T WHERE ISO_Code_VC = '" & _
                                _shipToCountry.Substring(0, 2).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item(destColName))
                            Next
                        Case Carrier.UPS_Worldwide_Express_Plus
                            dt = _localData.GetDataTable("SELECT UPS_Express_Plus_VC FROM Country_Codes_T WHERE ISO_Code_VC = '" & _
                                _shipToCountry.Substring(0, 2).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item("UPS_Express_Plus_VC"))
                            Next
                        Case Carrier.UPS_Worldwide_Express_to_Canada

                            dt = _localData.GetDataTable("SELECT Express_Saver_VC FROM UPS_Canada_Zones_T WHERE Canada_Zip_VC = '" & _
                             _shipToZipCode.Substring(0, 3).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item("Express_Saver_VC"))
                            Next
                    End Select

                Case Carrier.FedEx
                    ' A match here also sets _applyNorthCASurcharge from the row before returning,
                    ' so this call changes state that later rating can read.
                    If classID = 1002 And _shipToCountry.Substring(0, 2).ToUpper = "CA" Then
                        dt = _localData.GetDataTable("SELECT * FROM FedEx_Canada_Grd_Zone_T WHERE Canada_Zip_VC = '" & _
                            _shipToZipCode.Substring(0, 3).Replace("'", "''") & "'")
                        For Each thisRow As DataRow In dt.Rows
                            _applyNorthCASurcharge = CBool(thisRow.Item("Additional_Charge_BT"))
                            Return CStr(thisRow.Item("Zone_VC"))
                        Next
                    Else
                        ' For Canada outside the ground case, an air zone row is used if found;
                        ' when none matches, control falls through to the generic FedEx country
                        ' code lookup.
                        If _shipToCountry.Substring(0, 2).ToUpper = "CA" Then
                            dt = _localData.GetDataTable("SELECT * FROM FedEx_Canada_Air_Zone_T WHERE Canada_Zip_VC = '" & _
                                _shipToZipCode.Substring(0, 3).Replace("'", "''") & "'")
                            For Each thisRow As DataRow In dt.Rows
                                Return CStr(thisRow.Item("Zone_VC"))
                            Next
                        End If
                        dt = _localData.GetDataTable("SELECT FedEx_Code_VC FROM Country_Codes_T WHERE ISO_Code_VC = '" & _
                            _shipToCountry.Substring(0, 2).Replace("'", "''") & "'")

                        For Each thisRow As DataRow In dt.Rows
                            Return CStr(thisRow.Item("FedEx_Code_VC"))
                        Next
                    End If

                Case Carrier.DHL
                    dt = _localData.GetDataTable("SELECT DHL_Code_VC FROM Country_Codes_T WHERE ISO_Code_VC = '" & _
                        _shipToCountry.Substring(0, 2).Replace("'", "''") & "'")

                    For Each thisRow As DataRow In dt.Rows
                        Return CStr(thisRow.Item("DHL_Code_VC"))
                    Next

            End Select

        Catch ex As Exception
            ' The exception is logged and rethrown unchanged; the Finally block still disposes the
            ' DataTable.
            log.Error("CCarrier.GetIntlCountryCode", ex)
            Throw

        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

        Return String.Empty

    End Function

    ''' <summary>
    ''' This function will find the USPS Zone Indicator for any domestic origin/destination
    ''' NOTE: Space Zip Codes are either short or the fullzip + 4 
    ''' must first try the following, but may use the 3-digit key code from the PS machine
    '''      Origin    - 3 digits
    '''      Desination - 5 digit key
    ''' If 5 digit not found then use the 3 digit code
    '''</summary>
    '''<param name="fromZIP">Ship from zip code.</param>
    '''<param name="toZIP">Ship to zip code.</param>
    '''<returns>Integer value.</returns>
    Public Function GetUSPSZone(ByVal fromZIP As String, ByVal toZIP As String) As Integer
        ' A shipment with no Zip_To_Zone_T row returns 0 rather than throwing; callers treat 0 as
        ' not found.
        Dim dt As DataTable = Nothing
        Dim iToZip As Integer
        Dim uspsZone As Integer = 0
        Try
            log.Debug("Attempting to get USPS zone")
            ' Only the first three destination digits are parsed; a non-numeric or too-short ZIP
            ' throws, which is logged and rethrown.
            iToZip = Convert.ToInt32(toZIP.Substring(0, 3))
            ' For destinations whose prefix is 967, 968 or 995 to 999 the table is keyed by the
            ' full five-digit ZIP, e.g. "99501" gives 995 and is looked up as "99501", while
            ' "10001" gives 100 and is looked up as "100".
            If iToZip = 967 OrElse iToZip = 968 _
                OrElse iToZip >= 995 AndAlso iToZip <= 999 Then
                dt = _localData.GetDataTable("SELECT * FROM Zip_To_Zone_T WHERE Origin_Zip_VC = '" & _
                  fromZIP.Substring(0, 3).Replace("'", "''") & "' AND Destination_Zip_VC = '" & _
                  toZIP.Substring(0, 5).Replace("'", "''") & "'")
            Else
                ' Get the USPS Zone
                dt = _localData.GetDataTable("SELECT * FROM Zip_To_Zone_T WHERE Origin_Zip_VC = '" & _
                fromZIP.Substring(0, 3).Replace("'", "''") & "' AND Destination_Zip_VC = '" & _
                toZIP.Substring(0, 3).Replace("'", "''") & "'")
            End If

            ' Only the first row's USPS_SI is used.
            For Each thisRow As DataRow In dt.Rows
                uspsZone = CInt(thisRow.Item("USPS_SI"))
                Exit For
            Next

            If uspsZone > 0 Then
                ' Success is logged at Warn level, like the failure message below.
                log.Warn("Successfully retrieved USPS Zone: " & uspsZone.ToString)
            Else
                log.Warn("Unable to get USPS Zone")
            End If
            Return uspsZone

        Catch ex As Exception
            log.Error("CCarrier.GetUSPSZone", ex)
            Throw

        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' This function will return the total rate
    ''' based on the parameters set
    '''</summary>
    '''<returns>Boolean value.</returns>
    Public Function GetRate(ByVal intl As Boolean, ByVal carrier As Carrier, ByVal classID As Integer) As Boolean
        ' Returns only a success flag; the rate values are left in _baseRate and _totalCharge, and
        ' a False return may leave values from a previous call in place.
        Try
            log.Debug("Attempting to get total rate")
            ' A zero pounds and zero ounces package is rejected before any state is changed.
            If _wtLbs = 0 And _wtOzs = 0 Then
                Return False
            Else
                ' _intl is recorded before the lookups below, so methods they call can read which
                ' kind of shipment is being rated.
                Me._msg = String.Empty
                Me._intl = intl
                ' Make sure this is an international ship to country
                If Not intl Then
                    ' Domestic rating is refused when the ship-to country is not allowed for
                    ' domestic service with this carrier.
                    If Not (IsAvailableForDomesticShipping(carrier, _shipToCountry)) Then
                        log.Warn("ShipToCountry NOT available for domestic shipping")
                        Return False
                    End If
                End If
                ' Make sure package is not over weight limits
                If intl And carrier = CCarrier.Carrier.USPS Then
                    If IsOverWeightForIntlUSPS(classID) Then
                        Return False
                    End If
                Else
                    If IsOverweight(classID) Then
                        Return False
                    End If
                End If
                If intl Then
                    ' _baseRate is assigned before the total-rate call runs, and a zero base rate
                    ' ends the attempt as a failure.
                    _baseRate = GetIntlBaseRate(carrier, classID)
                    If _baseRate = 0 Then
                        log.Warn("Unable to get base rate")
                        Return False
                    Else
                        _totalCharge = GetIntlTotalRate(carrier, classID)
                    End If
                Else
                    _baseRate = GetDomesticBaseRate(carrier, classID)
                    If _baseRate = 0 Then
                        log.Warn("Unable to get base rate")
                        Return False
                    End If

                    log.Debug("Successfully retrieved base rate")
                    _totalCharge = GetDomesticTotalRate(carrier, classID)
                End If
                ' A zero total is also treated as failure, so True means both a nonzero base rate
                ' and a nonzero total were found.
                If _totalCharge = 0 Then
                    log.Warn("Return ZERO total rate")
                    Return False
                End If
            End If
            log.Debug("Successfully retrieved total rate")
            Return True

        Catch ex As Exception
            log.Error("CCarrier.GetRate", ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Classifies an origin by its first three ZIP digits into "east", "west" or an empty string;
    ''' the Select takes the first matching Case, so 500 to 549 is east and only 550 to 599 is west.
    ''' </summary>
    Public Function GetUPSIntlSourceZone(ByVal shipFromZIP As String) As String
        Try
            ' Example: "53703" gives 537 and returns "east", "55401" gives 554 and returns "west",
            ' and a prefix such as 969 or 001 matches neither list and returns an empty string.
            Select Case Convert.ToInt32(shipFromZIP.Substring(0, 3))
                Case 4, 10 To 385, 400 To 549, 600 To 659
                    Return "east"
                Case 386 To 399, 500 To 599, 660 To 966, 967, 968, 970 To 994, 995 To 999
                    Return "west"
                Case Else
                    Return String.Empty
            End Select

        Catch ex As Exception
            ' A non-numeric or short ZIP is logged and mapped to an empty string instead of being
            ' rethrown, which callers see as no zone.
            log.Error("CCarrier.SetUPSIntlSourceZone", ex)
            Return String.Empty
        End Try
    End Function
#End Region

#End Region

End Class
