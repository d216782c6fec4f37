-- Removes the attentions, their phones and e-mails, and the global e-mails of a ship-to before
-- they are written again (CData.DeleteAllAddressBookRelations).
CREATE PROCEDURE sp_Delete_AddressBookAllRelations
    @ShipToID INT,
    @Message VARCHAR(300) OUTPUT
AS
DELETE FROM Address_Book_Attn_Email_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Attn_Phone_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Attention_T WHERE Ship_To_ID = @ShipToID;
DELETE FROM Address_Book_Email_T WHERE Ship_To_ID = @ShipToID;
SET @Message = '';
RETURN 0;
