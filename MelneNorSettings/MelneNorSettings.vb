Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Settings store kept in one XML file. Each key holds one value of any type: text for the types
''' whose TypeConverter reads back an invariant string (String, numbers, Boolean, Size, Point, Color,
''' Font ...), the number for enums, XmlSerializer output for lists and other objects. A missing
''' file means every key gives its default; Save writes the file.
''' </summary>
Public Class MelneNorSettings

  Private ReadOnly _Path As String
  ' A value read from the file stays an XElement until its key is first read. Keys ignore case.
  Private ReadOnly _Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

  Public Sub New(ByVal fileName As String)
    _Path = fileName
    If File.Exists(fileName) Then
      For Each el As XElement In XDocument.Load(fileName, LoadOptions.PreserveWhitespace).Root.Elements("Setting")
        _Values(CStr(el.Attribute("Key"))) = el
      Next
    End If
  End Sub

  Public ReadOnly Property Path() As String
    Get
      Return _Path
    End Get
  End Property

  ''' <summary>The stored value, or defaultValue when the key is missing or its value can't be read.</summary>
  Default Public Property Item(ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
    Get
      Dim value As Object = Nothing
      If Not _Values.TryGetValue(key, value) Then Return defaultValue
      Dim el As XElement = TryCast(value, XElement)
      If el IsNot Nothing Then
        Try
          value = FromElement(el, defaultValue)
        Catch ex As Exception
          Return defaultValue
        End Try
        _Values(key) = value
      End If
      Return value
    End Get
    Set(ByVal value As Object)
      _Values(key) = value
    End Set
  End Property

  Public Property Value(ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
    Get
      Return Item(key, defaultValue)
    End Get
    Set(ByVal value As Object)
      Item(key) = value
    End Set
  End Property

  Public Property Settings(ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
    Get
      Return Item(key, defaultValue)
    End Get
    Set(ByVal value As Object)
      Item(key) = value
    End Set
  End Property

  Public Property Setting(ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
    Get
      Return Item(key, defaultValue)
    End Get
    Set(ByVal value As Object)
      Item(key) = value
    End Set
  End Property

  Public Property Content(ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
    Get
      Return Item(key, defaultValue)
    End Get
    Set(ByVal value As Object)
      Item(key) = value
    End Set
  End Property

  Public Property Prop(ByVal key As String, Optional ByVal defaultValue As Object = Nothing) As Object
    Get
      Return Item(key, defaultValue)
    End Get
    Set(ByVal value As Object)
      Item(key) = value
    End Set
  End Property

  Public Function ContainsKey(ByVal key As String) As Boolean
    Return _Values.ContainsKey(key)
  End Function

  Public Sub Save()
    Dim root As New XElement("Settings")
    For Each pair As KeyValuePair(Of String, Object) In _Values
      Dim el As XElement = TryCast(pair.Value, XElement)
      If el Is Nothing Then el = ToElement(pair.Key, pair.Value)
      If el IsNot Nothing Then root.Add(el)
    Next
    Dim dir As String = IO.Path.GetDirectoryName(_Path)
    If dir <> "" Then Directory.CreateDirectory(dir)
    root.Save(_Path)
  End Sub

  Private Shared Function IsText(ByVal t As Type) As Boolean
    Dim tc As TypeConverter = TypeDescriptor.GetConverter(t)
    Return t Is GetType(String) OrElse (tc.CanConvertFrom(GetType(String)) AndAlso tc.CanConvertTo(GetType(String)) AndAlso Not GetType(IEnumerable).IsAssignableFrom(t))
  End Function

  ''' <summary>The item type of a list of text-convertible objects that have no settable property; else Nothing.</summary>
  Private Shared Function TextItemType(ByVal t As Type) As Type
    Dim it As Type = t.GetInterfaces.Where(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(IList(Of ))).Select(Function(i) i.GetGenericArguments(0)).FirstOrDefault
    If it Is Nothing OrElse it Is GetType(String) OrElse Not IsText(it) OrElse it.GetProperties.Any(Function(pi) pi.CanWrite) Then Return Nothing
    Return it
  End Function

  ''' <summary>The value as a Setting element; Nothing when it can't be written.</summary>
  Private Shared Function ToElement(ByVal key As String, ByVal value As Object) As XElement
    Dim el As New XElement("Setting", New XAttribute("Key", key))
    If value Is Nothing Then Return el
    Dim t As Type = value.GetType
    el.Add(New XAttribute("Type", t.AssemblyQualifiedName))
    Try
      If t.IsEnum Then
        el.Value = Convert.ToInt64(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
      ElseIf IsText(t) Then
        el.Value = TypeDescriptor.GetConverter(t).ConvertToInvariantString(value)
      ElseIf TextItemType(t) IsNot Nothing Then
        ' A list of objects that XmlSerializer can't write (read-only properties) is kept as their text.
        For Each item As Object In CType(value, IList)
          el.Add(New XElement("Item", TypeDescriptor.GetConverter(TextItemType(t)).ConvertToInvariantString(item)))
        Next
      Else
        Dim doc As New XDocument
        Using w As Xml.XmlWriter = doc.CreateWriter()
          Call New XmlSerializer(t).Serialize(w, value)
        End Using
        el.Add(doc.Root)
      End If
    Catch ex As Exception
      Return Nothing
    End Try
    Return el
  End Function

  Private Shared Function FromElement(ByVal el As XElement, ByVal defaultValue As Object) As Object
    Dim typeName As String = CStr(el.Attribute("Type"))
    If typeName Is Nothing Then Return Nothing
    Dim t As Type = FindType(typeName)
    If t Is Nothing AndAlso defaultValue IsNot Nothing Then t = defaultValue.GetType
    If t Is Nothing Then Return el.Value
    If t.IsEnum Then Return [Enum].ToObject(t, Long.Parse(el.Value, CultureInfo.InvariantCulture))
    If el.Elements("Item").Any AndAlso TextItemType(t) IsNot Nothing Then
      Dim lst As IList = CType(Activator.CreateInstance(t), IList)
      For Each item As XElement In el.Elements("Item")
        lst.Add(TypeDescriptor.GetConverter(TextItemType(t)).ConvertFromInvariantString(item.Value))
      Next
      Return lst
    End If
    ' Parsed again without the file's whitespace, which the serializers don't expect.
    If el.HasElements Then Return New XmlSerializer(t).Deserialize(XElement.Parse(el.Elements.First.ToString).CreateReader)
    Return TypeDescriptor.GetConverter(t).ConvertFromInvariantString(el.Value)
  End Function

  ''' <summary>The type, looked up first in the assemblies already loaded (any version).</summary>
  Private Shared Function FindType(ByVal typeName As String) As Type
    Try
      Return Type.GetType(typeName,
                          Function(an) If(AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.GetName().Name = an.Name), Reflection.Assembly.Load(an)),
                          Nothing, False)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

End Class
