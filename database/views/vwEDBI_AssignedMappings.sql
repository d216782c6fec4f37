-- Enhanced DBI: the column mappings of each assigned action.
CREATE VIEW vwEDBI_AssignedMappings AS
SELECT fm.*, aa.Profile_ID, aa.Action_ID
FROM DI_Fields_Mapped_T fm JOIN DI_Assigned_Actions_T aa ON aa.AA_ID = fm.AA_ID;
