' Carries a feedback string and the sending plugin to the host, as LoadData does with "WebFocus".
Imports PluginIface.PluginCtlIface

Public Class PluginEventArgs
  Inherits System.EventArgs
  Implements IPluginEventArgs

  Private _Feedback As String = String.Empty
  Private _Plugin As Plugin

  Public Sub New(ByVal strFeedback As String, ByVal objPlugin As Plugin)
    _Feedback = strFeedback
    _Plugin = objPlugin
  End Sub

  Public Property Feedback As String Implements IPluginEventArgs.Feedback
    Get
      Return _Feedback
    End Get
    Set(ByVal value As String)
      _Feedback = value
    End Set
  End Property

  Public Property Plugin As IPlugin Implements IPluginEventArgs.Plugin
    Get
      Return _Plugin
    End Get
    Set(ByVal value As IPlugin)
      ' TryCast stores Nothing for any IPlugin that is not this Plugin class.
      _Plugin = TryCast(value, Plugin)
    End Set
  End Property

End Class
