''' <summary>
''' Defines the NcComms DataSet with two string tables. NcFiles pairs a Filename with a FullFile
''' value, and MachineLocalDnc pairs a DncName with a DncCall. Each table is keyed on both of its
''' columns together and maps every column to an XML attribute. New instances get the schema from
''' Initialize, and Localize later replaces the captions with resource strings.
''' </summary>
<Serializable()> _
Public Class clsDsDnc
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
            Me.DataSetName = "NcComms"

            '--- Tabelle: NcFiles ---
            With Me.Tables.Add("NcFiles")

                '--- Columns ---
                .Columns.Add(CreateDataColumn("Filename", GetType(System.String), System.Data.MappingType.Attribute, 255))
                ' FullFile accepts up to 8000 characters and Filename up to 255. Assigning a
                ' longer value throws.
                .Columns.Add(CreateDataColumn("FullFile", GetType(System.String), System.Data.MappingType.Attribute, 8000))

                '--- PrimaryKey ---
                Dim columnsPk(1) As DataColumn
                ' columnsPk(1) has two elements (bounds 0 to 1), so the key is Filename plus
                ' FullFile. The same Filename may appear again with a different FullFile, and only
                ' an exact repeat of both values throws a ConstraintException.
                For i As Integer = 0 To columnsPk.Length - 1
                    columnsPk(i) = .Columns(i)
                Next
                .PrimaryKey = columnsPk
            End With

            '--- Tabelle: MachineLocalDnc ---
            With Me.Tables.Add("MachineLocalDnc")

                '--- Columns ---
                .Columns.Add(CreateDataColumn("DncName", GetType(System.String), System.Data.MappingType.Attribute, 50))
                .Columns.Add(CreateDataColumn("DncCall", GetType(System.String), System.Data.MappingType.Attribute, 250))

                '--- PrimaryKey ---
                Dim columnsPk(1) As DataColumn
                ' Uses the same two-column key as NcFiles, so one DncName may carry several
                ' DncCall entries.
                For i As Integer = 0 To columnsPk.Length - 1
                    columnsPk(i) = .Columns(i)
                Next
                .PrimaryKey = columnsPk
            End With

        Catch ex As Exception
            ' A failure shows a message box and leaves only the tables and columns built so far.
            ' For example, MachineLocalDnc is absent if adding it failed.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As System.Type, ByVal type As System.Data.MappingType, ByVal maxLength As Integer) As System.Data.DataColumn
        Dim myDataColumn As New DataColumn(columnName, dataType)
        myDataColumn.ColumnMapping = type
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
