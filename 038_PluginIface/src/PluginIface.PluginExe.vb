' Catalogues external executable plugins. IPluginExeInfo adds a full file, a template, a window
' style and a call mode to the usual entry fields. IPluginExeServices only holds and fills the
' info collection and keeps no list of loaded instances.
Imports System.Drawing

Public Interface IPluginExeInfo
    Sub Dispose()
    Property Image() As Bitmap
    Property Caption() As String
    Property Key() As String
    Property Path() As String
    Property FullFile() As String
    Property Template() As String
    Property Parameter() As String
    Property Extensions() As String
    ''' <summary>
    ''' Show, WinStyle and CallMode are Short, unlike the Integer Show of control and DLL entries,
    ''' yet FillPluginExeInfos still takes a list of Integer.
    ''' </summary>
    Property Show() As Short
    Property WinStyle() As Short
    Property CallMode() As Short
End Interface
Public Interface IPluginExeInfos
    Sub Add(ByVal pluginExe As IPluginExeInfo)
    Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    Default Property Item(ByVal key As String) As IPluginExeInfo
    Function Count() As Integer
    Function ContainsKey(ByVal key As String) As Boolean
    ''' <summary>
    ''' Only the executable info collection offers Clear; the control and DLL info collections can
    ''' only be added to.
    ''' </summary>
    Sub Clear()
End Interface

Public Interface IPluginExeServices
    Property PluginExeInfos() As IPluginExeInfos
    Sub FillPluginExeInfos(lstShow As List(Of Integer))
End Interface
