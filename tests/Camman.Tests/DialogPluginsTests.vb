Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' The dialog plug-ins (PluginDll) run as frmData runs them: created from bin/app by reflection,
''' Initialize, Main, Parent = the part window, CalledBy, MainInterface.ShowDialog, IDispose.
''' </summary>
Public Class DialogPluginsTests

    Private Shared ReadOnly AppDir As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app")

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Sub Sql(ByVal dc As BrariTro.BrariTroCls, ByVal strSql As String, ParamArray values() As Object)
        Using cnn As DbConnection = dc.Pf.CreateConnection()
            cnn.ConnectionString = dc.CnnStr
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = strSql
                For i As Integer = 0 To values.Length - 1
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.ParameterName = "@p" & i
                    p.Value = values(i)
                    cmd.Parameters.Add(p)
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Starts Camman, opens the part window on the standard database holding two records of one
    ''' machine with the first one selected, and runs the plug-in's entry par on it.
    ''' </summary>
    Private Shared Sub RunOnPartWindow(ByVal strDll As String, ByVal strPar As String, ByVal prepare As Action(Of Object, Object))
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Dim toolClick As MethodInfo = frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            toolClick.Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolfrmDataPrt"), Nothing)})
            Dim child As Object = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                      Return child IsNot Nothing AndAlso child.Visible
                                  End Function, 60000))
            Dim dc As BrariTro.BrariTroCls = child.dbDc
            Sql(dc, "DELETE FROM NCDATA WHERE Machine='Report'")
            Sql(dc, "DELETE FROM MACHINE WHERE Machine='Report'")
            Sql(dc, "INSERT INTO MACHINE (Machine) VALUES ('Report')")
            For Each strFilename As String In {"RPT1", "RPT2"}
                Sql(dc, "INSERT INTO NCDATA (Filename, Programnumber, Machine, DataType) VALUES (@p0, @p0, 'Report', 0)", strFilename)
            Next
            child.DataLoad()
            child.FilenameSet("RPT1")
            Assert.Equal("RPT1", CStr(child.FilenameGet()))

            ' As frmData.PluginDllRun: the plug-in from its file, then Main, Parent, CalledBy, ShowDialog.
            Dim strName As String = Path.GetFileNameWithoutExtension(strDll)
            Dim plugin As Object = Activator.CreateInstanceFrom(Path.Combine(AppDir, strDll), strName & ".Plugin").Unwrap
            plugin.Initialize(False)
            prepare(plugin, child)
            plugin.Main(New Object() {strPar})
            plugin.Parent = child
            plugin.CalledBy = "frmData_Prt"
            ' A message box left open by a fault would block ShowDialog: it is closed after a minute.
            Using t As New Timer With {.Interval = 60000}
                AddHandler t.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                           If f IsNot frm AndAlso f IsNot child Then f.Close()
                                       Next
                                   End Sub
                t.Start()
                CType(plugin.MainInterface, Form).ShowDialog(CType(child, Form))
            End Using
            plugin.IDispose()
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PriteRenXReportMakesTheReportOfTheRecordsOfTheSelectedMachine()
        ' The report opens in the desktop's browser: here a browser that does nothing.
        Dim binDir As String = Path.Combine(Path.GetTempPath, "xdgopen")
        Directory.CreateDirectory(binDir)
        File.WriteAllText(Path.Combine(binDir, "xdg-open"), "#!/bin/sh" & vbLf & "exit 0" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(binDir, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", binDir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim txtFile As String = Path.Combine(EvteVik.EvteVik.TmpDir, "Report.txt")
        If File.Exists(txtFile) Then File.Delete(txtFile)

        ' Settings as a user makes them: the host database, and one filter (so no filter dialog) on the machine.
        RunOnPartWindow("PluginDllPriteRenXReport.dll", "main",
                        Sub(plugin, child)
                            Dim st As Object = plugin.AllUserSettings
                            st.lstDcs.Clear()
                            st.lstDcs.Add(child.dbDc)
                            st.lstFilterValues.Clear()
                            st.lstFilterValues.Add("$(Machine)=@(Machine)")
                            st.SaveSettings()
                        End Sub)

        Dim strReport As String = File.ReadAllText(txtFile)
        Assert.Contains("RPT1", strReport)
        Assert.Contains("RPT2", strReport)
        Assert.True(File.Exists(Path.Combine(EvteVik.EvteVik.TmpDir, "Report_RPT2.html")))
    End Sub
End Class
