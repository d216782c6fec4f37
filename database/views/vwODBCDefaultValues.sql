-- The values of the translatable fields, by their import and export table and column.
CREATE VIEW vwODBCDefaultValues AS
SELECT c.Column_ID, c.Import_Table_Name_VC, c.Import_Column_Name_VC, c.Export_Table_Name_VC, c.Export_Column_Name_VC,
       v.G2_Friendly_Value_VC, v.G2_Internal_Value_VC
FROM ODBC_MCM_Column_Names_T c JOIN ODBC_Default_Values_T v ON v.Column_ID = c.Column_ID;
