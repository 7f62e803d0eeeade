' Keeps plugin DLL entries in a dictionary keyed by their Key and exposes them through the plugin
' interface. Serialization passes through to the dictionary base, and adding never replaces an
' existing entry.
Imports PluginIface.PluginDllIface
Imports MelneNorSettings

<Serializable()>
Public Class PluginDlls
    Inherits Dictionary(Of String, PluginDll)
    Implements PluginIface.IPluginDlls

#Region "COnstructors"
    ''' <summary>
    ''' Lets a serialized collection be rebuilt, with the base restoring the stored pairs.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements PluginIface.IPluginDlls.GetObjectData
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Public Function and Subs"

    ''' <summary>
    ''' Duplicate keys are ignored, so the first entry with a given key stays. The interface value
    ''' is stored as PluginDll, so it must be an instance of that class.
    ''' </summary>
    Public Overloads Sub Add(ByVal pluginDll As PluginIface.IPluginDll) Implements PluginIface.IPluginDlls.Add
        If Not Me.ContainsKey(pluginDll.Key) Then
            MyBase.Add(pluginDll.Key, pluginDll)
        End If
    End Sub

    Public Overloads Function Count() As Integer Implements PluginIface.IPluginDlls.Count
        Dim I As Integer

        I = MyBase.Count
        Count = I
    End Function
#End Region 'Public Function and Subs


End Class
