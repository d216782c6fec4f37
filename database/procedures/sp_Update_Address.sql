-- Adds a ship-to (@ShipToID 0 or unknown) or updates one (CG2AddressBook.UpdateAddressBook).
-- A missing ship-to number or name is refused with return value 1 and the reason in @Message.
CREATE PROCEDURE sp_Update_Address
    @ShipToID INT,
    @ShipToNumber VARCHAR(30),
    @ShipToName VARCHAR(50),
    @ShipToAddress1 VARCHAR(50),
    @ShipToAddress2 VARCHAR(50),
    @ShipToAddress3 VARCHAR(50),
    @ShipToCity VARCHAR(50),
    @ShipToState VARCHAR(50),
    @ShipToZipCode VARCHAR(10),
    @ShipToAttnName VARCHAR(50),
    @ShipToCountry VARCHAR(50),
    @ShipToResidentialFlag BIT,
    @OrderDownloadFlag BIT,
    @ShipToPhone VARCHAR(25),
    @ShipToPhoneExt VARCHAR(25),
    @ShipToFax VARCHAR(25),
    @ShipToTaxID VARCHAR(15),
    @CompanyID INT,
    @AvailableToName VARCHAR(50),
    @DHLBSTPaymentType SMALLINT,
    @DHLBSTAccountNumber VARCHAR(50),
    @DHLBDTPaymentType SMALLINT,
    @DHLBDTAccountNumber VARCHAR(50),
    @DHLBDTChargeCard VARCHAR(50),
    @DHLBDTChargeCardType SMALLINT,
    @DHLBDTCardApproval VARCHAR(50),
    @DHLBDTCardExpiration VARCHAR(50),
    @DHLBSTDomesticPaymentType SMALLINT,
    @DHLBSTDomesticAccountNumber VARCHAR(50),
    @BSTPaymentType SMALLINT,
    @BSTAccountNumber VARCHAR(50),
    @BST3rdCountry VARCHAR(50),
    @BDTPaymentType SMALLINT,
    @BDTAccountNumber VARCHAR(50),
    @BDT3rdCountry VARCHAR(50),
    @FXCreditCardNumber VARCHAR(50),
    @FXCreditCardExpire VARCHAR(10),
    @FXCreditCardType VARCHAR(5),
    @ReleaseFlag BIT,
    @ReleaseNumber VARCHAR(50),
    @ShipAlert BIT,
    @FXSenderEmail VARCHAR(50),
    @FXRecipientEmail VARCHAR(50),
    @FXOtherEmail1 VARCHAR(50),
    @FXOtherEmail2 VARCHAR(50),
    @FXEmailMsg VARCHAR(120),
    @UPSVerbalConfirmName VARCHAR(50),
    @UPSVerbalConfirmPhone VARCHAR(25),
    @UPSAddrValid SMALLINT,
    @UPSAddrValidDate VARCHAR(25),
    @UPSPaymentType SMALLINT,
    @UPSChargeType SMALLINT,
    @UPSCreditCardNum VARCHAR(25),
    @UPSCreditExpire VARCHAR(12),
    @UPSAccountNumber VARCHAR(25),
    @UPSThirdPartyNumber VARCHAR(25),
    @UPSTaxID VARCHAR(25),
    @QVEmail1 VARCHAR(50),
    @QVEmail2 VARCHAR(50),
    @QVEmail3 VARCHAR(50),
    @QVEmail4 VARCHAR(50),
    @QVEmail5 VARCHAR(50),
    @QVEmailType1 SMALLINT,
    @QVEmailType2 SMALLINT,
    @QVEmailType3 SMALLINT,
    @QVEmailType4 SMALLINT,
    @QVEmailType5 SMALLINT,
    @QVEmailLevel1 SMALLINT,
    @QVEmailLevel2 SMALLINT,
    @QVEmailLevel3 SMALLINT,
    @QVEmailLevel4 SMALLINT,
    @QVEmailLevel5 SMALLINT,
    @QVFax1 VARCHAR(25),
    @QVFax2 VARCHAR(25),
    @QVFaxType1 SMALLINT,
    @QVFaxType2 SMALLINT,
    @QVFaxLevel1 SMALLINT,
    @QVFaxLevel2 SMALLINT,
    @QVAttnName VARCHAR(25),
    @QVAttnPhone VARCHAR(25),
    @QVSubjectCode SMALLINT,
    @QVReplyEmail VARCHAR(50),
    @QVFailureEmail VARCHAR(50),
    @QVLocationID VARCHAR(25),
    @UPSToolsBSTPaymentType SMALLINT,
    @UPSToolsBSTAccountNumber VARCHAR(50),
    @UPSToolsBSTChargeType SMALLINT,
    @UPSToolsBSTCreditCardNumber VARCHAR(50),
    @UPSToolsBSTCreditCardExpirationDate VARCHAR(50),
    @UPSToolsBDTPaymentType SMALLINT,
    @UPSToolsBDTAccountNumber VARCHAR(50),
    @UPSToolsBST3rdPartyCountry VARCHAR(50),
    @UPSToolsBST3rdPartyPostalCode VARCHAR(50),
    @UPSToolsBDT3rdPartyCountry VARCHAR(50),
    @UPSToolsBDT3rdPartyPostalCode VARCHAR(50),
    @PreferredCarrier SMALLINT,
    @CODFlagOnlyFlag BIT,
    @CODCashOnlyFlag BIT,
    @GlobalEmailFlag BIT,
    @AttnEmailFlag BIT,
    @AddressValidate SMALLINT,
    @AddressValidateDate VARCHAR(25),
    @FromODLFlag BIT,
    @EmailXMLdoc VARCHAR(8000),
    @AttnXMLdoc VARCHAR(8000),
    @AttnPhoneXMLdoc VARCHAR(8000),
    @AttnEmailXMLdoc VARCHAR(8000),
    @Message VARCHAR(300) OUTPUT,
    @OutShipToID INT OUTPUT,
    @OutShipToNumber VARCHAR(30) OUTPUT
