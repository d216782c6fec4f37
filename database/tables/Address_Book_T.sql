-- Ship-to addresses of the address book (sp_Update_Address).
CREATE TABLE Address_Book_T (
    Ship_To_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Ship_To_Number_VC VARCHAR(30) COLLATE NOCASE,
    Ship_To_Name_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_Address_1_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_Address_2_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_Address_3_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_City_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_State_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_Zip_Code_VC VARCHAR(10) COLLATE NOCASE,
    Ship_To_Attn_Name_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_Country_VC VARCHAR(50) COLLATE NOCASE,
    Ship_To_Residential_Flag_BT BIT,
    Order_Download_Flag_BT BIT,
    Ship_To_Phone_VC VARCHAR(25) COLLATE NOCASE,
    Ship_To_Phone_Ext_VC VARCHAR(25) COLLATE NOCASE,
    Ship_To_Fax_Number_VC VARCHAR(25) COLLATE NOCASE,
    Ship_To_Tax_ID_VC VARCHAR(15) COLLATE NOCASE,
    Company_ID INT,
    Available_To_Name_VC VARCHAR(50) COLLATE NOCASE
);
