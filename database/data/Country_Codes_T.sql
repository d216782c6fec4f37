-- The countries WebView ships to, with their USPS, UPS, FedEx and DHL codes or zones.
INSERT INTO Country_Codes_T VALUES ('CA', 'CANADA', '38', '51', '51', '51', '51', '51', '51', '51', '51', 'A', 'CA');
INSERT INTO Country_Codes_T VALUES ('GB', 'GREAT BRITAIN', '79', '10', '10', '10', '10', '10', '10', '10', '10', 'E', 'GB');
INSERT INTO Country_Codes_T VALUES ('PT', 'PORTUGAL', '258', '10', '10', '10', '10', '10', '10', '10', '10', 'E', 'PT');
-- The United States, the default country of the address book and ship-to lists; domestic rating
-- needs none of the carriers' international codes.
INSERT INTO Country_Codes_T (ISO_Code_VC, Country_Name_VC) VALUES ('US', 'UNITED STATES');
