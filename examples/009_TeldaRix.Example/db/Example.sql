-- Schema and data of the example database of 009_TeldaRix. The file is a SQLite database that
-- the library opens as an Access database (DBSysEnum.MSAccess) through the OleDb stand-in.
-- The example and the tests build it with clsDataSQLTools.ExecuteSQLScript.
CREATE TABLE Kunden (
  KundenID INTEGER PRIMARY KEY AUTOINCREMENT,
  Name VARCHAR(50) NOT NULL,
  Ort VARCHAR(50) DEFAULT 'Berlin',
  Rabatt DOUBLE DEFAULT 0,
  Aktiv BIT DEFAULT 1,
  Angelegt DATETIME
);
CREATE TABLE Bestellungen (
  BestellID INTEGER PRIMARY KEY AUTOINCREMENT,
  KundenID INTEGER NOT NULL REFERENCES Kunden (KundenID),
  Datum DATETIME,
  Betrag DOUBLE DEFAULT 0,
  Bemerkung VARCHAR(255)
);
CREATE TABLE Artikel (
  PZN VARCHAR(8) NOT NULL PRIMARY KEY,
  Bezeichnung VARCHAR(100) NOT NULL,
  Preis DOUBLE
);
-- data
INSERT INTO Kunden (Name, Ort, Rabatt, Aktiv, Angelegt) VALUES ('Apotheke am Markt', 'Berlin', 2.5, 1, '2024-01-15 09:30:00');
INSERT INTO Kunden (Name, Ort, Rabatt, Aktiv, Angelegt) VALUES ('Stern-Apotheke', 'Hamburg', 0, 1, '2024-02-01 14:00:00');
INSERT INTO Kunden (Name, Ort, Rabatt, Aktiv, Angelegt) VALUES ('Linden-Apotheke', 'München', 5, 0, '2024-03-10 08:15:00');
INSERT INTO Bestellungen (KundenID, Datum, Betrag, Bemerkung) VALUES (1, '2024-04-02 10:00:00', 120.5, 'erste Lieferung');
INSERT INTO Bestellungen (KundenID, Datum, Betrag, Bemerkung) VALUES (1, '2024-05-06 11:00:00', 80, NULL);
INSERT INTO Bestellungen (KundenID, Datum, Betrag, Bemerkung) VALUES (2, '2024-05-07 12:00:00', 45.25, 'Eilauftrag; bitte anrufen');
INSERT INTO Artikel (PZN, Bezeichnung, Preis) VALUES ('01234567', 'Pflaster 10 Stück', 3.95);
INSERT INTO Artikel (PZN, Bezeichnung, Preis) VALUES ('02345678', 'Salbe 50 g', 7.5);
