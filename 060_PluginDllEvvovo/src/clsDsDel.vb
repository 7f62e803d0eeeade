' Builds a DataSet named "DsDel" with two tables, TDel1 keyed on Id1 and TDel2 keyed on Id1 plus
' Id2, both storing their columns as XML attributes. A relation links TDel1.Id1 as parent to
' TDel2.Id1 as child. The public constructor creates this schema in code, while the protected
' constructor rebuilds an instance from serialized data without running Initialize. Localize then
' fills every column caption from clsGlobal.RmI.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Data
Imports System.Runtime.Serialization
Imports System.Security.Permissions

Public Class clsDsDel
    Inherits DataSet

    ''' <summary>
    ''' Only delegates to DataSet; the attribute makes callers hold the serialization-formatter
    ''' permission.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    ''' <summary>
    ''' Deserialization path: tables and relations come from the serialized data, so Initialize must
    ''' not run here.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Dataset initialization
    ''' </summary>
    Private Sub Initialize()
        Try
            'DataSetName
            Me.DataSetName = "DsDel"

            'DataTable TDel1
            Dim objDataTable As DataTable = Me.Tables.Add("TDel1")
            ' MaxLength 225 applies to this string column, and assigning a longer value to it
            ' raises an exception.
            objDataTable.Columns.Add(CreateDataColumn("Id1", GetType(String), MappingType.Attribute, 225))
            objDataTable.Columns.Add(CreateDataColumn("Count1", GetType(Integer), MappingType.Attribute))
            objDataTable.Columns.Add(CreateDataColumn("Delete1", GetType(Integer), MappingType.Attribute))
            objDataTable.Columns.Add(CreateDataColumn("Status1", GetType(Short), MappingType.Attribute))
            objDataTable.Columns.Add(CreateDataColumn("Error1", GetType(String), MappingType.Attribute))
            ' The key array takes the leading columns by position, so here the key is Id1 alone
            ' and column order defines the key.
            Dim objDataColumns(0 To 0) As DataColumn
            For intLop As Integer = 0 To objDataColumns.Length - 1
                objDataColumns(intLop) = objDataTable.Columns(intLop)
            Next
            objDataTable.PrimaryKey = objDataColumns
            objDataTable = Nothing


            objDataTable = Me.Tables.Add("TDel2")
            objDataTable.Columns.Add(CreateDataColumn("Id1", GetType(String), MappingType.Attribute, 225))
            objDataTable.Columns.Add(CreateDataColumn("Id2", GetType(String), MappingType.Attribute, 225))
            objDataTable.Columns.Add(CreateDataColumn("Status2", GetType(Short), MappingType.Attribute))
            objDataTable.Columns.Add(CreateDataColumn("Error2", GetType(String), MappingType.Attribute))
            ' Two slots make the first two columns, Id1 and Id2, a composite key, so one TDel1 id
            ' can have several TDel2 rows.
            Dim objDataColumns2(0 To 1) As DataColumn
            For intLop As Integer = 0 To objDataColumns2.Length - 1
                objDataColumns2(intLop) = objDataTable.Columns(intLop)
            Next
            objDataTable.PrimaryKey = objDataColumns2
            objDataTable = Nothing

            Dim parentTable As DataTable
            Dim parentColumns() As DataColumn
            Dim childTable As DataTable
            Dim childColumns() As DataColumn
            Dim strTable1 As String = "TDel1"
            Dim strTable2 As String = "TDel2"
            ' The arguments are used in reverse order, giving the name "FK_TDel2_TDel1".
            Dim strRelationName As String = String.Format("FK_{1}_{0}",
                                                         strTable1,
                                                         strTable2)

            ReDim parentColumns(0)
            parentTable = Me.Tables(strTable1)
            parentColumns(0) = parentTable.Columns(0)
            ReDim childColumns(0)
            childTable = Me.Tables(strTable2)
            childColumns(0) = childTable.Columns(0)
            ' Adding the relation also creates constraints by default: TDel1.Id1 must be unique, a
            ' TDel2 row whose Id1 has no TDel1 row is rejected, and deleting a TDel1 row cascades
            ' to its TDel2 rows.
            Relations.Add(strRelationName, parentColumns, childColumns)

        Catch ex As Exception
            ' A failure is only displayed, so the constructor still returns, possibly with part of
            ' the schema built.
            Dim strMsg As String
            strMsg = ex.ToString
            MsgBox(strMsg, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(columnName As String, dataType As System.Type, type As MappingType, maxLength As Integer) As DataColumn
        Dim objDataColumn As DataColumn
        objDataColumn = New DataColumn(columnName, dataType) With
            {
                .ColumnMapping = type,
                .MaxLength = maxLength
            }
        Return objDataColumn
    End Function
    ''' <summary>
    ''' Without a maxLength argument the column keeps the DataColumn default of -1, meaning no
    ''' length limit.
    ''' </summary>
    Private Function CreateDataColumn(columnName As String, dataType As System.Type, type As MappingType) As DataColumn
        Dim objDataColumn As DataColumn
        objDataColumn = New DataColumn(columnName, dataType) With
            {
                .ColumnMapping = type
            }

        Return objDataColumn
    End Function
    Public Sub Localize()
        Try
            For Each dt As DataTable In Tables
                For Each dc As DataColumn In dt.Columns
                    ' The key is built per column, for example
                    ' "DataSet_DsDel_Table_TDel1_Column_Id1_Caption", and the column name is
                    ' passed as the second argument.
                    dc.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption",
                                                                        DataSetName,
                                                                        dt.TableName,
                                                                        dc.ColumnName),
                                                                        dc.ColumnName)
                Next dc
            Next dt
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

End Class
