-- Enhanced DBI: outside data sources (provider type as CInherits.ConnectionType: 1 OLE DB, 2 ODBC, 3 SqlClient).
CREATE TABLE DI_Connections_T (
    Connection_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Connection_Provider_Type_IN INT,
    Connection_DSN_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Connection_DSN_User_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    Connection_DSN_Password_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    Connection_SQL_Name_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Connection_SQL_Catalog_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Connection_SQL_Data_Source_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    Connection_SQL_User_ID_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    Connection_SQL_Password_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    Connection_SQL_Integrated_Security_BT BIT DEFAULT 0
);
