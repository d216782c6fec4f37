-- Enhanced DBI: display names of the shipping program's field groups.
CREATE TABLE DI_Display_Map_Names_T (
    PELTETIX_Display_ID INTEGER PRIMARY KEY,
    PELTETIX_Display_Name_VC VARCHAR(100) COLLATE NOCASE
);
