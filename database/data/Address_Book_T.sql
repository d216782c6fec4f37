INSERT INTO Address_Book_T (Ship_To_ID, Ship_To_Number_VC, Ship_To_Name_VC, Ship_To_Address_1_VC, Ship_To_City_VC, Ship_To_State_VC, Ship_To_Zip_Code_VC, Ship_To_Attn_Name_VC, Ship_To_Country_VC, Ship_To_Residential_Flag_BT, Company_ID, Available_To_Name_VC)
VALUES (1, 'C1001', 'Acme Supply', '100 Main St', 'Springfield', 'IL', '62701', 'Receiving', 'US', 0, 1, '');
INSERT INTO Address_Book_Misc_T (Ship_To_ID, Attn_Email_Flag_BT, Global_Email_Flag_BT, Address_Validation_SI, Address_Validation_Date_VC) VALUES (1, 0, 0, 0, '');
