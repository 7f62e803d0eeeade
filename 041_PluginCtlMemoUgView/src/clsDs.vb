Imports System.IO

''' <summary>
''' The data set kept as XML in a memo column of the host's record. With a schema file its tables
''' and columns come from the schema; without one they are inferred from each XML read.
''' </summary>
Public Class clsDs
  Inherits DataSet

  Private ReadOnly _SchemaFile As String

  Public Sub New(ByVal schemaFile As String)
    _SchemaFile = schemaFile
    If _SchemaFile IsNot Nothing Then ReadXmlSchema(_SchemaFile)
  End Sub

  ''' <summary>The rows as XML without schema; an empty string when there are none.</summary>
  Public Function WriteXmlString() As String
    If Tables.Cast(Of DataTable).All(Function(t) t.Rows.Count = 0) Then Return String.Empty
    Using sw As New StringWriter()
      WriteXml(sw, XmlWriteMode.IgnoreSchema)
      Return sw.ToString
    End Using
  End Function

  ''' <summary>Replaces the rows by those of the XML (Nothing, empty or no XML, such as the caption the host's
  ''' CtrlsClear sets: no rows); no changes pending after.</summary>
  Public Sub ReadXmlString(ByVal xmlData As String)
    If _SchemaFile Is Nothing Then Reset() Else Clear()
    If Not String.IsNullOrEmpty(xmlData) Then
      Try
        Using sr As New StringReader(xmlData)
          ReadXml(sr)
        End Using
      Catch ex As Xml.XmlException
      End Try
    End If
    AcceptChanges()
  End Sub
End Class
