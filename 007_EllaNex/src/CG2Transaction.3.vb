Imports Microsoft.VisualBasic.FileIO

Partial Public Class CG2Transaction

#Region "Class Members"

#Region "Paperless Global Email Members"

    ''' <summary>
    ''' Integer members in this class only store what they are given. No range or validity check
    ''' happens on event, type, level or payment codes, so any value from the caller is kept as is.
    ''' </summary>
    Public Property GlobalEmail_Event8() As Integer
        Get
            ' The getter hands back the backing field with no conversion or lookup, so the code
            ' read here is exactly the last Integer written through the setter, or whatever the
            ' field held before any assignment.
            Return _globalEmailEvent8
        End Get
        Set(ByVal value As Integer)
            ' The assignment has no side effect on the other global email members. Changing this
            ' event code leaves every name, address and event stored under another suffix as it
            ' was.
            _globalEmailEvent8 = value
        End Set
    End Property

    ''' <summary>
    ''' Each String setter here that tests for Nothing stores a default instead, so after an
    ''' assignment the getter never returns Nothing. Only Nothing is replaced; an empty string
    ''' passed in is kept as empty.
    ''' </summary>
    Public Property GlobalEmail_Name9() As String
        Get
            ' Once the setter has run at least once, this returns either the caller's text or the
            ' empty string. Code that reads it can call Length or Trim without first testing for
            ' Nothing.
            Return _globalEmailName9
        End Get
        Set(ByVal value As String)
            ' The reference test is the only check made. Whitespace such as "   " is neither
            ' trimmed nor rejected, and it is stored exactly as passed.
            If (value IsNot Nothing) Then
                _globalEmailName9 = value
            Else
                ' Writing the empty string here, rather than leaving the field unchanged, means a
                ' Nothing assignment overwrites any earlier name instead of keeping it.
                _globalEmailName9 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' No address syntax is checked, so a value such as "not-an-address" is stored as given. The
    ''' setter also does not compare it with GlobalEmail_Name9 or require that name to be filled.
    ''' </summary>
    Public Property GlobalEmail_Address9() As String
        Get
            Return _globalEmailAddress9
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _globalEmailAddress9 = value
            Else
                _globalEmailAddress9 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Event9 follows the same plain assignment as Event8, so a negative value such as -1 reads
    ''' back as -1 and zero reads back as zero.
    ''' </summary>
    Public Property GlobalEmail_Event9() As Integer
        Get
            Return _globalEmailEvent9
        End Get
        Set(ByVal value As Integer)
            _globalEmailEvent9 = value
        End Set
    End Property

    ''' <summary>
    ''' Name10, Address10 and Event10 each keep a separate backing field. Assigning Nothing to
    ''' Name10 clears only Name10 to "" and leaves Address10 and Event10 untouched.
    ''' </summary>
    Public Property GlobalEmail_Name10() As String
        Get
            Return _globalEmailName10
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _globalEmailName10 = value
            Else
                _globalEmailName10 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Address10 is independent of Address9. Copying one slot to the other has to be done member by
    ''' member, because no setter here fills a second slot.
    ''' </summary>
    Public Property GlobalEmail_Address10() As String
        Get
            Return _globalEmailAddress10
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _globalEmailAddress10 = value
            Else
                _globalEmailAddress10 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with the other event members, the value is not checked against the name or address in the
    ''' same slot, so an event code can be stored while Address10 is still empty.
    ''' </summary>
    Public Property GlobalEmail_Event10() As Integer
        Get
            Return _globalEmailEvent10
        End Get
        Set(ByVal value As Integer)
            _globalEmailEvent10 = value
        End Set
    End Property

#End Region


#Region "UPS Paperless Invoice Members"

    ''' <summary>
    ''' The verbal confirmation name and phone are written separately. Neither setter requires the
    ''' other, so a phone number can be stored while the name is empty, or the other way round.
    ''' </summary>
    Public Property UPSMisc_VerbalConfirmationName() As String
        Get
            Return _upsMiscVerbalConfirmationName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsMiscVerbalConfirmationName = value
            Else
                _upsMiscVerbalConfirmationName = ""
            End If
        End Set
    End Property

    Public Property UPSMisc_VerbalConfirmationPhone() As String
        Get
            Return _upsMiscVerbalConfirmationPhone
        End Get
        Set(ByVal value As String)
            ' Punctuation, spaces and letters are kept because no digits-only filter runs. "(555)
            ' 010 x2" is stored and returned character for character.
            If (value IsNot Nothing) Then
                _upsMiscVerbalConfirmationPhone = value
            Else
                _upsMiscVerbalConfirmationPhone = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' This flag is an Integer rather than a Boolean, so values other than 0 and 1 are stored
    ''' without complaint.
    ''' </summary>
    Public Property UPSMisc_AddressValidated() As Integer
        Get
            ' Because the flag is an Integer, a reader that treats it as true or false must decide
            ' how to handle values like 2 or -1. This getter passes them through unchanged.
            Return _upsMiscAddressValidated
        End Get
        Set(ByVal value As Integer)
            ' Setting this flag does not stamp UPSMisc_AddressValidationDate. A caller that marks
            ' an address as validated and wants a date recorded must set that member as well.
            _upsMiscAddressValidated = value
        End Set
    End Property

    ''' <summary>
    ''' The validation date is held as text, not as a DateTime. No format is parsed or checked, and
    ''' the string comes back exactly as it was set.
    ''' </summary>
    Public Property UPSMisc_AddressValidationDate() As String
        Get
            ' Since the date is text, comparing two of these values compares characters, not
            ' points in time. In an ordinal compare "9/1" sorts after "10/1" because '9' is
            ' greater than '1'.
            Return _upsMiscAddressValidationDate
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsMiscAddressValidationDate = value
            Else
                _upsMiscAddressValidationDate = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Payment and charge types are independent Integers. Setting one neither resets nor requires
    ''' the other, or any account or card field.
    ''' </summary>
    Public Property UPSBilling_PaymentType() As Integer
        Get
            ' A payment type of 0 comes back as 0 like any other value. The getter does not
            ' translate it into a name, and it does not substitute a default.
            Return _upsBillingPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsBillingPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' This charge type is held apart from UPS3rdParty_ChargeType. Writing either one leaves the
    ''' other as it was, so the two may disagree.
    ''' </summary>
    Public Property UPSBilling_ChargeType() As Integer
        Get
            Return _upsBillingChargeType
        End Get
        Set(ByVal value As Integer)
            _upsBillingChargeType = value
        End Set
    End Property

    ''' <summary>
    ''' Card number and expiry are plain strings with no format, length or date check. An expiry
    ''' like "13/99" is stored as given.
    ''' </summary>
    Public Property UPSBilling_CreditCardNumber() As String
        Get
            ' The card number is returned exactly as stored, including any spaces or dashes the
            ' caller put in. Nothing is stripped or reformatted on the way out.
            Return _upsBillingCreditCardNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                ' Length is not tested, so a four-character string and a twenty-five-character
                ' string are both kept the same way.
                _upsBillingCreditCardNumber = value
            Else
                _upsBillingCreditCardNumber = ""
            End If
        End Set
    End Property

    Public Property UPSBilling_CreditCardExpire() As String
        Get
            ' Because the expiry is text, "1/27" and "01/27" are different stored values. They
            ' compare unequal even if a caller means the same month by both.
            Return _upsBillingCreditCardExpire
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsBillingCreditCardExpire = value
            Else
                _upsBillingCreditCardExpire = ""
            End If
        End Set
    End Property

    Public Property UPSBilling_AccountNumber() As String
        Get
            ' This account number is separate from UPS3rdParty_AccountNumber and from the UPSTools
            ' account numbers. None of these setters copies its value into another.
            Return _upsBillingAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsBillingAccountNumber = value
            Else
                _upsBillingAccountNumber = ""
            End If
        End Set
    End Property

    Public Property UPSBilling_ThirdPartyBillingNumber() As String
        Get
            ' The third-party billing number and UPS3rdParty_AccountNumber are independent fields,
            ' so both can hold different values at the same time.
            Return _upsBillingThirdPartyBillingNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsBillingThirdPartyBillingNumber = value
            Else
                _upsBillingThirdPartyBillingNumber = ""
            End If
        End Set
    End Property

    Public Property UPSBilling_TaxID() As String
        Get
            ' The tax ID is text, so leading zeros survive: "012345" reads back as "012345".
            ' UPSQV_SubjectCode behaves differently, because it passes through an Integer and
            ' loses them.
            Return _upsBillingTaxID
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsBillingTaxID = value
            Else
                _upsBillingTaxID = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The third-party ship-to block is a set of separate fields. Clearing one with Nothing sets
    ''' only that field to empty and leaves the rest of the address as it was.
    ''' </summary>
    Public Property UPS3rdParty_ShipToNumber() As String
        Get
            ' This ship-to number is held apart from Pld200_ShipToNumber. Unlike that member, this
            ' setter turns Nothing into "", so its getter returns a string once it has been
            ' assigned.
            Return _ups3rdPartyShipToNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToNumber = value
            Else
                _ups3rdPartyShipToNumber = ""
            End If
        End Set
    End Property

    Public Property UPS3rdParty_ShipToAttention() As String
        Get
            ' The attention line may be empty while the name is filled, or the reverse. No setter
            ' in this block checks one against another.
            Return _ups3rdPartyShipToAttention
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToAttention = value
            Else
                _ups3rdPartyShipToAttention = ""
            End If
        End Set
    End Property

    Public Property UPS3rdParty_ShipToName() As String
        Get
            Return _ups3rdPartyShipToName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToName = value
            Else
                _ups3rdPartyShipToName = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three address lines are stored in the order given. Nothing moves Address2 up into
    ''' Address1 when Address1 is empty, so gaps between lines are kept.
    ''' </summary>
    Public Property UPS3rdParty_ShipToAddress1() As String
        Get
            Return _ups3rdPartyShipToAddress1
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToAddress1 = value
            Else
                _ups3rdPartyShipToAddress1 = ""
            End If
        End Set
    End Property

    Public Property UPS3rdParty_ShipToAddress2() As String
        Get
            Return _ups3rdPartyShipToAddress2
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToAddress2 = value
            Else
                _ups3rdPartyShipToAddress2 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Address3 has its own field, like the other two lines. Clearing it with Nothing writes "" and
    ''' does not touch Address1 or Address2.
    ''' </summary>
    Public Property UPS3rdParty_ShipToAddress3() As String
        Get
            Return _ups3rdPartyShipToAddress3
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToAddress3 = value
            Else
                _ups3rdPartyShipToAddress3 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The city is stored as typed, with no case change, so "boston" and "BOSTON" remain distinct
    ''' values.
    ''' </summary>
    Public Property UPS3rdParty_ShipToCity() As String
        Get
            Return _ups3rdPartyShipToCity
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToCity = value
            Else
                _ups3rdPartyShipToCity = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The state is free text with no length limit, so a two-letter code and a full state name are
    ''' both stored as given.
    ''' </summary>
    Public Property UPS3rdParty_ShipToState() As String
        Get
            Return _ups3rdPartyShipToState
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToState = value
            Else
                _ups3rdPartyShipToState = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The zip is kept as text, so a leading zero as in "02134" is preserved and a nine-digit form
    ''' such as "02134-1234" keeps its dash.
    ''' </summary>
    Public Property UPS3rdParty_ShipToZip() As String
        Get
            Return _ups3rdPartyShipToZip
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToZip = value
            Else
                _ups3rdPartyShipToZip = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The phone number and its extension are separate fields. An extension can be stored while the
    ''' phone is empty, and clearing the phone leaves the extension in place.
    ''' </summary>
    Public Property UPS3rdParty_ShipToPhone() As String
        Get
            Return _ups3rdPartyShipToPhone
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToPhone = value
            Else
                _ups3rdPartyShipToPhone = ""
            End If
        End Set
    End Property

    Public Property UPS3rdParty_ShipToPhoneExt() As String
        Get
            Return _ups3rdPartyShipToPhoneExt
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToPhoneExt = value
            Else
                _ups3rdPartyShipToPhoneExt = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The fax number follows the same pattern as the phone: stored verbatim, with Nothing replaced
    ''' by "".
    ''' </summary>
    Public Property UPS3rdParty_ShipToFax() As String
        Get
            Return _ups3rdPartyShipToFax
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToFax = value
            Else
                _ups3rdPartyShipToFax = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' This country clears to "" when given Nothing. Alias_CountryCode and FedexHold_Country
    ''' instead fall back to "US", so code that handles all three must not assume one default.
    ''' </summary>
    Public Property UPS3rdParty_ShipToCountry() As String
        Get
            Return _ups3rdPartyShipToCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyShipToCountry = value
            Else
                _ups3rdPartyShipToCountry = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The third-party account number is not linked to UPSBilling_AccountNumber. A caller that
    ''' fills one must set the other itself if both are needed.
    ''' </summary>
    Public Property UPS3rdParty_AccountNumber() As String
        Get
            Return _ups3rdPartyAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _ups3rdPartyAccountNumber = value
            Else
                _ups3rdPartyAccountNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the other Integer codes, any value is kept, so 0 cannot be told apart from "never set"
    ''' by reading this member alone.
    ''' </summary>
    Public Property UPS3rdParty_ChargeType() As Integer
        Get
            Return _ups3rdPartyChargeType
        End Get
        Set(ByVal value As Integer)
            _ups3rdPartyChargeType = value
        End Set
    End Property

    ''' <summary>
    ''' The BST and BDT groups each carry their own payment type, account and third-party
    ''' country/postal values. Nothing copies values from one group to the other.
    ''' </summary>
    Public Property UPSTools_BSTPaymentType() As Integer
        Get
            ' The BST payment type is stored alone. Setting it does not clear or demand
            ' UPSTools_BSTAccountNumber or any card member.
            Return _upsToolsBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBSTPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' This BST account number is separate from the BDT one that follows. Filling one does not fill
    ''' the other, and clearing one with Nothing writes "" only to that field.
    ''' </summary>
    Public Property UPSTools_BSTAccountNumber() As String
        Get
            Return _upsToolsBSTAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBSTAccountNumber = value
            Else
                _upsToolsBSTAccountNumber = ""
            End If
        End Set
    End Property

    Public Property UPSTools_BSTChargeCard() As String
        Get
            Return _upsToolsBDTChargeCard
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBDTChargeCard = value
            Else
                _upsToolsBDTChargeCard = ""
            End If
        End Set
    End Property

    Public Property UPSTools_BDTChargeCardType() As Integer
        Get
            ' The card type is kept as a bare number with no lookup, so reading it gives back the
            ' same number rather than a card name.
            Return _upsToolsBDTChargeCardType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBDTChargeCardType = value
        End Set
    End Property

    ''' <summary>
    ''' The expiration date is text and is not parsed, so an expiry in the past is accepted and
    ''' stored like any other string.
    ''' </summary>
    Public Property UPSTools_BDTChargeCardExpirationDate() As String
        Get
            Return _upsToolsBDTChargeCardExpirationDate
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBDTChargeCardExpirationDate = value
            Else
                _upsToolsBDTChargeCardExpirationDate = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The BDT payment type is independent of the BST payment type above. The two can hold
    ''' different codes at once.
    ''' </summary>
    Public Property UPSTools_BDTPaymentType() As Integer
        Get
            Return _upsToolsBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _upsToolsBDTPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' The BDT account number clears to "" on Nothing, and this does not affect
    ''' UPSTools_BSTAccountNumber.
    ''' </summary>
    Public Property UPSTools_BDTAccountNumber() As String
        Get
            Return _upsToolsBDTAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBDTAccountNumber = value
            Else
                _upsToolsBDTAccountNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The BST third-party country clears to "" rather than to a country default, and it is not
    ''' copied into UPSTools_BDT3rdPartyCountry.
    ''' </summary>
    Public Property UPSTools_BST3rdPartyCountry() As String
        Get
            Return _upsToolsBST3rdPartyCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBST3rdPartyCountry = value
            Else
                _upsToolsBST3rdPartyCountry = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The postal code stays text, so a leading zero or a letter-and-digit code is stored without
    ''' change.
    ''' </summary>
    Public Property UPSTools_BST3rdPartyPostalCode() As String
        Get
            Return _upsToolsBST3rdPartyPostalCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBST3rdPartyPostalCode = value
            Else
                _upsToolsBST3rdPartyPostalCode = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The BDT third-party country is set only through this member. No other setter here writes it.
    ''' </summary>
    Public Property UPSTools_BDT3rdPartyCountry() As String
        Get
            Return _upsToolsBDT3rdPartyCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBDT3rdPartyCountry = value
            Else
                _upsToolsBDT3rdPartyCountry = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with the BST postal code, any text is accepted and Nothing becomes "".
    ''' </summary>
    Public Property UPSTools_BDT3rdPartyPostalCode() As String
        Get
            Return _upsToolsBDT3rdPartyPostalCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsToolsBDT3rdPartyPostalCode = value
            Else
                _upsToolsBDT3rdPartyPostalCode = ""
            End If
        End Set
    End Property

#End Region

#Region "Fedex Paperless Invoice Members"

    ''' <summary>
    ''' FedEx billing keeps separate BST and BDT payment types and accounts. A card type here is
    ''' text, while the UPS and DHL charge card types are Integers, so the two cannot be compared
    ''' directly.
    ''' </summary>
    Public Property FedexBilling_BSTPaymentType() As Integer
        Get
            Return _fedexBillingBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _fedexBillingBSTPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' The FedEx BST account is kept apart from every UPS and DHL account member. Assigning a
    ''' carrier's account never touches another carrier's fields.
    ''' </summary>
    Public Property FedexBilling_BSTAccountNumber() As String
        Get
            Return _fedexBillingBSTAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingBSTAccountNumber = value
            Else
                _fedexBillingBSTAccountNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The BST third-party country clears to "". It is not derived from
    ''' FedexBilling_BDTThirdCountry or from any address block.
    ''' </summary>
    Public Property FedexBilling_BSTThirdCountry() As String
        Get
            Return _fedexBillingBSTThirdCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingBSTThirdCountry = value
            Else
                _fedexBillingBSTThirdCountry = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The BDT payment type is stored on its own, so a BST code of one value and a BDT code of
    ''' another can exist together.
    ''' </summary>
    Public Property FedexBilling_BDTPaymentType() As Integer
        Get
            Return _fedexBillingBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _fedexBillingBDTPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' Clearing the BDT account with Nothing writes "" and leaves the BST account number unchanged.
    ''' </summary>
    Public Property FedexBilling_BDTAccountNumber() As String
        Get
            Return _fedexBillingBDTAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingBDTAccountNumber = value
            Else
                _fedexBillingBDTAccountNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The BDT third-party country is free text, so "US" and "USA" are both kept as different
    ''' values.
    ''' </summary>
    Public Property FedexBilling_BDTThirdCountry() As String
        Get
            Return _fedexBillingBDTThirdCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingBDTThirdCountry = value
            Else
                _fedexBillingBDTThirdCountry = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The card number is held as given, with no masking on read and no length check on write.
    ''' </summary>
    Public Property FedexBilling_CreditCardNumber() As String
        Get
            Return _fedexBillingCreditCardNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingCreditCardNumber = value
            Else
                _fedexBillingCreditCardNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The expiry is text, so any format the caller uses is kept and is not compared with the
    ''' current date.
    ''' </summary>
    Public Property FedexBilling_CreditCardExpire() As String
        Get
            Return _fedexBillingCreditCardExpire
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingCreditCardExpire = value
            Else
                _fedexBillingCreditCardExpire = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The card type is free text, so "VISA" and "Visa" are stored as two different values. Whether
    ''' they match later depends on how the caller compares them.
    ''' </summary>
    Public Property FedexBilling_CreditCardType() As String
        Get
            Return _fedexBillingCreditCardType
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBillingCreditCardType = value
            Else
                _fedexBillingCreditCardType = ""
            End If
        End Set
    End Property

