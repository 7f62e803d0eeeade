Imports System.IO
Imports Infragistics.Win.UltraWinGrid

Public Class QuadaVoTests
    <Fact>
    Public Sub ReplaceAllReplacesTheTextInTheMatchingCellsOnly()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "QuadaVoTests_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Using owner As New Form
                Dim dt As New DataTable("NCDATA")
                dt.Columns.Add("FILENAME", GetType(String))
                dt.Columns.Add("MATERIAL", GetType(String))
                dt.Rows.Add("Blech 1", "Stahl")
                dt.Rows.Add("Rohr", "blech")
                dt.Rows.Add("Welle", "Guss")
                Dim ug As New UltraGrid With {.Dock = DockStyle.Fill, .DataSource = dt}
                ug.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                Dim ctl As New QuadaVo.QuadaVo With {.Name = "QuadaVo1", .Dock = DockStyle.Top}
                owner.Controls.AddRange({ug, ctl})
                ' the saved condition: replace "Blech" by "Alu" in the whole table, in any part of a cell
                File.WriteAllText(Path.Combine(dir, "frmData_QuadaVo1_Data.xml"),
                    <FindReplace>
                        <Condition><Find>Blech</Find><Replace>Alu</Replace><FindIn>Table</FindIn><Compare>0</Compare><CaseSensitive>false</CaseSensitive></Condition>
                    </FindReplace>.ToString)
                owner.Show()
                ctl.Init("frmData", dir, dir, ug, False)
                ctl.LoadLayout()

                PrilaTixTests.ClickTool(ctl, "ToolFindOn")
                PrilaTixTests.ClickTool(ctl, "ToolReplaceAll")

                Assert.Equal({"Alu 1", "Stahl", "Rohr", "Alu", "Welle", "Guss"},
                             dt.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)))
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub
End Class
