-- Enhanced DBI: mapped columns that take a fixed value.
CREATE VIEW vwEDBI_FieldsMappedFixedValues AS
SELECT fm.FM_ID, fm.AA_ID, fm.FM_From_Table_VC, fm.FM_From_Field_VC, fm.FM_To_Table_VC, fm.FM_To_Field_VC, fv.FV_Value_VC
FROM DI_Fields_Mapped_T fm JOIN DI_Fixed_Value_T fv ON fv.FM_ID = fm.FM_ID;
