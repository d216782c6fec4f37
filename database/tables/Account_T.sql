-- The accounts a shipment is charged to, at three levels (GetAcctSearchResultsSorted/Count).
CREATE TABLE Account_T (
    Acct_Level_IN INT,
    Acct_Number_VC VARCHAR(128) COLLATE NOCASE,
    Acct_Name_VC VARCHAR(50) COLLATE NOCASE
);
