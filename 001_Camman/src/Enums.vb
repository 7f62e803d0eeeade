' Enumerations shared across the program for export and import options, measurement direction and
' table choice. Every enum after the first two gives each member an XmlEnum attribute, so
' XmlSerializer writes and reads the quoted digit string instead of the member name. Each such
' member also has a Description attribute holding display text that reflection can read.
Imports System.ComponentModel
Imports System.Xml.Serialization

#Region " Enumerazioni pubbliche "
'----------------------------------------------------------------------------------------------------
' ENUM
'----------------------------------------------------------------------------------------------------
'----------------------------------------------------------------------------------------------------
Public Enum MeasureDirection
    ''' <summary>
    ''' Chooses between horizontal and vertical pixels-per-inch in the SomeUtils twips/pixel
    ''' conversions.
    ''' </summary>
    Horizontal
    Vertical
End Enum

Public Enum enumExpCallMode
    ToDir
    ToDb
    ToZip
End Enum

Public Enum enumExpDirDefaultMode
    ''' <summary>
    ''' The XmlEnum text matches each implicit value (0, 1, 2) and is the stored form, so changing
    ''' it stops XML saved earlier from deserializing.
    ''' </summary>
    <XmlEnum("0"), Description("<Temp>\<Filename>")> DirDefT
    <XmlEnum("1"), Description("<Temp/Db>\<Filename>")> DirDefF
    <XmlEnum("2"), Description("<Temp/Db>\<Machine>")> DirDefM
End Enum
Public Enum enumExpDirMode
    <XmlEnum("0"), Description("Machine NcExportDirectory")> DbNcExpDir
    <XmlEnum("1"), Description("Machine ExportDirectory")> DbExpDir
    <XmlEnum("2"), Description("Selected Directory")> SelDir
End Enum

Public Enum enumExpMode
    <XmlEnum("0"), Description("Data & Files Copy")> DataCopyFilesCopy
    <XmlEnum("1"), Description("Data Copy & Files Move")> DataCopyFilesMove
    <XmlEnum("2"), Description("Data & Files Move")> DataMoveFilesMove
End Enum
Public Enum enumExpModeZip
    <XmlEnum("0"), Description("Copy")> Copy
    <XmlEnum("1"), Description("Move")> Move
End Enum
Public Enum enumExpRowModeD
    ''' <summary>
    ''' Numbering starts at 1, and AddUpdate = 3 equals Add Or Update (1 Or 2); no member has the
    ''' value 0.
    ''' </summary>
    <XmlEnum("1"), Description("Add")> Add = 1
    <XmlEnum("2"), Description("Update")> Update = 2
    <XmlEnum("3"), Description("Add & Update")> AddUpdate = 3
End Enum
Public Enum enumExpRowModeM
    <XmlEnum("0"), Description("Ignore")> Ignore
    <XmlEnum("1"), Description("Add")> Add
End Enum

Public Enum enumImpDsRowState
    <XmlEnum("0"), Description("All")> All = 0
    ''' <summary>
    ''' Reuses the DataRowState flags: Added is 4 and Modified is 16, so Added_Modified is 4 + 16 =
    ''' 20, the same as Or because the bits don't overlap.
    ''' </summary>
    <XmlEnum("4"), Description("Added")> Added = DataRowState.Added
    <XmlEnum("16"), Description("Modified")> Modified = DataRowState.Modified
    <XmlEnum("20"), Description("Added_Modified")> Added_Modified = DataRowState.Added + DataRowState.Modified
End Enum
Public Enum enumImpModeFiles
    <XmlEnum("0"), Description("DirJob")> DirJob
    <XmlEnum("1"), Description("DirNc")> DirNc
End Enum



Public Enum enumTable
    ''' <summary>
    ''' XmlEnum text runs from 0 to 8, in step with the implicit values.
    ''' </summary>
    <XmlEnum("0"), Description("Machine")> Machine
    <XmlEnum("1"), Description("NcData")> NcData
    <XmlEnum("2"), Description("NestAsm")> NestAsm
    <XmlEnum("3"), Description("NestOrd")> NestOrd
    <XmlEnum("4"), Description("NestCut")> NestCut
    <XmlEnum("5"), Description("NestPrg")> NestPrg
    <XmlEnum("6"), Description("NestPrgPrt")> NestPrgPrt
    <XmlEnum("7"), Description("NestMode")> NestMode
    <XmlEnum("8"), Description("Serialnumber")> Serialnumber
End Enum

#End Region

#Region " Enumerazioni Interne "




#End Region
