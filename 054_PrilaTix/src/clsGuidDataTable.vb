''' <summary>
''' Filter table whose own Guid key columns get a new Guid in each new row; Guid columns that
''' take their value from a parent row (relation) are left to the relation.
''' </summary>
Public Class clsGuidDataTable
	Inherits DataTable

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByVal tableName As String)
		MyBase.New(tableName)
	End Sub

	Private Sub clsGuidDataTable_TableNewRow(ByVal sender As Object, ByVal e As DataTableNewRowEventArgs) Handles Me.TableNewRow
		For Each col As DataColumn In Me.Columns
			If col.DataType Is GetType(Guid) AndAlso IsDBNull(e.Row(col)) AndAlso
			   Not Me.ParentRelations.Cast(Of DataRelation).Any(Function(rel) rel.ChildColumns.Contains(col)) Then
				e.Row(col) = Guid.NewGuid
			End If
		Next
	End Sub
End Class
