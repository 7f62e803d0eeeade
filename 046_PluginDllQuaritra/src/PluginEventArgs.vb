''' <summary>
''' Carries a feedback string and the plugin that raised it to event handlers through the plugin
''' interface. The Plugin setter accepts any IPlugin but casts it to this library's Plugin class, so
''' assigning another implementation throws InvalidCastException.
''' </summary>
Public Class PluginEventArgs

    Inherits EventArgs

    Implements PluginIface.PluginDllIface.IPluginEventArgs

    Public Sub New(ByVal strFeedback As String, ByVal objPlugin As Plugin)
        _Feedback = strFeedback
        _Plugin = objPlugin
    End Sub

    Private _Feedback As String = String.Empty
    Public Property Feedback() As String Implements PluginIface.PluginDllIface.IPluginEventArgs.Feedback
        Get
            Return _Feedback
        End Get
        Set(ByVal value As String)
            _Feedback = value
        End Set
    End Property

    Private _Plugin As Plugin
    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin Implements PluginIface.PluginDllIface.IPluginEventArgs.Plugin
        Get
            Return _Plugin
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPlugin)
            _Plugin = DirectCast(value, Plugin)
        End Set
    End Property

End Class
