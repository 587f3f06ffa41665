-- Stand-in for the SQL Server built-ins that the SQL sent to webDB ("WEBDB_CONN") and dpDB
-- ("DPDB_CONN") uses and PostgreSQL lacks: GETDATE(). Loaded into webdb and dpdb before
-- src/App_Data/db/display.sql.

CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp';
