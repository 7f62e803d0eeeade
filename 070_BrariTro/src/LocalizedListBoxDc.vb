' Shows a drop-down list in the property grid, filled from another property of the edited object,
' and returns the chosen string. The attribute on the edited property names the source property;
' EditValue reads that property by reflection into _lstValues. It builds the panel, list box and
' button on first use and reuses them on later calls, refilling the list each time. The button
' edits the values in a dialog and writes them back into the same collection. Escape keeps the old
' value; otherwise the list box text becomes the new value.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Reflection
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

''' <summary>
''' Marks a property for this editor; Listname is the name of the property on the same instance that
''' holds the list values.
''' </summary>
Public Class LocalizedListBoxDcEditorAttribute
    Inherits System.Attribute
    Private _Listname As String
    Public Sub New(ByVal strListname As String)
        _Listname = strListname
    End Sub
    Public ReadOnly Property Listname() As String
        Get
            Return _Listname
        End Get
    End Property
End Class

Public Class LocalizedListBoxDc
    Inherits UITypeEditor

    ' For use in getting the ListBoxEditorAttribute
    Private editorAttribute As LocalizedListBoxDcEditorAttribute

    ' The service that we get from the EditValue method. 
    Private _edSvc As IWindowsFormsEditorService
    Dim WithEvents _Panel As Panel
    Dim WithEvents _ListBox As ListBox
    Dim WithEvents _Button As Button

    ''' <summary>
    ''' Set by the list box's PreviewKeyDown handler and cleared before each drop-down, so one
    ''' Escape affects only the edit in which it was pressed.
    ''' </summary>
    Dim _EscapePressed As Boolean ' This variable is set to true when pressing the Escape key
    Dim _DisplayName As String
    Dim _lstValues As ObservableCollection(Of String)

    ' Indicates whether the UITypeEditor provides a form-based (modal) dialog, 
    ' drop down control, or no control.
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        If ((context Is Nothing) OrElse (context.Instance Is Nothing)) Then
            Return MyBase.GetEditStyle(context)
        End If
        ' Uses the IWindowsFormsEditorService to display a 
        ' drop-down UI in the Properties window.
        Return UITypeEditorEditStyle.DropDown
    End Function

    ' Displays the UI for value selection.
    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As [Object]) As [Object]
        If (Not context Is Nothing AndAlso Not context.Instance Is Nothing AndAlso Not provider Is Nothing) Then

            ' The edited property must carry this attribute, since its Listname is read below to
            ' find the values.
            editorAttribute = CType(context.PropertyDescriptor.Attributes(GetType(LocalizedListBoxDcEditorAttribute)), LocalizedListBoxDcEditorAttribute)
            ' Set up the ListBox and attach to the edit service.
            If _Panel Is Nothing Then
                _Panel = New System.Windows.Forms.Panel
                _Panel.BackColor = Color.GhostWhite
                _Panel.Height = 195

                If (_ListBox Is Nothing) Then
                    ' Create an instance of the UI editor.
                    _ListBox = New System.Windows.Forms.ListBox()

                    _Panel.Controls.Add(_ListBox)
                    _ListBox.BackColor = Color.GhostWhite
                    _ListBox.IntegralHeight = False
                    _ListBox.Top = 0
                    _ListBox.Left = 0

                    ' Height is an Integer, so 195 * 9 / 10 = 175.5 is rounded to 176; the button
                    ' below gets 195 * 1 / 10 = 19.5, rounded to 20.
                    _ListBox.Height = _Panel.Height * 9 / 10
                    _ListBox.Width = _Panel.Width
                    _ListBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Right
                End If
            End If

            _DisplayName = context.PropertyDescriptor.DisplayName
            ' Add the list values to the ListBox.
            GetLstProperty(context.Instance, editorAttribute.Listname)
            ' Items are cleared first because the controls are shared across calls and each edited
            ' instance can supply a different list.
            _ListBox.Items.Clear()
            For Each item As String In _lstValues
                _ListBox.Items.Add(item)
            Next

            If _Button Is Nothing Then
                _Button = New Button
                _Panel.Controls.Add(_Button)
                _Button.Text = BrariTroGlobal.RmI.GetString("ListBox_Edit_Button_Text", "Bearbeiten")
                _Button.Dock = DockStyle.Bottom
                _Button.Height = _Panel.Height * 1 / 10
            End If

            _EscapePressed = False

            ' Nothing is turned into "" so FindStringExact gets a string; a value not in the list
            ' leaves nothing selected, since the items were just refilled.
            If value Is Nothing Then value = ""
            Dim i As Integer = _ListBox.FindStringExact(value)
            If i > -1 Then
                _ListBox.SelectedIndex = i
            End If

            ' Drop the panel down in the properties grid and return the selected item.
            _edSvc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If _edSvc IsNot Nothing Then
                ' Blocks until the drop-down closes, either through CloseDropDown in the click
                ' handler or by focus leaving the panel.
                _edSvc.DropDownControl(_Panel)
            End If
            ' After Escape the incoming value is returned, so a Nothing value comes back as "".
            If _EscapePressed Then Return value
            Return _ListBox.Text
        End If
        Return MyBase.EditValue(context, provider, value)
    End Function

    ' Indicates whether the drop-down editor resizable by a sizing grip.
    Public Overrides ReadOnly Property IsDropDownResizable() As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Clicking an item closes the drop-down, letting EditValue return the selected text.
    ''' </summary>
    Private Sub _ListBox_Click(sender As Object, e As EventArgs) Handles _ListBox.Click
        If Not _edSvc Is Nothing Then

            ' Close the drop-down control.
            _edSvc.CloseDropDown()
        End If

    End Sub

    Private Sub _ListBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _ListBox.PreviewKeyDown
        If e.KeyCode = Keys.Escape Then
            _EscapePressed = True
            Return
        End If
    End Sub

    Private Sub _Button_Click(sender As Object, e As EventArgs) Handles _Button.Click
        Try
            ' The dialog starts with the current values and uses the property's display name.
            Dim dlg As GalbeVex.dlgStrArray = New GalbeVex.dlgStrArray(_DisplayName, _lstValues.ToArray, GalbeVex.EnumDlgStrArray.Str)
            With dlg
                If .ShowDialog = DialogResult.OK Then
                    _lstValues.Clear()
                    ' The collection is cleared and refilled in place, not replaced, so the object
                    ' read by reflection holds the edited values.
                    For Each li In .EditValues
                        _lstValues.Add(li)
                    Next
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
    ''' Passes focus to the list box so key presses such as Escape reach its PreviewKeyDown handler.
    ''' </summary>
    Private Sub _Panel_GotFocus(sender As Object, e As EventArgs) Handles _Panel.GotFocus
        _ListBox.Focus()
    End Sub

    ''' <summary>
    ''' Finds the public property by name; its value must be an ObservableCollection(Of String),
    ''' which is assigned to _lstValues.
    ''' </summary>
    Private Sub GetLstProperty(obj As Object, propName As String)
        Dim pinfo As PropertyInfo = obj.GetType.GetProperty(propName)
        _lstValues = pinfo.GetValue(obj, Nothing)
    End Sub

End Class
