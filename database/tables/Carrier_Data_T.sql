-- Carriers and their classes of service; the transaction views take the carrier and class names from here.
-- AlvoTor offers the classes with BestWay_BT = 1 (its class IDs: UPS 0-99, FedEx 1000-1002 and 3000-3033,
-- USPS 2000-2600, DHL 8000-9008).
CREATE TABLE Carrier_Data_T (
    Carrier_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Carrier_VC VARCHAR(50) COLLATE NOCASE,
    Class_VC VARCHAR(50) COLLATE NOCASE,
    BestWay_BT BIT,
    FuelSurcharge_FL FLOAT
);
-- The carriers (Carrier_Number_ID below 5 are the four that WebView offers) and the weight limit
-- of each class in ounces.
CREATE TABLE Carrier_Number_T (
    Carrier_Number_ID INT PRIMARY KEY,
    Carrier_Name_VC VARCHAR(50) COLLATE NOCASE
);
CREATE TABLE Carrier_Info_T (
    CarrierNumber INT PRIMARY KEY,
    MaxWeight FLOAT
);
