-- Carriers and their classes of service; the transaction views take the carrier and class names from here.
CREATE TABLE Carrier_Data_T (
    Carrier_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Carrier_VC VARCHAR(50) COLLATE NOCASE,
    Class_VC VARCHAR(50) COLLATE NOCASE
);
