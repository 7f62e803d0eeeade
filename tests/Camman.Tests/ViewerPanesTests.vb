Imports System.IO
Imports System.Reflection
Imports PluginIface.PluginCtlIface

''' <summary>
''' The viewer panes as frmData opens them: the program's plug-in list (clsDsPlugins, Plugins.xml)
''' names the pane, PluginCtlServices loads it from the program folder, and the pane takes the
''' record's file. Camman.exe is loaded from the app folder (see CammanStartTests).
''' </summary>
Public Class ViewerPanesTests
    Private Shared ReadOnly CammanAsm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))

    ''' <summary>
    ''' What the start (PluginsDefault: the pane shown in frmData) and frmData (FillPluginCtlInfos,
    ''' PluginCtlGet, CtrlCreate) do before a record's file reaches the pane.
    ''' </summary>
    Private Shared Function PaneOpen(ByVal key As String, ByVal frm As Form, Optional ByVal settings As Action(Of IPlugin) = Nothing) As IPlugin
        Dim ds As DataSet = CType(Activator.CreateInstance(CammanAsm.GetType("Camman.clsDsPlugins")), DataSet)
        CObj(ds).DataLoad()
        ds.Tables("Plugin").Rows.Find(key)("Show") = 1
        ds.WriteXml(CStr(CammanAsm.GetType("Camman.clsGlobal").GetMethod("GetFilePlugins").Invoke(Nothing, Nothing)))
        Dim services As Object = Activator.CreateInstance(CammanAsm.GetType("Camman.PluginCtlServices"))
        services.FillPluginCtlInfos(New List(Of Integer) From {1, 2})
        Dim plugin As IPlugin = services.PluginCtlGet(key).Instance
        If settings IsNot Nothing Then settings(plugin)
        plugin.MainInterface.Dock = DockStyle.Fill
        frm.Controls.Add(plugin.MainInterface)
        frm.Show()
        CObj(plugin.MainInterface).Init(frm.Name, Path.GetTempPath)
        CObj(plugin.MainInterface).LoadLayout()
        plugin.Parameter = "/firmcodetype 0 /country 49"
        Return plugin
    End Function

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ''' <summary>The pane draws the PNG the record names: its middle shows the PNG's colour.</summary>
    <Fact>
    Public Sub ImageViewShowsThePngOfTheRecord()
        Dim png As String = Path.Combine(Path.GetTempPath, "ViewerPanesTests.png")
        Using bmp As New Bitmap(40, 20)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
            End Using
            bmp.Save(png, Imaging.ImageFormat.Png)
        End Using
        Using frm As New Form With {.Name = "frmData", .Size = New Size(300, 200)}
            Dim plugin As IPlugin = PaneOpen("PluginCtlImageView", frm)
            plugin.Filename = png
            Dim pnl As Control = plugin.MainInterface.Controls("Panel1")
            Assert.True(PumpUntil(Function()
                                      Using shot As New Bitmap(pnl.Width, pnl.Height)
                                          pnl.DrawToBitmap(shot, New Rectangle(0, 0, pnl.Width, pnl.Height))
                                          Return shot.GetPixel(pnl.Width \ 2, pnl.Height \ 2).ToArgb = Color.Red.ToArgb
                                      End Using
                                  End Function, 10000))
            plugin.IDispose()
        End Using
    End Sub

    ''' <summary>
    ''' A file above the size limit of the e-model view (its settings, MaxFileLength) and without
    ''' "/open" in the parameter gets the placeholder drawing in its place.
    ''' </summary>
    <Fact>
    Public Sub EModelViewTakesPlaceholderForFileAboveMaxFileLength()
        Dim model As String = Path.Combine(Path.GetTempPath, "ViewerPanesTests.sldprt")
        File.WriteAllText(model, "0123456789")
        Dim dxf As String = Path.Combine(EvteVik.EvteVik.TmpDir, "PluginCtlEModelView.dxf")
        File.Delete(dxf)
        Using frm As New Form With {.Name = "frmData"}
            Dim plugin As IPlugin = PaneOpen("PluginCtlEModelView", frm, Sub(p)
                                                                               CObj(p.AllUserSettings).MaxFileLength = 5
                                                                               p.AllUserSettings.SaveSettings()
                                                                           End Sub)
            plugin.Filename = model
            Assert.Equal(model, CObj(plugin.MainInterface).Filename)
            Assert.Contains("Dateigroesse", File.ReadAllText(dxf))
            CObj(plugin.AllUserSettings).MaxFileLength = 0
            plugin.AllUserSettings.SaveSettings()
            plugin.IDispose()
        End Using
    End Sub
End Class
