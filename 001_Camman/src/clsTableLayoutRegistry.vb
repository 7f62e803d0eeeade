''' <summary>
''' Registers a code-built DataSet whose tables are shown in grids, so their column captions are
''' localized from the resources (Table_&lt;table&gt;_Column_&lt;column&gt;_Caption), as clsDtLog does.
''' </summary>
Public Class clsTableLayoutRegistry
  Public Sub New(ds As DataSet)
    If ds Is Nothing OrElse clsGlobal.Rm Is Nothing Then Exit Sub
    For Each dt As DataTable In ds.Tables
      For Each c As DataColumn In dt.Columns
        c.Caption = clsGlobal.Rm.GetString(String.Format("Table_{0}_Column_{1}_Caption", dt.TableName, c.ColumnName), c.ColumnName)
      Next
    Next
  End Sub
End Class
