' Builds the Filter DataSet as two levels. Each Filter1 row carries an ID and an Enabled flag and
' owns any number of Filter2 rows that share its ID and add a Value. Initialize creates both
' tables and then links Filter1.ID to Filter2.ID through a nested relation, so both tables must
' exist before the relation is added. Localize only touches captions, reading each from a resource
' key built from the dataset, table and column names.
Imports MelneNor

Public Class clsDsFilesFilter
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
            '--- Const ---
            Me.DataSetName = "Filter"
            Const PART1 As String = "Filter1"
            Const PART2 As String = "Filter2"

            '--- Tabelle: Filter1 ---
            With Me.Tables.Add(PART1)

                '--- Columns ---
                .Columns.Add(CreateDataColumn("ID", GetType(System.String), System.Data.MappingType.Attribute))
                ' New rows that do not set Enabled get False through the DefaultValue below.
                .Columns.Add(CreateDataColumn("Enabled", GetType(System.Boolean), System.Data.MappingType.Attribute))

                '--- Default Values ---
                .Columns("Enabled").DefaultValue = False

                '--- Key ---
                Dim keyColumns(0) As DataColumn
                ' keyColumns(0) has one element, so ID alone keys Filter1.
                For i As Integer = 0 To keyColumns.Length - 1
                    keyColumns(i) = .Columns(i)
                Next
                .PrimaryKey = keyColumns
            End With

            '--- Tabelle: Filter2 ---
            With Me.Tables.Add(PART2)

                '--- Columns ---
                .Columns.Add(CreateDataColumn("ID", GetType(System.String), System.Data.MappingType.Attribute))
                .Columns.Add(CreateDataColumn("Value", GetType(System.String), System.Data.MappingType.Attribute))

                '--- Key ---
                Dim keyColumns(1) As DataColumn
                ' keyColumns(1) has two elements, so Filter2 is keyed on ID plus Value. One ID may
                ' have many values, but repeating a value under the same ID throws a
                ' ConstraintException.
                For i As Integer = 0 To keyColumns.Length - 1
                    keyColumns(i) = .Columns(i)
                Next
                .PrimaryKey = keyColumns
            End With

            '--- Beziehungen ---
            Dim col1 As DataColumn()
            Dim col2 As DataColumn()
            Dim tab1, tab2, rel As String
            tab1 = PART1
            tab2 = PART2
            ' The format puts the child table first: {1} is Filter2 and {0} is Filter1, which
            ' gives FK_Filter2_Filter1.
            rel = String.Format("FK_{1}_{0}", tab1, tab2)
            ' New DataColumn(0) {} is a one-element array, filled below with the first column of
            ' each table, ID.
            col1 = New DataColumn(0) {}
            With Tables(tab1)
                col1(0) = .Columns(0)
            End With
            col2 = New DataColumn(0) {}
            With Tables(tab2)
                col2(0) = .Columns(0)
            End With
            ' Relations.Add with parent and child columns also adds a foreign key constraint.
            ' While constraints are enforced, a Filter2 row whose ID has no matching Filter1 row
            ' is rejected. Nested makes WriteXml write each Filter2 row inside its Filter1
            ' element.
            With Relations.Add(rel, col1, col2)
                .Nested = True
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

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As System.Data.MappingType, ByVal maxLength As Integer) As System.Data.DataColumn
        Dim myDataColumn As New DataColumn(columnName, dataType)
        myDataColumn.ColumnMapping = type
        myDataColumn.MaxLength = maxLength
        Return myDataColumn
    End Function

    Public Sub Localize()
        Try
            For Each dt As DataTable In Tables
                ' Example key: DataSet_Filter_Table_Filter1_Column_Enabled_Caption.
                For Each c As DataColumn In dt.Columns
                    c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), c.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
