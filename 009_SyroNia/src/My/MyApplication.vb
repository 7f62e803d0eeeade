Namespace My

  ''' <summary>
  ''' The VB application framework of SyroNia: Form1 is the main form.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = Global.SyroNia.Form1
    End Sub

  End Class

End Namespace
