-- Enhanced DBI: the value translations of the mapped columns of an action.
CREATE VIEW vwEDBI_FieldsMappedColumnTranslations AS
SELECT fm.FM_ID, fm.AA_ID, fm.FM_From_Table_VC, fm.FM_From_Field_VC, fm.FM_From_Type_VC, fm.FM_To_Table_VC, fm.FM_To_Field_VC, fm.FM_To_Type_VC,
       ct.CT_MCM_Value_VC, ct.CT_MCM_Display_Value_VC, ct.CT_Server_Value_VC
FROM DI_Fields_Mapped_T fm JOIN DI_Column_Translations_T ct ON ct.FM_ID = fm.FM_ID;