#End Region

#Region "DHL Paperless Invoice Members"

    ''' <summary>
    ''' The DHL BST payment type and the BST domestic payment type are separate fields. Setting one
    ''' does not update the other.
    ''' </summary>
    Public Property DHLBilling_BSTPaymentType() As Integer
        Get
            Return _dhlBillingBSTPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBSTPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' The DHL BST account number is independent of DHLBilling_BSTDomesticAccountNumber. Setting
    ''' one leaves the other as it was.
    ''' </summary>
    Public Property DHLBilling_BSTAccountNumber() As String
        Get
            Return _dhlBillingBSTAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _dhlBillingBSTAccountNumber = value
            Else
                _dhlBillingBSTAccountNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The DHL BDT payment type is a separate Integer from the BST payment types in this region.
    ''' </summary>
    Public Property DHLBilling_BDTPaymentType() As Integer
        Get
            Return _dhlBillingBDTPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBDTPaymentType = value
        End Set
    End Property

    Public Property DHLBilliing_BDTAccountNumber() As String
        Get
            Return _dhlBillingBDTAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _dhlBillingBDTAccountNumber = value
            Else
                _dhlBillingBDTAccountNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The charge card text is stored without a check against DHLBilling_BDTChargeCardType. Either
    ''' can be set while the other is empty or zero.
    ''' </summary>
    Public Property DHLBilling_BDTChargeCard() As String
        Get
            Return _dhlBillingBDTChargeCard
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _dhlBillingBDTChargeCard = value
            Else
                _dhlBillingBDTChargeCard = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The card type is a number returned unchanged. No card name is looked up or stored alongside
    ''' it.
    ''' </summary>
    Public Property DHLBilling_BDTChargeCardType() As Integer
        Get
            Return _dhlBillingBDTChargeCardType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBDTChargeCardType = value
        End Set
    End Property

    ''' <summary>
    ''' The card approval is kept as text with no check. The setter does not look at whether a card
    ''' number or expiry has been set.
    ''' </summary>
    Public Property DHLBilling_BDTCardApproval() As String
        Get
            Return _dhlBillingBDTCardApproval
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _dhlBillingBDTCardApproval = value
            Else
                _dhlBillingBDTCardApproval = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The card expiration is text. It is not compared with DHLBilling_BDTCardApproval, and it is
    ''' not parsed as a date.
    ''' </summary>
    Public Property DHLBilling_BDTCardExpiration() As String
        Get
            Return _dhlBillingBDTCardExpiration
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _dhlBillingBDTCardExpiration = value
            Else
                _dhlBillingBDTCardExpiration = ""
            End If
        End Set
    End Property

    Public Property DHLBilling_BSTDomesticPaymentType() As Integer
        Get
            Return _dhlBillingBSTDomesticPaymentType
        End Get
        Set(ByVal value As Integer)
            _dhlBillingBSTDomesticPaymentType = value
        End Set
    End Property

    ''' <summary>
    ''' The domestic account number clears to "" on Nothing. It is never filled from
    ''' DHLBilling_BSTAccountNumber.
    ''' </summary>
    Public Property DHLBilling_BSTDomesticAccountNumber() As String
        Get
            Return _dhlBillingBSTDomesticAccountNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _dhlBillingBSTDomesticAccountNumber = value
            Else
                _dhlBillingBSTDomesticAccountNumber = ""
            End If
        End Set
    End Property

#End Region

#Region "Fedex Paperless POD Members"

    ''' <summary>
    ''' The release flag and release number are independent. Turning the flag on does not require a
    ''' number, and turning it off does not clear one.
    ''' </summary>
    Public Property FedexEmail_ReleaseFlag() As Boolean
        Get
            ' The flag is a Boolean, so unlike the Integer flags elsewhere in this class it can
            ' only be True or False.
            Return _fedexEmailReleaseFlag
        End Get
        Set(ByVal value As Boolean)
            _fedexEmailReleaseFlag = value
        End Set
    End Property

    Public Property FedexEmail_ReleaseNumber() As String
        Get
            ' The release number is text, so leading zeros and letters are kept. Clearing it with
            ' Nothing writes "" but leaves FedexEmail_ReleaseFlag as it was.
            Return _fedexEmailReleaseNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexEmailReleaseNumber = value
            Else
                _fedexEmailReleaseNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The ship alert flag does not check the sender, recipient or other email fields. Any of them
    ''' may be empty while the flag is True.
    ''' </summary>
    Public Property FedexEmail_ShipAlertFlag() As Boolean
        Get
            Return _fedexEmailShipAlertFlag
        End Get
        Set(ByVal value As Boolean)
            _fedexEmailShipAlertFlag = value
        End Set
    End Property

    ''' <summary>
    ''' The sender address is stored without a syntax check, and it is not copied into the recipient
    ''' or other email members.
    ''' </summary>
    Public Property FedexEmail_SenderEmail() As String
        Get
            Return _fedexEmailSenderEmail
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexEmailSenderEmail = value
            Else
                _fedexEmailSenderEmail = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The recipient email is independent of the sender email. Both may hold the same text, or
    ''' either may be empty.
    ''' </summary>
    Public Property FedexEmail_RecipientEmail() As String
        Get
            Return _fedexEmailRecipientEmail
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexEmailRecipientEmail = value
            Else
                _fedexEmailRecipientEmail = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' OtherEmail1 and OtherEmail2 are two fixed slots. Filling the second while the first is empty
    ''' is allowed, and nothing shifts values between them.
    ''' </summary>
    Public Property FedexEmail_OtherEmail1() As String
        Get
            Return _fedexEmailOtherEmail1
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexEmailOtherEmail1 = value
            Else
                _fedexEmailOtherEmail1 = ""
            End If
        End Set
    End Property

    Public Property FedexEmail_OtherEmail2() As String
        Get
            Return _fedexEmailOtherEmail2
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexEmailOtherEmail2 = value
            Else
                _fedexEmailOtherEmail2 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The message body is kept with its line breaks and has no length limit. Nothing becomes "",
    ''' so an empty message and a cleared one look the same to a reader.
    ''' </summary>
    Public Property FedexEmail_EmailMessage() As String
        Get
            Return _fedexEmailEmailMessage
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexEmailEmailMessage = value
            Else
                _fedexEmailEmailMessage = ""
            End If
        End Set
    End Property

#End Region

#Region "UPS Paperless POD Members"

    ''' <summary>
    ''' UPS notification emails are indexed 1 to 5. Email, EmailType and EmailLevel with the same
    ''' index describe one recipient, but nothing here ties them together or checks that an address
    ''' exists when a type or level is set.
    ''' </summary>
    Public Property UPSQV_Email1() As String
        Get
            ' Each of the five email slots has its own backing field. Clearing one slot with
            ' Nothing writes "" there and does not move later slots down to fill the gap.
            Return _upsQVEmail1
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVEmail1 = value
            Else
                _upsQVEmail1 = ""
            End If
        End Set
    End Property

    Public Property UPSQV_Email2() As String
        Get
            Return _upsQVEmail2
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVEmail2 = value
            Else
                _upsQVEmail2 = ""
            End If
        End Set
    End Property

    Public Property UPSQV_Email3() As String
        Get
            Return _upsQVEmail3
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVEmail3 = value
            Else
                _upsQVEmail3 = ""
            End If
        End Set
    End Property

    Public Property UPSQV_Email4() As String
        Get
            Return _upsQVEmail4
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVEmail4 = value
            Else
                _upsQVEmail4 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Slot 5 is the last email slot in this block, and no setter here accepts a sixth address.
    ''' </summary>
    Public Property UPSQV_Email5() As String
        Get
            Return _upsQVEmail5
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVEmail5 = value
            Else
                _upsQVEmail5 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The type code for slot 1 is kept as given. It is not reset when UPSQV_Email1 is cleared, so
    ''' a stale type can remain beside an empty address.
    ''' </summary>
    Public Property UPSQV_EmailType1() As Integer
        Get
            Return _upsQVEmailType1
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailType1 = value
        End Set
    End Property

    Public Property UPSQV_EmailType2() As Integer
        Get
            Return _upsQVEmailType2
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailType2 = value
        End Set
    End Property

    Public Property UPSQV_EmailType3() As Integer
        Get
            Return _upsQVEmailType3
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailType3 = value
        End Set
    End Property

    Public Property UPSQV_EmailType4() As Integer
        Get
            Return _upsQVEmailType4
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailType4 = value
        End Set
    End Property

    ''' <summary>
    ''' As for the other slots, the type for slot 5 is independent of its address and level members.
    ''' </summary>
    Public Property UPSQV_EmailType5() As Integer
        Get
            Return _upsQVEmailType5
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailType5 = value
        End Set
    End Property

    ''' <summary>
    ''' The level code for slot 1 is a plain Integer. Zero, negatives and large values are all
    ''' stored unchanged.
    ''' </summary>
    Public Property UPSQV_EmailLevel1() As Integer
        Get
            Return _upsQVEmailLevel1
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailLevel1 = value
        End Set
    End Property

    Public Property UPSQV_EmailLevel2() As Integer
        Get
            Return _upsQVEmailLevel2
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailLevel2 = value
        End Set
    End Property

    Public Property UPSQV_EmailLevel3() As Integer
        Get
            Return _upsQVEmailLevel3
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailLevel3 = value
        End Set
    End Property

    Public Property UPSQV_EmailLevel4() As Integer
        Get
            Return _upsQVEmailLevel4
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailLevel4 = value
        End Set
    End Property

    ''' <summary>
    ''' Level 5 is written only through this member. Setting Email5 or EmailType5 does not change
    ''' it.
    ''' </summary>
    Public Property UPSQV_EmailLevel5() As Integer
        Get
            Return _upsQVEmailLevel5
        End Get
        Set(ByVal value As Integer)
            _upsQVEmailLevel5 = value
        End Set
    End Property

    ''' <summary>
    ''' The fax slots are indexed 1 and 2 and follow the same pattern as the emails: FaxN, FaxTypeN
    ''' and FaxLevelN with matching N.
    ''' </summary>
    Public Property UPSQV_Fax1() As String
        Get
            ' Fax slot 1 keeps the number as text, so punctuation and spaces are preserved exactly
            ' as passed.
            Return _upsQVFax1
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVFax1 = value
            Else
                _upsQVFax1 = ""
            End If
        End Set
    End Property

    Public Property UPSQV_Fax2() As String
        Get
            Return _upsQVFax2
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVFax2 = value
            Else
                _upsQVFax2 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The fax type for slot 1 is not cleared when UPSQV_Fax1 is cleared. The two are written
    ''' separately.
    ''' </summary>
    Public Property UPSQV_FaxType1() As Integer
        Get
            Return _upsQVFaxType1
        End Get
        Set(ByVal value As Integer)
            _upsQVFaxType1 = value
        End Set
    End Property

    Public Property UPSQV_FaxType2() As Integer
        Get
            Return _upsQVFaxType2
        End Get
        Set(ByVal value As Integer)
            _upsQVFaxType2 = value
        End Set
    End Property

    ''' <summary>
    ''' The fax level is stored as given, like the email levels, with no range applied.
    ''' </summary>
    Public Property UPSQV_FaxLevel1() As Integer
        Get
            Return _upsQVFaxLevel1
        End Get
        Set(ByVal value As Integer)
            _upsQVFaxLevel1 = value
        End Set
    End Property

    Public Property UPSQV_FaxLevel2() As Integer
        Get
            Return _upsQVFaxLevel2
        End Get
        Set(ByVal value As Integer)
            _upsQVFaxLevel2 = value
        End Set
    End Property

    ''' <summary>
    ''' The attention name and phone are separate fields. Either can be empty while the other is
    ''' filled.
    ''' </summary>
    Public Property UPSQV_AttnName() As String
        Get
            Return _upsQVAttnName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVAttnName = value
            Else
                _upsQVAttnName = ""
            End If
        End Set
    End Property

    Public Property UPSQV_AttnPhoneNumber() As String
        Get
            Return _upsQVAttnPhoneNumber
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVAttnPhoneNumber = value
            Else
                _upsQVAttnPhoneNumber = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value is exposed as text but held as an Integer, so it does not come back exactly as
    ''' written. Setting "007" reads back as "7", and a cleared value reads back as "0" rather than
    ''' empty.
    ''' </summary>
    Public Property UPSQV_SubjectCode() As String
        Get
            ' The text is rebuilt from the stored number on every read, so the caller's formatting
            ' is lost: "+5" reads back as "5" and "-0" reads back as "0".
            Return CStr(_upsQVSubjectCode)
        End Get
        Set(ByVal value As String)
            ' Text that is not numeric, including an empty string, is treated like Nothing and
            ' stores 0. CInt also rounds fractions to the nearest
            ' even number, so "2.5" stores 2 and "3.5" stores 4.
            If (value IsNot Nothing) AndAlso IsNumeric(value) Then
                ' For numeric text outside the Integer range, such as "3000000000", IsNumeric
                ' returns True and CInt then raises an OverflowException. The field keeps its
                ' previous value in that case.
                _upsQVSubjectCode = CInt(value)
            Else
                ' Nothing maps to 0, not to empty. The getter then returns "0", so a caller cannot
                ' tell a cleared code from an explicit zero.
                _upsQVSubjectCode = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' The reply and failure addresses are separate fields. Setting the reply address does not fill
    ''' the failure address.
    ''' </summary>
    Public Property UPSQV_ReplyEmail() As String
        Get
            Return _upsQVReplyEmail
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVReplyEmail = value
            Else
                _upsQVReplyEmail = ""
            End If
        End Set
    End Property

    Public Property UPSQV_FailureEmail() As String
        Get
            Return _upsQVFailureEmail
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVFailureEmail = value
            Else
                _upsQVFailureEmail = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The location ID is text, so leading zeros are kept, unlike UPSQV_SubjectCode, which passes
    ''' through an Integer.
    ''' </summary>
    Public Property UPSQV_LocationID() As String
        Get
            Return _upsQVLocationID
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _upsQVLocationID = value
            Else
                _upsQVLocationID = ""
            End If
        End Set
    End Property

