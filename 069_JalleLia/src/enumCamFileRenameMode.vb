''' <summary>
''' Lists file rename modes; each XmlEnum string equals its member's number, so XML serialization
''' writes the digits 0 to 4 instead of member names.
''' </summary>
Public Enum enumCamFileRenameMode
    <Xml.Serialization.XmlEnum("0"), ComponentModel.Description("RenameIgnore")>
    RenameIgnore = 0
    <Xml.Serialization.XmlEnum("1"), ComponentModel.Description("RenameAll")>
    RenameAll = 1
    <Xml.Serialization.XmlEnum("2"), ComponentModel.Description("RenameEqual")>
    RenameEqual = 2
    <Xml.Serialization.XmlEnum("3"), ComponentModel.Description("RenameLike")>
    RenameLike = 3
    <Xml.Serialization.XmlEnum("4"), ComponentModel.Description("RenameLikeWithSubDir")>
    RenameLikeWithSubDir = 4
End Enum
