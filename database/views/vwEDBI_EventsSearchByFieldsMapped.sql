-- Enhanced DBI: the outside column that each 'search by' name of an event's fields is mapped to.
CREATE VIEW vwEDBI_EventsSearchByFieldsMapped AS
SELECT n.MCM_SearchBy_Name_VC, p.Event_ID, p.Profile_ID, aa.Action_ID, aa.AA_ID, fm.FM_ID, fm.FM_From_Field_VC, fm.FM_To_Table_VC, fm.FM_To_Field_VC, fm.FM_To_Type_VC
FROM DI_Fields_Mapped_T fm
JOIN DI_Assigned_Actions_T aa ON aa.AA_ID = fm.AA_ID
JOIN DI_Profiles_T p ON p.Profile_ID = aa.Profile_ID
JOIN ODBC_MCM_Column_Names_T n ON n.Event_ID = p.Event_ID AND n.MCM_Column_Name_VC = fm.FM_From_Field_VC
WHERE n.MCM_SearchBy_Name_VC <> '';
