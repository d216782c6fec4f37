-- The shipping program's fields that integrations map: their tables for import and export, the
-- event they belong to and the 'search by' name a lookup names them with.
CREATE TABLE ODBC_MCM_Column_Names_T (
    Column_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Event_ID INT,
    MCM_Table_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    MCM_Column_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    MCM_Column_Type_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    MCM_SearchBy_Name_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    Import_Table_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Import_Column_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Export_Table_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Export_Column_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT ''
);
