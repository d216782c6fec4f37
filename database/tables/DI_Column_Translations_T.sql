-- Enhanced DBI: value translations of a mapped column (the shipping program's value <-> the outside one).
CREATE TABLE DI_Column_Translations_T (
    CT_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    FM_ID INT,
    CT_MCM_Value_VC VARCHAR(100) COLLATE NOCASE,
    CT_MCM_Display_Value_VC VARCHAR(100) COLLATE NOCASE,
    CT_Server_Value_VC VARCHAR(100) COLLATE NOCASE
);
