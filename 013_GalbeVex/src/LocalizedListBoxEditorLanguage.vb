' Lets a property grid pick a language from a drop-down list filled from RmE's available
' languages. A click closes the drop-down, and Escape is recorded so the original value is kept.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class LocalizedListBoxEditorLanguage
  Inherits UITypeEditor

  Private _edSvc As IWindowsFormsEditorService
  Private WithEvents _ListBox As ListBox
  Private _EscapePressed As Boolean

  Public Overloads Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      Return UITypeEditorEditStyle.DropDown
    End If

    Return UITypeEditorEditStyle.None
  End Function

  Public Overloads Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing And provider IsNot Nothing Then
      ' The list is filled once per editor instance, so RmE must already be set when the first
      ' edit opens, and languages added later will not appear.
      If _ListBox Is Nothing Then
        _ListBox = New ListBox()
        _ListBox.Height = 125
        _ListBox.BackColor = Color.GhostWhite

        For Each Item As String In LocalizedGlobal.RmE.GetAvailableLanguages
          _ListBox.Items.Add(Item)
        Next

      End If

      ' Reset on every edit, since the flag would otherwise stay set from an earlier Escape.
      _EscapePressed = False

      If value Is Nothing Then
        value = ""
      End If

      ' With no exact match (-1), nothing is selected.
      _ListBox.SelectedIndex = _ListBox.FindStringExact(CStr(value))

      ' Use an IWindowsFormsEditorService to display a 
      ' drop-down UI in the Properties window.
      _edSvc = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

      If _edSvc IsNot Nothing Then
        ' Display drop-down UI.
        _edSvc.DropDownControl(_ListBox)
      End If

      ' Escape, or no item selected, keeps the original value, or "" if it was Nothing.
      If _EscapePressed OrElse _ListBox.SelectedIndex = -1 Then
        Return value
      End If

      ' Text is the selected item's text here, so the chosen language name is returned as a
      ' string.
      Return _ListBox.Text

    End If

    Return MyBase.EditValue(context, provider, value)

  End Function

  Private Sub _ListBox_Click(sender As Object, e As EventArgs) Handles _ListBox.Click
    If _edSvc IsNot Nothing Then
      _edSvc.CloseDropDown()
    End If
  End Sub

  ''' <summary>
  ''' Flags Escape so that EditValue, once DropDownControl returns, keeps the old value instead of
  ''' the list's selection.
  ''' </summary>
  Private Sub _ListBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _ListBox.PreviewKeyDown
    If e.KeyCode = Keys.Escape Then
      _EscapePressed = True
    End If
  End Sub

End Class
