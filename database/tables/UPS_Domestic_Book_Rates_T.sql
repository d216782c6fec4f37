-- UPS rates by class (Carrier_Class_Code_IN) and weight (Pkg_Weight_VC: whole pounds or
-- 'Envelope'), one column per zone: book rates, residential book rates, the custom rates of
-- shipper 0 (read when Carrier_User_Fees_0_T.Use_Custom_Rates_BT is set), and international
-- book rates with one column per UPS country zone (Country_Codes_T).
CREATE TABLE UPS_Domestic_Book_Rates_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "8" MONEY, "108" MONEY, "208" MONEY, "308" MONEY);
CREATE TABLE UPS_Domestic_Book_RES_Rates_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "8" MONEY, "108" MONEY, "208" MONEY, "308" MONEY);
CREATE TABLE UPS_Domestic_Custom_Rates_0_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "8" MONEY, "108" MONEY, "208" MONEY, "308" MONEY);
CREATE TABLE UPS_Domestic_Custom_RES_Rates_0_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "8" MONEY, "108" MONEY, "208" MONEY, "308" MONEY);
CREATE TABLE UPS_Intl_Book_Rates_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "10" MONEY);
