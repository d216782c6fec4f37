-- The original DBI's data sources (before Enhanced DBI); DS_Active_BT marks one in use.
CREATE TABLE ODBC_Data_Source_Info_T (
    DS_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    DS_Name_VC VARCHAR(100) COLLATE NOCASE,
    DS_Active_BT BIT DEFAULT 0
);
