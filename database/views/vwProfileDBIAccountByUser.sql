-- The accounts of the account profiles each user is attached to.
CREATE VIEW vwProfileDBIAccountByUser AS
SELECT u.User_Name_VC, a.Acct_Number_VC, a.Acct_Name_VC
FROM Profile_User_T u INNER JOIN Profile_T p ON p.Profile_ID = u.Profile_ID AND p.Profile_Type_IN = 1
INNER JOIN Profile_Account_T a ON a.Profile_ID = p.Profile_ID;
