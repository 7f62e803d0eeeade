' Builds a catalogue of DLL plugins from the plugin data set and creates each plugin only when it
' is first requested. FillPluginDllInfos must run first, because PluginDllGet creates plugins only
' for keys in the catalogue. Each created plugin stays in PluginDlls until PluginDllClose or
' PluginDllsClose disposes it. Every plugin gets this object as its host, and this object
' re-raises the plugin's Feedback calls as OnFeedback.
Imports PluginIface.PluginDllIface
Imports PluginIface

Public Class PluginDllServices
    Implements PluginDllIface.IPluginHost
    Implements IPluginDllServices

    Event OnFeedback As IPluginDllServices.OnFeedbackEventHandler Implements IPluginDllServices.OnFeedback

    Private _PluginDllInfos As New PluginDllInfos
    Public Property PluginDllInfos As IPluginDllInfos Implements IPluginDllServices.PluginDllInfos
        Get
            Return _PluginDllInfos
        End Get
        Set(value As IPluginDllInfos)
            ' The setter casts to the concrete PluginDllInfos, so assigning any other
            ' IPluginDllInfos implementation throws an InvalidCastException.
            _PluginDllInfos = CType(value, PluginDllInfos)
        End Set
    End Property


    Public Sub FillPluginDllInfos(lstShow As List(Of Integer)) Implements IPluginDllServices.FillPluginDllInfos
        Try
            ' Clearing first makes each call a full reload of the catalogue rather than an append.
            _PluginDllInfos.Clear()

            Dim oDsPlugins As New clsDsPlugins
            Dim dt As String
            oDsPlugins.DataLoad()
            For Each dr As DataRow In oDsPlugins.Tables(0).Rows
                dt = dr.Item("Path")
                Dim intShow As Integer = dr.Item("Show")
                If dt.StartsWith("PluginDll", StringComparison.CurrentCultureIgnoreCase) AndAlso intShow > 0 Then
                    If DualNoInNoOfList(intShow, lstShow) Then
                        Dim objPluginDllInfo As New PluginDllInfo(dr)
                        ' Stored paths are relative to the application directory, so PluginDllAdd
                        ' receives an absolute path to load from.
                        objPluginDllInfo.Path = IO.Path.Combine(EvteVik.EvteVik.AppDir, objPluginDllInfo.Path)
                        PluginDllInfos.Add(objPluginDllInfo)
                    End If
                End If
            Next

            oDsPlugins = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' True when any entry has all of its bits set in intNo: intNo 6 (110) matches entry 2 (010)
    ''' but not 1 (001). An empty list gives False, and an entry of 0 matches any intNo.
    ''' </summary>
    Private Function DualNoInNoOfList(intNo As Integer, lstNo As List(Of Integer)) As Boolean
        For Each i As Integer In lstNo
            If (i And intNo) = i Then Return True
        Next
        Return False
    End Function

    Private _PluginDlls As New PluginDlls
    Public Property PluginDlls As IPluginDlls Implements IPluginDllServices.PluginDlls
        Get
            Return _PluginDlls
        End Get
        Set(value As IPluginDlls)
            _PluginDlls = CType(value, PluginDlls)
        End Set
    End Property
    Public Sub PluginDllsClose() Implements IPluginDllServices.PluginDllsClose
        For Each kvp As KeyValuePair(Of String, PluginDll) In _PluginDlls
            kvp.Value.Instance.IDispose()
            kvp.Value.Instance = Nothing
        Next
        _PluginDlls.Clear()
    End Sub


    Public Function PluginDllGet(key As String) As IPluginDll Implements IPluginDllServices.PluginDllGet
        ' The plugin is created only on the first request for a catalogued key, and later calls
        ' reuse the cached instance.
        If _PluginDllInfos.ContainsKey(key) AndAlso Not _PluginDlls.ContainsKey(key) Then PluginDllAdd(_PluginDllInfos(key))
        Return _PluginDlls(key)
    End Function

    Public Sub PluginDllClose(key As String) Implements IPluginDllServices.PluginDllClose
        If _PluginDlls.ContainsKey(key) Then
            Dim dll As PluginDll = _PluginDlls(key)
            dll.Instance.IDispose()
            dll.Instance = Nothing
            _PluginDlls.Remove(key)
        End If
    End Sub

    Private Sub PluginDllAdd(objPluginDllInfo As PluginDllInfo)
        Dim pldll As New PluginDll
        pldll.Key = objPluginDllInfo.Key
        pldll.Path = objPluginDllInfo.Path
        ' The type name is the DLL file name plus .Plugin, so ...\PluginDllFoo.dll gives
        ' PluginDllFoo.Plugin.
        Dim pluginTypeFullName As String = $"{IO.Path.GetFileNameWithoutExtension(objPluginDllInfo.Path)}.Plugin"
        Dim handle As Runtime.Remoting.ObjectHandle = Activator.CreateInstanceFrom(objPluginDllInfo.Path, pluginTypeFullName)
        pldll.Instance = CType(handle.Unwrap, PluginDllIface.IPlugin)
        ' Host is assigned before Initialize, so the plugin can already call Feedback while it
        ' initialises.
        pldll.Instance.Host = Me
        pldll.Instance.Initialize(clsGlobal.LayoutSave)
        PluginDlls.Add(pldll)
        pldll = Nothing
    End Sub

    Public Sub Feedback(sender As Object, e As PluginDllIface.IPluginEventArgs) Implements PluginDllIface.IPluginHost.Feedback, IPluginDllServices.Feedback
        RaiseEvent OnFeedback(sender, e)

    End Sub

End Class
