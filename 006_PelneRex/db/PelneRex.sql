-- PelneRex: schema of the tables that import, value translation and export use
-- (SQLite form of the receiver database; the parts reach it through the OleDb stand-in).
-- Build a database file: sqlite3 PelneRex.db < PelneRex.sql

-- External applications and systems (ExtSysID 0 = application level)
CREATE TABLE Ext_Appl (
    ExtApplID INT NOT NULL PRIMARY KEY,
    ExtApplBez VARCHAR(100)
);

CREATE TABLE Ext_Sys (
    ExtSysID INT NOT NULL PRIMARY KEY,
    ExtApplID INT NOT NULL REFERENCES Ext_Appl (ExtApplID),
    ExtSysBez VARCHAR(100),
    Active BIT NOT NULL DEFAULT 1,
    ExtSysParamXML TEXT
);

-- Value translation contexts: which internal table/field a context translates
CREATE TABLE DTransContextDfn (
    ContextID INT NOT NULL PRIMARY KEY,
    ContextName VARCHAR(100),
    IntTblName VARCHAR(64) NOT NULL,
    IntFldName VARCHAR(64) NOT NULL,
    IntValBDTID INT NOT NULL DEFAULT 0
);

-- Value translations (mappings) external ID <-> internal ID
CREATE TABLE DTransVal (
    DTValID INTEGER PRIMARY KEY AUTOINCREMENT,
    ExtApplID INT NOT NULL,
    ExtSysID INT NOT NULL,
    ContextID INT NOT NULL,
    ExtID VARCHAR(255),
    ExtName VARCHAR(255),
    IntID VARCHAR(255),
    IntName VARCHAR(255),
    Rem VARCHAR(255),
    InsDate DATETIME DEFAULT CURRENT_TIMESTAMP,
    ChangeDate DATETIME
);

-- Replacements of sender IDs before translation
CREATE TABLE DTransReplVal (
    DTReplValID INTEGER PRIMARY KEY AUTOINCREMENT,
    ExtSysID INT NOT NULL,
    ContextID INT NOT NULL,
    ExtIDToBeReplVal VARCHAR(255),
    ExtIDReplByVal VARCHAR(255),
    Active BIT NOT NULL DEFAULT 1
);

-- Receiver / source table of the small import and export definitions
CREATE TABLE Artikel (
    ArtID INTEGER PRIMARY KEY AUTOINCREMENT,
    ArtNr VARCHAR(20),
    ArtName VARCHAR(100) NOT NULL,
    Preis DOUBLE
);

INSERT INTO Ext_Appl (ExtApplID, ExtApplBez) VALUES (1, 'PelneRex');
INSERT INTO Ext_Appl (ExtApplID, ExtApplBez) VALUES (2, 'Partner');
INSERT INTO Ext_Sys (ExtSysID, ExtApplID, ExtSysBez, Active, ExtSysParamXML) VALUES (1, 1, 'Eigenes System', 1, NULL);
INSERT INTO Ext_Sys (ExtSysID, ExtApplID, ExtSysBez, Active, ExtSysParamXML) VALUES (2, 2, 'Partner-System', 1,
    '<ExtSysParam><Import><ImpDfn><Theme><Name>Artikel</Name><ImpDfnFilePath>006_PelneRex/db/PelneRex.ImpDfn.xml</ImpDfnFilePath></Theme></ImpDfn></Import></ExtSysParam>');
INSERT INTO DTransContextDfn (ContextID, ContextName, IntTblName, IntFldName, IntValBDTID) VALUES (1, 'Artikel', 'Artikel', 'ArtID', 1);
INSERT INTO Artikel (ArtNr, ArtName, Preis) VALUES ('A-100', 'Schere', 9.9);
INSERT INTO Artikel (ArtNr, ArtName, Preis) VALUES ('A-101', 'Klemme', 4.25);
