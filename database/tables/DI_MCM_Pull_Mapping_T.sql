-- Enhanced DBI: the field groups (and the views holding their fields) an event can map.
CREATE TABLE DI_MCM_Pull_Mapping_T (
    Pull_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Event_ID INT,
    Map_Table_VC VARCHAR(100) COLLATE NOCASE,
    Map_View_VC VARCHAR(100) COLLATE NOCASE
);
