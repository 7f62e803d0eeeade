Imports System.Windows.Forms

Namespace PGUltraGridLayout
''' <summary>
''' Editor für die Spalten
''' </summary>
''' <remarks></remarks>
Public Class LayColumnsCollectionEditor
    Inherits System.ComponentModel.Design.CollectionEditor

    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub

    ''' <summary> 
    ''' We want to hide the Add and Remove buttons so that users of CollectionEditor 
    ''' can't add/remove MyAyctControls to a AxctrlsCollection instance 
    ''' </summary> 
    ''' <returns>The new CollectionForm</returns> 
    Protected Overrides Function CreateCollectionForm() As CollectionForm

        ' First let's initialize our collection form 

        Dim collectionForm As CollectionForm = MyBase.CreateCollectionForm()

        ' Hides the Add/Remove buttons, found by the framework's internal names: .NET's button panel
        ' in its outer panel, or, where the form has no such panel (Mono's), the buttons by their texts.
        For Each co As Control In If(collectionForm.Controls("overArchingTableLayoutPanel"), collectionForm).Controls
            If co.GetType().Name = "TableLayoutPanel" AndAlso co.Name = "addRemoveTableLayoutPanel" OrElse TypeOf co Is Button AndAlso (co.Text = "Add" OrElse co.Text = "Remove") Then
                co.Visible = False
            End If
        Next
        Return collectionForm
    End Function


    ''' <summary> 
    ''' Overridden to return a descriptive string for this collection's items 
    ''' </summary> 
    ''' <param name="value">An instance of a AxctrlsCollection</param> 
    ''' <returns>A string representing the data in <paramref name="value" /></returns> 
    Protected Overrides Function GetDisplayText(ByVal value As Object) As String
        Dim objColumn As LayColumn = CType(value, LayColumn)
        Dim strText As String
        ' Shows the caption, or the mapped key when the caption is empty. Hidden columns get a
        ' literal, unlocalized suffix. Example: a hidden column captioned "Weight" shows "Weight
        ' [hidden]".
        strText = objColumn.Caption()
        If strText.Length = 0 Then strText = objColumn.Key()
        If objColumn.Hidden Then strText = String.Format("{0} [{1}]", strText, "hidden")
        Return MyBase.GetDisplayText(strText)
    End Function

    ''' <summary> 
    ''' Overridden to prevent the collection editor from being able to remove items 
    ''' </summary> 
    ''' <returns>Always returns False to denote that this collection's items cannot 
    ''' be removed</returns> 
    Protected Overrides Function CanRemoveInstance(ByVal value As Object) As Boolean
        ' Items can be neither removed nor created here, so only the existing columns are edited.
        Return False
    End Function

    ''' <summary> 
    ''' Overridden to prevent the collection editor from being able to add items 
    ''' </summary> 
    ''' <returns>Always returns Nothing to denote that new items cannot be added to the 
    ''' collection</returns> 
    Protected Overrides Function CreateInstance(ByVal itemType As Type) As Object
        Return Nothing
    End Function

End Class
End Namespace
