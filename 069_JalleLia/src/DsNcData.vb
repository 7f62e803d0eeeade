' Builds an in-memory ADO.NET schema named Camman of NC-data, machine, nesting, configuration,
' lock and machine-local tables, with primary keys and foreign-key relations. The public
' constructor runs Initialize, which creates every table before any relation because relations
' look up their columns by table and column name. Captions and relation labels come from resource
' strings whose keys contain DataSetName, table and column names. Column lists for SQL text are
' grouped by name prefix. Machine-local tables are merged from XML files. GetTableDefs writes VB
' source text for live database tables in the same shape as the Initialize blocks.
Imports System.ComponentModel
Imports MelneNorCtl
Imports EvteVik

''' <summary>
''' Derives from DataSet, so all state lives in the inherited Tables and Relations collections. The
''' class declares no fields of its own. XML reading and writing, binding and serialization all work
''' on the schema built in Initialize.
''' </summary>
<Serializable()> _
Public Class DsNcData
    Inherits DataSet

    ''' <summary>
    ''' Deserialization constructor. The base DataSet restores schema and rows from the serialized
    ''' stream, so Initialize is not called here and the tables are not created a second time.
    ''' </summary>
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Serialization is left entirely to the base DataSet. The override only adds a demand that
    ''' callers hold the SerializationFormatter permission.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()

        ' Every instance made this way gets the full table set at once. Callers index Tables by
        ' name, and a missing table would come back as Nothing.
        Initialize()
    End Sub

    ''' <summary>
    ''' Tables are created in a fixed order and only then linked by relations. NstAsm, NstOrd and
    ''' NstPrt copy columns from NestAsm, NestOrd and NcData, so those source tables must be
    ''' complete before the copies are built. Everything runs in one Try, so an error such as a
    ''' duplicate column name or an unknown column in a relation shows a message box. The instance
    ''' then keeps only the tables and relations added up to that point.
    ''' </summary>
    Private Sub Initialize()
        Try
            ' DataSetName is part of every resource key built in Localize and
            ' LocalizeRelationName, for example
            ' DataSet_Camman_Table_Machine_Column_DncCall_Caption. It is also the root element
            ' name when the set is written as XML.
            MyBase.DataSetName = "Camman"

            'NcData
            With MyBase.Tables.Add("NcData")
                ' Every column uses MappingType.Attribute, so in XML each row is one element named
                ' after its table, with the values as attributes. String columns get a MaxLength
                ' that DataColumn enforces when a value is assigned. Filename must stay the first
                ' column, because the key loop below picks key columns by position, not by name.
                .Columns.Add(CreateDataColumn("Filename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("Adresstext", GetType(String), MappingType.Attribute, 255))
                ' Non-string columns pass -1 as length, because DataColumn accepts a positive
                ' MaxLength only on string columns and would throw otherwise.
                .Columns.Add(CreateDataColumn("DataArchive", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Author", GetType(String), MappingType.Attribute, 50))
                ' Int32.MaxValue leaves free-text columns such as this one, the Memo columns,
                ' ElecFurtherPos and NestComment practically unbounded.
                .Columns.Add(CreateDataColumn("DataComment", GetType(String), MappingType.Attribute, Int32.MaxValue))
                .Columns.Add(CreateDataColumn("CreateDate", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DncDate", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DrawingDate", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("DrawingNumber", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("LastEditDate", GetType(DateTime), MappingType.Attribute, -1))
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
                .Columns.Add(CreateDataColumn("Released", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Validuntil", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Version", GetType(Int16), MappingType.Attribute, -1))

                ' DataType is an Int16 and gets the default 0 further down, so a new NcData row
                ' carries 0 here unless set.
                .Columns.Add(CreateDataColumn("DataType", GetType(Int16), MappingType.Attribute, -1))

                ' The 22 columns starting with Elec form the ELECTRODE group in GetLstDataColumn.
                ' Grouping there goes by name prefix only, so a new column joins a group purely
                ' through its name.
                .Columns.Add(CreateDataColumn("ElecRefFilename", GetType(String), MappingType.Attribute, 225))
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
                .Columns.Add(CreateDataColumn("ElecFurtherPos", GetType(String), MappingType.Attribute, Int32.MaxValue))

                ' The Text, Long, Double, Date, Integer and Memo columns, 35 in all, make up the
                ' EXTRA group in GetLstDataColumn. Any new NcData column starting with one of
                ' these prefixes joins EXTRA and drops out of DATA.
                .Columns.Add(CreateDataColumn("Text01", GetType(String), MappingType.Attribute, 50))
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
                .Columns.Add(CreateDataColumn("Date01", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date02", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date03", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date04", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Date05", GetType(DateTime), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer01", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer02", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer03", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer04", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Integer05", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Memo01", GetType(String), MappingType.Attribute, Int32.MaxValue))
                .Columns.Add(CreateDataColumn("Memo02", GetType(String), MappingType.Attribute, Int32.MaxValue))
                .Columns.Add(CreateDataColumn("Memo03", GetType(String), MappingType.Attribute, Int32.MaxValue))
                .Columns.Add(CreateDataColumn("Memo04", GetType(String), MappingType.Attribute, Int32.MaxValue))
                .Columns.Add(CreateDataColumn("Memo05", GetType(String), MappingType.Attribute, Int32.MaxValue))

                ' The 10 columns starting with Nest form the NEST group. NestMode holds at most
                ' one character; a longer string makes the assignment throw because of MaxLength
                ' 1.
                .Columns.Add(CreateDataColumn("NestMode", GetType(String), MappingType.Attribute, 1))
                .Columns.Add(CreateDataColumn("NestRotation", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestOffset", GetType(Double), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestPartdistance", GetType(Double), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestComment", GetType(String), MappingType.Attribute, Int32.MaxValue))
                .Columns.Add(CreateDataColumn("NestStatus", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestShtType", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestShtCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestPrgCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("NestPrgProCount", GetType(Integer), MappingType.Attribute, -1))

                ' DefaultValue is given as the Integer 0 and DataColumn converts it to the
                ' column's own type (Int16, Int32 or Double). New rows therefore start at 0 in
                ' these columns. The String and DateTime columns, which are not listed, start as
                ' DBNull.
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
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                ' In VB, arrPk(0) declares an upper bound, not a size, so the array has one slot
                ' and the key is column 0, Filename. Every table below uses this same loop, taking
                ' the first n+1 columns as key for arrPk(n), which binds the key to column order.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                ' Setting PrimaryKey adds a unique constraint and makes Filename non-nullable. A
                ' second row with the same Filename raises a ConstraintException. The NcData
                ' relations below use this column as their parent side.
                .PrimaryKey = arrPk
            End With

            'Machine
            With MyBase.Tables.Add("Machine")
                ' Machine is the parent of seven relations: to NcData, MachineLocal,
                ' MachineLocalDnc, MachineDirJob, MachineDirNc, MachineDirOpt and NestCut. In
                ' NestCut the matching child column is named CutMachine.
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

                .Columns.Add(CreateDataColumn("Machineextra01", GetType(Int32), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Machineextra02", GetType(Int32), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("Machineextra03", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("Machineextra04", GetType(String), MappingType.Attribute, 50))

                ' Only DirectoryType and the two Int32 extra columns get a 0 default. The string
                ' columns in a new Machine row stay DBNull.
                .Columns("DirectoryType").DefaultValue = 0
                .Columns("Machineextra01").DefaultValue = 0
                .Columns("Machineextra02").DefaultValue = 0
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                ' Single-column key on Machine, so each machine name appears once. This uniqueness
                ' is what the seven Machine relations rely on as their parent side.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestAsm
            With MyBase.Tables.Add("NestAsm")
                ' Both filename columns refer to NcData.Filename through the two relations
                ' FK_NestAsm_NcData_1 and FK_NestAsm_NcData_2. While constraints are enforced, a
                ' non-null value in either column must exist as an NcData Filename.
                .Columns.Add(CreateDataColumn("AsmFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("AsmPrtFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("AsmPrtCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("AsmPrtMaterial", GetType(String), MappingType.Attribute, 50))

                .Columns("AsmPrtCount").DefaultValue = 0
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                ' arrPk(1) gives a two-column key of AsmFilename and AsmPrtFilename, so each part
                ' file appears once per assembly file.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestOrd
            With MyBase.Tables.Add("NestOrd")
                .Columns.Add(CreateDataColumn("OrdFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("OrdPrtFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("OrdAsmFilename", GetType(String), MappingType.Attribute, 225))
                ' OrdDataType is part of neither the key nor any relation here. CfgOrdDataType,
                ' its counterpart in NestCfgOrd, is part of that table's key.
                .Columns.Add(CreateDataColumn("OrdDataType", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("OrdPrtMaterial", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("OrdPrtPriority", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("OrdPrtCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("OrdPrtPrgCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("OrdPrtProCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("OrdPrtWaste", GetType(Integer), MappingType.Attribute, -1))

                .Columns("OrdDataType").DefaultValue = 0
                ' OrdPrtPriority starts at 50 rather than 0; CfgOrdPrtPriority in NestCfgOrd has
                ' the same default.
                .Columns("OrdPrtPriority").DefaultValue = 50
                .Columns("OrdPrtCount").DefaultValue = 0
                .Columns("OrdPrtPrgCount").DefaultValue = 0
                .Columns("OrdPrtProCount").DefaultValue = 0
                .Columns("OrdPrtWaste").DefaultValue = 0
                'Key
                Dim arrPk(2) As System.Data.DataColumn
                ' Three-column key of OrdFilename, OrdPrtFilename and OrdAsmFilename. Only
                ' OrdFilename is tied to NcData by a relation; the other two are unchecked.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestCut
            With MyBase.Tables.Add("NestCut")
                ' CutMachine is the child side of FK_NestCut_Machine, so a non-null value must
                ' name an existing machine.
                .Columns.Add(CreateDataColumn("CutMachine", GetType(String), MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("CutMaterial", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("CutMaterialThickness", GetType(Double), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("CutOffset", GetType(Double), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("CutPartdistance", GetType(Double), MappingType.Attribute, -1))

                .Columns("CutOffset").DefaultValue = 0
                .Columns("CutPartdistance").DefaultValue = 0
                'Key
                Dim arrPk(2) As System.Data.DataColumn
                ' Key of CutMachine, CutMaterial and CutMaterialThickness, so CutOffset and
                ' CutPartdistance are stored once per such combination. Both default to 0.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestPrg
            With MyBase.Tables.Add("NestPrg")
                ' PrgFilename is the child side of FK_NestPrg_NcData and refers to
                ' NcData.Filename.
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
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                ' Key of PrgFilename and PrgPrtFilename. This pair is also the parent side of
                ' FK_NestPrgPrt_NestPrg, so NestPrgPrt rows need a matching pair here.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestPrgPrt
            With MyBase.Tables.Add("NestPrgPrt")
                ' Column order matters for the key: PrgFilename and PrgPrtFilename are the child
                ' side of the NestPrg relation, yet both sit inside the four-column key below.
                .Columns.Add(CreateDataColumn("PrgFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("PrgOrdFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("PrgPrtFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("PrgAsmFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("PrgPrtSum", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("PrgPrtWaste", GetType(Integer), MappingType.Attribute, -1))

                .Columns("PrgPrtSum").DefaultValue = 0
                .Columns("PrgPrtWaste").DefaultValue = 0
                'Key
                Dim arrPk(3) As System.Data.DataColumn
                ' arrPk(3) makes all four filename columns the key, so the same program and part
                ' pair may repeat for different order or assembly files.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestCfg
            With MyBase.Tables.Add("NestCfg")
                ' One configuration row per workstation id and user id pair, as set by the key
                ' below.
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
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                ' Key of CfgWsId and CfgUserId. NestCfgOrd and NestCfgSheet both point at this
                ' pair through their own WsId and UserId columns.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestCfgOrd
            With MyBase.Tables.Add("NestCfgOrd")
                ' The first six columns form the key, so their order must not change without
                ' adjusting arrPk.
                .Columns.Add(CreateDataColumn("CfgOrdWsId", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("CfgOrdUserId", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("CfgOrdFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("CfgOrdPrtFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("CfgOrdAsmFilename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("CfgOrdDataType", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("CfgOrdPrtMaterial", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("CfgOrdPrtPriority", GetType(Int16), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("CfgOrdPrtCount", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("CfgOrdPrtPrgCount", GetType(Integer), MappingType.Attribute, -1))

                .Columns("CfgOrdDataType").DefaultValue = 0
                .Columns("CfgOrdPrtPriority").DefaultValue = 50
                .Columns("CfgOrdPrtCount").DefaultValue = 0
                .Columns("CfgOrdPrtPrgCount").DefaultValue = 0
                'Key
                Dim arrPk(5) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestCfgSheet
            With MyBase.Tables.Add("NestCfgSheet")
                ' Sheet rows are keyed by workstation id, user id and CfgSheetFilename. The first
                ' two are also the child side of FK_NestCfgSheet_NestCfg.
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
                'Key
                Dim arrPk(2) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NestMode
            With MyBase.Tables.Add("NestMode")
                ' One-character key, matching NcData.NestMode's MaxLength of 1. No relation links
                ' the two tables.
                .Columns.Add(CreateDataColumn("NestMode", GetType(String), MappingType.Attribute, 1))
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'Serialnumber
            With MyBase.Tables.Add("Serialnumber")
                ' Single-column key, so each serial number string appears at most once; values
                ' longer than 20 characters are rejected by MaxLength.
                .Columns.Add(CreateDataColumn("Serialnumber", GetType(String), MappingType.Attribute, 20))
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'FileLock
            With MyBase.Tables.Add("FileLock")
                ' Keyed by Filename alone, so a file can hold only one lock row. WsId, UserId and
                ' DateId are plain data.
                .Columns.Add(CreateDataColumn("Filename", GetType(String), MappingType.Attribute, 225))
                .Columns.Add(CreateDataColumn("WsId", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("UserId", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("DateId", GetType(DateTime), MappingType.Attribute, -1))
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'FileLockTaskId
            With MyBase.Tables.Add("FileLockTaskId")
                ' Keyed by Path alone. TaskId, WsId, UserId and DateId are plain data with no
                ' defaults.
                .Columns.Add(CreateDataColumn("Path", GetType(String), MappingType.Attribute, 255))
                .Columns.Add(CreateDataColumn("TaskId", GetType(Integer), MappingType.Attribute, -1))
                .Columns.Add(CreateDataColumn("WsId", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("UserId", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("DateId", GetType(DateTime), MappingType.Attribute, -1))
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With


            'MachineLocal
            With MyBase.Tables.Add("MachineLocal")
                ' Machine is both the key and the child side of FK_MachineLocal_Machine. That
                ' allows at most one local row per machine, referring to a machine in the Machine
                ' table.
                .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("PepsCall", GetType(String), MappingType.Attribute, 250))
                .Columns.Add(CreateDataColumn("NcDirectory", GetType(String), MappingType.Attribute, 150))
                .Columns.Add(CreateDataColumn("NcExportDirectory", GetType(String), MappingType.Attribute, 150))
                .Columns.Add(CreateDataColumn("DfltNestGap", GetType(String), MappingType.Attribute, 250))
                'Key
                Dim arrPk(0) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'MachineLocalDnc
            With MyBase.Tables.Add("MachineLocalDnc")
                ' Key of Machine and DncName, so one machine may have several named DncCall
                ' entries. Machine is also the child side of FK_MachineLocalDnc_Machine.
                .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("DncName", GetType(String), MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("DncCall", GetType(String), MappingType.Attribute, 250))
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With


            'MachineDirJob
            With MyBase.Tables.Add("MachineDirJob")
                ' MachineDirJob, MachineDirNc and MachineDirOpt share this two-column shape, key
                ' and relation to Machine. Each directory is listed once per machine.
                .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("Dir", GetType(String), MappingType.Attribute, 250))
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'MachineDirNc
            With MyBase.Tables.Add("MachineDirNc")
                .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("Dir", GetType(String), MappingType.Attribute, 250))
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'MachineDirOpt
            With MyBase.Tables.Add("MachineDirOpt")
                .Columns.Add(CreateDataColumn("Machine", GetType(String), MappingType.Attribute, 100))
                .Columns.Add(CreateDataColumn("Dir", GetType(String), MappingType.Attribute, 250))
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NstAsm
            With MyBase.Tables.Add("NstAsm")
                'add nestasm columns
                For Each column As DataColumn In MyBase.Tables("NestAsm").Columns
                    ' Each column is rebuilt through CreateDataColumn from name, type, mapping and
                    ' length only. DefaultValue is not carried over, so columns such as
                    ' AsmPrtCount or Long01 start as DBNull here. The NestAsm columns come first
                    ' so the key loop below picks AsmFilename and AsmPrtFilename.
                    .Columns.Add(CreateDataColumn(column.ColumnName, column.DataType, column.ColumnMapping, column.MaxLength))
                Next
                'add ncdata columns
                For Each column As DataColumn In MyBase.Tables("NcData").Columns
                    ' Appending all 95 NcData columns works only because none of their names
                    ' equals a NestAsm column name. A clash would raise a DuplicateNameException
                    ' and end Initialize through its Catch.
                    .Columns.Add(CreateDataColumn(column.ColumnName, column.DataType, column.ColumnMapping, column.MaxLength))
                Next
                ' Same two-column key as NestAsm. None of the Nst tables takes part in a relation.
                Dim arrPk(1) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NstOrd
            With MyBase.Tables.Add("NstOrd")
                'add nestord columns
                For Each column As DataColumn In MyBase.Tables("NestOrd").Columns
                    ' The NestOrd columns go first so the three-column key below matches NestOrd's
                    ' key. They are followed by the 95 NcData columns.
                    .Columns.Add(CreateDataColumn(column.ColumnName, column.DataType, column.ColumnMapping, column.MaxLength))
                Next
                'add ncdata columns
                For Each column As DataColumn In MyBase.Tables("NcData").Columns
                    .Columns.Add(CreateDataColumn(column.ColumnName, column.DataType, column.ColumnMapping, column.MaxLength))
                Next
                'Key
                Dim arrPk(2) As System.Data.DataColumn
                ' Key of OrdFilename, OrdPrtFilename and OrdAsmFilename, taken by position as in
                ' NestOrd.
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            'NstPrt
            With MyBase.Tables.Add("NstPrt")
                'add nestasm columns
                For Each column As DataColumn In MyBase.Tables("NestAsm").Columns
                    ' NstPrt is built exactly like NstAsm, from NestAsm columns followed by NcData
                    ' columns, and Localize captions it the same way.
                    .Columns.Add(CreateDataColumn(column.ColumnName, column.DataType, column.ColumnMapping, column.MaxLength))
                Next
                'add ncdata columns
                For Each column As DataColumn In MyBase.Tables("NcData").Columns
                    .Columns.Add(CreateDataColumn(column.ColumnName, column.DataType, column.ColumnMapping, column.MaxLength))
                Next
                'Key
                Dim arrPk(1) As System.Data.DataColumn
                For i As Integer = 0 To arrPk.Length - 1
                    arrPk(i) = .Columns(i)
                Next
                .PrimaryKey = arrPk
            End With

            ' Scratch variables reused for each relation: ctx names the parent table, ctn the
            ' child table and rln the relation name.
            Dim ctx As String, ctn As String, rln As String
            ' pk and fk are redimensioned for each relation. Their lengths must match and their
            ' column types must agree pairwise, or Relations.Add throws.
            Dim pk(), fk() As System.Data.DataColumn

            'NcData Machine
            ctx = "Machine"
            ctn = "NcData"
            ' Relation names follow FK_<child>_<parent>. LocalizeRelationName splits them on
            ' underscores to build a fallback label, so new relations should keep this pattern.
            rln = "FK_NcData_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("Machine")
            End With
            ' Adding a relation with column arrays also creates constraints: a unique constraint
            ' on the parent columns and a ForeignKeyConstraint on the child columns. With
            ' EnforceConstraints on, an NcData row whose Machine is not DBNull must name an
            ' existing machine.
            MyBase.Relations.Add(rln, pk, fk)


            'MachineLocal Machine
            ctx = "Machine"
            ctn = "MachineLocal"
            rln = "FK_MachineLocal_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("Machine")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'MachineLocalDnc Machine
            ctx = "Machine"
            ctn = "MachineLocalDnc"
            rln = "FK_MachineLocalDnc_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("Machine")
            End With
            MyBase.Relations.Add(rln, pk, fk)


            'MachineDirJob Machine
            ctx = "Machine"
            ctn = "MachineDirJob"
            rln = "FK_MachineDirJob_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("Machine")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'MachineDirNc Machine
            ctx = "Machine"
            ctn = "MachineDirNc"
            rln = "FK_MachineDirNc_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("Machine")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'MachineDirOpt Machine
            ctx = "Machine"
            ctn = "MachineDirOpt"
            rln = "FK_MachineDirOpt_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("Machine")
            End With
            MyBase.Relations.Add(rln, pk, fk)


            'NestCut Machine
            ctx = "Machine"
            ctn = "NestCut"
            rln = "FK_NestCut_Machine"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Machine")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                ' Only the child column name differs here, because NestCut stores the machine as
                ' CutMachine.
                fk(0) = .Columns("CutMachine")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'NcData Nestasm
            ctx = "NcData"
            ctn = "NestAsm"
            ' Two relations from the same parent column are needed because NestAsm has two
            ' filename columns that each refer to NcData. The suffixes _1 and _2 keep the names
            ' distinct, since Relations.Add rejects a duplicate name.
            rln = "FK_NestAsm_NcData_1"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Filename")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("AsmFilename")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            ctx = "NcData"
            ctn = "NestAsm"
            rln = "FK_NestAsm_NcData_2"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Filename")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("AsmPrtFilename")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'NcData NestOrd
            ctx = "NcData"
            ctn = "NestOrd"
            rln = "FK_NestOrd_NcData"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Filename")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("OrdFilename")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'NcData NestPrg
            ctx = "NcData"
            ctn = "NestPrg"
            rln = "FK_NestPrg_NcData"
            ReDim pk(0)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("Filename")
            End With
            ReDim fk(0)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("PrgFilename")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'NestPrg NestPrgPrt
            ctx = "NestPrg"
            ctn = "NestPrgPrt"
            rln = "FK_NestPrgPrt_NestPrg"
            ' Two-column relation. The parent pair is exactly NestPrg's primary key, so the
            ' parent-side uniqueness is already in place.
            ReDim pk(1)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("PrgFilename")
                pk(1) = .Columns("PrgPrtFilename")
            End With
            ReDim fk(1)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("PrgFilename")
                fk(1) = .Columns("PrgPrtFilename")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'NestCfg NestCfgOrd
            ctx = "NestCfg"
            ctn = "NestCfgOrd"
            rln = "FK_NestCfgOrd_NestCfg"
            ' The parent pair CfgWsId and CfgUserId is NestCfg's key. The child order rows match
            ' it through their own WsId and UserId columns.
            ReDim pk(1)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("CfgWsId")
                pk(1) = .Columns("CfgUserId")
            End With
            ReDim fk(1)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("CfgOrdWsId")
                fk(1) = .Columns("CfgOrdUserId")
            End With
            MyBase.Relations.Add(rln, pk, fk)

            'NestCfg NestCfgSheet
            ctx = "NestCfg"
            ctn = "NestCfgSheet"
            rln = "FK_NestCfgSheet_NestCfg"
            ' Same parent pair as the order relation, this time matched by the sheet table's WsId
            ' and UserId columns.
            ReDim pk(1)
            With MyBase.Tables(ctx)
                pk(0) = .Columns("CfgWsId")
                pk(1) = .Columns("CfgUserId")
            End With
            ReDim fk(1)
            With MyBase.Tables(ctn)
                fk(0) = .Columns("CfgSheetWsId")
                fk(1) = .Columns("CfgSheetUserId")
            End With
            MyBase.Relations.Add(rln, pk, fk)

        Catch ex As Exception
            ' Errors are shown, not rethrown, so the constructor returns in every case. Callers
            ' may then receive an instance that lacks some tables or relations.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a standalone column from name, type, XML mapping and length. ColumnMapping is set
    ''' first and MaxLength last. A MaxLength other than -1 on a non-string type makes DataColumn
    ''' throw, which is why numeric and date columns pass -1 throughout.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As System.Data.MappingType, ByVal maxLength As Integer) As System.Data.DataColumn

        Dim column As New System.Data.DataColumn(columnName, dataType)

        column.ColumnMapping = type
        column.MaxLength = maxLength

        Return column

    End Function

    ''' <summary>
    ''' Writes generated table-definition source for ten tables, in a fixed order, into one text
    ''' file. Each GetTableDef call opens and closes objCnn, so the connection must be closed when
    ''' this is called. The machine-local, lock, mode, serial-number and Nst tables are not written.
    ''' </summary>
    Public Sub GetTableDefs(strPath As String, objCnn As Common.DbConnection)
        Dim strTable As String = ""
        Dim strTableDef As String = ""

        ' Writing an empty string creates the file or truncates an existing one, so the appends
        ' below start from an empty file.
        IO.File.WriteAllText(strPath, "")

        strTable = "NcData"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "Machine"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestAsm"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestOrd"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestCut"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestPrg"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestPrgPrt"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestCfg"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestCfgOrd"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

        strTable = "NestCfgSheet"
        strTableDef = GetTableDef(strTable, objCnn)
        IO.File.AppendAllText(strPath, strTableDef)

    End Sub
    ''' <summary>
    ''' Reads a database table's columns by loading at most one row into a DataTable. It then emits
    ''' VB lines in the shape of an Initialize block: a With line, one CreateDataColumn line per
    ''' column, the key loop and two tab-only lines. The column's full .NET type name and the
    ''' MaxLength reported by the loaded DataTable are written as they are.
    ''' </summary>
    Private Function GetTableDef(strTableName As String, objCnn As Common.DbConnection)
        Dim lst As New List(Of String)

        ' Open throws if the connection is already open. The Finally below closes it whether or
        ' not the read succeeds.
        objCnn.Open()
        Try
            Dim sql As String = "SELECT TOP 1 * FROM " & strTableName
            Dim objCmd As Common.DbCommand = objCnn.CreateCommand
            objCmd.CommandText = sql
            objCmd.Connection = objCnn
            Dim dbRdr As Common.DbDataReader = objCmd.ExecuteReader()
            Dim dt As New DataTable()
            dt.Load(dbRdr)

            lst.Add($"With MyBase.Tables.Add(""{strTableName}"")")
            For Each col As DataColumn In dt.Columns
                ' For example, a string column Machine becomes a CreateDataColumn line with
                ' GetType(System.String), because DataType.ToString gives the full type name.
                lst.Add($"{vbTab}.Columns.Add(CreateDataColumn(""{col.ColumnName}"", GetType({col.DataType.ToString}), MappingType.Attribute, {col.MaxLength}))")
            Next

            lst.Add($"{vbTab}")
            lst.Add($"{vbTab}'Schlüssel")
            ' The key size comes from dt.PrimaryKey. With no key detected, the emitted line reads
            ' Dim arrPk(-1), an empty array, and the generated loop sets no key column.
            lst.Add($"{vbTab}Dim arrPk({dt.PrimaryKey.Length - 1}) As System.Data.DataColumn")
            lst.Add($"{vbTab}For i As Integer = 0 To arrPk.Length - 1")
            lst.Add($"{vbTab}{vbTab}arrPk(i) = .Columns(i)")
            lst.Add($"{vbTab}Next")
            lst.Add($"{vbTab}.PrimaryKey = arrPk")
            lst.Add($"End With")
            lst.Add($"{vbTab}")
            lst.Add($"{vbTab}")

        Finally
            objCnn.Close()
        End Try
        ' Lines are joined with CRLF but no line break follows the last tab-only line. Each block
        ' appended by GetTableDefs therefore starts on that same line, after the tab.
        Return String.Join(vbCrLf, lst.ToArray)
    End Function

