''' <summary>
''' Records of one file read from several databases: one Item row per database (its connection), its
''' Machine and NcData rows and the Files found for each record, all joined by Key. Relations(1) leads
''' from an Item row to its NcData rows; the band under NcData shows its Files.
''' </summary>
<Serializable()>
Public Class clsDsNcDatas
    Inherits DataSet

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New()
        DataSetName = "NcDatas"
        With Tables.Add("Item")
            For Each s In New String() {"Key", "DataProvider", "DataSource", "ConnectionString"}
                .Columns.Add(s, GetType(String))
            Next
            .PrimaryKey = New DataColumn() {.Columns("Key")}
        End With
        Dim dsCam As New JalleLia.DsNcData
        For Each strTable In New String() {"NcData", "Machine"}
            Dim dt As DataTable = dsCam.Tables(strTable).Clone()
            Dim pk As New List(Of DataColumn)(dt.PrimaryKey)
            dt.PrimaryKey = Nothing
            pk.Insert(0, dt.Columns.Add("Key", GetType(String)))
            pk(0).SetOrdinal(0)
            dt.PrimaryKey = pk.ToArray
            Tables.Add(dt)
        Next
        Tables.Add(dsCam.Tables("MachineLocal").Clone())
        With Tables.Add("Files")
            For Each s In New String() {"Key", "Filename", "Path", "Name", "DirectoryName", "Extension", "FileType", "Hash"}
                .Columns.Add(s, GetType(String))
            Next
            For Each s In New String() {"FileInfoCreationTime", "FileInfoLastAccessTime", "FileInfoLastWriteTime"}
                .Columns.Add(s, GetType(Date))
            Next
        End With
        Relations.Add("FK_NcData_Machine", New DataColumn() {Tables("Machine").Columns("Key"), Tables("Machine").Columns("Machine")},
                      New DataColumn() {Tables("NcData").Columns("Key"), Tables("NcData").Columns("Machine")}, False)
        Relations.Add("FK_NcData_Item", Tables("Item").Columns("Key"), Tables("NcData").Columns("Key"))
        Relations.Add("FK_Files_NcData", New DataColumn() {Tables("NcData").Columns("Key"), Tables("NcData").Columns("Filename")},
                      New DataColumn() {Tables("Files").Columns("Key"), Tables("Files").Columns("Filename")})
    End Sub

    ''' <summary>Captions of the Item, Machine and Files columns from the plug-in's resources.</summary>
    Public Sub Localize()
        For Each strTable In New String() {"Item", "Machine", "Files"}
            For Each col As DataColumn In Tables(strTable).Columns
                col.Caption = clsGlobal.AssemblyResourceManager.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, strTable, col.ColumnName), col.ColumnName)
            Next
        Next
    End Sub
End Class
