-- Quaritra (PDM) in the CAMMAN database that PluginDllQuaritra (046) writes its records into, the split layout
-- (DATA, ELECTRODE, EXTRA, NEST) of 036_PluginExeTrumpfCamSap/Template/NcData43.sql, applied after it:
--   sqlite3 FILE < 001_Camman/Template/NcData10.sql && sqlite3 FILE < 036_PluginExeTrumpfCamSap/Template/NcData43.sql
--   sqlite3 FILE < 046_PluginDllQuaritra/Template/Quaritra.sql
-- Transfer: the PDM's export table that PluginExeQuaritraSim (004) fills and PluginDllQuaritra (046) imports.

CREATE TABLE IF NOT EXISTS Transfer (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  GruppeID GUID,
  PDMID VARCHAR(14) COLLATE NOCASE,
  Objekt VARCHAR(250) COLLATE NOCASE,
  Version VARCHAR(2) COLLATE NOCASE,
  Modus SMALLINT,
  Name VARCHAR(50) COLLATE NOCASE,
  GruppeUebertragen BIT DEFAULT 0,
  CammanID VARCHAR(225) COLLATE NOCASE,
  PepsKonturNummer INT,
  PepsKonturOben VARCHAR(255) COLLATE NOCASE,
  PepsKonturUnten VARCHAR(255) COLLATE NOCASE,
  PepsParameter VARCHAR(255) COLLATE NOCASE,
  Stepdatei VARCHAR(255) COLLATE NOCASE,
  DatumExport DATETIME,
  DatumImport DATETIME
);

