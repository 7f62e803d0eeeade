Namespace My

  ''' <summary>
  ''' The VB application framework of CAMMAN: frmMdi is the main form.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.Camman.frmMdi
    End Sub

  End Class

End Namespace
