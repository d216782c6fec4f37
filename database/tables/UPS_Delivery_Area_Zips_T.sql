-- ZIP codes with a delivery area surcharge, per carrier (UPS: DS_Type_SI 1 area, 2 extended
-- area, 3 Hawaii, 4 Alaska).
CREATE TABLE UPS_Delivery_Area_Zips_T (Rual_Zip_VC VARCHAR(5) COLLATE NOCASE, DS_Type_SI SMALLINT);
CREATE TABLE FedEx_Delivery_Area_Zips_T (Rual_Zip_VC VARCHAR(5) COLLATE NOCASE);
CREATE TABLE DHL_Delivery_Area_Zips_T (Rual_Zip_VC VARCHAR(5) COLLATE NOCASE);
