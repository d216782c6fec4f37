-- Adds a global e-mail of a ship-to (CData.InsertAddressBookGlobalEmail).
CREATE PROCEDURE sp_Insert_AddressBookEmail
    @ShipToID INT,
    @ContactName VARCHAR(50),
    @EmailAddress VARCHAR(50),
    @EmailEvent INT,
    @Message VARCHAR(300) OUTPUT
AS
INSERT INTO Address_Book_Email_T (Ship_To_ID, Contact_Name_VC, Email_Address_VC, Email_Event_SI)
VALUES (@ShipToID, @ContactName, @EmailAddress, @EmailEvent);
SET @Message = '';
RETURN 0;
