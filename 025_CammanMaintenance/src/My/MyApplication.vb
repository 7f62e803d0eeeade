Namespace My

  ''' <summary>
  ''' The VB application framework of the maintenance program: frmMain is the main form.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.CammanMaintenance.frmMain
    End Sub

  End Class

End Namespace
