' Defines the contract for control plugins, which supply a UserControl as their main interface. A
' plugin reports to its host through IPluginHost.Feedback, passing an IPluginEventArgs that
' carries a feedback string and the reporting plugin. Host is read-write, so the host can be
' attached to a plugin instance after the instance exists. User settings are exposed as an
' ISettings object and are edited through a dialog shown over a given owner window.
Imports System.Windows.Forms
Imports SettingsIface

Namespace PluginCtlIface

    Public Interface IPluginEventArgs
        Property Feedback() As String
        Property Plugin() As IPlugin
    End Interface
    Public Interface IPluginHost
        Sub Feedback(ByVal sender As Object, ByVal e As IPluginEventArgs)
    End Interface
    ''' <summary>
    ''' main plugin interface. every plugin has to implement the plugin interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IPlugin
#Region "Header/Property(Plugin infos; read form Plugin as an Attribut"
        Property Host() As IPluginHost
        ReadOnly Property Name() As String
        ReadOnly Property Title() As String
        ReadOnly Property Company() As String
        ReadOnly Property Description() As String
        ReadOnly Property Version() As String
        ReadOnly Property Icon() As System.Drawing.Icon
        ReadOnly Property Extentions() As String
#End Region

#Region "Header/Property(Infos, Descriptions)"
        ReadOnly Property Caption() As String
#End Region

#Region "Header/Property(MainInterface)"
        ReadOnly Property MainInterface() As UserControl
#End Region

#Region "Header/Property(User Config Data; in Main user interface or in AdditionalUserSettings)"
        ''' <summary>
        ''' Filename, Parameter and Id are the only writable values besides Host. Per-use
        ''' configuration is therefore set from outside, while the descriptive properties stay
        ''' read-only.
        ''' </summary>
        Property Filename() As String
        Property Parameter() As String
        Property Id() As String
        ReadOnly Property AllUserSettings() As ISettings
#End Region

#Region "Header/Method(AdditionalUserSettings)"
        Sub AllUserSettingsShowDialog(ByVal owner As System.Windows.Forms.IWin32Window)
#End Region

#Region "Header/Method(Initialize and IDispose)"
        ''' <summary>
        ''' IPlugin does not inherit IDisposable, so a Using block will not call IDispose; it has to
        ''' be called explicitly.
        ''' </summary>
        Sub Initialize(ByVal LayoutSave As Boolean)
        Sub IDispose()
#End Region

    End Interface

End Namespace
