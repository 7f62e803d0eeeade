' Defines the data edit modes. XmlEnum serializes each mode as its numeric text, "0" to "4", and
' Description gives a name string for each mode.
Imports System.Xml.Serialization
Imports System.ComponentModel

Public Class clsPGAllUsersSettings
    Public Enum enumDataEditMode
        <XmlEnum("0")>
        <Description("SingleEdit")> SingleEdit = 0
        <XmlEnum("1")>
        <Description("SingleEditWithVersionReleased")> SingleEditVerRel = 1
        <XmlEnum("2")>
        <Description("SingleEditWithVersionReleasedAndStored")> SingleEditVerRelStored = 2
        <XmlEnum("3")>
        <Description("FreeEdit")> FreeEdit = 3
        <XmlEnum("4")>
        <Description("MultiEdit")> MultiEdit = 4
    End Enum
End Class