#End Region

#Region "Address Alias Members"

    ''' <summary>
    ''' The company ID is stored apart from the alias name and address fields. Setting it does not
    ''' load or change any of them.
    ''' </summary>
    Public Property Alias_CompanyID() As Integer
        Get
            Return _aliasCompanyID
        End Get
        Set(ByVal value As Integer)
            _aliasCompanyID = value
        End Set
    End Property

    ''' <summary>
    ''' The company name is stored apart from Alias_CompanyID. Changing the ID does not reload the
    ''' name, and changing the name does not change the ID.
    ''' </summary>
    Public Property Alias_CompanyName() As String
        Get
            Return _aliasCompanyName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasCompanyName = value
            Else
                _aliasCompanyName = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The alias address lines are kept in the order given. Empty lines between them are not
    ''' collapsed.
    ''' </summary>
    Public Property Alias_Address1() As String
        Get
            Return _aliasAddress1
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasAddress1 = value
            Else
                _aliasAddress1 = ""
            End If
        End Set
    End Property

    Public Property Alias_Address2() As String
        Get
            Return _aliasAddress2
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasAddress2 = value
            Else
                _aliasAddress2 = ""
            End If
        End Set
    End Property

    Public Property Alias_Address3() As String
        Get
            Return _aliasAddress3
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasAddress3 = value
            Else
                _aliasAddress3 = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The city clears to "", while the country members in this region fall back to United States
    ''' values. A fully cleared alias therefore still has a country.
    ''' </summary>
    Public Property Alias_City() As String
        Get
            Return _aliasCity
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasCity = value
            Else
                _aliasCity = ""
            End If
        End Set
    End Property


    ''' <summary>
    ''' The division code and division name are separate fields, and neither setter looks up or
    ''' fills the other.
    ''' </summary>
    Public Property Alias_DivisionCode() As String
        Get
            Return _aliasDivisionCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasDivisionCode = value
            Else
                _aliasDivisionCode = ""
            End If
        End Set
    End Property

    Public Property Alias_DivisionName() As String
        Get
            Return _aliasDivisionName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasDivisionName = value
            Else
                _aliasDivisionName = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike most text members, a cleared country code falls back to "US" instead of empty. Code
    ''' that tests for an empty string to detect a missing country will not see one after a Nothing
    ''' assignment.
    ''' </summary>
    Public Property Alias_CountryCode() As String
        Get
            ' The code is stored as typed, with no case change, so a caller's "us" stays lower
            ' case and does not equal the "US" default in an ordinal compare.
            Return _aliasCountryCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasCountryCode = value
            Else
                ' Only Nothing reaches this branch. Assigning "" keeps "", so Alias_CountryCode =
                ' Nothing reads back "US" while Alias_CountryCode = "" reads back "".
                _aliasCountryCode = "US"
            End If
        End Set
    End Property

    ''' <summary>
    ''' The postal code is free text. It is not checked against the country code, so a non-US code
    ''' with country "US" is accepted.
    ''' </summary>
    Public Property Alias_PostalCode() As String
        Get
            Return _aliasPostalCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasPostalCode = value
            Else
                _aliasPostalCode = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' A cleared country name falls back to "UNITED STATES", which matches the code default above
    ''' only when both are cleared. Setting just one of the pair leaves the other unchanged, so keep
    ''' them in step when either changes.
    ''' </summary>
    Public Property Alias_CountryName() As String
        Get
            Return _aliasCountryName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _aliasCountryName = value
            Else
                ' The default is upper case, while a caller's value keeps its own case. "United
                ' States" set by a caller and this default therefore differ in an ordinal compare.
                _aliasCountryName = "UNITED STATES"
            End If
        End Set
    End Property

    Public Property Alias_Phone() As String
        Get
            Return _aliasPhone
        End Get
        Set(ByVal value As String)
            ' The unparenthesised test behaves the same as the parenthesised tests in the other
            ' setters: Nothing becomes "" and every other string is kept.
            If value IsNot Nothing Then
                _aliasPhone = value
            Else
                _aliasPhone = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The contact name is independent of Alias_Phone. Either can be empty while the other is
    ''' filled.
    ''' </summary>
    Public Property Alias_Contact() As String
        Get
            Return _aliasContact
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                _aliasContact = value
            Else
                _aliasContact = ""
            End If
        End Set
    End Property

