' Saves the transaction held in this object's private fields as a new database row by calling one
' stored procedure, then keeps the row ID the database returns. InsertRequestTrans copies each
' field into a named parameter on a command bound to _connection, and joins _transaction when one
' is set. On success it writes the new ID into _mainID; a nonzero procedure return code becomes an
' ApplicationException carrying the text before the first '^' of the @Message output. The caller
' must fill the fields and open the connection first. Option Strict Off here is what lets the
' Object-typed parameter values be compared with 0 and assigned to _mainID without explicit casts.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Management


Partial Public Class CG2Transaction

#Region "Methods"

#Region "Database Methods"

#Region "Transaction Procedures"

    ''' <summary>
    ''' Inserts this record into the database.
    ''' </summary>
    ''' <returns>True if the record was inserted sucessfully, otherwise false.</returns>
    ''' <remarks></remarks>
    Private Function InsertRequestTrans() As Boolean

        ' Declared outside the Try and set to Nothing so the Finally block can see it; if the
        ' constructor throws, it stays Nothing and the Finally skips Dispose.
        Dim cmdInsert As SqlClient.SqlCommand = Nothing
        ' Everything that touches the database sits in this Try so the command is disposed whether
        ' the insert succeeds, the procedure reports a failure, or SqlClient throws.
        Try

            ' The command is bound to the shared _connection, which this method never opens or
            ' closes; the caller owns it and must have it open before ExecuteNonQuery runs, or
            ' SqlClient throws.
            cmdInsert = New SqlClient.SqlCommand("sp_Insert_Request_Transaction", _connection)
            ' When a local transaction is pending on the connection, SqlClient refuses to run a
            ' command whose Transaction property is not set, so it must be attached here; the
            ' insert then commits or rolls back with the caller's other work. With no transaction,
            ' the row is committed as soon as the procedure finishes.
            If Not _transaction Is Nothing Then cmdInsert.Transaction = _transaction
            ' As a stored-procedure call, the command text is taken as the procedure name and each
            ' parameter is sent by name, so the order of the Add calls below need not follow the
            ' procedure's declared order, but every name must match one of its parameters.
            cmdInsert.CommandType = CommandType.StoredProcedure

            ' Each Add returns the new SqlParameter, so Value or Direction is set on the same
            ' line. For variable-length types the size argument caps what is sent, and a longer
            ' string is cut without error: a 60-character value on a VarChar 50 parameter reaches
            ' the procedure as its first 50 characters. For fixed-width types such as Int, Money,
            ' Bit and Float the size does not change what is sent.
            With cmdInsert.Parameters
                ' A ReturnValue parameter receives the integer from the procedure's RETURN
                ' statement; its name is only a local key, and the check after execution looks it
                ' up by this exact spelling, so both must change together.
                .Add(New SqlClient.SqlParameter("RETURN_VALUE", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue
                ' Field values are passed as they stand, with no defaults or checks in this
                ' method. A reference-type field left as Nothing gives the parameter a Value of
                ' Nothing, which SqlClient treats as not supplied rather than as a database NULL,
                ' so the procedure's default applies or the call fails if that parameter has none.
                .Add("@AccountID", SqlDbType.Int).Value = _mainAccountID
                ' Float maps to a double; the actual and dimensional weights are both sent
                ' unchanged, and nothing here compares them or picks one over the other.
                .Add("@Ounces", SqlDbType.Float, 8).Value = _mainOunces
                .Add("@DimensionalOunces", SqlDbType.Float, 8).Value = _mainDimensionalOunces
                .Add("@CarrierID", SqlDbType.Int).Value = _mainCarrierID
                .Add("@NumberOfPieces", SqlDbType.Int).Value = _mainNumberOfPieces
                .Add("@BaseRate", SqlDbType.Money).Value = _mainBaseRate
                ' SQL datetime has a narrower range than .NET DateTime, so an unset field holding
                ' DateTime.MinValue makes ExecuteNonQuery fail with an overflow error instead of
                ' storing a value.
                .Add("@SystemDateTime", SqlDbType.DateTime).Value = _mainSystemDateTime
                .Add("@ManifestDateTime", SqlDbType.DateTime).Value = _mainManifestDateTime
                .Add("@Uploaded", SqlDbType.Bit).Value = _mainUploaded
                ' @Closed is typed Int rather than Bit, so the field's numeric value reaches the
                ' procedure as it is instead of being reduced to 0 or 1.
                .Add("@Closed", SqlDbType.Int).Value = _mainClosed
                .Add("@Zone", SqlDbType.VarChar, 50).Value = _mainZone
                .Add("@CompanyID", SqlDbType.Int).Value = _mainCompanyID
                .Add("@ShipFromID", SqlDbType.Int).Value = _mainShipFromID
                .Add("@TotalCharges", SqlDbType.Money).Value = _mainTotalCharge
                .Add("@CarrierNumberID", SqlDbType.Int).Value = _mainCarrierNumberID
                .Add("@MachineKey", SqlDbType.VarChar, 50).Value = _mainMachineKey

                ' The estimated delivery date and time go in as text of at most eight characters
                ' each; nothing is parsed or checked here, and longer text is cut to eight.
                .Add("@EstDelDate", SqlDbType.VarChar, 8).Value = _internetEstimatedDeliveryDate
                .Add("@EstDelTime", SqlDbType.VarChar, 8).Value = _internetEstimatedDeliveryTime
                .Add("@SignBy", SqlDbType.VarChar, 50).Value = _internetSignedBy
                .Add("@RecordStatus", SqlDbType.VarChar, 50).Value = _internetRecordStatus
                .Add("@SatDelivery", SqlDbType.Bit).Value = _internetSaturdayDelivery

                ' Account values for the shipment; @AccountNumber1 and @AccountAlias allow 128
                ' characters while the other account numbers and names stop at 50.
                .Add("@ShipperID", SqlDbType.Int).Value = _shipperID
                .Add("@AccountNumber1", SqlDbType.VarChar, 128).Value = _accountNumber1
                .Add("@AccountName1", SqlDbType.VarChar, 50).Value = _accountName1
                .Add("@AccountGroup", SqlDbType.VarChar, 50).Value = _accountGroup
                .Add("@AccountAlias", SqlDbType.VarChar, 128).Value = _accountAliasNumber
                .Add("@AccountNumber2", SqlDbType.VarChar, 50).Value = _accountNumber2
                .Add("@AccountName2", SqlDbType.VarChar, 50).Value = _accountName2
                .Add("@AccountNumber3", SqlDbType.VarChar, 50).Value = _accountNumber3
                .Add("@AccountName3", SqlDbType.VarChar, 50).Value = _accountName3
                ' Ten free-text comment slots of up to 150 characters each, sent whether filled or
                ' not.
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

                ' Meter readings and batch counters are sent as captured; any difference between
                ' starting and ending registers is left to the procedure or later code, since none
                ' is computed here.
                .Add("@MeterNumber", SqlDbType.VarChar, 50).Value = _meterNumber
                ' Money parameters hold amounts with four decimal places on the server side; the
                ' fields are passed without rounding in this method.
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

                ' Optional service charges follow, mostly as amount, fee and article-number
                ' groups; an unused service is sent with whatever its field holds, and this method
                ' does not leave out unused ones.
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

                ' Five custom service slots, each with a name capped at 25 characters, a fee and a
                ' used flag; only slots 4 and 5 also carry a separate Value amount.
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
                ' Slot 4 sends @CustomSS4Value alongside its fee, a parameter slots 1 to 3 do not
                ' have.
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

                ' Bit parameters take the field's Boolean, sent as 1 for True and 0 for False.
                .Add("@HoldForPickup", SqlDbType.Bit).Value = _holdForPickup
                .Add("@EReturnReceipt", SqlDbType.Bit).Value = _eReturnReceipt
                .Add("@FlatRateManualHandlingFee", SqlDbType.Money).Value = _manualHcFixed
                ' The flat manual handling fee goes in as Money and the percentage as an unsized
                ' Float; both are sent as they stand, and how they combine is not worked out in
                ' this method.
                .Add("@PercentageManualHandlingFee", SqlDbType.Float).Value = _manualHcPercent
                .Add("@Alcohol", SqlDbType.Bit).Value = _alcohol
                .Add("@SmartPostAddressService", SqlDbType.Bit).Value = _smartPostAddressSvc
                .Add("@SmartPostReturnService", SqlDbType.Bit).Value = _smartPostReturnSvc
                .Add("@SmartPostChangeService", SqlDbType.Bit).Value = _smartPostChangeSvc
                .Add("@SmartPostForwardingService", SqlDbType.Bit).Value = _smartPostForwardingSvc
                .Add("@SmartPostCarrierLeave", SqlDbType.Bit).Value = _smartPostCarLeave
                .Add("@FedExPriorityAlert", SqlDbType.Money).Value = _fxPriorityAlert

                ' Shipment detail values; despite the _strings prefix on many of their fields,
                ' this group also carries Int, Float, Money and DateTime parameters, each typed to
                ' its field.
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
                ' The RTI reference is split into an integer offset and a text part of up to 50
                ' characters, both sent as stored in their fields.
                .Add("@RTIReferenceOffset", SqlDbType.Int).Value = _stringsRTIReferenceOffset
                .Add("@RTIReferenceText", SqlDbType.VarChar, 50).Value = _stringsRTIReferenceText
                ' Begin and end times are subject to the same SQL datetime range as the system and
                ' manifest times, so unset minimum values fail the whole insert.
                .Add("@BeginTime", SqlDbType.DateTime).Value = _stringsBeginTime
                .Add("@EndTime", SqlDbType.DateTime).Value = _stringsEndTime
                .Add("@ShipTrackingNumber", SqlDbType.VarChar, 50).Value = _stringsShipTrackingNumber
                .Add("@AltInsuranceFlatFee", SqlDbType.Money).Value = _stringsAltInsuranceFlatFee
                .Add("@AltInsurancePercent", SqlDbType.Float, 8).Value = _stringsAltInsurancePercent
                .Add("@HazMatType", SqlDbType.Int).Value = _stringsHazmatType
                .Add("@HazMatWt", SqlDbType.Float, 8).Value = _stringsHazmatWT
                .Add("@DimWtLength", SqlDbType.Float, 8).Value = _stringsDimWeightLength
                .Add("@DimWtWidth", SqlDbType.Float, 8).Value = _stringsDimWeightWidth
                .Add("@DimWtHeight", SqlDbType.Float, 8).Value = _stringsDimWeightHeight
                ' The ship date goes in as text of up to 150 characters, not as a DateTime, so
                ' whatever text the field holds is stored without date checking.
                .Add("@ShipDate", SqlDbType.VarChar, 150).Value = _stringsShipDate
                .Add("@FedExPickup", SqlDbType.Int).Value = _stringsFedexPickup
                .Add("@FedExAdmissPkgType", SqlDbType.VarChar, 50).Value = _stringsFedexAdmissPkgType
                .Add("@DHLDomInsuranceType", SqlDbType.Int).Value = _stringsDHLDomInsuranceType
                .Add("@IntlDocDescription", SqlDbType.VarChar, 50).Value = _stringsIntlDocDescription
                .Add("@IntlShipDescription", SqlDbType.VarChar, 50).Value = _stringsIntlShipDescription
                .Add("@MPINumOfPkgs", SqlDbType.Int).Value = _stringsMPINumOfPackages
                .Add("@SEDIDType", SqlDbType.Int).Value = _stringsSEDIDType
                .Add("@SEDSendersEIN", SqlDbType.VarChar, 50).Value = _stringsSEDSendersEIN
                .Add("@SEDNum", SqlDbType.VarChar, 50).Value = _stringsSEDNum
                .Add("@DHLIntlPkgType", SqlDbType.Int).Value = _stringsDHLIntlPkgType
                .Add("@MPIID", SqlDbType.Int).Value = _stringsMPIID
                .Add("@UserGroup", SqlDbType.VarChar, 50).Value = _stringsUserGroup

                ' Shipment flags, each a Bit taken straight from its Boolean field; none depends
                ' on another in this method.
                .Add("@HundredWeightCandidate", SqlDbType.Bit).Value = _flagsHundredWeightCandidate
                .Add("@HundredWeightShipped", SqlDbType.Bit).Value = _flagsHundredWeightShipped
                .Add("@Document", SqlDbType.Bit).Value = _flagsDocument
                .Add("@IntraBMC", SqlDbType.Bit).Value = _flagsIntraBMC
                .Add("@MailManifested", SqlDbType.Bit).Value = _flagsMailManifested
                .Add("@DeliveryConfirmation", SqlDbType.Bit).Value = _flagsDeliveryConfirmation
                .Add("@UPSShipperRelease", SqlDbType.Bit).Value = _flagsUPSShipperRelease
                .Add("@ModifiedRecord", SqlDbType.Bit).Value = _flagsModifiedRecord
                .Add("@USPSWaiveSig", SqlDbType.Bit).Value = _flagsUSPSWaiveSignature
                .Add("@USPSNoHoliday", SqlDbType.Bit).Value = _flagsUSPSNoHoliday
                .Add("@USPSNoWeekend", SqlDbType.Bit).Value = _flagsUSPSNoWeekend
                .Add("@MPI", SqlDbType.Bit).Value = _flagsMPI
                .Add("@MPIIdenticalPkgs", SqlDbType.Bit).Value = _flagsMPIIdenticalPackages
                .Add("@IntlBillingPage", SqlDbType.Bit).Value = _flagsInternationalBillingPage
                .Add("@NeedSED", SqlDbType.Bit).Value = _flagsNeedSED
                .Add("@PrintComInvoice", SqlDbType.Bit).Value = _flagsPrintComInvoice
                .Add("@SEDNotRequired", SqlDbType.Bit).Value = _flagsSEDNotRequired
                .Add("@DocCustValue", SqlDbType.Bit).Value = _flagsDocCustValue
                .Add("@UPSHundredWt", SqlDbType.Bit).Value = _flagsUPSHundredWeight
                .Add("@FedExMultiWt", SqlDbType.Bit).Value = _flagsFedexMultiWeight
                .Add("@ManualHandling", SqlDbType.Bit).Value = _flagsManualHandling
                .Add("@CancelHandling", SqlDbType.Bit).Value = _flagsCancelHandling
                .Add("@Pending", SqlDbType.Bit).Value = _flagsPending
                .Add("@RentaRa", SqlDbType.Bit).Value = _flagsRentaRa

                ' Destination address; state and ZIP are capped at 10 characters and the tax ID at
                ' 15, so longer entries are cut before they reach the database.
                .Add("@ShipToID", SqlDbType.Int).Value = _shipToID
                .Add("@ShipToNumber", SqlDbType.VarChar, 50).Value = _shipToNumber
                .Add("@ShipToAttentionName", SqlDbType.VarChar, 50).Value = _shipToAttentionName
                .Add("@ShipToName", SqlDbType.VarChar, 50).Value = _shipToName
                .Add("@ShipToAddress1", SqlDbType.VarChar, 50).Value = _shipToAddress1
                .Add("@ShipToAddress2", SqlDbType.VarChar, 50).Value = _shipToAddress2
                .Add("@ShipToAddress3", SqlDbType.VarChar, 50).Value = _shipToAddress3
                .Add("@ShipToCity", SqlDbType.VarChar, 50).Value = _shipToCity
                .Add("@ShipToState", SqlDbType.VarChar, 10).Value = _shipToState
                .Add("@ShipToZip", SqlDbType.VarChar, 10).Value = _shipToZipCode
                .Add("@ShipToResidential", SqlDbType.Bit).Value = _shipToResidentialFlag
                .Add("@OrderDownload", SqlDbType.Bit).Value = _shipToOrderDownload
                .Add("@ShipToPhone", SqlDbType.VarChar, 50).Value = _shipToPhoneNumber
                .Add("@ShipToPhoneExt", SqlDbType.VarChar, 50).Value = _shipToPhoneExtension
                .Add("@ShipToFax", SqlDbType.VarChar, 50).Value = _shipToFaxNumber
                .Add("@ShipToCountry", SqlDbType.VarChar, 50).Value = _shipToCountry
                .Add("@ShipToTaxID", SqlDbType.VarChar, 15).Value = _shipToTaxID
                ' Parameter names and field names do not always match from here on, so tracing a
                ' column back to its source means reading the field on the right-hand side, not
                ' the parameter name.
                .Add("@AvailableToName", SqlDbType.VarChar, 50).Value = _privateAddress
                .Add("@PreferredCarrier", SqlDbType.Int).Value = _miscPreferredCarrier
                .Add("@CODOnly", SqlDbType.Bit).Value = _miscCODOnlyFlag
                .Add("@CODCashOnly", SqlDbType.Bit).Value = _miscCODCashOnlyFlag
                .Add("@GlobalEmail", SqlDbType.Bit).Value = _miscGlobalEmailFlag
                .Add("@AttnEmail", SqlDbType.Bit).Value = _miscAttnEmailFlag
                ' SmallInt parameters only hold values from -32768 to 32767; a field outside that
                ' range makes the command fail when it runs.
                .Add("@AddressValidation", SqlDbType.SmallInt).Value = _miscAddressValidation
                .Add("@AddressValidationDate", SqlDbType.VarChar, 25).Value = _miscAddressValidationDate
                .Add("@AttnEmailAddress", SqlDbType.VarChar, 50).Value = _attentionEmailAddress
                .Add("@AttnEmailEvent", SqlDbType.SmallInt).Value = _attentionEmailEvent
                .Add("@GlobalEmailName1", SqlDbType.VarChar, 50).Value = _globalEmailName1
                .Add("@GlobalEmailAddress1", SqlDbType.VarChar, 50).Value = _globalEmailAddress1
                .Add("@GlobalEmailEvent1", SqlDbType.SmallInt).Value = _globalEmailEvent1
                .Add("@GlobalEmailName2", SqlDbType.VarChar, 50).Value = _globalEmailName2
                .Add("@GlobalEmailAddress2", SqlDbType.VarChar, 50).Value = _globalEmailAddress2
                .Add("@GlobalEmailEvent2", SqlDbType.SmallInt).Value = _globalEmailEvent2
                .Add("@GlobalEmailName3", SqlDbType.VarChar, 50).Value = _globalEmailName3
                .Add("@GlobalEmailAddress3", SqlDbType.VarChar, 50).Value = _globalEmailAddress3
                .Add("@GlobalEmailEvent3", SqlDbType.SmallInt).Value = _globalEmailEvent3
                .Add("@GlobalEmailName4", SqlDbType.VarChar, 50).Value = _globalEmailName4
                .Add("@GlobalEmailAddress4", SqlDbType.VarChar, 50).Value = _globalEmailAddress4
                .Add("@GlobalEmailEvent4", SqlDbType.SmallInt).Value = _globalEmailEvent4
                .Add("@GlobalEmailName5", SqlDbType.VarChar, 50).Value = _globalEmailName5
                .Add("@GlobalEmailAddress5", SqlDbType.VarChar, 50).Value = _globalEmailAddress5
                .Add("@GlobalEmailEvent5", SqlDbType.SmallInt).Value = _globalEmailEvent5
                .Add("@GlobalEmailName6", SqlDbType.VarChar, 50).Value = _globalEmailName6
                .Add("@GlobalEmailAddress6", SqlDbType.VarChar, 50).Value = _globalEmailAddress6
                .Add("@GlobalEmailEvent6", SqlDbType.SmallInt).Value = _globalEmailEvent6
                .Add("@GlobalEmailName7", SqlDbType.VarChar, 50).Value = _globalEmailName7
                .Add("@GlobalEmailAddress7", SqlDbType.VarChar, 50).Value = _globalEmailAddress7
                .Add("@GlobalEmailEvent7", SqlDbType.SmallInt).Value = _globalEmailEvent7
                .Add("@GlobalEmailName8", SqlDbType.VarChar, 50).Value = _globalEmailName8
                .Add("@GlobalEmailAddress8", SqlDbType.VarChar, 50).Value = _globalEmailAddress8
                .Add("@GlobalEmailEvent8", SqlDbType.SmallInt).Value = _globalEmailEvent8
                .Add("@GlobalEmailName9", SqlDbType.VarChar, 50).Value = _globalEmailName9
                .Add("@GlobalEmailAddress9", SqlDbType.VarChar, 50).Value = _globalEmailAddress9
                .Add("@GlobalEmailEvent9", SqlDbType.SmallInt).Value = _globalEmailEvent9
                .Add("@GlobalEmailName10", SqlDbType.VarChar, 50).Value = _globalEmailName10
                .Add("@GlobalEmailAddress10", SqlDbType.VarChar, 50).Value = _globalEmailAddress10
                .Add("@GlobalEmailEvent10", SqlDbType.SmallInt).Value = _globalEmailEvent10
                .Add("@VerbalConfirmationName", SqlDbType.VarChar, 50).Value = _upsMiscVerbalConfirmationName
                .Add("@VerbalConfirmationPhone", SqlDbType.VarChar, 50).Value = _upsMiscVerbalConfirmationPhone
                .Add("@UPSAddressValid", SqlDbType.SmallInt).Value = _upsMiscAddressValidated
                .Add("@UPSAddressValidDate", SqlDbType.VarChar, 12).Value = _upsMiscAddressValidationDate
                ' Billing options are sent as SmallInt codes plus account and card text; the codes
                ' pass through without interpretation in this method.
                .Add("@PaymentType", SqlDbType.SmallInt).Value = _upsBillingPaymentType
                .Add("@ChargeType", SqlDbType.SmallInt).Value = _upsBillingChargeType
                ' Card number and expiry are plain VarChar values of 50 and 10 characters, stored
                ' as held in their fields.
                .Add("@UPSCreditCardNumber", SqlDbType.VarChar, 50).Value = _upsBillingCreditCardNumber
                .Add("@UPSCreditCardExpire", SqlDbType.VarChar, 10).Value = _upsBillingCreditCardExpire
                .Add("@AccountNumber", SqlDbType.VarChar, 50).Value = _upsBillingAccountNumber
                .Add("@ThirdPartyBillingNumber", SqlDbType.VarChar, 50).Value = _upsBillingThirdPartyBillingNumber
                .Add("@TaxID", SqlDbType.VarChar, 25).Value = _upsBillingTaxID
                ' The BST and BDT parameter groups each pair a SmallInt payment type with account,
                ' card and third-party text; the two groups are filled from separate fields and
                ' are independent here.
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
                ' A second carrier's BST and BDT billing groups follow the same pattern of payment
                ' type, account number and third-party country.
                .Add("@BSTPaymentType", SqlDbType.SmallInt).Value = _fedexBillingBSTPaymentType
                .Add("@BSTAccountNumber", SqlDbType.VarChar, 50).Value = _fedexBillingBSTAccountNumber
                .Add("@BSTThirdCountry", SqlDbType.VarChar, 50).Value = _fedexBillingBSTThirdCountry
                .Add("@BDTPaymentType", SqlDbType.SmallInt).Value = _fedexBillingBDTPaymentType
                .Add("@BDTAccountNumber", SqlDbType.VarChar, 50).Value = _fedexBillingBDTAccountNumber
                .Add("@BDTThirdCountry", SqlDbType.VarChar, 50).Value = _fedexBillingBDTThirdCountry
                .Add("@FedExCreditCardNumber", SqlDbType.VarChar, 50).Value = _fedexBillingCreditCardNumber
                .Add("@FedExCreditCardExpire", SqlDbType.VarChar, 10).Value = _fedexBillingCreditCardExpire
                .Add("@FedExCreditCardType", SqlDbType.VarChar, 5).Value = _fedexBillingCreditCardType
                ' A third carrier's billing groups repeat the pattern and add card type, approval
                ' and expiration values, plus a separate domestic payment type and account.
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
                ' Notification settings: a release flag and number, an alert flag, sender and
                ' recipient addresses, two extra addresses and a message limited to 50 characters.
                .Add("@ReleaseFlag", SqlDbType.Bit).Value = _fedexEmailReleaseFlag
                .Add("@ReleaseNumber", SqlDbType.VarChar, 50).Value = _fedexEmailReleaseNumber
                .Add("@ShipAlertFlag", SqlDbType.Bit).Value = _fedexEmailShipAlertFlag
                .Add("@SenderEmail", SqlDbType.VarChar, 50).Value = _fedexEmailSenderEmail
                .Add("@RecipientEmail", SqlDbType.VarChar, 50).Value = _fedexEmailRecipientEmail
                .Add("@OtherEmail1", SqlDbType.VarChar, 50).Value = _fedexEmailOtherEmail1
                .Add("@OtherEmail2", SqlDbType.VarChar, 50).Value = _fedexEmailOtherEmail2
                .Add("@EmailMsg", SqlDbType.VarChar, 50).Value = _fedexEmailEmailMessage
                ' Up to five email notification slots, each with address, type and level, plus two
                ' fax slots with type and level; the slots are independent and empty ones are
                ' still sent.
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
                ' Alternate sender identity; division and country codes use fixed Char 2
                ' parameters, so longer values are cut to two characters.
                .Add("@AliasID", SqlDbType.Int).Value = _aliasCompanyID
                .Add("@AliasCompany", SqlDbType.VarChar, 50).Value = _aliasCompanyName
                .Add("@AliasAddress1", SqlDbType.VarChar, 50).Value = _aliasAddress1
                .Add("@AliasAddress2", SqlDbType.VarChar, 50).Value = _aliasAddress2
                .Add("@AliasAddress3", SqlDbType.VarChar, 50).Value = _aliasAddress3
                .Add("@AliasCity", SqlDbType.VarChar, 50).Value = _aliasCity
                .Add("@AliasDivisionCode", SqlDbType.Char, 2).Value = _aliasDivisionCode
                .Add("@AliasDivisionName", SqlDbType.VarChar, 50).Value = _aliasDivisionName
                .Add("@AliasCountryCode", SqlDbType.Char, 2).Value = _aliasCountryCode
                .Add("@AliasPostalCode", SqlDbType.VarChar, 50).Value = _aliasPostalCode
                .Add("@AliasCountryName", SqlDbType.VarChar, 50).Value = _aliasCountryName
                .Add("@AliasPhone", SqlDbType.VarChar, 15).Value = _aliasPhone
                .Add("@AliasContact", SqlDbType.VarChar, 50).Value = _aliasContact
                ' Broker and hold-location fields use tighter limits than the rest, such as 35 for
                ' names and addresses, 14 for state and 16 for postal code, and values over those
                ' limits are cut.
                .Add("@FedExBrokerID", SqlDbType.VarChar, 12).Value = _fedexBrokerID
                .Add("@FedExBrokerName", SqlDbType.VarChar, 35).Value = _fedexBrokerName
                .Add("@FedExBrokerContact", SqlDbType.VarChar, 35).Value = _fedexBrokerContact
                .Add("@FedExBrokerCountry", SqlDbType.VarChar, 50).Value = _fedexBrokerCountry
                .Add("@FedExBrokerAddress1", SqlDbType.VarChar, 35).Value = _fedexBrokerAddress1
                .Add("@FedExBrokerAddress2", SqlDbType.VarChar, 35).Value = _fedexBrokerAddress2
                .Add("@FedEXBrokerCity", SqlDbType.VarChar, 35).Value = _fedexBrokerCity
                .Add("@FedExBrokerState", SqlDbType.VarChar, 14).Value = _fedexBrokerState
                .Add("@FedExBrokerPostalCode", SqlDbType.VarChar, 16).Value = _fedexBrokerPostalCode
                .Add("@FedExBrokerPhone", SqlDbType.VarChar, 15).Value = _fedexBrokerPhone
                .Add("@FedExBrokerFax", SqlDbType.VarChar, 15).Value = _fedexBrokerFax
                .Add("@FedExBrokerSSN", SqlDbType.VarChar, 18).Value = _fedexBrokerSSN
                .Add("@FedExBrokerEmail", SqlDbType.VarChar, 120).Value = _fedexBrokerEmail
                .Add("@FedExHoldLocation", SqlDbType.VarChar, 50).Value = _fedexHoldLocation
                .Add("@FedExHoldAddress", SqlDbType.VarChar, 35).Value = _fedexHoldAddress
                .Add("@FedExHoldCity", SqlDbType.VarChar, 35).Value = _fedexHoldCity
                .Add("@FedExHoldState", SqlDbType.VarChar, 14).Value = _fedexHoldState
                .Add("@FedExHoldPostalCode", SqlDbType.VarChar, 16).Value = _fedexHoldPostalCode
                .Add("@FedExHoldPhone", SqlDbType.VarChar, 15).Value = _fedexHoldPhone
                .Add("@FedExHoldCountry", SqlDbType.VarChar, 50).Value = _fedexHoldCountry
                ' 8000 is the largest size a non-MAX VarChar parameter allows, so notes longer
                ' than that are truncated to their first 8000 characters.
                .Add("@Notes", SqlDbType.VarChar, 8000).Value = _transactionNotes
                ' @RecordSTD is the last input parameter; everything after it is filled by the
                ' procedure.
                .Add("@RecordSTD", SqlDbType.Bit).Value = _recordSpendToDate
                ' An output VarChar parameter needs a nonzero Size, or SqlClient rejects the
                ' command; 300 is the most failure text that comes back, and anything longer is
                ' cut.
                .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output
                ' @TransID receives the new row's ID, read only after the return code has shown
                ' success.
                .Add("@TransID", SqlDbType.Int).Direction = ParameterDirection.Output

            End With

            ' Output and return values are set once this call returns. Errors the server raises
            ' come out here as SqlException and skip the return-code check below, going straight
            ' to the Catch.
            cmdInsert.ExecuteNonQuery()

            ' Zero is the only success value; any other return code, negative or positive, is
            ' treated as a failure. The comparison is late-bound because Value is an Object.
            If cmdInsert.Parameters.Item("RETURN_VALUE").Value <> 0 Then

                ' If the procedure left @Message NULL, Value is DBNull and ToString yields an
                ' empty string, so the exception below then has an empty message.
                Dim tempString As String = cmdInsert.Parameters.Item("@Message").Value.ToString()

                ' Only the text before the first caret is used: a message "A^B" produces "A", and
                ' a message with no caret is kept whole.
                Dim errors() As String = (tempString.Split(New Char() {"^"c}))

                ' The exception is caught by the Catch below and rethrown, so the caller receives
                ' it; _mainID is not touched on this path.
                Throw New System.ApplicationException(errors(0))

            End If

            ' Reached only after a zero return code; it overwrites _mainID with the key of the row
            ' just inserted, so later calls on this object refer to that row.
            _mainID = cmdInsert.Parameters.Item("@TransID").Value

            ' This is the only Return in the method: every failure leaves through an exception, so
            ' a caller gets True or an exception, never False.
            Return True

        Catch exThrown As Exception

            ' A bare Throw rethrows the same exception with its original stack trace, so
            ' SqlException and the ApplicationException above reach the caller unchanged after the
            ' Finally runs.
            Throw

        Finally

            ' The Finally runs on success and on every exception; the Nothing check covers the
            ' case where the command was never created.
            If Not cmdInsert Is Nothing Then

                ' Disposing the command frees its parameters and resources but leaves _connection
                ' and _transaction as they were, for the caller to commit, roll back or close.
                cmdInsert.Dispose()

                ' Clears the local reference; the method ends right after, so nothing reads it
                ' again.
                cmdInsert = Nothing

            End If

        End Try

    End Function

#End Region

#End Region

#End Region

End Class
