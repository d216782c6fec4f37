-- Enhanced DBI: the column script (IColumn) of a mapped column.
CREATE TABLE DI_Column_Scripts_T (
    CS_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    FM_ID INT,
    Script_ID INT,
    CS_Imports_TX TEXT DEFAULT '',
    CS_Main_Method_TX TEXT,
    CS_Supporting_Methods_TX TEXT DEFAULT ''
);
