INSERT INTO Address_Book_T (Ship_To_ID, Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_Address_1_VC, Ship_To_Address_2_VC, Ship_To_Address_3_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Attn_Name_VC, Ship_To_Country_VC, Ship_To_Residential_Flag_BT, Ship_To_Phone_VC, Ship_To_Phone_Ext_VC, Ship_To_Fax_Number_VC, Ship_To_Tax_ID_VC, Company_ID, Available_To_Name_VC)
VALUES (1, 'C1001', 'Acme Supply', '100 Main St', '', '', 'Springfield', 'IL', '62701', 'Receiving', 'US-UNITED STATES', 0, '', '', '', '', 1, '');
INSERT INTO Address_Book_Misc_T (Ship_To_ID, Attn_Email_Flag_BT, Global_Email_Flag_BT, Address_Validation_SI, Address_Validation_Date_VC) VALUES (1, 0, 0, 0, '');
INSERT INTO Address_Book_Attention_T (Ship_To_ID, Attn_Name_VC) VALUES (1, 'RECEIVING');
INSERT INTO Address_Book_Attn_Phone_T (Ship_To_ID, Attn_Name_VC, Phone_Number_VC, Phone_Extension_VC, Fax_Number_VC) VALUES (1, 'RECEIVING', '2175550123', '12', '');
INSERT INTO Address_Book_Attn_Email_T (Ship_To_ID, Attn_Name_VC, Attn_Email_Address_VC, Attn_Email_Event_SI) VALUES (1, 'RECEIVING', 'dock@acme.example', 1);
INSERT INTO Address_Book_Email_T (Ship_To_ID, Contact_Name_VC, Email_Address_VC, Email_Event_SI) VALUES (1, 'Orders', 'orders@acme.example', 2);
INSERT INTO Address_Book_T (Ship_To_ID, Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_Address_1_VC, Ship_To_Address_2_VC, Ship_To_Address_3_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Attn_Name_VC, Ship_To_Country_VC, Ship_To_Residential_Flag_BT, Order_Download_Flag_BT, Ship_To_Phone_VC, Ship_To_Phone_Ext_VC, Ship_To_Fax_Number_VC, Ship_To_Tax_ID_VC, Company_ID, Available_To_Name_VC)
VALUES (2, 'C1002', 'Beacon Hardware', '9 Elm Rd', '', '', 'Beverly Hills', 'CA', '90210', 'Front Desk', 'US-UNITED STATES', 1, 0, '3105550188', '', '', '', -1, '');
INSERT INTO Address_Book_Misc_T (Ship_To_ID, Attn_Email_Flag_BT, Global_Email_Flag_BT, Address_Validation_SI, Address_Validation_Date_VC) VALUES (2, 1, 1, 0, '');
INSERT INTO Address_Book_Attention_T (Ship_To_ID, Attn_Name_VC) VALUES (2, 'FRONT DESK');
INSERT INTO Address_Book_Attn_Email_T (Ship_To_ID, Attn_Name_VC, Attn_Email_Address_VC, Attn_Email_Event_SI) VALUES (2, 'FRONT DESK', 'desk@beacon.example', 1);
