''' <summary>
''' /cmd convert: the model file _src, of one of the types in hmExts, becomes a hyperCAD-S document beside it
''' (same name, .hmc): a started hyperCAD-S merges it into its new document and saves that under the name.
''' </summary>
Public Class dlgConverter
  Inherits Form

  Public _src As String = ""

  Private Sub dlgConverter_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
    Try
      Text = RmI.GetString(Name & "_Text", "CAMMAN - hyperCADS - [{0}]", _src)
      Dim exts() As String = CStr(StA.Item("hmExts", "")).ToLower.Split(";"c)
      If exts.Contains(IO.Path.GetExtension(_src).TrimStart("."c).ToLower) Then
        Dim hmPath As String = EvteVik.PathReplacePlaceholder(StA.Item("hmPath", ""))
        If Not IO.File.Exists(hmPath) Then hmPath = clsReg.GetHyperCadS()
        Dim hmAc As New JALBETRA.hyperMILL.API.ApplicationCreator
        Dim hmApp As JALBETRA.hyperMILL.API.IApplication = Nothing
        Using prs As Process = Process.Start(hmPath)
          Do Until hmApp IsNot Nothing OrElse prs.HasExited
            Threading.Thread.Sleep(100)
            hmApp = hmAc.GetApplicationWithProcessID(prs.Id)
          Loop
        End Using
        With hmApp.BaseApplication
          .BaseDocumentManager.GetFileMerger().Merge(_src, New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
          .BaseDocumentManager.SaveAsDocument(IO.Path.ChangeExtension(_src, ".hmc"), .ActiveBaseDocument)
        End With
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
    Close()
  End Sub

End Class
