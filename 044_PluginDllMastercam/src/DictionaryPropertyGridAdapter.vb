Imports System.ComponentModel

''' <summary>
''' One named value for the property grid: key, value, category, display name, description and whether it is read-only.
''' </summary>
Public Class DictionaryItem
    Public Property Key As String
    Public Property Value As Object
    Public Property Category As String
    Public Property DisplayName As String
    Public Property Description As String
    Public Property [ReadOnly] As Boolean

    Public Sub New(strKey As String, objValue As Object, strCategory As String, strDisplayName As String, strDescription As String, bolReadOnly As Boolean)
        Key = strKey
        Value = objValue
        Category = strCategory
        DisplayName = strDisplayName
        Description = strDescription
        [ReadOnly] = bolReadOnly
    End Sub
End Class

''' <summary>
''' Shows the items of a dictionary as the properties of one object in a property grid.
''' </summary>
Public Class DictionaryPropertyGridAdapter
    Implements ICustomTypeDescriptor

    Private ReadOnly _Dic As Dictionary(Of String, DictionaryItem)

    Public Sub New(dic As Dictionary(Of String, DictionaryItem))
        _Dic = dic
    End Sub

    Public Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return New PropertyDescriptorCollection(_Dic.Values.Select(Function(i) New DictionaryItemDescriptor(i)).ToArray)
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return GetProperties(Nothing)
    End Function

    Public Function GetPropertyOwner(pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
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
        Return Nothing
    End Function

    Public Function GetEditor(editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Private Class DictionaryItemDescriptor
        Inherits PropertyDescriptor

        Private ReadOnly _Item As DictionaryItem

        Public Sub New(item As DictionaryItem)
            MyBase.New(item.Key, Nothing)
            _Item = item
        End Sub

        Public Overrides ReadOnly Property Category As String
            Get
                Return _Item.Category
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return _Item.DisplayName
            End Get
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Return _Item.Description
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return _Item.ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(DictionaryPropertyGridAdapter)
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return If(_Item.Value Is Nothing, GetType(String), _Item.Value.GetType)
            End Get
        End Property

        Public Overrides Function GetValue(component As Object) As Object
            Return _Item.Value
        End Function

        Public Overrides Sub SetValue(component As Object, value As Object)
            _Item.Value = value
        End Sub

        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub ResetValue(component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return False
        End Function
    End Class

End Class
