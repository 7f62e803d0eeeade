-- Status database of PluginExeTrumpfCamNc (setting DcCnnStatus): the history of the jobs' SAP status, one row per
-- change (RNR = the job's confirmation number). Make it with: sqlite3 FILE < Status.sql

CREATE TABLE Status (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  RNR VARCHAR(50) COLLATE NOCASE NOT NULL,
  [Date] DATETIME,
  [Status] INTEGER,
  Kennung VARCHAR(50) COLLATE NOCASE
);
