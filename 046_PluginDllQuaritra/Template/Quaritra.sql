-- Quaritra (PDM) in the CAMMAN database, applied to the standard database after NcData10.sql:
--   sqlite3 FILE < 046_PluginDllQuaritra/Template/Quaritra.sql
-- Transfer: the PDM's export table that PluginExeQuaritraSim (004) fills and PluginDllQuaritra (046) imports.
-- DATA, ELECTRODE, EXTRA, NEST: the split layout PluginDllQuaritra writes its records into (CAMMAN schema 4.3),
-- as views over NCDATA; a row inserted into one of them is written into NCDATA, a row deleted from DATA is deleted.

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


CREATE VIEW IF NOT EXISTS DATA AS SELECT
  Filename, Adresstext, DataArchive, Author, DataComment, CreateDate, DncDate, DrawingDate, DrawingNumber,
  LastEditDate, Machine, MachineSet, MachineSetMax, Material, MaterialFormat, MaterialThickness, Name,
  OrderNumber, PartNumber, Programmer, ProgramNumber, ProjectName, ProjectNumber, Quantity, Released,
  Validuntil, Version, DataType
FROM NCDATA;

CREATE TRIGGER IF NOT EXISTS DATA_INSERT INSTEAD OF INSERT ON DATA BEGIN
  INSERT INTO NCDATA (Filename) VALUES (NEW.Filename);
  UPDATE NCDATA SET
    Adresstext = coalesce(NEW.Adresstext, Adresstext), DataArchive = coalesce(NEW.DataArchive, DataArchive),
    Author = coalesce(NEW.Author, Author), DataComment = coalesce(NEW.DataComment, DataComment),
    CreateDate = coalesce(NEW.CreateDate, CreateDate), DncDate = coalesce(NEW.DncDate, DncDate),
    DrawingDate = coalesce(NEW.DrawingDate, DrawingDate),
    DrawingNumber = coalesce(NEW.DrawingNumber, DrawingNumber),
    LastEditDate = coalesce(NEW.LastEditDate, LastEditDate), Machine = coalesce(NEW.Machine, Machine),
    MachineSet = coalesce(NEW.MachineSet, MachineSet),
    MachineSetMax = coalesce(NEW.MachineSetMax, MachineSetMax), Material = coalesce(NEW.Material, Material),
    MaterialFormat = coalesce(NEW.MaterialFormat, MaterialFormat),
    MaterialThickness = coalesce(NEW.MaterialThickness, MaterialThickness), Name = coalesce(NEW.Name, Name),
    OrderNumber = coalesce(NEW.OrderNumber, OrderNumber), PartNumber = coalesce(NEW.PartNumber, PartNumber),
    Programmer = coalesce(NEW.Programmer, Programmer),
    ProgramNumber = coalesce(NEW.ProgramNumber, ProgramNumber),
    ProjectName = coalesce(NEW.ProjectName, ProjectName),
    ProjectNumber = coalesce(NEW.ProjectNumber, ProjectNumber), Quantity = coalesce(NEW.Quantity, Quantity),
    Released = coalesce(NEW.Released, Released), Validuntil = coalesce(NEW.Validuntil, Validuntil),
    Version = coalesce(NEW.Version, Version), DataType = coalesce(NEW.DataType, DataType)
  WHERE Filename = NEW.Filename;
END;

CREATE VIEW IF NOT EXISTS ELECTRODE AS SELECT
  Filename, ElecRefFilename, ElecPosition, ElecDepth, ElecId, ElecNegOffset, ElecMeasuredata, ElecDimension,
  ElecHoldername, ElecProgram, ElecFamily, ElecMaterial, ElecShape, ElecType, ElecQuality, ElecPriorityPart,
  ElecPriority, ElecVirtualname, ElecStartplane, ElecEndplane, ElecStartEndHeight, ElecTranslMode,
  ElecFurtherPos
FROM NCDATA;

CREATE TRIGGER IF NOT EXISTS ELECTRODE_INSERT INSTEAD OF INSERT ON ELECTRODE BEGIN
  UPDATE NCDATA SET
    ElecRefFilename = coalesce(NEW.ElecRefFilename, ElecRefFilename),
    ElecPosition = coalesce(NEW.ElecPosition, ElecPosition), ElecDepth = coalesce(NEW.ElecDepth, ElecDepth),
    ElecId = coalesce(NEW.ElecId, ElecId), ElecNegOffset = coalesce(NEW.ElecNegOffset, ElecNegOffset),
    ElecMeasuredata = coalesce(NEW.ElecMeasuredata, ElecMeasuredata),
    ElecDimension = coalesce(NEW.ElecDimension, ElecDimension),
    ElecHoldername = coalesce(NEW.ElecHoldername, ElecHoldername),
    ElecProgram = coalesce(NEW.ElecProgram, ElecProgram), ElecFamily = coalesce(NEW.ElecFamily, ElecFamily),
    ElecMaterial = coalesce(NEW.ElecMaterial, ElecMaterial), ElecShape = coalesce(NEW.ElecShape, ElecShape),
    ElecType = coalesce(NEW.ElecType, ElecType), ElecQuality = coalesce(NEW.ElecQuality, ElecQuality),
    ElecPriorityPart = coalesce(NEW.ElecPriorityPart, ElecPriorityPart),
    ElecPriority = coalesce(NEW.ElecPriority, ElecPriority),
    ElecVirtualname = coalesce(NEW.ElecVirtualname, ElecVirtualname),
    ElecStartplane = coalesce(NEW.ElecStartplane, ElecStartplane),
    ElecEndplane = coalesce(NEW.ElecEndplane, ElecEndplane),
    ElecStartEndHeight = coalesce(NEW.ElecStartEndHeight, ElecStartEndHeight),
    ElecTranslMode = coalesce(NEW.ElecTranslMode, ElecTranslMode),
    ElecFurtherPos = coalesce(NEW.ElecFurtherPos, ElecFurtherPos)
  WHERE Filename = NEW.Filename;
