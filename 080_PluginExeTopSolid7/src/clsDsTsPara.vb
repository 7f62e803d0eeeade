' Builds a DataSet with two tables of the same shape, TsPrjPara and TsDocPara. Each table holds a
' parameter name, type and friendly name, keyed by the name. The public constructor creates the
' schema, and Localize can then set each column caption from resource strings keyed by dataset,
' table and column name. The serialization constructor and GetObjectData only forward to DataSet.
Imports System.Runtime.Serialization
Imports System.Security.Permissions

<Serializable()>
Public Class clsDsTsPara
    Inherits System.Data.DataSet

    ''' <summary>
    ''' Used when the set is deserialized; Initialize is not run here, so the tables come from the
    ''' serialized data.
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
        Call Initialize()
    End Sub

    Private Sub Initialize()
        Try
            ' This name becomes the XML root element and is also part of every key built in
            ' Localize.
            DataSetName = "DocumentElement"
            With Tables.Add("TsPrjPara")
                .Columns.Add(CreateDataColumn("TsParaName", GetType(String), MappingType.Element))
                .Columns.Add(CreateDataColumn("TsParaType", GetType(String), MappingType.Element))
                .Columns.Add(CreateDataColumn("TsParaFriendlyName", GetType(String), MappingType.Element))
                ' VB sizes the array by its upper bound, so it holds one element and only
                ' TsParaName becomes the key; a second row with the same name is rejected.
                Dim pk(0) As DataColumn
                For i = 0 To pk.Count - 1
                    pk(i) = .Columns.Item(i)
                Next
                .PrimaryKey = pk
            End With
            With Tables.Add("TsDocPara")
                .Columns.Add(CreateDataColumn("TsParaName", GetType(String), MappingType.Element))
                .Columns.Add(CreateDataColumn("TsParaType", GetType(String), MappingType.Element))
                .Columns.Add(CreateDataColumn("TsParaFriendlyName", GetType(String), MappingType.Element))
                Dim pk(0) As DataColumn
                For i = 0 To pk.Count - 1
                    pk(i) = .Columns.Item(i)
                Next
                .PrimaryKey = pk
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
    End Function

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type}
    End Function

    Public Sub Localize()
        Try
            For Each dt As DataTable In Me.Tables
                For Each dc As DataColumn In dt.Columns
                    ' For example, the first column of TsPrjPara reads the key
                    ' DataSet_DocumentElement_Table_TsPrjPara_Column_TsParaName_Caption, and the
                    ' column name is passed as the second argument.
                    dc.Caption = clsGlobal.RmI.GetString($"DataSet_{Me.DataSetName}_Table_{dt.TableName}_Column_{dc.ColumnName}_Caption", dc.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
