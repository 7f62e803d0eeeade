' Builds a catalogue of control plugins from the plugin data set, creates each plugin by key when
' it is first requested, and passes data operations on to every loaded control. FillPluginCtlInfos
' must run before PluginCtlGet, which creates the plugin from its DLL and caches it in PluginCtls
' until PluginCtlClose or PluginCtlsClose. The batch members reach each plugin's MainInterface
' through late binding and act only on controls whose runtime type has the named property or
' method. PluginCtlInfo holds one catalogue row, PluginCtl holds one loaded instance, and
' PluginCtls is the key-indexed set of loaded controls.
Imports System.ComponentModel
Imports PluginIface.PluginCtlIface
Imports PluginIface

Public Class PluginCtlServices
    Implements PluginCtlIface.IPluginHost
    Implements IPluginCtlServices


    Event OnFeedback As IPluginCtlServices.OnFeedbackEventHandler Implements IPluginCtlServices.OnFeedback

    Private _PluginCtlInfos As New PluginCtlInfos
    Public Property PluginCtlInfos As IPluginCtlInfos Implements IPluginCtlServices.PluginCtlInfos
        Get
            Return _PluginCtlInfos
        End Get
        Set(value As IPluginCtlInfos)
            ' The setter casts to the concrete PluginCtlInfos, so any other IPluginCtlInfos
            ' implementation throws an InvalidCastException.
            _PluginCtlInfos = CType(value, PluginCtlInfos)
        End Set
    End Property


    Public Sub FillPluginCtlInfos(lstShow As List(Of Integer)) Implements IPluginCtlServices.FillPluginCtlInfos
        Try
            ' Each call rebuilds the catalogue from scratch. A row qualifies when its Path starts
            ' with PluginCtl, its Show is positive, and its Show bits cover some lstShow entry.
            _PluginCtlInfos.Clear()

            Dim oDsPlugins As New clsDsPlugins
            Dim dt As String
            oDsPlugins.DataLoad()
            For Each dr As DataRow In oDsPlugins.Tables(0).Rows
                dt = dr.Item("Path")
                Dim intShow As Integer = dr.Item("Show")
                If dt.StartsWith("PluginCtl", StringComparison.CurrentCultureIgnoreCase) AndAlso intShow > 0 Then
                    If DualNoInNoOfList(intShow, lstShow) Then
                        Dim objPluginCtlInfo As New PluginCtlInfo(dr)
                        ' Relative stored paths become absolute under the application directory
                        ' before PluginCtlAdd loads them.
                        objPluginCtlInfo.Path = IO.Path.Combine(EvteVik.EvteVik.AppDir, objPluginCtlInfo.Path)
                        PluginCtlInfos.Add(objPluginCtlInfo)
                    End If
                End If
            Next

            oDsPlugins = Nothing

        Catch ex As Exception
            ' Any failure while reading rows is shown to the user, and the catalogue keeps only
            ' the rows added before the failure.
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same bit test as the DLL services: intNo 5 (101) matches entries 1, 4 and 5 but not
    ''' 2, and an empty list gives False.
    ''' </summary>
    Private Function DualNoInNoOfList(intNo As Integer, lstNo As List(Of Integer)) As Boolean
        For Each i As Integer In lstNo
            If (i And intNo) = i Then Return True
        Next
        Return False
    End Function

    Private _PluginCtls As New PluginCtls
    Public Property PluginCtls As IPluginCtls Implements IPluginCtlServices.PluginCtls
        Get
            Return _PluginCtls
        End Get
        Set(value As IPluginCtls)
            _PluginCtls = CType(value, PluginCtls)
        End Set
    End Property
    Public Sub PluginCtlsClose() Implements IPluginCtlServices.PluginCtlsClose
        For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
            ' Each instance is disposed through its own IDispose and then dropped before the
            ' collection is emptied, so a later PluginCtlGet builds a fresh instance.
            kvp.Value.Instance.IDispose()
            kvp.Value.Instance = Nothing
        Next
        _PluginCtls.Clear()
    End Sub


    Public Function PluginCtlGet(key As String) As IPluginCtl Implements IPluginCtlServices.PluginCtlGet
        ' For a key that is neither catalogued nor loaded, nothing is created, and the dictionary
        ' lookup below throws KeyNotFoundException.
        If _PluginCtlInfos.ContainsKey(key) AndAlso Not _PluginCtls.ContainsKey(key) Then PluginCtlAdd(_PluginCtlInfos(key))
        Return _PluginCtls(key)
    End Function

    Public Sub PluginCtlClose(key As String) Implements IPluginCtlServices.PluginCtlClose
        If _PluginCtls.ContainsKey(key) Then
            Dim ctl As PluginCtl = _PluginCtls(key)
            ctl.Instance.IDispose()
            ctl.Instance = Nothing
            _PluginCtls.Remove(key)
        End If
    End Sub

    Private Sub PluginCtlAdd(objPluginCtlInfo As PluginCtlInfo)
        Dim plctl As New PluginCtl
        plctl.Key = objPluginCtlInfo.Key
        plctl.Path = objPluginCtlInfo.Path
        ' The type name is the DLL file name plus .Plugin, so PluginCtlGrid.dll gives
        ' PluginCtlGrid.Plugin. CreateInstanceFrom loads that assembly, and the handle is
        ' unwrapped to the plugin interface.
        Dim pluginTypeFullName As String = $"{IO.Path.GetFileNameWithoutExtension(objPluginCtlInfo.Path)}.Plugin"
        Dim handle As Runtime.Remoting.ObjectHandle = Activator.CreateInstanceFrom(objPluginCtlInfo.Path, pluginTypeFullName)
        plctl.Instance = CType(handle.Unwrap, PluginCtlIface.IPlugin)
        ' Host and Id are set before Initialize, so the plugin already knows its host and its
        ' catalogue key while it initialises with clsGlobal.LayoutSave.
        plctl.Instance.Host = Me
        plctl.Instance.Id = objPluginCtlInfo.Key
        plctl.Instance.Initialize(clsGlobal.LayoutSave)
        PluginCtls.Add(plctl)
        plctl = Nothing
    End Sub

    Public Sub Feedback(sender As Object, e As PluginCtlIface.IPluginEventArgs) Implements PluginCtlIface.IPluginHost.Feedback, IPluginCtlServices.Feedback
        RaiseEvent OnFeedback(sender, e)

    End Sub

    ''' <summary>
    ''' Collects the distinct non-empty DataMember values of the loaded controls, lower-cased and
    ''' compared case-insensitively, so controls bound to Orders and ORDERS give one entry.
    ''' </summary>
    Public ReadOnly Property PluginCtlsDataMembers As List(Of String) Implements IPluginCtlServices.PluginCtlsDataMembers
        Get
            Dim hash As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim dm As String = String.Empty

            For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
                ' The member is looked up by reflection first because the call below is late bound
                ' through CObj and would fail on a control without it.
                If kvp.Value.Instance.MainInterface.GetType.GetProperty("DataMember") IsNot Nothing Then
                    dm = CObj(kvp.Value.Instance.MainInterface).DataMember
                    If dm.Length > 0 Then hash.Add(dm.ToLower)
                End If
            Next

            Return hash.ToList
        End Get
    End Property


    Public Sub PluginCtlsDataExitEditMode() Implements IPluginCtlServices.PluginCtlsDataExitEditMode
        For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
            If kvp.Value.Instance.MainInterface.GetType.GetMethod("DataExitEditMode") IsNot Nothing Then
                CObj(kvp.Value.Instance.MainInterface).DataExitEditMode()
            End If
        Next
    End Sub

    Public Property PluginCtlsDataReadOnly As Boolean Implements IPluginCtlServices.PluginCtlsDataReadOnly
        Get
            ' Reading gives the value of the last control in enumeration order that has
            ' DataReadOnly, or False when no control has it. Writing sets every such control.
            Dim result As Boolean = False
            For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
                If kvp.Value.Instance.MainInterface.GetType.GetProperty("DataReadOnly") IsNot Nothing Then
                    result = CObj(kvp.Value.Instance.MainInterface).DataReadOnly
                End If
            Next
            Return result
        End Get
        Set(value As Boolean)
            For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
                If kvp.Value.Instance.MainInterface.GetType.GetProperty("DataReadOnly") IsNot Nothing Then
                    CObj(kvp.Value.Instance.MainInterface).DataReadOnly = value
                End If
            Next
        End Set
    End Property

    Public Sub PluginCtlsDataUpdate() Implements IPluginCtlServices.PluginCtlsDataUpdate
        For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
            If kvp.Value.Instance.MainInterface.GetType.GetMethod("DataUpdate") IsNot Nothing Then
                CObj(kvp.Value.Instance.MainInterface).DataUpdate()
            End If
        Next
    End Sub

    Public Sub PluginCtlsAfter_DataUpdate() Implements IPluginCtlServices.PluginCtlsAfter_DataUpdate
        For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
            If kvp.Value.Instance.MainInterface.GetType.GetMethod("After_DataUpdate") IsNot Nothing Then
                CObj(kvp.Value.Instance.MainInterface).After_DataUpdate()
            End If
        Next
    End Sub

    Public Property PluginCtlsEventsEnabled As Boolean Implements IPluginCtlServices.PluginCtlsEventsEnabled
        Get
            ' As with DataReadOnly, the last control with EventsEnabled decides the result, and
            ' with no such control the getter returns False.
            Dim result As Boolean = False
            For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
                If kvp.Value.Instance.MainInterface.GetType.GetProperty("EventsEnabled") IsNot Nothing Then
                    result = CObj(kvp.Value.Instance.MainInterface).EventsEnabled
                End If
            Next
            Return result
        End Get
        Set(value As Boolean)
            For Each kvp As KeyValuePair(Of String, PluginCtl) In _PluginCtls
                If kvp.Value.Instance.MainInterface.GetType.GetProperty("EventsEnabled") IsNot Nothing Then
                    CObj(kvp.Value.Instance.MainInterface).EventsEnabled = value
                End If
            Next
        End Set
    End Property
