-- Enhanced DBI: the mapped columns of an action with their column script and its script type's class text.
CREATE VIEW vwEDBI_FieldsMappedToAction AS
SELECT fm.*, cs.Script_ID, cs.CS_Imports_TX, cs.CS_Main_Method_TX, cs.CS_Supporting_Methods_TX,
       sd.Script_Class_Name_VC, sd.Script_Class_Implements_VC, sd.Script_Public_Method_Name_VC, sd.Script_End_Method_VC
FROM DI_Fields_Mapped_T fm
LEFT JOIN DI_Column_Scripts_T cs ON cs.FM_ID = fm.FM_ID
LEFT JOIN DI_Script_Data_T sd ON sd.Script_ID = cs.Script_ID;
