Imports Infragistics.Win.UltraWinGrid

Public Class UltraGridTests

    ''' <summary>
    ''' A data set with a relation binds as two bands: the grid shows the parent rows, their cells and
    ''' the DataColumn caption, raises InitializeRow for each row, activates a row, and reaches the
    ''' child rows through the row's child band.
    ''' </summary>
    <Fact>
    Public Sub DataSetWithRelation_ShowsBandsRowsCellsAndActiveRow()
        Dim ds As New DataSet("Orders")
        Dim tOrder As DataTable = ds.Tables.Add("Order")
        tOrder.Columns.Add("Id", GetType(Integer))
        tOrder.Columns.Add("Name", GetType(String)).Caption = "Order name"
        Dim tItem As DataTable = ds.Tables.Add("Item")
        tItem.Columns.Add("OrderId", GetType(Integer))
        tItem.Columns.Add("Part", GetType(String))
        ds.Relations.Add("OrderItem", tOrder.Columns("Id"), tItem.Columns("OrderId"))
        tOrder.Rows.Add(1, "A")
        tOrder.Rows.Add(2, "B")
        tItem.Rows.Add(2, "P1")
        tItem.Rows.Add(2, "P2")

        Using frm As New Form, ug As New UltraGrid
            Dim initialized As New List(Of String)
            AddHandler ug.InitializeRow, Sub(sender As Object, e As InitializeRowEventArgs) initialized.Add(CStr(e.Row.Cells("Name").Value))
            Dim activated As Integer = 0
            AddHandler ug.AfterRowActivate, Sub(sender As Object, e As EventArgs) activated += 1
            frm.Controls.Add(ug)
            ug.Dock = DockStyle.Fill
            frm.Show()
            ug.SetDataBinding(ds, "Order")

            Assert.Equal(2, ug.DisplayLayout.Bands.Count)
            Assert.Equal("OrderItem", ug.DisplayLayout.Bands(1).Key)
            Assert.Equal("Order name", ug.DisplayLayout.Bands(0).Columns("Name").Header.Caption)
            Assert.Equal(2, ug.Rows.Count)
            Assert.Equal(New String() {"A", "B"}, initialized.ToArray)
            Assert.Equal("B", ug.Rows(1).Cells("Name").Text)

            ug.Rows(1).Activate()
            Assert.Same(ug.Rows(1), ug.ActiveRow)
            Assert.True(activated > 0)
            Assert.Equal(2, CInt(ug.ActiveRow.Cells("Id").Value))

            Dim items As RowsCollection = ug.ActiveRow.ChildBands("OrderItem").Rows
            Assert.Equal(2, items.Count)
            Assert.Equal("P2", items(1).Cells("Part").Value)
            Assert.Same(ug.ActiveRow, items(0).ParentRow)

            ug.ActiveRow.Cells("Name").Value = "B2"
            ug.UpdateData()
            Assert.Equal("B2", tOrder.Rows(1)("Name"))

            ug.DisplayLayout.Bands(0).ColumnFilters("Name").FilterConditions.Add(FilterComparisionOperator.StartsWith, "A")
            Assert.Equal(1, ug.Rows.FilteredInRowCount)
            frm.Close()
        End Using
    End Sub

End Class
