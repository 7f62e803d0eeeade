Imports System.IO
Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Each test builds a form with a host UltraGrid over a DataTable and a QuadaVo control docked on
''' top, calls Init and then LoadLayout, and then works the condition grid inside the control: its
''' first row's Find, Replace and FindIn cells, plus its tools through PrilaTixTests.ClickTool.
''' </summary>
Public Class QuadaVoTests
    <Fact>
    Public Sub ReplaceAllReplacesTheTextInTheMatchingCellsOnly()
        ' Every test gets its own temp folder, passed as both folder arguments of Init, so a
        ' condition file saved by one test cannot be loaded by another; the Finally deletes it.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "QuadaVoTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            ' big enough that the host grid shows its rows (Mono's DataGridView cannot scroll one that shows none)
            Using owner As New Form With {.Size = New Size(800, 600)}
                Dim dt As New DataTable("NCDATA")
                dt.Columns.Add("FILENAME", GetType(String))
                dt.Columns.Add("MATERIAL", GetType(String))
                ' The second row holds "blech" in lower case, so the expected result also checks
                ' that matching ignores case.
                dt.Rows.Add("Blech 1", "Stahl")
                dt.Rows.Add("Rohr", "blech")
                dt.Rows.Add("Welle", "Guss")
                Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = dt}
                ' Updates are allowed on the host grid so the replacement can be written through
                ' it into the DataTable.
                ug.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                Dim ctl As New QuadaVo.QuadaVo With {.Name = "QuadaVo1", .Dock = DockStyle.Top}
                owner.Controls.AddRange({ug, ctl})
                owner.Show()
                ' Init must come before LoadLayout, and the condition grid's row 0 is only read
                ' after LoadLayout has run.
                ctl.Init("frmData", dir, dir, ug, False)
                ctl.LoadLayout()
                ' the user's condition: replace "Blech" by "Alu" in the whole table, in any part of a cell
                Dim condition As UltraGridRow = ctl.Controls.OfType(Of UltraGrid).Single.Rows(0)
                condition.Cells("Find").Value = "Blech"
                condition.Cells("Replace").Value = "Alu"
                condition.Cells("FindIn").Value = "Table"
                ' Update commits the edited condition row before the tools read it.
                condition.Update()

                ' ToolFindOn is clicked before ToolReplaceAll, in the order a user turns the
                ' search on and then replaces.
                PrilaTixTests.ClickTool(ctl, "ToolFindOn")
                PrilaTixTests.ClickTool(ctl, "ToolReplaceAll")

                ' The flattened row values trace the rule: "Blech 1" becomes "Alu 1", "blech"
                ' becomes "Alu", and "Stahl", "Rohr", "Welle" and "Guss" contain no "Blech" and
                ' stay as they were.
                Assert.Equal({"Alu 1", "Stahl", "Rohr", "Alu", "Welle", "Guss"},
                             dt.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)))
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Compare = Start, and the replacement starts with the find text again: each cell is replaced once. Runs on a
    ''' thread of its own, so a Replace All that never ends fails the test instead of hanging it.
    ''' </summary>
    <Fact>
    Public Sub ReplaceAllAtTheStartReplacesEachCellOnce()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "QuadaVoTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        ' A failure on the worker thread is kept in err and rethrown on the test thread, so xUnit
        ' sees it.
        Dim dt As New DataTable("NCDATA"), err As Exception = Nothing
        dt.Columns.Add("FILENAME", GetType(String))
        dt.Rows.Add("Blech 1")
        dt.Rows.Add("Rohr")
        ' IsBackground keeps a worker stuck in Replace All from holding the test process open
        ' after the timeout.
        Dim th As New Threading.Thread(
            Sub()
                Try
                    Using owner As New Form With {.Size = New Size(800, 600)}
                        Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = dt}
                        ug.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                        Dim ctl As New QuadaVo.QuadaVo With {.Name = "QuadaVo1", .Dock = DockStyle.Top}
                        owner.Controls.AddRange({ug, ctl})
                        owner.Show()
                        ctl.Init("frmData", dir, dir, ug, False)
                        ctl.LoadLayout()
                        Dim condition As UltraGridRow = ctl.Controls.OfType(Of UltraGrid).Single.Rows(0)
                        condition.Cells("Find").Value = "Blech"
                        ' The replacement "Blech X" starts with the find text again, so a pass
                        ' that rescanned replaced text would keep matching "Blech X 1"; the
                        ' expected value shows exactly one replacement.
                        condition.Cells("Replace").Value = "Blech X"
                        condition.Cells("FindIn").Value = "Table"
                        condition.Cells("Compare").Value = 2 ' Anfang des Feldinhaltes
                        condition.Update()
                        PrilaTixTests.ClickTool(ctl, "ToolFindOn")
                        PrilaTixTests.ClickTool(ctl, "ToolReplaceAll")
                    End Using
                Catch ex As Exception
                    err = ex
                End Try
            End Sub) With {.IsBackground = True}
        th.Start()
        ' Join waits at most 10000 ms; if that runs out, the assert fails while the thread may
        ' still be running.
        Assert.True(th.Join(10000), "Replace All did not end")
        ' The folder is deleted before err is rethrown, so a failing run leaves no folder behind.
        Directory.Delete(dir, True)
        If err IsNot Nothing Then Throw err
        Assert.Equal({"Blech X 1", "Rohr"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

    <Fact>
    Public Sub FindTypedIntoTheConditionActivatesTheRowThatHoldsIt()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "QuadaVoTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Using owner As New Form With {.Size = New Size(800, 600)}
                Dim dt As New DataTable("NCDATA")
                dt.Columns.Add("FILENAME", GetType(String))
                dt.Rows.Add("Blech 1")
                dt.Rows.Add("Welle")
                dt.Rows.Add("Rohr")
                Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = dt}
                Dim ctl As New QuadaVo.QuadaVo With {.Name = "QuadaVo1", .Dock = DockStyle.Top}
                owner.Controls.AddRange({ug, ctl})
                owner.Show()
                ctl.Init("frmData", dir, dir, ug, False)
                ctl.LoadLayout()
                ' the user types the text into the condition's Find cell
                Dim condition As DataGridView = ctl.Controls.OfType(Of UltraGrid).Single.Controls.OfType(Of DataGridView).Single
                condition.CurrentCell = condition.Rows(0).Cells("Find")
                condition.BeginEdit(False)
                ' The text goes through the cell's editing control, as a user's typing would, and
                ' EndEdit commits it to the condition.
                condition.EditingControl.Text = "Rohr"
                condition.EndEdit()

                PrilaTixTests.ClickTool(ctl, "ToolFind")

                ' Only the third host row, "Rohr", holds the find text, so ToolFind must make it
                ' the host grid's active row.
                Assert.Equal("Rohr", ug.ActiveRow.Cells("FILENAME").Value)
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub TheConditionSavedAtTheEndIsLoadedAtTheNextStart()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "QuadaVoTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            ' Session 1 saves the condition, and session 2 builds a new form and control with the
            ' same form name, control name and folder, so its LoadLayout must restore "Blech" and
            ' "Alu".
            For session As Integer = 1 To 2
                Using owner As New Form
                    ' An empty NCDATA table is enough, because only the condition is saved and
                    ' loaded, not any data.
                    Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = New DataTable("NCDATA")}
                    Dim ctl As New QuadaVo.QuadaVo With {.Name = "QuadaVo1", .Dock = DockStyle.Top}
                    owner.Controls.AddRange({ug, ctl})
                    owner.Show()
                    ctl.Init("frmData", dir, dir, ug, False)
                    ctl.LoadLayout()
                    Dim condition As UltraGridRow = ctl.Controls.OfType(Of UltraGrid).Single.Rows(0)
                    If session = 1 Then
                        condition.Cells("Find").Value = "Blech"
                        condition.Cells("Replace").Value = "Alu"
                        condition.Update()
                        ctl.SaveLayout()
                    Else
                        Assert.Equal({"Blech", "Alu"}, {condition.Cells("Find").Value, condition.Cells("Replace").Value})
                    End If
                End Using
            Next
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enter in the condition's Find cell goes on into the add row, which makes a row only when the user types into it
    ''' (as the real grid's add row): a second find text typed there is saved, the add row left untouched is not, also
    ''' when the user goes on to the host grid.
    ''' </summary>
    <Fact>
    Public Sub OnlyAnAddRowTypedIntoIsSaved()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "QuadaVoTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Using owner As New Form With {.Size = New Size(800, 600)}
                Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = New DataTable("NCDATA")}
                Dim ctl As New QuadaVo.QuadaVo With {.Name = "QuadaVo1", .Dock = DockStyle.Top}
                owner.Controls.AddRange({ug, ctl})
                owner.Show()
                ctl.Init("frmData", dir, dir, ug, False)
                ctl.LoadLayout()
                Dim condition As DataGridView = ctl.Controls.OfType(Of UltraGrid).Single.Controls.OfType(Of DataGridView).Single
                ' The click point is taken from row 0's Find cell on screen, a few pixels in from
                ' its left edge and at its vertical middle.
                Dim cell As Rectangle = condition.GetCellDisplayRectangle(condition.Columns("Find").Index, 0, False)
                ' "12" and Enter fill row 0 and move into the add row, "34" and Enter make a
                ' second row, and the add row then reached is left untouched.
                DataPanesTests.ClickAndType(condition, New Point(cell.X + 5, cell.Y + cell.Height \ 2), Keys.D1, Keys.D2, Keys.Enter, Keys.D3, Keys.D4, Keys.Enter)
                ' A click into the host grid moves focus away while that untouched add row is
                ' still current.
                DataPanesTests.ClickAndType(ug.Controls.OfType(Of DataGridView).Single, New Point(50, 50))
                ctl.SaveLayout()
            End Using
            ' The conditions are saved to a file named from Init's form name and the control's
            ' Name, and exactly two Find values, "12" and "34", must be in it.
            Assert.Equal({"12", "34"}, XDocument.Load(Path.Combine(dir, "frmData_QuadaVo1_Data.xml")).Root.Elements("Condition").Select(Function(c) CStr(c.Element("Find"))))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