#End Region

#Region "Fedex Broker Members"

    ''' <summary>
    ''' Every broker field, including the country, falls back to empty when cleared. This differs
    ''' from the hold-at-location country below, which defaults to "US".
    ''' </summary>
    Public Property FedexBroker_ID() As String
        Get
            ' The broker ID is text and is not linked to any other broker field. Setting it does
            ' not load a name or address.
            Return _fedexBrokerID
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerID = value
            Else
                _fedexBrokerID = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_Name() As String
        Get
            Return _fedexBrokerName
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerName = value
            Else
                _fedexBrokerName = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The broker contact and broker name are separate. Clearing one with Nothing leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property FedexBroker_Contact() As String
        Get
            Return _fedexBrokerContact
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerContact = value
            Else
                _fedexBrokerContact = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_Country() As String
        Get
            Return _fedexBrokerCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerCountry = value
            Else
                _fedexBrokerCountry = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The two broker address lines are stored in order, and nothing moves Address2 into Address1
    ''' when the first line is empty.
    ''' </summary>
    Public Property FedexBroker_Address1() As String
        Get
            Return _fedexBrokerAddress1
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerAddress1 = value
            Else
                _fedexBrokerAddress1 = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_Address2() As String
        Get
            Return _fedexBrokerAddress2
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerAddress2 = value
            Else
                _fedexBrokerAddress2 = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_City() As String
        Get
            Return _fedexBrokerCity
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerCity = value
            Else
                _fedexBrokerCity = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_State() As String
        Get
            Return _fedexBrokerState
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerState = value
            Else
                _fedexBrokerState = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The broker postal code is text, so leading zeros and letters survive exactly as given.
    ''' </summary>
    Public Property FedexBroker_PostalCode() As String
        Get
            Return _fedexBrokerPostalCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerPostalCode = value
            Else
                _fedexBrokerPostalCode = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_Phone() As String
        Get
            Return _fedexBrokerPhone
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerPhone = value
            Else
                _fedexBrokerPhone = ""
            End If
        End Set
    End Property

    Public Property FedexBroker_Fax() As String
        Get
            Return _fedexBrokerFax
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerFax = value
            Else
                _fedexBrokerFax = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value is plain text with no format or length check. The same number written with and
    ''' without separators is stored as two different strings.
    ''' </summary>
    Public Property FedexBroker_SSN() As String
        Get
            Return _fedexBrokerSSN
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerSSN = value
            Else
                _fedexBrokerSSN = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The broker email is not checked for syntax. It is also not linked to the FedEx email members
    ''' in the POD region.
    ''' </summary>
    Public Property FedexBroker_Email() As String
        Get
            Return _fedexBrokerEmail
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexBrokerEmail = value
            Else
                _fedexBrokerEmail = ""
            End If
        End Set
    End Property

#End Region

#Region "Fedex Hold at Location Members"

    ''' <summary>
    ''' Hold-at-location fields are independent of the broker and alias blocks. None of them is
    ''' filled from the recipient or sender address here.
    ''' </summary>
    Public Property FedexHold_Location() As String
        Get
            ' The hold location text is stored alone. Setting it does not fill the hold address,
            ' city, state or postal code.
            Return _fedexHoldLocation
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldLocation = value
            Else
                _fedexHoldLocation = ""
            End If
        End Set
    End Property

    Public Property FedexHold_Address() As String
        Get
            Return _fedexHoldAddress
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldAddress = value
            Else
                _fedexHoldAddress = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The hold city, state and postal code each clear to "" on Nothing, so a partly cleared hold
    ''' address keeps whatever fields were not assigned.
    ''' </summary>
    Public Property FedexHold_City() As String
        Get
            Return _fedexHoldCity
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldCity = value
            Else
                _fedexHoldCity = ""
            End If
        End Set
    End Property

    Public Property FedexHold_State() As String
        Get
            Return _fedexHoldState
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldState = value
            Else
                _fedexHoldState = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The postal code is text, so a leading zero as in "02134" is preserved.
    ''' </summary>
    Public Property FedexHold_PostalCode() As String
        Get
            Return _fedexHoldPostalCode
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldPostalCode = value
            Else
                _fedexHoldPostalCode = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' The hold phone is kept as given, with punctuation intact and no length limit.
    ''' </summary>
    Public Property FedexHold_Phone() As String
        Get
            Return _fedexHoldPhone
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldPhone = value
            Else
                _fedexHoldPhone = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' A cleared hold country becomes "US" rather than empty. An empty string passed in is still
    ''' stored as empty, so the two ways of clearing give different results.
    ''' </summary>
    Public Property FedexHold_Country() As String
        Get
            Return _fedexHoldCountry
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _fedexHoldCountry = value
            Else
                _fedexHoldCountry = "US"
            End If
        End Set
    End Property

#End Region

#Region "Transaction Notes Members"

    ''' <summary>
    ''' Notes are stored with no length limit or trimming. Nothing becomes empty, and any line
    ''' breaks in the text are kept.
    ''' </summary>
    Public Property TransactionNotes() As String
        Get
            ' Returns the notes exactly as stored. After any assignment this is a string, never
            ' Nothing, so appending to it with & works without a null test.
            Return _transactionNotes
        End Get
        Set(ByVal value As String)
            If (value IsNot Nothing) Then
                _transactionNotes = value
            Else
                _transactionNotes = ""
            End If
        End Set
    End Property

#End Region

#Region "Record Spend Members"

    ''' <summary>
    ''' The setter only records the choice. Nothing is computed or saved when the value changes.
    ''' </summary>
    Public Property RecordSpendToDate() As Boolean
        Get
            ' Reading this only reports the last value assigned. It is False until something sets
            ' it, as for any Boolean field with no initializer shown here.
            Return _recordSpendToDate
        End Get
        Set(ByVal value As Boolean)
            _recordSpendToDate = value
        End Set
    End Property

