-- The classes of service, under AlvoTor's class IDs (UPS 0-99, FedEx 1000-1002 and 3000-3033,
-- USPS 2000-2600); WebView offers those with BestWay_BT = 1. FuelSurcharge_FL is in percent.
-- 2000 and 2534 are the default domestic and international classes a request takes when no carrier is chosen.
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (0, 'UPS', 'Ground', 1, 5.5);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (1, 'UPS', 'Next Day Air', 1, 5.5);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (3, 'UPS', '2nd Day Air', 1, 5.5);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (7, 'UPS', 'Worldwide Express', 1, 5.5);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (11, 'UPS', '3 Day Select', 1, 5.5);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (1000, 'FedEx', 'Ground', 1, 6);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (1001, 'FedEx', 'Home Delivery', 1, 6);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2000, 'USPS', 'First-Class Letter', 0, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2004, 'USPS', 'First-Class Mail', 1, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2051, 'USPS', 'Priority Mail', 1, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2160, 'USPS', 'Express Mail', 1, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2534, 'USPS', 'First-Class Intl Letter', 0, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2580, 'USPS', 'Express Mail International', 1, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (2584, 'USPS', 'Priority Mail International', 1, 0);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (3000, 'FedEx', '2Day', 1, 6);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (3001, 'FedEx', 'Priority Overnight', 1, 6);
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC, BestWay_BT, FuelSurcharge_FL) VALUES (3011, 'FedEx', 'International Priority', 1, 6);
-- The carriers WebView offers, the weight limits of its classes, and the shipper's SmartPost services.
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (1, 'USPS');
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (2, 'UPS');
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (3, 'FedEx');
INSERT INTO Carrier_Number_T (Carrier_Number_ID, Carrier_Name_VC) VALUES (4, 'DHL');
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (0, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (1000, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (1, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (3, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (7, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (11, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (1001, 1120);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (2004, 13);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (2051, 1120);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (2160, 1120);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (2580, 1056);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (2584, 1056);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (3000, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (3001, 2400);
INSERT INTO Carrier_Info_T (CarrierNumber, MaxWeight) VALUES (3011, 2400);
INSERT INTO UFD_FedEx_T (Company_ID, FedEx_SmartPost_StandardMail_BT, FedEx_SmartPost_ParcelSelect_BT, FedEx_SmartPost_BoundPrintedMatter_BT, FedEx_SmartPost_Media_BT) VALUES (0, 0, 0, 0, 0);
