Imports System.ComponentModel

''' <summary>
''' Wraps a property descriptor, forwards value access to it, and replaces category, description and
''' display name with resource strings read once in the constructor.
''' </summary>
Public Class LocalizedPropertyDescriptor
  Inherits PropertyDescriptor

  Private _propertyDescriptor As PropertyDescriptor
  ''' <summary>
  ''' These empty defaults stay if the lookup in the constructor throws, so the grid gets "" and not
  ''' Nothing.
  ''' </summary>
  Private _localizedCategory As String = "" 'Dirty fix
  Private _localizedDescription As String = "" 'Dirty fix
  Private _localizedDisplayName As String = "" 'Dirty fix

  Public Sub New(ByVal basePropertyDescriptor As PropertyDescriptor)
    ' The base constructor copies the wrapped descriptor's attributes, so editor, converter and
    ' LocalizedMinMaxAttribute lookups still find them.
    MyBase.New(basePropertyDescriptor)

    _propertyDescriptor = basePropertyDescriptor

    Try
      ' Resource keys are built as type name, underscore, property name; for a type Settings with
      ' property Timeout the category key is "Settings_Timeout_Category".
      Dim prefix As String = basePropertyDescriptor.ComponentType.Name & "_" & basePropertyDescriptor.Name
      If LocalizedGlobal.RmE IsNot Nothing Then
        ' The second argument for description and display name is the original Description or
        ' DisplayName of the property.
        _localizedCategory = LocalizedGlobal.RmE.GetString(prefix & "_Category", basePropertyDescriptor.Category)
        _localizedDescription = LocalizedGlobal.RmE.GetString(prefix & "_Description", basePropertyDescriptor.Description)
        _localizedDisplayName = LocalizedGlobal.RmE.GetString(prefix & "_DisplayName", basePropertyDescriptor.DisplayName)
			Else
        ' Without RmE the texts from the property's own attributes are kept.
        _localizedCategory = basePropertyDescriptor.Category
        _localizedDescription = basePropertyDescriptor.Description
        _localizedDisplayName = basePropertyDescriptor.DisplayName
      End If
    Catch ex As Exception
      ' A failure is shown to the user and the descriptor is still created with whatever texts
      ' were set.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
  End Sub
  Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
    Return _propertyDescriptor.CanResetValue(component)
  End Function
  Public Overrides ReadOnly Property ComponentType() As Type
    Get
      Return _propertyDescriptor.ComponentType
    End Get
  End Property
  Public Overrides Function GetValue(ByVal component As Object) As Object
    Return _propertyDescriptor.GetValue(component)
  End Function
  Public Overrides ReadOnly Property IsReadOnly() As Boolean
    Get
      Return _propertyDescriptor.IsReadOnly
    End Get
  End Property
  Public Overrides ReadOnly Property Name() As String
    Get
      Return _propertyDescriptor.Name
    End Get
  End Property
  Public Overrides ReadOnly Property PropertyType() As Type
    Get
      Return _propertyDescriptor.PropertyType
    End Get
  End Property
  Public Overrides Sub ResetValue(ByVal component As Object)
    _propertyDescriptor.ResetValue(component)
  End Sub
  Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
    Return _propertyDescriptor.ShouldSerializeValue(component)
  End Function
  Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
    _propertyDescriptor.SetValue(component, value)
  End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element it applies to
  '''	<summary>
  '''	Returns the localized description matching "[class-name]_[property-name]_Description" from the current ResourceManager, or the default value if the resource isn't found. 
  '''	</summary>
  Public Overrides ReadOnly Property Description() As String
    Get
      Return _localizedDescription
    End Get
  End Property

#Enable Warning BC42301 ' XML comment block must immediately precede the language element it applies to

#Disable Warning BC42301 ' XML comment block must immediately precede the language element it applies to
  '''	<summary>
  '''	Returns the localized category matching "[class-name]_[property-name]_Category" from the current ResourceManager, or the default value if the resource isn't found. 
  '''	</summary>
  Public Overrides ReadOnly Property Category() As String
    Get
      Return _localizedCategory
    End Get
  End Property

#Enable Warning BC42301 ' XML comment block must immediately precede the language element it applies to

#Disable Warning BC42301 ' XML comment block must immediately precede the language element it applies to
		'''	<summary>
		'''	Returns the localized displayname matching "[class-name]_[property-name]_DisplayName" from the current ResourceManager, or the default value if the resource isn't found. 
		'''	</summary>
		Public Overrides ReadOnly Property DisplayName() As String
    Get
      Return _localizedDisplayName
    End Get
  End Property

#Enable Warning BC42301 ' XML comment block must immediately precede the language element it applies to

End Class
