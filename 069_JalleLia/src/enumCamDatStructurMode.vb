''' <summary>Unkown Idex in order to avoid database values!
''' The value is stored in the database DataNc#
''' Only if intDatStructurMode = enumCamDatStructurMode.Nc is never stored in database!</summary>
Public Enum enumCamDatStructurMode
    ''' <summary>
    ''' The descriptions show the folder nesting. For example, DirDatNc puts the NC file in a DAT
    ''' folder inside the NC directory.
    ''' </summary>
    <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("<NC-File>")>
    Nc = 0
    <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("<DAT-File>\<NC-File>")>
    DatNc = 1
    <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("<NC-Directory>\<DAT-File>\<NC-File>")>
    DirDatNc = 2
End Enum
