-- Enhanced DBI: the action types (1 select, 2 insert, 3 update, 4 script, as CInherits.ActionType).
CREATE TABLE DI_Actions_T (
    Action_ID INTEGER PRIMARY KEY,
    Action_Desc_VC VARCHAR(50) COLLATE NOCASE,
    Action_Details_VC VARCHAR(255) COLLATE NOCASE
);
