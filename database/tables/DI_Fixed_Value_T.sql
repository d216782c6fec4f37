-- Enhanced DBI: a fixed value given to a mapped column instead of a read one.
CREATE TABLE DI_Fixed_Value_T (
    FV_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    FM_ID INT,
    FV_Value_VC TEXT
);
