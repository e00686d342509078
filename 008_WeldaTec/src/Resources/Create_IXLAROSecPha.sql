-- Creates the tables of IXLAROSecPha in their plainest form (run through SMO, batches split at GO):
-- it holds its structure version.
USE [IXLAROSecPha]
GO
CREATE TABLE dbo.DBInfo (DBInfoID int NOT NULL PRIMARY KEY, DBVer nvarchar(20) NULL)
GO
