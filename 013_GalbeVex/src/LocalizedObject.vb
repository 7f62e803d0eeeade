' A base class whose instances describe themselves to the property grid through
' ICustomTypeDescriptor. Each property descriptor is wrapped in a LocalizedPropertyDescriptor, so
' the grid shows the wrapper's category, description and display name. Apart from
' GetPropertyOwner, every member delegates to TypeDescriptor with noCustomTypeDesc True, which
' reads the type's own metadata and avoids calling back into this implementation. The unfiltered
' property set is built once per instance and cached in a non-serialized field, so after
' deserialization it is rebuilt on first use.
Imports System.ComponentModel

<Serializable> _
Public MustInherit Class LocalizedObject : Implements ICustomTypeDescriptor
    ''' <summary>
    ''' Left out of serialization; after deserialization it is Nothing until GetProperties rebuilds
    ''' it.
    ''' </summary>
    <NonSerialized> _
    Private _localizedProps As PropertyDescriptorCollection

    #Region " ICustomTypeDescriptor "

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function
    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function
    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function
    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function
    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function
    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

  Public Overloads Overridable Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
    ' An unfiltered call returns the set cached by the parameterless overload; a filtered set
    ' is built on each call and not cached.
    If attributes Is Nothing OrElse attributes.Length = 0 Then Return GetProperties()
    ' Passing True skips this descriptor, returning the reflected properties filtered by
    ' attributes without recursing into this method.
    Dim original As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
    Dim localized As New PropertyDescriptorCollection(Nothing)
    For index As Integer = 0 To original.Count - 1
      localized.Add(New LocalizedPropertyDescriptor(original(index)))
    Next
    Return localized
  End Function


  ''' <summary>
  ''' The cache is per instance and never cleared, so each instance wraps its properties once and
  ''' returns the same collection afterwards.
  ''' </summary>
  Public Overloads Overridable Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
    If _localizedProps Is Nothing Then
      Dim original As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, True)
      _localizedProps = New PropertyDescriptorCollection(Nothing)
      For Each prop As PropertyDescriptor In original
        _localizedProps.Add(New LocalizedPropertyDescriptor(prop))
      Next
    End If
    Return _localizedProps
  End Function
  ''' <summary>
  ''' Returning Me makes the grid call GetValue and SetValue on this object for every descriptor,
  ''' including the wrapped ones.
  ''' </summary>
  Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

End Class
