Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' CAMMAN as its application framework starts it: the main window ends its licence check in demo
''' mode, and the menu's ToolfrmDataPrt opens the part window on the standard database (its menu shows every tab). Camman.exe
''' is loaded from the app folder (a compile-time reference would put its Camman.clsGlobal in front
''' of the plug-ins' clsGlobal in this Camman.Tests namespace).
''' </summary>
Public Class CammanStartTests

    ''' <summary>Lets the message loop run until cond holds or the time is up.</summary>
    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    <Fact>
    Public Sub StartEndsInDemoModeAndToolfrmDataPrtOpensPartWindowOnStandardDb()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        ' What My.MyApplication.OnCreateMainForm does before the main form is shown.
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Assert.False(CBool(asm.GetType("Camman.clsGlobal").GetField("LicenseCam").GetValue(Nothing)))
            Assert.Contains("DEMO", frm.Text)

            Dim toolClick As MethodInfo = frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            toolClick.Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolfrmDataPrt"), Nothing)})
            Dim child As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                      Return child IsNot Nothing AndAlso child.Visible
                                  End Function, 60000))
            Assert.Contains(EvteVik.EvteVik.DbStd(), CStr(CObj(child).dbDc.CnnStr))
            ' the window's merged menu shows every tab, Plugins among them, at the window's first size
            Assert.True(PumpUntil(Function() frm.MainMenuStrip.Items.ContainsKey("RibbonTabPlugins"), 10000))
            PumpUntil(Function() False, 500)
            Dim menu As MenuStrip = frm.MainMenuStrip
            Assert.All(menu.Items.Cast(Of ToolStripItem), Sub(i) Assert.True(i.Placement = ToolStripItemPlacement.Main AndAlso i.Bounds.Right <= menu.Width AndAlso menu.Top + i.Bounds.Bottom <= menu.Parent.Height, i.Name))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' A first CAMMAN opens the windows of the View tools (records of every data type on one machine and no others, so that each
    ''' window has an active record and loads its Files pane) and is closed through its menu; CAMMAN is started again and handed to
    ''' check once its start is over; before gets the first CAMMAN before it is closed. A "Daten laden" task dialog or a
    ''' message box that stays open for a minute is closed here and fails the test.
    ''' </summary>
    Private Shared Sub Restart(ByVal tools() As String, ByVal check As Action(Of Assembly, Form), Optional ByVal before As Action(Of Form) = Nothing)
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim stuck As Boolean = False
        Using watch As New Timer With {.Interval = 60000}
            AddHandler watch.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.GetType.Name = "LorvotroFrmTask" OrElse o.GetType.Name = "MessageBoxForm").ToList
                                           stuck = True
                                           f.DialogResult = DialogResult.Cancel
                                       Next
                                   End Sub
            watch.Start()
            Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
                frm.Show()
                Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
                Using cnn As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
                    cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
                    cnn.Open()
                    Dim cmd As Data.Common.DbCommand = cnn.CreateCommand
                    cmd.CommandText = "DELETE FROM NCDATA"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "DELETE FROM MACHINE WHERE Machine = 'RST'"
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory) VALUES ('RST', 1, '" & Path.Combine(Path.GetTempPath, "CammanStartTests") & "')"
                    cmd.ExecuteNonQuery()
                    For intType As Integer = 0 To 5
                        cmd.CommandText = "INSERT INTO NCDATA (Filename, Machine, DataType) VALUES ('RST" & intType & "', 'RST', " & intType & ")"
                        cmd.ExecuteNonQuery()
                    Next
                End Using
                asm.GetType("Camman.clsGlobal").GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
                ' The size of CAMMAN maximized on a desktop (Xvfb has no window manager to maximize it).
                frm.Size = New Size(1200, 900)
                ' A window's record loads its files 1 ms after the window, i.e. while the next window loads.
                asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing).Item("DataTimerUpdateInterval") = 1
                ' The windows of an earlier test close first.
                For Each child As Form In frm.MdiChildren
                    child.Close()
                Next
                For Each strTool As String In tools
                    PrilaTixTests.ClickTool(frm, strTool)
                    Assert.True(PumpUntil(Function() frm.ActiveMdiChild IsNot Nothing AndAlso frm.ActiveMdiChild.Visible, 60000), strTool)
                Next
                before?.Invoke(frm)
                PrilaTixTests.ClickTool(frm, "ToolClose")
            End Using
            ' As in a new process, the loads of the start show their task dialogs at once (the time-outs are read
            ' after the windows are reopened).
            asm.GetType("Camman.clsGlobal").GetField("TaskTimeoutDataLoad").SetValue(Nothing, 0)
            asm.GetType("Camman.clsGlobal").GetField("TaskTimeoutCamFiles").SetValue(Nothing, 0)
            Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
                frm.Show()
                Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
                Assert.False(stuck)
                check(asm, frm)
                frm.Close()
            End Using
        End Using
    End Sub

    ''' <summary>Whether the screen shows white grid cells or grid background within the control, once it is painted again.</summary>
    Private Shared Function ShownOnScreen(ByVal ctl As Control) As Boolean
        ctl.Refresh()
        Dim r As Rectangle = ctl.RectangleToScreen(ctl.ClientRectangle)
        Using bmp As New Bitmap(r.Width, r.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.CopyFromScreen(r.Location, Point.Empty, r.Size)
            End Using
            Return Enumerable.Range(0, r.Width \ 8).Any(Function(x) Enumerable.Range(0, r.Height \ 8).Any(Function(y) bmp.GetPixel(x * 8, y * 8).ToArgb = SystemColors.Window.ToArgb))
        End Using
    End Function

    <Fact>
    Public Sub RestartReopensEveryDataWindowThatWasOpenWithItsRecords()
        Dim keys() As String = {"All", "Prt", "Asm", "Ord", "Sht", "Prg"}
        Restart(keys.Select(Function(k) "ToolfrmData" & k).ToArray,
                Sub(asm, frm)
                    For Each k As String In keys
                        Dim child As Form = frm.MdiChildren.Single(Function(f) f.Name = "frmData_" & k)
                        Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CObj(child).objUltraGrid
                        Assert.True(PumpUntil(Function() ug.Rows.Count > 0, 30000), k)
                        ' Brought to the front as a click on its tab does, the window shows its grid.
                        child.Activate()
                        Assert.True(PumpUntil(Function() ShownOnScreen(ug), 10000), k)
                    Next
                End Sub)
    End Sub

    <Fact>
    Public Sub RestartInDemoModeReopensNeitherNestingNorItsPanesNorElectrodesOutOfElectrodeMode()
        Restart({"ToolfrmDataPrt", "ToolfrmNstCfg", "ToolfrmDataElc"},
                Sub(asm, frm)
                    Assert.Equal({"frmData_Prt"}, frm.MdiChildren.Select(Function(f) f.Name).ToArray)
                    ' A saved dock layout of the part window gets no nesting pane either.
                    Dim ctrlCreate As MethodInfo = frm.MdiChildren(0).GetType.GetMethod("CtrlCreate", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Assert.Null(ctrlCreate.Invoke(frm.MdiChildren(0), New Object() {"CtlNstOrd"}))
                End Sub)
    End Sub

    ''' <summary>The first CAMMAN's step of the grid restarts: the user clicks row intRow of the 6 records in frmData_All and leaves
    ''' CAMMAN at sz.</summary>
    Private Shared Function RowClickedAndSized(ByVal intRow As Integer, ByVal sz As Size) As Action(Of Form)
        Return Sub(frm As Form)
                   Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CObj(frm.ActiveMdiChild).objUltraGrid
                   Assert.True(PumpUntil(Function() ug.Rows.Count = 6, 30000))
                   Dim dgv As DataGridView = ug.Controls.OfType(Of DataGridView).First
                   Dim r As Rectangle = dgv.RectangleToScreen(dgv.GetRowDisplayRectangle(intRow, False))
                   Process.Start("xdotool", $"mousemove {r.X + 10} {r.Y + r.Height \ 2} click 1").WaitForExit()
                   Assert.True(PumpUntil(Function() ("RST" & intRow).Equals(ug.ActiveRow?.Cells("Filename").Value), 5000))
                   frm.Size = sz
               End Sub
    End Function

    ''' <summary>
    ''' The user clicks the 5th of the 6 records in frmData_All and leaves CAMMAN so small that the grid shows no whole row
    ''' (Mono's grid then scrolled the activated row down from row -1 at the restart's load: an ArgumentOutOfRangeException box).
    ''' </summary>
    <Fact>
    Public Sub RestartWithNoWholeRowShownActivatesTheSavedRow()
        Restart({"ToolfrmDataAll"},
                Sub(asm, frm)
                    Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CObj(frm.MdiChildren.Single).objUltraGrid
                    Assert.True(PumpUntil(Function() "RST4".Equals(ug.ActiveRow?.Cells("Filename").Value), 30000))
                End Sub,
                RowClickedAndSized(4, New Size(738, 360)))
    End Sub

    ''' <summary>
    ''' The user clicks the last of the 6 records in frmData_All, leaves CAMMAN at the size it opens in (no whole row shown), starts it
    ''' again and makes it larger (Mono's grid kept its first shown row, past the rows, when it grew to show them all: no row shown).
    ''' </summary>
    <Fact>
    Public Sub RestartWithTheLastRowActiveShowsAllRowsOnceLarger()
        Restart({"ToolfrmDataAll"},
                Sub(asm, frm)
                    Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CObj(frm.MdiChildren.Single).objUltraGrid
                    Assert.True(PumpUntil(Function() "RST5".Equals(ug.ActiveRow?.Cells("Filename").Value), 30000))
                    frm.Size = New Size(1200, 900)
                    Dim dgv As DataGridView = ug.Controls.OfType(Of DataGridView).First
                    Assert.True(PumpUntil(Function() dgv.DisplayedRowCount(False) = 6, 5000))
                End Sub,
                RowClickedAndSized(5, New Size(738, 488)))
    End Sub

    ''' <summary>
    ''' As above, but CAMMAN is left where the grid shows no whole row and made only as large as shows some rows: the last rows show
    ''' (Mono's grid kept its first shown row past the rows, its scroll bar at the bottom: no row shown).
    ''' </summary>
    <Fact>
    Public Sub RestartWithTheLastRowActiveShowsTheLastRowsOnceSomewhatLarger()
        Restart({"ToolfrmDataAll"},
                Sub(asm, frm)
                    Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CObj(frm.MdiChildren.Single).objUltraGrid
                    Assert.True(PumpUntil(Function() "RST5".Equals(ug.ActiveRow?.Cells("Filename").Value), 30000))
                    frm.Size = New Size(738, 560)
                    Dim dgv As DataGridView = ug.Controls.OfType(Of DataGridView).First
                    Assert.True(PumpUntil(Function() dgv.GetRowDisplayRectangle(5, False).Height > 0 AndAlso dgv.GetRowDisplayRectangle(5, False).Bottom <= dgv.ClientSize.Height, 5000))
                End Sub,
                RowClickedAndSized(5, New Size(738, 500)))
    End Sub
End Class
