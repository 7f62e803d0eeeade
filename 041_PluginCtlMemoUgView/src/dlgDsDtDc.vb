''' <summary>
''' Edits the tables and columns of the memo's data set in a property grid; OK writes them as the
''' schema file the pane reads from then on.
''' </summary>
Public Class dlgDsDtDc
  Inherits Form

  Private ReadOnly _Ds As DataSet
  Private ReadOnly _SchemaFile As String

  Public Sub New(ByVal ds As DataSet, ByVal schemaFile As String, ByVal layoutName As String)
    _Ds = ds
    _SchemaFile = schemaFile
    Name = layoutName
    Text = clsGlobal.RmI.GetString("dlgDsDtDc_Text", "Schema")
    Size = New Size(500, 500)
    StartPosition = FormStartPosition.CenterParent
    Dim btnOk As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
    AddHandler btnOk.Click, AddressOf btnOk_Click
    Controls.Add(New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = ds})
    Controls.Add(btnOk)
  End Sub

  Private Sub btnOk_Click(sender As Object, e As EventArgs)
    Try
      _Ds.WriteXmlSchema(_SchemaFile)
      DialogResult = DialogResult.OK
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub
End Class
