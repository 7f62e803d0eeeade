Namespace My

  ''' <summary>
  ''' The VB application framework of ZentaRa: frmMdi is the main form.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.ZentaRa.frmMdi
    End Sub

  End Class

End Namespace
