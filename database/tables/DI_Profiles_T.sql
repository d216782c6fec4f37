-- Enhanced DBI: integration profiles; one active profile per event runs.
CREATE TABLE DI_Profiles_T (
    Profile_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Profile_Name_VC VARCHAR(50) COLLATE NOCASE,
    Profile_Desc_VC VARCHAR(255) COLLATE NOCASE,
    Event_ID INT,
    Active_BT BIT DEFAULT 0
);
