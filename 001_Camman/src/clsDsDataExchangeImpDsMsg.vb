''' <summary>
''' Defines a one-table DataSet, DSIMP. Its DTIMP table holds a NAME text per row with three Int32
''' values, DEL, ADD and EDIT, and is keyed on NAME. The public constructor builds this schema
''' through Initialize, and the protected one restores it from serialized data. Localize replaces
''' the column captions with resource strings keyed by dataset, table and column name. Errors in
''' Initialize and Localize are shown in a message box and are not rethrown.
''' </summary>
Public Class clsDsDataExchangeImpDsMsg
Inherits DataSet

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub


    Public Sub New()
        MyBase.New()
        Call Initialize()
    End Sub


    Private Sub Initialize()
        Try
            Me.DataSetName = "DSIMP"

            '--- Tabellen ---
            With Me.Tables.Add("DTIMP")

                '--- Columns ---
                .Columns.Add(CreateDataColumn("NAME", GetType(System.String), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("DEL", GetType(System.Int32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("ADD", GetType(System.Int32), System.Data.MappingType.Element))
                .Columns.Add(CreateDataColumn("EDIT", GetType(System.Int32), System.Data.MappingType.Element))

                '--- PrimaryKey ---
                Dim columnsPk(0) As DataColumn
                ' The array has one element, so NAME alone is the key, and adding a row with an
                ' existing NAME throws a ConstraintException.
                For i As Integer = 0 To columnsPk.Length - 1
                    columnsPk(i) = .Columns(i)
                Next
                .PrimaryKey = columnsPk
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As System.Data.MappingType) As System.Data.DataColumn
        Dim myDataColumn As New DataColumn(columnName, dataType)
        myDataColumn.ColumnMapping = type
        Return myDataColumn
    End Function

    Public Sub Localize()
        Try
            For Each dt As DataTable In Tables
                For Each c As DataColumn In dt.Columns
                    ' For the ADD column the key is DataSet_DSIMP_Table_DTIMP_Column_ADD_Caption.
                    c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), c.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
