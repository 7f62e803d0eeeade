Imports System.IO

''' <summary>
''' Copies chosen files into a folder of the active record (Job, NC or Opt folder of its CamData);
''' the owner is the frmData.
''' </summary>
Public Class dlgImportFilesToDirs
  Inherits dlgFields

  Friend WithEvents ComboBoxDir As System.Windows.Forms.ComboBox
  Friend WithEvents ListBoxFiles As System.Windows.Forms.ListBox
  Friend WithEvents Files_Button As System.Windows.Forms.Button

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.ComboBoxDir = New System.Windows.Forms.ComboBox() With {.Name = "ComboBoxDir", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.Files_Button = New System.Windows.Forms.Button() With {.Name = "Files_Button", .Text = "...", .AutoSize = True}
    Me.ListBoxFiles = New System.Windows.Forms.ListBox() With {.Name = "ListBoxFiles", .Height = 160, .HorizontalScrollbar = True}
    AddRow("Dir", Me.ComboBoxDir)
    AddRow("Files", Me.Files_Button)
    AddRow(Nothing, Me.ListBoxFiles)
    Me.ClientSize = New System.Drawing.Size(560, 280)
    Me.Name = "dlgImportFilesToDirs"
  End Sub

  Private Sub dlgImportFilesToDirs_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Me.Text = clsGlobal.Rm.GetString("ToolImportFilesToDirs_Caption", "Dateien in Verzeichnisse importieren")
      ' The dialog must be shown with a frmData as its Owner. Otherwise the cast or the objCamData
      ' access throws, and the error is shown.
      Dim objCamData As JalleLia.CamData = CType(Owner, frmData).objCamData
      For Each strDir As String In New String() {objCamData.DirJob, objCamData.DirNc, objCamData.DirOpt}
        ' Empty paths are skipped and equal paths listed once, so if DirJob equals DirNc only two
        ' entries appear.
        If strDir.Length > 0 AndAlso Not ComboBoxDir.Items.Contains(strDir) Then ComboBoxDir.Items.Add(strDir)
      Next
      ' The first folder is preselected, so OK works without an explicit choice.
      If ComboBoxDir.Items.Count > 0 Then ComboBoxDir.SelectedIndex = 0
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub Files_Button_Click(sender As Object, e As EventArgs) Handles Files_Button.Click
    Using ofd As New OpenFileDialog With {.Multiselect = True}
      ' Each pick appends to the list. A file picked twice is copied twice, and the second copy
      ' asks about overwriting the first one.
      If ofd.ShowDialog(Me) = DialogResult.OK Then ListBoxFiles.Items.AddRange(ofd.FileNames)
    End Using
  End Sub

  ''' <summary>An existing file is only overwritten after the user agrees.</summary>
  Protected Overrides Function Accept() As Boolean
    ' With no folder or no files, the dialog stays open without a message.
    If ComboBoxDir.SelectedIndex < 0 OrElse ListBoxFiles.Items.Count = 0 Then Return False
    Dim strDir As String = CStr(ComboBoxDir.SelectedItem)
    ' Creates any missing levels of the folder and does nothing if it already exists.
    Directory.CreateDirectory(strDir)
    For Each strFile As String In ListBoxFiles.Items
      ' Only the file name is kept, so sources with the same name from different folders target
      ' the same file.
      Dim strDst As String = Path.Combine(strDir, Path.GetFileName(strFile))
      ' Declining skips just this file and continues with the next one.
      If File.Exists(strDst) AndAlso MsgBox(strDst, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, clsGlobal.Rm.GetString("Msg_FileOverwrite", "Datei überschreiben?")) <> MsgBoxResult.Yes Then Continue For
      ' Overwrite is allowed here because an existing target was already confirmed above. An
      ' exception from this call goes to OK_Button_Click, and files already copied stay copied.
      File.Copy(strFile, strDst, True)
    Next
    ' Returns True even when every file was skipped.
    Return True
  End Function

End Class
