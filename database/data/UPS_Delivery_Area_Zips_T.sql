-- Beverly Hills is in the UPS and FedEx delivery areas.
INSERT INTO UPS_Delivery_Area_Zips_T VALUES ('90210', 1);
INSERT INTO FedEx_Delivery_Area_Zips_T VALUES ('90210');
INSERT INTO UPS_Air_Time_T VALUES ('90210', '1030', '1200', '0800', '0900', '2400');
INSERT INTO UPS_Air_Time_T VALUES ('62701', '1030', '1200', '0830', '', '2400');
