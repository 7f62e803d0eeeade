Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

''' <summary>
''' Dictionary that XmlSerializer can write and read: one "item" element per entry with a "key"
''' and a "value" element. Object values keep their type through xsi:type.
''' </summary>
<XmlRoot("dictionary")>
Public Class SerializableDictionary(Of TKey, TValue)
  Inherits Dictionary(Of TKey, TValue)
  Implements IXmlSerializable

  Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
    Return Nothing
  End Function

  Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
    Dim keySerializer As New XmlSerializer(GetType(TKey))
    Dim valueSerializer As New XmlSerializer(GetType(TValue))
    ' The flag is read before the first Read, because after it the reader has left the start tag.
    ' An empty <dictionary/> has no end tag, so the method returns without calling the
    ' ReadEndElement below.
    Dim isEmpty As Boolean = reader.IsEmptyElement
    reader.Read()
    If isEmpty Then Exit Sub
    reader.MoveToContent()
    ' Each pass consumes one whole item element, so the loop stops at the wrapper's end tag.
    While reader.NodeType <> XmlNodeType.EndElement
      reader.ReadStartElement("item")
      reader.ReadStartElement("key")
      Dim key As TKey = CType(keySerializer.Deserialize(reader), TKey)
      reader.ReadEndElement()
      reader.ReadStartElement("value")
      Dim value As TValue = CType(valueSerializer.Deserialize(reader), TValue)
      reader.ReadEndElement()
      ' Add throws on a key that appears twice in the file.
      Me.Add(key, value)
      reader.ReadEndElement()
      ' Skips whitespace between items, so the loop test sees the next item or the end tag.
      reader.MoveToContent()
    End While
    ' Consumes the wrapper's end tag, leaving the reader after the dictionary.
    reader.ReadEndElement()
  End Sub

  ''' <summary>
  ''' The caller writes the wrapper element, so only the items are written here.
  ''' </summary>
  Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
    Dim keySerializer As New XmlSerializer(GetType(TKey))
    Dim valueSerializer As New XmlSerializer(GetType(TValue))
    For Each pair As KeyValuePair(Of TKey, TValue) In Me
      writer.WriteStartElement("item")
      writer.WriteStartElement("key")
      ' The serializer writes its own element for the key, such as <string> for a String key,
      ' inside "key".
      keySerializer.Serialize(writer, pair.Key)
      writer.WriteEndElement()
      writer.WriteStartElement("value")
      valueSerializer.Serialize(writer, pair.Value)
      writer.WriteEndElement()
      writer.WriteEndElement()
    Next
  End Sub

End Class
