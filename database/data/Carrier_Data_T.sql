INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC) VALUES (1, 'USPS', 'Priority Mail');
INSERT INTO Carrier_Data_T (Carrier_ID, Carrier_VC, Class_VC) VALUES (2, 'UPS', 'Ground');
