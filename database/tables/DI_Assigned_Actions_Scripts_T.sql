-- Enhanced DBI: the action script (IData) or execute-and-forget script (IExecute) of an assigned action.
CREATE TABLE DI_Assigned_Actions_Scripts_T (
    AS_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AA_ID INT,
    AS_Imports_TX TEXT DEFAULT '',
    AS_Main_Method_TX TEXT DEFAULT '',
    AS_Supporting_Methods_TX TEXT DEFAULT ''
);
