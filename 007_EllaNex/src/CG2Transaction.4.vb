Imports System.Data
Imports System.Data.SqlClient

Partial Public Class CG2Transaction

#Region " Class Declarations "

    ''' <summary>
    ''' Built only when _connection is still Nothing. Reopening a closed connection reuses this
    ''' string, so later changes to the source, catalog or credential fields are not picked up then.
    ''' </summary>
    Private _connectionString As String = ""
    ''' <summary>
    ''' Chooses which credentials BuildConnectionString joins. True uses _security; False, the
    ''' default, uses _user and _password.
    ''' </summary>
    Private _integratedSecurity As Boolean = False
    ''' <summary>
    ''' Read only when _integratedSecurity is True.
    ''' </summary>
    Private _security As String = "Integrated Security=SSPI"
    ''' <summary>
    ''' These four hold whole "Key=value" pairs, not bare values, and are joined with semicolons as
    ''' they stand. For example, "Data Source=SRV1" and "Initial Catalog=Ship" give "Data
    ''' Source=SRV1;Initial Catalog=Ship;Integrated Security=SSPI;".
    ''' </summary>
    Private _dataSource As String = "Data Source="
    ''' <summary>
    ''' The catalog pair is checked in both credential modes. Its bare default "Initial Catalog="
    ''' makes BuildConnectionString throw until a caller stores a pair with a value after the equals
    ''' sign, such as "Initial Catalog=Ship".
    ''' </summary>
    Private _catalog As String = "Initial Catalog="
    ''' <summary>
    ''' The user pair is checked and joined only when _integratedSecurity is False. With integrated
    ''' security this pair is left out of _connectionString entirely, whatever it holds.
    ''' </summary>
    Private _user As String = "User ID="
    ''' <summary>
    ''' Unlike the three pairs above, the password starts with no key at all, so a caller must store
    ''' the whole "Password=..." pair. Left empty, the joined string ends with an empty segment, for
    ''' example "Data Source=SRV1;Initial Catalog=Ship;User ID=op;;". No check in
    ''' BuildConnectionString looks at this field.
    ''' </summary>
    Private _password As String = ""

    '/*** Main Table Data ***/
    Private _mainID As Int64 = 0
    ''' <summary>
    ''' The account id is Int64, like _mainID. The other numeric ids in this block are Integer, so a
    ''' value too large for Integer fits only in these two.
    ''' </summary>
    Private _mainAccountID As Int64 = 0
    ''' <summary>
    ''' Held as Decimal, so fractional ounces are kept exactly rather than rounded as a Double might
    ''' be.
    ''' </summary>
    Private _mainOunces As Decimal = 0
    ''' <summary>
    ''' Starts at -1 rather than 0, unlike the other ids here. _pldCarId and _miscPreferredCarrier
    ''' start at -1 too.
    ''' </summary>
    Private _mainCarrierID As Integer = - 1
    Private _mainNumberOfPieces As Integer = 0
    Private _mainBaseRate As Decimal = 0
    ''' <summary>
    ''' Now is taken when the object is constructed, not when the row is recorded. An instance kept
    ''' for a while carries its creation time unless this is set. The same holds for
    ''' _mainManifestDateTime, _stringsBeginTime and _stringsEndTime.
    ''' </summary>
    Private _mainSystemDateTime As DateTime = Now
    Private _mainManifestDateTime As DateTime = Now
    Private _mainUploaded As Boolean = False
    ''' <summary>
    ''' This closed marker is an Integer, not a Boolean like _mainUploaded beside it, so it can hold
    ''' values other than 0 and 1.
    ''' </summary>
    Private _mainClosed As Integer = 0
    Private _mainZone As String = ""
    Private _mainCompanyID As Integer = 0
    Private _mainShipFromID As Integer = 0
    ''' <summary>
    ''' The total charge is not computed from the fee fields in this part of the class; it holds
    ''' whatever a caller stores, starting at 0.
    ''' </summary>
    Private _mainTotalCharge As Decimal = 0
    ''' <summary>
    ''' RecordG2Transaction compares this with 3 to decide its fee adjustment.
    ''' </summary>
    Private _mainCarrierNumberID As Integer = 0
    Private _mainMachineKey As String = ""
    Private _mainUniqueTransactionKey As String = ""

    '/*** IMB - Internet Macro Branding (removed from strmain on 03/4/14) ***/
    Private _shipperID As Integer = 0
    Private _internetEstimatedDeliveryDate As String = ""
    Private _internetEstimatedDeliveryTime As String = ""
    Private _internetSignedBy As String = ""
    Private _internetRecordStatus As String = ""
    Private _internetSaturdayDelivery As Boolean = False

    '/*** A/R ***/
    Private _accountNumber1 As String = ""
    Private _accountName1 As String = ""
    Private _accountGroup As String = ""
    Private _accountNumber2 As String = ""
    Private _accountName2 As String = ""
    Private _accountNumber3 As String = ""
    Private _accountName3 As String = ""
    Private _accountAliasNumber As String = ""

    '/*** Comments ***/
    Private _comment1 As String = ""
    Private _comment2 As String = ""
    Private _comment3 As String = ""
    Private _comment4 As String = ""
    Private _comment5 As String = ""
    Private _comment6 As String = ""
    Private _comment7 As String = ""
    Private _comment8 As String = ""
    Private _comment9 As String = ""
    Private _comment10 As String = ""

    '/*** Meter Data ***/
    Private _meterNumber As String = ""
    Private _meterStartingAscendingRegisterAmount As Decimal = 0D
    Private _meterStartingDescendingRegisterAmount As Decimal = 0D
    Private _meterEndingAscendingRegisterAmount As Decimal = 0D
    Private _meterEndingDescendingRegisterAmount As Decimal = 0D
    Private _meterStartBatchCounter As Integer = 0
    Private _meterEndBatchCounter As Integer = 0
    Private _meterNumberOfLetters As Integer = 0

    '/*** Job Data ***/
    Private _jobID As Integer = 0
    Private _jobNumber As String = ""
    Private _jobName As String = ""

    '/*** Fee Data ***/
    Private _codAmount As Decimal = 0D
    Private _codFee As Decimal = 0D
    Private _codArticleNumber As String = ""
    Private _insuranceAmount As Decimal = 0D
    Private _insuranceFee As Decimal = 0D
    Private _insuranceArticleNumber As String = ""
    Private _alternateInsuranceAmount As Decimal = 0D
    Private _alternateInsuranceFee As Decimal = 0D
    Private _registeredAmount As Decimal = 0D
    Private _registeredFee As Decimal = 0D
    Private _registeredArticleNumber As String = ""
    Private _certifiedFee As Decimal = 0D
    Private _certifiedArticleNumber As String = ""
    Private _returnReceiptFee As Decimal = 0D
    Private _returnReceiptMerchandiseFee As Decimal = 0D
    Private _returnReceiptMerchandiseArticleNumber As String = ""
    Private _specialDeliveryFee As Decimal = 0D
    Private _specialHandlingFee As Decimal = 0D
    Private _restrictedDeliveryFee As Decimal = 0D
    Private _returnServiceFee As Decimal = 0D
    Private _proofofDeliveryFee As Decimal = 0D
    Private _hazardousMaterialFee As Decimal = 0D
    Private _saturdayDeliveryFee As Decimal = 0D
    Private _saturdayPickupFee As Decimal = 0D
    Private _sundayDeliveryFee As Decimal = 0D
    ''' <summary>
    ''' RecordG2Transaction zeroes this when _mainCarrierNumberID is 3 and _signatureConfirmationFee
    ''' is also above zero.
    ''' </summary>
    Private _acknowledgementofDeliveryFee As Decimal = 0D
    ''' <summary>
    ''' These fees start at zero and stay as set. RecordG2Transaction changes only the
    ''' acknowledgement of delivery fee, not any of these.
    ''' </summary>
    Private _courierPickupFee As Decimal = 0D
    Private _oversizeFee As Decimal = 0D
    Private _quantumnViewFee As Decimal = 0D
    ''' <summary>
    ''' The delivery confirmation fee is not part of the carrier 3 adjustment. It keeps its value
    ''' even when the signature confirmation fee is also above zero.
    ''' </summary>
    Private _deliveryConfirmationFee As Decimal = 0D
    ''' <summary>
    ''' RecordG2Transaction reads only whether this fee is above zero, and never changes it. With
    ''' carrier number 3 a positive value here wins over a positive acknowledgement of delivery fee.
    ''' </summary>
    Private _signatureConfirmationFee As Decimal = 0D
    Private _palFee As Decimal = 0D
    ''' <summary>
    ''' Stored as a Decimal like the fees around it. Nothing here forces it to be positive or
    ''' negative.
    ''' </summary>
    Private _barcodeDiscount As Decimal = 0D
    Private _miscPostage As Decimal = 0D
    Private _handlingCharge As Decimal = 0D
    Private _residualShapeSurcharge As Decimal = 0D
    Private _shipNotificationFee As Decimal = 0D
    Private _callTagFee As Decimal = 0D
    ''' <summary>
    ''' This surcharge ends the fee block. Like the others it starts at 0D and is not touched by the
    ''' Record methods.
    ''' </summary>
    Private _fuelSurcharge As Decimal = 0D

    '/*** Fedex Surcharges ***/
    Private _fedExAppointment As Decimal = 0D
    Private _fedExAutoPOD As Decimal = 0D
    Private _fedExDateCertain As Decimal = 0D
    ''' <summary>
    ''' This one is a String, not a Decimal like its neighbours, so the date is kept as text with no
    ''' parsing here.
    ''' </summary>
    Private _fedExCertainDate As String = ""
    Private _fedExEvening As Decimal = 0D
    Private _fedExSignature As Decimal = 0D
    Private _deliveryDutyPaid As Decimal = 0D
    Private _areaSurcharge As Decimal = 0D

    '/*** Custom Surcharges ***/
    Private _customSS1Name As String = ""
    Private _customSS1Fee As Decimal = 0D
    Private _customSS1Used As Boolean = False
    Private _customSS2Name As String = ""
    Private _customSS2Fee As Decimal = 0D
    Private _customSS2Used As Boolean = False
    Private _customSS3Name As String = ""
    Private _customSS3Fee As Decimal = 0D
    Private _customSS3Used As Boolean = False
    Private _customSS4Name As String = ""
    ''' <summary>
    ''' Only slots 4 and 5 carry this extra Decimal value beside their fee. Slots 1 to 3 have a
    ''' name, a fee and a flag only.
    ''' </summary>
    Private _customSS4Value As Decimal = 0D
    Private _customSS4Fee As Decimal = 0D
    Private _customSS4Used As Boolean = False
    Private _customSS5Name As String = ""
    Private _customSS5Value As Decimal = 0D
    Private _customSS5Fee As Decimal = 0D
    Private _customSS5Used As Boolean = False

    '/*** Misc ***/
    Private _proactiveResponse As Decimal = 0D
    Private _carbonNeutral As Decimal = 0D
    Private _refrigeration As Decimal = 0D
    Private _holdForPickup As Boolean = False
    Private _eReturnReceipt As Boolean = False
    ''' <summary>
    ''' The manual handling charge has two forms: a fixed Decimal amount and a percent.
    ''' </summary>
    Private _manualHcFixed As Decimal = 0D
    ''' <summary>
    ''' Declared Double, yet set with the Decimal literal 0D. The value converts to 0.0 without
    ''' loss.
    ''' </summary>
    Private _manualHcPercent As Double = 0D

    ''' <summary>
    ''' Starts False. Nothing in the shown methods reads it.
    ''' </summary>
    Private _alcohol As Boolean = False

    '/*** SmartPost ***/
    Private _smartPostAddressSvc As Boolean = False
    Private _smartPostReturnSvc As Boolean = False
    Private _smartPostChangeSvc As Boolean = False
    Private _smartPostForwardingSvc As Boolean = False
    Private _smartPostCarLeave As Boolean = False

    '/*** Fedex Priority Alert ***/
    Private _fxPriorityAlert As Decimal = 0D

    '/*** Hazmat Number ***/
    Private _hazardousMaterialNumber As Integer = 0

    '/*** Hazmat Quantity ***/
    Private _hazardousMaterialQuantity As Integer = 0

    '/*** Strings Data ***/
    Private _stringsPackageNumber As String = ""
    Private _stringsTrackingNumber As String = ""
    Private _stringsMachineOperator As String = ""
    Private _stringsDestinationZone As String = ""
    Private _stringsPickupRecordNumber As String = ""
    Private _stringsReturnServiceType As String = ""
    ''' <summary>
    ''' Defaults to the text "0", not an empty string. _stringsSignatureConfirmation does the same.
    ''' </summary>
    Private _stringsOversizedType As String = "0"
    Private _stringsSignatureConfirmation As String = "0"
    Private _stringsAirborneHold As String = ""
    ''' <summary>
    ''' Non-empty default, kept unless a caller overwrites it.
    ''' </summary>
    Private _stringsPackageLetterType As String = "P-Customer Packaging"
    Private _stringsCallTagNumber As String = ""
    ''' <summary>
    ''' The RTI reference offset is an Integer starting at 0, while its text starts empty. Nothing
    ''' here ties the offset to the length of the text.
    ''' </summary>
    Private _stringsRTIReferenceOffset As Integer = 0
    Private _stringsRTIReferenceText As String = ""
    Private _stringsBeginTime As DateTime = Now
    Private _stringsEndTime As DateTime = Now

    ''' <summary>
    ''' The alternate insurance flat fee is Decimal, while the percent below is Double. The two
    ''' forms are kept side by side.
    ''' </summary>
    Private _stringsShipTrackingNumber As String = ""
    Private _stringsAltInsuranceFlatFee As Decimal = 0D
    Private _stringsAltInsurancePercent As Double = 0D
    Private _stringsHazmatType As Integer = 0
    ''' <summary>
    ''' The lowercase d suffix is still the Decimal type character, so each of these Double fields
    ''' starts from a Decimal zero converted to 0.0.
    ''' </summary>
    Private _stringsHazmatWT As Double = 0d
    Private _stringsDimWeightLength As Double = 0d
    Private _stringsDimWeightWidth As Double = 0d
    Private _stringsDimWeightHeight As Double = 0d
    ''' <summary>
    ''' The ship date is text, separate from the DateTime begin and end times above. It starts empty
    ''' rather than at Now.
    ''' </summary>
    Private _stringsShipDate As String = ""
    Private _stringsFedexPickup As Integer = 0
    Private _stringsFedexAdmissPkgType As String = ""
    Private _stringsDHLDomInsuranceType As Integer = 0
    Private _stringsIntlDocDescription As String = ""
    Private _stringsIntlShipDescription As String = ""

    '/*** Multi-Piece Shipment Strings ***/
    Private _stringsMPINumOfPackages As Integer = 0

    '/*** Strings for SED ***/
    Private _stringsSEDIDType As Integer = 0
    Private _stringsSEDSendersEIN As String = ""
    Private _stringsSEDNum As String = ""

    '/*** DHL International Packaging Types ***/
    Private _stringsDHLIntlPkgType As Integer = 0

    '/*** Multi-Piece Group ID Number ***/
    Private _stringsMPIID As Integer = 0

    '/*** User Group Name ***/
    Private _stringsUserGroup As String = ""

    '/*** UPS Rate For Alternative base Rate ***/
    Private _stringsUPSRFAPkgID As String = ""

    '/*** Return To Stock Id String ***/
    Private _stringsRTSId As String = String.Empty
    Private _stringsRTSUser As String = String.Empty
    Private _stringsRTSCreateDate As String = String.Empty

    '/*** Flags Data ***/
    Private _flagsHundredWeightCandidate As Boolean = False
    Private _flagsHundredWeightShipped As Boolean = False
    Private _flagsDocument As Boolean = False
    Private _flagsIntraBMC As Boolean = False
    Private _flagsMailManifested As Boolean = False
    Private _flagsDeliveryConfirmation As Boolean = False
    Private _flagsUPSShipperRelease As Boolean = False
    ''' <summary>
    ''' Like the others, this flag starts False and is not set by RecordG2Transaction when it
    ''' changes the acknowledgement fee.
    ''' </summary>
    Private _flagsModifiedRecord As Boolean = False
    Private _flagsUSPSWaiveSignature As Boolean = False
    Private _flagsUSPSNoHoliday As Boolean = False
    Private _flagsUSPSNoWeekend As Boolean = False
    Private _flagsMPI As Boolean = False
    Private _flagsMPIIdenticalPackages As Boolean = False
    Private _flagsInternationalBillingPage As Boolean = False
    Private _flagsNeedSED As Boolean = False
    Private _flagsPrintComInvoice As Boolean = False
    Private _flagsSEDNotRequired As Boolean = False
    Private _flagsDocCustValue As Boolean = False
    Private _flagsUPSHundredWeight As Boolean = False
    Private _flagsFedexMultiWeight As Boolean = False
    Private _flagsManualHandling As Boolean = False
    Private _flagsCancelHandling As Boolean = False
    Private _flagsXMLTransaction As Boolean = False
    Private _flagsPending As Boolean = False
    Private _flagsRentaRa As Boolean = False

    '/*** Ship To Data ***/
    Private _shipToID As Integer = 0
    Private _shipToNumber As String = ""
    Private _shipToAttentionName As String = ""
    Private _shipToName As String = ""
    Private _shipToAddress1 As String = ""
    Private _shipToAddress2 As String = ""
    Private _shipToAddress3 As String = ""
    Private _shipToCity As String = ""
    Private _shipToState As String = ""
    Private _shipToZipCode As String = ""
    ''' <summary>
    ''' The residential and order download flags are the only Booleans in the ship-to block.
    ''' </summary>
    Private _shipToResidentialFlag As Boolean = False
    Private _shipToOrderDownload As Boolean = False
    Private _shipToPhoneNumber As String = ""
    Private _shipToPhoneExtension As String = ""
    Private _shipToFaxNumber As String = ""
    Private _shipToCountry As String = ""
    Private _shipToTaxID As String = ""
    ''' <summary>
    ''' Defaults to "G2Public", not an empty string.
    ''' </summary>
    Private _privateAddress As String = "G2Public"

    '/*** Misc Ship To Data ***/
    Private _miscPreferredCarrier As Integer = - 1
    Private _miscCODOnlyFlag As Boolean = False
    Private _miscCODCashOnlyFlag As Boolean = False
    Private _miscGlobalEmailFlag As Boolean = False
    Private _miscAttnEmailFlag As Boolean = False
    ''' <summary>
    ''' The address validation status is an Integer, and its date is kept as text.
    ''' </summary>
    Private _miscAddressValidation As Integer = 0
    Private _miscAddressValidationDate As String = ""

    '/*** Attention Email ***/
    Private _attentionEmailAddress As String = ""
    Private _attentionEmailEvent As Integer = 0

    '/*** Global Emails ***/
    Private _globalEmailName1 As String = ""
    Private _globalEmailAddress1 As String = ""
    Private _globalEmailEvent1 As Integer = 0
    Private _globalEmailName2 As String = ""
    Private _globalEmailAddress2 As String = ""
    Private _globalEmailEvent2 As Integer = 0
    Private _globalEmailName3 As String = ""
    Private _globalEmailAddress3 As String = ""
    Private _globalEmailEvent3 As Integer = 0
    Private _globalEmailName4 As String = ""
    Private _globalEmailAddress4 As String = ""
    Private _globalEmailEvent4 As Integer = 0
    Private _globalEmailName5 As String = ""
    Private _globalEmailAddress5 As String = ""
    Private _globalEmailEvent5 As Integer = 0
    Private _globalEmailName6 As String = ""
    Private _globalEmailAddress6 As String = ""
    Private _globalEmailEvent6 As Integer = 0
    Private _globalEmailName7 As String = ""
    Private _globalEmailAddress7 As String = ""
    Private _globalEmailEvent7 As Integer = 0
    Private _globalEmailName8 As String = ""
    Private _globalEmailAddress8 As String = ""
    Private _globalEmailEvent8 As Integer = 0
    Private _globalEmailName9 As String = ""
    Private _globalEmailAddress9 As String = ""
    Private _globalEmailEvent9 As Integer = 0
    Private _globalEmailName10 As String = ""
    Private _globalEmailAddress10 As String = ""
    Private _globalEmailEvent10 As Integer = 0

    '/*** UPSWS Misc Values ***/
    Private _upsMiscVerbalConfirmationName As String = ""
    Private _upsMiscVerbalConfirmationPhone As String = ""
    Private _upsMiscAddressValidated As Integer = 0
    Private _upsMiscAddressValidationDate As String = ""

    '/*** UPS Billing and 3rd Party Data ***/
    Private _upsBillingPaymentType As Integer = 0
    Private _upsBillingChargeType As Integer = 0
    Private _upsBillingCreditCardNumber As String = ""
    Private _upsBillingCreditCardExpire As String = ""
    Private _upsBillingAccountNumber As String = ""
    Private _upsBillingThirdPartyBillingNumber As String = ""
    Private _upsBillingTaxID As String = ""
    ''' <summary>
    ''' These third-party ship-to fields repeat the shape of the main ship-to block and start empty.
    ''' The account number and charge type are kept last.
    ''' </summary>
    Private _ups3rdPartyShipToNumber As String = ""
    Private _ups3rdPartyShipToAttention As String = ""
    Private _ups3rdPartyShipToName As String = ""
    Private _ups3rdPartyShipToAddress1 As String = ""
    Private _ups3rdPartyShipToAddress2 As String = ""
    Private _ups3rdPartyShipToAddress3 As String = ""
    Private _ups3rdPartyShipToCity As String = ""
    Private _ups3rdPartyShipToState As String = ""
    Private _ups3rdPartyShipToZip As String = ""
    Private _ups3rdPartyShipToPhone As String = ""
    Private _ups3rdPartyShipToPhoneExt As String = ""
    Private _ups3rdPartyShipToFax As String = ""
    Private _ups3rdPartyShipToCountry As String = ""
    Private _ups3rdPartyAccountNumber As String = ""
    Private _ups3rdPartyChargeType As Integer = 0

    '/*** UPS Tools Import Data ***/
    Private _upsToolsBSTPaymentType As Integer = 0
    Private _upsToolsBSTAccountNumber As String = ""
    Private _upsToolsBDTChargeCard As String = ""
    Private _upsToolsBDTChargeCardType As Integer = 0
    Private _upsToolsBDTChargeCardExpirationDate As String = ""
    Private _upsToolsBDTPaymentType As Integer = 0
    Private _upsToolsBDTAccountNumber As String = ""
    Private _upsToolsBST3rdPartyCountry As String = ""
    Private _upsToolsBST3rdPartyPostalCode As String = ""
    Private _upsToolsBDT3rdPartyCountry As String = ""
    Private _upsToolsBDT3rdPartyPostalCode As String = ""

    '/*** Fedex Billing Type and 3rd Party Data ***/
    Private _fedexBillingBSTPaymentType As Integer = 0
    Private _fedexBillingBSTAccountNumber As String = ""
    Private _fedexBillingBSTThirdCountry As String = ""
    Private _fedexBillingBDTPaymentType As Integer = 0
    Private _fedexBillingBDTAccountNumber As String = ""
    Private _fedexBillingBDTThirdCountry As String = ""
    Private _fedexBillingCreditCardNumber As String = ""
    Private _fedexBillingCreditCardExpire As String = ""
    Private _fedexBillingCreditCardType As String = ""

    '/*** DHL Billing Type & 3rd Party Data ***/
    Private _dhlBillingBSTPaymentType As Integer = 0
    Private _dhlBillingBSTAccountNumber As String = ""
    Private _dhlBillingBDTPaymentType As Integer = 0
    Private _dhlBillingBDTAccountNumber As String = ""
    Private _dhlBillingBDTChargeCard As String = ""
    Private _dhlBillingBDTChargeCardType As Integer = 0
    Private _dhlBillingBDTCardApproval As String = ""
    Private _dhlBillingBDTCardExpiration As String = ""
    Private _dhlBillingBSTDomesticPaymentType As Integer = 0
    Private _dhlBillingBSTDomesticAccountNumber As String = ""

    '/*** FedEx Email ***/
    Private _fedexEmailReleaseFlag As Boolean = False
    Private _fedexEmailReleaseNumber As String = ""
    Private _fedexEmailShipAlertFlag As Boolean = False
    Private _fedexEmailSenderEmail As String = ""
    Private _fedexEmailRecipientEmail As String = ""
    Private _fedexEmailOtherEmail1 As String = ""
    Private _fedexEmailOtherEmail2 As String = ""
    Private _fedexEmailEmailMessage As String = ""

    '/*** UPS QV Email ***/
    Private _upsQVEmail1 As String = ""
    Private _upsQVEmail2 As String = ""
    Private _upsQVEmail3 As String = ""
    Private _upsQVEmail4 As String = ""
    Private _upsQVEmail5 As String = ""
    Private _upsQVEmailType1 As Integer = 0
    Private _upsQVEmailType2 As Integer = 0
    Private _upsQVEmailType3 As Integer = 0
    Private _upsQVEmailType4 As Integer = 0
    Private _upsQVEmailType5 As Integer = 0
    Private _upsQVEmailLevel1 As Integer = 0
    Private _upsQVEmailLevel2 As Integer = 0
    Private _upsQVEmailLevel3 As Integer = 0
    Private _upsQVEmailLevel4 As Integer = 0
    Private _upsQVEmailLevel5 As Integer = 0
    Private _upsQVFax1 As String = ""
    Private _upsQVFax2 As String = ""
    Private _upsQVFaxType1 As Integer = 0
    Private _upsQVFaxType2 As Integer = 0
    Private _upsQVFaxLevel1 As Integer = 0
    Private _upsQVFaxLevel2 As Integer = 0
    Private _upsQVAttnName As String = ""
    Private _upsQVAttnPhoneNumber As String = ""
    Private _upsQVSubjectCode As Integer = 0
    Private _upsQVReplyEmail As String = ""
    Private _upsQVFailureEmail As String = ""
    Private _upsQVLocationID As String = ""

    '/*** Alias Import Data ***/
    Private _aliasCompanyID As Integer = 0
    Private _aliasCompanyName As String = ""
    Private _aliasAddress1 As String = ""
    Private _aliasAddress2 As String = ""
    Private _aliasAddress3 As String = ""
    Private _aliasCity As String = ""
    Private _aliasDivisionCode As String = ""
    Private _aliasDivisionName As String = ""
    ''' <summary>
    ''' The alias country defaults to "US" and "UNITED STATES". The other alias fields start empty.
    ''' </summary>
    Private _aliasCountryCode As String = "US"
    Private _aliasPostalCode As String = ""
    Private _aliasCountryName As String = "UNITED STATES"
    Private _aliasPhone As String = ""
    Private _aliasContact As String = ""

    '/*** Fedex Broker Data ***/
    Private _fedexBrokerID As String = ""
    Private _fedexBrokerName As String = ""
    Private _fedexBrokerContact As String = ""
    Private _fedexBrokerCountry As String = ""
    Private _fedexBrokerAddress1 As String = ""
    Private _fedexBrokerAddress2 As String = ""
    Private _fedexBrokerCity As String = ""
    Private _fedexBrokerState As String = ""
    Private _fedexBrokerPostalCode As String = ""
    Private _fedexBrokerPhone As String = ""
    Private _fedexBrokerFax As String = ""
    Private _fedexBrokerSSN As String = ""
    Private _fedexBrokerEmail As String = ""

    '/*** Fedex Hold at Location Data ***/
    Private _fedexHoldLocation As String = ""
    Private _fedexHoldAddress As String = ""
    Private _fedexHoldCity As String = ""
    Private _fedexHoldState As String = ""
    Private _fedexHoldPostalCode As String = ""
    Private _fedexHoldPhone As String = ""
    Private _fedexHoldCountry As String = ""

    '/*** Transaction Notes Data ***/
    Private _transactionNotes As String = ""
    Private _recordSpendToDate As Boolean = False

#End Region
#Region " Properties "

#Region " Passle 200 properties "
    ''' <summary>
    ''' The ids are Integer and start at 0, while the ship-to number is text starting as
    ''' String.Empty.
    ''' </summary>
    Private _pldTransId As Integer = 0
    Private _pldShipToId As Integer = 0
    Private _pldShipToNum As String = String.Empty
    ''' <summary>
    ''' Starts at -1, matching the default of _mainCarrierID.
    ''' </summary>
    Private _pldCarId As Integer = - 1
    ''' <summary>
    ''' The package type and the three dimensions here are Integer, unlike the Double dimension
    ''' fields in the strings block, so fractional measures are not held in these.
    ''' </summary>
    Private _pldPkgType As Integer = 0
    Private _pldPkgLen As Integer = 0
    Private _pldPkgHt As Integer = 0
    Private _pldPkgWidth As Integer = 0
    ''' <summary>
    ''' This call tag fee is separate from _callTagFee in the fee block. Setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Private _pldCallTagFee As Decimal = 0D
    ''' <summary>
    ''' An Integer closed marker, like _mainClosed, kept separately from it.
    ''' </summary>
    Private _pldClosed As Integer = 0
    Private _pldSender As String = String.Empty
    Private _pldCwtSnglPcRating As Boolean = False
    Private _pldShipRef1 As String = String.Empty
    Private _pldShipRef2 As String = String.Empty
    Private _pldShipRefType1 As Integer = 0
    Private _pldShipRefType2 As Integer = 0
    Private _pldShipEmail1 As Boolean = False
    Private _pldShipEmail2 As Boolean = False
    Private _pldShipEmail3 As Boolean = False
    Private _pldShipEmail4 As Boolean = False
    Private _pldShipEmail5 As Boolean = False
    Private _pldShipFax1 As Boolean = False
    Private _pldShipFax2 As Boolean = False
    Private _pldInbound As Boolean = False
    Private _pldQvRate As Decimal = 0D
    Private _pldVerbalFee As Decimal = 0D
    Private _pldMerchDescription As String = String.Empty
    Private _pldPkgRef1 As String = String.Empty
    Private _pldPkgRef2 As String = String.Empty
    Private _pldPkgRef3 As String = String.Empty
    Private _pldPkgRef4 As String = String.Empty
    Private _pldPkgRef5 As String = String.Empty
    Private _pldPkgRefType1 As Integer = 0
    Private _pldPkgRefType2 As Integer = 0
    Private _pldPkgRefType3 As Integer = 0
    Private _pldPkgRefType4 As Integer = 0
    Private _pldPkgRefType5 As Integer = 0
    Private _pldPkgEmail1 As Boolean = False
    Private _pldPkgEmail2 As Boolean = False
    Private _pldPkgEmail3 As Boolean = False
    Private _pldPkgEmail4 As Boolean = False
    Private _pldPkgEmail5 As Boolean = False
    Private _pldPkgFax1 As Boolean = False
    Private _pldPkgFax2 As Boolean = False
    Private _pldShipFreeEmail1 As String = String.Empty
    Private _pldShipFreeEmail2 As String = String.Empty
    Private _pldShipFreeEmail3 As String = String.Empty
    Private _pldShipFreeEmail4 As String = String.Empty
    Private _pldShipFreeEmail5 As String = String.Empty
    Private _pldShipFreeFax1 As String = String.Empty
    Private _pldShipFreeFax2 As String = String.Empty
    Private _pldPkgFreeEmail1 As String = String.Empty
    Private _pldPkgFreeEmail2 As String = String.Empty
    Private _pldPkgFreeEmail3 As String = String.Empty
    Private _pldPkgFreeEmail4 As String = String.Empty
    Private _pldPkgFreeEmail5 As String = String.Empty
    Private _pldPkgFreeFax1 As String = String.Empty
    Private _pldPkgFreeFax2 As String = String.Empty
    Private _pldSpecialInstruct As String = String.Empty
    Private _pldEReturnLblEmail As String = String.Empty
    Private _pldEReturnLblMemo As String = String.Empty
    Private _pldEReturnLblFailEmail As String = String.Empty
#End Region

#Region " Main Table Properties "

    ''' <summary>
    ''' Every Pld200_ property below reads and writes its field directly, with no check or trimming.
    ''' Assigning Nothing to a string property stores Nothing in place of the String.Empty default.
    ''' </summary>
    Public Property Pld200_SenderName() As String
        Get
            Return _pldSender
        End Get
        Set(ByVal value As String)
            _pldSender = value
        End Set
    End Property

    ''' <summary>
    ''' The Boolean properties here default to False through their fields.
    ''' </summary>
    Public Property Pld200_CwtSinglePieceRating() As Boolean
        Get
            Return _pldCwtSnglPcRating
        End Get
        Set(ByVal value As Boolean)
            _pldCwtSnglPcRating = value
        End Set
    End Property

    ''' <summary>
    ''' The first shipment reference pairs with Pld200_ShipmentReferenceType1 below by number only.
    ''' Setting the text leaves the type at its default of 0.
    ''' </summary>
    Public Property Pld200_ShipmentReference1() As String
        Get
            Return _pldShipRef1
        End Get
        Set(ByVal value As String)
            _pldShipRef1 = value
        End Set
    End Property

    Public Property Pld200_ShipmentReference2() As String
        Get
            Return _pldShipRef2
        End Get
        Set(ByVal value As String)
            _pldShipRef2 = value
        End Set
    End Property

    ''' <summary>
    ''' The reference types are Integer codes starting at 0. Nothing here checks that a type is set
    ''' when its reference text is.
    ''' </summary>
    Public Property Pld200_ShipmentReferenceType1() As Integer
        Get
            Return _pldShipRefType1
        End Get
        Set(ByVal value As Integer)
            _pldShipRefType1 = value
        End Set
    End Property

    Public Property Pld200_ShipmentReferenceType2() As Integer
        Get
            Return _pldShipRefType2
        End Get
        Set(ByVal value As Integer)
            _pldShipRefType2 = value
        End Set
    End Property

    ''' <summary>
    ''' These five flags are kept apart from the five Pld200_ShipmentFreeEmail strings. Turning a
    ''' flag on neither fills nor needs an address.
    ''' </summary>
    Public Property Pld200_ShipmentEmail1() As Boolean
        Get
            Return _pldShipEmail1
        End Get
        Set(ByVal value As Boolean)
            _pldShipEmail1 = value
        End Set
    End Property

    Public Property Pld200_ShipmentEmail2() As Boolean
        Get
            Return _pldShipEmail2
        End Get
        Set(ByVal value As Boolean)
            _pldShipEmail2 = value
        End Set
    End Property

    Public Property Pld200_ShipmentEmail3() As Boolean
        Get
            Return _pldShipEmail3
        End Get
        Set(ByVal value As Boolean)
            _pldShipEmail3 = value
        End Set
    End Property

    Public Property Pld200_ShipmentEmail4() As Boolean
        Get
            Return _pldShipEmail4
        End Get
        Set(ByVal value As Boolean)
            _pldShipEmail4 = value
        End Set
    End Property

    Public Property Pld200_ShipmentEmail5() As Boolean
        Get
            Return _pldShipEmail5
        End Get
        Set(ByVal value As Boolean)
            _pldShipEmail5 = value
        End Set
    End Property

    ''' <summary>
    ''' Only two fax flags exist, against five email flags, matching the two free fax strings.
    ''' </summary>
    Public Property Pld200_ShipmentFax1() As Boolean
        Get
            Return _pldShipFax1
        End Get
        Set(ByVal value As Boolean)
            _pldShipFax1 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFax2() As Boolean
        Get
            Return _pldShipFax2
        End Get
        Set(ByVal value As Boolean)
            _pldShipFax2 = value
        End Set
    End Property

    ''' <summary>
    ''' A single Boolean, False by default.
    ''' </summary>
    Public Property Pld200_Inbound() As Boolean
        Get
            Return _pldInbound
        End Get
        Set(ByVal value As Boolean)
            _pldInbound = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a Decimal exactly as given, with no rounding to cents.
    ''' </summary>
    Public Property Pld200_QvRate() As Decimal
        Get
            Return _pldQvRate
        End Get
        Set(ByVal value As Decimal)
            _pldQvRate = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, so a negative fee is kept as it is.
    ''' </summary>
    Public Property Pld200_VerbalFee() As Decimal
        Get
            Return _pldVerbalFee
        End Get
        Set(ByVal value As Decimal)
            _pldVerbalFee = value
        End Set
    End Property

    ''' <summary>
    ''' This text goes into _pldMerchDescription.
    ''' </summary>
    Public Property Pld200_MerchantDescription() As String
        Get
            Return _pldMerchDescription
        End Get
        Set(ByVal value As String)
            _pldMerchDescription = value
        End Set
    End Property

    ''' <summary>
    ''' There are five package references, parallel to the two shipment references above. Each has
    ''' its own Integer type property further down.
    ''' </summary>
    Public Property Pld200_PackageReference1() As String
        Get
            Return _pldPkgRef1
        End Get
        Set(ByVal value As String)
            _pldPkgRef1 = value
        End Set
    End Property

    Public Property Pld200_PackageReference2() As String
        Get
            Return _pldPkgRef2
        End Get
        Set(ByVal value As String)
            _pldPkgRef2 = value
        End Set
    End Property

    Public Property Pld200_PackageReference3() As String
        Get
            Return _pldPkgRef3
        End Get
        Set(ByVal value As String)
            _pldPkgRef3 = value
        End Set
    End Property

    Public Property Pld200_PackageReference4() As String
        Get
            Return _pldPkgRef4
        End Get
        Set(ByVal value As String)
            _pldPkgRef4 = value
        End Set
    End Property

    Public Property Pld200_PackageReference5() As String
        Get
            Return _pldPkgRef5
        End Get
        Set(ByVal value As String)
            _pldPkgRef5 = value
        End Set
    End Property

    ''' <summary>
    ''' The package reference types are Integer codes starting at 0, numbered to match
    ''' Pld200_PackageReference1 to 5.
    ''' </summary>
    Public Property Pld200_PackageReferenceType1() As Integer
        Get
            Return _pldPkgRefType1
        End Get
        Set(ByVal value As Integer)
            _pldPkgRefType1 = value
        End Set
    End Property

    Public Property Pld200_PackageReferenceType2() As Integer
        Get
            Return _pldPkgRefType2
        End Get
        Set(ByVal value As Integer)
            _pldPkgRefType2 = value
        End Set
    End Property

    Public Property Pld200_PackageReferenceType3() As Integer
        Get
            Return _pldPkgRefType3
        End Get
        Set(ByVal value As Integer)
            _pldPkgRefType3 = value
        End Set
    End Property

    Public Property Pld200_PackageReferenceType4() As Integer
        Get
            Return _pldPkgRefType4
        End Get
        Set(ByVal value As Integer)
            _pldPkgRefType4 = value
        End Set
    End Property

    Public Property Pld200_PackageReferenceType5() As Integer
        Get
            Return _pldPkgRefType5
        End Get
        Set(ByVal value As Integer)
            _pldPkgRefType5 = value
        End Set
    End Property

    ''' <summary>
    ''' The package email flags mirror the shipment email flags. They are separate fields, so
    ''' setting a shipment flag does not set the package flag of the same number.
    ''' </summary>
    Public Property Pld200_PackageEmail1() As Boolean
        Get
            Return _pldPkgEmail1
        End Get
        Set(ByVal value As Boolean)
            _pldPkgEmail1 = value
        End Set
    End Property

    Public Property Pld200_PackageEmail2() As Boolean
        Get
            Return _pldPkgEmail2
        End Get
        Set(ByVal value As Boolean)
            _pldPkgEmail2 = value
        End Set
    End Property

    Public Property Pld200_PackageEmail3() As Boolean
        Get
            Return _pldPkgEmail3
        End Get
        Set(ByVal value As Boolean)
            _pldPkgEmail3 = value
        End Set
    End Property

    Public Property Pld200_PackageEmail4() As Boolean
        Get
            Return _pldPkgEmail4
        End Get
        Set(ByVal value As Boolean)
            _pldPkgEmail4 = value
        End Set
    End Property

    Public Property Pld200_PackageEmail5() As Boolean
        Get
            Return _pldPkgEmail5
        End Get
        Set(ByVal value As Boolean)
            _pldPkgEmail5 = value
        End Set
    End Property

    ''' <summary>
    ''' Two package fax flags, matching the two package free fax strings.
    ''' </summary>
    Public Property Pld200_PackageFax1() As Boolean
        Get
            Return _pldPkgFax1
        End Get
        Set(ByVal value As Boolean)
            _pldPkgFax1 = value
        End Set
    End Property

    Public Property Pld200_PackageFax2() As Boolean
        Get
            Return _pldPkgFax2
        End Get
        Set(ByVal value As Boolean)
            _pldPkgFax2 = value
        End Set
    End Property

    ''' <summary>
    ''' The free email strings accept any text. No address format is checked when one is stored.
    ''' </summary>
    Public Property Pld200_ShipmentFreeEmail1() As String
        Get
            Return _pldShipFreeEmail1
        End Get
        Set(ByVal value As String)
            _pldShipFreeEmail1 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFreeEmail2() As String
        Get
            Return _pldShipFreeEmail2
        End Get
        Set(ByVal value As String)
            _pldShipFreeEmail2 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFreeEmail3() As String
        Get
            Return _pldShipFreeEmail3
        End Get
        Set(ByVal value As String)
            _pldShipFreeEmail3 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFreeEmail4() As String
        Get
            Return _pldShipFreeEmail4
        End Get
        Set(ByVal value As String)
            _pldShipFreeEmail4 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFreeEmail5() As String
        Get
            Return _pldShipFreeEmail5
        End Get
        Set(ByVal value As String)
            _pldShipFreeEmail5 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFreeFax1() As String
        Get
            Return _pldShipFreeFax1
        End Get
        Set(ByVal value As String)
            _pldShipFreeFax1 = value
        End Set
    End Property

    Public Property Pld200_ShipmentFreeFax2() As String
        Get
            Return _pldShipFreeFax2
        End Get
        Set(ByVal value As String)
            _pldShipFreeFax2 = value
        End Set
    End Property

    ''' <summary>
    ''' The package free emails are separate from the shipment free emails of the same number.
    ''' </summary>
    Public Property Pld200_PackageFreeEmail1() As String
        Get
            Return _pldPkgFreeEmail1
        End Get
        Set(ByVal value As String)
            _pldPkgFreeEmail1 = value
        End Set
    End Property

    Public Property Pld200_PackageFreeEmail2() As String
        Get
            Return _pldPkgFreeEmail2
        End Get
        Set(ByVal value As String)
            _pldPkgFreeEmail2 = value
        End Set
    End Property

    Public Property Pld200_PackageFreeEmail3() As String
        Get
            Return _pldPkgFreeEmail3
        End Get
        Set(ByVal value As String)
            _pldPkgFreeEmail3 = value
        End Set
    End Property

    Public Property Pld200_PackageFreeEmail4() As String
        Get
            Return _pldPkgFreeEmail4
        End Get
        Set(ByVal value As String)
            _pldPkgFreeEmail4 = value
        End Set
    End Property

    Public Property Pld200_PackageFreeEmail5() As String
        Get
            Return _pldPkgFreeEmail5
        End Get
        Set(ByVal value As String)
            _pldPkgFreeEmail5 = value
        End Set
    End Property

    ''' <summary>
    ''' Two package free fax strings, stored as given.
    ''' </summary>
    Public Property Pld200_PackageFreeFax1() As String
        Get
            Return _pldPkgFreeFax1
        End Get
        Set(ByVal value As String)
            _pldPkgFreeFax1 = value
        End Set
    End Property

    Public Property Pld200_PackageFreeFax2() As String
        Get
            Return _pldPkgFreeFax2
        End Get
        Set(ByVal value As String)
            _pldPkgFreeFax2 = value
        End Set
    End Property

    ''' <summary>
    ''' The property sets no length limit, so any string, including Nothing, is stored.
    ''' </summary>
    Public Property Pld200_SpecialInstructions() As String
        Get
            Return _pldSpecialInstruct
        End Get
        Set(ByVal value As String)
            _pldSpecialInstruct = value
        End Set
    End Property

    ''' <summary>
    ''' The three electronic return label strings are an address, a memo and a failure address, each
    ''' stored on its own.
    ''' </summary>
    Public Property Pld200_ElectronicReturnLabelEmail() As String
        Get
            Return _pldEReturnLblEmail
        End Get
        Set(ByVal value As String)
            _pldEReturnLblEmail = value
        End Set
    End Property

    Public Property Pld200_ElectronicReturnLabelMemo() As String
        Get
            Return _pldEReturnLblMemo
        End Get
        Set(ByVal value As String)
            _pldEReturnLblMemo = value
        End Set
    End Property

    ''' <summary>
    ''' This is the last Pld200 property. Its failure address is not checked against the other
    ''' return label address.
    ''' </summary>
    Public Property Pld200_ElectronicReturnLabelFailEmail() As String
        Get
            Return _pldEReturnLblFailEmail
        End Get
        Set(ByVal value As String)
            _pldEReturnLblFailEmail = value
        End Set
    End Property

