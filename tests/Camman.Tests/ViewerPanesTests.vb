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

    ''' <summary>A small all-red picture.</summary>
    Private Shared Sub SaveRed(ByVal strFile As String, ByVal format As Imaging.ImageFormat)
        Using bmp As New Bitmap(40, 20)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Red)
            End Using
            bmp.Save(strFile, format)
        End Using
    End Sub

    ''' <summary>The pane draws the PNG the record names: its middle shows the PNG's colour.</summary>
    <Fact>
    Public Sub ImageViewShowsThePngOfTheRecord()
        Dim png As String = Path.Combine(Path.GetTempPath, "ViewerPanesTests.png")
        SaveRed(png, Imaging.ImageFormat.Png)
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
    ''' A second file chosen while the pane still decodes the first, a large photo: the pane ends showing the second
    ''' (a JPEG, drawn in full).
    ''' </summary>
    <Fact>
    Public Sub ImageViewShowsTheFileChosenWhileTheLastOneLoads()
        Dim big As String = Path.Combine(Path.GetTempPath, "ViewerPanesTestsBig.png")
        Dim jpg As String = Path.Combine(Path.GetTempPath, "ViewerPanesTests.jpg")
        Using bmp As New Bitmap(4000, 3000, Imaging.PixelFormat.Format24bppRgb)
            ' Noise: the PNG takes a while to decode.
            Dim data As Imaging.BitmapData = bmp.LockBits(New Rectangle(Point.Empty, bmp.Size), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
            Dim bytes(data.Stride * bmp.Height - 1) As Byte
            Call New Random(1).NextBytes(bytes)
            Runtime.InteropServices.Marshal.Copy(bytes, 0, data.Scan0, bytes.Length)
            bmp.UnlockBits(data)
            bmp.Save(big, Imaging.ImageFormat.Png)
        End Using
        SaveRed(jpg, Imaging.ImageFormat.Jpeg)
        Using frm As New Form With {.Name = "frmData", .Size = New Size(300, 200)}
            Dim plugin As IPlugin = PaneOpen("PluginCtlImageView", frm)
            plugin.Filename = big
            PumpUntil(Function() False, 200)
            plugin.Filename = jpg
            Dim pnl As Control = plugin.MainInterface.Controls("Panel1")
            Assert.True(PumpUntil(Function()
                                      Using shot As New Bitmap(pnl.Width, pnl.Height)
                                          pnl.DrawToBitmap(shot, New Rectangle(0, 0, pnl.Width, pnl.Height))
                                          Dim c As Color = shot.GetPixel(pnl.Width \ 2, pnl.Height \ 2)
                                          Return c.R > 200 AndAlso c.G < 60 AndAlso c.B < 60
                                      End Using
                                  End Function, 20000))
            plugin.IDispose()
        End Using
    End Sub

    ''' <summary>
    ''' The PEPS pane starts the PEPS 3D View registered on this machine (the stand-in, as solidcuta.exe /regserver
    ''' registers it), writes its PEPS environment file and opens the record's file: the status bar names the file.
    ''' </summary>
    <Fact>
    Public Sub PepsViewOpensTheFileInThePepsView()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\{EA326F2C-ADE6-4C11-95BE-12CAC331BC4D}\LocalServer32")
        Dim registered As Object = key.GetValue("")
        key.SetValue("", Path.Combine(AppContext.BaseDirectory, "solidcuta.exe"))
        ' A new user: the pane's own folder is not there yet.
        Dim dir As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "PluginCtlPepsView")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Dim env As String = Path.Combine(dir, "pepsv7.env")
        Try
            Using frm As New Form With {.Name = "frmData"}
                Dim plugin As IPlugin = PaneOpen("PluginCtlPepsView", frm)
                plugin.Filename = Path.Combine(Path.GetTempPath, "ViewerPanesTests.vdm")
                Dim status As ToolStripItem = CType(plugin.MainInterface.Controls("StatusStrip1"), StatusStrip).Items(0)
                Assert.True(PumpUntil(Function() File.Exists(env), 10000))
                PumpUntil(Function() False, 1000)
                Assert.Contains("pepspublic=" & dir, File.ReadAllText(env))
                Assert.Equal(plugin.Filename, status.Text)
                Assert.Equal(SystemColors.ControlText, status.ForeColor)
                plugin.IDispose()
            End Using
        Finally
            If registered Is Nothing Then key.DeleteValue("") Else key.SetValue("", registered)
            key.Close()
        End Try
    End Sub

    ''' <summary>The Inventor pane puts the Bin folder of the Inventor that the Apprentice Server names on the PATH.</summary>
    <Fact>
    Public Sub InventorViewPutsInventorBinOnThePath()
        Using frm As New Form With {.Name = "frmData"}
            Dim plugin As IPlugin = PaneOpen("PluginCtlInventorView", frm)
            Assert.EndsWith(Path.PathSeparator & Path.Combine(AppContext.BaseDirectory, "Inventor", "Bin"), Environment.GetEnvironmentVariable("PATH"))
            plugin.Filename = Path.Combine(Path.GetTempPath, "ViewerPanesTests.ipt")
            Assert.Equal(plugin.Filename, CObj(plugin.MainInterface).Filename)
            plugin.IDispose()
        End Using
    End Sub

    ''' <summary>The TopSolid pane sets TOPHOME from its settings before its viewer loads.</summary>
    <Fact>
    Public Sub TopSolidViewSetsTopHome()
        Using frm As New Form With {.Name = "frmData"}
            Dim plugin As IPlugin = PaneOpen("PluginCtlTopSolidView", frm, Sub(p)
                                                                                 CObj(p.AllUserSettings).TopHome = Path.GetTempPath
                                                                                 p.AllUserSettings.SaveSettings()
                                                                             End Sub)
            Assert.Equal(Path.GetTempPath, Environment.GetEnvironmentVariable("TOPHOME"))
            plugin.Filename = Path.Combine(Path.GetTempPath, "ViewerPanesTests.top")
            Assert.Equal(plugin.Filename, CObj(plugin.MainInterface).Filename)
            CObj(plugin.AllUserSettings).TopHome = ""
            plugin.AllUserSettings.SaveSettings()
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

    ''' <summary>The documents pane hands the record's file to its viewer; an empty file closes it.</summary>
    <Fact>
    Public Sub GnosticeFreeDocumentsLoadsTheFileOfTheRecord()
        Dim pdf As String = Path.Combine(Path.GetTempPath, "ViewerPanesTests.pdf")
        File.WriteAllText(pdf, "%PDF-1.4")
        Using frm As New Form With {.Name = "frmData"}
            Dim plugin As IPlugin = PaneOpen("PluginCtlGnosticeFreeDocuments", frm)
            plugin.Filename = pdf
            Dim viewer As Object = plugin.MainInterface.Controls("DocumentViewer1")
            Assert.Equal(pdf, viewer.DocumentFile)
            plugin.Filename = ""
            Assert.False(viewer.IsDocumentLoaded)
            plugin.IDispose()
        End Using
    End Sub

    ''' <summary>The browser pane shows a copy of the record's file, and an HTML string as it is.</summary>
    <Fact>
    Public Sub WebView2ShowsACopyOfTheRecordsFile()
        Dim htm As String = Path.Combine(Path.GetTempPath, "ViewerPanesTests.htm")
        File.WriteAllText(htm, "<p>1</p>")
        Using frm As New Form With {.Name = "frmData"}
            Dim plugin As IPlugin = PaneOpen("PluginCtlWebView2", frm)
            plugin.Filename = htm
            Dim web As Object = plugin.MainInterface.Controls("WebView21")
            Assert.NotEqual(htm, web.Source.LocalPath)
            Assert.Equal("<p>1</p>", File.ReadAllText(web.Source.LocalPath))
            plugin.Filename = "<!DOCTYPE html><html></html>"
            Assert.Equal("<!DOCTYPE html><html></html>", web.HtmlContent)
            plugin.IDispose()
        End Using
    End Sub
End Class