#Region "localization"
    ''' <summary>
    ''' Sets column captions from resource strings keyed by DataSetName, table and column, passing
    ''' the column name as the second argument to GetString. NcData is skipped, so its captions stay
    ''' at the default, the column name. For NstAsm, NstOrd and NstPrt only the columns copied from
    ''' NestAsm or NestOrd are set. The copied NcData columns keep their names as captions.
    ''' </summary>
    Public Sub Localize()
        Try
            For Each tbl As DataTable In MyBase.Tables
                Select Case tbl.TableName
                    Case "NcData"
                        'nothing to do
                    Case "NstAsm"
                        For Each col As DataColumn In MyBase.Tables("NestAsm").Columns
                            ' The key uses NestAsm, not NstAsm. Column AsmPrtCount in NstAsm is
                            ' looked up as
                            ' DataSet_Camman_Table_NestAsm_Column_AsmPrtCount_Caption, the same
                            ' key as in NestAsm itself.
                            tbl.Columns(col.ColumnName).Caption = clsGlobal.RmI.GetString($"DataSet_{MyBase.DataSetName}_Table_{"NestAsm"}_Column_{col.ColumnName}_Caption", col.ColumnName)
                        Next
                    Case "NstOrd"
                        For Each col As DataColumn In MyBase.Tables("NestOrd").Columns
                            ' NstOrd reuses the NestOrd keys in the same way, so both tables show
                            ' identical captions for the order columns.
                            tbl.Columns(col.ColumnName).Caption = clsGlobal.RmI.GetString($"DataSet_{MyBase.DataSetName}_Table_{"NestOrd"}_Column_{col.ColumnName}_Caption", col.ColumnName)
                        Next
                    Case "NstPrt"
                        For Each col As DataColumn In MyBase.Tables("NestAsm").Columns
                            tbl.Columns(col.ColumnName).Caption = clsGlobal.RmI.GetString($"DataSet_{MyBase.DataSetName}_Table_{"NestAsm"}_Column_{col.ColumnName}_Caption", col.ColumnName)
                        Next
                    Case Else
                        For Each col As DataColumn In tbl.Columns
                            ' Every remaining table takes this branch, NestAsm and NestOrd
                            ' included, with the key built from the table's own name.
                            col.Caption = clsGlobal.RmI.GetString($"DataSet_{MyBase.DataSetName}_Table_{tbl.TableName}_Column_{col.ColumnName}_Caption", col.ColumnName)
                        Next
                End Select
            Next

        Catch ex As Exception
            ' A failure keeps the captions set so far and is reported by a message box.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the resource text for a relation. When the lookup yields an empty string, it builds
    ''' a label from the FK_&lt;child&gt;_&lt;parent&gt; name: FK_NestPrgPrt_NestPrg gives NestPrg 1
    ''' - ∞ NestPrgPrt, and both FK_NestAsm_NcData_1 and _2 give NcData 1 - ∞ NestAsm. A name with
    ''' fewer than three parts, or a Nothing result, throws inside the Try, and the raw name is
    ''' returned.
    ''' </summary>
    Public Function LocalizeRelationName(relationName As String) As String
        Try
            Dim result As String = clsGlobal.RmI.GetString($"DataSet_{MyBase.DataSetName}_Relation_{relationName}_Caption", "")
            If result.Length = 0 Then
                Dim arr() As String = relationName.Split("_"c)
                result = arr(2) & " 1 - ∞ " & arr(1)
            End If
            Return result
        Catch ex As Exception
            Return relationName
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns column names either for a table or for one of four prefix-based groups of NcData
    ''' columns. Group names match case-insensitively through ToUpper, and any other value is used
    ''' as a table name. For an unknown table, Tables returns Nothing, the access to Columns throws,
    ''' a message box is shown and an empty list is returned.
    ''' </summary>
    Public Function GetLstDataColumn(strTablename As String) As List(Of String)
        Dim lst As New List(Of String)

        Try
            Dim tbl As System.Data.DataTable = Nothing

            Select Case strTablename.ToUpper
                Case "DATA"
                    tbl = Me.Tables("NcData")
                    For Each col As DataColumn In tbl.Columns
                        ' AndAlso binds tighter than OrElse, so this reads: starts with Filename,
                        ' or starts with none of the eight group prefixes. With the current
                        ' columns it keeps 28 names. DataType is kept because Data is not the
                        ' prefix Date, while ElecRefFilename is dropped, since the Filename test
                        ' only looks at the start of the name.
                        If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse Not col.ColumnName.StartsWith("Elec", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Text", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Long", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Double", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Date", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Integer", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Memo", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso Not col.ColumnName.StartsWith("Nest", StringComparison.CurrentCultureIgnoreCase) Then
                            lst.Add(col.ColumnName)
                        End If
                    Next
                Case "ELECTRODE"
                    tbl = Me.Tables("NcData")
                    For Each col As DataColumn In tbl.Columns
                        ' Filename plus the 22 Elec columns, 23 names. Filename is included in
                        ' each group, so every list carries the NcData key.
                        If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Elec", StringComparison.CurrentCultureIgnoreCase) _
                            Then lst.Add(col.ColumnName)
                    Next
                Case "EXTRA"
                    tbl = Me.Tables("NcData")
                    For Each col As DataColumn In tbl.Columns
                        ' Filename plus the 35 Text, Long, Double, Date, Integer and Memo columns,
                        ' 36 names. No other NcData column starts with one of these prefixes.
                        If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Text", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Long", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Double", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Date", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Integer", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Memo", StringComparison.CurrentCultureIgnoreCase) _
                            Then lst.Add(col.ColumnName)
                    Next
                Case "NEST"
                    tbl = Me.Tables("NcData")
                    For Each col As DataColumn In tbl.Columns
                        ' Filename plus the 10 Nest columns, 11 names.
                        If col.ColumnName.StartsWith("Filename", StringComparison.CurrentCultureIgnoreCase) _
                            OrElse col.ColumnName.StartsWith("Nest", StringComparison.CurrentCultureIgnoreCase) _
                            Then lst.Add(col.ColumnName)
                    Next
                Case Else
                    ' Other names are looked up as tables and listed in column order; for example,
                    ' Machine yields its 24 columns starting with Machine.
                    tbl = Me.Tables(strTablename)
                    For Each col As DataColumn In tbl.Columns
                        lst.Add(col.ColumnName)
                    Next
            End Select

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

        Return lst
    End Function
    ''' <summary>
    ''' Builds a comma-separated column list for SQL text from GetLstDataColumn, prefixing each name
    ''' with the alias and a dot when one is given. For example, NestMode with alias m gives
    ''' m.NestMode. Because GetLstDataColumn handles its own errors, an unknown table yields an
    ''' empty string after its message box, and a Nothing alias also ends in an empty string.
    ''' </summary>
    Public Function GetStrDataColumns(strTablename As String, Optional strAlias As String = "") As String
        Dim str As String = ""

        Try
            Dim lst As List(Of String) = Me.GetLstDataColumn(strTablename)
            If strAlias.Length > 0 Then
                For i As Integer = 0 To lst.Count - 1
                    lst(i) = strAlias & "." & lst(i)
                Next
            End If
            str = Join(lst.ToArray, ", ")
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Merges rows from an XML file into MachineLocal. The path comes from
    ''' EvteVik.GetFileMachineLocal for strDcKey, and when no such file exists the table is left
    ''' unchanged. The file is first read into a schema-only clone, so ReadXml sees the same
    ''' columns, key and attribute mapping, and the rows are then imported one at a time.
    ''' </summary>
    Public Sub FillMachineLocal(strDcKey As String)
        Dim pcfn As String = EvteVik.EvteVik.GetFileMachineLocal(strDcKey)
        If IO.File.Exists(pcfn) Then
            Dim tbl As DataTable = Me.Tables("MachineLocal").Clone
            ' ReadXml sits outside the per-row Try, so an exception from reading the file reaches
            ' the caller.
            tbl.ReadXml(pcfn)
            For Each row As System.Data.DataRow In tbl.Rows
                Try
                    ' Each import is tried on its own. A row rejected by the table's key or by its
                    ' relation to Machine is skipped silently, while the remaining rows still
                    ' load.
                    Me.Tables("MachineLocal").ImportRow(row)
                Catch ex As Exception
                End Try
            Next
            ' AcceptChanges marks the imported rows, and any pending changes already in the table,
            ' as unchanged, so GetChanges and later change tracking do not report them as added.
            Me.Tables("MachineLocal").AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Same clone, read and import pattern as FillMachineLocal, for the table keyed by Machine and
    ''' DncName, using the file from GetFileMachineLocalDnc.
    ''' </summary>
    Public Sub FillMachineLocalDnc(strDcKey As String)
        Dim pcfn As String = EvteVik.EvteVik.GetFileMachineLocalDnc(strDcKey)
        If IO.File.Exists(pcfn) Then
            ' Table lookup by name ignores case when only one table matches, so MachineLocalDNC
            ' resolves to the MachineLocalDnc table created in Initialize.
            Dim tbl As DataTable = Me.Tables("MachineLocalDNC").Clone
            tbl.ReadXml(pcfn)
            For Each row As System.Data.DataRow In tbl.Rows
                Try
                    Me.Tables("MachineLocalDNC").ImportRow(row)
                Catch ex As Exception
                End Try
            Next
            Me.Tables("MachineLocalDNC").AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for MachineDirJob, using the file from GetFileMachineDirJob. A row repeating a
    ''' Machine and Dir pair already present is skipped by the per-row Try.
    ''' </summary>
    Public Sub FillMachineDirJob(strDcKey As String)
        Dim pcfn As String = EvteVik.EvteVik.GetFileMachineDirJob(strDcKey)
        If IO.File.Exists(pcfn) Then
            Dim tbl As DataTable = Me.Tables("MachineDirJob").Clone
            tbl.ReadXml(pcfn)
            For Each row As System.Data.DataRow In tbl.Rows
                Try
                    Me.Tables("MachineDirJob").ImportRow(row)
                Catch ex As Exception
                End Try
            Next
            Me.Tables("MachineDirJob").AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for MachineDirNc, keyed by Machine and Dir, using the file from
    ''' GetFileMachineDirNc.
    ''' </summary>
    Public Sub FillMachineDirNc(strDcKey As String)
        Dim pcfn As String = EvteVik.EvteVik.GetFileMachineDirNc(strDcKey)
        If IO.File.Exists(pcfn) Then
            Dim tbl As DataTable = Me.Tables("MachineDirNc").Clone
            tbl.ReadXml(pcfn)
            For Each row As System.Data.DataRow In tbl.Rows
                Try
                    Me.Tables("MachineDirNc").ImportRow(row)
                Catch ex As Exception
                End Try
            Next
            Me.Tables("MachineDirNc").AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for MachineDirOpt, keyed by Machine and Dir, using the file from
    ''' GetFileMachineDirOpt.
    ''' </summary>
    Public Sub FillMachineDirOpt(strDcKey As String)
        Dim pcfn As String = EvteVik.EvteVik.GetFileMachineDirOpt(strDcKey)
        If IO.File.Exists(pcfn) Then
            Dim tbl As DataTable = Me.Tables("MachineDirOpt").Clone
            tbl.ReadXml(pcfn)
            For Each row As System.Data.DataRow In tbl.Rows
                Try
                    Me.Tables("MachineDirOpt").ImportRow(row)
                Catch ex As Exception
                End Try
            Next
            Me.Tables("MachineDirOpt").AcceptChanges()
        End If
    End Sub

End Class
