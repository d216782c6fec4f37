-- FedEx rates by class and weight, one column per zone (domestic) or FedEx country code
-- (international, Country_Codes_T.FedEx_Code_VC).
CREATE TABLE FedEx_Domestic_Book_Rates_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "8" MONEY);
CREATE TABLE FedEx_Domestic_Book_RES_Rates_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "8" MONEY);
CREATE TABLE FedEx_Intl_Book_Rates_T (Carrier_Class_Code_IN INT, Pkg_Weight_VC VARCHAR(10), "E" MONEY);
