' Resets the working state of a CG2Transaction to defaults so one instance can be reused from one
' shipment to the next. InitializeTransactionData clears the main record, the shared surcharge,
' fee and account values, the Strings and Flags groups, the ship-to data, the per-carrier billing
' and notification data, and the alias, broker and hold-location data. InitializePld200Data clears
' the separate _pld-prefixed group. Neither method calls the other, so a caller that needs both
' groups cleared must call both. The System.Windows.Forms import is compiled only when
' COMPILING_FOR_SERVICE is not 1.
Option Strict Off
Option Explicit On

Imports System.Management

#If COMPILING_FOR_SERVICE <> 1 Then
Imports System.Windows.Forms
#End If

Partial Public Class CG2Transaction
    ''' <summary>
    ''' Assigning Nothing sets each field to its type's default: zero, False or a zero date for
    ''' value types, and a null reference for reference types. For a String field, Nothing and ""
    ''' are therefore different values even though VB's = operator treats them as equal. The method
    ''' never reads any field, so the order of the assignments does not matter.
    ''' </summary>
    Public Sub InitializeTransactionData()
        'Purpose:   Initializes or resets all of the transaction related data.
        _mainID = Nothing
        _mainAccountID = Nothing
        _mainOunces = Nothing
        _mainDimensionalOunces = Nothing
        ' Set to -1 rather than Nothing, so after a reset this field does not hold its type's
        ' default. Code that tests it must compare against -1, not zero. _miscPreferredCarrier and
        ' _pldCarId are reset the same way.
        _mainCarrierID = -1
        _mainNumberOfPieces = Nothing
        _mainBaseRate = Nothing
        ' Now is evaluated separately here and on the next line, so the two stamps take the time
        ' of the reset and can differ by a few ticks. They are not left empty, which means a
        ' freshly reset transaction already carries a system and manifest time.
        _mainSystemDateTime = Now
        _mainManifestDateTime = Now
        ' Unlike the two stamps above, the meter time is cleared to the default date rather than
        ' stamped with Now.
        _mainMeterDateTime = Nothing
        _mainUploaded = Nothing
        _mainClosed = Nothing
        ' Cleared to an empty string instead of Nothing, so string operations on the zone after a
        ' reset do not meet a null reference. The same applies to _mainMachineKey and
        ' _mainUniqueTransactionKey.
        _mainZone = ""
        _mainCompanyID = Nothing
        _mainShipFromID = Nothing
        _mainTotalCharge = Nothing
        _mainCarrierNumberID = Nothing
        _mainMachineKey = ""
        _mainUniqueTransactionKey = ""
        _shipperID = Nothing

        ' Initialize The 5511 shared variables as well.
        _internetEstimatedDeliveryDate = ""
        _internetEstimatedDeliveryTime = ""
        _internetSignedBy = ""
        _internetRecordStatus = ""
        ' Booleans in this group are reset with an explicit False, while numeric fees and amounts
        ' use Nothing, which gives zero for numeric value types.
        _internetSaturdayDelivery = False
        _accountNumber1 = ""
        _accountName1 = ""
        _accountGroup = ""
        _accountNumber2 = ""
        _accountName2 = ""
        _accountNumber3 = ""
        _accountName3 = ""
        _accountAliasNumber = ""
        _comment1 = ""
        _comment2 = ""
        _comment3 = ""
        _comment4 = ""
        _comment5 = ""
        _comment6 = ""
        _comment7 = ""
        _comment8 = ""
        _comment9 = ""
        _comment10 = ""
        _meterNumber = ""
        ' The four register amounts and two batch counters are cleared together, so no start or
        ' end reading from the previous transaction survives into the next one.
        _meterStartingAscendingRegisterAmount = Nothing
        _meterStartingDescendingRegisterAmount = Nothing
        _meterEndingAscendingRegisterAmount = Nothing
        _meterEndingDescendingRegisterAmount = Nothing
        _meterStartBatchCounter = Nothing
        _meterEndBatchCounter = Nothing
        _meterNumberOfLetters = Nothing
        _jobID = Nothing
        _jobNumber = ""
        _jobName = ""
        _codAmount = Nothing
        _codFee = Nothing
        _codArticleNumber = ""
        _insuranceAmount = Nothing
        _insuranceFee = Nothing
        _insuranceArticleNumber = ""
        _alternateInsuranceAmount = Nothing
        _alternateInsuranceFee = Nothing
        _registeredAmount = Nothing
        _registeredFee = Nothing
        _registeredArticleNumber = ""
        _certifiedFee = Nothing
        _certifiedArticleNumber = ""
        _returnReceiptFee = Nothing
        _returnReceiptMerchandiseFee = Nothing
        _returnReceiptMerchandiseArticleNumber = ""
        _specialDeliveryFee = Nothing
        _specialHandlingFee = Nothing
        _restrictedDeliveryFee = Nothing
        _returnServiceFee = Nothing
        _proofofDeliveryFee = Nothing
        _hazardousMaterialFee = Nothing
        _saturdayDeliveryFee = Nothing
        _saturdayPickupFee = Nothing
        _sundayDeliveryFee = Nothing
        _acknowledgementofDeliveryFee = Nothing
        _courierPickupFee = Nothing
        _oversizeFee = Nothing
        _quantumnViewFee = Nothing
        _deliveryConfirmationFee = Nothing
        _signatureConfirmationFee = Nothing
        _palFee = Nothing
        _barcodeDiscount = Nothing
        _miscPostage = Nothing
        _handlingCharge = Nothing
        _residualShapeSurcharge = Nothing
        _shipNotificationFee = Nothing
        _callTagFee = Nothing
        _fuelSurcharge = Nothing
        _fedExAppointment = Nothing
        _fedExAutoPOD = Nothing
        _fedExDateCertain = Nothing
        _fedExCertainDate = ""
        _fedExEvening = Nothing
        _fedExSignature = Nothing
        _deliveryDutyPaid = Nothing
        _areaSurcharge = Nothing
        ' Each of the five custom slots keeps a name, a fee and a used marker, and slots 4 and 5
        ' add a value. All parts of every slot are cleared, so no slot keeps a half-filled state.
        _customSS1Name = ""
        _customSS1Fee = Nothing
        _customSS1Used = Nothing
        _customSS2Name = ""
        _customSS2Fee = Nothing
        _customSS2Used = Nothing
        _customSS3Name = ""
        _customSS3Fee = Nothing
        _customSS3Used = Nothing
        _customSS4Name = ""
        _customSS4Value = Nothing
        _customSS4Fee = Nothing
        _customSS4Used = Nothing
        _customSS5Name = ""
        _customSS5Value = Nothing
        _customSS5Fee = Nothing
        _customSS5Used = Nothing
        _proactiveResponse = Nothing
        _carbonNeutral = Nothing
        _refrigeration = Nothing
        ' From here to _smartPostCarLeave the Boolean options are reset with False.
        ' _fxPriorityAlert after them goes back to Nothing.
        _holdForPickup = False
        _eReturnReceipt = False
        _manualHcFixed = Nothing
        _manualHcPercent = Nothing
        _alcohol = False
        _smartPostAddressSvc = False
        _smartPostReturnSvc = False
        _smartPostChangeSvc = False
        _smartPostForwardingSvc = False
        _smartPostCarLeave = False
        _fxPriorityAlert = Nothing

        'Parts
        _hazardousMaterialNumber = Nothing
        _hazardousMaterialQuantity = Nothing

        _stringsPackageNumber = ""
        _stringsTrackingNumber = ""
        _stringsMachineOperator = ""
        _stringsDestinationZone = ""
        _stringsPickupRecordNumber = ""
        _stringsReturnServiceType = ""
        ' Both fields are reset to the text "0" rather than to an empty string, so code that
        ' parses them as numbers after a reset reads zero instead of failing on blank text.
        _stringsOversizedType = "0"
        _stringsSignatureConfirmation = "0"
        _stringsAirborneHold = ""
        ' The package/letter type starts as this literal text. Any code that compares against it
        ' must use exactly the same spelling.
        _stringsPackageLetterType = "P-Customer Packaging"
        _stringsCallTagNumber = ""
        _stringsRTIReferenceOffset = Nothing
        _stringsRTIReferenceText = ""
        ' Begin and end times are both stamped with Now at reset, so the elapsed time between them
        ' starts at roughly zero.
        _stringsBeginTime = Now
        _stringsEndTime = Now
        _stringsShipTrackingNumber = ""
        _stringsAltInsuranceFlatFee = Nothing
        _stringsAltInsurancePercent = Nothing
        _stringsHazmatType = Nothing
        _stringsHazmatWT = Nothing
        _stringsDimWeightLength = Nothing
        _stringsDimWeightWidth = Nothing
        _stringsDimWeightHeight = Nothing
        _stringsShipDate = ""
        _stringsFedexPickup = Nothing
        _stringsFedexAdmissPkgType = ""
        _stringsDHLDomInsuranceType = Nothing
        _stringsIntlDocDescription = ""
        _stringsIntlShipDescription = ""
        _stringsMPINumOfPackages = Nothing
        _stringsSEDIDType = Nothing
        _stringsSEDSendersEIN = ""
        _stringsSEDNum = ""
        _stringsDHLIntlPkgType = Nothing
        _stringsMPIID = Nothing
        _stringsUserGroup = ""
        _stringsUPSRFAPkgID = ""
        ' String.Empty is the same value as "", so these three RTS fields are reset exactly like
        ' the other empty strings in the group.
        _stringsRTSId = String.Empty
        _stringsRTSUser = String.Empty
        _stringsRTSCreateDate = String.Empty


        'Flags
        _flagsHundredWeightCandidate = False
        _flagsHundredWeightShipped = False
        _flagsDocument = False
        _flagsIntraBMC = False
        _flagsMailManifested = False
        _flagsDeliveryConfirmation = False
        _flagsUPSShipperRelease = False
        _flagsModifiedRecord = False
        _flagsUSPSWaiveSignature = False
        _flagsUSPSNoHoliday = False
        _flagsUSPSNoWeekend = False
        _flagsMPI = False
        _flagsMPIIdenticalPackages = False
        _flagsInternationalBillingPage = False
        _flagsNeedSED = False
        _flagsPrintComInvoice = False
        _flagsSEDNotRequired = False
        _flagsDocCustValue = False
        _flagsUPSHundredWeight = False
        _flagsFedexMultiWeight = False
        _flagsManualHandling = False
        _flagsCancelHandling = False
        _flagsXMLTransaction = False
        _flagsPending = False
        _flagsRentaRa = False

        'Initialize other not so shared variables.
        _shipToID = Nothing
        _shipToNumber = ""
        _shipToAttentionName = ""
        _shipToName = ""
        _shipToAddress1 = ""
        _shipToAddress2 = ""
        _shipToAddress3 = ""
        _shipToCity = ""
        _shipToState = ""
        _shipToZipCode = ""
        _shipToResidentialFlag = Nothing
        _shipToOrderDownload = Nothing
        _shipToPhoneNumber = ""
        _shipToPhoneExtension = ""
        _shipToFaxNumber = ""
        _shipToCountry = ""
        _shipToTaxID = ""
        ' Reset with the same -1 value as _mainCarrierID, not with Nothing.
        _miscPreferredCarrier = -1
        _miscCODOnlyFlag = Nothing
        _miscCODCashOnlyFlag = Nothing
        _miscGlobalEmailFlag = Nothing
        _miscAttnEmailFlag = Nothing
        _miscAddressValidation = Nothing
        _miscAddressValidationDate = ""
        _attentionEmailAddress = ""
        _attentionEmailEvent = Nothing
        ' The ten global email slots each hold a name, an address and an event. All three parts of
        ' every slot are cleared together so no slot mixes values from different transactions.
        _globalEmailName1 = ""
        _globalEmailAddress1 = ""
        _globalEmailEvent1 = Nothing
        _globalEmailName2 = ""
        _globalEmailAddress2 = ""
        _globalEmailEvent2 = Nothing
        _globalEmailName3 = ""
        _globalEmailAddress3 = ""
        _globalEmailEvent3 = Nothing
        _globalEmailName4 = ""
        _globalEmailAddress4 = ""
        _globalEmailEvent4 = Nothing
        _globalEmailName5 = ""
        _globalEmailAddress5 = ""
        _globalEmailEvent5 = Nothing
        _globalEmailName6 = ""
        _globalEmailAddress6 = ""
        _globalEmailEvent6 = Nothing
        _globalEmailName7 = ""
        _globalEmailAddress7 = ""
        _globalEmailEvent7 = Nothing
        _globalEmailName8 = ""
        _globalEmailAddress8 = ""
        _globalEmailEvent8 = Nothing
        _globalEmailName9 = ""
        _globalEmailAddress9 = ""
        _globalEmailEvent9 = Nothing
        _globalEmailName10 = ""
        _globalEmailAddress10 = ""
        _globalEmailEvent10 = Nothing
        _upsMiscVerbalConfirmationName = ""
        _upsMiscVerbalConfirmationPhone = ""
        _upsMiscAddressValidated = Nothing
        _upsMiscAddressValidationDate = ""
        ' Payment and charge types are cleared with Nothing, while card numbers, expiry dates and
        ' account numbers become "". A reset therefore leaves no billing credential from a
        ' previous shipment in this object.
        _upsBillingPaymentType = Nothing
        _upsBillingChargeType = Nothing
        _upsBillingCreditCardNumber = ""
        _upsBillingCreditCardExpire = ""
        _upsBillingAccountNumber = ""
        _upsBillingThirdPartyBillingNumber = ""
        _upsBillingTaxID = ""
        ' The third-party ship-to block is cleared field by field, in parallel with the main
        ' _shipTo fields above.
        _ups3rdPartyShipToNumber = ""
        _ups3rdPartyShipToAttention = ""
        _ups3rdPartyShipToName = ""
        _ups3rdPartyShipToAddress1 = ""
        _ups3rdPartyShipToAddress2 = ""
        _ups3rdPartyShipToAddress3 = ""
        _ups3rdPartyShipToCity = ""
        _ups3rdPartyShipToState = ""
        _ups3rdPartyShipToZip = ""
        _ups3rdPartyShipToPhone = ""
        _ups3rdPartyShipToPhoneExt = ""
        _ups3rdPartyShipToFax = ""
        _ups3rdPartyShipToCountry = ""
        _ups3rdPartyAccountNumber = ""
        _ups3rdPartyChargeType = Nothing
        _upsToolsBSTPaymentType = Nothing
        _upsToolsBSTAccountNumber = ""
        _upsToolsBDTChargeCard = ""
        _upsToolsBDTChargeCardType = Nothing
        _upsToolsBDTChargeCardExpirationDate = ""
        _upsToolsBDTPaymentType = Nothing
        _upsToolsBDTAccountNumber = ""
        _upsToolsBST3rdPartyCountry = ""
        _upsToolsBST3rdPartyPostalCode = ""
        _upsToolsBDT3rdPartyCountry = ""
        _upsToolsBDT3rdPartyPostalCode = ""
        _fedexBillingBSTPaymentType = Nothing
        _fedexBillingBSTAccountNumber = ""
        _fedexBillingBSTThirdCountry = ""
        _fedexBillingBDTPaymentType = Nothing
        _fedexBillingBDTAccountNumber = ""
        _fedexBillingBDTThirdCountry = ""
        _fedexBillingCreditCardNumber = ""
        _fedexBillingCreditCardExpire = ""
        ' CStr(0) produces the text "0", so the card type is left as a numeric string rather than
        ' as an empty one.
        _fedexBillingCreditCardType = CStr(0)
        _dhlBillingBSTPaymentType = Nothing
        _dhlBillingBSTAccountNumber = ""
        _dhlBillingBDTPaymentType = Nothing
        _dhlBillingBDTAccountNumber = ""
        _dhlBillingBDTChargeCard = ""
        _dhlBillingBDTChargeCardType = Nothing
        _dhlBillingBDTCardApproval = ""
        _dhlBillingBDTCardExpiration = ""
        _dhlBillingBSTDomesticPaymentType = Nothing
        _dhlBillingBSTDomesticAccountNumber = ""
        _fedexEmailReleaseFlag = Nothing
        _fedexEmailReleaseNumber = ""
        _fedexEmailShipAlertFlag = Nothing
        _fedexEmailSenderEmail = ""
        _fedexEmailRecipientEmail = ""
        _fedexEmailOtherEmail1 = ""
        _fedexEmailOtherEmail2 = ""
        _fedexEmailEmailMessage = ""
        ' The five UPS QV email slots each have an address, a type and a level, and the two fax
        ' slots have a number, a type and a level. All are cleared together.
        _upsQVEmail1 = ""
        _upsQVEmail2 = ""
        _upsQVEmail3 = ""
        _upsQVEmail4 = ""
        _upsQVEmail5 = ""
        _upsQVEmailType1 = Nothing
        _upsQVEmailType2 = Nothing
        _upsQVEmailType3 = Nothing
        _upsQVEmailType4 = Nothing
        _upsQVEmailType5 = Nothing
        _upsQVEmailLevel1 = Nothing
        _upsQVEmailLevel2 = Nothing
        _upsQVEmailLevel3 = Nothing
        _upsQVEmailLevel4 = Nothing
        _upsQVEmailLevel5 = Nothing
        _upsQVFax1 = ""
        _upsQVFax2 = ""
        _upsQVFaxType1 = Nothing
        _upsQVFaxType2 = Nothing
        _upsQVFaxLevel1 = Nothing
        _upsQVFaxLevel2 = Nothing
        _upsQVAttnName = ""
        _upsQVAttnPhoneNumber = ""
        _upsQVSubjectCode = Nothing
        _upsQVReplyEmail = ""
        _upsQVFailureEmail = ""
        _upsQVLocationID = ""
        _aliasCompanyID = Nothing
        _aliasCompanyName = ""
        _aliasAddress1 = ""
        _aliasAddress2 = ""
        _aliasAddress3 = ""
        _aliasCity = ""
        _aliasDivisionCode = ""
        _aliasDivisionName = ""
        ' The alias country code and name are given non-empty defaults, so a reset alias is not
        ' entirely blank. Code that checks whether an alias was entered cannot rely on these two
        ' fields.
        _aliasCountryCode = "US"
        _aliasPostalCode = ""
        _aliasCountryName = "UNITED STATES"
        _aliasPhone = ""
        _aliasContact = ""
        ' Broker and hold-location fields are all plain text and are all reset to "".
        _fedexBrokerID = ""
        _fedexBrokerName = ""
        _fedexBrokerContact = ""
        _fedexBrokerCountry = ""
        _fedexBrokerAddress1 = ""
        _fedexBrokerAddress2 = ""
        _fedexBrokerCity = ""
        _fedexBrokerState = ""
        _fedexBrokerPostalCode = ""
        _fedexBrokerPhone = ""
        _fedexBrokerFax = ""
        _fedexBrokerSSN = ""
        _fedexBrokerEmail = ""
        _fedexHoldLocation = ""
        _fedexHoldAddress = ""
        _fedexHoldCity = ""
        _fedexHoldState = ""
        _fedexHoldPostalCode = ""
        _fedexHoldPhone = ""
        _fedexHoldCountry = ""
        ' Notes are cleared last. This field takes part in the same full reset as every field
        ' above it.
        _transactionNotes = ""
    End Sub
    ''' <summary>
    ''' Resets only the _pld-prefixed fields, which InitializeTransactionData does not touch. Unlike
    ''' that method, this one uses explicit 0, False and String.Empty rather than Nothing. For
    ''' value-type fields the result is the same default, and every String field here ends up as an
    ''' empty string rather than a null reference.
    ''' </summary>
    Public Sub InitializePld200Data()
        _pldTransId = 0
        _pldShipToId = 0
        _pldShipToNum = String.Empty
        ' Reset to -1 rather than 0, so it matches the way _mainCarrierID is reset.
        _pldCarId = -1
        _pldPkgType = 0
        _pldPkgLen = 0
        _pldPkgHt = 0
        _pldPkgWidth = 0
        _pldCallTagFee = 0
        ' Cleared with the number 0. InitializeTransactionData clears _mainClosed with Nothing
        ' instead.
        _pldClosed = 0
        _pldSender = String.Empty
        _pldCwtSnglPcRating = False
        _pldShipRef1 = String.Empty
        _pldShipRef2 = String.Empty
        _pldShipRefType1 = 0
        _pldShipRefType2 = 0
        ' The ship-level email and fax switches are cleared here. The matching free-text addresses
        ' are cleared at the end of the method.
        _pldShipEmail1 = False
        _pldShipEmail2 = False
        _pldShipEmail3 = False
        _pldShipEmail4 = False
        _pldShipEmail5 = False
        _pldShipFax1 = False
        _pldShipFax2 = False
        _pldInbound = False
        _pldQvRate = 0
        _pldVerbalFee = 0
        _pldMerchDescription = String.Empty
        _pldPkgRef1 = String.Empty
        _pldPkgRef2 = String.Empty
        _pldPkgRef3 = String.Empty
        _pldPkgRef4 = String.Empty
        _pldPkgRef5 = String.Empty
        ' Each package reference slot 1 through 5 has its text cleared above and its type reset to
        ' 0 here, so a reference text never keeps a stale type.
        _pldPkgRefType1 = 0
        _pldPkgRefType2 = 0
        _pldPkgRefType3 = 0
        _pldPkgRefType4 = 0
        _pldPkgRefType5 = 0
        _pldPkgEmail1 = False
        _pldPkgEmail2 = False
        _pldPkgEmail3 = False
        _pldPkgEmail4 = False
        _pldPkgEmail5 = False
        _pldPkgFax1 = False
        _pldPkgFax2 = False
        ' Clearing these free-text addresses together with the Boolean switches above means no
        ' address from a previous transaction survives once its switch is off.
        _pldShipFreeEmail1 = String.Empty
        _pldShipFreeEmail2 = String.Empty
        _pldShipFreeEmail3 = String.Empty
        _pldShipFreeEmail4 = String.Empty
        _pldShipFreeEmail5 = String.Empty
        _pldShipFreeFax1 = String.Empty
        _pldShipFreeFax2 = String.Empty
        _pldPkgFreeEmail1 = String.Empty
        _pldPkgFreeEmail2 = String.Empty
        _pldPkgFreeEmail3 = String.Empty
        _pldPkgFreeEmail4 = String.Empty
        _pldPkgFreeEmail5 = String.Empty
        _pldPkgFreeFax1 = String.Empty
        _pldPkgFreeFax2 = String.Empty
        ' The special instructions and the three e-return label texts are the last _pld fields
        ' reset, and each becomes an empty string.
        _pldSpecialInstruct = String.Empty
        _pldEReturnLblEmail = String.Empty
        _pldEReturnLblMemo = String.Empty
        _pldEReturnLblFailEmail = String.Empty
    End Sub
End Class
