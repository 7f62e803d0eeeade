' Plain holder that pairs a plugin key and file path with the loaded plugin instance, which stays
' Nothing until assigned.
Imports PluginIface.PluginDllIface

Public Class PluginDll
    Implements PluginIface.IPluginDll

    Public Property Key As String = "" Implements PluginIface.IPluginDll.Key
    Public Property Instance As PluginIface.PluginDllIface.IPlugin = Nothing Implements PluginIface.IPluginDll.Instance
    Public Property Path As String = "" Implements PluginIface.IPluginDll.Path
End Class
