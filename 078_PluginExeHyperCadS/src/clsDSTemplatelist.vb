' Defines a DataSet named "Templates" holding one table, "Template", with two string columns keyed
' on Template_Text. The public constructor builds this schema. Localize can be called afterwards
' to set every column caption. The protected constructor and GetObjectData pass serialization
' through to DataSet.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Security.Permissions
<Serializable> Public Class clsDsTemplatelist
    Inherits DataSet
    ''' <summary>
    ''' Deserialization path: the base class restores the contents from info, and Initialize is not
    ''' called here.
    ''' </summary>
    Protected Sub New( _
       ByVal info As SerializationInfo, _
       ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
    <SecurityPermission( _
       SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData( _
      ByVal info As SerializationInfo, _
     ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
        Call Me.Initialize()
    End Sub
    Private Sub Initialize()
        Try
            DataSetName = "Templates"

            Dim myTableAuftrag As DataTable
            With Me
                myTableAuftrag = .Tables.Add("Template")
                With myTableAuftrag
                    .Columns.Add(Me.CreateDataColumn("Template_Text", GetType(String), MappingType.Element))
                    .Columns.Add(Me.CreateDataColumn("Template_Name", GetType(String), MappingType.Element))
                End With

                ' The array's upper bound is 0, so the loop picks only column 0 (Template_Text) as
                ' the primary key, and rows with a duplicate or null text are rejected.
                Dim myPKColumns(0) As DataColumn
                Dim i As Integer
                For i = 0 To myPKColumns.Length - 1

                    myPKColumns(i) = myTableAuftrag.Columns(i)
                Next
                myTableAuftrag.PrimaryKey = myPKColumns
            End With
        Catch ex As Exception
            ' A failure while building the schema is shown to the user and then swallowed, so the
            ' object may be left only partly built.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As System.Data.MappingType, ByVal maxLength As Integer) As DataColumn
        Dim myReturnColumn As New DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
        Return myReturnColumn

    End Function
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As System.Data.MappingType) As DataColumn
        Dim myReturnColumn As New DataColumn(columnName, dataType) With {.ColumnMapping = type}
        Return myReturnColumn

    End Function
    Public Sub Localize()
        Try
            For Each myTable As DataTable In Tables
                For Each myColumn As DataColumn In myTable.Columns
                    ' For example, the key becomes
                    ' "DataSet_Templates_Table_Template_Column_Template_Name_Caption", and the
                    ' column name is passed as the second argument.
                    myColumn.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, myTable.TableName, myColumn.ColumnName), myColumn.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
