-- Enhanced DBI: the actions of a profile, each on one connection.
CREATE TABLE DI_Assigned_Actions_T (
    AA_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Action_ID INT,
    Connection_ID INT,
    Profile_ID INT
);
