Imports System.IO

''' <summary>
''' 046 PluginDllQuaritra run on CAMMAN's part window of a database in the split layout with the Quaritra table
''' (046_PluginDllQuaritra/Template/Quaritra.sql): its main dialog takes one transfer row of the PDM, a step file in the
''' import folder, into CAMMAN.
''' </summary>
Public Class QuaritraTests

    <Fact>
    Public Sub MainDialogTakesOneTransferRowWithItsStepFile()
        ' Each run gets its own folder, named with a GUID in "N" form (32 hex digits, no dashes),
        ' so repeated runs never meet each other's step or job files.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "QuaritraTests_" & Guid.NewGuid.ToString("N"))
        ' The name matches the Stepdatei value of the transfer row below, and the plugin's Folder
        ' setting is pointed at this Import folder, so the plugin finds the file there.
        Dim strStep As String = Path.Combine(strDir, "Import", "Q4711_1.stp")
        Directory.CreateDirectory(Path.GetDirectoryName(strStep))
        ' The content only has to exist; the test checks where the file ends up, not what it
        ' holds.
        File.WriteAllText(strStep, "ISO-10303-21;")
        ' Each test builds its own database file from the Quaritra schema script, so the rows of
        ' one test never show up in another.
        Dim dc As BrariTro.BrariTroCls = XlsxListPluginsTests.NewSplitDb("Quaritra.accdb", "046_PluginDllQuaritra/Template/Quaritra.sql")
        ' The machine's PepsDirectory is the Jobs folder under the test folder, bound as @p0; the
        ' job file is later searched below it.
        XlsxListPluginsTests.Sql(dc, "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, Machineextra01) VALUES ('QT_M', 0, @p0, 2)", Path.Combine(strDir, "Jobs"))
        ' GruppeID and DatumExport are bound as @p0 and @p1 (a new GUID and the current time);
        ' Stepdatei names the file written above, and Modus 2 marks a step file.
        XlsxListPluginsTests.Sql(dc, "INSERT INTO Transfer (GruppeID, PDMID, Objekt, Version, Modus, Name, GruppeUebertragen, Stepdatei, DatumExport) " &
                                     "VALUES (@p0, 'PDM4711', 'Q4711', '1', 2, 'Tester', 1, 'Q4711_1.stp', @p1)", Guid.NewGuid, Now)

        ' The dialog lists the transfer row on load; its OK button imports it.
        XlsxListPluginsTests.RunOnPartWindow("PluginDllQuaritra",
                                             Sub(stA) stA("DcCnn") = dc.DataCnn,
                                             Sub(st) st.Folder = Path.GetDirectoryName(strStep),
                                             Sub(frmPlugin, child) frmPlugin.Controls.Find("btn_Ok", True).OfType(Of Button).Single.PerformClick())

        ' The import writes the new record's name back into the transfer row, and this is the same
        ' name the NCDATA record gets as its Filename.
        Assert.Equal({"Q4711_1_2"}, XlsxListPluginsTests.Sql(dc, "SELECT CammanID FROM Transfer"))
        ' Each result row is its columns joined by "|": the record carries the machine QT_M,
        ' Objekt Q4711 as Name, PDMID PDM4711 as OrderNumber, Version 1 as Text01 and 2 as
        ' Integer01.
        Assert.Equal({"Q4711_1_2|QT_M|Q4711|PDM4711|1|2"}, XlsxListPluginsTests.Sql(dc, "SELECT Filename, Machine, Name, OrderNumber, Text01, Integer01 FROM NCDATA"))
        ' Single fails on no job file and on more than one; AllDirectories is used because the job
        ' may be placed in a subfolder of Jobs.
        Dim strJob As String = Directory.GetFiles(Path.Combine(strDir, "Jobs"), "Q4711_1_2.cmd", SearchOption.AllDirectories).Single
        ' The step file is moved, not copied: nothing is left in the Import folder.
        Assert.False(File.Exists(strStep))
        ' The step file lies next to the job file and is renamed after the record, Q4711_1_2.stp.
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(strJob), "Q4711_1_2.stp")))
        Assert.Contains("cmd=2", File.ReadAllText(strJob))
        ' The cleanup is only reached when every assertion above has passed.
        Directory.Delete(strDir, True)
    End Sub

    ''' <summary>The machine's job folder lies under a plain file, so the file step fails: the new record is marked as failed.</summary>
    <Fact>
    Public Sub MainDialogMarksTheRecordFailedWhenItsFilesCannotBePlaced()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "QuaritraTests_" & Guid.NewGuid.ToString("N"))
        Dim strStep As String = Path.Combine(strDir, "Import", "Q4711_1.stp")
        Directory.CreateDirectory(Path.GetDirectoryName(strStep))
        File.WriteAllText(strStep, "ISO-10303-21;")
        ' An empty plain file takes the name Jobs, so nothing can be created below the path the
        ' machine points at.
        File.WriteAllText(Path.Combine(strDir, "Jobs"), "")
        Dim dc As BrariTro.BrariTroCls = XlsxListPluginsTests.NewSplitDb("QuaritraError.accdb", "046_PluginDllQuaritra/Template/Quaritra.sql")
        ' PepsDirectory points at that file's path, not at a folder.
        XlsxListPluginsTests.Sql(dc, "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, Machineextra01) VALUES ('QT_M', 0, @p0, 2)", Path.Combine(strDir, "Jobs"))
        XlsxListPluginsTests.Sql(dc, "INSERT INTO Transfer (GruppeID, PDMID, Objekt, Version, Modus, Name, GruppeUebertragen, Stepdatei, DatumExport) " &
                                     "VALUES (@p0, 'PDM4711', 'Q4711', '1', 2, 'Tester', 1, 'Q4711_1.stp', @p1)", Guid.NewGuid, Now)

        ' Same run as in the first test; only the file step differs.
        XlsxListPluginsTests.RunOnPartWindow("PluginDllQuaritra",
                                             Sub(stA) stA("DcCnn") = dc.DataCnn,
                                             Sub(st) st.Folder = Path.GetDirectoryName(strStep),
                                             Sub(frmPlugin, child) frmPlugin.Controls.Find("btn_Ok", True).OfType(Of Button).Single.PerformClick())

        ' The record is still created and archived (DataArchive 1), and Integer02 2 is the error
        ' mark that "ready" leaves in place in the next test.
        Assert.Equal({"Q4711_1_2|1|2"}, XlsxListPluginsTests.Sql(dc, "SELECT Filename, DataArchive, Integer02 FROM NCDATA"))
        ' (0) takes the one record; only a non-empty comment is required, not its wording.
        Assert.NotEqual("", XlsxListPluginsTests.Sql(dc, "SELECT DataComment FROM NCDATA")(0))
        Directory.Delete(strDir, True)
    End Sub

    <Fact>
    Public Sub ReadyArchivesTheActiveRecordAndMarksItReadyUnlessInError()
        Dim dc As BrariTro.BrariTroCls = XlsxListPluginsTests.NewSplitDb("QuaritraReady.accdb", "046_PluginDllQuaritra/Template/Quaritra.sql")
        ' Only the machine's name is needed here; "ready" touches no folders.
        XlsxListPluginsTests.Sql(dc, "INSERT INTO MACHINE (Machine) VALUES ('QT_M')")
        ' Two records: Q1 with Integer02 0, and Q2 with 2, the error mark.
        For Each strRec As String() In {New String() {"Q1", "0"}, New String() {"Q2", "2"}}
            ' DATA and EXTRA rows share the Filename key; the final assertion reads both through
            ' NCDATA.
            XlsxListPluginsTests.Sql(dc, "INSERT INTO DATA (Filename, Machine, DataType) VALUES (@p0, 'QT_M', 0)", strRec(0))
            XlsxListPluginsTests.Sql(dc, "INSERT INTO EXTRA (Filename, Integer02) VALUES (@p0, @p1)", strRec(0), CInt(strRec(1)))
        Next

        ' "ready" runs on the active record as soon as its form shows; each record gets one.
        XlsxListPluginsTests.RunOnPartWindow("PluginDllQuaritra",
                                             Sub(stA) stA("DcCnn") = dc.DataCnn,
                                             Sub(st)
                                             End Sub,
                                             Sub(frmPlugin, child)
                                                 ' Each record is first made the active one on the
                                                 ' part window, then a fresh plugin form is shown for
                                                 ' it; the "ready" argument passed last to
                                                 ' RunOnPartWindow selects that action.
                                                 For Each strFilename As String In {"Q1", "Q2"}
                                                     ' FilenameSet returns True only if the part window
                                                     ' found and selected the record.
                                                     Assert.True(child.FilenameSet(strFilename))
                                                     ' A new form of the same type is needed for each
                                                     ' record because the form closes itself after its
                                                     ' run; Object keeps the calls below late bound.
                                                     Dim frm As Object = Activator.CreateInstance(frmPlugin.GetType)
                                                     ' Host and plugin are taken over from the first
                                                     ' form, so the new form acts on the same part window
                                                     ' and database.
                                                     frm.PluginHost = CObj(frmPlugin).PluginHost
                                                     frm.Plugin = CObj(frmPlugin).Plugin
                                                     ' Shown owned by the part window, so it works on
                                                     ' that window's active record.
                                                     frm.Show(CType(child, Form))
                                                     ' PumpUntil keeps the message loop running until the
                                                     ' form has disposed itself, with a limit of 30
                                                     ' seconds.
                                                     Assert.True(XlsxListPluginsTests.PumpUntil(Function() frm.IsDisposed, 30000))
                                                 Next
                                             End Sub, "ready")

        ' Both records end archived; Q1 goes from 0 to 1 (ready), while Q2 keeps its error mark 2.
        Assert.Equal({"Q1|1|1", "Q2|1|2"}, XlsxListPluginsTests.Sql(dc, "SELECT Filename, DataArchive, Integer02 FROM NCDATA ORDER BY Filename"))
    End Sub

    ''' <summary>
    ''' 004's simulation of the PDM: a transfer row added and saved, then changed and saved again. The database's next key is
    ''' not the grid's (the last row was deleted before), so the change must reach the row by the key the database gave it.
    ''' </summary>
    <Fact>
    Public Sub SimulationSavesTheChangeOfARowItSavedBefore()
        Dim dc As BrariTro.BrariTroCls = XlsxListPluginsTests.NewSplitDb("QuaritraSim.accdb", "046_PluginDllQuaritra/Template/Quaritra.sql")
        ' Two rows are saved first so that the key of the second exists in the database before it
        ' is deleted.
        For Each strObjekt As String In {"Q1", "Q2"}
            XlsxListPluginsTests.Sql(dc, "INSERT INTO Transfer (GruppeID, Objekt, Version, Modus, Name) VALUES (@p0, @p1, '1', 2, 'Tester')", Guid.NewGuid, strObjekt)
        Next
        ' With Q2 gone, the highest key the grid sees is Q1's, while the database has already used
        ' Q2's key, so a new row gets a key from the database that differs from the grid's.
        XlsxListPluginsTests.Sql(dc, "DELETE FROM Transfer WHERE Objekt = 'Q2'")
        WithSimulation(dc,
            Sub(frm)
                ' Add: the dialog's object Q3, a step file (Modus 2), named Tester.
                Using t As New Timer With {.Interval = 200}
                    ' The click on btn_Add does not return while the add dialog is open, so the
                    ' dialog is filled from this tick, which runs in the dialog's message loop.
                    AddHandler t.Tick, Sub()
                                           Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = "dlgAdd")
                                           ' Before the dialog appears the tick does nothing and
                                           ' waits for the next one, 200 ms later.
                                           If dlg Is Nothing Then Return
                                           ' Stopped first so that no later tick fills the dialog
                                           ' a second time.
                                           t.Stop()
                                           ' The dialog's inputs sit in its first container
                                           ' control.
                                           Dim ctls As Control() = dlg.Controls(0).Controls.Cast(Of Control).ToArray
                                           ' Modus 2, a step file.
                                           ctls.OfType(Of NumericUpDown).Single.Value = 2
                                           ' The first text box takes the object and the last one
                                           ' the name.
                                           ctls.OfType(Of TextBox).First.Text = "Q3"
                                           ctls.OfType(Of TextBox).Last.Text = "Tester"
                                           ' OK closes the dialog, and only then does the btn_Add
                                           ' click below return.
                                           ctls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                       End Sub
                    t.Start()
                    frm.Controls.Find("btn_Add", True).OfType(Of Button).Single.PerformClick()
                End Using
                Dim grid As Object = frm.Controls.Find("UltraGrid1", True).Single
                ' The first save inserts the row, and the database gives it its key.
                frm.Controls.Find("btn_Save", True).OfType(Of Button).Single.PerformClick()
                ' The change is made in the grid's DataTable, on the row found by its object Q3.
                CType(grid.DataSource, DataTable).Select("Objekt = 'Q3'").Single()("Name") = "Changed"
                ' AnswerMessageBox answers the message box that the second save shows with OK, for
                ' as long as the Using block lasts.
                Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK)
                    frm.Controls.Find("btn_Save", True).OfType(Of Button).Single.PerformClick()
                End Using
                frm.Close()
            End Sub)

        ' Ordered by ID: Q2 is gone, and Q3 appears once with the changed name, so the second save
        ' updated the row instead of adding another.
        Assert.Equal({"Q1|Tester", "Q3|Changed"}, XlsxListPluginsTests.Sql(dc, "SELECT Objekt, Name FROM Transfer ORDER BY ID"))
    End Sub

    ''' <summary>OK on a change whose row was deleted in the database meanwhile: the save fails, so the simulation stays open with the change.</summary>
    <Fact>
    Public Sub SimulationStaysOpenWhenOkCannotSave()
        Dim dc As BrariTro.BrariTroCls = XlsxListPluginsTests.NewSplitDb("QuaritraSimOk.accdb", "046_PluginDllQuaritra/Template/Quaritra.sql")
        XlsxListPluginsTests.Sql(dc, "INSERT INTO Transfer (GruppeID, Objekt, Version, Modus, Name) VALUES (@p0, 'Q1', '1', 2, 'Tester')", Guid.NewGuid)
        WithSimulation(dc,
            Sub(frm)
                ' The row is deleted in the database while the form still shows it in its grid.
                XlsxListPluginsTests.Sql(dc, "DELETE FROM Transfer")
                ' The grid's DataTable still holds the deleted row.
                Dim dt As DataTable = CType(CObj(frm.Controls.Find("UltraGrid1", True).Single).DataSource, DataTable)
                dt.Rows(0)("Name") = "Changed"
                Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK)
                    ' OK saves and closes; the save cannot reach the deleted row.
                    frm.Controls.Find("btn_OK", True).OfType(Of Button).Single.PerformClick()
                End Using
                ' The form was not closed.
                Assert.False(frm.IsDisposed)
                ' The change is still pending in the table, so the user's edit is kept.
                Assert.Equal("Changed", dt.GetChanges.Rows(0)("Name"))
            End Sub)
    End Sub

    ''' <summary>Opens the simulation (PluginExeQuaritraSim's frmMain) on the database dc, as its DcCnn setting names it.</summary>
    Private Shared Sub WithSimulation(dc As BrariTro.BrariTroCls, act As Action(Of Form))
        ' The settings are read from the file the simulation itself uses at start, so the test's
        ' database must be written there before the form is created.
        Dim stA As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
        ' The previous value, "" if there is none, is kept for the Finally block.
        Dim strCnn As Object = stA("DcCnn", "")
        stA("DcCnn") = dc.DataCnn
        ' Saved before the form is created, since the form reads the file and not this object.
        stA.Save()
        ' The executable is loaded from the build output five folders above the test's base
        ' directory.
        Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/PluginExeQuaritraSim.exe")))
        ' The Finally block restores the setting even when act throws, for example on a failed
        ' assertion.
        Try
            ' Using disposes the form after act, even if act has already closed it.
            Using frm As Form = CType(Activator.CreateInstance(asm.GetType("PluginExeQuaritraSim.frmMain")), Form)
                frm.Show()
                act(frm)
            End Using
        Finally
            stA("DcCnn") = strCnn
            stA.Save()
        End Try
    End Sub
End Class
