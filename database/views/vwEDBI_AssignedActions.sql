-- Enhanced DBI: each assigned action with its profile, event, action type and connection.
CREATE VIEW vwEDBI_AssignedActions AS
SELECT aa.AA_ID, aa.Action_ID, aa.Connection_ID, p.Profile_ID, p.Profile_Name_VC, p.Profile_Desc_VC, p.Event_ID, p.Active_BT,
       e.Event_Prompt_Name_VC, e.Event_Prompt_Desc_VC, a.Action_Desc_VC, a.Action_Details_VC,
       c.Connection_Provider_Type_IN, c.Connection_DSN_Name_VC, c.Connection_DSN_User_VC, c.Connection_DSN_Password_VC,
       c.Connection_SQL_Name_VC, c.Connection_SQL_Catalog_VC, c.Connection_SQL_Data_Source_VC, c.Connection_SQL_User_ID_VC,
       c.Connection_SQL_Password_VC, c.Connection_SQL_Integrated_Security_BT
FROM DI_Assigned_Actions_T aa
JOIN DI_Profiles_T p ON p.Profile_ID = aa.Profile_ID
LEFT JOIN DI_Events_T e ON e.Event_ID = p.Event_ID
LEFT JOIN DI_Actions_T a ON a.Action_ID = aa.Action_ID
LEFT JOIN DI_Connections_T c ON c.Connection_ID = aa.Connection_ID;
