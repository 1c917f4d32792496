-- The company database of the Optima and SQL Server stand-ins, in SQLite: the tables and columns that Form1 names.
-- Codes and units compare without case, as under SQL Server's usual collation.
CREATE TABLE Towary (Twr_TwrId INTEGER PRIMARY KEY, Twr_Kod TEXT COLLATE NOCASE, Twr_Nazwa TEXT, Twr_Typ INTEGER DEFAULT 0,
  Twr_Produkt INTEGER DEFAULT 0, Twr_JM TEXT COLLATE NOCASE, Twr_NieAktywny INTEGER DEFAULT 0);
CREATE TABLE Magazyny (Mag_MagId INTEGER PRIMARY KEY, Mag_Symbol TEXT COLLATE NOCASE);
CREATE TABLE ProdReceptury (PdR_PdRId INTEGER PRIMARY KEY, PdR_TwrId INTEGER, PdR_Kod TEXT COLLATE NOCASE, PdR_Nazwa TEXT,
  PdR_JM TEXT, PdR_Ilosc REAL, PdR_Domyslna INTEGER);
CREATE TABLE ProdSkladniki (PdS_PdSId INTEGER PRIMARY KEY, PdS_PdRId INTEGER, PdS_TwrId INTEGER, PdS_Ilosc REAL, PdS_Jm TEXT,
  PdS_MagId INTEGER);
