-- Enhanced DBI: the key column an action searches by (PK_) and the unique key an update writes by (UK_).
CREATE TABLE DI_Primary_Key_T (
    Primary_Key_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AA_ID INT,
    PK_Table_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    PK_Column_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    PK_Column_Type_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    UK_Table_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    UK_Column_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    UK_Column_Type_VC VARCHAR(50) COLLATE NOCASE DEFAULT ''
);
