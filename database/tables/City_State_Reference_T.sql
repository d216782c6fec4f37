-- City and state of each five-digit ZIP code.
CREATE TABLE City_State_Reference_T (
    Zip_Code_VC VARCHAR(5) COLLATE NOCASE,
    City_Name_VC VARCHAR(50) COLLATE NOCASE,
    State_VC VARCHAR(2) COLLATE NOCASE
);
