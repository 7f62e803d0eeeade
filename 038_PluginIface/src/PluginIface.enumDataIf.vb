Imports System.ComponentModel
Imports System.Xml.Serialization

'muss als String gespeichert werden
Public Enum enumDataEditMode
    ''' <summary>
    ''' XmlSerializer writes the XmlEnum text "0" to "4", so renaming a member keeps stored XML
    ''' readable, but changing that text breaks reading existing files.
    ''' </summary>
    <Description("SingleEdit"), XmlEnum("0")> SingleEdit = 0
    <Description("SingleEditWithVersionReleased"), XmlEnum("1")> SingleEditVerRel = 1
    <Description("SingleEditWithVersionReleasedAndStored"), XmlEnum("2")> SingleEditVerRelStored = 2
    <Description("FreeEdit"), XmlEnum("3")> FreeEdit = 3
    <Description("MultiEdit"), XmlEnum("4")> MultiEdit = 4

End Enum

'Tree nodes of a plugin pane: stored as the number, 0 = Collapsed
Public Enum EnumNodeExpandMode
    Collapsed = 0
    Expanded = 1
End Enum
