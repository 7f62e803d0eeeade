Imports System.Drawing.Design
Imports System.Windows.Forms

Namespace PGUltraGridLayout
''' <summary>
''' Editor für die Tabellenblätter
''' </summary>
''' <remarks></remarks>
Public Class LayBandsCollectionEditor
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
        ' Lists each item by its band name rather than by its type name.
        Return MyBase.GetDisplayText(CType(value, LayColumnsCollection).BandName())
    End Function


    ''' <summary> 
    ''' Overridden to prevent the collection editor from being able to remove items 
    ''' </summary> 
    ''' <returns>Always returns False to denote that this collection's items cannot 
    ''' be removed</returns> 
    Protected Overrides Function CanRemoveInstance(ByVal value As Object) As Boolean
        ' Removal is refused whether or not the buttons are visible.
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
