-- Tables of the SteriBase database (SBDatFullPath) that 010_eRezTrans reads and writes, in the
-- plainest form its SQL runs on (a SQLite file here, opened through the OleDb stand-in).
-- Dates are kept as 'yyyy-MM-dd HH:mm:ss'.

CREATE TABLE Identifikation (
    IdentID INTEGER PRIMARY KEY,
    ApoIK INTEGER,
    IdLine1 TEXT
);

CREATE TABLE GP (
    GPID INTEGER PRIMARY KEY,
    GPName TEXT,
    GPVorname TEXT,
    GPTitel TEXT,
    GPFaName TEXT,
    Sex TEXT,
    Strasse TEXT,
    PLZ TEXT,
    Ort TEXT,
    RezAbrIK9 INTEGER
);

CREATE TABLE GPGPGr (
    GPID INTEGER NOT NULL,
    GPGrID INTEGER NOT NULL,
    PRIMARY KEY (GPID, GPGrID)
);

CREATE TABLE Stationen (
    StatID INTEGER PRIMARY KEY,
    StatBez TEXT,
    StatMaster INTEGER
);

CREATE TABLE RezTyp (
    RezTypID INTEGER PRIMARY KEY,
    RezTypBez TEXT
);

CREATE TABLE RezHead (
    RezID INTEGER PRIMARY KEY,
    RezTypID INTEGER,
    RezAbrIK INTEGER,
    eRezTransNo TEXT,
    eRezXML MEMO,
    eRezTimeStamp TEXT,
    RezDat DATETIME,
    RezPrintDat DATETIME,
    RezAbrAbgDat DATETIME,
    PatGPID INTEGER,
    PatName TEXT,
    PatGebDat DATETIME,
    PatVersNr TEXT,
    PatVersStatus TEXT,
    PatVersStatusErw TEXT,
    AsvTssEntlMgmtKz INTEGER,
    VerordGPID INTEGER,
    StatID INTEGER,
    KrKaID INTEGER,
    KrKaName TEXT,
    KVBetrStNr TEXT,
    KVArztNr TEXT,
    VKgueltBis DATETIME,
    BVG BIT NOT NULL DEFAULT 0,
    SprStBed BIT NOT NULL DEFAULT 0,
    GebFrei BIT NOT NULL DEFAULT 0,
    Sonst BIT NOT NULL DEFAULT 0,
    Noctu BIT NOT NULL DEFAULT 0
);

CREATE TABLE RezDet (
    RezDetID INTEGER PRIMARY KEY,
    RezID INTEGER NOT NULL,
    PosNo INTEGER,
    ArtBez TEXT,
    EinzelPreis DOUBLE,
    Faktor DOUBLE,
    Zuzahl DOUBLE,
    FaktorZuzahl DOUBLE
);

CREATE TABLE ZubDet (
    ZubDetID INTEGER PRIMARY KEY,
    ZubMixID INTEGER,
    STID INTEGER,
    HerstDat DATETIME,
    TermDat DATETIME
);

CREATE TABLE ZubArtDoku (
    ZubArtDokuID INTEGER PRIMARY KEY,
    ZubMixID INTEGER,
    STID INTEGER,
    ArtID INTEGER,
    ArtLagID INTEGER,
    ArtChB TEXT
);

CREATE TABLE ArtLager (
    ArtLagID INTEGER PRIMARY KEY,
    BestDetID INTEGER
);

CREATE TABLE BestDet (
    BestDetID INTEGER PRIMARY KEY,
    BestID INTEGER
);

CREATE TABLE Best (
    BestID INTEGER PRIMARY KEY,
    Lieferant INTEGER
);

CREATE TABLE Art (
    ArtID INTEGER PRIMARY KEY,
    ArtAnbiet INTEGER
);

-- The prescription types the program knows (RezTypEnum).
INSERT INTO RezTyp (RezTypID, RezTypBez) VALUES (1, 'GKV');
INSERT INTO RezTyp (RezTypID, RezTypBez) VALUES (2, 'GKV Sprechstundenbedarf');
INSERT INTO RezTyp (RezTypID, RezTypBez) VALUES (3, 'PKV');
