''' <summary>
''' Declares an empty class that carries no data and defines no members.
''' </summary>
Public Class PluginEventArgs

End Class
