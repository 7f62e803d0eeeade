Imports System.IO
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Public Class PrilaTixTests
    ''' <summary>Clicks the button of a tool in the control's toolbars or menus, as a user does.</summary>
    Friend Shared Sub ClickTool(ctl As Control, key As String)
        Dim item As ToolStripItem = FindTool(ctl, key)
        If item Is Nothing Then Throw New InvalidOperationException("no tool " & key)
        item.PerformClick()
    End Sub

    ''' <summary>The button of a tool in the control's toolbars or menus, or Nothing.</summary>
    Friend Shared Function FindTool(ctl As Control, key As String) As ToolStripItem
        ' Starts with the items of every ToolStrip that sits directly in one of the control's
        ' toolbar dock areas.
        Dim items = ctl.Controls.OfType(Of UltraToolbarsDockArea).SelectMany(Function(a) a.Controls.OfType(Of ToolStrip)).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).ToList
        ' The list grows while it is read: each menu item appends its drop-down items, so nested
        ' menus are searched breadth first. The loop ends through the count check.
        For i As Integer = 0 To Integer.MaxValue
            If i = items.Count Then Return Nothing
            If TypeOf items(i) Is ToolStripMenuItem Then items.AddRange(DirectCast(items(i), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem))
            ' Matches on the ToolBase key stored in the item's Tag, not on the caption.
            If TypeOf items(i).Tag Is ToolBase AndAlso DirectCast(items(i).Tag, ToolBase).Key = key Then Return items(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' frmData's grid and a PrilaTix beside it whose saved filters are the given ones; act gets the pane once it shows them.
    ''' </summary>
    Private Shared Function WithFilters(Of T)(filters As XElement(), act As Func(Of PrilaTix.PrilaTix, T)) As T
        ' A unique folder, deleted in Finally even when the action throws.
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
                ' The file name joins the form name passed to Init, the control's name and
                ' "_Data". The given Filter elements are wrapped in a Filters root.
                File.WriteAllText(Path.Combine(dir, "frmData_PrilaTix1_Data.xml"), <Filters><%= filters %></Filters>.ToString)
                owner.Show()
                ctl.Init("frmData", dir, dir, ug, 0, False)
                ctl.LoadLayout()
                ' act runs while the form is still open; its result is returned before the form is
                ' disposed.
                Return act(ctl)
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Function

    ''' <summary>
    ''' The pane's saved filter "Drawings" holds the given conditions; the user switches the filter on and the FilterApply
    ''' arguments come back.
    ''' </summary>
    Private Shared Function FilterOn(conditions As XElement()) As PrilaTix.FilterApplyEventArgs
        ' One id ties the filter to its conditions.
        Dim filterId As String = Guid.NewGuid.ToString
        For Each c As XElement In conditions
            ' Each condition is given the filter's id and a new FilterId1 of its own at its start.
            c.AddFirst(<FilterId><%= filterId %></FilterId>, <FilterId1><%= Guid.NewGuid %></FilterId1>)
        Next
        Return WithFilters({<Filter><FilterId><%= filterId %></FilterId><FilterName>Drawings</FilterName><%= conditions %></Filter>},
                           Function(ctl)
                               Dim applied As PrilaTix.FilterApplyEventArgs = Nothing
                               AddHandler ctl.FilterApply, Sub(s, e) applied = e
                               ' applied stays Nothing if the click raises no FilterApply.
                               ClickTool(ctl, "ToolFilterFilterOn")
                               Return applied
                           End Function)
    End Function

    <Fact>
    Public Sub FilterOnTurnsTheConditionsIntoParameterisedSql()
        ' Parameters are numbered across conditions in order. The like condition takes @F1 and
        ' between takes @F2 and @F3 joined by AND, while FilterRow shows the text value quoted and
        ' the integers bare.
        Dim applied = FilterOn({<Filter1><Field>FILENAME</Field><Compare>like</Compare><Value>A%</Value><Link>and</Link></Filter1>,
                                <Filter1><Field>INTEGER01</Field><Compare>between</Compare><Value>2</Value><Value2>5</Value2><Link>and</Link></Filter1>})

        Assert.Equal("Drawings", applied.FilterKey)
        Assert.Equal("FILENAME LIKE @F1 and INTEGER01 BETWEEN @F2 AND @F3", applied.FilterSql)
        Assert.Equal({"@F1", "@F2", "@F3"}, applied.dicFilterPar.Keys)
        Assert.Equal({"A%", 2, 5}, applied.dicFilterPar.Values)
        Assert.Equal("FILENAME LIKE 'A%' and INTEGER01 BETWEEN 2 AND 5", applied.FilterRow)
    End Sub

    <Fact>
    Public Sub ConditionsWithoutAValueAreLeftOutButIsNullNeedsNone()
        ' The like condition has no Value and is left out together with its link; isnull needs no
        ' value and alone remains, with no parameters.
        Dim applied = FilterOn({<Filter1><Field>FILENAME</Field><Compare>like</Compare><Link>or</Link></Filter1>,
                                <Filter1><Field>INTEGER01</Field><Compare>isnull</Compare><Link>or</Link></Filter1>})

        Assert.Equal("INTEGER01 IS NULL", applied.FilterSql)
        Assert.Empty(applied.dicFilterPar)
    End Sub

    ''' <summary>
    ''' With the saved filters First and Second in the pane, the user drags Second onto First with Ctrl held (xdotool): it
    ''' goes before First.
    ''' </summary>
    <Fact>
    Public Sub FilterDraggedOntoAnotherWithCtrlGoesBeforeIt()
        ' Two saved filters without conditions, First above Second.
        Dim names = WithFilters({<Filter><FilterId><%= Guid.NewGuid %></FilterId><FilterName>First</FilterName></Filter>,
                                 <Filter><FilterId><%= Guid.NewGuid %></FilterId><FilterName>Second</FilterName></Filter>},
                                Function(ctl)
                                    Dim grid As UltraGrid = ctl.Controls.Find("UltraGrid1", True).Single
                                    Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
                                    ' Drags the row header (column -1) of the second row onto that
                                    ' of the first; the final True holds Ctrl.
                                    DataPanesTests.XDrag(dgv, dgv.GetCellDisplayRectangle(-1, 1, False), dgv.GetCellDisplayRectangle(-1, 0, False), True)
                                    ' Reads the filter names back in the grid's row order after
                                    ' the drop.
                                    Return grid.Rows.Cast(Of UltraGridRow).Select(Function(r) CStr(r.Cells("FilterName").Value)).ToArray
                                End Function)
        Assert.Equal({"Second", "First"}, names)
    End Sub
End Class
