Namespace My

  ''' <summary>
  ''' The VB application framework of SolreTix: frmMain is the main form. The Access engine
  ''' (OleDb) is the SQLite stand-in, registered before the database is opened.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.SolreTix.frmMain
    End Sub

    Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
      System.Data.OleDb.Sqlite.AccessFactory.Register()
    End Sub

  End Class

End Namespace
