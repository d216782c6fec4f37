-- Enhanced DBI: the actions assigned to the profiles of each event.
CREATE VIEW vwEDBI_ProfileActionsAssingedToEvents AS
SELECT p.Event_ID, p.Profile_ID, p.Profile_Name_VC, p.Active_BT, aa.AA_ID, aa.Action_ID, aa.Connection_ID
FROM DI_Profiles_T p JOIN DI_Assigned_Actions_T aa ON aa.Profile_ID = p.Profile_ID;
