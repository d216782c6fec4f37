-- The carrier classes of the carrier profiles each user is attached to.
CREATE VIEW vwProfileCarrierByUser AS
SELECT u.User_Name_VC, c.Carrier_ID, d.Carrier_VC, d.Class_VC
FROM Profile_User_T u INNER JOIN Profile_T p ON p.Profile_ID = u.Profile_ID AND p.Profile_Type_IN = 2
INNER JOIN Profile_Carrier_T c ON c.Profile_ID = p.Profile_ID
LEFT JOIN Carrier_Data_T d ON d.Carrier_ID = c.Carrier_ID;