#End Region

#End Region
#Region " Constructors "

    ''' <summary>
    ''' All state comes from the field initializers, so the Now timestamps are fixed at this point.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region
#Region " Methods "

    ''' <summary>
    ''' Records the shipment on this instance's connection. Returns True on success and never
    ''' returns False; any failure is rethrown after the Finally block has handled the connection.
    ''' </summary>
    Public Function RecordG2Transaction() As Boolean

        ' Both opening the connection and inserting sit inside one Try, so the Finally close runs
        ' whichever of them fails.
        Try

            'Open Connection 
            If _connection Is Nothing Then
                ' On the first call the string must be built before opening, because
                ' OpenConnection uses whatever _connectionString holds.
                BuildConnectionString()
                ' If BuildConnectionString throws, OpenConnection is never reached and _connection
                ' stays Nothing. The Finally then skips Close, and the next call starts over with
                ' a fresh build.
                OpenConnection()
            ElseIf _connection.State = ConnectionState.Closed Then
                ' A closed connection is replaced by a new one built from the saved string. An
                ' open one skips both branches and is reused as it is.
                OpenConnection()
            End If

            ' This must run before the insert. For carrier number 3, when both the signature
            ' confirmation fee and the acknowledgement of delivery fee are above zero, only the
            ' signature fee is kept. The field itself is zeroed, so the instance keeps the change
            ' after the call. For example, fees of 2.50 and 1.75 become 2.50 and 0.
            If _mainCarrierNumberID = 3 Then
                ' And evaluates both comparisons, which has no side effect for two Decimal tests.
                ' A fee of exactly 0 on either side leaves both as they are: 2.50 and 0 stay 2.50
                ' and 0, and 0 and 1.75 stay 0 and 1.75.
                If _signatureConfirmationFee > 0 And _acknowledgementofDeliveryFee > 0 Then _acknowledgementofDeliveryFee = 0D
            End If

            'Insert Main Table Data
            InsertTrans()
            ' This is reached only when InsertTrans returns without throwing. The Finally block
            ' still runs before the caller gets True.
            Return True
        Catch ex As Exception
            ' Plain Throw keeps the original stack trace.
            Throw
        Finally
            'Close Connection if not Pending Transaction
            If _transaction Is Nothing Then
                ' Runs on success and failure alike. With no pending transaction the connection is
                ' closed on every call, so the next call reopens it from _connectionString.
                ' Closing a SqlConnection that is already closed does nothing.
                If Not _connection Is Nothing Then
                    ' Close is called, not Dispose, so _connection keeps a Closed object. That is
                    ' the state the ElseIf branch looks for on the next call.
                    _connection.Close()
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Follows the same open, reuse and close rules as RecordG2Transaction, without the carrier 3
    ''' fee adjustment.
    ''' </summary>
    Public Function RecordG2RequestTransaction() As Boolean

        ' The structure matches RecordG2Transaction. Any Record method can be the first call and
        ' build the shared connection string.
        Try

            'Open Connection
            If _connection Is Nothing Then
                ' This runs only when no Record method has created a connection yet. Later calls
                ' of any of the three reuse the string built here.
                BuildConnectionString()
                OpenConnection()
            ElseIf _connection.State = ConnectionState.Closed Then
                ' A closed connection is reopened from the saved string without rebuilding it, so
                ' changed source or credential fields take effect only while _connection is
                ' Nothing.
                OpenConnection()
            End If

            'Insert Main Table Data
            InsertRequestTrans()
            ' No carrier 3 fee adjustment happens before this insert, so the fees reach
            ' InsertRequestTrans exactly as set. That holds unless RecordG2Transaction already ran
            ' on this instance and zeroed the acknowledgement fee.
            Return True
        Catch ex As Exception
            ' The exception goes back to the caller after the Finally, so True is the only value
            ' this method returns.
            Throw
        Finally
            'Close Connection if not Pending Transaction
            If _transaction Is Nothing Then
                ' With a pending transaction the connection is left open, so later calls skip both
                ' open branches and reuse it.
                If Not _connection Is Nothing Then
                    _connection.Close()
                End If
            End If

        End Try

    End Function

    ''' <summary>
    ''' Follows the same open, reuse and close rules again, for the Passle 200 request.
    ''' </summary>
    Public Function RecordG2Pld200RequestTransaction() As Boolean

        ' The same open, insert and close sequence, with InsertPld200RequestTrans as the step in
        ' the middle.
        Try

            'Open Connection
            If _connection Is Nothing Then
                BuildConnectionString()
                ' The opened connection belongs to the instance, not to this call, and the other
                ' Record methods use it too.
                OpenConnection()
            ElseIf _connection.State = ConnectionState.Closed Then
                OpenConnection()
            End If
            'Insert Passle 200 Request Transaction Data
            InsertPld200RequestTrans()
            ' As in the other Record methods, reaching this line means the insert returned without
            ' an exception.
            Return True
        Catch ex As Exception
            Throw
        Finally
            'Close Connection if not Pending Transaction
            If _transaction Is Nothing Then
                If Not _connection Is Nothing Then
                    ' Closing here does not clear _connection, so the next call of any Record
                    ' method takes the reopen branch.
                    _connection.Close()
                End If
            End If

        End Try

    End Function

    ''' <summary>
    ''' Joins the stored pairs into _connectionString. It returns True whenever it returns at all; a
    ''' rejected pair throws ArgumentException.
    ''' </summary>
    Private Function BuildConnectionString() As Boolean
        ' Every path out of this method either sets _connectionString or throws. A throw leaves
        ' the previous value in place.
        Try

            ' The checks compare against the bare key, so they reject a pair with an empty value,
            ' such as "Data Source=" or "Data Source=   " after Trim.
            If _integratedSecurity Then
                ' Trim removes only outer whitespace, so "  Data Source=" is rejected too. "Data
                ' Source = " is not rejected, because after Trim it is "Data Source =", which
                ' differs from the bare key.
                If _dataSource.Trim = "Data Source=" Then Throw New ArgumentException("Data Source can NOT be an empty string!")
                If _catalog.Trim = "Initial Catalog=" Then Throw New ArgumentException("Initial Catalog can NOT be an empty string!")
                ' The result ends with a semicolon. _user and _password are not read on this
                ' branch, even when they are set.
                _connectionString = _dataSource & ";" & _catalog & ";" & _security & ";"
            Else
                ' These are the same two checks as on the integrated branch, run first, so a
                ' missing source is reported before a missing user.
                If _dataSource.Trim = "Data Source=" Then Throw New ArgumentException("Data Source can NOT be an empty string!")
                If _catalog.Trim = "Initial Catalog=" Then Throw New ArgumentException("Initial Catalog can NOT be an empty string!")
                ' Only the user pair is checked; the password pair is joined as given.
                If _user.Trim = "User ID=" Then Throw New ArgumentException("User ID can NOT be an empty string!")
                ' For example, "Data Source=SRV1", "Initial Catalog=Ship", "User ID=op" and
                ' "Password=pw" give "Data Source=SRV1;Initial Catalog=Ship;User
                ' ID=op;Password=pw;". Values are joined without quoting, so a semicolon inside a
                ' stored pair starts a new key.
                _connectionString = _dataSource & ";" & _catalog & ";" & _user & ";" & _password & ";"
            End If

            ' The Record methods call this as a statement and ignore the value. Failure reaches
            ' them only as an exception.
            Return True
        Catch ex As Exception
            ' The ArgumentException from the checks above passes on to the calling Record method,
            ' whose Catch rethrows it to its caller.
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Always creates a new SqlConnection and overwrites _connection. The Record methods reach it
    ''' only when _connection is Nothing or closed.
    ''' </summary>
    Private Function OpenConnection() As Boolean
        ' The Record methods call this both for the first connection and to replace a closed one.
        Try
            ' A new object each time means only _connectionString carries over from the old one;
            ' nothing else set on the previous connection does.
            _connection = New SqlConnection
            ' The string is set before Open, because Open reads the connection string it holds.
            _connection.ConnectionString = _connectionString
            ' A failure to open propagates to the calling Record method. Its Finally block then
            ' closes the unopened connection if no transaction is pending.
            _connection.Open()
            ' The Record methods ignore this value and rely on the exception path instead.
            Return True
        Catch ex As Exception
            ' Open failures, such as an unreachable server or rejected credentials, reach the
            ' Record method here and are rethrown to its caller after its Finally.
            Throw ex
        End Try

    End Function


#End Region

End Class
