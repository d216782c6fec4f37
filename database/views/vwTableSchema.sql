-- The columns of every table and view of this database (SQLite's table_info).
CREATE VIEW vwTableSchema AS
SELECT m.name AS TableName, p.name AS ColumnName, p.type AS ColumnType
FROM sqlite_master m JOIN pragma_table_info(m.name) p
WHERE m.type IN ('table', 'view');
