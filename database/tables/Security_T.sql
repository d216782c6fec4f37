-- EMS users (CSecurity.LogIn, sp_Insert_Security). User_Password_BN holds the password as
-- CSecurity encodes it: the character codes plus 3, written one after the other.
CREATE TABLE Security_T (
    User_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    User_Name_VC VARCHAR(50) COLLATE NOCASE UNIQUE,
    User_Password_BN VARCHAR(50),
    USPS_Flag_BT BIT,
    UPS_Flag_BT BIT,
    FedEx_Ground_Flag_BT BIT,
    FedEx_Air_Flag_BT BIT,
    Inquiry_Flag_BT BIT,
    All_Items_BT BIT,
    User_Group_VC VARCHAR(50) COLLATE NOCASE
);
