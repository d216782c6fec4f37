-- Shipper 0 pays fuel surcharges on UPS (5.5%) and FedEx (6%) classes and uses book rates.
INSERT INTO Carrier_User_Fees_0_T VALUES (0, 5.5, 0), (1, 5.5, 0), (3, 5.5, 0), (7, 5.5, 0), (11, 5.5, 0),
    (1000, 6, 0), (1001, 6, 0), (3000, 6, 0), (3001, 6, 0), (3011, 6, 0);
