-- Database of PluginExeMelneTec (settings DcCnn and DcCnnExtern, default Sample\Db\Auftragsplanung.mdb): the records in
-- the split form of 036_PluginExeTrumpfCamSap/Template/NcData43.sql, and the customer addresses in the table Company
-- (its columns are the address fields of the Excel dialog, searched by the setting ColumnExternal, edited in dlgCustomer).
--   sqlite3 FILE < 001_Camman/Template/NcData10.sql && sqlite3 FILE < 036_PluginExeTrumpfCamSap/Template/NcData43.sql
--   && sqlite3 FILE < 045_PluginExeMelneTec/Template/Auftragsplanung.sql

CREATE TABLE Company (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  CompanyName VARCHAR(255) COLLATE NOCASE,
  Department VARCHAR(255) COLLATE NOCASE,
  Office VARCHAR(255) COLLATE NOCASE,
  Accounts VARCHAR(255) COLLATE NOCASE,
  Name VARCHAR(255) COLLATE NOCASE,
  StreetAddress VARCHAR(255) COLLATE NOCASE,
  PostalCode VARCHAR(50) COLLATE NOCASE,
  City VARCHAR(255) COLLATE NOCASE,
  TelephoneNumber VARCHAR(100) COLLATE NOCASE
);