End Class
''' <summary>
''' Holds one catalogue row of a control plugin and owns its Image bitmap, which Dispose releases.
''' </summary>
Public Class PluginCtlInfo
    Implements IDisposable
    Implements IPluginCtlInfo

    Public Sub New()
    End Sub

    Public Sub New(dr As DataRow)
        ' DBNull columns are skipped, which leaves the defaults in place: empty strings, Show 0
        ' and a blank 16x16 image.
        If Not IsDBNull(dr.Item("Key")) Then _Key = dr.Item("Key")
        If Not IsDBNull(dr.Item("Path")) Then _Path = dr.Item("Path")
        If Not IsDBNull(dr.Item("Caption")) Then _Caption = dr.Item("Caption")
        If Not IsDBNull(dr.Item("Show")) Then _Show = dr.Item("Show")
        If Not IsDBNull(dr.Item("Extensions")) Then _Extensions = dr.Item("Extensions")
        If Not IsDBNull(dr.Item("Image")) Then
            Dim img As Bitmap = clsImage.BitmapFromByteArray(dr("Image"))
            ' Property initializers run before this constructor body, so _Image still holds the
            ' default 16x16 bitmap, and it is disposed before the row's image replaces it.
            If _Image IsNot Nothing Then _Image.Dispose()
            _Image = img
        End If
        If Not IsDBNull(dr.Item("Parameter")) Then _Parameter = dr.Item("Parameter")
    End Sub

    Public Property Key As String = "" Implements IPluginCtlInfo.Key
    Public Property Path As String = "" Implements IPluginCtlInfo.Path
    Public Property Caption As String = "" Implements IPluginCtlInfo.Caption
    Private _Show As String = 0
    Public Property Show As Integer Implements IPluginCtlInfo.Show
        Get
            Return _Show
        End Get
        Set(value As Integer)
            _Show = value
        End Set
    End Property
    Public Property Extensions As String = "" Implements IPluginCtlInfo.Extensions
    Public Property Image As Bitmap = New Bitmap(16, 16) Implements IPluginCtlInfo.Image
    Public Property Parameter As String = "" Implements IPluginCtlInfo.Parameter

    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls release the image only once.
        If Not disposedValue Then
            If _Image IsNot Nothing Then _Image.Dispose()
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose, IPluginCtlInfo.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
Public Class PluginCtl
    Implements IPluginCtl
    Public Property Key As String = "" Implements IPluginCtl.Key
    Public Property Instance As PluginCtlIface.IPlugin = Nothing Implements IPluginCtl.Instance
    Public Property Path As String = "" Implements IPluginCtl.Path
End Class
''' <summary>
''' Key-indexed set of loaded controls. The serialization constructor and GetObjectData pass
''' straight through to Dictionary so the type stays serializable.
''' </summary>
<Serializable>
Public Class PluginCtls
    Inherits Dictionary(Of String, PluginCtl)
    Implements IPluginCtls

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext) Implements IPluginCtls.GetObjectData
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overloads Sub Add(pluginCtl As IPluginCtl) Implements IPluginCtls.Add
        ' A duplicate key is ignored without an error, so the first control added under a key
        ' stays in place.
        If Not ContainsKey(pluginCtl.Key) Then
            MyBase.Add(pluginCtl.Key, pluginCtl)
        End If
    End Sub

    Public Function Count() As Integer Implements IPluginCtls.Count
        Return MyBase.Count
    End Function

End Class