END;

CREATE VIEW IF NOT EXISTS EXTRA AS SELECT
  Filename, Text01, Text02, Text03, Text04, Text05, Text06, Text07, Text08, Text09, Text10, Long01, Long02,
  Long03, Long04, Long05, Double01, Double02, Double03, Double04, Double05, Date01, Date02, Date03, Date04,
  Date05, Integer01, Integer02, Integer03, Integer04, Integer05, Memo01, Memo02, Memo03, Memo04, Memo05
FROM NCDATA;

CREATE TRIGGER IF NOT EXISTS EXTRA_INSERT INSTEAD OF INSERT ON EXTRA BEGIN
  UPDATE NCDATA SET
    Text01 = coalesce(NEW.Text01, Text01), Text02 = coalesce(NEW.Text02, Text02),
    Text03 = coalesce(NEW.Text03, Text03), Text04 = coalesce(NEW.Text04, Text04),
    Text05 = coalesce(NEW.Text05, Text05), Text06 = coalesce(NEW.Text06, Text06),
    Text07 = coalesce(NEW.Text07, Text07), Text08 = coalesce(NEW.Text08, Text08),
    Text09 = coalesce(NEW.Text09, Text09), Text10 = coalesce(NEW.Text10, Text10),
    Long01 = coalesce(NEW.Long01, Long01), Long02 = coalesce(NEW.Long02, Long02),
    Long03 = coalesce(NEW.Long03, Long03), Long04 = coalesce(NEW.Long04, Long04),
    Long05 = coalesce(NEW.Long05, Long05), Double01 = coalesce(NEW.Double01, Double01),
    Double02 = coalesce(NEW.Double02, Double02), Double03 = coalesce(NEW.Double03, Double03),
    Double04 = coalesce(NEW.Double04, Double04), Double05 = coalesce(NEW.Double05, Double05),
    Date01 = coalesce(NEW.Date01, Date01), Date02 = coalesce(NEW.Date02, Date02),
    Date03 = coalesce(NEW.Date03, Date03), Date04 = coalesce(NEW.Date04, Date04),
    Date05 = coalesce(NEW.Date05, Date05), Integer01 = coalesce(NEW.Integer01, Integer01),
    Integer02 = coalesce(NEW.Integer02, Integer02), Integer03 = coalesce(NEW.Integer03, Integer03),
    Integer04 = coalesce(NEW.Integer04, Integer04), Integer05 = coalesce(NEW.Integer05, Integer05),
    Memo01 = coalesce(NEW.Memo01, Memo01), Memo02 = coalesce(NEW.Memo02, Memo02),
    Memo03 = coalesce(NEW.Memo03, Memo03), Memo04 = coalesce(NEW.Memo04, Memo04),
    Memo05 = coalesce(NEW.Memo05, Memo05)
  WHERE Filename = NEW.Filename;
END;

CREATE VIEW IF NOT EXISTS NEST AS SELECT
  Filename, NestMode, NestRotation, NestOffset, NestPartdistance, NestComment, NestStatus, NestShtType,
  NestShtCount, NestPrgCount, NestPrgProCount
FROM NCDATA;

CREATE TRIGGER IF NOT EXISTS NEST_INSERT INSTEAD OF INSERT ON NEST BEGIN
  UPDATE NCDATA SET
    NestMode = coalesce(NEW.NestMode, NestMode), NestRotation = coalesce(NEW.NestRotation, NestRotation),
    NestOffset = coalesce(NEW.NestOffset, NestOffset),
    NestPartdistance = coalesce(NEW.NestPartdistance, NestPartdistance),
    NestComment = coalesce(NEW.NestComment, NestComment), NestStatus = coalesce(NEW.NestStatus, NestStatus),
    NestShtType = coalesce(NEW.NestShtType, NestShtType),
    NestShtCount = coalesce(NEW.NestShtCount, NestShtCount),
    NestPrgCount = coalesce(NEW.NestPrgCount, NestPrgCount),
    NestPrgProCount = coalesce(NEW.NestPrgProCount, NestPrgProCount)
  WHERE Filename = NEW.Filename;
END;

CREATE TRIGGER IF NOT EXISTS DATA_DELETE INSTEAD OF DELETE ON DATA BEGIN
  DELETE FROM NCDATA WHERE Filename = OLD.Filename;
END;
