-- Creates the tables of the databases besides WAESB in their plainest form (run through SMO,
-- batches split at GO): each holds its structure version.
CREATE TABLE dbo.DBInfo (DBInfoID int NOT NULL PRIMARY KEY, DBVer nvarchar(20) NULL)
GO
