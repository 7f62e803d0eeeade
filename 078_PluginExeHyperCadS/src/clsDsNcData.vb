' Builds an in-memory ADO.NET DataSet named NcData60 with typed columns, numeric defaults,
' multi-column primary keys and foreign-key relations. The tables cover an NcData header table,
' machine settings, nesting tables, nesting configurations, file locks and three combined Nst
' tables. The parameterless constructor calls Initialize, which creates every table first and adds
' the relations last, because the relations look tables and columns up by name. Localize then sets
' column captions, and GetLstDataColumn and GetStrDataColumns turn tables or prefixed column
' groups into name lists and SQL select lists. GetTableDefs queries tables of the same names
' through a database connection and writes Visual Basic text in the same layout as Initialize's
' table blocks.
Option Explicit On

''' <summary>
''' The Serializable attribute, the protected (SerializationInfo, StreamingContext) constructor and
''' the GetObjectData override let runtime serialization formatters carry this DataSet subtype. Both
''' members hand the work to DataSet, which writes and restores the schema and the rows.
''' </summary>
<Serializable()>
Public Class clsDsNcData
  Inherits System.Data.DataSet

  ' Konstructor für serialisation (Remoting)
  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo,
                    ByVal context As System.Runtime.Serialization.StreamingContext)
    ' Schema, relations and rows are all restored from the stream by the DataSet base, and
    ' Initialize is not called. Calling it here would try to add tables whose names already exist,
    ' and DataSet rejects duplicate table names.
    MyBase.New(info, context)
  End Sub

  ' Member needs to be overridden
  <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
  Public Overloads Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
    ' Passes straight through to DataSet. The SecurityPermission attribute demands
    ' SerializationFormatter permission from callers before any serialization data is written.
    MyBase.GetObjectData(info, context)
  End Sub

  ''' <summary>
  ''' The base constructor has to run first because Initialize adds tables to MyBase.Tables. A new
  ''' instance has the full schema but no rows.
  ''' </summary>
  Public Sub New()
    'Standardkonstruktor aufrufen
    MyBase.New()
    'Initialisierungen vornehmen
    Initialize()
  End Sub

  ''' <summary>
  ''' Builds the whole schema in one pass. Each With block adds a table, adds its columns in a fixed
  ''' order, gives numeric columns a default and makes the leading columns the primary key. The Nst
  ''' tables copy columns from tables built earlier, and the relations are added last. Column order
  ''' inside a block matters because the key loops pick columns by position.
  ''' </summary>
  Private Sub Initialize()
    Try
      ' Localize puts DataSetName into every caption lookup key, so renaming the DataSet changes
      ' all of those keys.
      Me.DataSetName = "NcData60"

      'Tabelle NcData
      With MyBase.Tables.Add("NcData")
        ' MaxLength limits string values, and DataColumn throws an ArgumentException when a longer
        ' string is assigned. Every non-string column passes -1, which means no limit. Memo-like
        ' columns pass Integer.MaxValue, which is effectively unbounded.
        .Columns.Add(CreateDataColumn("Filename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("Adresstext", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("DataArchive", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Author", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("DataComment", GetType(String), MappingType.Attribute, Integer.MaxValue))
        .Columns.Add(CreateDataColumn("CreateDate", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("DncDate", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("DrawingDate", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("DrawingNumber", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("LastEditDate", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("MachineSet", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("MachineSetMax", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("Material", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("MaterialFormat", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("MaterialThickness", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Name", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("OrderNumber", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("PartNumber", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("Programmer", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ProgramNumber", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("ProjectName", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("ProjectNumber", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("Quantity", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("Released", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Validuntil", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Version", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("DataType", GetType(Short), MappingType.Attribute, -1))
        'NcData-Elektrode
        .Columns.Add(CreateDataColumn("ElecRefFilename", GetType(String), MappingType.Attribute, 225))
        ' GetLstDataColumn selects the electrode group purely by the Elec prefix of these names. A
        ' new column joins that group only if its name starts with Elec.
        .Columns.Add(CreateDataColumn("ElecPosition", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecDepth", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecNegOffset", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecMeasuredata", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("ElecDimension", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecHoldername", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecProgram", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("ElecFamily", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecShape", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecType", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecQuality", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecPriorityPart", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("ElecPriority", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("ElecVirtualname", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecStartplane", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("ElecEndplane", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("ElecStartEndHeight", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("ElecTranslMode", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("ElecFurtherPos", GetType(String), MappingType.Attribute, Integer.MaxValue))
        'NcData-Extraline
        .Columns.Add(CreateDataColumn("Text01", GetType(String), MappingType.Attribute, 50))
        ' The Text, Long, Double, Date, Integer and Memo prefixes of this block make up
        ' GetLstDataColumn's EXTRA group. The names do not match the .NET types: Long columns hold
        ' Integer and Integer columns hold Short, so Integer01 accepts at most 32767.
        .Columns.Add(CreateDataColumn("Text02", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("Text03", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("Text04", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("Text05", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("Text06", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("Text07", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("Text08", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("Text09", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("Text10", GetType(String), MappingType.Attribute, 255))

        .Columns.Add(CreateDataColumn("Long01", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Long02", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Long03", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Long04", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Long05", GetType(Integer), MappingType.Attribute, -1))

        .Columns.Add(CreateDataColumn("Double01", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Double02", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Double03", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Double04", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Double05", GetType(Double), MappingType.Attribute, -1))

        .Columns.Add(CreateDataColumn("Date01", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Date02", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Date03", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Date04", GetType(Date), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Date05", GetType(Date), MappingType.Attribute, -1))

        .Columns.Add(CreateDataColumn("Integer01", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Integer02", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Integer03", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Integer04", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Integer05", GetType(Short), MappingType.Attribute, -1))

        .Columns.Add(CreateDataColumn("Memo01", GetType(String), MappingType.Attribute, Integer.MaxValue))
        .Columns.Add(CreateDataColumn("Memo02", GetType(String), MappingType.Attribute, Integer.MaxValue))
        .Columns.Add(CreateDataColumn("Memo03", GetType(String), MappingType.Attribute, Integer.MaxValue))
        .Columns.Add(CreateDataColumn("Memo04", GetType(String), MappingType.Attribute, Integer.MaxValue))
        .Columns.Add(CreateDataColumn("Memo05", GetType(String), MappingType.Attribute, Integer.MaxValue))
        'NcData-Nest
        .Columns.Add(CreateDataColumn("NestMode", GetType(String), MappingType.Attribute, 1))
        ' Nest-prefixed columns form the NEST group. NestMode is limited to one character, the
        ' same width as the key column of the NestMode table, but no relation below links the two.
        .Columns.Add(CreateDataColumn("NestRotation", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestOffset", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestPartdistance", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestComment", GetType(String), MappingType.Attribute, Integer.MaxValue))
        .Columns.Add(CreateDataColumn("NestStatus", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestShtType", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestShtCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestPrgCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("NestPrgProCount", GetType(Integer), MappingType.Attribute, -1))

        ' New rows from NewRow get these defaults, so the numeric fields start at 0 instead of
        ' DBNull. The Integer 0 is converted to each column's Short, Integer or Double type.
        ' Columns without a default, such as every Date and String column, start as DBNull.
        .Columns("DataArchive").DefaultValue = 0
        .Columns("Released").DefaultValue = 0
        .Columns("DataType").DefaultValue = 0
        .Columns("ElecStartplane").DefaultValue = 0
        .Columns("ElecEndplane").DefaultValue = 0
        .Columns("ElecStartEndHeight").DefaultValue = 0
        .Columns("Long01").DefaultValue = 0
        .Columns("Long02").DefaultValue = 0
        .Columns("Long03").DefaultValue = 0
        .Columns("Long04").DefaultValue = 0
        .Columns("Long05").DefaultValue = 0
        .Columns("Double01").DefaultValue = 0
        .Columns("Double02").DefaultValue = 0
        .Columns("Double03").DefaultValue = 0
        .Columns("Double04").DefaultValue = 0
        .Columns("Double05").DefaultValue = 0
        .Columns("Integer01").DefaultValue = 0
        .Columns("Integer02").DefaultValue = 0
        .Columns("Integer03").DefaultValue = 0
        .Columns("Integer04").DefaultValue = 0
        .Columns("Integer05").DefaultValue = 0
        .Columns("NestRotation").DefaultValue = 0
        .Columns("NestOffset").DefaultValue = 0
        .Columns("NestPartdistance").DefaultValue = 0
        .Columns("NestStatus").DefaultValue = 0
        .Columns("NestShtType").DefaultValue = 0
        .Columns("NestShtCount").DefaultValue = 0
        .Columns("NestPrgCount").DefaultValue = 0
        .Columns("NestPrgProCount").DefaultValue = 0

        ' arrPk(0) declares one element, so the key is the first column added, Filename. The same
        ' pattern below takes the first n+1 columns for arrPk(n), so reordering Columns.Add lines
        ' changes the key. Setting PrimaryKey adds a unique constraint and makes the key columns
        ' non-nullable.
        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle Machine
      With MyBase.Tables.Add("Machine")
        ' Machine is the key here and the parent of six relations added at the end. While
        ' constraints are enforced, a non-null machine name must exist in this table before
        ' NcData, MachineLocal, MachineLocalDnc, MachineDirJob, MachineDirNc or NestCut rows can
        ' use it.
        .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("DirectoryType", GetType(Byte), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("PepsCall", GetType(String), MappingType.Attribute, 250))
        .Columns.Add(CreateDataColumn("PepsDirectory", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("PepsFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("PepsBakFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("PepsRefFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("PepsRefBakFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("NcDirectory", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("NcFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("SetFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("DatFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("NestFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("OptNcDirectory", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("OptNcFileExtension", GetType(String), MappingType.Attribute, 10))
        .Columns.Add(CreateDataColumn("DncCall", GetType(String), MappingType.Attribute, 250))
        .Columns.Add(CreateDataColumn("TemplateFile", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("NcExportDirectory", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("NcExportFileExtensions", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("ExportDirectory", GetType(String), MappingType.Attribute, 150))

        .Columns.Add(CreateDataColumn("Machineextra01", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Machineextra02", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("Machineextra03", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("Machineextra04", GetType(String), MappingType.Attribute, 50))

        .Columns("DirectoryType").DefaultValue = 0
        .Columns("Machineextra01").DefaultValue = 0
        .Columns("Machineextra02").DefaultValue = 0

        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestAsm
      With MyBase.Tables.Add("NestAsm")
        .Columns.Add(CreateDataColumn("AsmFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("AsmPrtFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("AsmPrtCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("AsmPrtMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns("AsmPrtCount").DefaultValue = 0

        ' arrPk(1) holds two elements, so a NestAsm row is identified by the pair AsmFilename and
        ' AsmPrtFilename. The same part file can therefore appear under several assembly files.
        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestOrd
      With MyBase.Tables.Add("NestOrd")
        .Columns.Add(CreateDataColumn("OrdFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("OrdPrtFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("OrdAsmFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("OrdDataType", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("OrdPrtMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("OrdPrtPriority", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("OrdPrtCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("OrdPrtPrgCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("OrdPrtProCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("OrdPrtWaste", GetType(Integer), MappingType.Attribute, -1))
        .Columns("OrdDataType").DefaultValue = 0
        ' New order rows start with priority 50 rather than 0, and NestCfgOrd uses the same
        ' default for its priority column.
        .Columns("OrdPrtPriority").DefaultValue = 50
        .Columns("OrdPrtCount").DefaultValue = 0
        .Columns("OrdPrtPrgCount").DefaultValue = 0
        .Columns("OrdPrtProCount").DefaultValue = 0
        .Columns("OrdPrtWaste").DefaultValue = 0

        ' The three-column key is OrdFilename, OrdPrtFilename and OrdAsmFilename.
        Dim arrPk(2) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestCut
      With MyBase.Tables.Add("NestCut")
        .Columns.Add(CreateDataColumn("CutMachine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("CutMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CutMaterialThickness", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CutOffset", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CutPartdistance", GetType(Double), MappingType.Attribute, -1))
        .Columns("CutOffset").DefaultValue = 0
        .Columns("CutPartdistance").DefaultValue = 0

        ' The key is CutMachine, CutMaterial and CutMaterialThickness. Because a Double is part of
        ' the key, matching is exact, so thicknesses 1.5 and 1.50000001 are separate rows.
        Dim arrPk(2) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestPrg
      With MyBase.Tables.Add("NestPrg")
        .Columns.Add(CreateDataColumn("PrgFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgPrtFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgShtFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("PrgPrtCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("PrgPrtSum", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("PrgPrtWaste", GetType(Integer), MappingType.Attribute, -1))
        .Columns("PrgCount").DefaultValue = 0
        .Columns("PrgPrtCount").DefaultValue = 0
        .Columns("PrgPrtSum").DefaultValue = 0
        .Columns("PrgPrtWaste").DefaultValue = 0

        ' The key is PrgFilename plus PrgPrtFilename. This pair is also the parent side of
        ' FK_NestPrgPrt_NestPrg, which needs it to be unique.
        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestPrgPrt
      With MyBase.Tables.Add("NestPrgPrt")
        .Columns.Add(CreateDataColumn("PrgFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgOrdFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgPrtFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgAsmFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("PrgPrtSum", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("PrgPrtWaste", GetType(Integer), MappingType.Attribute, -1))
        .Columns("PrgPrtSum").DefaultValue = 0
        .Columns("PrgPrtWaste").DefaultValue = 0

        ' arrPk(3) gives a four-column key: PrgFilename, PrgOrdFilename, PrgPrtFilename and
        ' PrgAsmFilename.
        Dim arrPk(3) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With


      'Tabelle NestCfg
      With MyBase.Tables.Add("NestCfg")
        .Columns.Add(CreateDataColumn("CfgWsId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgUserId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("CfgMachine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("CfgMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgMaterialThickness", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgOffset", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgPartdistance", GetType(Double), MappingType.Attribute, -1))
        .Columns("CfgOffset").DefaultValue = 0
        .Columns("CfgPartdistance").DefaultValue = 0

        ' The key is the CfgWsId and CfgUserId pair, allowing one row per pair. That pair is the
        ' parent of both the NestCfgOrd and the NestCfgSheet relations.
        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestCfgOrd
      With MyBase.Tables.Add("NestCfgOrd")
        .Columns.Add(CreateDataColumn("CfgOrdWsId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgOrdUserId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgOrdFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("CfgOrdPrtFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("CfgOrdAsmFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("CfgOrdDataType", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgOrdPrtMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgOrdPrtPriority", GetType(Short), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgOrdPrtCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgOrdPrtPrgCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns("CfgOrdDataType").DefaultValue = 0
        .Columns("CfgOrdPrtPriority").DefaultValue = 50
        .Columns("CfgOrdPrtCount").DefaultValue = 0
        .Columns("CfgOrdPrtPrgCount").DefaultValue = 0

        ' arrPk(5) takes the first six columns, so the key runs through CfgOrdDataType. Two rows
        ' that differ only in data type are distinct.
        Dim arrPk(5) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestCfgSheet
      With MyBase.Tables.Add("NestCfgSheet")
        .Columns.Add(CreateDataColumn("CfgSheetWsId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgSheetUserId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgSheetFilename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("CfgSheetCount", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgSheetMaterial", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("CfgSheetMaterialThickness", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgSheetWidth", GetType(Double), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("CfgSheetHeight", GetType(Double), MappingType.Attribute, -1))
        .Columns("CfgSheetCount").DefaultValue = 0
        .Columns("CfgSheetWidth").DefaultValue = 0
        .Columns("CfgSheetHeight").DefaultValue = 0

        ' The key is CfgSheetWsId, CfgSheetUserId and CfgSheetFilename, so one configuration can
        ' list several sheet files.
        Dim arrPk(2) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NestMode
      With MyBase.Tables.Add("NestMode")
        .Columns.Add(CreateDataColumn("NestMode", GetType(String), MappingType.Attribute, 1))

        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle Serialnumber
      With MyBase.Tables.Add("Serialnumber")
        .Columns.Add(CreateDataColumn("Serialnumber", GetType(String), MappingType.Attribute, 20))

        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle FileLock
      With MyBase.Tables.Add("FileLock")
        .Columns.Add(CreateDataColumn("Filename", GetType(String), MappingType.Attribute, 225))
        .Columns.Add(CreateDataColumn("WsId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("UserId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("DateId", GetType(Date), MappingType.Attribute, -1))

        ' Filename alone is the key, so there is at most one lock row per file name; WsId, UserId
        ' and DateId are plain data.
        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle FileLockTaskId
      With MyBase.Tables.Add("FileLockTaskId")
        .Columns.Add(CreateDataColumn("Path", GetType(String), MappingType.Attribute, 255))
        .Columns.Add(CreateDataColumn("TaskId", GetType(Integer), MappingType.Attribute, -1))
        .Columns.Add(CreateDataColumn("WsId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("UserId", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("DateId", GetType(Date), MappingType.Attribute, -1))

        ' The key is Path alone; TaskId is not part of it, so a path can carry only one TaskId
        ' row.
        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle MachineLocal (ClientDaten der Maschine)    
      With MyBase.Tables.Add("MachineLocal")
        .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("PepsCall", GetType(String), MappingType.Attribute, 250))
        .Columns.Add(CreateDataColumn("NcDirectory", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("NcExportDirectory", GetType(String), MappingType.Attribute, 150))
        .Columns.Add(CreateDataColumn("DfltNestGap", GetType(String), MappingType.Attribute, 250))

        ' Keyed on Machine alone, this table holds at most one row per machine and is tied to
        ' Machine by FK_MachineLocal_Machine.
        Dim arrPk(0) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle MachineLocalDnc (ClientDaten der Maschine für DNC)    
      With MyBase.Tables.Add("MachineLocalDnc")
        .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("DncName", GetType(String), MappingType.Attribute, 50))
        .Columns.Add(CreateDataColumn("DncCall", GetType(String), MappingType.Attribute, 250))

        ' The key is Machine plus DncName, which allows several named DNC entries per machine.
        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle MachineDirJob
      With MyBase.Tables.Add("MachineDirJob")
        .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("Dir", GetType(String), MappingType.Attribute, 250))

        ' The key is Machine plus Dir, so each directory is listed once per machine. MachineDirNc
        ' below uses the same layout.
        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle MachineDirNc
      With MyBase.Tables.Add("MachineDirNc")
        .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
        .Columns.Add(CreateDataColumn("Dir", GetType(String), MappingType.Attribute, 250))

        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk

      End With

      'Tabelle NstAsm (JOIN ?)
      With MyBase.Tables.Add("NstAsm")
        ' NstAsm is built by copying NestAsm's columns first and then NcData's, so one row holds
        ' an assembly entry next to the NcData fields. CreateDataColumn copies only name, type,
        ' mapping and MaxLength. Defaults, captions and relations of the source columns are not
        ' carried over.
        For Each col As System.Data.DataColumn In Tables("NestAsm").Columns
          .Columns.Add(CreateDataColumn(col.ColumnName, col.DataType, col.ColumnMapping, col.MaxLength))
        Next
        For Each col As System.Data.DataColumn In Tables("NcData").Columns
          .Columns.Add(CreateDataColumn(col.ColumnName, col.DataType, col.ColumnMapping, col.MaxLength))
        Next

        ' Because NestAsm's columns come first, arrPk(1) keys NstAsm on AsmFilename and
        ' AsmPrtFilename, the same key as NestAsm. The copied Filename column is not part of it.
        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk
      End With

      'Tabelle NstOrd (JOIN ?)
      With MyBase.Tables.Add("NstOrd")
        ' NstOrd is built the same way with NestOrd first. The Ord column names and the NcData
        ' names do not overlap, which matters because Columns.Add throws on a duplicate name.
        For Each col As System.Data.DataColumn In Tables("NestOrd").Columns
          .Columns.Add(CreateDataColumn(col.ColumnName, col.DataType, col.ColumnMapping, col.MaxLength))
        Next
        For Each col As System.Data.DataColumn In Tables("NcData").Columns
          .Columns.Add(CreateDataColumn(col.ColumnName, col.DataType, col.ColumnMapping, col.MaxLength))
        Next

        ' The key is OrdFilename, OrdPrtFilename and OrdAsmFilename, the same as in NestOrd.
        Dim arrPk(2) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk
      End With

      'Tabelle NstPrt (JOIN ?)
      With MyBase.Tables.Add("NstPrt")
        ' NstPrt is built exactly like NstAsm, from NestAsm and NcData with the same two-column
        ' key, and Localize also captions it like NstAsm.
        For Each col As System.Data.DataColumn In Tables("NestAsm").Columns
          .Columns.Add(CreateDataColumn(col.ColumnName, col.DataType, col.ColumnMapping, col.MaxLength))
        Next
        For Each col As System.Data.DataColumn In Tables("NcData").Columns
          .Columns.Add(CreateDataColumn(col.ColumnName, col.DataType, col.ColumnMapping, col.MaxLength))
        Next

        Dim arrPk(1) As System.Data.DataColumn
        For i = 0 To arrPk.Length - 1
          arrPk(i) = .Columns(i)
        Next
        .PrimaryKey = arrPk
      End With


      'Relation NcData zu Machine
      Relations.Add("FK_NcData_Machine", Tables("Machine").Columns("Machine"), Tables("NcData").Columns("Machine"))

      'Relation MachineLocal zu Machine
      Relations.Add("FK_MachineLocal_Machine", Tables("Machine").Columns("Machine"), Tables("MachineLocal").Columns("Machine"))

      'Relation MachineLocalDnc zu Machine
      Relations.Add("FK_MachineLocalDnc_Machine", Tables("Machine").Columns("Machine"), Tables("MachineLocalDnc").Columns("Machine"))

      'Relation MachineDirJob zu Machine
      Relations.Add("FK_MachineDirJob_Machine", Tables("Machine").Columns("Machine"), Tables("MachineDirJob").Columns("Machine"))

      'Relation MachineDirNc zu Machine
      Relations.Add("FK_MachineDirNc_Machine", Tables("Machine").Columns("Machine"), Tables("MachineDirNc").Columns("Machine"))

      'Relation NestCut zu Machine
      Relations.Add("FK_NestCut_Machine", Tables("Machine").Columns("Machine"), Tables("NestCut").Columns("CutMachine"))

      'Relation NcData zu NestAsm
      Relations.Add("FK_NestAsm_NcData_1", Tables("NcData").Columns("Filename"), Tables("NestAsm").Columns("AsmFilename"))
      ' Each Relations.Add here uses default options, so it also creates a unique constraint on
      ' the parent columns and a foreign-key constraint on the child columns. While
      ' EnforceConstraints is on, a non-null child value with no matching parent is rejected, and
      ' parent deletes or key changes cascade. This pair points both AsmFilename and
      ' AsmPrtFilename at NcData.Filename.
      Relations.Add("FK_NestAsm_NcData_2", Tables("NcData").Columns("Filename"), Tables("NestAsm").Columns("AsmPrtFilename"))

      'Relation NcData zu NestOrd
      Relations.Add("FK_NestOrd_NcData", Tables("NcData").Columns("Filename"), Tables("NestOrd").Columns("OrdFilename"))

      'Relation NcData zu NestPrg
      Relations.Add("FK_NestPrg_NcData", Tables("NcData").Columns("Filename"), Tables("NestPrg").Columns("PrgFilename"))

      'Relation NestPrg zu NestPrgPrt
      Relations.Add("FK_NestPrgPrt_NestPrg", {Tables("NestPrg").Columns("PrgFilename"), Tables("NestPrg").Columns("PrgPrtFilename")},
                                             {Tables("NestPrgPrt").Columns("PrgFilename"), Tables("NestPrgPrt").Columns("PrgPrtFilename")})

      'Relation NestCfg zu NestCfgOrd
      Relations.Add("FK_NestCfgOrd_NestCfg", {Tables("NestCfg").Columns("CfgWsId"), Tables("NestCfg").Columns("CfgUserId")},
                                             {Tables("NestCfgOrd").Columns("CfgOrdWsId"), Tables("NestCfgOrd").Columns("CfgOrdUserId")})

      'Relation NestCfg zu NestCfgSheet
      Relations.Add("FK_NestCfgSheet_NestCfg", {Tables("NestCfg").Columns("CfgWsId"), Tables("NestCfg").Columns("CfgUserId")},
                                               {Tables("NestCfgSheet").Columns("CfgSheetWsId"), Tables("NestCfgSheet").Columns("CfgSheetUserId")})

    Catch ex As Exception
      ' A failure while building the schema is only shown in a message box. The constructor still
      ' completes, and the DataSet keeps the tables and relations added before the failing step.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Builds a column that is not yet attached to a table; the caller adds it. MappingType.Attribute
  ''' makes WriteXml write the value as an XML attribute of the row element. The parameter named
  ''' type is this mapping, not the data type.
  ''' </summary>
  Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As System.Data.DataColumn
    Dim col As New System.Data.DataColumn(columnName, dataType)
    With col
      .ColumnMapping = type
      .MaxLength = maxLength
    End With

    Return col
  End Function

  ''' <summary>
  ''' Writes generated table-definition text for ten fixed tables into strPath. The file is
  ''' truncated first, and each table's text is then appended in the listed order. The Nst tables
  ''' and the machine-local, directory, lock, NestMode and Serialnumber tables are not written. If a
  ''' GetTableDef call throws, the file keeps the blocks appended so far.
  ''' </summary>
  Public Sub GetTableDefs(strPath As String)
    Dim strTableName As String = ""
    Dim strTableDef As String = ""

    'File leeren
    System.IO.File.WriteAllText(strPath, "")

    'Tabelle NcData
    strTableName = "NcData"
    ' GetTableDef returns an empty string for a name that is not in this DataSet, so such a table
    ' would append nothing.
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle Machine
    strTableName = "Machine"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestAsm
    strTableName = "NestAsm"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestOrd
    strTableName = "NestOrd"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestCut
    strTableName = "NestCut"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestPrg
    strTableName = "NestPrg"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestPrgPrt
    strTableName = "NestPrgPrt"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestCfg
    strTableName = "NestCfg"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestCfgOrd
    strTableName = "NestCfgOrd"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

    'Tabelle NestCfgSheet
    strTableName = "NestCfgSheet"
    strTableDef = GetTableDef(strTableName)
    System.IO.File.AppendAllText(strPath, strTableDef)

  End Sub

  ''' <summary>
  ''' Returns the source text for one table. The columns come from a one-row database query; this
  ''' DataSet is used only to check the name. The result is a With block in the same layout as
  ''' Initialize's blocks, with column lines, key loop and End With.
  ''' </summary>
  Private Function GetTableDef(strTableName As String)

    Dim collStr As New List(Of String)
    'Nur bekannte Tabellen abfragen
    If Not Me.Tables.Contains(strTableName) Then Return ""

    ' The helper is fetched from clsGlobal.StA under the key DcCnn, with a new
    ' BrariTro.BrariTroCls as the second argument. Init is called before Pf and CnnStr are used to
    ' create and configure the connection.
    Dim Cnn As BrariTro.BrariTroCls = CType(clsGlobal.StA("DcCnn", New BrariTro.BrariTroCls), BrariTro.BrariTroCls)
    Cnn.Init()

    Dim CnnO As System.Data.Common.DbConnection
    CnnO = Cnn.Pf.CreateConnection()
    CnnO.ConnectionString = Cnn.CnnStr

    Dim myCmd As System.Data.Common.DbCommand = Nothing
    Dim myReader As System.Data.Common.DbDataReader = Nothing
    Try
      ' Open sits inside Try, so Finally disposes the connection even if opening fails. myCmd and
      ' myReader are still Nothing in that case and are skipped.
      CnnO.Open()

      ' TOP 1 limits the result to at most one row, since only the column schema is used. The
      ' table name is concatenated into the SQL, and only names already in this DataSet reach this
      ' point.
      Dim strSql As String = "SELECT TOP 1 * FROM " & strTableName & ""
      myCmd = Cnn.Pf.CreateCommand
      myCmd.CommandText = strSql
      myCmd.Connection = CnnO

      myReader = myCmd.ExecuteReader
      Dim tmp As New System.Data.DataTable
      ' Load builds tmp's columns, with their names and .NET types, from the reader's schema.
      ' Whatever MaxLength and PrimaryKey values it sets on tmp go into the generated text
      ' unchanged.
      tmp.Load(myReader)

      collStr.Add(String.Format("With MyBase.Tables.Add(""{0}"")", strTableName))
      For Each col As System.Data.DataColumn In tmp.Columns
        ' Each column becomes one Columns.Add line, and DataType.ToString gives the full type
        ' name. A string column X with MaxLength 50 yields .Columns.Add(CreateDataColumn("X",
        ' GetType(System.String), MappingType.Attribute, 50)).
        collStr.Add(String.Format(vbTab & ".Columns.Add(CreateDataColumn(""{0}"", GetType({1}), MappingType.Attribute, {2}))", col.ColumnName, col.DataType.ToString, col.MaxLength))
      Next
      collStr.Add(vbTab)
      collStr.Add(vbTab & "'Schlüssel")
      ' The bound is the key length minus one, because VB array declarations take the upper bound.
      ' A two-column key yields Dim arrPk(1). A loaded table without key columns yields arrPk(-1),
      ' an empty array.
      collStr.Add(String.Format(vbTab & "Dim arrPk({0}) As System.Data.DataColumn", tmp.PrimaryKey.Length - 1))
      collStr.Add(vbTab & "For i As Integer = 0 To arrPk.Length - 1")
      collStr.Add(vbTab & vbTab & "arrPk(i) = .Columns(i)")
      collStr.Add(vbTab & "Next")
      collStr.Add(String.Format(vbTab & ".PrimaryKey = arrPk"))
      collStr.Add(String.Format("End With"))
      collStr.Add(vbTab)
      collStr.Add(vbTab)

      ' Lines are joined with vbNewLine, and the two trailing tab-only entries leave blank lines
      ' between consecutive blocks in the output file. Finally still runs after this Return.
      Return String.Join(vbNewLine, collStr.ToArray)
    Finally
      ' Reader, command and connection are disposed in reverse order of creation. Exceptions are
      ' not caught in this function, so they reach the caller of GetTableDefs.
      If myReader IsNot Nothing Then myReader.Dispose()
      If myCmd IsNot Nothing Then myCmd.Dispose()
      CnnO.Dispose()
    End Try
  End Function


  ''' <summary>
  ''' Sets Caption on table columns from lookups on clsGlobal.Rm. Each key is built from
  ''' DataSetName, a table name and the column name, and the column name is passed as the second
  ''' argument. Any exception ends the loop, so later tables keep their previous captions.
  ''' </summary>
  Public Sub Localize()
    Try
      For Each tab As System.Data.DataTable In Tables
        ' The empty branch skips NcData, so its captions stay as they are, which by default is the
        ' column name.
        If tab.TableName = "NcData" Then
        ElseIf tab.TableName = "NstAsm" Then
          ' In the combined NstAsm table, only the columns copied from NestAsm are captioned, and
          ' their keys use the name NestAsm. For example, NstAsm.AsmFilename reads
          ' DataSet_NcData60_Table_NestAsm_Column_AsmFilename_Caption. The copied NcData columns
          ' are left unchanged.
          For Each col As System.Data.DataColumn In Tables("NestAsm").Columns
            tab.Columns(col.ColumnName).Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, "NestAsm", col.ColumnName), col.ColumnName)
          Next
        ElseIf tab.TableName = "NstOrd" Then
          ' NstOrd likewise reuses the NestOrd keys for its NestOrd-derived columns only.
          For Each col As System.Data.DataColumn In Tables("NestOrd").Columns
            tab.Columns(col.ColumnName).Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, "NestOrd", col.ColumnName), col.ColumnName)
          Next
        ElseIf tab.TableName = "NstPrt" Then
          For Each col As System.Data.DataColumn In Tables("NestAsm").Columns
            tab.Columns(col.ColumnName).Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, "NestAsm", col.ColumnName), col.ColumnName)
          Next
        Else
          ' Every other table, including NestAsm and NestOrd themselves, uses its own name in the
          ' key. Machine.PepsCall, for example, reads
          ' DataSet_NcData60_Table_Machine_Column_PepsCall_Caption.
          For Each col As System.Data.DataColumn In tab.Columns
            col.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, tab.TableName, col.ColumnName), col.ColumnName)
          Next
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Returns column names in table order, either for a table or for a named column group of NcData.
  ''' DATA, ELECTRODE, EXTRA and NEST are matched case-insensitively through ToUpper, and any other
  ''' value is looked up as a table name. On an exception the message is shown and the names
  ''' collected so far are returned, usually none.
  ''' </summary>
  Public Function GetLstDataColumn(strTablename As String) As List(Of String)
    Dim collStr As New List(Of String)

    Try
      Dim tmp As System.Data.DataTable = Nothing

      Select Case strTablename.ToUpper
        Case "DATA"
          tmp = Tables("NcData")
          For Each col As System.Data.DataColumn In tmp.Columns
            ' Columns beginning with Filename are always kept, and any other column starting with
            ' a group prefix is dropped. That leaves the 28 columns from Filename through
            ' DataType. DataArchive survives because Data is not the prefix Date. CreateDate
            ' survives because Date is not at the start of its name.
            If Not col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) Then
              If col.ColumnName.StartsWith("Elec", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Text", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Long", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Double", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Date", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Integer", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Memo", StringComparison.CurrentCultureIgnoreCase) Then Continue For
              If col.ColumnName.StartsWith("Nest", StringComparison.CurrentCultureIgnoreCase) Then Continue For
            End If

            collStr.Add(col.ColumnName)
          Next
        ' ELECTRODE returns Filename followed by the 22 Elec columns.
        Case "ELECTRODE"
          tmp = Tables("NcData")
          For Each col As System.Data.DataColumn In tmp.Columns
            If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) Then
              collStr.Add(col.ColumnName)
            ElseIf col.ColumnName.StartsWith("Elec", StringComparison.CurrentCultureIgnoreCase) Then
              collStr.Add(col.ColumnName)
            End If
          Next
        Case "EXTRA"
          tmp = Tables("NcData")
          For Each col As System.Data.DataColumn In tmp.Columns
            ' The empty branches mark the accepted prefixes. Filename plus the Text, Long, Double,
            ' Date, Integer and Memo columns reach the Add below, 36 names in all. The Else branch
            ' skips everything else.
            If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) Then
            ElseIf col.ColumnName.StartsWith("Text", StringComparison.CurrentCultureIgnoreCase) Then
            ElseIf col.ColumnName.StartsWith("Long", StringComparison.CurrentCultureIgnoreCase) Then
            ElseIf col.ColumnName.StartsWith("Double", StringComparison.CurrentCultureIgnoreCase) Then
            ElseIf col.ColumnName.StartsWith("Date", StringComparison.CurrentCultureIgnoreCase) Then
            ElseIf col.ColumnName.StartsWith("Integer", StringComparison.CurrentCultureIgnoreCase) Then
            ElseIf col.ColumnName.StartsWith("Memo", StringComparison.CurrentCultureIgnoreCase) Then
            Else
              Continue For
            End If
            collStr.Add(col.ColumnName)
          Next
        ' NEST returns Filename and the ten Nest columns, in table order.
        Case "NEST"
          tmp = Tables("NcData")
          For Each col As System.Data.DataColumn In tmp.Columns
            If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) Then
              collStr.Add(col.ColumnName)
            ElseIf col.ColumnName.StartsWith("Nest", StringComparison.CurrentCultureIgnoreCase) Then
              collStr.Add(col.ColumnName)
            End If
          Next
        Case Else
          ' For a name that is not a table, Tables returns Nothing and the loop throws. The catch
          ' shows the message, and an empty list is returned; a Nothing argument already fails at
          ' ToUpper with the same result.
          tmp = Tables(strTablename)
          For Each col As System.Data.DataColumn In tmp.Columns
            collStr.Add(col.ColumnName)
          Next
      End Select

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

    Return collStr
  End Function

  ''' <summary>
  ''' Turns GetLstDataColumn's list into a comma-separated SQL select list, optionally qualified by
  ''' an alias. GetStrDataColumns("Nest", "n") gives "n.Filename, n.NestMode, ...,
  ''' n.NestPrgProCount". An empty list or an exception yields an empty string.
  ''' </summary>
  Public Function GetStrDataColumns(strTablename As String, Optional strAlias As String = "") As String
    Dim strColumnNames As String = ""

    Try
      Dim collStr = GetLstDataColumn(strTablename)

      ' The alias is written into the returned list in place. GetLstDataColumn builds a new list
      ' on every call, so the DataSet's columns are not touched.
      If strAlias.Length > 0 Then
        For i As Integer = 0 To collStr.Count - 1
          collStr(i) = strAlias & "." & collStr(i)
        Next
      End If

      ' Join puts ", " only between names, so a single column gives just that name with no
      ' trailing separator.
      strColumnNames = Join(collStr.ToArray, ", ")
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

    Return strColumnNames
  End Function

End Class
