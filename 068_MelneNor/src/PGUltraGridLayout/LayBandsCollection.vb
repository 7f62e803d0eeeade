' Holds one LayColumnsCollection per grid band and shows them in a property grid, which expands
' the object through its ExpandableObjectConverter and then asks this class for properties. As its
' own type descriptor it answers GetProperties with one LayBandsCollectionPropertyDescriptor per
' band, carrying the band's index. The other descriptor methods hand back the ordinary reflected
' metadata. The Editor attribute opens LayBandsCollectionEditor for the whole collection.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Namespace PGUltraGridLayout
''' <summary>
''' Collection der Tabellenblätter
''' </summary>
''' <remarks></remarks>
<TypeConverter(GetType(ExpandableObjectConverter)), Editor(GetType(LayBandsCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Class LayBandsCollection
    Inherits CollectionBase
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' No duplicate check: two bands with the same name can both be added, and GetIndex then finds
    ''' the first.
    ''' </summary>
    Public Sub Add(ByVal value As LayColumnsCollection)
        List.Add(value)
    End Sub

    Public Sub Remove(ByVal value As LayColumnsCollection)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Read-only indexer; an index outside 0 to Count-1 makes CollectionBase throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As LayColumnsCollection
        Get
            Return CType(List.Item(index), LayColumnsCollection)
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive lookup of a band by name, returning the first match. On an empty
    ''' collection, or when no name matches, the result is 0, the same value a match on the first
    ''' band gives. key must not be Nothing.
    ''' </summary>
    Public Function GetIndex(ByVal key As String) As Integer
        Dim i As Integer
        For i = 0 To List.Count - 1
            ' Both sides are lowercased with the current culture, so "Parts" and "PARTS" match.
            If CType(List.Item(i), LayColumnsCollection).BandName.ToLower = key.ToLower Then
                Return i
            End If
        Next
        Return 0
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Class name
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        ' Passing True makes TypeDescriptor read this object's metadata by reflection instead of
        ' calling back into this ICustomTypeDescriptor, which would recurse; the delegating
        ' methods below do the same.
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Attributes
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Component name
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Converter
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        ' Yields the ExpandableObjectConverter from the class attribute, so the grid shows an
        ' expand box and then calls GetProperties.
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Default event
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Default Property
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Editor
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        ' When asked for a UITypeEditor, this returns the LayBandsCollectionEditor named in the
        ' class attribute.
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Events
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Events
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Owner PropertyGrid
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' Every descriptor, band or otherwise, is told that this collection owns its value.
        Return Me
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Properties 
    ''' </summary>
    ''' <param name="attributes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The attribute filter is ignored: the grid gets the same band list whatever attributes it
        ' asks for.
        Return Me.GetProperties()
    End Function

    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Properties
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' Built anew on each call from the current list, so the grid shows added or removed bands
        ' the next time it queries. Example: with three bands present, three descriptors are
        ' created with indexes 0, 1 and 2, in list order.
        Dim Properties As New PropertyDescriptorCollection(Nothing)
        Dim i As Integer
        For i = 0 To List.Count - 1
            Dim LayProp As New LayBandsCollectionPropertyDescriptor(Me, i)
            Properties.Add(LayProp)
        Next
        Return Properties
    End Function

End Class

End Namespace
