-- The one shipping company.
INSERT INTO UFD_Company_T (Company_ID, Company_Name_VC, Address1_VC, Address2_VC, Address3_VC, City_VC, State_VC, Zip_VC, Contact_VC, Phone_VC, Shipper_ID)
VALUES (0, 'Northwind Traders', '200 Market St', '', '', 'Columbus', 'OH', '43215', 'Mail Room', '6145550100', 0);
INSERT INTO UFD_USPS_T (Company_ID, Electronic_RR_With_Certified_BT) VALUES (0, 1);
INSERT INTO UFD_Setups_T (Company_ID, Use_Certified_Form_NRR_BT) VALUES (0, 0);
INSERT INTO G2_Global_Options_T (Account_Db_Interchange_BT, USPS_Certified_Forms_Config_Type_IN) VALUES (0, 0);
