''' <summary>
''' Edits the column chooser file of the data lake upload: which CAM column goes into the uploaded info under which
''' DataLakeName (clsDsDataLakeColChooser, filled with the CAM columns of LayCols).
''' </summary>
Public Class dlgDataLakeColChooser
  Inherits System.Windows.Forms.Form
  Friend WithEvents UltraGrid1 As New Infragistics.Win.UltraWinGrid.UltraGrid With {.Location = New Point(12, 12), .Size = New Size(561, 310), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
  Friend WithEvents OK_Button As New Button With {.Location = New Point(417, 330), .Size = New Size(75, 25), .Text = "OK", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
  Friend WithEvents Cancel_Button As New Button With {.Location = New Point(498, 330), .Size = New Size(75, 25), .Text = "Abbrechen", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}
  Private ReadOnly _XmlFile As String
  Private ReadOnly _Ds As New clsDsDataLakeColChooser

  Public Sub New(xmlFile As String)
    _XmlFile = EvteVik.EvteVik.PathReplacePlaceholder(xmlFile)
    Name = "dlgDataLakeColChooser"
    ClientSize = New Size(585, 367)
    Controls.AddRange(New Control() {UltraGrid1, OK_Button, Cancel_Button})
    CancelButton = Cancel_Button
    StartPosition = FormStartPosition.CenterParent
  End Sub

  Private Sub dlgDataLakeColChooser_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Text = clsGlobal.Rm.GetString("btn_DataLakeColChooser_ToolTipText", "DataLake Spalten") & " - [" & _XmlFile & "]"
      _Ds.DataLoad(_XmlFile)
      _Ds.Localize()
      UltraGrid1.DataSource = _Ds.Tables("DataLakeCol")
      MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub

  Private Sub dlgDataLakeColChooser_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
  End Sub

  ''' <summary>Only rows with a DataLakeName are kept in the file.</summary>
  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    Try
      UltraGrid1.UpdateData()
      ' From a copy: rows deleted from the grid's table move its cell, which wrote its text into the row slid under it.
      Dim ds As DataSet = _Ds.Copy
      For Each dr As DataRow In ds.Tables("DataLakeCol").Select("DataLakeName IS NULL OR DataLakeName = ''")
        dr.Delete()
      Next
      ds.AcceptChanges()
      IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_XmlFile))
      ds.WriteXml(_XmlFile)
      DialogResult = DialogResult.OK
      Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
    End Try
  End Sub
End Class
