' Converts grid text and other inputs for numeric properties into the property's own numeric type,
' clamping to any LocalizedMinMaxAttribute on the property. Conversion failures fall back to the
' base TypeConverter in both directions.
Imports System.ComponentModel
Imports System.Globalization

Public Class LocalizedNumericUpDownTypeConverter : Inherits TypeConverter
  Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
    Return True
  End Function
  Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value__1 As Object) As Object
    Try
      Dim str As String
      If Not (TypeOf value__1 Is String) Then
        str = Convert.ChangeType(value__1, context.PropertyDescriptor.PropertyType).ToString()
      Else
        str = TryCast(value__1, String)
      End If

      Dim numValue As Decimal
      ' Parsing uses the current thread culture, not the culture argument. Unparsable text becomes
      ' 1 before clamping, so "abc" with a range of 5 to 10 ends as 5.
      If Not Decimal.TryParse(str, numValue) Then numValue = 1

      Dim atrValid As LocalizedMinMaxAttribute = CType(context.PropertyDescriptor.Attributes(GetType(LocalizedMinMaxAttribute)), LocalizedMinMaxAttribute)
      If atrValid IsNot Nothing Then numValue = atrValid.PutInRange(numValue) 'Käcka in inom giltiga gänsen

      ' Returned in the property's type, so a clamped Decimal becomes an Integer for an Integer
      ' property.
      Return Convert.ChangeType(numValue, context.PropertyDescriptor.PropertyType)
    Catch
      Return MyBase.ConvertFrom(context, culture, value__1)
    End Try
  End Function
  Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
    Try
      ' Text is produced after converting to the property type, so 3.0D for an Integer property
      ' shows as "3".
      If destinationType = GetType(String) Then
        Return Convert.ChangeType(value, context.PropertyDescriptor.PropertyType).ToString()
      Else
        Return Convert.ChangeType(value, destinationType)
      End If
    Catch
    End Try
    Return MyBase.ConvertTo(context, culture, value, destinationType)
  End Function
End Class
