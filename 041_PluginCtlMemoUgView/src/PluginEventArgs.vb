' Event data holding a feedback string and the plugin involved, exposed through IPluginEventArgs
' but stored as the concrete Plugin type.
Imports PluginIface.PluginCtlIface

Public Class PluginEventArgs
  Inherits EventArgs
  Implements IPluginEventArgs

#Region "Private Fields"
  Private _Feedback As String = String.Empty
  Private _Plugin As Plugin
#End Region  ' Private Fields

#Region "Properties"
  Public Property Feedback() As String Implements PluginIface.PluginCtlIface.IPluginEventArgs.Feedback
    Get
      Return _Feedback
    End Get
    Set(value As String)
      _Feedback = value
    End Set
  End Property

  Public Property Plugin() As PluginIface.PluginCtlIface.IPlugin Implements PluginIface.PluginCtlIface.IPluginEventArgs.Plugin
    Get
      Return _Plugin
    End Get
    Set(value As PluginIface.PluginCtlIface.IPlugin)
      ' TryCast stores Nothing when the assigned IPlugin is not a Plugin, so the getter returns
      ' Nothing.
      _Plugin = TryCast(value, Plugin)
    End Set
  End Property

#End Region  ' Properties

#Region "Constructor"
  Public Sub New(strFeedback As String, objPlugin As Plugin)
    ' Replaces the empty-string default, so passing Nothing leaves Feedback as Nothing.
    _Feedback = strFeedback
    _Plugin = objPlugin
  End Sub
#End Region  ' Constructor

End Class
