Namespace My

    ''' <summary>
    ''' The VB application framework of the program: frmMain is the main form.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PluginExeQuaritraSim.frmMain
        End Sub

    End Class

End Namespace
