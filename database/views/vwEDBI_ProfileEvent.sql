-- Enhanced DBI: profiles with the name of their event.
CREATE VIEW vwEDBI_ProfileEvent AS
SELECT p.Profile_ID, p.Profile_Name_VC, p.Profile_Desc_VC, p.Event_ID, p.Active_BT, e.Event_Prompt_Name_VC, e.Event_Prompt_Desc_VC
FROM DI_Profiles_T p JOIN DI_Events_T e ON e.Event_ID = p.Event_ID;
