''' <summary>
''' Describes a log of CAD files as a DataSet with one CadFile table that holds a file name, a hash,
''' a user name and a last write time, each written to XML as an attribute. The public constructor
''' builds that schema through Initialize, while the protected constructor and GetObjectData hand
''' serialization to the DataSet base class.
''' </summary>
Public Class clsDsCamCadLog
    Inherits DataSet

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
    Public Sub New()
        MyBase.New()

        Initialize()
    End Sub
    Private Sub Initialize()
        Try

            DataSetName = "DsCamCadLog"


            Dim dt As DataTable

            dt = Tables.Add("CadFile")
            dt.Columns.Add(CreateDataColumn("CadFilename", GetType(String), System.Data.MappingType.Attribute, 255))
            dt.Columns.Add(CreateDataColumn("CadHash", GetType(String), System.Data.MappingType.Attribute, 8000))
            dt.Columns.Add(CreateDataColumn("CadUsername", GetType(String), System.Data.MappingType.Attribute, 50))
            dt.Columns.Add(CreateDataColumn("CadLastWriteTime", GetType(DateTime), System.Data.MappingType.Attribute, -1))

            ' Only the first column, CadFilename, forms the primary key, so adding a second row
            ' with the same file name raises a constraint error.
            Dim dc(0) As DataColumn, i As Integer
            For i = 0 To dc.Length - 1
                dc(i) = dt.Columns(i)
            Next
            dt.PrimaryKey = dc

            dt = Nothing


        Catch Exc As Exception

            ' A failure while building the schema is only shown to the user, and the constructor
            ' still returns with whatever was added.
            MsgBox(Exc.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Function CreateDataColumn(ByVal columnName As String, ByVal dataType As Type, ByVal type As MappingType, ByVal maxLength As Integer) As DataColumn
        Return New DataColumn(columnName, dataType) With {.ColumnMapping = type, .MaxLength = maxLength}
    End Function

End Class
