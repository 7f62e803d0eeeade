''' <summary>
''' Rules of the PDF text extraction. FieldGroup: the kinds of document. FieldGroupKey: per kind the
''' regions (x, y, w, h in points from the page's top left) whose text must contain value to
''' recognise it. Field: per kind the regions whose text becomes the value of Name.
''' </summary>
Public Class clsDsPdfExtraction
    Inherits DataSet

    Public Sub New()
        MyBase.New("PdfExtraction")
        Dim dtGroup As DataTable = Tables.Add("FieldGroup")
        dtGroup.Columns.Add("Id", GetType(String))
        dtGroup.PrimaryKey = {dtGroup.Columns("Id")}
        Dim dtKey As DataTable = Tables.Add("FieldGroupKey")
        dtKey.Columns.Add("Id", GetType(String))
        AddRegionColumns(dtKey)
        dtKey.Columns.Add("value", GetType(String))
        Dim dtField As DataTable = Tables.Add("Field")
        dtField.Columns.Add("Id", GetType(String))
        dtField.Columns.Add("Name", GetType(String))
        AddRegionColumns(dtField)
        Relations.Add("FieldGroup_FieldGroupKey", dtGroup.Columns("Id"), dtKey.Columns("Id"))
        Relations.Add("FieldGroup_Field", dtGroup.Columns("Id"), dtField.Columns("Id"))
    End Sub

    Private Shared Sub AddRegionColumns(dt As DataTable)
        For Each col As String In {"x", "y", "w", "h"}
            dt.Columns.Add(col, GetType(Integer)).DefaultValue = 0
        Next
    End Sub

    ''' <summary>
    ''' Column captions from the resources, e.g. DataSet_PdfExtraction_Table_Field_Column_Name_Caption.
    ''' </summary>
    Public Sub Localize()
        For Each dt As DataTable In Tables
            For Each col As DataColumn In dt.Columns
                col.Caption = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", DataSetName, dt.TableName, col.ColumnName), col.ColumnName)
            Next
        Next
    End Sub

End Class
