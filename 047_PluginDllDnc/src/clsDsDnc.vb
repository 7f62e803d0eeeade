' Defines a DataSet named "Dncs" with one table, "Dnc", that has eleven columns, the first of
' which, "Key", is the primary key. Every column is mapped as an XML attribute, so when it is
' written as XML each row becomes one element carrying its values as attributes. The serialization
' constructor and GetObjectData simply pass through to DataSet. Localize replaces each column
' caption with a resource string looked up by dataset, table and column name.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Runtime.Serialization
Imports System.Security.Permissions

<Serializable()> Public Class clsDsDnc
    Inherits DataSet


    ''' <summary>
    ''' Deserialization constructor; it does not call Initialize, because the schema and rows come
    ''' from the serialized data.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub


    Public Sub New()
        MyBase.New()
        ' The schema is built here; if Initialize fails, the error is only shown in a message box
        ' and the DataSet may be left partly built.
        Initialize()
    End Sub   ' New


    Private Sub Initialize()
        ' DataSet 
        Try
            ' DataSet
            DataSetName = "Dncs"

            ' Dnc
            Dim Tabl As DataTable = Nothing
            Tabl = Tables.Add("Dnc")
            ' MaxLength 255 makes the DataTable raise an exception when a longer string is stored
            ' in Key.
            Tabl.Columns.Add(CreateDataColumn("Key", GetType(String), MappingType.Attribute, 255))
            Tabl.Columns.Add(CreateDataColumn("Dir", GetType(String), MappingType.Attribute, 8000))
            Tabl.Columns.Add(CreateDataColumn("FilenameRead", GetType(Boolean), MappingType.Attribute))
            Tabl.Columns.Add(CreateDataColumn("RenameSubstringStartIndex", GetType(Integer), MappingType.Attribute))
            Tabl.Columns.Add(CreateDataColumn("RenameSubstringLength", GetType(Integer), MappingType.Attribute))
            Tabl.Columns.Add(CreateDataColumn("RenameRight", GetType(Integer), MappingType.Attribute))
            Tabl.Columns.Add(CreateDataColumn("RenameRemoveNull", GetType(Boolean), MappingType.Attribute))
            Tabl.Columns.Add(CreateDataColumn("RenameExtension", GetType(String), MappingType.Attribute))
            Tabl.Columns.Add(CreateDataColumn("Prg", GetType(String), MappingType.Attribute, 8000))
            Tabl.Columns.Add(CreateDataColumn("Args", GetType(String), MappingType.Attribute, 8000))
            Tabl.Columns.Add(CreateDataColumn("WinStyle", GetType(Integer), MappingType.Attribute))
            ' These defaults fill new rows that leave the columns unset: -1 for the start index, 0
            ' for the other integers and False for RenameRemoveNull.
            Tabl.Columns.Item("RenameSubstringStartIndex").DefaultValue = -1
            Tabl.Columns.Item("RenameSubstringLength").DefaultValue = 0
            Tabl.Columns.Item("RenameRight").DefaultValue = 0
            Tabl.Columns.Item("RenameRemoveNull").DefaultValue = False
            Tabl.Columns.Item("WinStyle").DefaultValue = 0
            ' Primärschlüssel
            Dim colPrimaryKeyColumns(0) As DataColumn
            ' The array has upper bound 0, so it holds exactly one element and the loop picks only
            ' column 0, Key. Rows must therefore have a unique, non-null Key.
            For intC As Integer = 0 To colPrimaryKeyColumns.Length - 1
                colPrimaryKeyColumns(intC) = Tabl.Columns(intC)
            Next
            Tabl.PrimaryKey = colPrimaryKeyColumns
            Tabl = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Overload used for string columns that need a length limit; the other overload leaves
    ''' MaxLength at DataColumn's default of -1, meaning no limit.
    ''' </summary>
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
        Dim column As New DataColumn(columnName, dataType)
        column.ColumnMapping = type
        column.MaxLength = maxLength
        Return column
    End Function


    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As MappingType) As DataColumn
        Dim column As New DataColumn(columnName, dataType)
        column.ColumnMapping = type
        Return column
    End Function


    Public Sub Localize()
        Try
            For Each Table As DataTable In Tables
                For Each Column As DataColumn In Table.Columns
                    ' For column Dir the key becomes "DataSet_Dncs_Table_Dnc_Column_Dir_Caption",
                    ' and the column name is passed as the second argument.
                    Column.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, Table.TableName, Column.ColumnName), Column.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class   ' clsDsDnc
