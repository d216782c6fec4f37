-- The carriers' accessorial fees (shipper 0's custom UPS fees are lower).
INSERT INTO UPS_Book_Fees_T VALUES (2.90, 2.05, 3.60, 2.60, 10.00, 10.00, 50, 9.00, 50, 9.00, 50, 9.00, 50, 9.00, 50, 9.00, 50, 9.00, 16.00, 10.00, 55.00);
INSERT INTO UPS_Custom_Fees_0_T VALUES (2.00, 1.00, 2.50, 1.50, 8.00, 8.00, 50, 7.00, 50, 7.00, 50, 7.00, 50, 7.00, 50, 7.00, 50, 7.00, 12.00, 8.00, 40.00);
INSERT INTO FedEx_Book_Fees_T VALUES (2.75, 2.00, 27.50, 40.00, 2.75, 2.00, 27.50, 20.00, 16.00, 16.00);
INSERT INTO DHL_Book_Fees_T VALUES (2.10, 15.00, 15.00);
