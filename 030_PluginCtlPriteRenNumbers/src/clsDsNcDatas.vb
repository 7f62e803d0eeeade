''' <summary>
''' Records of one file read from several databases: one Item row per database (its connection) and
''' its NcData rows, joined by Key. Relations(0) leads from an Item row to its NcData rows.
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
        Dim dt As DataTable = New JalleLia.DsNcData().Tables("NcData").Clone()
        dt.PrimaryKey = Nothing
        dt.Columns.Add("Key", GetType(String)).SetOrdinal(0)
        dt.PrimaryKey = New DataColumn() {dt.Columns("Key"), dt.Columns("Filename")}
        Tables.Add(dt)
        Relations.Add("ItemNcData", Tables("Item").Columns("Key"), dt.Columns("Key"))
    End Sub
End Class
