' Writes the shipment transaction held in this class's private fields to the database through the
' stored procedure sp_Insert_Transaction, then stores the new record's key in _mainID. InsertTrans
' uses the shared _connection and the optional _transaction fields, which must be prepared before
' the call, and maps each field onto a named procedure parameter. Failure is reported only by
' exceptions: a zero row count, a non-zero procedure return code, or any error raised by
' SqlClient. Success always returns True. The command is disposed on every exit, but the
' connection and transaction are left as they were.
Imports System.Data.SqlClient
Partial Public Class CG2Transaction

#Region " Methods "

    ''' <summary>
    ''' Returns True only when the procedure reported at least one affected row and a return code of
    ''' 0; in every other case it throws, so callers never receive False. Before calling,
    ''' _connection must be open and every field must hold the value meant for the record, because
    ''' all of them are sent in one call. After it returns, _mainID holds the key the procedure
    ''' assigned.
    ''' </summary>
    Private Function InsertTrans() As Boolean

        ' Declared outside the Try and set to Nothing so the Finally block can tell whether the
        ' command was ever created; if the constructor throws, there is nothing to dispose.
        Dim oCommand As SqlCommand = Nothing

        ' Every exception below, including the ones raised here, passes out to the caller; the Try
        ' exists so the Finally block can dispose the command.
        Try

            'create the command
            oCommand = New SqlCommand("sp_Insert_Transaction", _connection)

            ' A SqlCommand on a connection with an open local transaction must be given that
            ' transaction, or execution raises InvalidOperationException. When _transaction is
            ' Nothing, the insert runs and commits on its own.
            If Not _transaction Is Nothing Then oCommand.Transaction = _transaction

            ' Set Command type property to stored procedure
            oCommand.CommandType = CommandType.StoredProcedure

            ' SqlClient binds stored-procedure parameters by name, so the order of these Add calls
            ' does not matter, but every name must match a parameter declared by
            ' sp_Insert_Transaction; an unknown name or a missing required parameter makes
            ' ExecuteNonQuery throw.
            With oCommand.Parameters
                ' The name of a ReturnValue parameter is not sent to the server; it is only the
                ' key used to read the procedure's return code after execution, so it must match
                ' the lookup that follows ExecuteNonQuery.
                .Add(New SqlParameter("RETURN_VALUE", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
                ' Each Value is converted to its declared SqlDbType at execution, not at
                ' assignment. A field left as Nothing is sent as an unsupplied parameter, so the
                ' procedure's default applies or the call fails; DBNull.Value would send SQL NULL
                ' instead.
                .Add("@AccountID", SqlDbType.Int).Value = _mainAccountID
                ' For Float and other fixed-length types, the size argument of 8 does not change
                ' what is sent; it matches the eight-byte width of a SQL float.
                .Add("@Ounces", SqlDbType.Float, 8).Value = _mainOunces
                .Add("@DimensionalOunces", SqlDbType.Float, 8).Value = _mainDimensionalOunces
                .Add("@CarrierID", SqlDbType.Int).Value = _mainCarrierID
                .Add("@NumberOfPieces", SqlDbType.Int).Value = _mainNumberOfPieces
                ' Money accepts numeric values; a value outside the money range raises an overflow
                ' error when the command executes, not at this assignment.
                .Add("@BaseRate", SqlDbType.Money).Value = _mainBaseRate
                ' If this field is a DateTime left at its default value, it lies before the
                ' earliest value SQL datetime can hold, and execution fails with an overflow
                ' error, so date fields need a real value before the call.
                .Add("@SystemDateTime", SqlDbType.DateTime).Value = _mainSystemDateTime
                .Add("@ManifestDateTime", SqlDbType.DateTime).Value = _mainManifestDateTime
                .Add("@Uploaded", SqlDbType.Bit).Value = _mainUploaded
                ' Closed travels as an integer, not a bit, so values other than 0 and 1 reach the
                ' procedure unchanged.
                .Add("@Closed", SqlDbType.Int).Value = _mainClosed
                ' For VarChar with an explicit size, SqlClient sends at most that many characters
                ' and cuts longer strings without error; a 60-character zone reaches the procedure
                ' as its first 50 characters.
                .Add("@Zone", SqlDbType.VarChar, 50).Value = _mainZone
                .Add("@CompanyID", SqlDbType.Int).Value = _mainCompanyID
                .Add("@ShipFromID", SqlDbType.Int).Value = _mainShipFromID
                .Add("@TotalCharges", SqlDbType.Money).Value = _mainTotalCharge
                .Add("@CarrierNumberID", SqlDbType.Int).Value = _mainCarrierNumberID
                .Add("@MachineKey", SqlDbType.VarChar, 50).Value = _mainMachineKey
                ' The unique transaction key is capped at 50 characters, and longer values are
                ' cut, so two keys that differ only after character 50 arrive identical.
                .Add("@UniqueTransKey", SqlDbType.VarChar, 50).Value = _mainUniqueTransactionKey
                .Add("@Meter_Date_Time_DT", SqlDbType.DateTime).Value = _mainMeterDateTime
                .Add("@ShipperID", SqlDbType.Int).Value = _shipperID
                ' Estimated delivery date and time travel as text of at most 8 characters rather
                ' than as DateTime, so this method neither checks nor converts their format.
                .Add("@EstDelDate", SqlDbType.VarChar, 8).Value = _internetEstimatedDeliveryDate
                .Add("@EstDelTime", SqlDbType.VarChar, 8).Value = _internetEstimatedDeliveryTime
                .Add("@SignBy", SqlDbType.VarChar, 50).Value = _internetSignedBy
                .Add("@RecordStatus", SqlDbType.VarChar, 50).Value = _internetRecordStatus
                .Add("@SatDelivery", SqlDbType.Bit).Value = _internetSaturdayDelivery
                ' AccountNumber1 and the alias allow 128 characters, while the other account
                ' numbers allow 50, so a value that fits here can be cut in the other account
                ' slots.
                .Add("@AccountNumber1", SqlDbType.VarChar, 128).Value = _accountNumber1
                .Add("@AccountName1", SqlDbType.VarChar, 50).Value = _accountName1
                .Add("@AccountGroup", SqlDbType.VarChar, 50).Value = _accountGroup
                .Add("@AccountAlias", SqlDbType.VarChar, 128).Value = _accountAliasNumber
                .Add("@AccountNumber2", SqlDbType.VarChar, 50).Value = _accountNumber2
                .Add("@AccountName2", SqlDbType.VarChar, 50).Value = _accountName2
                .Add("@AccountNumber3", SqlDbType.VarChar, 50).Value = _accountNumber3
                .Add("@AccountName3", SqlDbType.VarChar, 50).Value = _accountName3
                ' Each of the ten comment slots accepts 150 characters; a 200-character comment
                ' keeps only its first 150.
                .Add("@Comment1", SqlDbType.VarChar, 150).Value = _comment1
                .Add("@Comment2", SqlDbType.VarChar, 150).Value = _comment2
                .Add("@Comment3", SqlDbType.VarChar, 150).Value = _comment3
                .Add("@Comment4", SqlDbType.VarChar, 150).Value = _comment4
                .Add("@Comment5", SqlDbType.VarChar, 150).Value = _comment5
                .Add("@Comment6", SqlDbType.VarChar, 150).Value = _comment6
                .Add("@Comment7", SqlDbType.VarChar, 150).Value = _comment7
                .Add("@Comment8", SqlDbType.VarChar, 150).Value = _comment8
                .Add("@Comment9", SqlDbType.VarChar, 150).Value = _comment9
                .Add("@Comment10", SqlDbType.VarChar, 150).Value = _comment10
                .Add("@MeterNumber", SqlDbType.VarChar, 50).Value = _meterNumber
                ' The register amounts and batch counters are sent as given; this method does not
                ' compare starting and ending values, so any consistency between them is left to
                ' the caller or the procedure.
                .Add("@StartingAscendingRegisterAmount", SqlDbType.Money).Value = _meterStartingAscendingRegisterAmount
                .Add("@StartingDescendingRegisterAmount", SqlDbType.Money).Value = _meterStartingDescendingRegisterAmount
                .Add("@EndingAscendingRegisterAmount", SqlDbType.Money).Value = _meterEndingAscendingRegisterAmount
                .Add("@EndingDescendingRegisterAmount", SqlDbType.Money).Value = _meterEndingDescendingRegisterAmount
                .Add("@StartBatchCounter", SqlDbType.Int).Value = _meterStartBatchCounter
                .Add("@EndBatchCounter", SqlDbType.Int).Value = _meterEndBatchCounter
                .Add("@NumberOfLetters", SqlDbType.Int).Value = _meterNumberOfLetters
                .Add("@JobID", SqlDbType.Int).Value = _jobID
                .Add("@JobNumber", SqlDbType.VarChar, 50).Value = _jobNumber
                .Add("@JobName", SqlDbType.VarChar, 50).Value = _jobName
                ' Each amount, fee and article group below is sent independently; nothing here
                ' requires an article number when a fee is non-zero.
                .Add("@CODAmount", SqlDbType.Money).Value = _codAmount
                .Add("@CODFee", SqlDbType.Money).Value = _codFee
                .Add("@CODArticle", SqlDbType.VarChar, 50).Value = _codArticleNumber
                .Add("@InsuranceAmount", SqlDbType.Money).Value = _insuranceAmount
                .Add("@InsuranceFee", SqlDbType.Money).Value = _insuranceFee
                .Add("@InsuranceArticle", SqlDbType.VarChar, 50).Value = _insuranceArticleNumber
                .Add("@AlternateInsuranceAmount", SqlDbType.Money).Value = _alternateInsuranceAmount
                .Add("@AlternateInsuranceFee", SqlDbType.Money).Value = _alternateInsuranceFee
                .Add("@RegisteredAmount", SqlDbType.Money).Value = _registeredAmount
                .Add("@RegisteredFee", SqlDbType.Money).Value = _registeredFee
                .Add("@RegisteredArticle", SqlDbType.VarChar, 50).Value = _registeredArticleNumber
                .Add("@CertifiedFee", SqlDbType.Money).Value = _certifiedFee
                .Add("@CertifiedArticle", SqlDbType.VarChar, 50).Value = _certifiedArticleNumber
                .Add("@ReturnReceiptFee", SqlDbType.Money).Value = _returnReceiptFee
                .Add("@ReturnReceiptMerchandiseFee", SqlDbType.Money).Value = _returnReceiptMerchandiseFee
                .Add("@ReturnReceiptMerchandiseArticle", SqlDbType.VarChar, 50).Value = _returnReceiptMerchandiseArticleNumber
                .Add("@SpecialDeliveryFee", SqlDbType.Money).Value = _specialDeliveryFee
                .Add("@SpecialHandlingFee", SqlDbType.Money).Value = _specialHandlingFee
                .Add("@RestrictedDeliveryFee", SqlDbType.Money).Value = _restrictedDeliveryFee
                .Add("@ReturnService", SqlDbType.Money).Value = _returnServiceFee
                .Add("@ProofOfDeliveryFee", SqlDbType.Money).Value = _proofofDeliveryFee
                .Add("@HazardousMaterialFee", SqlDbType.Money).Value = _hazardousMaterialFee
                .Add("@SaturdayDeliveryFee", SqlDbType.Money).Value = _saturdayDeliveryFee
                .Add("@SaturdayPickupFee", SqlDbType.Money).Value = _saturdayPickupFee
                .Add("@SundayDeliveryFee", SqlDbType.Money).Value = _sundayDeliveryFee
                .Add("@AcknowledgementOfDeliveryFee", SqlDbType.Money).Value = _acknowledgementofDeliveryFee
                .Add("@CourierPickupFee", SqlDbType.Money).Value = _courierPickupFee
                .Add("@OversizeFee", SqlDbType.Money).Value = _oversizeFee
                .Add("@QuantumViewFee", SqlDbType.Money).Value = _quantumnViewFee
                .Add("@DeliveryConfirmationFee", SqlDbType.Money).Value = _deliveryConfirmationFee
                .Add("@SignatureConfirmationFee", SqlDbType.Money).Value = _signatureConfirmationFee
                .Add("@PALFee", SqlDbType.Money).Value = _palFee
                .Add("@BarcodeDiscount", SqlDbType.Money).Value = _barcodeDiscount
                .Add("@MiscPostage", SqlDbType.Money).Value = _miscPostage
                .Add("@HandlingCharge", SqlDbType.Money).Value = _handlingCharge
                .Add("@ResidualShapeSurcharge", SqlDbType.Money).Value = _residualShapeSurcharge
                .Add("@ShipNotificationFee", SqlDbType.Money).Value = _shipNotificationFee
                .Add("@CallTagFee", SqlDbType.Money).Value = _callTagFee
                .Add("@FuelSurcharge", SqlDbType.Money).Value = _fuelSurcharge
                .Add("@FedExAppointment", SqlDbType.Money).Value = _fedExAppointment
                .Add("@FedExAutoPOD", SqlDbType.Money).Value = _fedExAutoPOD
                .Add("@FedExDateCertain", SqlDbType.Money).Value = _fedExDateCertain
                .Add("@FedExDateCertainDate", SqlDbType.VarChar, 8).Value = _fedExCertainDate
                .Add("@FedExEvening", SqlDbType.Money).Value = _fedExEvening
                .Add("@FedExSignature", SqlDbType.Money).Value = _fedExSignature
                .Add("@DeliveryDutyPaid", SqlDbType.Money).Value = _deliveryDutyPaid
                .Add("@AreaSurcharge", SqlDbType.Money).Value = _areaSurcharge
                ' Custom names are capped at 25 characters, half the usual 50, so a longer label
                ' is cut to its first 25.
                .Add("@CustomSS1Name", SqlDbType.VarChar, 25).Value = _customSS1Name
                .Add("@CustomSS1Fee", SqlDbType.Money).Value = _customSS1Fee
                .Add("@CustomSS1Used", SqlDbType.Bit).Value = _customSS1Used
                .Add("@CustomSS2Name", SqlDbType.VarChar, 25).Value = _customSS2Name
                .Add("@CustomSS2Fee", SqlDbType.Money).Value = _customSS2Fee
                .Add("@CustomSS2Used", SqlDbType.Bit).Value = _customSS2Used
                .Add("@CustomSS3Name", SqlDbType.VarChar, 25).Value = _customSS3Name
                .Add("@CustomSS3Fee", SqlDbType.Money).Value = _customSS3Fee
                .Add("@CustomSS3Used", SqlDbType.Bit).Value = _customSS3Used
                .Add("@CustomSS4Name", SqlDbType.VarChar, 25).Value = _customSS4Name
                ' Only slots 4 and 5 pass a separate Value alongside the Fee; slots 1 to 3 send
                ' name, fee and used flag alone.
                .Add("@CustomSS4Value", SqlDbType.Money).Value = _customSS4Value
                .Add("@CustomSS4Fee", SqlDbType.Money).Value = _customSS4Fee
                .Add("@CustomSS4Used", SqlDbType.Bit).Value = _customSS4Used
                .Add("@CustomSS5Name", SqlDbType.VarChar, 25).Value = _customSS5Name
                .Add("@CustomSS5Value", SqlDbType.Money).Value = _customSS5Value
                .Add("@CustomSS5Fee", SqlDbType.Money).Value = _customSS5Fee
                .Add("@CustomSS5Used", SqlDbType.Bit).Value = _customSS5Used
                .Add("@ProActiveResponse", SqlDbType.Money).Value = _proactiveResponse
                .Add("@CarbonNeutral", SqlDbType.Money).Value = _carbonNeutral
                .Add("@Refrigeration", SqlDbType.Money).Value = _refrigeration
                .Add("@HoldForPickup", SqlDbType.Bit).Value = _holdForPickup
                .Add("@Alcohol", SqlDbType.Bit).Value = _alcohol
                .Add("@SmartPostAddressService", SqlDbType.Bit).Value = _smartPostAddressSvc
                .Add("@SmartPostReturnService", SqlDbType.Bit).Value = _smartPostReturnSvc
                .Add("@SmartPostChangeService", SqlDbType.Bit).Value = _smartPostChangeSvc
                .Add("@SmartPostForwardingService", SqlDbType.Bit).Value = _smartPostForwardingSvc
                .Add("@SmartPostCarrierLeave", SqlDbType.Bit).Value = _smartPostCarLeave
                .Add("@FedExPriorityAlert", SqlDbType.Money).Value = _fxPriorityAlert
                ' HazMat number and quantity are integers, so a non-integral field value is
                ' converted at execution, and a value outside the Int range fails there.
                .Add("@HazMatNumber", SqlDbType.Int).Value = _hazardousMaterialNumber
                .Add("@HazMatQuantity", SqlDbType.Int).Value = _hazardousMaterialQuantity
                .Add("@PackageNumber", SqlDbType.VarChar, 50).Value = _stringsPackageNumber
                .Add("@TrackingNumber", SqlDbType.VarChar, 50).Value = _stringsTrackingNumber
                .Add("@MachineOperator", SqlDbType.VarChar, 50).Value = _stringsMachineOperator
                .Add("@DestinationZone", SqlDbType.VarChar, 50).Value = _stringsDestinationZone
                .Add("@PickupRecordNumber", SqlDbType.VarChar, 50).Value = _stringsPickupRecordNumber
                .Add("@ReturnServiceType", SqlDbType.VarChar, 50).Value = _stringsReturnServiceType
                .Add("@OversizedType", SqlDbType.VarChar, 50).Value = _stringsOversizedType
                .Add("@SignatureConfirmation", SqlDbType.VarChar, 50).Value = _stringsSignatureConfirmation
                .Add("@AirborneHold", SqlDbType.VarChar, 50).Value = _stringsAirborneHold
                .Add("@PackageLetterType", SqlDbType.VarChar, 50).Value = _stringsPackageLetterType
                .Add("@CallTagNumber", SqlDbType.VarChar, 50).Value = _stringsCallTagNumber
                ' RTIReferenceOffset is an Int, and BeginTime and EndTime below are DateTime, so
                ' the strings prefix on these fields does not mean every value is text.
                .Add("@RTIReferenceOffset", SqlDbType.Int).Value = _stringsRTIReferenceOffset
                .Add("@RTIReferenceText", SqlDbType.VarChar, 50).Value = _stringsRTIReferenceText
                .Add("@BeginTime", SqlDbType.DateTime).Value = _stringsBeginTime
                .Add("@EndTime", SqlDbType.DateTime).Value = _stringsEndTime
                .Add("@ShipTrackingNumber", SqlDbType.VarChar, 50).Value = _stringsShipTrackingNumber
                .Add("@AltInsuranceFlatFee", SqlDbType.Money).Value = _stringsAltInsuranceFlatFee
                ' The percent travels as Float while the flat fee travels as Money, so the percent
                ' keeps binary floating-point precision rather than fixed decimal places.
                .Add("@AltInsurancePercent", SqlDbType.Float, 8).Value = _stringsAltInsurancePercent
                .Add("@UserGroup", SqlDbType.VarChar, 50).Value = _stringsUserGroup
                .Add("@UPSRFAPkgID", SqlDbType.VarChar, 50).Value = _stringsUPSRFAPkgID
                .Add("@RTSId", SqlDbType.VarChar, 50).Value = _stringsRTSId
                .Add("@RTSUser", SqlDbType.VarChar, 50).Value = _stringsRTSUser
                .Add("@RTSCreateDate", SqlDbType.VarChar, 50).Value = _stringsRTSCreateDate
                ' The flags group maps straight onto Bit parameters; each field must hold a
                ' Boolean or a value SqlClient can convert to one.
                .Add("@HundredWeightCandidate", SqlDbType.Bit).Value = _flagsHundredWeightCandidate
                .Add("@HundredWeightShipped", SqlDbType.Bit).Value = _flagsHundredWeightShipped
                .Add("@Document", SqlDbType.Bit).Value = _flagsDocument
                .Add("@IntraBMC", SqlDbType.Bit).Value = _flagsIntraBMC
                .Add("@MailManifested", SqlDbType.Bit).Value = _flagsMailManifested
                .Add("@DeliveryConfirmation", SqlDbType.Bit).Value = _flagsDeliveryConfirmation
                .Add("@UPSShipperRelease", SqlDbType.Bit).Value = _flagsUPSShipperRelease
                .Add("@ModifiedRecord", SqlDbType.Bit).Value = _flagsModifiedRecord
                .Add("@XMLTransaction", SqlDbType.Bit).Value = _flagsXMLTransaction
                ' The ship-to key and every address line are passed together; this method does not
                ' check that they agree.
                .Add("@ShipToID", SqlDbType.Int).Value = _shipToID
                .Add("@ShipToNumber", SqlDbType.VarChar, 50).Value = _shipToNumber
                .Add("@ShipToAttentionName", SqlDbType.VarChar, 50).Value = _shipToAttentionName
                .Add("@ShipToName", SqlDbType.VarChar, 50).Value = _shipToName
                .Add("@ShipToAddress1", SqlDbType.VarChar, 50).Value = _shipToAddress1
                .Add("@ShipToAddress2", SqlDbType.VarChar, 50).Value = _shipToAddress2
                .Add("@ShipToAddress3", SqlDbType.VarChar, 50).Value = _shipToAddress3
                .Add("@ShipToCity", SqlDbType.VarChar, 50).Value = _shipToCity
                ' State and ZIP allow only 10 characters; a ZIP written as 12345-6789 fits
                ' exactly, while anything longer is cut.
                .Add("@ShipToState", SqlDbType.VarChar, 10).Value = _shipToState
                .Add("@ShipToZip", SqlDbType.VarChar, 10).Value = _shipToZipCode
                .Add("@ShipToResidential", SqlDbType.Bit).Value = _shipToResidentialFlag
                .Add("@OrderDownload", SqlDbType.Bit).Value = _shipToOrderDownload
                .Add("@ShipToPhone", SqlDbType.VarChar, 50).Value = _shipToPhoneNumber
                .Add("@ShipToPhoneExt", SqlDbType.VarChar, 50).Value = _shipToPhoneExtension
                .Add("@ShipToFax", SqlDbType.VarChar, 50).Value = _shipToFaxNumber
                .Add("@ShipToCountry", SqlDbType.VarChar, 50).Value = _shipToCountry
                .Add("@ShipToTaxID", SqlDbType.VarChar, 15).Value = _shipToTaxID
                ' @AvailableToName is filled from _privateAddress; the parameter name and the
                ' field name differ, so renaming either side must keep this pairing.
                .Add("@AvailableToName", SqlDbType.VarChar, 50).Value = _privateAddress
                .Add("@PreferredCarrier", SqlDbType.Int).Value = _miscPreferredCarrier
                .Add("@CODOnly", SqlDbType.Bit).Value = _miscCODOnlyFlag
                .Add("@CODCashOnly", SqlDbType.Bit).Value = _miscCODCashOnlyFlag
                .Add("@GlobalEmail", SqlDbType.Bit).Value = _miscGlobalEmailFlag
                .Add("@AttnEmail", SqlDbType.Bit).Value = _miscAttnEmailFlag
                ' SmallInt parameters accept -32768 to 32767; a field outside that range raises an
                ' overflow error at execution.
                .Add("@AddressValidation", SqlDbType.SmallInt).Value = _miscAddressValidation
                ' Validation dates travel as text, 25 characters here and 12 for the second
                ' validation date below, so their format is neither checked nor converted here.
                .Add("@AddressValidationDate", SqlDbType.VarChar, 25).Value = _miscAddressValidationDate
                .Add("@VerbalConfirmationName", SqlDbType.VarChar, 50).Value = _upsMiscVerbalConfirmationName
                .Add("@VerbalConfirmationPhone", SqlDbType.VarChar, 50).Value = _upsMiscVerbalConfirmationPhone
                .Add("@UPSAddressValid", SqlDbType.SmallInt).Value = _upsMiscAddressValidated
                .Add("@UPSAddressValidDate", SqlDbType.VarChar, 12).Value = _upsMiscAddressValidationDate
                .Add("@PaymentType", SqlDbType.SmallInt).Value = _upsBillingPaymentType
                .Add("@ChargeType", SqlDbType.SmallInt).Value = _upsBillingChargeType
                ' Card number and expiry are sent as VarChar text limited to 50 and 10 characters,
                ' without any reformatting in this method.
                .Add("@UPSCreditCardNumber", SqlDbType.VarChar, 50).Value = _upsBillingCreditCardNumber
                .Add("@UPSCreditCardExpire", SqlDbType.VarChar, 10).Value = _upsBillingCreditCardExpire
                .Add("@AccountNumber", SqlDbType.VarChar, 50).Value = _upsBillingAccountNumber
                .Add("@ThirdPartyBillingNumber", SqlDbType.VarChar, 50).Value = _upsBillingThirdPartyBillingNumber
                .Add("@TaxID", SqlDbType.VarChar, 25).Value = _upsBillingTaxID
                ' The TP parameters carry a second, separate ship-to address and account taken
                ' from the fields named with 3rdParty; they do not replace the main ship-to values
                ' above.
                .Add("@TPShipToNumber", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToNumber
                .Add("@TPShipToAttentionName", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToAttention
                .Add("@TPShipToName", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToName
                .Add("@TPShipToAddress1", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToAddress1
                .Add("@TPShipToAddress2", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToAddress2
                .Add("@TPShipToAddress3", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToAddress3
                .Add("@TPShipToCity", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToCity
                .Add("@TPShipToState", SqlDbType.VarChar, 10).Value = _ups3rdPartyShipToState
                .Add("@TPShipToZip", SqlDbType.VarChar, 10).Value = _ups3rdPartyShipToZip
                .Add("@TPShipToPhone", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToPhone
                .Add("@TPShipToPhoneExt", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToPhoneExt
                .Add("@TPShipToFax", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToFax
                .Add("@TPShipToCountry", SqlDbType.VarChar, 50).Value = _ups3rdPartyShipToCountry
                .Add("@TPAccountNumber", SqlDbType.VarChar, 50).Value = _ups3rdPartyAccountNumber
                .Add("@TPChargeType", SqlDbType.Int).Value = _ups3rdPartyChargeType
                ' Each BST and BDT billing group pairs a payment-type code sent as SmallInt with
                ' account and card text; the codes are passed as numbers without translation here.
                .Add("@UPSIntBST_Payment_Type_SI", SqlDbType.SmallInt).Value = _upsToolsBSTPaymentType
                .Add("@UPSIntBST_Account_Number_VC", SqlDbType.VarChar, 50).Value = _upsToolsBSTAccountNumber
                .Add("@UPSIntBST_Charge_Card_VC", SqlDbType.VarChar, 50).Value = _upsToolsBDTChargeCard
                .Add("@UPSIntBST_Charge_Card_Type_SI", SqlDbType.SmallInt).Value = _upsToolsBDTChargeCardType
                .Add("@UPSIntBST_Charge_Card_Expiration_Date_VC", SqlDbType.VarChar, 50).Value = _upsToolsBDTChargeCardExpirationDate
                .Add("@UPSIntBDT_Payment_Type_SI", SqlDbType.SmallInt).Value = _upsToolsBDTPaymentType
                .Add("@UPSIntBDT_Account_Number_VC", SqlDbType.VarChar, 50).Value = _upsToolsBDTAccountNumber
                .Add("@UPSToolsBST3rdPartyCountry", SqlDbType.VarChar, 50).Value = _upsToolsBST3rdPartyCountry
                .Add("@UPSToolsBST3rdPartyPostalCode", SqlDbType.VarChar, 50).Value = _upsToolsBST3rdPartyPostalCode
                .Add("@UPSToolsBDT3rdPartyCountry", SqlDbType.VarChar, 50).Value = _upsToolsBDT3rdPartyCountry
                .Add("@UPSToolsBDT3rdPartyPostalCode", SqlDbType.VarChar, 50).Value = _upsToolsBDT3rdPartyPostalCode
                .Add("@BSTPaymentType", SqlDbType.SmallInt).Value = _fedexBillingBSTPaymentType
                .Add("@BSTAccountNumber", SqlDbType.VarChar, 50).Value = _fedexBillingBSTAccountNumber
                .Add("@BSTThirdCountry", SqlDbType.VarChar, 50).Value = _fedexBillingBSTThirdCountry
                .Add("@BDTPaymentType", SqlDbType.SmallInt).Value = _fedexBillingBDTPaymentType
                .Add("@BDTAccountNumber", SqlDbType.VarChar, 50).Value = _fedexBillingBDTAccountNumber
                .Add("@BDTThirdCountry", SqlDbType.VarChar, 50).Value = _fedexBillingBDTThirdCountry
                .Add("@FedExCreditCardNumber", SqlDbType.VarChar, 50).Value = _fedexBillingCreditCardNumber
                .Add("@FedExCreditCardExpire", SqlDbType.VarChar, 10).Value = _fedexBillingCreditCardExpire
                .Add("@FedExCreditCardType", SqlDbType.VarChar, 5).Value = _fedexBillingCreditCardType
                .Add("@DHLBSTPaymentType", SqlDbType.SmallInt).Value = _dhlBillingBSTPaymentType
                .Add("@DHLBSTAccountNumber", SqlDbType.VarChar, 50).Value = _dhlBillingBSTAccountNumber
                .Add("@DHLBDTPaymentType", SqlDbType.SmallInt).Value = _dhlBillingBDTPaymentType
                .Add("@DHLBDTAccountNumber", SqlDbType.VarChar, 50).Value = _dhlBillingBDTAccountNumber
                .Add("@DHLBDTChargeCard", SqlDbType.VarChar, 50).Value = _dhlBillingBDTChargeCard
                .Add("@DHLBDTChargeCardType", SqlDbType.SmallInt).Value = _dhlBillingBDTChargeCardType
                .Add("@DHLBDTCardApproval", SqlDbType.VarChar, 50).Value = _dhlBillingBDTCardApproval
                .Add("@DHLBDTCardExpiration", SqlDbType.VarChar, 50).Value = _dhlBillingBDTCardExpiration
                .Add("@DHLBSTDomesticPaymentType", SqlDbType.SmallInt).Value = _dhlBillingBSTDomesticPaymentType
                .Add("@DHLBSTDomesticAccountNumber", SqlDbType.VarChar, 50).Value = _dhlBillingBSTDomesticAccountNumber
                ' Release and ship-alert flags are Bits; the e-mail addresses and message next to
                ' them are each capped at 50 characters, so a longer message is cut to its first
                ' 50.
                .Add("@ReleaseFlag", SqlDbType.Bit).Value = _fedexEmailReleaseFlag
                .Add("@ReleaseNumber", SqlDbType.VarChar, 50).Value = _fedexEmailReleaseNumber
                .Add("@ShipAlertFlag", SqlDbType.Bit).Value = _fedexEmailShipAlertFlag
                .Add("@SenderEmail", SqlDbType.VarChar, 50).Value = _fedexEmailSenderEmail
                .Add("@RecipientEmail", SqlDbType.VarChar, 50).Value = _fedexEmailRecipientEmail
                .Add("@OtherEmail1", SqlDbType.VarChar, 50).Value = _fedexEmailOtherEmail1
                .Add("@OtherEmail2", SqlDbType.VarChar, 50).Value = _fedexEmailOtherEmail2
                .Add("@EmailMsg", SqlDbType.VarChar, 50).Value = _fedexEmailEmailMessage
                ' The QV contacts come in numbered sets: five e-mail addresses with a type and a
                ' level each, then two fax numbers with the same. Slot n of each list belongs
                ' together, so moving a value between slots changes which type and level apply to
                ' it.
                .Add("@QVEmail1", SqlDbType.VarChar, 50).Value = _upsQVEmail1
                .Add("@QVEmail2", SqlDbType.VarChar, 50).Value = _upsQVEmail2
                .Add("@QVEmail3", SqlDbType.VarChar, 50).Value = _upsQVEmail3
                .Add("@QVEmail4", SqlDbType.VarChar, 50).Value = _upsQVEmail4
                .Add("@QVEmail5", SqlDbType.VarChar, 50).Value = _upsQVEmail5
                .Add("@QVEmailType1", SqlDbType.SmallInt).Value = _upsQVEmailType1
                .Add("@QVEmailType2", SqlDbType.SmallInt).Value = _upsQVEmailType2
                .Add("@QVEmailType3", SqlDbType.SmallInt).Value = _upsQVEmailType3
                .Add("@QVEmailType4", SqlDbType.SmallInt).Value = _upsQVEmailType4
                .Add("@QVEmailType5", SqlDbType.SmallInt).Value = _upsQVEmailType5
                .Add("@QVEmailLevel1", SqlDbType.SmallInt).Value = _upsQVEmailLevel1
                .Add("@QVEmailLevel2", SqlDbType.SmallInt).Value = _upsQVEmailLevel2
                .Add("@QVEmailLevel3", SqlDbType.SmallInt).Value = _upsQVEmailLevel3
                .Add("@QVEmailLevel4", SqlDbType.SmallInt).Value = _upsQVEmailLevel4
                .Add("@QVEmailLevel5", SqlDbType.SmallInt).Value = _upsQVEmailLevel5
                .Add("@QVFax1", SqlDbType.VarChar, 50).Value = _upsQVFax1
                .Add("@QVFax2", SqlDbType.VarChar, 50).Value = _upsQVFax2
                .Add("@QVFaxType1", SqlDbType.SmallInt).Value = _upsQVFaxType1
                .Add("@QVFaxType2", SqlDbType.SmallInt).Value = _upsQVFaxType2
                .Add("@QVFaxLevel1", SqlDbType.SmallInt).Value = _upsQVFaxLevel1
                .Add("@QVFaxLevel2", SqlDbType.SmallInt).Value = _upsQVFaxLevel2
                .Add("@QVAttnName", SqlDbType.VarChar, 50).Value = _upsQVAttnName
                .Add("@QVAttnPhoneNumber", SqlDbType.VarChar, 50).Value = _upsQVAttnPhoneNumber
                .Add("@QVSubjectCode", SqlDbType.SmallInt).Value = _upsQVSubjectCode
                .Add("@QVReplyEmail", SqlDbType.VarChar, 50).Value = _upsQVReplyEmail
                .Add("@QVFailureEmail", SqlDbType.VarChar, 50).Value = _upsQVFailureEmail
                .Add("@QVLocationID", SqlDbType.VarChar, 10).Value = _upsQVLocationID
                .Add("@AliasID", SqlDbType.Int).Value = _aliasCompanyID
                .Add("@AliasCompany", SqlDbType.VarChar, 50).Value = _aliasCompanyName
                .Add("@AliasAddress1", SqlDbType.VarChar, 50).Value = _aliasAddress1
                .Add("@AliasAddress2", SqlDbType.VarChar, 50).Value = _aliasAddress2
                .Add("@AliasAddress3", SqlDbType.VarChar, 50).Value = _aliasAddress3
                .Add("@AliasCity", SqlDbType.VarChar, 50).Value = _aliasCity
                ' Char parameters are fixed length: a two-character code passes as is, a longer
                ' string is cut to its first two characters, and the server pads a one-character
                ' code with a space.
                .Add("@AliasDivisionCode", SqlDbType.Char, 2).Value = _aliasDivisionCode
                .Add("@AliasDivisionName", SqlDbType.VarChar, 50).Value = _aliasDivisionName
                .Add("@AliasCountryCode", SqlDbType.Char, 2).Value = _aliasCountryCode
                .Add("@AliasPostalCode", SqlDbType.VarChar, 50).Value = _aliasPostalCode
                .Add("@AliasCountryName", SqlDbType.VarChar, 50).Value = _aliasCountryName
                .Add("@AliasPhone", SqlDbType.VarChar, 15).Value = _aliasPhone
                .Add("@AliasContact", SqlDbType.VarChar, 50).Value = _aliasContact
                .Add("@RecordSTD", SqlDbType.Bit).Value = _recordSpendToDate
                ' Variable-length output parameters need an explicit size; 300 lets the procedure
                ' return up to 300 characters of message, which is read only when the return code
                ' is non-zero.
                .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
                ' Receives the key of the new row; its Value is filled in only after
                ' ExecuteNonQuery completes.
                .Add("@TransID", SqlDbType.Int).Direction = ParameterDirection.Output
            End With

            ' None query - insert
            Dim iRows As Integer = oCommand.ExecuteNonQuery()

            ' ExecuteNonQuery returns the number of rows the procedure affected; fewer than one
            ' means nothing was written, and a procedure running with NOCOUNT on reports -1, which
            ' also lands here. Because this check comes before the return-code check, a failure
            ' that writes no row surfaces with this generic text rather than the procedure's
            ' @Message.
            If iRows < 1 Then Throw New Exception("Transaction insertion failed")

            'check to see if the return value is non-zero
            If oCommand.Parameters("RETURN_VALUE").Value <> 0 Then
                ' Only the text before the first caret is kept as the error message: Invalid
                ' account^details yields Invalid account, and a message with no caret is used
                ' whole.
                Dim astBreaks() As String = oCommand.Parameters("@Message").Value.ToString.Split("^"c)
                ' ApplicationException marks a rejection reported by the procedure itself. This
                ' keeps it apart from the plain Exception used for a zero row count and the
                ' SqlException raised for server errors, so callers can tell them apart by type.
                Throw New ApplicationException(astBreaks(0))
            End If

            ' Get the value
            _mainID = oCommand.Parameters("@TransID").Value

            ' Reached only after a row was written, the return code was 0, and _mainID was set.
            Return True
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its original stack trace,
            ' so callers see where in this method it failed.
            Throw
        Finally
            ' Runs on success and on every exception to release the command. _connection and
            ' _transaction are not touched, so committing, rolling back and closing stay with
            ' whoever set them.
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If
        End Try

    End Function


#End Region

End Class
