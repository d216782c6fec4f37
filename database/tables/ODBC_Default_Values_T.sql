-- The values a translatable field of ODBC_MCM_Column_Names_T takes (vwODBCDefaultValues).
CREATE TABLE ODBC_Default_Values_T (
    Value_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Column_ID INT,
    G2_Friendly_Value_VC VARCHAR(100) COLLATE NOCASE,
    G2_Internal_Value_VC VARCHAR(100) COLLATE NOCASE
);
