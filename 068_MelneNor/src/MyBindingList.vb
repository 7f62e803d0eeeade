Imports System.ComponentModel
Imports System.Data

''' <summary>
''' An alternative to DataView as a data source and greater peformance
''' </summary>
''' <remarks>
''' I was running into sync issues with using BindingSource as sorting,sorting, or 
''' changing the index, or filtering could alter the row selected at a given index 
''' by the user. This may not be usefull if the datasouce itself is changing.
''' Use changing datasource without using a binding soure, a binding source my_list. 
''' </remarks>
Public Class MyBindingList
    Inherits BindingList(Of DataRow)
    Implements ITypedList

    Private _dt As DataTable

    ''' <summary>
    ''' The list holds the table's own DataRow objects, so field edits show through both ways, but
    ''' rows added to or removed from the table later are not picked up here.
    ''' </summary>
    Public Sub New(dt As DataTable)
        _dt = dt
        For Each h As DataRow In dt.Rows
            Add(h)
        Next
    End Sub

    Friend Class MyPropertyDescriptor
        Inherits PropertyDescriptor
        Private _DisplayName As String
        Private _ComponentType As Type
        Private _PropertyType As Type

        Public Sub New(ByVal name As String, ByVal propertyType As Type,
                       ByVal componentType As Type, ByVal displayName As String)
            MyBase.New(name, Nothing)
            Me._PropertyType = propertyType
            Me._ComponentType = componentType
            Me._DisplayName = displayName
        End Sub
        Public Overrides ReadOnly Property DisplayName() As String
            Get
                Return Me._DisplayName
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return Me._ComponentType
            End Get
        End Property
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return Me._PropertyType
            End Get
        End Property
        Public Overrides Sub ResetValue(ByVal component As Object)
            Throw New NotImplementedException()
        End Sub
        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            ' The value goes straight into the row by column name; DataRow rejects a value that
            ' does not fit the column's DataType.
            CType(component, DataRow)(Me.Name) = value
        End Sub
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function
        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return CType(component, DataRow)(Me.Name)
        End Function
        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

    Public Function GetListName(ByVal listAccessors As PropertyDescriptor()) As String Implements ITypedList.GetListName
        Return _dt.TableName
    End Function
    Public Function GetItemProperties(ByVal listAccessors As PropertyDescriptor()) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
        ' VB array bounds are upper indexes, so Count - 1 gives one slot per column (3 columns →
        ' New(2) → slots 0..2); a table with no columns gives an empty collection.
        Dim pds As PropertyDescriptor() = New MyPropertyDescriptor(_dt.Columns.Count - 1) {}

        For i = 0 To pds.Length - 1
            ' ColumnName becomes the descriptor name that GetValue and SetValue index the row by,
            ' while Caption becomes DisplayName, which bound grids use as the header text.
            pds(i) = New MyPropertyDescriptor(_dt.Columns(i).ColumnName, _dt.Columns(i).DataType, GetType(DataColumn), _dt.Columns(i).Caption)
        Next
        Return New PropertyDescriptorCollection(pds)
    End Function


    Private _Index As Integer = -1
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property
End Class
