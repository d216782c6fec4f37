-- Shipping companies (ship-from) and their USPS and setup options.
CREATE TABLE UFD_Company_T (
    Company_ID INT PRIMARY KEY,
    Company_Name_VC VARCHAR(50) COLLATE NOCASE,
    Address1_VC VARCHAR(50) COLLATE NOCASE,
    Address2_VC VARCHAR(50) COLLATE NOCASE,
    Address3_VC VARCHAR(50) COLLATE NOCASE,
    City_VC VARCHAR(50) COLLATE NOCASE,
    State_VC VARCHAR(50) COLLATE NOCASE,
    Zip_VC VARCHAR(10) COLLATE NOCASE,
    Contact_VC VARCHAR(50) COLLATE NOCASE,
    Phone_VC VARCHAR(25) COLLATE NOCASE,
    Shipper_ID INT
);
CREATE TABLE UFD_USPS_T (
    Company_ID INT PRIMARY KEY,
    Electronic_RR_With_Certified_BT BIT
);
CREATE TABLE UFD_Setups_T (
    Company_ID INT PRIMARY KEY,
    Use_Certified_Form_NRR_BT BIT
);
