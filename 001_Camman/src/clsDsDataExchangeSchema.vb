''' <summary>
''' Defines the DsDataExchangeSchema DataSet with two tables that each pair a source name with a
''' destination name: DtMachine for machines and DtColumn for columns. Every column is an
''' Attribute-mapped string with a maximum length, and each table has a single-column key. New
''' instances get the schema from Initialize. Localize sets the captions from resources.
''' </summary>
<Serializable()> _
Public Class clsDsDataExchangeSchema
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
            Me.DataSetName = "DsDataExchangeSchema"

            '--- Tabelle: Machine ---
            With Me.Tables.Add("DtMachine")

                '--- Columns ---
                .Columns.Add(CreateDataColumn("MachineSrc", GetType(System.String), System.Data.MappingType.Attribute, 100))
                ' Assigning a value longer than 100 characters throws an ArgumentException.
                ' MachineSrc is the key, so each source machine maps to one destination, while
                ' several sources may share a destination.
                .Columns.Add(CreateDataColumn("MachineDst", GetType(System.String), System.Data.MappingType.Attribute, 100))

                '--- Key ---
                .PrimaryKey = New System.Data.DataColumn() {.Columns("MachineSrc")}
            End With

            '--- Tabelle: Column ---
            With Me.Tables.Add("DtColumn")

                '--- Columns ---
                .Columns.Add(CreateDataColumn("ColumnSrc", GetType(System.String), System.Data.MappingType.Attribute, 50))
                ' Here the key is the destination, the reverse of DtMachine. Each destination
                ' column has one source, but one source may feed several destinations.
                .Columns.Add(CreateDataColumn("ColumnDst", GetType(System.String), System.Data.MappingType.Attribute, 50))

                '--- Key ---
                .PrimaryKey = New System.Data.DataColumn() {.Columns("ColumnDst")}
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As System.Data.MappingType, ByVal maxLength As Integer) As System.Data.DataColumn
        Dim myDataColumn As New DataColumn(columnName, dataType)
        myDataColumn.ColumnMapping = type
        ' With Attribute mapping, WriteXml writes each value as an attribute of the row element.
        ' MaxLength limits the text those attributes can hold.
        myDataColumn.MaxLength = maxLength
        Return myDataColumn
    End Function

    Public Sub Localize()
        Try
            For Each dt As DataTable In Tables
                For Each c As DataColumn In dt.Columns
                    c.Caption = clsGlobal.Rm.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, c.ColumnName), c.ColumnName)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
