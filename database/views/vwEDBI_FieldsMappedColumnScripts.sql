-- Enhanced DBI: mapped columns that have a column script.
CREATE VIEW vwEDBI_FieldsMappedColumnScripts AS
SELECT fm.FM_ID, fm.AA_ID, fm.FM_From_Field_VC, fm.FM_To_Field_VC, cs.Script_ID, cs.CS_Imports_TX, cs.CS_Main_Method_TX, cs.CS_Supporting_Methods_TX
FROM DI_Fields_Mapped_T fm JOIN DI_Column_Scripts_T cs ON cs.FM_ID = fm.FM_ID;
