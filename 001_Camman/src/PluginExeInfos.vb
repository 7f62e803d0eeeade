' Dictionary of plugin executable infos keyed on each entry's Key, implementing IPluginExeInfos
' through calls to the base dictionary. Unlike the control and DLL collections, it also exposes
' Clear through the interface. Serialization passes through to the Dictionary's own ISerializable
' support.
Imports PluginIface
Imports System.Runtime.Serialization

<Serializable> _
Public Class PluginExeInfos
    Inherits Dictionary(Of String, Camman.PluginExeInfo)
    Implements IPluginExeInfos

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements IPluginExeInfos.GetObjectData
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New
    End Sub

    Public Overloads Sub Add(pluginExe As IPluginExeInfo) Implements IPluginExeInfos.Add
        ' Keeps the first entry for a key; later Adds with that key are dropped without error.
        If Not MyBase.ContainsKey(pluginExe.Key) Then
            MyBase.Add(pluginExe.Key, pluginExe)
        End If
    End Sub

    Public Overloads Function ContainsKey(key As String) As Boolean Implements IPluginExeInfos.ContainsKey
        Return MyBase.ContainsKey(key)
    End Function

    Public Overloads Sub Clear() Implements IPluginExeInfos.Clear
        ' Removes every entry, so Count returns zero afterward.
        MyBase.Clear()
    End Sub

    Public Overloads Function Count() As Integer Implements IPluginExeInfos.Count
        Return MyBase.Count
    End Function

    Public Overloads Property Item(key As String) As IPluginExeInfo Implements IPluginExeInfos.Item
        Get
            Return MyBase.Item(key)
        End Get
        Set(value As IPluginExeInfo)
            ' Inserts or overwrites; only Camman.PluginExeInfo values convert without a run-time
            ' cast error.
            MyBase.Item(key) = value
        End Set
    End Property
End Class