AS
IF (@ShipToNumber IS NULL OR TRIM(@ShipToNumber) = '')
BEGIN
    SET @Message = 'Ship To Number is required^sp_Update_Address';
    RETURN 1;
END
IF (@ShipToName IS NULL OR TRIM(@ShipToName) = '')
BEGIN
    SET @Message = 'Ship To Name is required^sp_Update_Address';
    RETURN 1;
END
IF EXISTS (SELECT 1 FROM Address_Book_T WHERE Ship_To_ID = @ShipToID)
BEGIN
    UPDATE Address_Book_T SET Ship_To_Number_VC = @ShipToNumber,
        Ship_To_Name_VC = @ShipToName,
        Ship_To_Address_1_VC = @ShipToAddress1,
        Ship_To_Address_2_VC = @ShipToAddress2,
        Ship_To_Address_3_VC = @ShipToAddress3,
        Ship_To_City_VC = @ShipToCity,
        Ship_To_State_VC = @ShipToState,
        Ship_To_Zip_Code_VC = @ShipToZipCode,
        Ship_To_Attn_Name_VC = @ShipToAttnName,
        Ship_To_Country_VC = @ShipToCountry,
        Ship_To_Residential_Flag_BT = @ShipToResidentialFlag,
        Order_Download_Flag_BT = @OrderDownloadFlag,
        Ship_To_Phone_VC = @ShipToPhone,
        Ship_To_Phone_Ext_VC = @ShipToPhoneExt,
        Ship_To_Fax_Number_VC = @ShipToFax,
        Ship_To_Tax_ID_VC = @ShipToTaxID,
        Company_ID = @CompanyID,
        Available_To_Name_VC = @AvailableToName
    WHERE Ship_To_ID = @ShipToID;
    SET @OutShipToID = @ShipToID;
END
ELSE
BEGIN
    INSERT INTO Address_Book_T (Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_Address_1_VC, Ship_To_Address_2_VC, Ship_To_Address_3_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Attn_Name_VC, Ship_To_Country_VC, Ship_To_Residential_Flag_BT, Order_Download_Flag_BT, Ship_To_Phone_VC, Ship_To_Phone_Ext_VC, Ship_To_Fax_Number_VC, Ship_To_Tax_ID_VC, Company_ID, Available_To_Name_VC)
    VALUES (@ShipToNumber, @ShipToName, @ShipToAddress1, @ShipToAddress2, @ShipToAddress3, @ShipToCity, @ShipToState, @ShipToZipCode, @ShipToAttnName, @ShipToCountry, @ShipToResidentialFlag, @OrderDownloadFlag, @ShipToPhone, @ShipToPhoneExt, @ShipToFax, @ShipToTaxID, @CompanyID, @AvailableToName);
    SET @OutShipToID = SCOPE_IDENTITY();
