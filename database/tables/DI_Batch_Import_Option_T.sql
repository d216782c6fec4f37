-- Enhanced DBI: what a batch import does with a bad record (0 abort, 1 skip).
CREATE TABLE DI_Batch_Import_Option_T (
    BI_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AA_ID INT,
    BI_Option_IN INT
);
