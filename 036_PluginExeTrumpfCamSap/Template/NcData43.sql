-- Database of PluginExeTrumpfCamSap (settings DcCnn; its default is an SQL Server database of this form): the
-- records kept in the tables DATA, ELECTRODE, EXTRA and NEST, with NCDATA the view over them (CAMMAN schema 4.3);
-- a record inserted into NCDATA goes into all four (with their defaults), a record updated or deleted there is
-- updated or deleted in all four (an update writes the record's row into each of them).
-- Applied after the standard schema it turns the standard database into this form:
--   sqlite3 FILE < 001_Camman/Template/NcData10.sql && sqlite3 FILE < 036_PluginExeTrumpfCamSap/Template/NcData43.sql

DROP TABLE NCDATA;

CREATE TABLE DATA (
  Filename VARCHAR(225) COLLATE NOCASE NOT NULL,
  Adresstext VARCHAR(255) COLLATE NOCASE,
  DataArchive SMALLINT DEFAULT 0,
  Author VARCHAR(50) COLLATE NOCASE,
  DataComment TEXT COLLATE NOCASE,
  CreateDate DATETIME,
  DncDate DATETIME,
  DrawingDate DATETIME,
  DrawingNumber VARCHAR(50) COLLATE NOCASE,
  LastEditDate DATETIME,
  Machine VARCHAR(100) COLLATE NOCASE,
  MachineSet VARCHAR(10) COLLATE NOCASE,
  MachineSetMax VARCHAR(10) COLLATE NOCASE,
  Material VARCHAR(50) COLLATE NOCASE,
  MaterialFormat VARCHAR(50) COLLATE NOCASE,
  MaterialThickness DOUBLE,
  Name VARCHAR(100) COLLATE NOCASE,
  OrderNumber VARCHAR(50) COLLATE NOCASE,
  PartNumber VARCHAR(50) COLLATE NOCASE,
  Programmer VARCHAR(50) COLLATE NOCASE,
  ProgramNumber VARCHAR(255) COLLATE NOCASE,
  ProjectName VARCHAR(255) COLLATE NOCASE,
  ProjectNumber VARCHAR(255) COLLATE NOCASE,
  Quantity VARCHAR(10) COLLATE NOCASE,
  Released SMALLINT DEFAULT 0,
  Validuntil DATETIME,
  Version SMALLINT,
  DataType SMALLINT DEFAULT 0,
  PRIMARY KEY (Filename)
);

CREATE TABLE ELECTRODE (
  Filename VARCHAR(225) COLLATE NOCASE NOT NULL,
  ElecRefFilename VARCHAR(225) COLLATE NOCASE,
  ElecPosition VARCHAR(50) COLLATE NOCASE,
  ElecDepth VARCHAR(50) COLLATE NOCASE,
  ElecId VARCHAR(50) COLLATE NOCASE,
  ElecNegOffset VARCHAR(50) COLLATE NOCASE,
  ElecMeasuredata VARCHAR(255) COLLATE NOCASE,
  ElecDimension VARCHAR(50) COLLATE NOCASE,
  ElecHoldername VARCHAR(50) COLLATE NOCASE,
  ElecProgram VARCHAR(255) COLLATE NOCASE,
  ElecFamily VARCHAR(50) COLLATE NOCASE,
  ElecMaterial VARCHAR(50) COLLATE NOCASE,
  ElecShape VARCHAR(50) COLLATE NOCASE,
  ElecType VARCHAR(50) COLLATE NOCASE,
  ElecQuality VARCHAR(50) COLLATE NOCASE,
  ElecPriorityPart INT,
  ElecPriority INT,
  ElecVirtualname VARCHAR(50) COLLATE NOCASE,
  ElecStartplane DOUBLE DEFAULT 0,
  ElecEndplane DOUBLE DEFAULT 0,
  ElecStartEndHeight DOUBLE DEFAULT 0,
  ElecTranslMode VARCHAR(50) COLLATE NOCASE,
  ElecFurtherPos TEXT COLLATE NOCASE,
  PRIMARY KEY (Filename)
);

CREATE TABLE EXTRA (
  Filename VARCHAR(225) COLLATE NOCASE NOT NULL,
  Text01 VARCHAR(50) COLLATE NOCASE,
  Text02 VARCHAR(50) COLLATE NOCASE,
  Text03 VARCHAR(50) COLLATE NOCASE,
  Text04 VARCHAR(50) COLLATE NOCASE,
  Text05 VARCHAR(50) COLLATE NOCASE,
  Text06 VARCHAR(255) COLLATE NOCASE,
  Text07 VARCHAR(255) COLLATE NOCASE,
  Text08 VARCHAR(255) COLLATE NOCASE,
  Text09 VARCHAR(255) COLLATE NOCASE,
  Text10 VARCHAR(255) COLLATE NOCASE,
  Long01 INT DEFAULT 0,
  Long02 INT DEFAULT 0,
  Long03 INT DEFAULT 0,
  Long04 INT DEFAULT 0,
  Long05 INT DEFAULT 0,
  Double01 DOUBLE DEFAULT 0,
  Double02 DOUBLE DEFAULT 0,
  Double03 DOUBLE DEFAULT 0,
  Double04 DOUBLE DEFAULT 0,
  Double05 DOUBLE DEFAULT 0,
  Date01 DATETIME,
  Date02 DATETIME,
  Date03 DATETIME,
  Date04 DATETIME,
  Date05 DATETIME,
  Integer01 SMALLINT DEFAULT 0,
  Integer02 SMALLINT DEFAULT 0,
  Integer03 SMALLINT DEFAULT 0,
  Integer04 SMALLINT DEFAULT 0,
  Integer05 SMALLINT DEFAULT 0,
  Memo01 TEXT COLLATE NOCASE,
  Memo02 TEXT COLLATE NOCASE,
  Memo03 TEXT COLLATE NOCASE,
  Memo04 TEXT COLLATE NOCASE,
  Memo05 TEXT COLLATE NOCASE,
  PRIMARY KEY (Filename)
);

CREATE TABLE NEST (
  Filename VARCHAR(225) COLLATE NOCASE NOT NULL,
  NestMode VARCHAR(1) COLLATE NOCASE,
  NestRotation SMALLINT DEFAULT 0,
  NestOffset DOUBLE DEFAULT 0,
  NestPartdistance DOUBLE DEFAULT 0,
  NestComment TEXT COLLATE NOCASE,
  NestStatus SMALLINT DEFAULT 0,
  NestShtType SMALLINT DEFAULT 0,
  NestShtCount INT DEFAULT 0,
  NestPrgCount INT DEFAULT 0,
  NestPrgProCount INT DEFAULT 0,
  PRIMARY KEY (Filename)
);

CREATE VIEW NCDATA AS
  SELECT * FROM DATA LEFT JOIN ELECTRODE USING (Filename) LEFT JOIN EXTRA USING (Filename) LEFT JOIN NEST USING (Filename);
CREATE TRIGGER NCDATA_DELETE INSTEAD OF DELETE ON NCDATA BEGIN
  DELETE FROM DATA WHERE Filename = OLD.Filename;
  DELETE FROM ELECTRODE WHERE Filename = OLD.Filename;
  DELETE FROM EXTRA WHERE Filename = OLD.Filename;
  DELETE FROM NEST WHERE Filename = OLD.Filename;
END;
CREATE TRIGGER NCDATA_INSERT INSTEAD OF INSERT ON NCDATA BEGIN
  INSERT INTO DATA VALUES (
    NEW.Filename, NEW.Adresstext, COALESCE(NEW.DataArchive, 0), NEW.Author, NEW.DataComment, NEW.CreateDate,
    NEW.DncDate, NEW.DrawingDate, NEW.DrawingNumber, NEW.LastEditDate, NEW.Machine, NEW.MachineSet, NEW.MachineSetMax,
    NEW.Material, NEW.MaterialFormat, NEW.MaterialThickness, NEW.Name, NEW.OrderNumber, NEW.PartNumber,
    NEW.Programmer, NEW.ProgramNumber, NEW.ProjectName, NEW.ProjectNumber, NEW.Quantity, COALESCE(NEW.Released, 0),
    NEW.Validuntil, NEW.Version, COALESCE(NEW.DataType, 0));
  INSERT INTO ELECTRODE VALUES (
    NEW.Filename, NEW.ElecRefFilename, NEW.ElecPosition, NEW.ElecDepth, NEW.ElecId, NEW.ElecNegOffset,
    NEW.ElecMeasuredata, NEW.ElecDimension, NEW.ElecHoldername, NEW.ElecProgram, NEW.ElecFamily, NEW.ElecMaterial,
    NEW.ElecShape, NEW.ElecType, NEW.ElecQuality, NEW.ElecPriorityPart, NEW.ElecPriority, NEW.ElecVirtualname,
    COALESCE(NEW.ElecStartplane, 0), COALESCE(NEW.ElecEndplane, 0), COALESCE(NEW.ElecStartEndHeight, 0),
    NEW.ElecTranslMode, NEW.ElecFurtherPos);
  INSERT INTO EXTRA VALUES (
    NEW.Filename, NEW.Text01, NEW.Text02, NEW.Text03, NEW.Text04, NEW.Text05, NEW.Text06, NEW.Text07, NEW.Text08,
    NEW.Text09, NEW.Text10, COALESCE(NEW.Long01, 0), COALESCE(NEW.Long02, 0), COALESCE(NEW.Long03, 0),
    COALESCE(NEW.Long04, 0), COALESCE(NEW.Long05, 0), COALESCE(NEW.Double01, 0), COALESCE(NEW.Double02, 0),
    COALESCE(NEW.Double03, 0), COALESCE(NEW.Double04, 0), COALESCE(NEW.Double05, 0), NEW.Date01, NEW.Date02,
    NEW.Date03, NEW.Date04, NEW.Date05, COALESCE(NEW.Integer01, 0), COALESCE(NEW.Integer02, 0),
    COALESCE(NEW.Integer03, 0), COALESCE(NEW.Integer04, 0), COALESCE(NEW.Integer05, 0), NEW.Memo01, NEW.Memo02,
    NEW.Memo03, NEW.Memo04, NEW.Memo05);
  INSERT INTO NEST VALUES (
    NEW.Filename, NEW.NestMode, COALESCE(NEW.NestRotation, 0), COALESCE(NEW.NestOffset, 0),
    COALESCE(NEW.NestPartdistance, 0), NEW.NestComment, COALESCE(NEW.NestStatus, 0), COALESCE(NEW.NestShtType, 0),
    COALESCE(NEW.NestShtCount, 0), COALESCE(NEW.NestPrgCount, 0), COALESCE(NEW.NestPrgProCount, 0));
END;
CREATE TRIGGER NCDATA_UPDATE INSTEAD OF UPDATE ON NCDATA BEGIN
  DELETE FROM NCDATA WHERE Filename = OLD.Filename;
  INSERT INTO NCDATA VALUES (
    NEW.Filename, NEW.Adresstext, NEW.DataArchive, NEW.Author, NEW.DataComment, NEW.CreateDate, NEW.DncDate,
    NEW.DrawingDate, NEW.DrawingNumber, NEW.LastEditDate, NEW.Machine, NEW.MachineSet, NEW.MachineSetMax,
    NEW.Material, NEW.MaterialFormat, NEW.MaterialThickness, NEW.Name, NEW.OrderNumber, NEW.PartNumber,
    NEW.Programmer, NEW.ProgramNumber, NEW.ProjectName, NEW.ProjectNumber, NEW.Quantity, NEW.Released, NEW.Validuntil,
    NEW.Version, NEW.DataType, NEW.ElecRefFilename, NEW.ElecPosition, NEW.ElecDepth, NEW.ElecId, NEW.ElecNegOffset,
    NEW.ElecMeasuredata, NEW.ElecDimension, NEW.ElecHoldername, NEW.ElecProgram, NEW.ElecFamily, NEW.ElecMaterial,
    NEW.ElecShape, NEW.ElecType, NEW.ElecQuality, NEW.ElecPriorityPart, NEW.ElecPriority, NEW.ElecVirtualname,
    NEW.ElecStartplane, NEW.ElecEndplane, NEW.ElecStartEndHeight, NEW.ElecTranslMode, NEW.ElecFurtherPos, NEW.Text01,
    NEW.Text02, NEW.Text03, NEW.Text04, NEW.Text05, NEW.Text06, NEW.Text07, NEW.Text08, NEW.Text09, NEW.Text10,
    NEW.Long01, NEW.Long02, NEW.Long03, NEW.Long04, NEW.Long05, NEW.Double01, NEW.Double02, NEW.Double03,
    NEW.Double04, NEW.Double05, NEW.Date01, NEW.Date02, NEW.Date03, NEW.Date04, NEW.Date05, NEW.Integer01,
    NEW.Integer02, NEW.Integer03, NEW.Integer04, NEW.Integer05, NEW.Memo01, NEW.Memo02, NEW.Memo03, NEW.Memo04,
    NEW.Memo05, NEW.NestMode, NEW.NestRotation, NEW.NestOffset, NEW.NestPartdistance, NEW.NestComment, NEW.NestStatus,
    NEW.NestShtType, NEW.NestShtCount, NEW.NestPrgCount, NEW.NestPrgProCount);
END;
