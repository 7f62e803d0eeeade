Imports System.IO
Imports System.Reflection

''' <summary>
''' The data panes (PluginCtl plug-ins) as CAMMAN loads them: its PluginCtlServices creates
''' "&lt;file&gt;.Plugin" from the plug-in's dll in the app folder, the pane is shown, Init and LoadLayout
''' are called on it, then the record's file or data is handed to it.
''' </summary>
Public Class DataPanesTests

    Private Shared ReadOnly AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))

    ''' <summary>The plug-in created by the host's PluginCtlServices, its pane shown in a form as frmData shows it.</summary>
    Private Shared Function LoadPane(ByVal key As String, ByVal frm As Form) As PluginIface.PluginCtlIface.IPlugin
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        Dim services As Object = Activator.CreateInstance(asm.GetType("Camman.PluginCtlServices"))
        Dim info As Object = Activator.CreateInstance(asm.GetType("Camman.PluginCtlInfo"))
        info.Key = key
        info.Path = Path.Combine(AppDir, key & ".dll")
        services.PluginCtlInfos.Add(info)
        Dim plugin As PluginIface.PluginCtlIface.IPlugin = services.PluginCtlGet(key).Instance
        Dim ctrl As Object = plugin.MainInterface
        ctrl.Name = key
        ctrl.Dock = DockStyle.Fill
        frm.Controls.Add(ctrl)
        frm.Show()
        ctrl.Init(frm.Name, Path.GetTempPath)
        ctrl.LoadLayout()
        Return plugin
    End Function

    <Fact>
    Public Sub TextViewShowsTheLinesOfTheRecordsFile()
        Dim file As String = Path.Combine(Path.GetTempPath, "DataPanesTests.nc")
        IO.File.WriteAllText(file, "N10 G0 X0" & vbLf & "N20 M30" & vbLf)
        Using frm As New Form
            Dim plugin = LoadPane("PluginCtlTextView", frm)
            Assert.Contains("*.nc", plugin.Extentions)
            plugin.Parameter = "/firmcodetype 0 /country 49"
            plugin.Filename = file
            Dim box As TextBox = plugin.MainInterface.Controls.OfType(Of TextBox).Single
            Assert.Equal(New String() {"N10 G0 X0", "N20 M30", ""}, box.Lines)
            plugin.Filename = Path.Combine(Path.GetTempPath, "DataPanesTests.missing.nc")
            Assert.Equal("", box.Text)
            plugin.IDispose()
        End Using
    End Sub
End Class
