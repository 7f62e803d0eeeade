' Describes how the host catalogues and keeps control plugins. IPluginCtlInfo holds one configured
' entry, and IPluginCtlInfos collects these entries by key. IPluginCtl pairs a loaded IPlugin
' instance with its path and key, and IPluginCtls collects these pairs. IPluginCtlServices owns
' both collections, fills the infos from a list of integers, relays plugin feedback as the
' OnFeedback event, and offers calls that act on all loaded plugins or on a single plugin by key.
Imports System.Drawing

Public Interface IPluginCtlInfo
    Sub Dispose()
    Property Image() As Bitmap
    Property Caption() As String
    Property Key() As String
    Property Path() As String
    Property Parameter() As String
    Property Extensions() As String

    Property Show() As Integer
End Interface
Public Interface IPluginCtlInfos
    Sub Add(ByVal pluginCtl As IPluginCtlInfo)
    ''' <summary>
    ''' GetObjectData has the ISerializable signature, but the interface does not inherit
    ''' ISerializable, so serialization will not call it through this type.
    ''' </summary>
    Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    ''' <summary>
    ''' This is a default property, so the collection can be indexed directly by key; ContainsKey
    ''' lets a caller check for the key first.
    ''' </summary>
    Default Property Item(ByVal key As String) As IPluginCtlInfo
    Function Count() As Integer
    Function ContainsKey(ByVal key As String) As Boolean
End Interface
Public Interface IPluginCtl
    Property Instance() As PluginCtlIface.IPlugin
    Property Path() As String
    Property Key() As String
End Interface
''' <summary>
''' Inheriting IEnumerable lets loaded plugins be walked with For Each. The info collection has no
''' enumerator and is reached by key instead.
''' </summary>
Public Interface IPluginCtls
    Inherits IEnumerable
    Sub Add(ByVal pluginCtl As IPluginCtl)
    Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    Function Count() As Integer
End Interface
Public Interface IPluginCtlServices
    Event OnFeedback(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Feedback accepts the control-plugin event args, but OnFeedback is declared with plain
    ''' EventArgs, so a handler sees its second argument typed only as EventArgs.
    ''' </summary>
    Sub Feedback(ByVal sender As Object, ByVal e As PluginCtlIface.IPluginEventArgs)
    'Interne Properties
    Property PluginCtlInfos() As IPluginCtlInfos
    Property PluginCtls() As IPluginCtls
    Property PluginCtlsDataReadOnly() As Boolean
    Property PluginCtlsEventsEnabled() As Boolean
    ReadOnly Property PluginCtlsDataMembers() As List(Of String)

    'fill plugin infos
    Sub FillPluginCtlInfos(ByVal lstShow As List(Of Integer))

    'calls
    Sub PluginCtlsClose()
    Sub PluginCtlsDataExitEditMode()
    Sub PluginCtlsDataUpdate()
    Sub PluginCtlsAfter_DataUpdate()

    Function PluginCtlGet(ByVal key As String) As IPluginCtl
    Sub PluginCtlClose(ByVal key As String)

End Interface
