Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' CAMMAN's configuration: the all-users settings of the settings dialog (Camman.exe, loaded from the
''' app folder as in CammanStartTests), the machine window and CammanMaintenance's backup of the settings and layouts.
''' </summary>
Public Class CammanConfigTests

    <Fact>
    Public Sub AllUsersSettingsSaveThenLoadKeepsChangedValueAndDcXml()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Try
            Dim st As New MelneNorSettings.MelneNorSettings(strFile)
            st("DcXml") = "Dc.xml"
            Dim objSettings As Object = Activator.CreateInstance(asm.GetType("Camman.clsPGAllUsersSettings"), st)
            objSettings.DataFileInfoEn = 1250
            Assert.True(objSettings.HasChanges())
            objSettings.SaveSettings()

            Dim objLoaded As Object = Activator.CreateInstance(asm.GetType("Camman.clsPGAllUsersSettings"), New MelneNorSettings.MelneNorSettings(strFile))
            Assert.Equal(1250, CInt(objLoaded.DataFileInfoEn))
            Assert.Equal("Dc.xml", CStr(objLoaded.DcXml))
        Finally
            File.Delete(strFile)
        End Try
    End Sub

    ''' <summary>Lets the message loop run until cond holds or the time is up.</summary>
    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ''' <summary>A key of the user to the machine grid, as its DataGridView gets it.</summary>
    Private Shared Sub GridKey(ByVal grid As UltraGrid, ByVal key As Keys)
        Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
        GetType(DataGridView).GetMethod("ProcessDataGridViewKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgv, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub MachineWithAnExistingNameIsRefusedWithItsMessageAndCammanGoesOn()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
                cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
                cnn.Open()
                Dim cmd As DbCommand = cnn.CreateCommand
                cmd.CommandText = "DELETE FROM MACHINE WHERE Machine = 'CT_DUP'"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO MACHINE (Machine, DirectoryType) VALUES ('CT_DUP', 0)"
                cmd.ExecuteNonQuery()
            End Using
            frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolMachine"), Nothing)})
            Dim child As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmMachine")
                                      Return child IsNot Nothing AndAlso child.Visible
                                  End Function, 30000))
            Dim grid As UltraGrid = CType(child.Controls.Find("UltraGrid1", True)(0), UltraGrid)
            Dim rows As Integer = grid.Rows.Count

            ' Down from the last row enters the add row; the name is typed into its new row; Down leaves it.
            grid.ActiveRow = grid.Rows(rows - 1)
            GridKey(grid, Keys.Down)
            Dim row As UltraGridRow = grid.ActiveRow
            Assert.Equal(rows + 1, grid.Rows.Count)
            grid.ActiveCell = row.Cells("Machine")
            grid.PerformAction(UltraGridAction.EnterEditMode)
            row.Cells("Machine").EditorResolved.Value = "CT_DUP"
            GridKey(grid, Keys.Down)
            Assert.Contains("CT_DUP", CType(row.ListObject, DataRowView).Row.RowError)
            Assert.Same(row, grid.ActiveRow)

            ' Escape leaves the cell, a second one cancels the new row.
            GridKey(grid, Keys.Escape)
            GridKey(grid, Keys.Escape)
            Assert.Equal(rows, grid.Rows.Count)
            Assert.True(child.Visible)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MaintenanceSaveThenRestoreBringsBackSettingsFile()
        ' dlgStLaySave refuses when the CAMMAN program is not beside it.
        Dim strCammanFile As String = Path.Combine(EvteVik.EvteVik.AppDir(), "Camman.exe")
        Dim bolCammanFile As Boolean = Not File.Exists(strCammanFile)
        Dim strFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "CammanConfigTests.xml")
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Try
            If bolCammanFile Then File.WriteAllText(strCammanFile, "")
            File.WriteAllText(strFile, "<Settings />")
            Using dlg As New CammanMaintenance.dlgStLaySave
                dlg.Show()
                Dim tbSource As Control = dlg.Controls.Find("TextBox1", True)(0)
                Assert.True(PumpUntil(Function() tbSource.Text.Length > 0, 10000))
                dlg.Controls.Find("TextBox2", True)(0).Text = strDir
                dlg.Controls.Find("TextBox3", True)(0).Text = "save"
                CType(dlg.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
            End Using
            File.Delete(strFile)

            CammanMaintenance.clsGlobal.RestoreZip(Path.Combine(strDir, "save.zip"))
            Assert.Equal("<Settings />", File.ReadAllText(strFile))
        Finally
            If bolCammanFile Then File.Delete(strCammanFile)
            File.Delete(strFile)
            If Directory.Exists(strDir) Then Directory.Delete(strDir, True)
        End Try
    End Sub
End Class
