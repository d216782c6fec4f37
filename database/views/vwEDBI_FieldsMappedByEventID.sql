-- Enhanced DBI: mapped columns by profile and event.
CREATE VIEW vwEDBI_FieldsMappedByEventID AS
SELECT fm.*, aa.Action_ID, p.Profile_ID, p.Event_ID, p.Active_BT
FROM DI_Fields_Mapped_T fm
JOIN DI_Assigned_Actions_T aa ON aa.AA_ID = fm.AA_ID
JOIN DI_Profiles_T p ON p.Profile_ID = aa.Profile_ID;
