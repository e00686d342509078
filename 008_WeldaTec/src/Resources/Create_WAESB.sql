-- Creates the tables of the WAESB database on SQL Server (run through SMO, batches split at GO).
USE [WAESB]
GO
CREATE TABLE dbo.DBInfo (DBInfoID int NOT NULL PRIMARY KEY, DBVer nvarchar(20) NULL)
GO
CREATE TABLE dbo.DBInfoFK (DBInfoFKID int IDENTITY(1,1) NOT NULL PRIMARY KEY, FKName nvarchar(128) NOT NULL, FKTblName nvarchar(128) NOT NULL, FKColName nvarchar(128) NOT NULL, PKTblName nvarchar(128) NOT NULL, PKColName nvarchar(128) NOT NULL)
GO
CREATE TABLE dbo.Usr (UsrID int NOT NULL PRIMARY KEY, UsrShort nvarchar(20) NOT NULL, UsrName nvarchar(100) NULL, UsrActive bit NOT NULL, SqlSrvUserName nvarchar(50) NULL)
GO
CREATE TABLE dbo.SnLog (SnLogID int IDENTITY(1,1) NOT NULL PRIMARY KEY, UsrID int NOT NULL, Start datetime NOT NULL, Stop datetime NULL, IsActive bit NOT NULL, CONSTRAINT FK_SnLog_Usr FOREIGN KEY (UsrID) REFERENCES dbo.Usr (UsrID))
GO
CREATE TABLE dbo.ST (STID int NOT NULL PRIMARY KEY, STName nvarchar(100) NULL, STStdUnit int NOT NULL)
GO
CREATE TABLE dbo.UnitCalc (UnitCalcID int NOT NULL PRIMARY KEY, Usrc int NOT NULL, Udest int NOT NULL, f float NOT NULL)
GO
CREATE TABLE dbo.Zub (ZubID int IDENTITY(1,1) NOT NULL PRIMARY KEY, Patient int NOT NULL, ZubDat datetime NULL, TblSys_InsDat datetime NULL, TblSys_VN int NULL, TblSys_InsUsrNm nvarchar(50) NULL)
GO
CREATE TABLE dbo.ZubDet (ZubDetID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ZubID int NOT NULL, STID int NOT NULL, DosAbs float NULL, DosUnit int NULL, PosAnz int NULL, ZubStatID int NULL, TblSys_InsDat datetime NULL, TblSys_VN int NULL, TblSys_InsUsrNm nvarchar(50) NULL, CONSTRAINT FK_ZubDet_Zub FOREIGN KEY (ZubID) REFERENCES dbo.Zub (ZubID), CONSTRAINT FK_ZubDet_ST FOREIGN KEY (STID) REFERENCES dbo.ST (STID))
GO
CREATE TABLE dbo.PatDosHist (PatDosHistID int IDENTITY(1,1) NOT NULL PRIMARY KEY, PatID int NOT NULL, STID int NOT NULL, DosAbs float NOT NULL, UnitID int NOT NULL, HistDat datetime NOT NULL)
GO
INSERT INTO dbo.DBInfoFK (FKName, FKTblName, FKColName, PKTblName, PKColName) VALUES ('FK_SnLog_Usr', 'SnLog', 'UsrID', 'Usr', 'UsrID')
INSERT INTO dbo.DBInfoFK (FKName, FKTblName, FKColName, PKTblName, PKColName) VALUES ('FK_ZubDet_Zub', 'ZubDet', 'ZubID', 'Zub', 'ZubID')
INSERT INTO dbo.DBInfoFK (FKName, FKTblName, FKColName, PKTblName, PKColName) VALUES ('FK_ZubDet_ST', 'ZubDet', 'STID', 'ST', 'STID')
GO
