Namespace My

  ''' <summary>
  ''' The VB application framework of the ERP simulation: frmMain is the main form.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.PluginExeErpD4Sim.frmMain
    End Sub

  End Class

End Namespace
