' A modal editor that opens dlgStrArray with the property's display name, the current value as
' text and ";". It returns the dialog's EditText only when the user confirms with OK.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Public Class LocalizedStrArrayEditor
  Inherits UITypeEditor

	Private service As IWindowsFormsEditorService

	Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then
      service = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
      If service IsNot Nothing Then
        Dim strArray As String = ""
        ' A Nothing value becomes an empty string, so the dialog always receives text.
        If value IsNot Nothing Then strArray = value.ToString()

        Dim dlg As New dlgStrArray(context.PropertyDescriptor.DisplayName, strArray, ";")
        With dlg
          If .ShowDialog = Windows.Forms.DialogResult.OK Then
            value = .EditText
          End If
        End With
        dlg.Dispose()
      End If
    End If
    Return value
  End Function
  ''' <summary>
  ''' The modal button is offered only when an instance exists; otherwise the base editor's style
  ''' applies.
  ''' </summary>
  Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      Return UITypeEditorEditStyle.Modal
    Else
      Return MyBase.GetEditStyle(context)
    End If
  End Function

End Class
