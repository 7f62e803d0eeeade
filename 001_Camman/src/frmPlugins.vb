Imports Infragistics.Win

''' <summary>
''' The plug-ins of Plugins.xml (clsDsPlugins) in a grid, as frmAddins shows Addins.xml: Show
''' (0 hidden, 1 data windows, 2 preview, 4 nesting) and Caption are edited and saved on closing;
''' ToolPluginProps opens the settings of the selected plug-in, as frmAddins' does for add-in programs.
''' </summary>
Public Class frmPlugins
  Inherits Form

  Private WithEvents UltraGrid1 As New UltraWinGrid.UltraGrid
  Private ReadOnly _objDs As New clsDsPlugins
  Private WithEvents UltraToolbarsManager1 As New UltraWinToolbars.UltraToolbarsManager With {.DockWithinContainer = Me}

  Private Sub frmPlugins_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    Try
      Me.Text = clsGlobal.Rm.GetString("frmPlugins_Text", "Plugins")
      Me.Icon = clsGlobal.Rm.GetIcon("ToolPlugins")
      _objDs.DataLoad()
      _objDs.Localize()
      Controls.Add(UltraGrid1)
      With UltraGrid1
        .Dock = DockStyle.Fill
        .DisplayLayout.Override.AllowAddNew = UltraWinGrid.AllowAddNew.No
        .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
        .SetDataBinding(_objDs, "Plugin")
        .DisplayLayout.Bands(0).Columns("Image").Editor = New EmbeddableImageRenderer
      End With
      MelneNor.UTbsMng.Init(UltraToolbarsManager1, New Dictionary(Of String, MelneNor.cUT) From {{"ToolPluginProps", New MelneNor.cUT}},
                   New Dictionary(Of String, MelneNor.cUB),
                   New Dictionary(Of String, MelneNor.cURT) From {{"RibbonTabTool", New MelneNor.cURT(False, New Dictionary(Of String, MelneNor.cURTG) From {
                     {"RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolPluginProps")}))}})}},
                   "", New List(Of String))
      MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub frmPlugins_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      UltraGrid1.UpdateData()
      If _objDs.HasChanges AndAlso MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Save", "Änderungen speichern?"),
          MsgBoxStyle.YesNo, clsGlobal.Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Yes Then
        _objDs.WriteXml(clsGlobal.GetFilePlugins)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    If e.Tool.Key = "ToolPluginProps" Then PluginProps()
  End Sub

  ''' <summary>
  ''' Creates the selected row's plug-in as the plug-in services do ("&lt;file name&gt;.Plugin") and shows
  ''' its IPlugin.AllUserSettingsShowDialog (PluginCtl and PluginDll alike).
  ''' </summary>
  Private Sub PluginProps()
    Try
      Dim ugr As UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
      If ugr Is Nothing OrElse Not ugr.IsDataRow Then Exit Sub
      Dim path As String = IO.Path.Combine(AppDir, ugr.Cells("Path").Value.ToString)
      Dim plugin As Object = Activator.CreateInstanceFrom(path, IO.Path.GetFileNameWithoutExtension(path) & ".Plugin").Unwrap
      plugin.Initialize(clsGlobal.LayoutSave)
      plugin.AllUserSettingsShowDialog(Me)
      plugin.IDispose()
      ' The shared resource manager is CAMMAN's again after the plug-in's dialog, as in frmMachine.
      GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
