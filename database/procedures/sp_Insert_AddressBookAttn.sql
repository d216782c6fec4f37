-- Adds an attention to a ship-to (CData.InsertAddressBookAttention).
CREATE PROCEDURE sp_Insert_AddressBookAttn
    @ShipToID INT,
    @AttnName VARCHAR(50),
    @Message VARCHAR(300) OUTPUT
AS
IF (@AttnName IS NULL OR TRIM(@AttnName) = '')
BEGIN
    SET @Message = 'Attention Name is required^sp_Insert_AddressBookAttn';
    RETURN 1;
END
INSERT INTO Address_Book_Attention_T (Ship_To_ID, Attn_Name_VC) VALUES (@ShipToID, @AttnName);
SET @Message = '';
RETURN 0;
