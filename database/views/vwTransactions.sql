-- Shipped transactions with their carrier and class names.
CREATE VIEW vwTransactions AS
SELECT m.*, c.Carrier_VC AS Carrier_Name_VC, c.Class_VC
FROM Transaction_Main_T m LEFT JOIN Carrier_Data_T c ON c.Carrier_ID = m.Carrier_ID;
