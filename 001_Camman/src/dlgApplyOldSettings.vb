Imports System.IO

''' <summary>
''' Takes over the settings of an older installation (frmMdi.ApplyOldSettings): Dt2 lists them
''' (AppName|DisplayName|InstallLocation|ComDocsAppDir|AllUserSettingsFile|Version); OK copies the
''' chosen installation's settings folder into this version's ComDocsAppDir and switches the
''' question in Defaults.ini off.
''' </summary>
Public Class dlgApplyOldSettings
  Inherits System.Windows.Forms.Form

  Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
  Friend WithEvents PanelButtons As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button

  ''' <summary>
  ''' Must be set before the dialog loads, because it becomes the grid's data source; OK reads its
  ''' ComDocsAppDir and AllUserSettingsFile columns from the selected row.
  ''' </summary>
  Public Property Dt2 As DataTable

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.DataGridView1 = New System.Windows.Forms.DataGridView()
    Me.PanelButtons = New System.Windows.Forms.FlowLayoutPanel()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.PanelButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'DataGridView1
    '
    Me.DataGridView1.AllowUserToAddRows = False
    Me.DataGridView1.AllowUserToDeleteRows = False
    Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DataGridView1.MultiSelect = False
    Me.DataGridView1.Name = "DataGridView1"
    Me.DataGridView1.ReadOnly = True
    Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
    Me.DataGridView1.TabIndex = 0
    '
    'PanelButtons
    '
    Me.PanelButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel_Button, Me.OK_Button})
    Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PanelButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
    Me.PanelButtons.Height = 35
    Me.PanelButtons.Name = "PanelButtons"
    '
    'OK_Button
    '
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(90, 25)
    Me.OK_Button.TabIndex = 1
    Me.OK_Button.Text = "OK"
    '
    'Cancel_Button
    '
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(90, 25)
    Me.Cancel_Button.TabIndex = 2
    Me.Cancel_Button.Text = "Abbrechen"
    '
    'dlgApplyOldSettings
    '
    Me.AcceptButton = Me.OK_Button
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(700, 300)
    Me.Controls.Add(Me.DataGridView1)
    Me.Controls.Add(Me.PanelButtons)
    Me.Name = "dlgApplyOldSettings"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Einstellungen übernehmen"
    CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.PanelButtons.ResumeLayout(False)
    Me.ResumeLayout(False)
  End Sub

  Private Sub dlgApplyOldSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Einstellungen übernehmen")
      DataGridView1.DataSource = Dt2
      If DataGridView1.Columns.Contains("Id") Then DataGridView1.Columns("Id").Visible = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    Try
      ' With no selected row, OK does nothing and the dialog stays open.
      If DataGridView1.CurrentRow Is Nothing Then Exit Sub
      Dim dr As DataRow = CType(DataGridView1.CurrentRow.DataBoundItem, DataRowView).Row
      Dim strSrcDir As String = CStr(clsGlobal.NZ(dr("ComDocsAppDir"), ""))
      Dim strDstDir As String = EvteVik.EvteVik.ComDocsAppDir
      ' Copying runs only when the old folder exists and its full path differs from this version's
      ' folder, ignoring case. An empty or missing folder skips the copy, but the question is
      ' still switched off below.
      If Directory.Exists(strSrcDir) AndAlso Not String.Equals(Path.GetFullPath(strSrcDir), Path.GetFullPath(strDstDir), StringComparison.CurrentCultureIgnoreCase) Then
        For Each strFile As String In Directory.GetFiles(strSrcDir, "*", SearchOption.AllDirectories)
          ' The destination keeps the path relative to the old folder. For example,
          ' C:\Old\sub\a.ini becomes sub\a.ini below the new folder.
          Dim strDst As String = Path.Combine(strDstDir, strFile.Substring(strSrcDir.Length).TrimStart(Path.DirectorySeparatorChar, "\"c))
          Directory.CreateDirectory(Path.GetDirectoryName(strDst))
          File.Copy(strFile, strDst, True)
        Next
        ' The old settings file keeps its own name; under this version's name it is what StA reloads.
        Dim strOldSettings As String = CStr(clsGlobal.NZ(dr("AllUserSettingsFile"), ""))
        If File.Exists(strOldSettings) Then File.Copy(strOldSettings, EvteVik.EvteVik.AllUserSettingsFile, True)
      End If
      ' This is written even when nothing was copied, so the question is not asked again.
      MelneNorIniFile.MelneNorIniFile.WriteINIValue(Path.Combine(strDstDir, "Defaults.ini"), "ApplyOldSettings", "Value", "0")
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
    Catch ex As Exception
      ' On failure the dialog stays open, and any files already copied remain.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
