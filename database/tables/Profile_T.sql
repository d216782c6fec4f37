-- Account (type 1) and carrier (type 2) profiles, the users attached to them, and what each
-- profile holds (vwProfileUserAttached, vwProfileCarrierByUser, vwProfileDBIAccountByUser).
CREATE TABLE Profile_T (
    Profile_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Profile_Name_VC VARCHAR(50) COLLATE NOCASE,
    Profile_Type_IN INT
);
CREATE TABLE Profile_User_T (
    Profile_ID INT,
    User_Name_VC VARCHAR(50) COLLATE NOCASE
);
CREATE TABLE Profile_Carrier_T (
    Profile_ID INT,
    Carrier_ID INT
);
CREATE TABLE Profile_Account_T (
    Profile_ID INT,
    Acct_Number_VC VARCHAR(128) COLLATE NOCASE,
    Acct_Name_VC VARCHAR(50) COLLATE NOCASE
);
