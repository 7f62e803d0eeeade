Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' 046 PluginDllQuaritra run from CAMMAN's part window on the standard database with the Quaritra tables
''' (046_PluginDllQuaritra/Template/Quaritra.sql): its main dialog takes one transfer row of the PDM, a step file in the
''' import folder, into CAMMAN. Camman.exe is loaded from the app folder as in CammanStartTests.
''' </summary>
Public Class QuaritraTests

    Private Shared ReadOnly Root As String = Path.Combine(AppContext.BaseDirectory, "../../../../..")

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Sub ToolClick(ByVal frm As Form, ByVal key As String)
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool(key), Nothing)})
    End Sub

    Private Shared Function Exec(ByVal cnn As DbConnection, ByVal strSql As String, ParamArray values As Object()) As Object
        Using cmd As DbCommand = cnn.CreateCommand()
            cmd.CommandText = strSql
            For Each value As Object In values
                Dim p As DbParameter = cmd.CreateParameter()
                p.Value = value
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub MainDialogTakesOneTransferRowWithItsStepFile()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(Root, "bin/app/Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "QuaritraTests_" & Guid.NewGuid.ToString("N"))
        Dim strStep As String = Path.Combine(strDir, "Import", "Q4711_1.stp")
        Directory.CreateDirectory(Path.GetDirectoryName(strStep))
        File.WriteAllText(strStep, "ISO-10303-21;")
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "PluginDllQuaritra.xml"))
        st("Folder") = Path.GetDirectoryName(strStep)
        st.Save()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form),
              cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
            cnn.Open()
            Exec(cnn, File.ReadAllText(Path.Combine(Root, "046_PluginDllQuaritra/Template/Quaritra.sql")))
            Exec(cnn, "DELETE FROM Transfer")
            Exec(cnn, "DELETE FROM NCDATA WHERE Filename = 'Q4711_1_2'")
            Exec(cnn, "DELETE FROM MACHINE WHERE Machine = 'QT_M'")
            Exec(cnn, "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, Machineextra01) VALUES ('QT_M', 0, ?, 2)", Path.Combine(strDir, "Jobs"))
            Exec(cnn, "INSERT INTO Transfer (GruppeID, PDMID, Objekt, Version, Modus, Name, GruppeUebertragen, Stepdatei, DatumExport) " &
                      "VALUES (?, 'PDM4711', 'Q4711', '1', 2, 'Tester', 1, 'Q4711_1.stp', ?)", Guid.NewGuid, Now)

            ToolClick(frm, "ToolfrmDataPrt")
            Dim child As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                      Return child IsNot Nothing AndAlso child.Visible
                                  End Function, 60000))
            ' The dialog lists the transfer row on load; its OK button imports it and closes the dialog.
            Using t As New Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is PluginDllQuaritra.frmMain)
                                       If dlg Is Nothing Then Return
                                       t.Stop()
                                       dlg.Controls.OfType(Of Button).First(Function(b) b.Name = "btn_Ok").PerformClick()
                                   End Sub
                t.Start()
                ToolClick(child, "PluginDllQuaritra_main")
            End Using

            Assert.Equal("Q4711_1_2", CStr(Exec(cnn, "SELECT CammanID FROM Transfer")))
            Assert.Equal("QT_M|Q4711|PDM4711|1|2", CStr(Exec(cnn, "SELECT Machine & '|' & Name & '|' & OrderNumber & '|' & Text01 & '|' & Integer01 FROM NCDATA WHERE Filename = 'Q4711_1_2'")))
            Dim strJob As String = Directory.GetFiles(Path.Combine(strDir, "Jobs"), "Q4711_1_2.cmd", SearchOption.AllDirectories).Single
            Assert.False(File.Exists(strStep))
            Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(strJob), "Q4711_1_2.stp")))
            Assert.Contains("cmd=2", File.ReadAllText(strJob))

            Exec(cnn, "DELETE FROM NCDATA WHERE Filename = 'Q4711_1_2'")
            Exec(cnn, "DELETE FROM MACHINE WHERE Machine = 'QT_M'")
            For Each strDrop As String In {"VIEW DATA", "VIEW ELECTRODE", "VIEW EXTRA", "VIEW NEST", "TABLE Transfer"}
                Exec(cnn, "DROP " & strDrop)
            Next
            frm.Close()
        End Using
        Directory.Delete(strDir, True)
    End Sub
End Class
