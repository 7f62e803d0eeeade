Imports System.IO
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Public Class PrilaTixTests
    ''' <summary>Clicks the button of a tool in the control's toolbars, as a user does.</summary>
    Friend Shared Sub ClickTool(ctl As Control, key As String)
        Dim items = ctl.Controls.OfType(Of UltraToolbarsDockArea).SelectMany(Function(a) a.Controls.OfType(Of ToolStrip)).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).ToList
        For i As Integer = 0 To Integer.MaxValue
            If i = items.Count Then Throw New InvalidOperationException("no tool " & key)
            If TypeOf items(i) Is ToolStripMenuItem Then items.AddRange(DirectCast(items(i), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem))
            If TypeOf items(i).Tag Is ToolBase AndAlso DirectCast(items(i).Tag, ToolBase).Key = key Then
                items(i).PerformClick()
                Return
            End If
        Next
    End Sub

    <Fact>
    Public Sub FilterOnTurnsTheConditionsIntoParameterisedSql()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "PrilaTixTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Using owner As New Form
                Dim dt As New DataTable("NCDATA")
                dt.Columns.Add("FILENAME", GetType(String))
                dt.Columns.Add("INTEGER01", GetType(Integer))
                dt.Rows.Add("A1", 3)
                Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = dt}
                Dim ctl As New PrilaTix.PrilaTix With {.Name = "PrilaTix1", .Dock = DockStyle.Left}
                owner.Controls.AddRange({ug, ctl})
                ' the saved filter "Drawings": FILENAME like A% and INTEGER01 between 2 and 5
                File.WriteAllText(Path.Combine(dir, "frmData_PrilaTix1_Data.xml"),
                    <Filters>
                        <Filter>
                            <FilterId>6f9619ff-8b86-d011-b42d-00c04fc964ff</FilterId>
                            <FilterName>Drawings</FilterName>
                            <Filter1>
                                <FilterId>6f9619ff-8b86-d011-b42d-00c04fc964ff</FilterId>
                                <FilterId1>0f8fad5b-d9cb-469f-a165-70867728950e</FilterId1>
                                <Field>FILENAME</Field><Compare>like</Compare><Value>A%</Value><Link>and</Link>
                            </Filter1>
                            <Filter1>
                                <FilterId>6f9619ff-8b86-d011-b42d-00c04fc964ff</FilterId>
                                <FilterId1>7c9e6679-7425-40de-944b-e07fc1f90ae7</FilterId1>
                                <Field>INTEGER01</Field><Compare>between</Compare><Value>2</Value><Value2>5</Value2><Link>and</Link>
                            </Filter1>
                        </Filter>
                    </Filters>.ToString)
                owner.Show()
                ctl.Init("frmData", dir, dir, ug, 0, False)
                ctl.LoadLayout()
                Dim applied As PrilaTix.FilterApplyEventArgs = Nothing
                AddHandler ctl.FilterApply, Sub(s, e) applied = e

                ClickTool(ctl, "ToolFilterFilterOn")

                Assert.Equal("Drawings", applied.FilterKey)
                Assert.Equal("FILENAME LIKE @F1 and INTEGER01 BETWEEN @F2 AND @F3", applied.FilterSql)
                Assert.Equal({"@F1", "@F2", "@F3"}, applied.dicFilterPar.Keys)
                Assert.Equal({"A%", 2, 5}, applied.dicFilterPar.Values)
                Assert.Equal("FILENAME LIKE 'A%' and INTEGER01 BETWEEN 2 AND 5", applied.FilterRow)
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
