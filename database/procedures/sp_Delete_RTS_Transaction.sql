-- Removes a request-to-ship transaction (CData.DeleteRTSTransaction).
CREATE PROCEDURE sp_Delete_RTS_Transaction
    @TransactionID INT
AS
IF NOT EXISTS (SELECT 1 FROM RTS_Transaction_Main_T WHERE Trans_ID = @TransactionID)
    RETURN 1;
DELETE FROM RTS_PLD200_T WHERE Trans_ID = @TransactionID;
DELETE FROM RTS_Transaction_Main_T WHERE Trans_ID = @TransactionID;
RETURN 0;
