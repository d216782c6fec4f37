-- Program options by number. The licence rows (3, 4, 5) are not seeded: those checks refuse here.
CREATE TABLE G2_Options_T (
    G2_Option_SI SMALLINT PRIMARY KEY,
    G2_Data_VC VARCHAR(500) COLLATE NOCASE
);
