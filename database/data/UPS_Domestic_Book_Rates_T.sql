-- A few carrier rates (4 lb packages and UPS letters to zone 8; international 4 lb to Great Britain).
INSERT INTO UPS_Domestic_Book_Rates_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "8", "108", "208", "308") VALUES
    (0, '4', 15.20, NULL, NULL, NULL), (1, '4', NULL, 72.40, NULL, NULL), (1, 'Envelope', NULL, 31.50, NULL, NULL),
    (3, '4', NULL, NULL, 38.10, NULL), (11, '4', NULL, NULL, NULL, 27.30);
INSERT INTO UPS_Domestic_Book_RES_Rates_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "8", "108", "208", "308") VALUES
    (0, '4', 18.95, NULL, NULL, NULL), (1, '4', NULL, 76.15, NULL, NULL), (3, '4', NULL, NULL, 41.85, NULL), (11, '4', NULL, NULL, NULL, 31.05);
INSERT INTO UPS_Domestic_Custom_Rates_0_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "8", "108", "208", "308") VALUES (0, '4', 12.00, NULL, NULL, NULL);
INSERT INTO UPS_Intl_Book_Rates_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "10") VALUES (7, '4', 96.80);
INSERT INTO FedEx_Domestic_Book_Rates_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "8") VALUES
    (1000, '4', 14.85), (1001, '4', 17.60), (3000, '4', 36.90), (3001, '4', 74.25);
INSERT INTO FedEx_Domestic_Book_RES_Rates_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "8") VALUES (3000, '4', 40.65), (3001, '4', 78.00);
INSERT INTO FedEx_Intl_Book_Rates_T (Carrier_Class_Code_IN, Pkg_Weight_VC, "E") VALUES (3011, '4', 102.40);
