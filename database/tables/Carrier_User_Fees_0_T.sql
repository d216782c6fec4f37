-- Per-class settings of shipper 0: the fuel surcharge in percent and whether the carrier's
-- custom rate tables (*_Custom_*_0_T) replace the book rates.
CREATE TABLE Carrier_User_Fees_0_T (
    Carrier_ID INT PRIMARY KEY,
    FuelSurcharge_FL FLOAT,
    Use_Custom_Rates_BT BIT
);
