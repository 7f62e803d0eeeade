' Lets a property grid edit a string as a set of letters. The current value checks the matching
' items in a reused drop-down list. When the drop-down closes, the checked items are joined back
' into a string.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class LocalizedCheckBoxEditor
  Inherits UITypeEditor

  Private _edSvc As IWindowsFormsEditorService
  Private WithEvents _CheckedListBox As CheckedListBox

  Public Overloads Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing Then
      Return UITypeEditorEditStyle.DropDown
    End If

    Return UITypeEditorEditStyle.None
  End Function

  Public Overloads Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
    If context IsNot Nothing AndAlso context.Instance IsNot Nothing And provider IsNot Nothing Then
      ' The list is built once per editor instance and kept for later edits, so its items and look
      ' are fixed after the first call.
      If _CheckedListBox Is Nothing Then
        _CheckedListBox = New CheckedListBox()
        _CheckedListBox.Height = 125
        _CheckedListBox.ThreeDCheckBoxes = False
        _CheckedListBox.CheckOnClick = True
        _CheckedListBox.BackColor = Color.GhostWhite

        _CheckedListBox.Items.Add("A")
        _CheckedListBox.Items.Add("B")
        _CheckedListBox.Items.Add("C")
        _CheckedListBox.Items.Add("D")
        _CheckedListBox.Items.Add("E")
        _CheckedListBox.Items.Add("F")
        _CheckedListBox.Items.Add("G")
      End If

      If value Is Nothing Then
        value = ""
      End If

      ' Clearing every check first stops marks from an earlier edit carrying over.
      For j As Integer = 0 To _CheckedListBox.Items.Count - 1
        _CheckedListBox.SetItemChecked(j, False)
      Next

      ' Each character is looked up on its own, so "DA" checks D and A, a repeated letter checks
      ' once, and characters with no matching item are dropped.
      For i As Integer = 0 To value.ToString.Length - 1
        Dim index As Integer = _CheckedListBox.FindStringExact(value.ToString.Substring(i, 1))
        If index > -1 Then
          _CheckedListBox.SetItemChecked(index, True)
        End If
      Next

      ' Use an IWindowsFormsEditorService to display a 
      ' drop-down UI in the Properties window.
      _edSvc = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

      If _edSvc IsNot Nothing Then
        ' Display drop-down UI.

        _edSvc.DropDownControl(_CheckedListBox)
      End If

      ' The result is rebuilt from the checks, even when the drop-down is closed with Escape.
      Dim s As String = ""

      ' Checked items come back in list order, not input order, so "DA" is returned as "AD". With
      ' nothing checked, the result is "".
      With _CheckedListBox
        For i As Integer = 0 To .CheckedItems.Count - 1
          s &= .CheckedItems(i).ToString
        Next
      End With

      Return s

    End If

    Return MyBase.EditValue(context, provider, value)

  End Function

End Class