END
DELETE FROM Address_Book_Misc_T WHERE Ship_To_ID = @OutShipToID;
INSERT INTO Address_Book_Misc_T (Ship_To_ID, DHLBSTPaymentType_SI, DHLBSTAccountNumber_VC, DHLBDTPaymentType_SI, DHLBDTAccountNumber_VC, DHLBDTChargeCard_VC, DHLBDTChargeCardType_SI, DHLBDTCardApproval_VC, DHLBDTCardExpiration_VC, DHLBSTDomesticPaymentType_SI, DHLBSTDomesticAccountNumber_VC, BSTPaymentType_SI, BSTAccountNumber_VC, BST3rdCountry_VC, BDTPaymentType_SI, BDTAccountNumber_VC, BDT3rdCountry_VC, FXCreditCardNumber_VC, FXCreditCardExpire_VC, FXCreditCardType_VC, ReleaseFlag_BT, ReleaseNumber_VC, ShipAlert_BT, FXSenderEmail_VC, FXRecipientEmail_VC, FXOtherEmail1_VC, FXOtherEmail2_VC, FXEmailMsg_VC, UPSVerbalConfirmName_VC, UPSVerbalConfirmPhone_VC, UPSAddrValid_SI, UPSAddrValidDate_VC, UPSPaymentType_SI, UPSChargeType_SI, UPSCreditCardNum_VC, UPSCreditExpire_VC, UPSAccountNumber_VC, UPSThirdPartyNumber_VC, UPSTaxID_VC, QVEmail1_VC, QVEmail2_VC, QVEmail3_VC, QVEmail4_VC, QVEmail5_VC, QVEmailType1_SI, QVEmailType2_SI, QVEmailType3_SI, QVEmailType4_SI, QVEmailType5_SI, QVEmailLevel1_SI, QVEmailLevel2_SI, QVEmailLevel3_SI, QVEmailLevel4_SI, QVEmailLevel5_SI, QVFax1_VC, QVFax2_VC, QVFaxType1_SI, QVFaxType2_SI, QVFaxLevel1_SI, QVFaxLevel2_SI, QVAttnName_VC, QVAttnPhone_VC, QVSubjectCode_SI, QVReplyEmail_VC, QVFailureEmail_VC, QVLocationID_VC, UPSToolsBSTPaymentType_SI, UPSToolsBSTAccountNumber_VC, UPSToolsBSTChargeType_SI, UPSToolsBSTCreditCardNumber_VC, UPSToolsBSTCreditCardExpirationDate_VC, UPSToolsBDTPaymentType_SI, UPSToolsBDTAccountNumber_VC, UPSToolsBST3rdPartyCountry_VC, UPSToolsBST3rdPartyPostalCode_VC, UPSToolsBDT3rdPartyCountry_VC, UPSToolsBDT3rdPartyPostalCode_VC, PreferredCarrier_SI, CODFlagOnlyFlag_BT, CODCashOnlyFlag_BT, Global_Email_Flag_BT, Attn_Email_Flag_BT, Address_Validation_SI, Address_Validation_Date_VC, FromODLFlag_BT, EmailXMLdoc_VC, AttnXMLdoc_VC, AttnPhoneXMLdoc_VC, AttnEmailXMLdoc_VC)
VALUES (@OutShipToID, @DHLBSTPaymentType, @DHLBSTAccountNumber, @DHLBDTPaymentType, @DHLBDTAccountNumber, @DHLBDTChargeCard, @DHLBDTChargeCardType, @DHLBDTCardApproval, @DHLBDTCardExpiration, @DHLBSTDomesticPaymentType, @DHLBSTDomesticAccountNumber, @BSTPaymentType, @BSTAccountNumber, @BST3rdCountry, @BDTPaymentType, @BDTAccountNumber, @BDT3rdCountry, @FXCreditCardNumber, @FXCreditCardExpire, @FXCreditCardType, @ReleaseFlag, @ReleaseNumber, @ShipAlert, @FXSenderEmail, @FXRecipientEmail, @FXOtherEmail1, @FXOtherEmail2, @FXEmailMsg, @UPSVerbalConfirmName, @UPSVerbalConfirmPhone, @UPSAddrValid, @UPSAddrValidDate, @UPSPaymentType, @UPSChargeType, @UPSCreditCardNum, @UPSCreditExpire, @UPSAccountNumber, @UPSThirdPartyNumber, @UPSTaxID, @QVEmail1, @QVEmail2, @QVEmail3, @QVEmail4, @QVEmail5, @QVEmailType1, @QVEmailType2, @QVEmailType3, @QVEmailType4, @QVEmailType5, @QVEmailLevel1, @QVEmailLevel2, @QVEmailLevel3, @QVEmailLevel4, @QVEmailLevel5, @QVFax1, @QVFax2, @QVFaxType1, @QVFaxType2, @QVFaxLevel1, @QVFaxLevel2, @QVAttnName, @QVAttnPhone, @QVSubjectCode, @QVReplyEmail, @QVFailureEmail, @QVLocationID, @UPSToolsBSTPaymentType, @UPSToolsBSTAccountNumber, @UPSToolsBSTChargeType, @UPSToolsBSTCreditCardNumber, @UPSToolsBSTCreditCardExpirationDate, @UPSToolsBDTPaymentType, @UPSToolsBDTAccountNumber, @UPSToolsBST3rdPartyCountry, @UPSToolsBST3rdPartyPostalCode, @UPSToolsBDT3rdPartyCountry, @UPSToolsBDT3rdPartyPostalCode, @PreferredCarrier, @CODFlagOnlyFlag, @CODCashOnlyFlag, @GlobalEmailFlag, @AttnEmailFlag, @AddressValidate, @AddressValidateDate, @FromODLFlag, @EmailXMLdoc, @AttnXMLdoc, @AttnPhoneXMLdoc, @AttnEmailXMLdoc);
-- the attentions, their phones and e-mails and the global e-mails, from the four XML documents
DELETE FROM Address_Book_Attn_Email_T WHERE Ship_To_ID = @OutShipToID;
DELETE FROM Address_Book_Attn_Phone_T WHERE Ship_To_ID = @OutShipToID;
DELETE FROM Address_Book_Attention_T WHERE Ship_To_ID = @OutShipToID;
DELETE FROM Address_Book_Email_T WHERE Ship_To_ID = @OutShipToID;
INSERT INTO Address_Book_Attention_T (Ship_To_ID, Attn_Name_VC)
SELECT @OutShipToID, json_extract(value, '$.Name') FROM json_each(XML_ROWS(@AttnXMLdoc));
INSERT INTO Address_Book_Attn_Phone_T (Ship_To_ID, Attn_Name_VC, Phone_Number_VC, Phone_Extension_VC, Fax_Number_VC)
SELECT @OutShipToID, json_extract(value, '$.Name'), json_extract(value, '$.PhNum'), json_extract(value, '$.Ext'), json_extract(value, '$.Fax') FROM json_each(XML_ROWS(@AttnPhoneXMLdoc));
INSERT INTO Address_Book_Attn_Email_T (Ship_To_ID, Attn_Name_VC, Attn_Email_Address_VC, Attn_Email_Event_SI)
SELECT @OutShipToID, json_extract(value, '$.Name'), json_extract(value, '$.Email'), json_extract(value, '$.Evt') FROM json_each(XML_ROWS(@AttnEmailXMLdoc));
INSERT INTO Address_Book_Email_T (Ship_To_ID, Contact_Name_VC, Email_Address_VC, Email_Event_SI)
SELECT @OutShipToID, json_extract(value, '$.Name'), json_extract(value, '$.Email'), json_extract(value, '$.Evt') FROM json_each(XML_ROWS(@EmailXMLdoc));
SET @OutShipToNumber = @ShipToNumber;
SET @Message = '';
RETURN 0;
