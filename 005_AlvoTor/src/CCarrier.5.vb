' Works out carrier surcharges and related settings for a shipment by combining fee tables already
' held on the class with per-ZIP lookups run through _localData. Class IDs pick the carrier
' throughout: 0 to 99 is UPS, the listed 1000 and 3000 ranges are FedEx, the 8000 and 9000 ranges
' are DHL, and 6000 to 6119 are custom carrier classes. CheckCarrierAreaSurcharge must run for the
' ship-to ZIP before CalculateAreaSurcharge, because it sets the per-carrier flags and the UPS
' surcharge type that the calculation reads. The fee lookups read _upsFees, _fedexFees, _dhlFees,
' _carrierClassTable and _wtTotalOzs, which are filled elsewhere in the class. Most methods log
' failures through log; some rethrow, while others swallow the error and return a default value.
Partial Public Class CCarrier

#Region "Class Variables"

#End Region

    Private Sub LoadCustomCarrierClassInfo()

        Try
            ' Only rows with Enable_Class_BT = 1 are loaded, so disabled custom classes are never
            ' visible to later lookups in the table.
            _customCarrierClassTable = _localData.GetDataTable("SELECT FKey_ID, Line_1_VC, Line_2_VC, Line_3_VC, Weight_Limit_FL, Wt_Lbs_Ozs_SI FROM Custom_Carrier_Class_Settings_T WHERE Enable_Class_BT = 1")
            _customCarrierClassTable.TableName = "CustomCarrierClass"
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub LoadUPSAirCommitTimes(ByVal shipToZIPCode As String)

        Try
            log.Debug("Attempting to load UPS Air Commit Times datatable for ZIP Code: " & shipToZIPCode)

            ' Only the first five characters of the ZIP are used, so a ZIP+4 such as "12345-6789"
            ' matches on "12345". A ZIP shorter than five characters makes Substring throw, which
            ' is logged and rethrown. Single quotes are doubled before the value is placed in the
            ' SQL literal.
            _upsAirCommitTable = _localData.GetDataTable("SELECT * FROM UPS_Air_Time_T WHERE Zip_Code_VC = '" & shipToZIPCode.Substring(0, 5).Replace("'", "''") & "'")
            _upsAirCommitTable.TableName = "UPSAirCommitTimes"
        Catch ex As Exception
            log.Error("CCarrier.LoadUPSAirCommitTimes", ex)
            Throw
        End Try

    End Sub

    Private Sub CheckForCustomRates()

        Dim dtCarrierSettings As DataSet = Nothing

        Try
            log.Debug("Checking if EMS System is configured to use Custom Rates")

            ' All three flags are reset first, so a carrier with no row in _carrierClassTable, or
            ' a missing table, ends up with custom rates off.
            _useUPSCustomRates = False
            _useFedExCustomRates = False
            _useDHLCustomRates = False

            If Not _carrierClassTable Is Nothing Then
                ' Only the first matching row for each carrier is read; any further rows for the
                ' same carrier are ignored.
                For Each row As DataRow In _carrierClassTable.Select("Carrier_VC = 'UPS'")
                    _useUPSCustomRates = CBool(row("Use_Custom_Rates_BT"))
                    Exit For
                Next

                For Each row As DataRow In _carrierClassTable.Select("Carrier_VC = 'FEDEX'")
                    _useFedExCustomRates = CBool(row("Use_Custom_Rates_BT"))
                    Exit For
                Next

                For Each row As DataRow In _carrierClassTable.Select("Carrier_VC = 'DHL'")
                    _useDHLCustomRates = CBool(row("Use_Custom_Rates_BT"))
                    Exit For
                Next
            End If

        Catch ex As Exception
            log.Error("CCarrier.CheckForCustomRates", ex)
            Throw
        Finally
            If Not dtCarrierSettings Is Nothing Then
                dtCarrierSettings.Dispose()
                dtCarrierSettings = Nothing
            End If
        End Try

    End Sub

    Public Sub CheckCarrierAreaSurcharge(ByVal shipToZIPCode As String)

        Dim dsZipCodes As DataSet = Nothing

        Try
            log.Debug("Checking if Area Surcharge is required to ZIP Code: " & shipToZIPCode)
            dsZipCodes = New DataSet

            'Get DataSet containing a list of delivery surcharge ZIP Codes
            dsZipCodes = _localData.GetDataSet("SELECT * FROM UPS_Delivery_Area_Zips_T WHERE Rual_Zip_VC = '" & shipToZIPCode.Substring(0, 5).Replace("'", "''") & _
                                                  "';SELECT * FROM FedEx_Delivery_Area_Zips_T WHERE Rual_Zip_VC = '" & shipToZIPCode.Substring(0, 5).Replace("'", "''") & _
                                                  "';SELECT * FROM DHL_Delivery_Area_Zips_T WHERE Rual_Zip_VC = '" & shipToZIPCode.Substring(0, 5).Replace("'", "''") & "'")

            ' For UPS the surcharge type comes from the first matching row, and
            ' CalculateAreaSurcharge recognises only types 1 to 4. A ZIP found in none of the
            ' tables clears the flag and sets type 0, so no earlier ZIP's result carries over.
            If dsZipCodes.Tables(0).Rows.Count > 0 Then
                'Code resides in the UPS Delivery Area Surcharge table
                _upsAreaSurchargeType = CInt(dsZipCodes.Tables(0).Rows(0).Item("DS_Type_SI"))
                _applyUPSAreaSurcharge = True
            Else
                _upsAreaSurchargeType = 0
                _applyUPSAreaSurcharge = False
            End If

            ' FedEx and DHL only need a yes or no flag here; the amount they charge is chosen
            ' later from the fee tables.
            If dsZipCodes.Tables(1).Rows.Count > 0 Then
                'Code resides in the FedEx Delivery Area Surcharge table
                _applyFedExAreaSurcharge = True
            Else
                _applyFedExAreaSurcharge = False
            End If

            If dsZipCodes.Tables(2).Rows.Count > 0 Then
                'Code resides in the DHL Delivery Area Surcharge table
                _applyDHLAreaSurcharge = True
            Else
                _applyDHLAreaSurcharge = False
            End If

        Catch ex As Exception
            log.Error("CCarrier.CheckCarrierAreaSurcharge", ex)
            Throw
        Finally
            If Not dsZipCodes Is Nothing Then
                dsZipCodes.Dispose()
                dsZipCodes = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the area surcharge for one class, relying on the flags from
    ''' CheckCarrierAreaSurcharge. Only the first row of each fee table is read. On any exception
    ''' the error is logged and nothing is rethrown, so the function falls off its end and the
    ''' caller receives 0.
    ''' </summary>
    Public Function CalculateAreaSurcharge(ByVal classID As Integer, ByVal shipToZIPCode As String, ByVal residential As Boolean) As Decimal

        Dim addDeliveryAreaSurcharge As Decimal = 0.0
        Dim lbs As Integer
        Dim ozs As Decimal

        Try
            log.Debug("Retrieving Area Surcharge fees")

            Select Case classID
                Case 0 To 99 'UPS
                    If _applyUPSAreaSurcharge Then
                        ' A UPS type outside 1 to 4 matches no case, and the surcharge stays 0.
                        Select Case _upsAreaSurchargeType
                            Case 1 'Delivery Area Surcharge
                                If residential Then
                                    addDeliveryAreaSurcharge = CDec(_upsFees.Rows(0)("Delivery_Area_Surcharge_Res_MN"))
                                Else
                                    addDeliveryAreaSurcharge = CDec(_upsFees.Rows(0)("Delivery_Area_Surcharge_Com_MN"))
                                End If
                            Case 2 'Extended Delivery Area Surcharge
                                If residential Then
                                    addDeliveryAreaSurcharge = CDec(_upsFees.Rows(0)("Delivery_Area_Surcharge_Res_Ext_MN"))
                                Else
                                    addDeliveryAreaSurcharge = CDec(_upsFees.Rows(0)("Delivery_Area_Surcharge_Com_Ext_MN"))
                                End If
                            Case 3 'Remote Area Surcharge Hawaii
                                addDeliveryAreaSurcharge = CDec(_upsFees.Rows(0)("Remote_Area_Surcharge_Hawaii_MN"))
                            Case 4 'Remote Area Surcharge Alaska
                                addDeliveryAreaSurcharge = CDec(_upsFees.Rows(0)("Remote_Area_Surcharge_Alaska_MN"))
                        End Select
                    End If

                ' Inside this branch only 1000, 1001, 3003 and the listed air classes set an
                ' amount; any other class in these ranges, such as 1002 or 3010, leaves the
                ' surcharge at 0.
                Case 1000 To 1002, 3000 To 3005, 3010 To 3012 'FedEx
                    If _applyFedExAreaSurcharge Then
                        lbs = 0
                        ozs = 0.0

                        ' Splits the class-wide _wtTotalOzs into pounds and ounces; only the pound
                        ' figure is used below.
                        ConvertToLbsAndOzs(lbs, ozs)

                        Select Case classID
                            Case 1000, 1001 'FedEx Ground
                                ' Alaska and Hawaii ground shipments take a flat rate chosen only
                                ' by weight, 70 lbs or less versus over 70 lbs, whatever the
                                ' residential setting.
                                If ShipToAlaska(shipToZIPCode) Or _
                                    ShipToHawaii(shipToZIPCode) Then
                                    If lbs <= 70 Then
                                        addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Grd_Alaska_Rual_Deliv_70_MN"))
                                    Else
                                        addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Grd_Alaska_Rual_Deliv_O70_MN"))
                                    End If
                                Else
                                    If residential Then
                                        addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Grd_Del_Area_Surcharge_Res_MN"))
                                    Else
                                        addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Grd_Del_Area_Surcharge_Com_MN"))
                                    End If
                                End If

                            ' Class 3003 is charged per pound only above 100 lbs. For example, 120
                            ' lbs gives 120 * 0.20 = 24.00, while exactly 100 lbs gives 0.
                            Case 3003
                                If lbs > 100 Then
                                    addDeliveryAreaSurcharge = CDec(lbs * 0.20)
                                End If

                            Case 3000 To 3002, 3004 To 3007, 3009 'FedEx Air
                                ' Only Alaska has its own air rate; Hawaii falls through to the
                                ' residential or commercial rate.
                                If ShipToAlaska(shipToZIPCode) Then
                                    addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Air_Del_Area_Surcharge_Alaska_MN"))
                                Else
                                    If residential Then
                                        addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Air_Del_Area_Surcharge_Res_MN"))
                                    Else
                                        addDeliveryAreaSurcharge = CDec(_fedexFees.Rows(0)("Air_Del_Area_Surcharge_Com_MN"))
                                    End If
                                End If

                        End Select

                    End If

                Case 8000 To 8001, 9000 To 9005, 9008 'DHL
                    If _applyDHLAreaSurcharge Then
                        ' DHL uses a single fee, so it ignores residential status and weight.
                        addDeliveryAreaSurcharge = CDec(_dhlFees.Rows(0)("Delivery_Area_Surcharge_Fee_MN"))
                    End If

            End Select

            log.Debug("Area surcharge: " & addDeliveryAreaSurcharge.ToString)
            Return addDeliveryAreaSurcharge

        Catch ex As Exception
            log.Error("CCarrier.CalculateAreaSurcharge", ex)
        End Try

    End Function

    ''' <summary>
    ''' Splits _wtTotalOzs into whole pounds and leftover ounces, with the ounces rounded to one
    ''' decimal place. For example, 37.5 oz gives totalWtOzs 37 and remainderOzs 5, so ozs =
    ''' Round(37.5 - 32, 1) = 5.5 and lbs = Int(37.5 / 16) = 2. On error it only logs, leaving the
    ''' caller's values unchanged.
    ''' </summary>
    Private Sub ConvertToLbsAndOzs(ByRef lbs As Integer, ByRef ozs As Decimal)

        Dim totalWtOzs As Integer = 0
        Dim remainderOzs As Integer = 0

        Try
            totalWtOzs = Int(_wtTotalOzs)
            remainderOzs = totalWtOzs Mod 16
            ozs = System.Math.Round((_wtTotalOzs - (totalWtOzs - remainderOzs)), 1)
            lbs = Int(_wtTotalOzs / 16)

        Catch ex As Exception
            log.Error("CCarrier.ConvertToLbsAndOzs", ex)
        End Try

    End Sub

    Private Function ShipToAlaska(ByVal shipToZIPCode As String) As Boolean

        Try
            ' The first three digits 995 to 999 count as Alaska. A prefix that is not numeric
            ' throws in CInt, and the catch then logs it so the function returns False.
            If CInt(shipToZIPCode.Substring(0, 3)) >= 995 And CInt(shipToZIPCode.Substring(0, 3)) <= 999 Then
                log.Debug("Shipping to Alaska")
                Return True
            Else
                log.Debug("Not shipping to Alaska")
                Return False
            End If

        Catch ex As Exception
            log.Error("CCarrier.ShipToAlaska", ex)
        End Try

    End Function

    Private Function ShipToHawaii(ByVal shipToZIPCode As String) As Boolean

        Try
            ' The first three digits 967 to 968 count as Hawaii. As with ShipToAlaska, a failure
            ' returns False.
            If CInt(shipToZIPCode.Substring(0, 3)) >= 967 And CInt(shipToZIPCode.Substring(0, 3)) <= 968 Then
                log.Debug("Shipping to Hawaii")
                Return True
            Else
                log.Debug("Not shipping to Hawaii")
                Return False
            End If

        Catch ex As Exception
            log.Error("CCarrier.ShipToHawaii", ex)
        End Try

    End Function

    Public Function GetClassFuelSurcharge(ByVal classID As Integer) As Decimal

        Try
            log.Debug("Attempting to get class fuel surcharge")

            Select Case classID
                ' Custom carrier classes get 0 here, and their fuel surcharge is not taken from
                ' _carrierClassTable.
                Case 6000 To 6119
                    'don't apply Custom Carrier Class Fuel Surcharge here
                Case Else
                    If Not _carrierClassTable Is Nothing Then
                        ' The first row whose Carrier_ID equals the class ID supplies the value.
                        ' If no row matches, or the table is Nothing, the result is 0.
                        Dim classRow As DataRow() = _carrierClassTable.Select("Carrier_ID = '" & classID & "'")

                        For Each row As DataRow In classRow
                            Return CDec(row("FuelSurcharge_FL"))
                        Next
                    End If
            End Select

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetClassFuelSurcharge", ex)
            Throw
        End Try

    End Function

    Public Function GetFedExNorthCanadaSurcharge(ByVal classID As Integer) As Decimal

        Try
            log.Debug("Attempting to get FedEx North Canada surcharge")

            Select Case classID
                ' Only class 1002 has this surcharge, and the amount comes from the first row of
                ' _fedexFees. Any other class, or no fee rows, returns 0.
                Case 1002
                    If Not _fedexFees Is Nothing Then
                        For Each row As DataRow In _fedexFees.Rows
                            Return CDec(row("Grd_North_Canada_Surcharge_MN"))
                        Next
                    End If
            End Select

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetNorthCanadaSurcharge", ex)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' True only for class 1002 when the first three characters of the postal code match a
    ''' FedEx_Canada_Grd_Zone_T row flagged Additional_Charge_BT. No match, any other class, or an
    ''' error gives False, and errors are logged but not rethrown.
    ''' </summary>
    Public Function CheckFedExNorthCanadaSurcharge(ByVal classID As Integer, ByVal shipToZIPCode As String) As Boolean

        Dim dt As DataTable = Nothing

        Try
            If classID = 1002 Then
                dt = _localData.GetDataTable("SELECT [Additional_Charge_BT] FROM FedEx_Canada_Grd_Zone_T WHERE Canada_Zip_VC = '" & shipToZIPCode.Substring(0, 3).Replace("'", "''") & "'")

                For Each row As DataRow In dt.Rows
                    Return CBool(row("Additional_Charge_BT"))
                Next
            End If

            Return False

        Catch ex As Exception
            log.Error("CCarrier.CheckFedExNorthCanadaSurcharge", ex)
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try

    End Function

    Public Function GetUPSIntlExpressPlusSurcharge() As Decimal

        Try
            log.Debug("Attempting to get UPS Intl Express Plus Surcharge")

            ' Reads the first row of _upsFees; an empty table returns 0.
            For Each row As DataRow In _upsFees.Rows
                Return CDec(row("Worldwide_Express_Plus_Surcharge_MN"))
            Next

            Return 0.0

        Catch ex As Exception
            log.Error("CCarrier.GetUPSIntlExpressPlusSurcharge", ex)
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Applies only to the domestic UPS classes 0 to 99, and within that range only to the classes
    ''' listed below. Any other class, a missing _upsFees table or an error yields 0. Errors are
    ''' logged here and not rethrown.
    ''' </summary>
    Public Function GetUPSDomesticAddHandlingSurcharge(ByVal classID As Integer, _
                                                       ByVal lbs As Integer, _
                                                       ByVal ozs As Decimal) As Decimal

        Dim thresholdFld As String = String.Empty
        Dim feeFld As String = String.Empty

        Try

            If classID < 0 Or classID > 99 Then
                'Only Domestic Products
                Return 0.0
            End If

            ' Any part-pound rounds up to the next whole pound. For example, 10 lbs 3 oz becomes
            ' 11 before it is compared with the threshold.
            Dim wt As Integer = lbs
            If ozs > 0 Then wt += 1

            Select Case classID
                Case 0
                    thresholdFld = "Ground_Add_Handling_Threshold_SI"
                    feeFld = "Ground_Additional_Handling_MN"

                Case 1
                    thresholdFld = "Next_Day_Air_Saver_Add_Handling_Threshold_SI"
                    feeFld = "Next_Day_Air_Saver_Additional_Handling_MN"

                Case 3 '2day
                    thresholdFld = "Second_Day_Air_Add_Handling_Threshold_SI"
                    feeFld = "Second_Day_Air_Additional_Handling_MN"

                Case 11 '3Select
                    thresholdFld = "Three_Day_Select_Add_Handling_Threshold_SI"
                    feeFld = "Three_Day_Select_Additional_Handling_MN"

                Case 14 'Second Day AM
                    thresholdFld = "Second_Day_Air_AM_Add_Handling_Threshold_SI"
                    feeFld = "Second_Day_Air_AM_Additional_Handling_MN"

                Case 16 'UPS Saver
                    ' UPS Saver uses the same threshold and fee fields as class 1.
                    thresholdFld = "Next_Day_Air_Saver_Add_Handling_Threshold_SI"
                    feeFld = "Next_Day_Air_Saver_Additional_Handling_MN"

                Case 20 'Next Day Early AM
                    thresholdFld = "Next_Day_Early_AM_Add_Handling_Threshold_SI"
                    feeFld = "Next_Day_Early_AM_Additional_Handling_MN"

            End Select

            If thresholdFld <> String.Empty Then
                If Not _upsFees Is Nothing Then
                    For Each row As DataRow In _upsFees.Rows()
                        ' The fee applies only when the rounded weight is strictly above the
                        ' threshold. With a threshold of 70, a weight of 70 pays nothing and 71
                        ' pays the fee. The first row that qualifies decides the result.
                        If wt > row(thresholdFld) Then
                            Return CDec(row(feeFld))
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            log.Error("CCarrier.GetUPSAdditionalHandlingSurcharge", ex)
        End Try

        Return 0.0

    End Function

    ''' <summary>
    ''' Maps custom carrier classes 6000 to 6119, in blocks of 12, to a key ID by adding an offset
    ''' that grows by 988 with each block. For example, 6000 gives 13501, 6011 gives 13512 and 6012
    ''' gives 14501. An ID outside this range matches no case and returns the default 0.
    ''' </summary>
    Public Function TranslateCustomCarrierToClassFKeyID(ByVal ccClassID As Integer) As Int64

        Select Case ccClassID
            Case 6000 To 6011
                Return (ccClassID + 7501)
            Case 6012 To 6023
                Return (ccClassID + 8489)
            Case 6024 To 6035
                Return (ccClassID + 9477)
            Case 6036 To 6047
                Return (ccClassID + 10465)
            Case 6048 To 6059
                Return (ccClassID + 11453)
            Case 6060 To 6071
                Return (ccClassID + 12441)
            Case 6072 To 6083
                Return (ccClassID + 13429)
            Case 6084 To 6095
                Return (ccClassID + 14417)
            Case 6096 To 6107
                Return (ccClassID + 15405)
            Case 6108 To 6119
                Return (ccClassID + 16393)
        End Select

    End Function

    Public Function TranslateCustomCarrierToCarrierFKeyID(ByVal ccClassID As Integer) As Int64

        ' Every block of 12 custom class IDs maps to one fixed key. For example, 6000 to 6011
        ' gives 1506 and 6108 to 6119 gives 1515. IDs outside 6000 to 6119 return the default 0.
        Select Case ccClassID
            Case 6000 To 6011
                Return 1506
            Case 6012 To 6023
                Return 1507
            Case 6024 To 6035
                Return 1508
            Case 6036 To 6047
                Return 1509
            Case 6048 To 6059
                Return 1510
            Case 6060 To 6071
                Return 1511
            Case 6072 To 6083
                Return 1512
            Case 6084 To 6095
                Return 1513
            Case 6096 To 6107
                Return 1514
            Case 6108 To 6119
                Return 1515
        End Select

    End Function

End Class
