-- The countries WebView ships to, with their USPS, UPS, FedEx and DHL codes or zones.
INSERT INTO Country_Codes_T VALUES ('CA', 'CANADA', '38', '51', '51', '51', '51', '51', '51', '51', '51', 'A', 'CA');
INSERT INTO Country_Codes_T VALUES ('GB', 'GREAT BRITAIN', '79', '10', '10', '10', '10', '10', '10', '10', '10', 'E', 'GB');
INSERT INTO Country_Codes_T VALUES ('PT', 'PORTUGAL', '258', '10', '10', '10', '10', '10', '10', '10', '10', 'E', 'PT');
