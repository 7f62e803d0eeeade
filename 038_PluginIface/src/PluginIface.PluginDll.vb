' Mirrors the control-plugin catalogue for DLL plugins. IPluginDllInfo and IPluginDllInfos hold
' configured entries by key, IPluginDll pairs a loaded DLL plugin with its path and key, and
' IPluginDllServices owns both collections. Unlike the control services, it has no read-only,
' events-enabled or data-member settings and no exit-edit, update or after-update calls.
' IPluginDlls is also not enumerable.
Imports System.Drawing
Imports PluginIface.PluginCtlIface

Public Interface IPluginDllInfo
    Sub Dispose()
    Property Image() As Bitmap
    Property Caption() As String
    Property Key() As String
    Property Path() As String
    Property Parameter() As String
    Property Extensions() As String

    ''' <summary>
    ''' Show is an Integer, as it is for control entries, so a list of integers of the same type can
    ''' be passed to FillPluginDllInfos and to FillPluginCtlInfos.
    ''' </summary>
    Property Show() As Integer
End Interface
Public Interface IPluginDllInfos
    Sub Add(ByVal pluginDll As IPluginDllInfo)
    Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    Default Property Item(ByVal key As String) As IPluginDllInfo
    Function Count() As Integer
    Function ContainsKey(ByVal key As String) As Boolean
End Interface
Public Interface IPluginDll
    Property Instance() As PluginDllIface.IPlugin
    Property Path() As String
    Property Key() As String
End Interface
Public Interface IPluginDlls
    Sub Add(ByVal pluginDll As IPluginDll)
    Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    Function Count() As Integer
End Interface
Public Interface IPluginDllServices
    Event OnFeedback(ByVal sender As Object, ByVal e As EventArgs)
    Sub Feedback(ByVal sender As Object, ByVal e As PluginDllIface.IPluginEventArgs)
    'Interne Properties
    Property PluginDllInfos() As IPluginDllInfos
    Property PluginDlls() As IPluginDlls
    'fill plugin infos
    Sub FillPluginDllInfos(lstShow As List(Of Integer))
    'calls
    Sub PluginDllsClose()
    ''' <summary>
    ''' PluginDllGet returns the loaded plugin for a key. PluginDllClose acts on that single key,
    ''' while PluginDllsClose acts on every loaded DLL plugin.
    ''' </summary>
    Function PluginDllGet(ByVal key As String) As IPluginDll
    Sub PluginDllClose(ByVal key As String)

End Interface
