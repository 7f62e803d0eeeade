' Shows a NumericUpDown drop-down for properties that carry a LocalizedMinMaxAttribute, set up
' from its range, step and decimal places. The chosen value is returned in the property's own
' type. Without the attribute or the editor service, or on any exception, the incoming value is
' returned unchanged.
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Design

Public Class LocalizedNumericUpDownTypeEditor : Inherits UITypeEditor
  Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
    If context Is Nothing OrElse context.Instance Is Nothing Then Return MyBase.GetEditStyle(context)
    ' Read-only properties get no drop-down button.
    Return If(context.PropertyDescriptor.IsReadOnly, UITypeEditorEditStyle.None, UITypeEditorEditStyle.DropDown)
  End Function
  Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
    Try
      If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then Return value

      Dim editorService As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
      If editorService Is Nothing Then Return value

      Dim atrCustom As LocalizedMinMaxAttribute = CType(context.PropertyDescriptor.Attributes(GetType(LocalizedMinMaxAttribute)), LocalizedMinMaxAttribute)
      ' PutInRange clamps the current value before it is assigned, because NumericUpDown.Value
      ' throws outside Minimum to Maximum; for example, 250 with Max 200 opens at 200.
      If atrCustom IsNot Nothing Then
         'Vis en talboks
        Dim numericUpDown As New NumericUpDown() With {.Size = New Size(60, 120), .Minimum = atrCustom.Min, .Maximum = atrCustom.Max, .Increment = atrCustom.Increment, .DecimalPlaces = atrCustom.DecimalPlaces, .Value = atrCustom.PutInRange(value)}

        'Vis dialog
        editorService.DropDownControl(numericUpDown) 'Markerade värden efter aktivitet returneras
        ' The designer is notified after every close, even when the value did not change.
        context.OnComponentChanged()

        'Lägg in värde i propertygrid
        Return Convert.ChangeType(numericUpDown.Value, context.PropertyDescriptor.PropertyType)
      End If
    Catch
    End Try

    Return value
  End Function
End Class
