-- Adds an e-mail address of an attention with the event it is sent for (CData.InsertAddressBookAttentionEmail).
CREATE PROCEDURE sp_Insert_AddressBookAttnEmail
    @ShipToID INT,
    @AttnName VARCHAR(50),
    @AttnEmailAdd VARCHAR(50),
    @AttnEmailEvent INT,
    @Message VARCHAR(300) OUTPUT
AS
INSERT INTO Address_Book_Attn_Email_T (Ship_To_ID, Attn_Name_VC, Attn_Email_Address_VC, Attn_Email_Event_SI)
VALUES (@ShipToID, @AttnName, @AttnEmailAdd, @AttnEmailEvent);
SET @Message = '';
RETURN 0;
