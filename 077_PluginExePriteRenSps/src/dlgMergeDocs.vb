''' <summary>
''' /cmd v: the documents chosen (MergeDocsFilter) are joined in the list's order into one PDF (ClsPdfMerge),
''' which is then opened in the window style MergeDocsWinStyle.
''' </summary>
Public Class dlgMergeDocs
  Inherits Form

  Private ReadOnly _Files As New ListBox With {.Dock = DockStyle.Fill}
  Private ReadOnly _Add As New Button With {.Text = "+"}
  Private ReadOnly _Merge As New Button With {.Text = "OK"}
  Private ReadOnly _Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

  Public Sub New()
    Name = "dlgMergeDocs"
    Text = clsGlobal.Rm.GetString(Name & "_Text", "SPS - Dokumente zusammenfügen")
    Icon = My.Resources.icPlugin
    Size = New Size(480, 400)
    Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
    ' With RightToLeft flow the first control added sits at the right edge, so the row reads "+",
    ' OK, Cancel from left to right.
    pnlButtons.Controls.AddRange({_Cancel, _Merge, _Add})
    AddHandler _Add.Click, AddressOf AddFiles
    AddHandler _Merge.Click, AddressOf MergeFiles
    Controls.AddRange({_Files, pnlButtons})
    CancelButton = _Cancel
  End Sub

  Private Sub AddFiles(sender As Object, e As EventArgs)
    Using dlg As New OpenFileDialog With {.Filter = clsGlobal.Settings.MergeDocsFilter, .Multiselect = True}
      ' Each pick appends to the list and duplicates are kept; the list order is the order in
      ' which the files are merged.
      If dlg.ShowDialog(Me) = DialogResult.OK Then _Files.Items.AddRange(dlg.FileNames)
    End Using
  End Sub

  Private Sub MergeFiles(sender As Object, e As EventArgs)
    Try
      ' An empty list does nothing and leaves the dialog open.
      If _Files.Items.Count = 0 Then Exit Sub
      Using dlg As New SaveFileDialog With {.Filter = clsGlobal.Settings.MergeDocsFilter}
        ' Cancelling the save dialog returns with the dialog and its list unchanged.
        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        ClsPdfMerge.MergeFiles(dlg.FileName, _Files.Items.Cast(Of String).ToArray)
        Process.Start(New ProcessStartInfo(dlg.FileName) With {.WindowStyle = clsGlobal.Settings.MergeDocsWinStyle})
      End Using
      ' This is reached only after the merge and the start of the viewer succeed, and setting
      ' DialogResult closes the modal dialog.
      DialogResult = DialogResult.OK
    Catch ex As Exception
      ' On any failure the message is shown and the dialog stays open with its list, so the user
      ' can retry.
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

End Class
