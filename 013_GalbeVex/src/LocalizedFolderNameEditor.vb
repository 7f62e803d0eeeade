' Replaces the base folder editor with a FolderBrowserDialog that opens at the current value and
' returns the selected path only when the user confirms with OK.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class LocalizedFolderNameEditor : Inherits FolderNameEditor
  Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
    Dim dlg As New FolderBrowserDialog
    With dlg
      .SelectedPath = CStr(value)
      If .ShowDialog = Windows.Forms.DialogResult.OK Then
        value = .SelectedPath
      End If
    End With
    dlg.Dispose()
    Return value
  End Function
End Class
