-- Adds the phone, extension and fax of an attention (CData.InsertAddressBookAttentionPhone).
CREATE PROCEDURE sp_Insert_AddressBookAttnPhone
    @ShipToID INT,
    @AttnName VARCHAR(50),
    @PhoneNumber VARCHAR(25),
    @PhoneExt VARCHAR(25),
    @FaxNumber VARCHAR(25),
    @Message VARCHAR(300) OUTPUT
AS
INSERT INTO Address_Book_Attn_Phone_T (Ship_To_ID, Attn_Name_VC, Phone_Number_VC, Phone_Extension_VC, Fax_Number_VC)
VALUES (@ShipToID, @AttnName, @PhoneNumber, @PhoneExt, @FaxNumber);
SET @Message = '';
RETURN 0;
