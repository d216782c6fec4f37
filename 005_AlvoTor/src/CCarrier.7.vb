' Turns carrier charge class IDs into display text (weight limit, delivery time, logo URL), loads
' Saturday pickup and delivery fees, checks Saturday eligibility by class, builds Carrier_ID
' condition strings for each carrier, and picks the carrier-specific base rate. The lookups read
' tables held on the instance (_bestWayTable, _carrierClassTable, _customCarrierClassTable and the
' UPS, FedEx and DHL fee tables), so those must be filled before these methods are called. When a
' table is Nothing or has no matching row, the lookups fall back to fixed text such as "Not
' Avail", "200 lbs." or the default logo path. Weight and delivery lookups use only the first row
' that matches the Carrier_ID.
Imports System.Web

Partial Public Class CCarrier

#Region "Objects and Variables"

  'carrier class tables

#End Region

  ''' <summary>
  ''' Gets a weight limit statement for a specified carrier charge class
  ''' </summary>
  Public Function GetClassWeightLimit(ByVal classID As Integer) As String
    Dim oClasses() As DataRow = Nothing
    Dim oClass As DataRow = Nothing
    Try
      ' Class -1 returns "No Limit" at once. IDs 6000–6119 are read from the custom carrier table.
      ' Any other ID is looked up by Carrier_ID in the best-way table for envelopes, or in the
      ' carrier class table for other packages.
      Select Case classID
        Case -1
          Return "No Limit"
        Case 6000 To 6119 ' UPS (Freight)
          Return GetCustomCarrierClassWeightLimit(classID)

        Case Else
          If _packageType = ShipmentType.CarrierEnvelope Then
            If _bestWayTable IsNot Nothing Then

              oClasses = _bestWayTable.Select("Carrier_ID = '" & classID & "'")
              ' Every integer falls into one of the branches below, so only the first matching row
              ' is ever read. For example, 8 gives "8 ozs.", 16 gives "1 lb." and 40 gives "2.5
              ' lbs.".
              For i = 0 To oClasses.Length - 1
                oClass = oClasses(i)
                Dim intMaxWeightOzs As Integer = _
                  System.Convert.ToInt32(oClass("Letter_MaxWeight_Ozs_FL"))
                If intMaxWeightOzs = -1 Then
                  Return "No Limit"
                ElseIf intMaxWeightOzs < 16 Then
                  Return CStr(oClass("Letter_MaxWeight_Ozs_FL")) & " ozs."
                ElseIf intMaxWeightOzs = 16 Then
                  Return "1 lb."
                ElseIf intMaxWeightOzs > 16 Then
                  ' The division uses the raw column value and not the Integer, so a fractional
                  ' result is kept. For example, 24 ounces gives "1.5 lbs.".
                  Return CStr(oClass("Letter_MaxWeight_Ozs_FL") / 16) & " lbs."
                End If
              Next

            End If
          Else

            If _carrierClassTable IsNot Nothing Then
              Dim tmpClasses() As DataRow = _carrierClassTable.Select("Carrier_ID = '" & classID & "'")
              For i = 0 To tmpClasses.Length - 1
                oClass = tmpClasses(i)
                ' MaxWeight_Ozs_FL holds ounces, so it is divided by 16 and always shown in
                ' pounds. For example, 32 gives "2 lbs." and 8 gives "0.5 lbs.".
                Return CStr(oClass("MaxWeight_Ozs_FL") / 16) & " lbs."
              Next
            End If

          End If

      End Select

      ' Reached when the table is Nothing or no row matches the Carrier_ID.
      Return "Not Avail"

    Catch ex As Exception
      Throw ex
    Finally
      If Not oClasses Is Nothing Then
        oClasses = Nothing
      End If
      If Not oClass Is Nothing Then
        oClass = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' The class ID is mapped by TranslateCustomCarrierToClassFKeyID to an FKey_ID. The first row
  ''' with a non-zero Weight_Limit_FL decides the text, and rows where Val gives 0 (zero or
  ''' non-numeric) are skipped.
  ''' </summary>
  Private Function GetCustomCarrierClassWeightLimit(ByVal ccClassID As Object) As String
    Dim dr() As DataRow = Nothing
    Dim drCustomCarrier As DataRow = Nothing
    Try
      If Me._customCarrierClassTable IsNot Nothing Then
        dr = Me._customCarrierClassTable.Select("FKey_ID = '" & TranslateCustomCarrierToClassFKeyID(ccClassID) & "'")
        For Each drCustomCarrier In dr
          If Val(drCustomCarrier("Weight_Limit_FL")) <> 0 Then
            If Val(drCustomCarrier("Wt_Lbs_Ozs_SI")) = 0 Then ' weight is lbs
              If Val(drCustomCarrier("Weight_Limit_FL")) = 1 Then
                ' For pounds, the column value is printed as stored. Exactly 1 gets the singular
                ' "lb.".
                Return drCustomCarrier("Weight_Limit_FL") & " lb."
              Else
                Return drCustomCarrier("Weight_Limit_FL") & " lbs."
              End If
            Else ' weight is ozs
              ' For ounces, the value is converted to pounds first. For example, 16 gives "1 lb."
              ' and 40 gives "2.5 lbs.".
              If Val(drCustomCarrier("Weight_Limit_FL")) / 16 = 1 Then
                Return Val(drCustomCarrier("Weight_Limit_FL")) / 16 & " lb."
              Else
                Return Val(drCustomCarrier("Weight_Limit_FL")) / 16 & " lbs."
              End If

            End If
          End If
        Next
      End If

      ' Default when there is no custom table or no row has a non-zero limit.
      Return "200 lbs."

    Catch ex As Exception
      Throw ex
    Finally
      If Not dr Is Nothing Then
        dr = Nothing
      End If
      If Not drCustomCarrier Is Nothing Then
        drCustomCarrier = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Gets a delivery time statement for a specified carrier charge class
  ''' </summary>
  Public Function GetClassDeliveryTime(ByVal classID As Integer, Optional ByVal saturdayDelivery As Boolean = False) As String
    Dim oClass As DataRow = Nothing
    Try
      ' -1 gives an empty string here, not "No Limit". UPS air classes get their commit time from
      ' GetUPSAirCommitTime, which takes the residential flag and Saturday option into account.
      ' The custom UPS Freight range gets fixed text. Any other class takes Deliver_Time_VC from
      ' the first matching best-way row.
      Select Case classID
        Case -1
          Return ""
        Case 1, 3, 11, 14, 16, 20
          Return GetUPSAirCommitTime(classID, _residentialFlag, saturdayDelivery)

        Case 6000 To 6119
          '6000-6119 series are custom carrier class for UPS Freight
          Return "End of Day"

        Case Else
          If _bestWayTable IsNot Nothing Then

            Dim oClasses() As DataRow = _bestWayTable.Select("Carrier_ID = '" & classID & "'")
            For i = 0 To oClasses.Length - 1
              oClass = oClasses(i)
              Return oClass("Deliver_Time_VC")
            Next

          End If
      End Select

      Return "Not Avail"
    Catch ex As Exception
      Throw
    Finally
      If Not oClass Is Nothing Then
        oClass = Nothing
      End If
    End Try
  End Function

  Public Function GetCarrierLogoURL(ByVal classID As Integer) As String
    Dim BestWayDefaultLogoURL As String = "~/Images/BestWayLogo.JPG"
    Dim tmpURL As String
    Dim oClass As DataRow
    Try
      ' The first matching row's Carrier_URL_VC is used. Exit Try jumps past the default
      ' assignment, so the default applies only when there is no table or no match. Errors are
      ' logged and also give the default.
      If Me._bestWayTable IsNot Nothing Then
        Dim oClasses() As DataRow = _
          Me._bestWayTable.Select("Carrier_ID = '" & classID & "'")
        For Each oClass In oClasses
          tmpURL = oClass("Carrier_URL_VC")
          Exit Try
        Next
      End If

      tmpURL = BestWayDefaultLogoURL

    Catch ex As Exception
      log.Error("CCarrier.GetCarrierLogoURL", ex)
      tmpURL = BestWayDefaultLogoURL
    End Try

    Return tmpURL
  End Function

  ''' <summary>
  ''' Copies the Saturday delivery fee from the first row of the chosen carrier's fee table into
  ''' that carrier's field and returns True. An empty table or an unlisted carrier returns False.
  ''' After a logged exception, the function returns the Boolean default, False.
  ''' </summary>
  Public Function LoadSaturdayDeliveryFee(ByVal carrier As CCarrier.Carrier) As Boolean
    Dim oFees As DataRow
    Try
      Select Case carrier
        Case CCarrier.Carrier.UPS
          For Each oFees In Me._upsFees.Rows
            Me._upsSatDeliveryFee = oFees("Saturday_Delivery_MN")
            Return True
          Next
        Case CCarrier.Carrier.FedEx
          For Each oFees In Me._fedexFees.Rows
            Me._fedexSatDeliveryFee = oFees("Air_Saturday_Deliv_MN")
            Return True
          Next
        Case CCarrier.Carrier.DHL
          For Each oFees In Me._dhlFees.Rows
            Me._dhlSatDeliveryFee = oFees("Saturday_Delivery_Fee_MN")
            Return True
          Next
      End Select

      Return False
    Catch ex As Exception
      log.Error("CCarrier.LoadSaturdayDeliveryFee", ex)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as LoadSaturdayDeliveryFee, but reads each carrier's Saturday pickup column into
  ''' the pickup fee fields.
  ''' </summary>
  Public Function LoadSaturdayPickupFee(ByVal carrier As CCarrier.Carrier) As Boolean
    Dim oFees As DataRow
    Try
      Select Case carrier
        Case CCarrier.Carrier.UPS
          For Each oFees In Me._upsFees.Rows
            Me._upsSatPickupFee = oFees("Saturday_Pickup_MN")
            Return True
          Next
        Case CCarrier.Carrier.FedEx
          For Each oFees In Me._fedexFees.Rows
            Me._fedexSatPickupFee = oFees("Air_Saturday_Pickup_MN")
            Return True
          Next
        Case CCarrier.Carrier.DHL
          For Each oFees In Me._dhlFees.Rows
            Me._dhlSatPickupFee = oFees("Saturday_Pickup_Fee_MN")
            Return True
          Next
      End Select

      Return False
    Catch ex As Exception
      log.Error("CCarrier.LoadSaturdayPickupFee", ex)
    End Try
  End Function

  Private Function IsAvailableForSaturdayShipDateWithFee(ByVal classID As Integer) As Boolean
    Try
      ' With FirstDayOfWeek.Monday, Monday is 1, so 6 means the ship date is a Saturday. Only the
      ' listed classes accept a Saturday ship date, and every other date returns False.
      If Weekday(Me._shipDate, FirstDayOfWeek.Monday) = 6 Then
        Select Case classID
          Case 1, 16, 20, 3001, 3002, 3003, 9002, 9003, 9005
            Return True
          Case 3, 14, 3000, 9004, 3005
            Return True
          Case 3004
            Return True
          Case Else
            Return False
        End Select
      Else
        Return False
      End If
    Catch ex As Exception
      log.Error("CCarrier.IsAvailableForSaturdayShipDateWithFee", ex)
      Return False
    End Try
  End Function

  Private Function IsAvailableForSaturdayDeliveryWithFee(ByVal classID As Integer) As Boolean
    Try
      Select Case classID
        Case 1, 20, 3001, 9002, 9005
          ' These classes deliver Saturday only when shipped on Friday (ship date plus one day is
          ' Saturday).
          If Weekday(Me._shipDate.AddDays(1), FirstDayOfWeek.Monday) = 6 Then
            Return True
          End If
        Case 3000, 3005
          ' These classes need ship date plus two days to be Saturday, which means a Thursday
          ' ship. For example, shipping Thursday gives Saturday, so the check returns True.
          If Weekday(Me._shipDate.AddDays(2), FirstDayOfWeek.Monday) = 6 Then
            Return True
          End If
      End Select

      Return False
    Catch ex As Exception
      log.Error("CCarrier.IsAvailableForSaturdayDeliveryWithFee", ex)
    End Try
  End Function

  Private Function GetTotalWeightInPounds() As Integer
    Try
      ' Any leftover ounces round the weight up to the next whole pound. For example, 5 lb 3 oz
      ' gives 6, and 5 lb 0 oz stays 5.
      If Me._wtOzs > 0 Then
        Return Me._wtLbs + 1
      Else
        Return Me._wtLbs
      End If
    Catch ex As Exception
      log.Error("CCarrier.GetTotalWeightInPounds", ex)
    End Try
  End Function

  Private Sub CheckForJan2010RateTables()
    Try
      ' The flag is set False on both paths, so callers always see False.
      Me._jan2010RateTables = False
    Catch ex As Exception
      Me._jan2010RateTables = False
      log.Error("CCarrier.CheckForJan2010RateTables", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Each of these builders returns the same kind of text: Carrier_ID equality tests joined with
  ''' OR, listing one carrier's domestic or international classes.
  ''' </summary>
  Private Function GetUPSDomesticClassesQuery() As String
    Return "Carrier_ID = 0 OR Carrier_ID = 11 OR Carrier_ID = 3 OR Carrier_ID = 14 OR Carrier_ID = 1 OR Carrier_ID = 20 OR Carrier_ID = 16 OR Carrier_ID = 9 OR Carrier_ID = 15 OR Carrier_ID = 2"
  End Function

  Private Function GetUPSIntlClassesQuery() As String
    Return "Carrier_ID = 4 OR Carrier_ID = 5 OR Carrier_ID = 7 OR Carrier_ID = 18 OR Carrier_ID = 19 OR Carrier_ID = 21 OR Carrier_ID = 22 OR Carrier_ID = 23"
  End Function

  Private Function GetUSPSDomesticClassesQuery() As String
    Try

      Dim alCarriers As New ArrayList
      alCarriers.Add("2000") 'Standard
      alCarriers.Add("2003") 'Priority
      alCarriers.Add("2004") 'Express
      alCarriers.Add("2008") 'Parcel Post
      alCarriers.Add("2050") 'First Class Single
      alCarriers.Add("2051") 'First Class Flat
      alCarriers.Add("2052") 'First Class Pak
      alCarriers.Add("2053") 'First Class Flat - Flat Rate
      alCarriers.Add("2054") 'First Class Pak - Flat Rate
      alCarriers.Add("2160") 'Priority Express Flat Rate Envelope
      alCarriers.Add("2163") 'Flat Rate Envelope
      alCarriers.Add("2200") 'Parcel Post Single
      alCarriers.Add("2440") 'Regional Box B
      alCarriers.Add("2473") 'Large Flat - Flat Rate Box
      alCarriers.Add("2510") 'Priority Mail Flat Rate
      alCarriers.Add("2520") 'Priority Mail Flat Rate - Small

      Dim sb As New System.Text.StringBuilder
      ' The first entry gets no "OR" prefix. The result reads "Carrier_ID = 2000 OR Carrier_ID =
      ' 2003 ..." with a trailing space. On an error, the function returns an empty string.
      For i = 0 To alCarriers.Count - 1
        If i = 0 Then
          sb.Append(String.Format("Carrier_ID = {0} ", alCarriers(i)))
        Else
          sb.Append(String.Format("OR Carrier_ID = {0} ", alCarriers(i)))
        End If
      Next

      Return sb.ToString


    Catch ex As Exception
      log.Error("CCarrier.GetUSPSDomesticClassesQuery", ex)
      Return String.Empty
    End Try
  End Function

  Private Function GetUSPSIntlClassesQuery() As String
    Return "Carrier_ID = 2535 OR Carrier_ID = 2536 OR Carrier_ID = 2580 OR Carrier_ID = 2581 OR Carrier_ID = 2584 OR Carrier_ID = 2585 OR Carrier_ID = 2587 OR Carrier_ID = 2588 OR Carrier_ID = 2593 OR Carrier_ID = 2600"
  End Function

  'this is the query that should be used for adding in smart post carrier classes
  Private Function GetFedExDomesticClassesQuery() As String
    ' The shipper ID comes from the current web session, so this needs an active HttpContext. Text
    ' that does not parse as a Long is replaced by NULL. Each subquery then compares Company_ID =
    ' NULL, which matches no row in SQL, so SmartPost classes 3030–3033 drop out. The other
    ' classes stay in.
    Dim shipperId As String = HttpContext.Current.Session("ShipperId")
    Dim shipperNumber As Long
    If Not Long.TryParse(shipperId, shipperNumber) Then
      shipperId = "NULL"
    End If
    ' Each SmartPost class is included only when that company's matching flag column in
    ' UFD_FedEx_T equals 1.
    Return "Carrier_ID = 3005 OR Carrier_ID = 3006 OR Carrier_ID = 3007 OR Carrier_ID = 3008 OR Carrier_ID = 3009 OR Carrier_ID = 1000 OR Carrier_ID = 1001 OR Carrier_ID = 3000 OR Carrier_ID = 3001 OR Carrier_ID = 3002 OR Carrier_ID = 3003 OR Carrier_ID = 3004 OR Carrier_ID = 3005 OR (Carrier_ID = 3030 AND (SELECT FedEx_SmartPost_StandardMail_BT FROM UFD_FedEx_T WHERE Company_ID = " & shipperId & ") = 1) OR (Carrier_ID = 3031 AND (SELECT FedEx_SmartPost_ParcelSelect_BT FROM UFD_FedEx_T WHERE Company_ID = " & shipperId & ") = 1) OR (Carrier_ID = 3032 AND (SELECT FedEx_SmartPost_BoundPrintedMatter_BT FROM UFD_FedEx_T WHERE Company_ID = " & shipperId & ") = 1) OR (Carrier_ID = 3033 AND (SELECT FedEx_SmartPost_Media_BT FROM UFD_FedEx_T WHERE Company_ID = " & shipperId & ") = 1) "
  End Function

  Private Function GetFedExIntlClassesQuery() As String
    Return "Carrier_ID = 1002 OR Carrier_ID = 3010 OR Carrier_ID = 3011 OR Carrier_ID = 3012"
  End Function

  Private Function GetDHLDomesticClassesQuery() As String
    Return "Carrier_ID = 9002 OR Carrier_ID = 9003 OR Carrier_ID = 9004 OR Carrier_ID = 9005 OR Carrier_ID = 9008"
  End Function

  Private Function GetDHLIntlClassesQuery() As String
    Return "Carrier_ID = 8000 OR Carrier_ID = 8001"
  End Function

  Private Function GetDomesticBaseRate(ByVal carrier As CCarrier.Carrier, ByVal classID As Integer) As Decimal
    Dim zone As Integer = 0
    Dim baseRate As Decimal = 0
    Try
      ' The zone is worked out once from the ship-from and ship-to ZIP codes and passed to the
      ' carrier's rate function. USPS takes the zone as an Integer and the others take it as a
      ' string.
      zone = GetZone(classID, _shipFromZipCode, _shipToZipCode)

      ' The class ID alone picks the rate function. A class not listed here leaves baseRate at 0,
      ' which is logged and returned.
      Select Case classID
        Case 0, 1, 3, 11, 14, 16, 20
          baseRate = GetUPSDomesticBaseRate(classID, CStr(zone))
        Case 1000, 1001, 3000, 3001, 3002, 3003, 3004, 3005
          baseRate = GetFedExDomesticBaseRate(classID, CStr(zone))
        Case 3030 To 3033
          baseRate = GetSmartPostRate(classID, CStr(zone))
        Case 9002, 9003, 9004, 9005, 9008
          baseRate = GetDHLDomesticBaseRate(classID, CStr(zone))
        Case 2000, 2001, 2003, 2004, 2008, 2050, 2051, 2052, 2053, 2054, 2160, 2163, 2200, 2440, 2473, 2510, 2520
          baseRate = GetUSPSBaseRate(classID, zone)
      End Select

      log.Debug("Base Rate: " & baseRate.ToString())
      Return baseRate
    Catch ex As Exception
      ' The error is logged here, then the bare Throw passes the same exception on to the caller.
      log.Error("CCarrier.GetDomesticBaseRate", ex)
      Throw
    End Try
  End Function

End Class
