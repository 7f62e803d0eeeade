Option Explicit On

''' <summary>
''' First XML format of the numbers: headings TH, heading/group pairs THB, groups TB and numbers TU, every column
''' an attribute. ReadXmlString of the newer sets reads it and rebuilds their tables from it.
''' </summary>
<Serializable()>
Public Class clsDsPriteRenNumbers
    Inherits DataSet

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Sub New()
        DataSetName = "DS"
        For Each t In New String()() {New String() {"TH", "H"}, New String() {"THB", "H", "B"}, New String() {"TB", "B"}, New String() {"TU", "U"}}
            Dim dt As DataTable = Tables.Add(t(0))
            For i As Integer = 1 To t.Length - 1
                dt.Columns.Add(t(i), GetType(String)).ColumnMapping = MappingType.Attribute
            Next
        Next
    End Sub
End Class
