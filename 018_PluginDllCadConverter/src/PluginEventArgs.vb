''' <summary>
''' Event arguments that carry a feedback string and the plugin that raised the event. The Plugin
''' setter keeps a value only if it is this assembly's Plugin class; any other IPlugin
''' implementation, or Nothing, leaves the property returning Nothing.
''' </summary>
Public Class PluginEventArgs
    Inherits EventArgs
    Implements PluginIface.PluginDllIface.IPluginEventArgs

    Sub New(ByVal strFeedback As String, ByVal objPlugin As Plugin)
        _Feedback = strFeedback
        _Plugin = objPlugin
    End Sub

    Private _Feedback As String = String.Empty
    Public Property Feedback() As String Implements PluginIface.PluginDllIface.IPluginEventArgs.Feedback
        Get
            Return _Feedback
        End Get
        Set(ByVal Value As String)
            _Feedback = Value
        End Set
    End Property

    Private _Plugin As Plugin
    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin Implements PluginIface.PluginDllIface.IPluginEventArgs.Plugin
        Get
            Return _Plugin
        End Get
        Set(ByVal Value As PluginIface.PluginDllIface.IPlugin)
            _Plugin = TryCast(Value, Plugin)
        End Set
    End Property

End Class
