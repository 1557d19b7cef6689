-- The tender database ContTenders.mde as the build makes it (SQLite, read through the OleDb
-- stand-in): the current schema, so that no start-up upgrade runs, the Rates marker row, and the
-- versions the program's own start-up writes. Schedule items, contractors and newer versions are
-- made in the schedule and rates windows.
CREATE TABLE TheBigTable (Coding DOUBLE, Description TEXT(255) COLLATE NOCASE, Unit TEXT(50) COLLATE NOCASE, Rate TEXT(255) COLLATE NOCASE,
  English TEXT(255) COLLATE NOCASE, Heads TEXT(2) COLLATE NOCASE, UserInfo TEXT(255) COLLATE NOCASE, NotInc YESNO, Notes TEXT(50) COLLATE NOCASE,
  rcdCreationDate DATETIME, CodeParent DOUBLE, Mivolin TEXT(1) COLLATE NOCASE, GroupAdd INTEGER, MarkUp INTEGER,
  MarkedUpBy TEXT(20) COLLATE NOCASE, CalcMethod TEXT(2) COLLATE NOCASE, ApplyTo TEXT(1) COLLATE NOCASE,
  CONSTRAINT PrimaryKey PRIMARY KEY (Coding, Notes));
CREATE TABLE Rates (Coding DOUBLE, ContID LONG, Version LONG, Rate TEXT(255) COLLATE NOCASE, rcdCreationDate DATETIME,
  CONSTRAINT RatesPK PRIMARY KEY (Coding, ContID, Version));
CREATE TABLE Contractors (ContID INTEGER PRIMARY KEY AUTOINCREMENT, ContName TEXT(255) COLLATE NOCASE, MinThreshold INTEGER,
  Rank INTEGER, Rankings TEXT(255) COLLATE NOCASE);
CREATE TABLE TBTChanges (DD DATETIME, CodeFrom DOUBLE, CodeTo DOUBLE, DescFrom TEXT(255) COLLATE NOCASE, DescTo TEXT(255) COLLATE NOCASE,
  CONSTRAINT PrimaryKey PRIMARY KEY (DD, CodeFrom));
CREATE TABLE VersDates (Vers LONG, Descr TEXT(100) COLLATE NOCASE, DateFrom DATETIME, CONSTRAINT PrimaryKey PRIMARY KEY (Vers));
CREATE TABLE Mivolin (Vers LONG, Banding TEXT(2) COLLATE NOCASE, PC DOUBLE, CONSTRAINT MivolinPK PRIMARY KEY (Vers, Banding));
CREATE TABLE Documents (DocLabel TEXT(100) COLLATE NOCASE, DocPath TEXT(255) COLLATE NOCASE, DocIconName TEXT(15) COLLATE NOCASE,
  CONSTRAINT DocumentsPK PRIMARY KEY (DocLabel));
INSERT INTO Rates VALUES (9999999, -1, -1, NULL, '2000-01-01 12:00:00');
INSERT INTO VersDates VALUES (1, '2002/2003', '2002-09-01 00:00:00');
INSERT INTO VersDates VALUES (2, '2003/2004', '2003-09-01 00:00:00');
INSERT INTO VersDates VALUES (3, '2004/2005', '2004-09-01 00:00:00');
INSERT INTO VersDates VALUES (4, '2005/2006', '2005-09-01 00:00:00');
INSERT INTO VersDates VALUES (5, '2006/2007', '2006-09-01 00:00:00');
INSERT INTO Mivolin VALUES (0, 'Z', 0);
