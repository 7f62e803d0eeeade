' Typed list of LayColumn entries for one grid band, named at construction and edited through
' LayColumnsCollectionEditor.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design

Namespace PGUltraGridLayout
''' <summary>
''' Collection der Spalten
''' </summary>
''' <remarks></remarks>
<Editor(GetType(LayColumnsCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class LayColumnsCollection
    Inherits CollectionBase

    Private _BandName As String
    ''' <summary>
    ''' A method rather than a property; LayBandsCollection matches on it, and its editor shows it
    ''' as the item text.
    ''' </summary>
    Public Function BandName() As String
        Return _BandName
    End Function

    Public Sub New(ByVal BandName As String)
        _BandName = BandName
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As LayColumn
        Get
            Return CType(List.Item(index), LayColumn)
        End Get
    End Property

    Public Sub Add(ByVal objLayColumn As LayColumn)
        List.Add(objLayColumn)
    End Sub

    Public Sub Remove(ByVal objLayColumn As LayColumn)
        List.Remove(objLayColumn)
    End Sub

    Public Sub SortByCaption()
        Dim BC As IComparer = New LayColumnsCollectionSortHelper()
        ' Sorts InnerList directly with the LayColumnsCollectionSortHelper comparer; ArrayList
        ' sorting is not stable, so columns that compare equal may swap places.
        Me.InnerList.Sort(BC)
    End Sub

End Class
End Namespace
