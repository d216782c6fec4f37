INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC) VALUES (1, 'USPS', 'Priority Mail');
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC) VALUES (2, 'UPS', 'Ground');
-- The carriers WebView offers, the weight limits of its classes, and the shipper's SmartPost services.
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (1, 'USPS');
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (2, 'UPS');
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (3, 'FedEx');
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (4, 'DHL');
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (0, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (1000, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (2003, 1120);
INSERT INTO UFD_FedEx_T (Company_ID, FedEx_SmartPost_StandardMail_BT, FedEx_SmartPost_ParcelSelect_BT, FedEx_SmartPost_BoundPrintedMatter_BT, FedEx_SmartPost_Media_BT) VALUES (0, 0, 0, 0, 0);
