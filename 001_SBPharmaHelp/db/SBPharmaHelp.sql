-- Tables of the SteriBase database that clsPharmaHelp.CreateJobFiles reads (only the columns its
-- SELECT uses), as a SQLite script for the OleDb stand-in (stubs/OleDb).
-- Build a database: sqlite3 SBPharmaHelp.db < SBPharmaHelp.sql
CREATE TABLE Units (
    UnitID INTEGER PRIMARY KEY,
    f DOUBLE,              -- factor to the unit's master unit
    UnitMaster INTEGER     -- 1: the unit converts to mg
);
CREATE TABLE ST (
    STID INTEGER PRIMARY KEY   -- substance; STID < 1 is a pseudo substance
);
CREATE TABLE Zub (
    ZubID INTEGER PRIMARY KEY  -- preparation
);
CREATE TABLE ZubDet (
    ZubDetID INTEGER PRIMARY KEY,
    ZubMixID INTEGER NOT NULL, -- order
    ZubID INTEGER NOT NULL REFERENCES Zub (ZubID),
    STID INTEGER NOT NULL REFERENCES ST (STID),
    DosAbs DOUBLE,
    DosUnit INTEGER NOT NULL REFERENCES Units (UnitID),
    VolUnit INTEGER NOT NULL REFERENCES Units (UnitID),
    VolGesAnf DOUBLE,
    VolGesAbw DOUBLE,
    ApplB VARCHAR(50),
    ApplZbhID VARCHAR(50),
    ApplDat DATETIME,          -- production date
    STHerstPref VARCHAR(50)
);
