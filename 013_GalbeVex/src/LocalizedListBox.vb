' Provides a drop-down property-grid editor that lists strings from another property of the edited
' object and lets the user either pick one or edit the whole list. EditValue reads the
' LocalizedListBoxEditorAttribute on the edited property to learn the list property's name and
' list type. GetLstProperty then loads that ObservableCollection through reflection. A panel
' holding a ListBox and an Edit button is shown in the drop-down. A click in the list closes it,
' and Escape, caught in PreviewKeyDown, makes EditValue return the incoming value. The Edit button
' passes the list to dlgStrArray and writes the result back into the collection object the getter
' returned.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Public Class LocalizedListBox
  Inherits UITypeEditor

  ''' <summary>
  ''' Read from the edited property's descriptor on each EditValue call; Listname selects the list
  ''' to load and Listtype is forwarded to the Edit dialog.
  ''' </summary>
  Private editorAttribute As LocalizedListBoxEditorAttribute
  ''' <summary>
  ''' Kept in a field so the list's Click handler can close the drop-down that EditValue opened.
  ''' </summary>
  Private _edSvc As IWindowsFormsEditorService
  Private WithEvents _Panel As Panel, _ListBox As ListBox, _Button As Button
  ''' <summary>
  ''' Reset before each drop-down and set only by PreviewKeyDown; when it is True, EditValue hands
  ''' back the incoming value.
  ''' </summary>
  Private _EscapePressed As Boolean
  Private _DisplayName As String
  ''' <summary>
  ''' The collection held by the instance's list property, reloaded on every open; the Edit button
  ''' clears and refills this same object.
  ''' </summary>
  Private _lstValues As Collections.ObjectModel.ObservableCollection(Of String)

  Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
    ' Without an instance there is no list property to read, so no drop-down button is offered.
    If context Is Nothing OrElse context.Instance Is Nothing Then
      Return UITypeEditorEditStyle.None
    Else
      Return UITypeEditorEditStyle.DropDown
    End If
  End Function
  Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing AndAlso provider IsNot Nothing Then
      editorAttribute = CType(context.PropertyDescriptor.Attributes(GetType(LocalizedListBoxEditorAttribute)), LocalizedListBoxEditorAttribute)

      ' Controls are built once per editor instance and reused; the list is read from the current
      ' instance on every open.
      If _Panel Is Nothing Then
        _Panel = New Panel()
        _Panel.BackColor = Color.GhostWhite
        _Panel.Height = 195

        If _ListBox Is Nothing Then
          _ListBox = New ListBox()
          _Panel.Controls.Add(_ListBox)
          _ListBox.BackColor = Color.GhostWhite
          _ListBox.IntegralHeight = False
          _ListBox.Top = 0
          _ListBox.Left = 0
          ' With a panel height of 195 the list gets CInt(175.5) = 176 px and the button
          ' CInt(19.5) = 20 px, because CInt rounds halves to even.
          _ListBox.Height = CInt(_Panel.Height * 9 / 10)
          _ListBox.Width = _Panel.Width
          _ListBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
        End If
      End If

      ' Kept so the Edit button can pass the property's display name to dlgStrArray.
      _DisplayName = context.PropertyDescriptor.DisplayName
      Dim objValue As Object = context.Instance
      ' Listname must name a public property of the instance whose value is an
      ' ObservableCollection(Of String).
      GetLstProperty(objValue, editorAttribute.Listname)

      _ListBox.Items.Clear()
      For Each item As String In _lstValues
        _ListBox.Items.Add(item)
      Next

      ' The button is created once, after the list. Its text comes from LocalizedGlobal.RmI with
      ' "Edit" as the second argument.
      If _Button Is Nothing Then
        _Button = New Button()
        _Panel.Controls.Add(_Button)
        _Button.Text = LocalizedGlobal.RmI.GetString("ListBox_Edit_Button_Text", "Edit")
        _Button.Dock = DockStyle.Bottom
        _Button.Height = CInt(_Panel.Height * 1 / 10)
      End If

      _EscapePressed = False

      ' Nothing becomes "" so FindStringExact gets a string; no match (-1) selects nothing.
      If value Is Nothing Then value = ""
      _ListBox.SelectedIndex = _ListBox.FindStringExact(CType(value, String))

      ' If the service is missing, no drop-down is shown, and the result depends only on the
      ' selection made just above.
      _edSvc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

      If _edSvc IsNot Nothing Then
        ' DropDownControl blocks until the drop-down closes, so the checks below see the final
        ' selection and Escape flag.
        _edSvc.DropDownControl(_Panel)
      End If

      ' Escape, or no item selected, returns the incoming value; otherwise the selected item's text.
      If _EscapePressed OrElse _ListBox.SelectedIndex = -1 Then
        Return value
      Else
        Return _ListBox.Text
      End If
    End If

    ' Reached when context, instance or provider is missing; the base editor handles the call.
    Return MyBase.EditValue(context, provider, value)
  End Function
  Public Overrides ReadOnly Property IsDropDownResizable() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Any click in the list ends the drop-down, and EditValue then reads the selection.
  ''' </summary>
  Private Sub _ListBox_Click(sender As Object, e As EventArgs) Handles _ListBox.Click
    If _edSvc IsNot Nothing Then _edSvc.CloseDropDown() 'Close Dropdown
  End Sub
  ''' <summary>
  ''' PreviewKeyDown sees Escape before the list handles it; the flag only changes what EditValue
  ''' returns.
  ''' </summary>
  Private Sub _ListBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _ListBox.PreviewKeyDown
    If e.KeyCode = Keys.Escape Then
      _EscapePressed = True 'If Escape is pressed, just use the original text.
    End If
  End Sub
  ''' <summary>
  ''' dlgStrArray gets a copy of the list (ToArray) and the attribute's Listtype. On OK the
  ''' collection is cleared, refilled from EditValues, and the ListBox is rebuilt. The owning
  ''' object's list therefore changes even if the drop-down is later left with Escape.
  ''' </summary>
  Private Sub _Button_Click(sender As Object, e As EventArgs) Handles _Button.Click
    Try
      Dim dlg As New dlgStrArray(_DisplayName, _lstValues.ToArray, editorAttribute.Listtype)
      With dlg
        If .ShowDialog = Windows.Forms.DialogResult.OK Then
          _lstValues.Clear()
          For Each strVal In .EditValues : _lstValues.Add(strVal) : Next
          _ListBox.Items.Clear()
          _ListBox.Items.AddRange(_lstValues.ToArray)
        End If
      End With
      dlg.Dispose()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Moves focus into the list so arrow keys and Escape work as soon as the panel appears.
  ''' </summary>
  Private Sub _Panel_GotFocus(sender As Object, e As EventArgs) Handles _Panel.GotFocus
    _ListBox.Focus()
  End Sub

  ''' <summary>
  ''' Sets _lstValues instead of returning a value. CType throws InvalidCastException if the
  ''' property holds another type.
  ''' </summary>
  Private Sub GetLstProperty(ByVal obj As Object, ByVal propName As String)
    Dim pDescriptor As System.Reflection.PropertyInfo = obj.GetType.GetProperty(propName)
    _lstValues = CType(pDescriptor.GetValue(obj, Nothing), Collections.ObjectModel.ObservableCollection(Of String))
  End Sub

End Class

''' <summary>
''' Values given as the list type in LocalizedListBoxEditorAttribute and forwarded unchanged to
''' dlgStrArray.
''' </summary>
Public Enum EnumDlgStrArray
  'Det finns här i klassen för att omöjliggöra omhakning av PropertyGrid
  Non
  Str
  Dir
End Enum

''' <summary>
''' Marks a property for LocalizedListBox: Listname names the instance property holding the list,
''' and Listtype is passed on to the Edit dialog.
''' </summary>
Public NotInheritable Class LocalizedListBoxEditorAttribute : Inherits Attribute
  Private ReadOnly _Listname As String
  Private ReadOnly _Listtype As EnumDlgStrArray
  Public Sub New(ByVal strListname As String, ByVal intListtype As EnumDlgStrArray)
    Me._Listname = strListname
    Me._Listtype = intListtype
  End Sub
  Public ReadOnly Property Listname As String
    Get
      Return _Listname
    End Get
  End Property
  Public ReadOnly Property Listtype As EnumDlgStrArray
    Get
      Return _Listtype
    End Get
  End Property
End Class
