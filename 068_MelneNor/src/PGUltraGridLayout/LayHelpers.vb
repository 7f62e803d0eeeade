Imports System.ComponentModel

Namespace PGUltraGridLayout

''' <summary>
''' Lets a property grid expand the value by listing the value's own properties, filtered by the
''' grid's attributes.
''' </summary>
Public Class DisplayOptionConverter
    Inherits TypeConverter

    ''' <summary>
    ''' The grid's attribute filter is passed through, so only properties matching it are listed.
    ''' The context is not used.
    ''' </summary>
    Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal filter() As Attribute) As PropertyDescriptorCollection
        Return TypeDescriptor.GetProperties(value, filter)
    End Function

    ''' <summary>
    ''' Returning True gives values of types carrying this converter, such as LayGrid, an expand box
    ''' in the property grid.
    ''' </summary>
    Public Overloads Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

End Class

''' <summary>
''' Orders LayColumns by caption, ignoring case.
''' </summary>
Public Class LayColumnsCollectionSortHelper
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Both items are cast to LayColumn, so any other item type throws. Captions differing only
        ' in case, such as "Name" and "NAME", compare as equal.
        Return String.Compare(CType(x, LayColumn).Caption, CType(y, LayColumn).Caption, StringComparison.CurrentCultureIgnoreCase)
    End Function

End Class

''' <summary>
''' One band of a LayBandsCollection as a property named "#index", shown under the band's name.
''' Its editor comes from LayColumnsCollection.
''' </summary>
Public Class LayBandsCollectionPropertyDescriptor
    Inherits PropertyDescriptor

    ''' <summary>
    ''' The collection and index are kept instead of the band, so DisplayName and GetValue read the
    ''' band when they are called. An index that is no longer valid throws there.
    ''' </summary>
    Private _Collection As LayBandsCollection
    Private _Index As Integer

    Public Sub New(ByVal coll As LayBandsCollection, ByVal idx As Integer)
        ' The property name is "#" plus the index, so index 2 gives "#2". ShowPropertyColumns
        ' looks the descriptor up by this same name.
        MyBase.New("#" & idx.ToString, Nothing)
        _Collection = coll
        _Index = idx
    End Sub

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return _Collection(_Index).BandName()
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return _Collection.GetType()
        End Get
    End Property

    ''' <summary>
    ''' The band cannot be replaced as a whole. Edits go to the columns inside the returned
    ''' collection.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            Return GetType(LayColumnsCollection)
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return _Collection(_Index)
    End Function

    ''' <summary>
    ''' Empty because the property is read-only, so any value passed is ignored.
    ''' </summary>
    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
    End Sub

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return False
    End Function

    Public Overrides Sub ResetValue(ByVal component As Object)
    End Sub

    ''' <summary>
    ''' With False the property grid never shows the band as changed from its default.
    ''' </summary>
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return False
    End Function

End Class

''' <summary>
''' The grid's layout as the property grid shows it: its bands with their columns (one band, or
''' all when bandIndex is -1) and the alternate row appearance.
''' </summary>
<TypeConverter(GetType(DisplayOptionConverter))> _
Public Class LayGrid
    Inherits GalbeVex.LocalizedObject

    Private _Bands As New LayBandsCollection
    Private _RowAlternateAppearance As LayAlternateAppearance

    ''' <summary>
    ''' A negative bandIndex includes every band. An index that matches no band leaves Bands empty,
    ''' but the alternate appearance is still wrapped.
    ''' </summary>
    Public Sub New(ByVal ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal bandIndex As Integer)
        For Each b As Infragistics.Win.UltraWinGrid.UltraGridBand In ug.DisplayLayout.Bands
            If bandIndex < 0 OrElse b.Index = bandIndex Then
                Dim cols As New LayColumnsCollection(b.Key)
                For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In b.Columns
                    cols.Add(New LayColumn(c))
                Next
                ' Each band is sorted once it is filled, so its columns are listed by caption and
                ' not by grid order.
                cols.SortByCaption()
                _Bands.Add(cols)
            End If
        Next
        ' The appearance comes from the layout-wide Override, not from a single band.
        _RowAlternateAppearance = New LayAlternateAppearance(ug.DisplayLayout.Override.RowAlternateAppearance)
    End Sub

    <GalbeVex.LocalizedDisplayMode("D;T;321"), Browsable(True)> _
    Public ReadOnly Property Bands() As LayBandsCollection
        Get
            Return _Bands
        End Get
    End Property

    <GalbeVex.LocalizedDisplayMode("T;322"), Browsable(True)> _
    Public ReadOnly Property RowAlternateAppearance() As LayAlternateAppearance
        Get
            Return _RowAlternateAppearance
        End Get
    End Property

End Class

End Namespace
