' Plugin DLL infos follow the same pattern: a Dictionary keyed on each entry's Key satisfies
' IPluginDllInfos by delegating to the base class. This includes the ISerializable constructor and
' GetObjectData, so saved collections rebuild their contents.
Imports PluginIface
Imports System.Runtime.Serialization

<Serializable> _
Public Class PluginDllInfos
    Inherits Dictionary(Of String, Camman.PluginDllInfo)
    Implements IPluginDllInfos

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements IPluginDllInfos.GetObjectData
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New
    End Sub

    Public Overloads Sub Add(pluginDll As IPluginDllInfo) Implements IPluginDllInfos.Add
        ' Adding an entry whose key already exists does nothing and raises no error; use the Item
        ' setter to replace an entry.
        If Not MyBase.ContainsKey(pluginDll.Key) Then
            MyBase.Add(pluginDll.Key, pluginDll)
        End If
    End Sub

    Public Overloads Function ContainsKey(key As String) As Boolean Implements IPluginDllInfos.ContainsKey
        Return MyBase.ContainsKey(key)
    End Function

    Public Overloads Function Count() As Integer Implements IPluginDllInfos.Count
        Return MyBase.Count
    End Function

    ''' <summary>
    ''' Get throws KeyNotFoundException for an unknown key. Set adds or overwrites, converting the
    ''' value to Camman.PluginDllInfo, which fails at run time for any other implementation.
    ''' </summary>
    Public Overloads Property Item(key As String) As IPluginDllInfo Implements IPluginDllInfos.Item
        Get
            Return MyBase.Item(key)
        End Get
        Set(value As IPluginDllInfo)
            MyBase.Item(key) = value
        End Set
    End Property
End Class
