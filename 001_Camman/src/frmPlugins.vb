Imports Infragistics.Win

''' <summary>
''' The plug-ins of Plugins.xml (clsDsPlugins) in a grid, as frmAddins shows Addins.xml: Show
''' (0 hidden, 1 data windows, 2 preview, 4 nesting) and Caption are edited and saved on closing.
''' </summary>
Public Class frmPlugins
  Inherits Form

  Private WithEvents UltraGrid1 As New UltraWinGrid.UltraGrid
  Private ReadOnly _objDs As New clsDsPlugins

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

End Class
