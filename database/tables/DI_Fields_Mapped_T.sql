-- Enhanced DBI: column mappings of an action. For a select the From side is the shipping program's
-- field and the To side the outside column; for an insert or update From is this database and To the outside one.
CREATE TABLE DI_Fields_Mapped_T (
    FM_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AA_ID INT,
    FM_From_Table_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    FM_From_Field_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    FM_From_Type_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    FM_To_Table_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    FM_To_Field_VC VARCHAR(100) COLLATE NOCASE DEFAULT '',
    FM_To_Type_VC VARCHAR(50) COLLATE NOCASE DEFAULT '',
    FM_Map_Type_IN INT DEFAULT 0
);
