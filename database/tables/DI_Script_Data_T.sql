-- Enhanced DBI: the fixed class text of each script type (Script_ID as CScripting.ScriptType); '^' separates lines.
CREATE TABLE DI_Script_Data_T (
    Script_ID INTEGER PRIMARY KEY,
    Script_Class_Static_Imports_VC VARCHAR(500) COLLATE NOCASE DEFAULT '',
    Script_Class_Name_VC VARCHAR(255) COLLATE NOCASE,
    Script_Class_Implements_VC VARCHAR(255) COLLATE NOCASE,
    Script_Public_Method_Name_VC VARCHAR(500) COLLATE NOCASE,
    Script_End_Method_VC VARCHAR(50) COLLATE NOCASE
);
