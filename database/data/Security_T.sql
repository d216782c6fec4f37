-- ADMIN (password admin) and the shipper JSMITH (password ship), passwords upper-cased as Login.aspx
-- passes them and encoded as CSecurity encodes them; JSMITH is attached to an account profile and a
-- carrier profile.
INSERT INTO Security_T (User_Name_VC, User_Password_BN, USPS_Flag_BT, UPS_Flag_BT, FedEx_Ground_Flag_BT, FedEx_Air_Flag_BT, Inquiry_Flag_BT, All_Items_BT, User_Group_VC)
VALUES ('ADMIN', '6871807681', 1, 1, 1, 1, 1, 1, '');
INSERT INTO Security_T (User_Name_VC, User_Password_BN, USPS_Flag_BT, UPS_Flag_BT, FedEx_Ground_Flag_BT, FedEx_Air_Flag_BT, Inquiry_Flag_BT, All_Items_BT, User_Group_VC)
VALUES ('JSMITH', '86757683', 1, 1, 1, 1, 1, 0, 'SHIPPING');
INSERT INTO Profile_T (Profile_ID, Profile_Name_VC, Profile_Type_IN) VALUES (1, 'Sales Accounts', 1);
INSERT INTO Profile_T (Profile_ID, Profile_Name_VC, Profile_Type_IN) VALUES (2, 'Ground Carriers', 2);
INSERT INTO Profile_User_T (Profile_ID, User_Name_VC) VALUES (1, 'JSMITH');
INSERT INTO Profile_User_T (Profile_ID, User_Name_VC) VALUES (2, 'JSMITH');
INSERT INTO Profile_Account_T (Profile_ID, Acct_Number_VC, Acct_Name_VC) VALUES (1, '1000', 'Sales');
INSERT INTO Profile_Account_T (Profile_ID, Acct_Number_VC, Acct_Name_VC) VALUES (1, '1010', 'Sales East');
INSERT INTO Profile_Carrier_T (Profile_ID, Carrier_ID) VALUES (2, 0);
INSERT INTO Profile_Carrier_T (Profile_ID, Carrier_ID) VALUES (2, 1000);
