-- Enhanced DBI seed: events, action types, script class text, the outside ODBC data source (DSN
-- EDBISample, a PostgreSQL database with tables accounts and customers), and three profiles:
--   1 Account Lookup (event 4, active): selects accounts by number or name, with a column script
--     on the name and a translation of the status;
--   2 Address Lookup (event 3, inactive);
--   3 Address Book Export (event 5, active): inserts an address-book row into customers, updates
--     its name there, and runs an execute-and-forget script.
INSERT INTO DI_Events_T (Event_ID, Event_Prompt_Name_VC, Event_Prompt_Desc_VC) VALUES (3, 'Address Book Lookup', 'Looks up ship-to addresses');
INSERT INTO DI_Events_T (Event_ID, Event_Prompt_Name_VC, Event_Prompt_Desc_VC) VALUES (4, 'Account Lookup', 'Looks up accounts');
INSERT INTO DI_Events_T (Event_ID, Event_Prompt_Name_VC, Event_Prompt_Desc_VC) VALUES (5, 'Address Book Export', 'Writes ship-to addresses out');
INSERT INTO DI_Actions_T (Action_ID, Action_Desc_VC, Action_Details_VC) VALUES (1, 'DB Select', 'Reads records from the data source');
INSERT INTO DI_Actions_T (Action_ID, Action_Desc_VC, Action_Details_VC) VALUES (2, 'DB Insert', 'Writes new records to the data source');
INSERT INTO DI_Actions_T (Action_ID, Action_Desc_VC, Action_Details_VC) VALUES (3, 'DB Update', 'Updates records in the data source');
INSERT INTO DI_Actions_T (Action_ID, Action_Desc_VC, Action_Details_VC) VALUES (4, 'Script', 'Runs a script');
INSERT INTO DI_Script_Data_T VALUES (1, '', 'Public Class EDBIColumnScript', 'Implements Interfaces.CInterfaces.IColumn',
  'Public Function ReturnColumnValue(ByVal value As Object) As Object Implements Interfaces.CInterfaces.IColumn.ReturnColumnValue', 'End Function');
INSERT INTO DI_Script_Data_T VALUES (2, 'Imports System^Imports System.Data', 'Public Class EDBIActionScript', 'Implements Interfaces.CInterfaces.IData',
  'Public Sub ModifyData(ByRef data As DataTable) Implements Interfaces.CInterfaces.IData.ModifyData', 'End Sub');
INSERT INTO DI_Script_Data_T VALUES (3, 'Imports System', 'Public Class EDBIExecuteScript', 'Implements Interfaces.CInterfaces.IExecute',
  'Public Sub ExecuteAndForget() Implements Interfaces.CInterfaces.IExecute.ExecuteAndForget', 'End Sub');
INSERT INTO DI_Display_Map_Names_T VALUES (1, 'Accounts');
INSERT INTO DI_Display_Map_Names_T VALUES (2, 'Ship To');
INSERT INTO DI_MCM_Pull_Mapping_T (Event_ID, Map_Table_VC, Map_View_VC) VALUES (4, 'Accounts', 'Account_T');
INSERT INTO DI_MCM_Pull_Mapping_T (Event_ID, Map_Table_VC, Map_View_VC) VALUES (3, 'Ship To', 'Address_Book_T');
INSERT INTO ODBC_MCM_Column_Names_T (Column_ID, Event_ID, MCM_Table_Name_VC, MCM_Column_Name_VC, MCM_Column_Type_VC, MCM_SearchBy_Name_VC) VALUES (1, 4, 'Accounts', 'Account Number', 'String', 'Number');
INSERT INTO ODBC_MCM_Column_Names_T (Column_ID, Event_ID, MCM_Table_Name_VC, MCM_Column_Name_VC, MCM_Column_Type_VC, MCM_SearchBy_Name_VC) VALUES (2, 4, 'Accounts', 'Account Name', 'String', 'Name');
INSERT INTO ODBC_MCM_Column_Names_T (Column_ID, Event_ID, MCM_Table_Name_VC, MCM_Column_Name_VC, MCM_Column_Type_VC, MCM_SearchBy_Name_VC) VALUES (3, 4, 'Accounts', 'Account Level', 'Integer', 'Level');
INSERT INTO ODBC_MCM_Column_Names_T (Column_ID, Event_ID, MCM_Table_Name_VC, MCM_Column_Name_VC, MCM_Column_Type_VC, MCM_SearchBy_Name_VC) VALUES (4, 3, 'Ship To', 'Ship To Number', 'String', 'Number');
INSERT INTO ODBC_MCM_Column_Names_T (Column_ID, Event_ID, MCM_Table_Name_VC, MCM_Column_Name_VC, MCM_Column_Type_VC, Import_Table_Name_VC, Import_Column_Name_VC, Export_Table_Name_VC, Export_Column_Name_VC)
  VALUES (5, 3, 'Ship To', 'Residential', 'Boolean', 'Address_Book_T', 'Residential', 'Address_Book_T', 'Ship_To_Residential_Flag_BT');
INSERT INTO ODBC_Default_Values_T (Column_ID, G2_Friendly_Value_VC, G2_Internal_Value_VC) VALUES (5, 'Yes', '1');
INSERT INTO ODBC_Default_Values_T (Column_ID, G2_Friendly_Value_VC, G2_Internal_Value_VC) VALUES (5, 'No', '0');
INSERT INTO DI_Connections_T (Connection_ID, Connection_Provider_Type_IN, Connection_DSN_Name_VC, Connection_DSN_User_VC, Connection_DSN_Password_VC) VALUES (1, 2, 'EDBISample', 'edbi', 'edbi');

INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (1, 'Account Lookup', 'Accounts from the outside database', 4, 1);
INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (1, 1, 1, 1);
INSERT INTO DI_Query_T (AA_ID, SELECT_SQL_TX) VALUES (1, 'SELECT "accounts"."acct_no","accounts"."acct_name","accounts"."acct_status" FROM "accounts" WHERE @FindWhat @Matches @Key');
INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC) VALUES (1, 'accounts', 'acct_no', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC, FM_Map_Type_IN) VALUES (1, 1, 'Accounts', 'Account Number', 'String', 'accounts', 'acct_no', 'VARCHAR', 0);
INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC, FM_Map_Type_IN) VALUES (2, 1, 'Accounts', 'Account Name', 'String', 'accounts', 'acct_name', 'VARCHAR', 1);
INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC, FM_Map_Type_IN) VALUES (3, 1, 'Accounts', 'Account Status', 'String', 'accounts', 'acct_status', 'VARCHAR', 0);
INSERT INTO DI_Column_Scripts_T (FM_ID, Script_ID, CS_Imports_TX, CS_Main_Method_TX, CS_Supporting_Methods_TX) VALUES (2, 1, '', 'Return Label(value)',
  'Private Function Label(ByVal value As Object) As String
    Return value.ToString().ToUpper()
End Function');
INSERT INTO DI_Column_Translations_T (FM_ID, CT_MCM_Value_VC, CT_MCM_Display_Value_VC, CT_Server_Value_VC) VALUES (3, 'Active', 'Active', 'A');
INSERT INTO DI_Column_Translations_T (FM_ID, CT_MCM_Value_VC, CT_MCM_Display_Value_VC, CT_Server_Value_VC) VALUES (3, 'On Hold', 'On Hold', 'H');

INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (2, 'Address Lookup', 'Ship-to addresses from the outside database', 3, 0);
INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (2, 1, 1, 2);
INSERT INTO DI_Query_T (AA_ID, SELECT_SQL_TX) VALUES (2, 'SELECT "customers"."cust_no","customers"."cust_name" FROM "customers" WHERE @FindWhat @Matches @Key');
INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC) VALUES (2, 'customers', 'cust_no', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (FM_ID, AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC, FM_Map_Type_IN) VALUES (4, 2, 'Ship To', 'Ship To Number', 'String', 'customers', 'cust_no', 'VARCHAR', 0);

INSERT INTO DI_Profiles_T (Profile_ID, Profile_Name_VC, Profile_Desc_VC, Event_ID, Active_BT) VALUES (3, 'Address Book Export', 'Ship-to addresses out to the outside database', 5, 1);
INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (3, 2, 1, 3);
INSERT INTO DI_Query_T (AA_ID, SELECT_SQL_TX) VALUES (3, 'SELECT "Address_Book_T"."Ship_To_Number_VC","Address_Book_T"."Ship_To_Name_VC","Address_Book_T"."Ship_To_City_VC" FROM "Address_Book_T" WHERE @FindWhat @Matches @Key');
INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC) VALUES (3, 'Address_Book_T', 'Ship_To_Number_VC', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES (3, 'Address_Book_T', 'Ship_To_Number_VC', 'String', 'customers', 'cust_no', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES (3, 'Address_Book_T', 'Ship_To_Name_VC', 'String', 'customers', 'cust_name', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES (3, 'Address_Book_T', 'Ship_To_City_VC', 'String', 'customers', 'city', 'VARCHAR');
INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (4, 3, 1, 3);
INSERT INTO DI_Query_T (AA_ID, SELECT_SQL_TX) VALUES (4, 'SELECT "Address_Book_T"."Ship_To_Number_VC","Address_Book_T"."Ship_To_Name_VC" FROM "Address_Book_T" WHERE @FindWhat @Matches @Key');
INSERT INTO DI_Primary_Key_T (AA_ID, PK_Table_Name_VC, PK_Column_Name_VC, PK_Column_Type_VC, UK_Table_Name_VC, UK_Column_Name_VC, UK_Column_Type_VC) VALUES (4, 'Address_Book_T', 'Ship_To_Number_VC', 'VARCHAR', 'customers', 'cust_no', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES (4, 'Address_Book_T', 'Ship_To_Number_VC', 'String', 'customers', 'cust_no', 'VARCHAR');
INSERT INTO DI_Fields_Mapped_T (AA_ID, FM_From_Table_VC, FM_From_Field_VC, FM_From_Type_VC, FM_To_Table_VC, FM_To_Field_VC, FM_To_Type_VC) VALUES (4, 'Address_Book_T', 'Ship_To_Name_VC', 'String', 'customers', 'cust_name', 'VARCHAR');
INSERT INTO DI_Assigned_Actions_T (AA_ID, Action_ID, Connection_ID, Profile_ID) VALUES (5, 4, 1, 3);
INSERT INTO DI_Assigned_Actions_Scripts_T (AA_ID, AS_Imports_TX, AS_Main_Method_TX) VALUES (5, 'Imports System.IO', 'File.WriteAllText("edbi_export.txt", "exported")');
