-- Countries by ISO code, with each carrier's code or zone for them.
CREATE TABLE Country_Codes_T (
    ISO_Code_VC VARCHAR(2) COLLATE NOCASE PRIMARY KEY,
    Country_Name_VC VARCHAR(50),
    USPS_Code_VC VARCHAR(5),
    UPS_Express_VC VARCHAR(5), UPS_Express_FL_VC VARCHAR(5),
    UPS_Expedited_East_VC VARCHAR(5), UPS_Expedited_East_FL_VC VARCHAR(5), UPS_Expedited_West_VC VARCHAR(5),
    UPS_Express_Saver_VC VARCHAR(5), UPS_Express_Saver_FL_VC VARCHAR(5), UPS_Express_Plus_VC VARCHAR(5),
    FedEx_Code_VC VARCHAR(5),
    DHL_Code_VC VARCHAR(5)
);
