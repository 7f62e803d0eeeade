Namespace My.Resources

  ''' <summary>
  ''' The plug-in's resources. No resource file ships with it: texts keep their defaults and the
  ''' plug-in shows the application icon.
  ''' </summary>
  Friend Module Resources
    Friend ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("PluginCtlInventorView.Resources", GetType(Resources).Assembly)

    Friend ReadOnly Property icPlugin() As System.Drawing.Icon
      Get
        Return System.Drawing.SystemIcons.Application
      End Get
    End Property
  End Module

End Namespace
