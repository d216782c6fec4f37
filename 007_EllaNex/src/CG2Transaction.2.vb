' Holds the data for one shipping transaction as a flat set of read/write properties. The
' properties fall into groups by prefix: service fees and options, hazardous-material data,
' package and reference values, boolean flags, ship-to address, miscellaneous settings and
' notification e-mail slots. Each property is a plain get/set pair over its own private field, so
' the properties share no state and can be set or read in any order. Most String setters turn
' Nothing into an empty string, Private_Address turns it into "G2Public", and four String setters
' store Nothing as given. No setter checks ranges or keeps related properties in step, so that job
' falls to the caller.
Imports System.XML
Imports System.Data.SqlClient


Partial Public Class CG2Transaction

#Region "Class Properties V2.0" 'CG2 TRANSACTION  

    'CG2 Transaction Properties
    Public Property Service_SpecialHandlingFee As Decimal
        Get
            ' Returns the stored Decimal as it is. Like every Decimal property in this region, it
            ' is not rounded, capped or checked for sign, so a caller that sets -1.50 reads back
            ' -1.50.
            Return _specialHandlingFee
        End Get
        Set(value As Decimal)
            ' A plain assignment. It raises no change notification and updates no total or related
            ' field, so any sum of these fees has to be built by the code that reads them.
            _specialHandlingFee = value
        End Set
    End Property
    ''' <summary>
    ''' Restricted delivery has only this Decimal amount here. No boolean switch is stored alongside
    ''' it, so a zero fee and an unused service look the same through this property.
    ''' </summary>
    Public Property Service_RestrictedDeliveryFee As Decimal
        Get
            Return _restrictedDeliveryFee
        End Get
        Set(value As Decimal)
            ' Any Decimal is accepted, including zero and negative values, and the previous value
            ' is simply overwritten.
            _restrictedDeliveryFee = value
        End Set
    End Property
    ''' <summary>
    ''' Stored apart from Strings_ReturnServiceType. Setting the fee does not set or clear the
    ''' return type text, and the reverse is also true.
    ''' </summary>
    Public Property Service_ReturnServiceFee As Decimal
        Get
            Return _returnServiceFee
        End Get
        Set(value As Decimal)
            _returnServiceFee = value
        End Set
    End Property
    ''' <summary>
    ''' The getter and setter use the field name _proofofDeliveryFee with a lowercase "of". VB
    ''' identifiers are not case-sensitive, so this is the same field however the casing is written.
    ''' </summary>
    Public Property Service_ProofOfDeliveryFee As Decimal
        Get
            Return _proofofDeliveryFee
        End Get
        Set(value As Decimal)
            _proofofDeliveryFee = value
        End Set
    End Property
    ''' <summary>
    ''' Holds only the charge amount. The material number and quantity are in
    ''' Hazardous_MaterialNumber and Hazardous_MaterialQuantity, and the type and weight are in
    ''' Strings_HazmatType and Strings_HazmatWT. This setter updates none of them.
    ''' </summary>
    Public Property Service_HazardousMaterialFee As Decimal
        Get
            Return _hazardousMaterialFee
        End Get
        Set(value As Decimal)
            _hazardousMaterialFee = value
        End Set
    End Property
    ''' <summary>
    ''' Saturday delivery, Saturday pickup and Sunday delivery are three separate fields. A
    ''' transaction can carry any mix of them, because nothing here makes one exclude another.
    ''' </summary>
    Public Property Service_SaturdayDeliveryFee As Decimal
        Get
            Return _saturdayDeliveryFee
        End Get
        Set(value As Decimal)
            _saturdayDeliveryFee = value
        End Set
    End Property
    Public Property Service_SaturdayPickupFee As Decimal
        Get
            Return _saturdayPickupFee
        End Get
        Set(value As Decimal)
            _saturdayPickupFee = value
        End Set
    End Property
    ''' <summary>
    ''' Sunday delivery is stored separately from the two Saturday amounts. Setting it leaves both
    ''' Saturday values unchanged.
    ''' </summary>
    Public Property Service_SundayDeliveryFee As Decimal
        Get
            Return _sundayDeliveryFee
        End Get
        Set(value As Decimal)
            _sundayDeliveryFee = value
        End Set
    End Property
    ''' <summary>
    ''' The property name uses a lowercase "of" (Service_AcknowledgementofDeliveryFee). Callers in
    ''' case-sensitive .NET languages, and any lookup by name through reflection, must use exactly
    ''' this spelling.
    ''' </summary>
    Public Property Service_AcknowledgementofDeliveryFee As Decimal
        Get
            Return _acknowledgementofDeliveryFee
        End Get
        Set(value As Decimal)
            _acknowledgementofDeliveryFee = value
        End Set
    End Property
    ''' <summary>
    ''' Courier pickup is a plain Decimal amount. It is not tied to Strings_PickupRecordNumber or
    ''' Strings_FedexPickup, which are stored separately.
    ''' </summary>
    Public Property Service_CourierPickupFee As Decimal
        Get
            Return _courierPickupFee
        End Get
        Set(value As Decimal)
            _courierPickupFee = value
        End Set
    End Property
    ''' <summary>
    ''' Only the oversize amount is stored here. The oversize category text is kept in
    ''' Strings_OversizedType, and the two are not kept in step.
    ''' </summary>
    Public Property Service_OversizeFee As Decimal
        Get
            Return _oversizeFee
        End Get
        Set(value As Decimal)
            _oversizeFee = value
        End Set
    End Property
    ''' <summary>
    ''' The name is spelled Service_QuantumnViewFee. Any reference to it by name, for example
    ''' through reflection or data binding, must match that exact spelling.
    ''' </summary>
    Public Property Service_QuantumnViewFee As Decimal
        Get
            Return _quantumnViewFee
        End Get
        Set(value As Decimal)
            _quantumnViewFee = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this fee does not set Flags_DeliveryConfirmation, and setting that flag does not
    ''' change this fee. A caller that wants both must assign both.
    ''' </summary>
    Public Property Service_DeliveryConfirmationFee As Decimal
        Get
            Return _deliveryConfirmationFee
        End Get
        Set(value As Decimal)
            _deliveryConfirmationFee = value
        End Set
    End Property
    ''' <summary>
    ''' The signature-confirmation amount is separate from Strings_SignatureConfirmation, which
    ''' holds text, and from Service_FedExSignature. None of these setters changes the others.
    ''' </summary>
    Public Property Service_SignatureConfirmationFee As Decimal
        Get
            Return _signatureConfirmationFee
        End Get
        Set(value As Decimal)
            _signatureConfirmationFee = value
        End Set
    End Property
    Public Property Service_PALFee As Decimal
        Get
            Return _palFee
        End Get
        Set(value As Decimal)
            _palFee = value
        End Set
    End Property
    ''' <summary>
    ''' Stored with whatever sign the caller gives. The accessor does not negate it, so the code
    ''' that enters the value decides whether a discount is recorded as positive or negative.
    ''' </summary>
    Public Property Service_BarcodeDiscount As Decimal
        Get
            Return _barcodeDiscount
        End Get
        Set(value As Decimal)
            _barcodeDiscount = value
        End Set
    End Property
    ''' <summary>
    ''' Miscellaneous postage is another independent Decimal. Nothing adds it to or subtracts it
    ''' from the other fee properties.
    ''' </summary>
    Public Property Service_MiscPostage As Decimal
        Get
            Return _miscPostage
        End Get
        Set(value As Decimal)
            _miscPostage = value
        End Set
    End Property
    ''' <summary>
    ''' Not computed from Service_ManualHandlingChargeFixed, Service_ManualHandlingChargePercent or
    ''' Flags_ManualHandling. Each of those is stored on its own, and none of their setters changes
    ''' this value.
    ''' </summary>
    Public Property Service_HandlingCharge As Decimal
        Get
            Return _handlingCharge
        End Get
        Set(value As Decimal)
            _handlingCharge = value
        End Set
    End Property
    ''' <summary>
    ''' Residual shape surcharge is a plain stored amount with no link to the Strings_DimWeight
    ''' dimensions. Changing a dimension does not recalculate it.
    ''' </summary>
    Public Property Service_ResidualShapeSurcharge As Decimal
        Get
            Return _residualShapeSurcharge
        End Get
        Set(value As Decimal)
            _residualShapeSurcharge = value
        End Set
    End Property
    ''' <summary>
    ''' Ship notification fee is stored apart from the e-mail flags and slots further down. Turning
    ''' notifications on or off there does not alter this amount.
    ''' </summary>
    Public Property Service_ShipNotificationFee As Decimal
        Get
            Return _shipNotificationFee
        End Get
        Set(value As Decimal)
            _shipNotificationFee = value
        End Set
    End Property
    ''' <summary>
    ''' The call tag charge is separate from Strings_CallTagNumber. A number can be present with a
    ''' zero fee, or a fee with an empty number.
    ''' </summary>
    Public Property Service_CallTagFee As Decimal
        Get
            Return _callTagFee
        End Get
        Set(value As Decimal)
            _callTagFee = value
        End Set
    End Property
    ''' <summary>
    ''' The fuel surcharge is a stored amount, not a percentage applied by this class. Changing
    ''' other fees leaves it as it was.
    ''' </summary>
    Public Property Service_FuelSurcharge As Decimal
        Get
            Return _fuelSurcharge
        End Get
        Set(value As Decimal)
            _fuelSurcharge = value
        End Set
    End Property
    ''' <summary>
    ''' The FedEx-named amounts here (appointment, auto POD, date certain, evening, signature,
    ''' priority alert) are each a separate Decimal with no shared logic.
    ''' </summary>
    Public Property Service_FedExAppointment As Decimal
        Get
            Return _fedExAppointment
        End Get
        Set(value As Decimal)
            _fedExAppointment = value
        End Set
    End Property
    Public Property Service_FedExAutoPOD As Decimal
        Get
            Return _fedExAutoPOD
        End Get
        Set(value As Decimal)
            _fedExAutoPOD = value
        End Set
    End Property
    ''' <summary>
    ''' Service_FedExDateCertain is a Decimal, while the similarly named Service_FedExCertainDate
    ''' below is a String. They use different fields, so setting one leaves the other unchanged.
    ''' </summary>
    Public Property Service_FedExDateCertain As Decimal
        Get
            Return _fedExDateCertain
        End Get
        Set(value As Decimal)
            _fedExDateCertain = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as text and never parsed, so the property accepts any string whatever its format, and
    ''' reading it gives back exactly what was set.
    ''' </summary>
    Public Property Service_FedExCertainDate As String
        Get
            Return _fedExCertainDate
        End Get
        Set(value As String)
            ' Nothing is replaced with an empty string. Once assigned, this property never reads
            ' back as Nothing, so callers can call string methods on it without a null check.
            If value IsNot Nothing Then
                _fedExCertainDate = value
            Else
                ' Example: after Service_FedExCertainDate = Nothing,
                ' Service_FedExCertainDate.Length returns 0 instead of throwing a
                ' NullReferenceException.
                _fedExCertainDate = ""
            End If
        End Set
    End Property
    Public Property Service_FedExEvening As Decimal
        Get
            Return _fedExEvening
        End Get
        Set(value As Decimal)
            _fedExEvening = value
        End Set
    End Property
    Public Property Service_FedExSignature As Decimal
        Get
            Return _fedExSignature
        End Get
        Set(value As Decimal)
            _fedExSignature = value
        End Set
    End Property
    ''' <summary>
    ''' Delivery duty paid is held as an amount, not a yes/no setting, so zero is the only way this
    ''' property can show it is absent.
    ''' </summary>
    Public Property Service_DeliveryDutyPaid As Decimal
        Get
            Return _deliveryDutyPaid
        End Get
        Set(value As Decimal)
            _deliveryDutyPaid = value
        End Set
    End Property
    ''' <summary>
    ''' The area surcharge is a stored amount. It is not derived from ShipTo_ZipCode or
    ''' ShipTo_ResidentialFlag, and changing either leaves it as it was.
    ''' </summary>
    Public Property Service_AreaSurcharge As Decimal
        Get
            Return _areaSurcharge
        End Get
        Set(value As Decimal)
            _areaSurcharge = value
        End Set
    End Property
    ''' <summary>
    ''' Custom surcharge slot 1 is split into Name, Fee and Used. The Used flag is stored on its own
    ''' and is not derived from the fee, so a slot with a nonzero fee still reads as unused until
    ''' Service_CustomSS1Used is set to True.
    ''' </summary>
    Public Property Service_CustomSS1Name As String
        Get
            Return _customSS1Name
        End Get
        Set(value As String)
            ' The same Nothing-to-empty rule as the other text properties applies, so an unnamed
            ' slot reads as a zero-length name once it has been assigned.
            If value IsNot Nothing Then
                _customSS1Name = value
            Else
                _customSS1Name = ""
            End If
        End Set
    End Property
    Public Property Service_CustomSS1Fee As Decimal
        Get
            Return _customSS1Fee
        End Get
        Set(value As Decimal)
            _customSS1Fee = value
        End Set
    End Property
    ''' <summary>
    ''' Assign this together with Service_CustomSS1Fee. Setting the fee leaves Used at its earlier
    ''' value, and clearing Used does not reset the fee to zero.
    ''' </summary>
    Public Property Service_CustomSS1Used As Boolean
        Get
            Return _customSS1Used
        End Get
        Set(value As Boolean)
            _customSS1Used = value
        End Set
    End Property
    ''' <summary>
    ''' Slot 2 follows the same Name, Fee and Used pattern as slot 1, with its own separate fields,
    ''' so the slots never overwrite one another.
    ''' </summary>
    Public Property Service_CustomSS2Name As String
        Get
            Return _customSS2Name
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _customSS2Name = value
            Else
                _customSS2Name = ""
            End If
        End Set
    End Property
    Public Property Service_CustomSS2Fee As Decimal
        Get
            Return _customSS2Fee
        End Get
        Set(value As Decimal)
            _customSS2Fee = value
        End Set
    End Property
    ''' <summary>
    ''' Like slot 1, this flag is not kept in step with Service_CustomSS2Fee. Each of the two has to
    ''' be assigned explicitly.
    ''' </summary>
    Public Property Service_CustomSS2Used As Boolean
        Get
            Return _customSS2Used
        End Get
        Set(value As Boolean)
            _customSS2Used = value
        End Set
    End Property
    ''' <summary>
    ''' Slot 3 repeats the three-part pattern. Code that walks the custom slots must handle each
    ''' numbered property by name, because they are not held in an array or collection.
    ''' </summary>
    Public Property Service_CustomSS3Name As String
        Get
            Return _customSS3Name
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _customSS3Name = value
            Else
                _customSS3Name = ""
            End If
        End Set
    End Property
    Public Property Service_CustomSS3Fee As Decimal
        Get
            Return _customSS3Fee
        End Get
        Set(value As Decimal)
            _customSS3Fee = value
        End Set
    End Property
    Public Property Service_CustomSS3Used As Boolean
        Get
            Return _customSS3Used
        End Get
        Set(value As Boolean)
            _customSS3Used = value
        End Set
    End Property
    Public Property Service_CustomSS4Name As String
        Get
            Return _customSS4Name
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _customSS4Name = value
            Else
                _customSS4Name = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Slots 4 and 5 carry an extra Decimal Value property that slots 1 through 3 do not have.
    ''' Value is stored apart from Fee, and nothing here derives one from the other.
    ''' </summary>
    Public Property Service_CustomSS4Value As Decimal
        Get
            Return _customSS4Value
        End Get
        Set(value As Decimal)
            _customSS4Value = value
        End Set
    End Property
    Public Property Service_CustomSS4Fee As Decimal
        Get
            Return _customSS4Fee
        End Get
        Set(value As Decimal)
            _customSS4Fee = value
        End Set
    End Property
    ''' <summary>
    ''' Used for slot 4 is independent of both Service_CustomSS4Value and Service_CustomSS4Fee.
    ''' Setting either amount does not set this flag.
    ''' </summary>
    Public Property Service_CustomSS4Used As Boolean
        Get
            Return _customSS4Used
        End Get
        Set(value As Boolean)
            _customSS4Used = value
        End Set
    End Property
    Public Property Service_CustomSS5Name As String
        Get
            Return _customSS5Name
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _customSS5Name = value
            Else
                _customSS5Name = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Slot 5 Value, like slot 4, is a separate Decimal. A caller that computes the fee from the
    ''' value must write the result to Service_CustomSS5Fee itself.
    ''' </summary>
    Public Property Service_CustomSS5Value As Decimal
        Get
            Return _customSS5Value
        End Get
        Set(value As Decimal)
            _customSS5Value = value
        End Set
    End Property
    Public Property Service_CustomSS5Fee As Decimal
        Get
            Return _customSS5Fee
        End Get
        Set(value As Decimal)
            _customSS5Fee = value
        End Set
    End Property
    ''' <summary>
    ''' The last custom slot's Used flag follows the same rule as the others: it changes only when
    ''' assigned directly.
    ''' </summary>
    Public Property Service_CustomSS5Used As Boolean
        Get
            Return _customSS5Used
        End Get
        Set(value As Boolean)
            _customSS5Used = value
        End Set
    End Property
    ''' <summary>
    ''' Proactive response, carbon neutral and refrigeration are plain Decimal amounts. They have no
    ''' matching boolean switch among these properties.
    ''' </summary>
    Public Property Service_ProactiveResponse As Decimal
        Get
            Return _proactiveResponse
        End Get
        Set(value As Decimal)
            _proactiveResponse = value
        End Set
    End Property
    Public Property Service_CarbonNeutral As Decimal
        Get
            Return _carbonNeutral
        End Get
        Set(value As Decimal)
            _carbonNeutral = value
        End Set
    End Property
    Public Property Service_Refrigeration As Decimal
        Get
            Return _refrigeration
        End Get
        Set(value As Decimal)
            _refrigeration = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the Decimal fee properties around it, this is a Boolean on/off setting, so it records
    ''' whether the option was chosen but holds no amount.
    ''' </summary>
    Public Property Service_HoldForPickup As Boolean
        Get
            Return _holdForPickup
        End Get
        Set(value As Boolean)
            _holdForPickup = value
        End Set
    End Property
    ''' <summary>
    ''' Electronic return receipt is also a Boolean request with no amount attached here. It is
    ''' independent of Service_ReturnServiceFee.
    ''' </summary>
    Public Property Service_ElectronicReturnReceipt As Boolean
        Get
            Return _eReturnReceipt
        End Get
        Set(value As Boolean)
            _eReturnReceipt = value
        End Set
    End Property
    ''' <summary>
    ''' The fixed part of the manual handling charge is a Decimal. It does not depend on
    ''' Flags_ManualHandling, so it keeps its value even when that flag is False.
    ''' </summary>
    Public Property Service_ManualHandlingChargeFixed As Decimal
        Get
            Return _manualHcFixed
        End Get
        Set(value As Decimal)
            _manualHcFixed = value
        End Set
    End Property
    ''' <summary>
    ''' The percent part is a Double, while the fixed part is a Decimal. Combining them needs an
    ''' explicit conversion such as CDec, and values like 0.1 are not exact in Double. The property
    ''' does not define whether five percent is stored as 5 or 0.05.
    ''' </summary>
    Public Property Service_ManualHandlingChargePercent As Double
        Get
            Return _manualHcPercent
        End Get
        Set(value As Double)
            _manualHcPercent = value
        End Set
    End Property
    ''' <summary>
    ''' Alcohol is a Boolean marker with no fee or validation attached. Setting it does not touch
    ''' the hazardous-material properties.
    ''' </summary>
    Public Property Service_Alcohol As Boolean
        Get
            Return _alcohol
        End Get
        Set(value As Boolean)
            _alcohol = value
        End Set
    End Property
    ''' <summary>
    ''' The five SmartPost request flags are independent Booleans. Several can be True at once, so
    ''' any rule that they exclude each other has to be enforced by the caller.
    ''' </summary>
    Public Property Service_SmartPostAddressCorrectionRequested As Boolean
        Get
            Return _smartPostAddressSvc
        End Get
        Set(value As Boolean)
            _smartPostAddressSvc = value
        End Set
    End Property
    Public Property Service_SmartPostReturnRequested As Boolean
        Get
            Return _smartPostReturnSvc
        End Get
        Set(value As Boolean)
            _smartPostReturnSvc = value
        End Set
    End Property
    Public Property Service_SmartPostChangeRequested As Boolean
        Get
            Return _smartPostChangeSvc
        End Get
        Set(value As Boolean)
            _smartPostChangeSvc = value
        End Set
    End Property
    Public Property Service_SmartPostForwardingRequested As Boolean
        Get
            Return _smartPostForwardingSvc
        End Get
        Set(value As Boolean)
            _smartPostForwardingSvc = value
        End Set
    End Property
    ''' <summary>
    ''' This flag is stored apart from the other SmartPost requests. Turning a request on does not
    ''' turn this one on.
    ''' </summary>
    Public Property Service_SmartPostCarrierLeaveIfNoResponse As Boolean
        Get
            Return _smartPostCarLeave
        End Get
        Set(value As Boolean)
            _smartPostCarLeave = value
        End Set
    End Property
    ''' <summary>
    ''' Priority alert is another FedEx-named Decimal amount, kept separate from
    ''' Service_FedExSignature and the other FedEx fees.
    ''' </summary>
    Public Property Service_FedExPriorityAlert As Decimal
        Get
            Return _fxPriorityAlert
        End Get
        Set(value As Decimal)
            _fxPriorityAlert = value
        End Set
    End Property
    ''' <summary>
    ''' Int32 with no range check, so zero, negative numbers and very large numbers are all stored
    ''' as given.
    ''' </summary>
    Public Property Hazardous_MaterialNumber As Int32
        Get
            Return _hazardousMaterialNumber
        End Get
        Set(value As Int32)
            _hazardousMaterialNumber = value
        End Set
    End Property
    ''' <summary>
    ''' The quantity is not checked against Strings_HazmatWT or Service_HazardousMaterialFee. A
    ''' quantity of 0 with a nonzero fee is accepted.
    ''' </summary>
    Public Property Hazardous_MaterialQuantity As Int32
        Get
            Return _hazardousMaterialQuantity
        End Get
        Set(value As Int32)
            _hazardousMaterialQuantity = value
        End Set
    End Property
    ''' <summary>
    ''' The Strings_ group mixes String, Int32, Double, Decimal and DateTime properties despite the
    ''' shared prefix. Check each property's declared type rather than relying on the prefix.
    ''' </summary>
    Public Property Strings_PackageNumber As String
        Get
            Return _stringsPackageNumber
        End Get
        Set(value As String)
            ' Nothing becomes an empty string here too, so a cleared package number reads as ""
            ' rather than Nothing.
            If value IsNot Nothing Then
                _stringsPackageNumber = value
            Else
                _stringsPackageNumber = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Strings_TrackingNumber and Strings_ShipTrackingNumber use different fields. Setting one does
    ''' not copy to the other.
    ''' </summary>
    Public Property Strings_TrackingNumber As String
        Get
            Return _stringsTrackingNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsTrackingNumber = value
            Else
                _stringsTrackingNumber = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The operator text is stored as given after the Nothing check. It is not trimmed or checked
    ''' against Strings_UserGroup.
    ''' </summary>
    Public Property Strings_MachineOperator As String
        Get
            Return _stringsMachineOperator
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsMachineOperator = value
            Else
                _stringsMachineOperator = ""
            End If
        End Set
    End Property
    Public Property Strings_DestinationZone As String
        Get
            Return _stringsDestinationZone
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsDestinationZone = value
            Else
                _stringsDestinationZone = ""
            End If
        End Set
    End Property
    Public Property Strings_PickupRecordNumber As String
        Get
            Return _stringsPickupRecordNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsPickupRecordNumber = value
            Else
                _stringsPickupRecordNumber = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The return service type is free text with no check against Service_ReturnServiceFee or the
    ''' other return settings.
    ''' </summary>
    Public Property Strings_ReturnServiceType As String
        Get
            Return _stringsReturnServiceType
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsReturnServiceType = value
            Else
                _stringsReturnServiceType = ""
            End If
        End Set
    End Property
    Public Property Strings_OversizedType As String
        Get
            Return _stringsOversizedType
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsOversizedType = value
            Else
                _stringsOversizedType = ""
            End If
        End Set
    End Property
    Public Property Strings_SignatureConfirmation As String
        Get
            Return _stringsSignatureConfirmation
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsSignatureConfirmation = value
            Else
                _stringsSignatureConfirmation = ""
            End If
        End Set
    End Property
    Public Property Strings_AirborneHold As String
        Get
            Return _stringsAirborneHold
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsAirborneHold = value
            Else
                _stringsAirborneHold = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The letter/package type is held as text rather than a number, so comparisons against it are
    ''' string comparisons and depend on exact spelling and case.
    ''' </summary>
    Public Property Strings_PackageLetterType As String
        Get
            Return _stringsPackageLetterType
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsPackageLetterType = value
            Else
                _stringsPackageLetterType = ""
            End If
        End Set
    End Property
    Public Property Strings_CallTagNumber As String
        Get
            Return _stringsCallTagNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsCallTagNumber = value
            Else
                _stringsCallTagNumber = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' An Int32 despite the Strings_ prefix. The setter does not check it against the length of
    ''' Strings_RTIReferenceText, so an offset past the end of the text is still stored.
    ''' </summary>
    Public Property Strings_RTIReferenceOffset As Int32
        Get
            Return _stringsRTIReferenceOffset
        End Get
        Set(value As Int32)
            _stringsRTIReferenceOffset = value
        End Set
    End Property
    ''' <summary>
    ''' Text that pairs with Strings_RTIReferenceOffset. Because Nothing becomes "", any offset
    ''' greater than zero lies past the end of a cleared text.
    ''' </summary>
    Public Property Strings_RTIReferenceText As String
        Get
            Return _stringsRTIReferenceText
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsRTIReferenceText = value
            Else
                _stringsRTIReferenceText = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Strings_BeginTime and Strings_EndTime are DateTime values despite the prefix. Neither setter
    ''' checks that the end comes after the begin, so a begin of 10:05 and an end of 10:00 give
    ''' EndTime - BeginTime = minus five minutes.
    ''' </summary>
    Public Property Strings_BeginTime As DateTime
        Get
            Return _stringsBeginTime
        End Get
        Set(value As DateTime)
            _stringsBeginTime = value
        End Set
    End Property
    Public Property Strings_EndTime As DateTime
        Get
            Return _stringsEndTime
        End Get
        Set(value As DateTime)
            _stringsEndTime = value
        End Set
    End Property
    ''' <summary>
    ''' The ship tracking number is kept apart from Strings_TrackingNumber. Code that needs one
    ''' tracking value must decide which of the two fields to read.
    ''' </summary>
    Public Property Strings_ShipTrackingNumber As String
        Get
            Return _stringsShipTrackingNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsShipTrackingNumber = value
            Else
                _stringsShipTrackingNumber = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Alternate insurance has a Decimal flat fee and a Double percent, so combining them needs an
    ''' explicit type conversion. Neither setter reads the other.
    ''' </summary>
    Public Property Strings_AltInsuranceFlatFee As Decimal
        Get
            Return _stringsAltInsuranceFlatFee
        End Get
        Set(value As Decimal)
            _stringsAltInsuranceFlatFee = value
        End Set
    End Property
    Public Property Strings_AltInsurancePercent As Double
        Get
            Return _stringsAltInsurancePercent
        End Get
        Set(value As Double)
            _stringsAltInsurancePercent = value
        End Set
    End Property
    ''' <summary>
    ''' The hazmat type is an Int32 code stored without a range check. The meaning of each number is
    ''' not defined by these accessors.
    ''' </summary>
    Public Property Strings_HazmatType As Int32
        Get
            Return _stringsHazmatType
        End Get
        Set(value As Int32)
            _stringsHazmatType = value
        End Set
    End Property
    ''' <summary>
    ''' The hazmat weight is a Double stored as given. It is not checked against
    ''' Hazardous_MaterialQuantity or against any package weight.
    ''' </summary>
    Public Property Strings_HazmatWT As Double
        Get
            Return _stringsHazmatWT
        End Get
        Set(value As Double)
            _stringsHazmatWT = value
        End Set
    End Property
    ''' <summary>
    ''' The three dimensions are independent Doubles. Nothing here multiplies them: a caller with
    ''' 12, 10 and 8 must compute 960 itself. No setter rejects zero or negative lengths, so such a
    ''' product can come out zero or negative.
    ''' </summary>
    Public Property Strings_DimWeightLength As Double
        Get
            Return _stringsDimWeightLength
        End Get
        Set(value As Double)
            _stringsDimWeightLength = value
        End Set
    End Property
    Public Property Strings_DimWeightWidth As Double
        Get
            Return _stringsDimWeightWidth
        End Get
        Set(value As Double)
            _stringsDimWeightWidth = value
        End Set
    End Property
    Public Property Strings_DimWeightHeight As Double
        Get
            Return _stringsDimWeightHeight
        End Get
        Set(value As Double)
            _stringsDimWeightHeight = value
        End Set
    End Property
    ''' <summary>
    ''' The ship date is stored as text and never parsed. Any format, or a value that is not a date
    ''' at all, is accepted and read back unchanged.
    ''' </summary>
    Public Property Strings_ShipDate As String
        Get
            Return _stringsShipDate
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsShipDate = value
            Else
                _stringsShipDate = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' FedEx pickup is an Int32 code with no range check. It is separate from
    ''' Service_CourierPickupFee and Strings_PickupRecordNumber.
    ''' </summary>
    Public Property Strings_FedexPickup As Int32
        Get
            Return _stringsFedexPickup
        End Get
        Set(value As Int32)
            _stringsFedexPickup = value
        End Set
    End Property
    Public Property Strings_FedexAdmissPkgType As String
        Get
            Return _stringsFedexAdmissPkgType
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsFedexAdmissPkgType = value
            Else
                _stringsFedexAdmissPkgType = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The DHL domestic insurance type and the DHL international package type further down are
    ''' separate Int32 codes, and neither setter validates the value.
    ''' </summary>
    Public Property Strings_DHLDomInsuranceType As Int32
        Get
            Return _stringsDHLDomInsuranceType
        End Get
        Set(value As Int32)
            _stringsDHLDomInsuranceType = value
        End Set
    End Property
    ''' <summary>
    ''' The document description and the shipment description are two separate texts. Nothing copies
    ''' one into the other when only one is given.
    ''' </summary>
    Public Property Strings_IntlDocDescription As String
        Get
            Return _stringsIntlDocDescription
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsIntlDocDescription = value
            Else
                _stringsIntlDocDescription = ""
            End If
        End Set
    End Property
    Public Property Strings_IntlShipDescription As String
        Get
            Return _stringsIntlShipDescription
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsIntlShipDescription = value
            Else
                _stringsIntlShipDescription = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The package count is an Int32 stored apart from Flags_Mpi and Strings_MPIID. A count can be
    ''' set while the flag stays False.
    ''' </summary>
    Public Property Strings_MPINumOfPackages As Int32
        Get
            Return _stringsMPINumOfPackages
        End Get
        Set(value As Int32)
            _stringsMPINumOfPackages = value
        End Set
    End Property
    ''' <summary>
    ''' The SED ID type is an Int32 code, and Strings_SEDSendersEIN and Strings_SEDNum are text.
    ''' None of them is checked against Flags_NeedSed or Flags_SedNotRequired.
    ''' </summary>
    Public Property Strings_SEDIDType As Int32
        Get
            Return _stringsSEDIDType
        End Get
        Set(value As Int32)
            _stringsSEDIDType = value
        End Set
    End Property
    Public Property Strings_SEDSendersEIN As String
        Get
            Return _stringsSEDSendersEIN
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsSEDSendersEIN = value
            Else
                _stringsSEDSendersEIN = ""
            End If
        End Set
    End Property
    Public Property Strings_SEDNum As String
        Get
            Return _stringsSEDNum
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsSEDNum = value
            Else
                _stringsSEDNum = ""
            End If
        End Set
    End Property
    Public Property Strings_DHLIntlPkgType As Int32
        Get
            Return _stringsDHLIntlPkgType
        End Get
        Set(value As Int32)
            _stringsDHLIntlPkgType = value
        End Set
    End Property
    ''' <summary>
    ''' The MPI ID is an Int32 with no uniqueness or range check. Two transactions can hold the same
    ''' value here.
    ''' </summary>
    Public Property Strings_MPIID As Int32
        Get
            Return _stringsMPIID
        End Get
        Set(value As Int32)
            _stringsMPIID = value
        End Set
    End Property
    Public Property Strings_UserGroup As String
        Get
            Return _stringsUserGroup
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _stringsUserGroup = value
            Else
                _stringsUserGroup = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike most String setters here, this one stores Nothing as given. The getter can return
    ''' Nothing, so callers must check for it before calling string methods.
    ''' </summary>
    Public Property Strings_UPSRFAPackageID As String
        Get
            Return _stringsUPSRFAPkgID
        End Get
        Set(value As String)
            _stringsUPSRFAPkgID = value
        End Set
    End Property
    ''' <summary>
    ''' Like Strings_UPSRFAPackageID, this setter has no Nothing-to-empty step. A Nothing assignment
    ''' reads back as Nothing.
    ''' </summary>
    Public Property Strings_RTSId As String
        Get
            Return _stringsRTSId
        End Get
        Set(value As String)
            _stringsRTSId = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given with no Nothing check, so comparisons against this value must handle Nothing
    ''' first.
    ''' </summary>
    Public Property Strings_RTSUser As String
        Get
            Return _stringsRTSUser
        End Get
        Set(value As String)
            _stringsRTSUser = value
        End Set
    End Property
    ''' <summary>
    ''' The create date is text, not a DateTime. It has no Nothing check and is never parsed, so any
    ''' string or Nothing is kept as assigned.
    ''' </summary>
    Public Property Strings_RTSCreateDate As String
        Get
            Return _stringsRTSCreateDate
        End Get
        Set(value As String)
            _stringsRTSCreateDate = value
        End Set
    End Property
    ''' <summary>
    ''' The hundredweight candidate and hundredweight shipped flags are separate. Setting shipped to
    ''' True does not set candidate, and Flags_UpsHundredWeight is a third independent flag.
    ''' </summary>
    Public Property Flags_HundredWeightCandidate As Boolean
        Get
            Return _flagsHundredWeightCandidate
        End Get
        Set(value As Boolean)
            _flagsHundredWeightCandidate = value
        End Set
    End Property
    Public Property Flags_HundredWeightShipped As Boolean
        Get
            Return _flagsHundredWeightShipped
        End Get
        Set(value As Boolean)
            _flagsHundredWeightShipped = value
        End Set
    End Property
    Public Property Flags_Document As Boolean
        Get
            Return _flagsDocument
        End Get
        Set(value As Boolean)
            _flagsDocument = value
        End Set
    End Property
    Public Property Flags_IntraBMC As Boolean
        Get
            Return _flagsIntraBMC
        End Get
        Set(value As Boolean)
            _flagsIntraBMC = value
        End Set
    End Property
    Public Property Flags_MailManifested As Boolean
        Get
            Return _flagsMailManifested
        End Get
        Set(value As Boolean)
            _flagsMailManifested = value
        End Set
    End Property
    Public Property Flags_DeliveryConfirmation As Boolean
        Get
            Return _flagsDeliveryConfirmation
        End Get
        Set(value As Boolean)
            _flagsDeliveryConfirmation = value
        End Set
    End Property
    Public Property Flags_UPSShipperRelease As Boolean
        Get
            Return _flagsUPSShipperRelease
        End Get
        Set(value As Boolean)
            _flagsUPSShipperRelease = value
        End Set
    End Property
    ''' <summary>
    ''' Changes only when assigned directly. No setter here flips it when another property changes,
    ''' so callers that edit a record must set it themselves.
    ''' </summary>
    Public Property Flags_ModifiedRecord As Boolean
        Get
            Return _flagsModifiedRecord
        End Get
        Set(value As Boolean)
            _flagsModifiedRecord = value
        End Set
    End Property
    ''' <summary>
    ''' The three USPS flags (waive signature, no holiday, no weekend) are independent Booleans with
    ''' no shared logic in these accessors.
    ''' </summary>
    Public Property Flags_UspsWaiveSignature As Boolean
        Get
            Return _flagsUSPSWaiveSignature
        End Get
        Set(value As Boolean)
            _flagsUSPSWaiveSignature = value
        End Set
    End Property
    Public Property Flags_UspsNoHoliday As Boolean
        Get
            Return _flagsUSPSNoHoliday
        End Get
        Set(value As Boolean)
            _flagsUSPSNoHoliday = value
        End Set
    End Property
    Public Property Flags_UspsNoWeekend As Boolean
        Get
            Return _flagsUSPSNoWeekend
        End Get
        Set(value As Boolean)
            _flagsUSPSNoWeekend = value
        End Set
    End Property
    ''' <summary>
    ''' Flags_Mpi and Flags_MpiIdenticalPackages are stored separately. Identical packages can read
    ''' True while Flags_Mpi is False.
    ''' </summary>
    Public Property Flags_Mpi As Boolean
        Get
            Return _flagsMPI
        End Get
        Set(value As Boolean)
            _flagsMPI = value
        End Set
    End Property
    Public Property Flags_MpiIdenticalPackages As Boolean
        Get
            Return _flagsMPIIdenticalPackages
        End Get
        Set(value As Boolean)
            _flagsMPIIdenticalPackages = value
        End Set
    End Property
    Public Property Flags_InternationalBillingPage As Boolean
        Get
            Return _flagsInternationalBillingPage
        End Get
        Set(value As Boolean)
            _flagsInternationalBillingPage = value
        End Set
    End Property
    ''' <summary>
    ''' Flags_NeedSed and Flags_SedNotRequired use different fields, so both can be True at once.
    ''' Which one wins is decided by whatever reads them.
    ''' </summary>
    Public Property Flags_NeedSed As Boolean
        Get
            Return _flagsNeedSED
        End Get
        Set(value As Boolean)
            _flagsNeedSED = value
        End Set
    End Property
    Public Property Flags_PrintCommercialInvoice As Boolean
        Get
            Return _flagsPrintComInvoice
        End Get
        Set(value As Boolean)
            _flagsPrintComInvoice = value
        End Set
    End Property
    Public Property Flags_SedNotRequired As Boolean
        Get
            Return _flagsSEDNotRequired
        End Get
        Set(value As Boolean)
            _flagsSEDNotRequired = value
        End Set
    End Property
    Public Property Flags_DocumentCustomsValue As Boolean
        Get
            Return _flagsDocCustValue
        End Get
        Set(value As Boolean)
            _flagsDocCustValue = value
        End Set
    End Property
    ''' <summary>
    ''' The UPS hundredweight flag is stored apart from Flags_HundredWeightCandidate and
    ''' Flags_HundredWeightShipped.
    ''' </summary>
    Public Property Flags_UpsHundredWeight As Boolean
        Get
            Return _flagsUPSHundredWeight
        End Get
        Set(value As Boolean)
            _flagsUPSHundredWeight = value
        End Set
    End Property
    Public Property Flags_FedExMultiWeight As Boolean
        Get
            Return _flagsFedexMultiWeight
        End Get
        Set(value As Boolean)
            _flagsFedexMultiWeight = value
        End Set
    End Property
    Public Property Flags_ManualHandling As Boolean
        Get
            Return _flagsManualHandling
        End Get
        Set(value As Boolean)
            _flagsManualHandling = value
        End Set
    End Property
    ''' <summary>
    ''' Cancel handling and manual handling are separate flags. Setting one does not clear the other
    ''' or change any handling charge amount.
    ''' </summary>
    Public Property Flags_CancelHandling As Boolean
        Get
            Return _flagsCancelHandling
        End Get
        Set(value As Boolean)
            _flagsCancelHandling = value
        End Set
    End Property
    Public Property Flags_XMLTransaction As Boolean
        Get
            Return _flagsXMLTransaction
        End Get
        Set(value As Boolean)
            _flagsXMLTransaction = value
        End Set
    End Property
    Public Property Flags_Pending As Boolean
        Get
            Return _flagsPending
        End Get
        Set(value As Boolean)
            _flagsPending = value
        End Set
    End Property
    Public Property Flags_RentaRa As Boolean
        Get
            Return _flagsRentaRa
        End Get
        Set(value As Boolean)
            _flagsRentaRa = value
        End Set
    End Property
    ''' <summary>
    ''' ShipTo_ID is an Int32 while ShipTo_Number is text. The two are stored independently and
    ''' never cross-checked.
    ''' </summary>
    Public Property ShipTo_ID As Int32
        Get
            Return _shipToID
        End Get
        Set(value As Int32)
            _shipToID = value
        End Set
    End Property
    Public Property ShipTo_Number As String
        Get
            Return _shipToNumber
        End Get
        Set(value As String)
            ' As with the other ship-to text, Nothing becomes "", so address fields can be
            ' concatenated or trimmed without null checks once assigned.
            If value IsNot Nothing Then
                _shipToNumber = value
            Else
                _shipToNumber = ""
            End If
        End Set
    End Property
    Public Property ShipTo_AttentionName As String
        Get
            Return _shipToAttentionName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToAttentionName = value
            Else
                _shipToAttentionName = ""
            End If
        End Set
    End Property
    Public Property ShipTo_Name As String
        Get
            Return _shipToName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToName = value
            Else
                _shipToName = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Three address lines are kept as separate properties. Any of them can be empty, and nothing
    ''' shifts later lines up when an earlier one is blank.
    ''' </summary>
    Public Property ShipTo_Address1 As String
        Get
            Return _shipToAddress1
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToAddress1 = value
            Else
                _shipToAddress1 = ""
            End If
        End Set
    End Property
    Public Property ShipTo_Address2 As String
        Get
            Return _shipToAddress2
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToAddress2 = value
            Else
                _shipToAddress2 = ""
            End If
        End Set
    End Property
    Public Property ShipTo_Address3 As String
        Get
            Return _shipToAddress3
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToAddress3 = value
            Else
                _shipToAddress3 = ""
            End If
        End Set
    End Property
    Public Property ShipTo_City As String
        Get
            Return _shipToCity
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToCity = value
            Else
                _shipToCity = ""
            End If
        End Set
    End Property
    Public Property ShipTo_State As String
        Get
            Return _shipToState
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToState = value
            Else
                _shipToState = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept as a String, so a code such as 02134 keeps its leading zero, which an integer type
    ''' would drop. No format check is made, so any text is accepted.
    ''' </summary>
    Public Property ShipTo_ZipCode As String
        Get
            Return _shipToZipCode
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToZipCode = value
            Else
                _shipToZipCode = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The residential flag is stored as given and is not derived from the address. It does not
    ''' change Service_AreaSurcharge.
    ''' </summary>
    Public Property ShipTo_ResidentialFlag As Boolean
        Get
            Return _shipToResidentialFlag
        End Get
        Set(value As Boolean)
            _shipToResidentialFlag = value
        End Set
    End Property
    Public Property ShipTo_OrderDownload As Boolean
        Get
            Return _shipToOrderDownload
        End Get
        Set(value As Boolean)
            _shipToOrderDownload = value
        End Set
    End Property
    ''' <summary>
    ''' The phone number and the extension are separate texts. Code that prints a full number must
    ''' join them itself.
    ''' </summary>
    Public Property ShipTo_PhoneNumber As String
        Get
            Return _shipToPhoneNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToPhoneNumber = value
            Else
                _shipToPhoneNumber = ""
            End If
        End Set
    End Property
    Public Property ShipTo_PhoneExtension As String
        Get
            Return _shipToPhoneExtension
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToPhoneExtension = value
            Else
                _shipToPhoneExtension = ""
            End If
        End Set
    End Property
    Public Property ShipTo_FaxNumber As String
        Get
            Return _shipToFaxNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToFaxNumber = value
            Else
                _shipToFaxNumber = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The country is free text with no check against a code list. Comparisons depend on the exact
    ''' string stored.
    ''' </summary>
    Public Property ShipTo_Country As String
        Get
            Return _shipToCountry
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToCountry = value
            Else
                _shipToCountry = ""
            End If
        End Set
    End Property
    Public Property ShipTo_TaxID As String
        Get
            Return _shipToTaxID
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _shipToTaxID = value
            Else
                _shipToTaxID = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored like the other text properties, except for how Nothing is handled in the branch
    ''' below.
    ''' </summary>
    Public Property Private_Address As String
        Get
            Return _privateAddress
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _privateAddress = value
            Else
                ' Nothing is replaced with the literal "G2Public" rather than an empty string.
                ' Assigning Nothing therefore gives a non-empty value, and code that treats empty
                ' as unset will see this property as set.
                _privateAddress = "G2Public"
            End If
        End Set
    End Property
    ''' <summary>
    ''' The preferred carrier is an Int32 with no range check. What each number means is not defined
    ''' by this accessor.
    ''' </summary>
    Public Property Misc_PreferredCarrier As Int32
        Get
            Return _miscPreferredCarrier
        End Get
        Set(value As Int32)
            _miscPreferredCarrier = value
        End Set
    End Property
    ''' <summary>
    ''' The COD-only flag and the COD cash-only flag are independent, so both can be True, or
    ''' cash-only can be True while COD-only is False.
    ''' </summary>
    Public Property Misc_CODOnlyFlag As Boolean
        Get
            Return _miscCODOnlyFlag
        End Get
        Set(value As Boolean)
            _miscCODOnlyFlag = value
        End Set
    End Property
    Public Property Misc_CODCashOnlyFlag As Boolean
        Get
            Return _miscCODCashOnlyFlag
        End Get
        Set(value As Boolean)
            _miscCODCashOnlyFlag = value
        End Set
    End Property
    ''' <summary>
    ''' This flag is not kept in step with the GlobalEmail slots. It can be True while every slot is
    ''' empty, or False while slots hold addresses.
    ''' </summary>
    Public Property Misc_GlobalEmailFlag As Boolean
        Get
            Return _miscGlobalEmailFlag
        End Get
        Set(value As Boolean)
            _miscGlobalEmailFlag = value
        End Set
    End Property
    ''' <summary>
    ''' Setting the attention e-mail flag does not check that Attention_EmailAddress holds anything.
    ''' The flag and the address are stored separately.
    ''' </summary>
    Public Property Misc_AttnEmailFlag As Boolean
        Get
            Return _miscAttnEmailFlag
        End Get
        Set(value As Boolean)
            _miscAttnEmailFlag = value
        End Set
    End Property
    ''' <summary>
    ''' Address validation is an Int32 status with no range check. Misc_AddressValidationDate is
    ''' text and is not updated when this value changes.
    ''' </summary>
    Public Property Misc_AddressValidation As Int32
        Get
            Return _miscAddressValidation
        End Get
        Set(value As Int32)
            _miscAddressValidation = value
        End Set
    End Property
    ''' <summary>
    ''' The validation date is stored as unparsed text, with Nothing replaced by "". It is not a
    ''' DateTime, so date arithmetic needs parsing first.
    ''' </summary>
    Public Property Misc_AddressValidationDate As String
        Get
            Return _miscAddressValidationDate
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _miscAddressValidationDate = value
            Else
                _miscAddressValidationDate = ""
            End If
        End Set
    End Property
    Public Property Attention_EmailAddress As String
        Get
            Return _attentionEmailAddress
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _attentionEmailAddress = value
            Else
                _attentionEmailAddress = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' The attention e-mail event is an Int32 code stored without checking. It is separate from
    ''' every GlobalEmail event property.
    ''' </summary>
    Public Property Attention_EmailEvent As Int32
        Get
            Return _attentionEmailEvent
        End Get
        Set(value As Int32)
            _attentionEmailEvent = value
        End Set
    End Property
    ''' <summary>
    ''' Global e-mail recipients are stored as numbered slots rather than a collection. Slots 1
    ''' through 7 each have a Name, Address and Event, and slot 8 has a Name and Address. Code that
    ''' loops over recipients must name each slot's properties explicitly.
    ''' </summary>
    Public Property GlobalEmail_Name1 As String
        Get
            Return _globalEmailName1
        End Get
        Set(value As String)
            ' Nothing becomes "", so an unused slot's name reads as empty once cleared, and
            ' callers can test Length instead of checking for Nothing.
            If value IsNot Nothing Then
                _globalEmailName1 = value
            Else
                _globalEmailName1 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address1 As String
        Get
            Return _globalEmailAddress1
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress1 = value
            Else
                _globalEmailAddress1 = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Each slot's event is an Int32 code stored without a range check. A slot with an empty
    ''' address can still hold a nonzero event.
    ''' </summary>
    Public Property GlobalEmail_Event1 As Int32
        Get
            Return _globalEmailEvent1
        End Get
        Set(value As Int32)
            _globalEmailEvent1 = value
        End Set
    End Property
    Public Property GlobalEmail_Name2 As String
        Get
            Return _globalEmailName2
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName2 = value
            Else
                _globalEmailName2 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address2 As String
        Get
            Return _globalEmailAddress2
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress2 = value
            Else
                _globalEmailAddress2 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Event2 As Int32
        Get
            Return _globalEmailEvent2
        End Get
        Set(value As Int32)
            _globalEmailEvent2 = value
        End Set
    End Property
    ''' <summary>
    ''' Slot 3 follows the same three-part pattern with its own fields. Setting any slot never
    ''' shifts values between slots.
    ''' </summary>
    Public Property GlobalEmail_Name3 As String
        Get
            Return _globalEmailName3
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName3 = value
            Else
                _globalEmailName3 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address3 As String
        Get
            Return _globalEmailAddress3
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress3 = value
            Else
                _globalEmailAddress3 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Event3 As Int32
        Get
            Return _globalEmailEvent3
        End Get
        Set(value As Int32)
            _globalEmailEvent3 = value
        End Set
    End Property
    Public Property GlobalEmail_Name4 As String
        Get
            Return _globalEmailName4
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName4 = value
            Else
                _globalEmailName4 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address4 As String
        Get
            Return _globalEmailAddress4
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress4 = value
            Else
                _globalEmailAddress4 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Event4 As Int32
        Get
            Return _globalEmailEvent4
        End Get
        Set(value As Int32)
            _globalEmailEvent4 = value
        End Set
    End Property
    Public Property GlobalEmail_Name5 As String
        Get
            Return _globalEmailName5
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName5 = value
            Else
                _globalEmailName5 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address5 As String
        Get
            Return _globalEmailAddress5
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress5 = value
            Else
                _globalEmailAddress5 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Event5 As Int32
        Get
            Return _globalEmailEvent5
        End Get
        Set(value As Int32)
            _globalEmailEvent5 = value
        End Set
    End Property
    ''' <summary>
    ''' Slot 6 repeats the same pattern. Clearing its address does not reset its name or event.
    ''' </summary>
    Public Property GlobalEmail_Name6 As String
        Get
            Return _globalEmailName6
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName6 = value
            Else
                _globalEmailName6 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address6 As String
        Get
            Return _globalEmailAddress6
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress6 = value
            Else
                _globalEmailAddress6 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Event6 As Int32
        Get
            Return _globalEmailEvent6
        End Get
        Set(value As Int32)
            _globalEmailEvent6 = value
        End Set
    End Property
    Public Property GlobalEmail_Name7 As String
        Get
            Return _globalEmailName7
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName7 = value
            Else
                _globalEmailName7 = ""
            End If
        End Set
    End Property
    Public Property GlobalEmail_Address7 As String
        Get
            Return _globalEmailAddress7
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress7 = value
            Else
                _globalEmailAddress7 = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Event 7 is the last Event property among these slots. Its value is stored and read back
    ''' exactly as set.
    ''' </summary>
    Public Property GlobalEmail_Event7 As Int32
        Get
            Return _globalEmailEvent7
        End Get
        Set(value As Int32)
            _globalEmailEvent7 = value
        End Set
    End Property
    Public Property GlobalEmail_Name8 As String
        Get
            Return _globalEmailName8
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailName8 = value
            Else
                _globalEmailName8 = ""
            End If
        End Set
    End Property
    ''' <summary>
    ''' Slot 8's address follows the same Nothing-to-empty rule, so after Nothing is assigned it
    ''' reads as "".
    ''' </summary>
    Public Property GlobalEmail_Address8 As String
        Get
            Return _globalEmailAddress8
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                _globalEmailAddress8 = value
            Else
                _globalEmailAddress8 = ""
            End If
        End Set
    End Property

#End Region

End Class
