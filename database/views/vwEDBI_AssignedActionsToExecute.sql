-- Enhanced DBI: what CMDI needs to run each action of a profile, in the order they were assigned.
CREATE VIEW vwEDBI_AssignedActionsToExecute AS
SELECT v.*, IFNULL(q.SELECT_SQL_TX, '') AS SELECT_SQL_TX, IFNULL(q.INSERT_SQL_TX, '') AS INSERT_SQL_TX, IFNULL(q.UPDATE_SQL_TX, '') AS UPDATE_SQL_TX,
       IFNULL(k.PK_Table_Name_VC, '') AS PK_Table_Name_VC, IFNULL(k.PK_Column_Name_VC, '') AS PK_Column_Name_VC, IFNULL(k.PK_Column_Type_VC, '') AS PK_Column_Type_VC,
       IFNULL(k.UK_Table_Name_VC, '') AS UK_Table_Name_VC, IFNULL(k.UK_Column_Name_VC, '') AS UK_Column_Name_VC, IFNULL(k.UK_Column_Type_VC, '') AS UK_Column_Type_VC,
       b.BI_Option_IN
FROM vwEDBI_AssignedActions v
LEFT JOIN DI_Query_T q ON q.AA_ID = v.AA_ID
LEFT JOIN DI_Primary_Key_T k ON k.AA_ID = v.AA_ID
LEFT JOIN DI_Batch_Import_Option_T b ON b.AA_ID = v.AA_ID
ORDER BY v.AA_ID;
