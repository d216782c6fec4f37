' Saves one address-book record through the sp_Update_Address stored procedure, either on a
' connection of its own or on the class-wide connection and transaction when the caller says one
' is open. UpdateAddressBook copies each carrier billing, notification and miscellaneous field of
' the CAddressBook into a procedure parameter. It turns the related email and attention lists into
' XML strings through helper methods, runs the procedure, then reads back either the assigned
' ship-to ID and number or an error message. When trans is True the command runs on _sqlConnection
' under _sqlTransaction, and this code neither commits nor closes them. Procedure-reported
' failures return False with _message set; exceptions are logged and rethrown.
Imports System.Text
Imports System.Data.SqlClient
Imports log4net

Partial Public Class CData
#Region "Class Memebers"

#Region "Class Variables"

#End Region

#End Region

#Region "Class Methods"

#Region "Address"
    ''' <summary>
    ''' Returns True when the procedure's return status is zero or negative, after writing the
    ''' output ID and number back into the caller's address object; returns False when the status is
    ''' positive. The attnDetail, attnEmail and globalEmail collections are not sent directly but
    ''' are serialized into four XML parameters. trans selects the connection: False opens and later
    ''' closes a local one, True reuses the shared connection and transaction.
    ''' </summary>
    Public Function UpdateAddressBook(ByRef address As CAddressBook, ByRef attnDetail As ArrayList, ByRef attnEmail As Hashtable, ByRef globalEmail As ArrayList, ByVal trans As Boolean) As Boolean
        ' Declared outside the Try so the Finally block can dispose whatever was created, even if
        ' setup throws part way.
        Dim cmdToExecute As SqlClient.SqlCommand = Nothing
        ' Used only when trans is False; in the transactional path it stays Nothing and the
        ' Finally block skips it.
        Dim sqlConnection As System.Data.SqlClient.SqlConnection = Nothing
        Try
            ' A private connection is obtained only outside a transaction; inside one, the shared
            ' _sqlConnection must already be open.
            If trans = False Then
                EstablishSQLClientConnection(sqlConnection)
            End If
            ' Repeats the same test to pick the connection the command is bound to.
            If trans = False Then
                ' Create the command object if the transaction has not started
                cmdToExecute = New SqlClient.SqlCommand("sp_Update_Address", sqlConnection)
            Else
                ' Crearte the command object and assign the transaction object
                cmdToExecute = New SqlClient.SqlCommand("sp_Update_Address", _sqlConnection)
                ' SqlClient requires a command on a connection with a pending local transaction to
                ' carry that transaction, otherwise ExecuteNonQuery throws
                ' InvalidOperationException.
                cmdToExecute.Transaction = _sqlTransaction
            End If

            ' The command text is a procedure name, so parameters are bound by name rather than by
            ' position.
            cmdToExecute.CommandType = CommandType.StoredProcedure

            ' Add Parameters to SPROC
            With cmdToExecute.Parameters
                ' Captures the procedure's RETURN status, which is read after execution to decide
                ' between the success and failure branches.
                .Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue

                .Add("@ShipToID", SqlDbType.Int).Direction = ParameterDirection.Input
                ' For VarChar parameters the declared size caps what is sent, so a longer string
                ' is cut to that length, e.g. a 40-character ship-to number reaches the procedure
                ' as its first 30 characters.
                .Add("@ShipToNumber", SqlDbType.VarChar, 30).Direction = ParameterDirection.Input
                .Add("@ShipToName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToAddress1", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToAddress2", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToAddress3", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToCity", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToState", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToZipCode", SqlDbType.VarChar, 10).Direction = ParameterDirection.Input
                .Add("@ShipToAttnName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipToResidentialFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@OrderDownloadFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ShipToPhone", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@ShipToPhoneExt", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@ShipToFax", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@ShipToTaxID", SqlDbType.VarChar, 15).Direction = ParameterDirection.Input
                ' Declared like the other inputs but always filled with -1 below, not from the
                ' address object.
                .Add("@CompanyID", SqlDbType.Int).Direction = ParameterDirection.Input
                .Add("@AvailableToName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input

                'DHL     
                .Add("@DHLBSTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBSTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBDTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTChargeCard", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTChargeCardType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBDTCardApproval", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBDTCardExpiration", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@DHLBSTDomesticPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@DHLBSTDomesticAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input

                'FedEx
                .Add("@BSTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@BSTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@BST3rdCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@BDTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@BDTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@BDT3rdCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXCreditCardNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXCreditCardExpire", SqlDbType.VarChar, 10).Direction = ParameterDirection.Input
                .Add("@FXCreditCardType", SqlDbType.VarChar, 5).Direction = ParameterDirection.Input
                .Add("@ReleaseFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@ReleaseNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@ShipAlert", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@FXSenderEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXRecipientEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXOtherEmail1", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXOtherEmail2", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@FXEmailMsg", SqlDbType.VarChar, 120).Direction = ParameterDirection.Input

                ' Miscellaneous
                .Add("@UPSVerbalConfirmName", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSVerbalConfirmPhone", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSAddrValid", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSAddrValidDate", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                ' Billing
                .Add("@UPSPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSChargeType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSCreditCardNum", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSCreditExpire", SqlDbType.VarChar, 12).Direction = ParameterDirection.Input
                .Add("@UPSAccountNumber", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSThirdPartyNumber", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@UPSTaxID", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                ' Quantum View
                .Add("@QVEmail1", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail2", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail3", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail4", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmail5", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVEmailType1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType3", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType4", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailType5", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel3", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel4", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVEmailLevel5", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFax1", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVFax2", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVFaxType1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFaxType2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFaxLevel1", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVFaxLevel2", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVAttnName", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVAttnPhone", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@QVSubjectCode", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@QVReplyEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVFailureEmail", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@QVLocationID", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input

                ' UPS TOOLS

                .Add("@UPSToolsBSTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTChargeType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTCreditCardNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBSTCreditCardExpirationDate", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDTPaymentType", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDTAccountNumber", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBST3rdPartyCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBST3rdPartyPostalCode", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDT3rdPartyCountry", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input
                .Add("@UPSToolsBDT3rdPartyPostalCode", SqlDbType.VarChar, 50).Direction = ParameterDirection.Input


                ' Misc
                .Add("@PreferredCarrier", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@CODFlagOnlyFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@CODCashOnlyFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@GlobalEmailFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AttnEmailFlag", SqlDbType.Bit).Direction = ParameterDirection.Input
                .Add("@AddressValidate", SqlDbType.SmallInt).Direction = ParameterDirection.Input
                .Add("@AddressValidateDate", SqlDbType.VarChar, 25).Direction = ParameterDirection.Input
                .Add("@FromODLFlag", SqlDbType.Bit).Direction = ParameterDirection.Input

                ' Add More Info
                .Add("@EmailXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input
                .Add("@AttnXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input
                .Add("@AttnPhoneXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input
                .Add("@AttnEmailXMLdoc", SqlDbType.VarChar, 8000).Direction = ParameterDirection.Input

                ' On failure the procedure returns its text here; only the part before the first
                ' '^' is kept.
                .Add("@Message", SqlDbType.VarChar, 300).Direction = ParameterDirection.Output

                ' The two outputs carry the record's ID and number as the procedure left them, and
                ' are copied back into the address object on success.
                .Add("@OutShipToID", SqlDbType.Int).Direction = ParameterDirection.Output
                .Add("@OutShipToNumber", SqlDbType.VarChar, 30).Direction = ParameterDirection.Output
            End With

            With cmdToExecute
                ' Every value below is taken from the address object as it stands; no validation
                ' or trimming happens here.
                .Parameters("@ShipToID").Value = address.ShipTo_ID
                .Parameters("@ShipToNumber").Value = address.ShipTo_Number
                .Parameters("@ShipToName").Value = address.ShipTo_Name
                .Parameters("@ShipToAddress1").Value = address.ShipTo_Address1
                .Parameters("@ShipToAddress2").Value = address.ShipTo_Address2
                .Parameters("@ShipToAddress3").Value = address.ShipTo_Address3
                .Parameters("@ShipToCity").Value = address.ShipTo_City
                .Parameters("@ShipToState").Value = address.ShipTo_State
                .Parameters("@ShipToZipCode").Value = address.ShipTo_ZipCode
                .Parameters("@ShipToAttnName").Value = address.ShipTo_AttentionName
                .Parameters("@ShipToCountry").Value = address.ShipTo_Country
                .Parameters("@ShipToResidentialFlag").Value = address.ShipTo_ResidentialFlag
                .Parameters("@OrderDownloadFlag").Value = address.ShipTo_OrderDownloadFlag
                .Parameters("@ShipToPhone").Value = address.ShipTo_PhoneNumber
                .Parameters("@ShipToPhoneExt").Value = address.ShipTo_PhoneExtension
                .Parameters("@ShipToFax").Value = address.ShipTo_FaxNumber
                ' Only the tax ID is normalized, to upper case, e.g. "ab12x" is sent as "AB12X";
                ' ShipTo_TaxID must not be Nothing or ToUpper throws before the procedure runs.
                .Parameters("@ShipToTaxID").Value = address.ShipTo_TaxID.ToUpper()
                ' Hard-coded, so the company on the record is always sent as -1 regardless of the
                ' address object.
                .Parameters("@CompanyID").Value = -1
                .Parameters("@AvailableToName").Value = address.ShipTo_AvailableToName

                ' DHL
                .Parameters("@DHLBSTPaymentType").Value = address.DHLBilling_BSTPaymentType
                .Parameters("@DHLBSTAccountNumber").Value = address.DHLBilling_BSTAccountNumber
                .Parameters("@DHLBDTPaymentType").Value = address.DHLBilling_BDTPaymentType
                .Parameters("@DHLBDTAccountNumber").Value = address.DHLBilling_BDTAccountNumber
                .Parameters("@DHLBDTChargeCard").Value = address.DHLBilling_BDTChargeCard
                .Parameters("@DHLBDTChargeCardType").Value = address.DHLBilling_BDTChargeType
                .Parameters("@DHLBDTCardApproval").Value = address.DHLBilling_BDTChargeApprovalNumber
                .Parameters("@DHLBDTCardExpiration").Value = address.DHLBilling_BDTChargeExpirationDate
                .Parameters("@DHLBSTDomesticPaymentType").Value = address.DHLBilling_DomesticPaymentType
                .Parameters("@DHLBSTDomesticAccountNumber").Value = address.DHLBilling_DomesticAccountNumber

                ' FedEx
                .Parameters("@BSTPaymentType").Value = address.FedexBilling_BSTPaymentType
                .Parameters("@BSTAccountNumber").Value = address.FedexBilling_BSTAccountNumber
                .Parameters("@BST3rdCountry").Value = address.FedexBilling_BST3rdPartyCountry
                .Parameters("@BDTPaymentType").Value = address.FedexBilling_BDTPaymentType
                .Parameters("@BDTAccountNumber").Value = address.FedexBilling_BDTAccountNumber
                .Parameters("@BDT3rdCountry").Value = address.FedexBilling_BDT3rdPartyCountry
                .Parameters("@FXCreditCardNumber").Value = address.FedexBilling_CreditCardNumber
                .Parameters("@FXCreditCardExpire").Value = address.FedexBilling_CreditCardExpirationDate
                .Parameters("@FXCreditCardType").Value = address.FedexBilling_CreditCardType
                .Parameters("@ReleaseFlag").Value = address.FedExEmail_ReleaseFlag
                .Parameters("@ReleaseNumber").Value = address.FedExEmail_ReleaseNumber
                .Parameters("@ShipAlert").Value = address.FedExEmail_ShipAlertFlag
                .Parameters("@FXSenderEmail").Value = address.FedExEmail_SenderEmail
                .Parameters("@FXRecipientEmail").Value = address.FedExEmail_RecipientEmail
                .Parameters("@FXOtherEmail1").Value = address.FedExEmail_OtherEmail1
                .Parameters("@FXOtherEmail2").Value = address.FedExEmail_OtherEmail2
                .Parameters("@FXEmailMsg").Value = address.FedExEmail_EmailMessage

                ' Miscellaneous
                .Parameters("@UPSVerbalConfirmName").Value = address.UPSMisc_VerbalConfirmationName
                .Parameters("@UPSVerbalConfirmPhone").Value = address.UPSMisc_VerbalConfirmationPhone
                .Parameters("@UPSAddrValid").Value = address.UPSMisc_AddressValidationStatus
                .Parameters("@UPSAddrValidDate").Value = address.UPSMisc_AddrssValidationDate

                ' Billing
                .Parameters("@UPSPaymentType").Value = address.UPSBilling_PaymentType
                .Parameters("@UPSChargeType").Value = address.UPSBilling_ChargeType
                .Parameters("@UPSCreditCardNum").Value = address.UPSBilling_CreditCardNumber
                .Parameters("@UPSCreditExpire").Value = address.UPSBilling_CreditCardExpirationDate
                .Parameters("@UPSAccountNumber").Value = address.UPSBilling_AccountNumber
                .Parameters("@UPSThirdPartyNumber").Value = address.UPSBilling_ThirdPartyBillingNumber
                .Parameters("@UPSTaxID").Value = address.UPSBilling_TaxID

                ' Quantum View
                .Parameters("@QVEmail1").Value = address.UPSQV_Email1
                .Parameters("@QVEmail2").Value = address.UPSQV_Email2
                .Parameters("@QVEmail3").Value = address.UPSQV_Email3
                .Parameters("@QVEmail4").Value = address.UPSQV_Email4
                .Parameters("@QVEmail5").Value = address.UPSQV_Email5
                .Parameters("@QVEmailType1").Value = address.UPSQV_EmailType1
                .Parameters("@QVEmailType2").Value = address.UPSQV_EmailType2
                .Parameters("@QVEmailType3").Value = address.UPSQV_EmailType3
                .Parameters("@QVEmailType4").Value = address.UPSQV_EmailType4
                .Parameters("@QVEmailType5").Value = address.UPSQV_EmailType5
                .Parameters("@QVEmailLevel1").Value = address.UPSQV_EmailLevel1
                .Parameters("@QVEmailLevel2").Value = address.UPSQV_EmailLevel2
                .Parameters("@QVEmailLevel3").Value = address.UPSQV_EmailLevel3
                .Parameters("@QVEmailLevel4").Value = address.UPSQV_EmailLevel4
                .Parameters("@QVEmailLevel5").Value = address.UPSQV_EmailLevel5
                .Parameters("@QVFax1").Value = address.UPSQV_Fax1
                .Parameters("@QVFax2").Value = address.UPSQV_Fax2
                .Parameters("@QVFaxType1").Value = address.UPSQV_FaxType1
                .Parameters("@QVFaxType2").Value = address.UPSQV_FaxType2
                .Parameters("@QVFaxLevel1").Value = address.UPSQV_FaxLevel1
                .Parameters("@QVFaxLevel2").Value = address.UPSQV_FaxLevel2
                .Parameters("@QVAttnName").Value = address.UPSQV_AttnName
                .Parameters("@QVAttnPhone").Value = address.UPSQV_AttnPhone
                .Parameters("@QVSubjectCode").Value = address.UPSQV_SubjectCode
                .Parameters("@QVReplyEmail").Value = address.UPSQV_ReplyEmail
                .Parameters("@QVFailureEmail").Value = address.UPSQV_FailureEmail
                .Parameters("@QVLocationID").Value = address.UPSQV_LocationID

                ' UPS TOOLS

                .Parameters("@UPSToolsBSTPaymentType").Value = address.UPSTools_BSTPaymentType
                .Parameters("@UPSToolsBSTAccountNumber").Value = address.UPSTools_BSTAccountNumber
                .Parameters("@UPSToolsBSTChargeType").Value = address.UPSTools_BSTChargeType
                .Parameters("@UPSToolsBSTCreditCardNumber").Value = address.UPSTools_BSTCreditCardNumber
                .Parameters("@UPSToolsBSTCreditCardExpirationDate").Value = address.UPSTools_BSTCreditCardExpirationDate
                .Parameters("@UPSToolsBDTPaymentType").Value = address.UPSTools_BDTPaymentType
                .Parameters("@UPSToolsBDTAccountNumber").Value = address.UPSTools_BDTAccountNumber
                .Parameters("@UPSToolsBST3rdPartyCountry").Value = address.UPSTools_BSTThirdPartyCountry
                .Parameters("@UPSToolsBST3rdPartyPostalCode").Value = address.UPSTools_BSTThirdPartyPostalCode
                .Parameters("@UPSToolsBDT3rdPartyCountry").Value = address.UPSTools_BDTThirdPartyCountry
                .Parameters("@UPSToolsBDT3rdPartyPostalCode").Value = address.UPSTools_BDTThirdPartyPostalCode


                ' Miscellaneous
                .Parameters("@PreferredCarrier").Value = address.Misc_PrefferredCarrier
                .Parameters("@CODFlagOnlyFlag").Value = address.Misc_CODOnlyFlag
                .Parameters("@CODCashOnlyFlag").Value = address.Misc_CODCashOnlyFlag
                .Parameters("@GlobalEmailFlag").Value = address.Misc_GlobalEmailFlag
                .Parameters("@AttnEmailFlag").Value = address.Misc_AttentionEmailFlag
                .Parameters("@AddressValidate").Value = address.Misc_AddressValidated
                .Parameters("@AddressValidateDate").Value = address.Misc_AddressValidationDate

                ' Add More Info
                .Parameters("@EmailXMLdoc").Value = Me.GetAddBookGlobalEmailXML(globalEmail)
                ' attnDetail feeds three separate documents: attention names, their phones and,
                ' together with attnEmail, their emails.
                .Parameters("@AttnXMLdoc").Value = Me.GetAddBookAttnXML(attnDetail)
                .Parameters("@AttnPhoneXMLdoc").Value = Me.GetAddBookAttnPhoneXML(attnDetail)
                .Parameters("@AttnEmailXMLdoc").Value = Me.GetAddBookAttnEmailXML(attnDetail, attnEmail)
                ' Always False on this path, set after the XML parameters but before execution, so
                ' the order inside the With block does not matter.
                .Parameters("@FromODLFlag").Value = False

            End With

            ' Errors raised by SQL Server surface as exceptions and go to the Catch block;
            ' business failures come back through RETURN_VALUE and @Message instead.
            cmdToExecute.ExecuteNonQuery()

            ' Check the return value for success/failure
            If (cmdToExecute.Parameters("RETURN_VALUE").Value > 0) Then
                ' Parse the error message out
                Dim msg() As String = (cmdToExecute.Parameters("@Message").Value.ToString().Split("^"c))
                ' _message is a class-level field, so the last failure text stays available to
                ' callers after False is returned.
                _message = msg(0)
                log.Warn("Unable to insert/update Address Book Record - " & msg(0).Trim())
                UpdateAddressBook = False
            Else
                ' CLng and CStr throw on DBNull, so on success the procedure must set both
                ' outputs; the caller's object then holds the ID and number assigned by the
                ' database.
                address.ShipTo_ID = CLng(cmdToExecute.Parameters("@OutShipToID").Value)
                address.ShipTo_Number = CStr(cmdToExecute.Parameters("@OutShipToNumber").Value)
                log.Debug("Address Book Record successfully inserted/updated")
                UpdateAddressBook = True
            End If

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its stack trace, and the
            ' Finally block still runs before it leaves.
            log.Error("CData.UpdateAddressBook", ex)
            Throw
        Finally
            ' Clean up
            If cmdToExecute IsNot Nothing Then
                ' The command is disposed whichever branch ran, including after an exception.
                cmdToExecute.Dispose()
                cmdToExecute = Nothing
            End If

            ' Only a connection opened by this call is closed; the shared transactional connection
            ' stays open so the caller can keep using and then commit or roll back the
            ' transaction.
            If trans = False Then
                If Not sqlConnection Is Nothing Then
                    sqlConnection.Close()
                    sqlConnection.Dispose()
                    sqlConnection = Nothing
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Serializes globalEmail into a fragment shaped as Data containing one Emails element per
    ''' entry, each with Name, Email and Evt children. Each list item must be a String array whose
    ''' first three entries are name, email and event, in that order.
    ''' </summary>
    Private Function GetAddBookGlobalEmailXML(ByRef globalEmail As ArrayList) As String
        Dim xmlWriter As System.Xml.XmlWriter = Nothing
        Dim sb As System.Text.StringBuilder = Nothing
        Dim bItemAdded As Boolean = False

        Try
            ' An empty list yields an empty string without creating a writer; a Nothing list
            ' throws here and is caught, also yielding an empty string.
            If globalEmail.Count > 0 Then
                sb = New StringBuilder
                ' The writer writes into sb; nothing appears in sb until the writer is flushed or
                ' closed.
                xmlWriter = System.Xml.XmlWriter.Create(sb)
                With xmlWriter
                    ' WriteStartDocument emits an XML declaration ahead of the root, which is
                    ' removed again before returning.
                    .WriteStartDocument()
                    .WriteStartElement("Data")
                    ' An item that is not a String array, or has fewer than three entries, throws
                    ' inside the loop; the Catch block then logs it and the whole document is
                    ' dropped, not just that entry.
                    For Each obj As String() In globalEmail
                        ' Records that at least one Emails element was written, which decides
                        ' between the fragment and an empty string.
                        bItemAdded = True
                        .WriteStartElement("Emails")
                        ' WriteElementString escapes special characters such as '&' and '<' in the
                        ' values, so they reach the procedure as valid XML text.
                        .WriteElementString("Name", obj(0))
                        .WriteElementString("Email", obj(1))
                        .WriteElementString("Evt", obj(2))
                        .WriteEndElement()
                    Next
                    ' WriteEndDocument closes any element still open, here the Data root.
                    .WriteEndDocument()
                    ' Close flushes the writer's buffered output into sb, so it must come before
                    ' sb is read.
                    .Close()
                End With
                xmlWriter = Nothing

                If bItemAdded Then
                    ' Cutting at "<Data>" drops the leading XML declaration, e.g. a declaration
                    ' followed by "<Data><Emails>" becomes just "<Data><Emails>", so the procedure
                    ' receives the root element alone.
                    Return sb.ToString.Substring(sb.ToString.IndexOf("<Data>"))
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed here, unlike UpdateAddressBook, so a bad global
            ' email list does not stop the address from being saved.
            log.Error("CData.GetAddBookGlobalEmailXML", ex)
            Return String.Empty
        Finally
            ' Runs on every exit path; the returned string was already built before this point.
            sb = Nothing
        End Try
    End Function

#End Region

#End Region

End Class
