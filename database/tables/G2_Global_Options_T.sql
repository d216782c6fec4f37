-- System-wide settings, one row.
CREATE TABLE G2_Global_Options_T (
    Account_Db_Interchange_BT BIT,
    USPS_Certified_Forms_Config_Type_IN INT
);
