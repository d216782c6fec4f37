-- Removes a ship-to and everything kept with it (CData.DeleteAddressBook).
CREATE PROCEDURE sp_Delete_Address
    @ShipToID INT,
    @Message VARCHAR(300) OUTPUT
AS
IF NOT EXISTS (SELECT 1 FROM Address_Book_T WHERE Ship_To_ID = @ShipToID)
BEGIN
    SET @Message = 'Address Book record not found^sp_Delete_Address';
    RETURN 1;
END
DELETE FROM Address_Book_Attn_Email_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Attn_Phone_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Attention_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Email_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Misc_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_T WHERE Ship_To_ID = @ShipToID;
SET @Message = '';
RETURN 0;