#End Region

    Public Property Pld200_TransactionId() As Integer
        Get
            ' Unlike the string members of this class, the Pld200 members that follow have no
            ' Nothing handling to consider, because Integer and Decimal values cannot be Nothing.
            Return _pldTransId
        End Get
        Set(ByVal value As Integer)
            _pldTransId = value
        End Set
    End Property

    Public Property Pld200_ShipToId() As Integer
        Get
            Return _pldShipToId
        End Get
        Set(ByVal value As Integer)
            _pldShipToId = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike every other String setter in this class, this one assigns the value directly. After
    ''' Pld200_ShipToNumber = Nothing the getter returns Nothing, so readers must test for it before
    ''' calling string methods.
    ''' </summary>
    Public Property Pld200_ShipToNumber() As String
        Get
            Return _pldShipToNum
        End Get
        Set(ByVal value As String)
            _pldShipToNum = value
        End Set
    End Property

    ''' <summary>
    ''' The carrier ID is an Integer kept as given. It is not checked against the carrier of any
    ''' billing block above.
    ''' </summary>
    Public Property Pld200_CarrierId() As Integer
        Get
            Return _pldCarId
        End Get
        Set(ByVal value As Integer)
            _pldCarId = value
        End Set
    End Property

    ''' <summary>
    ''' The package type code is stored without a lookup, so any Integer is accepted.
    ''' </summary>
    Public Property Pld200_PackageType() As Integer
        Get
            Return _pldPkgType
        End Get
        Set(ByVal value As Integer)
            _pldPkgType = value
        End Set
    End Property

    ''' <summary>
    ''' Package dimensions are whole numbers with no unit recorded. Zero and negative values are
    ''' accepted as given.
    ''' </summary>
    Public Property Pld200_PackageLength() As Integer
        Get
            Return _pldPkgLen
        End Get
        Set(ByVal value As Integer)
            ' The three dimensions are stored separately and no volume is computed. For 10, 5 and
            ' 2, a caller that needs the volume must multiply them itself to get 100.
            _pldPkgLen = value
        End Set
    End Property

    Public Property Pld200_PackageHeight() As Integer
        Get
            Return _pldPkgHt
        End Get
        Set(ByVal value As Integer)
            _pldPkgHt = value
        End Set
    End Property

    ''' <summary>
    ''' Width is independent of length and height. Setting one dimension does not reorder or adjust
    ''' the others.
    ''' </summary>
    Public Property Pld200_PackageWidth() As Integer
        Get
            Return _pldPkgWidth
        End Get
        Set(ByVal value As Integer)
            _pldPkgWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal keeps the fee exact in base ten, so a value like 0.10 is not subject to binary
    ''' floating-point rounding.
    ''' </summary>
    Public Property Pld200_CallTagFee() As Decimal
        Get
            Return _pldCallTagFee
        End Get
        Set(ByVal value As Decimal)
            ' The fee is not rounded to cents on assignment, so 1.005 is stored as 1.005 and a
            ' negative fee is accepted.
            _pldCallTagFee = value
        End Set
    End Property

    ''' <summary>
    ''' The closed state is an Integer rather than a Boolean, so any value is stored. Readers should
    ''' not assume only 0 and 1 appear.
    ''' </summary>
    Public Property Pld200_Closed() As Integer
        Get
            Return _pldClosed
        End Get
        Set(ByVal value As Integer)
            ' The value is written straight to the field. No other member changes when the closed
            ' state changes, including the transaction and ship-to IDs.
            _pldClosed = value
        End Set
    End Property

#End Region

End Class
