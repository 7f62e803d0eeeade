Namespace My

  ''' <summary>
  ''' The VB application framework of CAMMAN: frmMdi is the main form.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      ' The Access engine stand-in answers for the provider System.Data.OleDb (README: stubs).
      System.Data.OleDb.Sqlite.AccessFactory.Register()
      Me.MainForm = Global.Camman.frmMdi
    End Sub

  End Class

End Namespace
