-- Enhanced DBI: the SQL of an assigned action (@FindWhat @Matches @Key are filled in at run time).
CREATE TABLE DI_Query_T (
    Query_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    AA_ID INT,
    SELECT_SQL_TX TEXT DEFAULT '',
    INSERT_SQL_TX TEXT DEFAULT '',
    UPDATE_SQL_TX TEXT DEFAULT ''
);
