-- Request-to-ship transactions with their carrier and class names.
CREATE VIEW vwRTSTransactions AS
SELECT m.*, c.Carrier_VC AS Carrier_Name_VC, c.Class_VC
FROM RTS_Transaction_Main_T m LEFT JOIN Carrier_Data_T c ON c.Carrier_ID = m.Carrier_ID;
