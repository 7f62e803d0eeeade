' Holds the plugin's data-connection list, filter-value list and UID base URI, and moves them to
' and from a MelneNorSettings store passed to the constructor. The constructor loads at once, so a
' new instance starts with the stored values and no pending changes. Property setters raise a
' changed flag that HasChanges reports, and both LoadSettings and SaveSettings reset it.
' SaveSettings writes all three keys and then calls Save on the store. The shared SettingsDefault
' adds a missing UID base URI key to a store, and the attributes on each property control how a
' property grid shows, groups and edits it.
Option Strict Off
Option Explicit On
Imports GalbeVex
Imports System.ComponentModel
Imports SettingsIface

''' <summary>
''' Settings object for the plugin
''' </summary>
<Serializable()> _
<DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

#Region " Variables"
    ''' <summary>
    ''' Set only by a property setter that receives a different value, and cleared after a
    ''' successful load or save, so HasChanges reports whether there are unsaved edits.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' NonSerialized leaves the store out when this object is serialized. Only the constructor
    ''' assigns it.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    Private _lstDcs As New ObjectModel.ObservableCollection(Of BrariTro.BrariTroCls)
    Private _lstFilterValues As New ObjectModel.ObservableCollection(Of String)
    Private _UidBaseUri As String
#End Region

#Region " Constructor..."
    ''' <summary>
    ''' LoadSettings runs immediately and reads from this store. Any failure is shown in a message
    ''' box instead of being thrown, so construction always completes.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub
#End Region

#Region " Properties..."

    ''' <summary>
    ''' Filepath to applications settings
    ''' </summary>
    <DisplayName("AllUsersSettingsPath"), _
    Description("AllUsersSettingsPath"), _
    Category("General"), _
    LocalizedDisplayModeAttribute("101"), _
    [ReadOnly](False), Browsable(True)> _
    Public ReadOnly Property AllUsersSettingsPath() As String
        Get
            ' The path is read from the store on every call, so this property has no setter and
            ' never touches the changed flag.
            Return _MelneNorSettings.Path
        End Get
    End Property

    ''' <summary>
    ''' Get/Set list of data connections
    ''' </summary>
    <DisplayName("lstDcs"), _
    Description("lstDcs"), _
    Category("List"), _
    Editor(GetType(BrariTro.LocalizedDcCollectionEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    LocalizedDisplayModeAttribute("301"), _
    [ReadOnly](True), Browsable(True)> _
    Public Property lstDcs() As ObjectModel.ObservableCollection(Of BrariTro.BrariTroCls)
        Get
            Return _lstDcs
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of BrariTro.BrariTroCls))
            ' ObservableCollection does not override Equals, so this compares references.
            ' Assigning the same instance is ignored, while a different instance with identical
            ' items counts as a change. Adding or removing items through the getter never sets the
            ' flag.
            If _lstDcs.Equals(value) Then Exit Property
            _lstDcs = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Get/Set list of filter values
    ''' </summary>
    <DisplayName("lstFilterValues"), _
    Description("lstFilterValues"), _
    Category("List"), _
    LocalizedDisplayModeAttribute("302"), _
    [ReadOnly](True), Browsable(True)> _
    Public Property lstFilterValues() As ObjectModel.ObservableCollection(Of String)
        Get
            Return _lstFilterValues
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of String))
            ' Uses the same reference comparison as lstDcs.
            If _lstFilterValues.Equals(value) Then Exit Property
            _lstFilterValues = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Uid-Base URI
    ''' </summary>
    <DisplayName("UidBaseUri"), _
    Description("UidBaseUri"), _
    Category("UID"), _
    LocalizedDisplayModeAttribute("301"), _
    [ReadOnly](False), Browsable(True)> _
    Public Property UidBaseUri() As String
        Get
            Return _UidBaseUri
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so switching between those two
            ' values is not recorded as a change.
            If _UidBaseUri = value Then Exit Property
            _UidBaseUri = value
            _SettingsChanged = True
        End Set
    End Property

#End Region

#Region " ISettings..."
    ''' <summary>
    ''' Only when true settings could be saved
    ''' </summary>
    ''' <returns>True, when dialog OK button available</returns>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return (_SettingsChanged)
    End Function

    ''' <summary>
    ''' Load settings
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                Dim value1 As Object
                ' Clears and refills the existing instance rather than replacing it, so
                ' anything already bound to this collection stays attached. The items are copied
                ' first, since the store may hold this very collection (SaveSettings puts it there).
                Dim lstStored As New System.Collections.Generic.List(Of Object)
                For Each value1 In .Item("lstDcs", New ObjectModel.ObservableCollection(Of BrariTro.BrariTroCls))
                    lstStored.Add(value1)
                Next
                _lstDcs.Clear()
                For Each value1 In lstStored
                    _lstDcs.Add(value1)
                Next
                Dim value2 As Object
                ' lstStored is reused for the second list. Clearing it here keeps the
                ' data-connection items from being added to the filter values.
                lstStored.Clear()
                For Each value2 In .Item("lstFilterValues", New ObjectModel.ObservableCollection(Of String))
                    lstStored.Add(value2)
                Next
                _lstFilterValues.Clear()
                For Each value2 In lstStored
                    _lstFilterValues.Add(value2)
                Next
                ' Assigns the field directly instead of going through the setter, so loading is
                ' not counted as a change.
                _UidBaseUri = .Item("UidBaseUri", "")

            End With
            ' This line is reached only if every read succeeded. After an exception the flag keeps
            ' its old value, and _lstDcs may already hold the new items while the filter list does
            ' not.
            _SettingsChanged = False
        Catch ex As Exception
            ' Errors are shown to the user and swallowed, so no caller, the constructor included,
            ' receives an exception.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Save settings
    ''' </summary>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                .Item("lstDcs") = _lstDcs

                .Item("lstFilterValues") = _lstFilterValues

                .Item("UidBaseUri") = _UidBaseUri

                ' Save is called only after all three keys have been assigned. If any step throws,
                ' the changed flag stays set and HasChanges still reports the edits.
                .Save()

            End With
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region " IDisposable..."
    ''' <summary>
    ''' Set on the first Dispose call. Later calls find it True and skip the body.
    ''' </summary>
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Den verwalteten Zustand (verwaltete Objekte) entsorgen.
            End If


        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean), wo der Bereinigungscode steht, Bereinigungscode ein.
        Dispose(True)
        ' Tells the runtime that no finalizer needs to run for this instance.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " shared settings methods..."
    ''' <summary>
    ''' Adds a UidBaseUri value only when the key is absent, so a stored value, even an empty one,
    ''' is left as it is. The store is not saved here, and nothing in this class calls this method.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim strKey As String = ""

            strKey = "UidBaseUri"
            If Not objSt.ContainsKey(strKey) Then
                objSt.Item(strKey) = "https://dev-integration.example/Integration_API/rest/CodeService/GetCode"
            End If


        Catch ex As Exception
            ' Only the message text is shown here, whereas LoadSettings and SaveSettings show the
            ' full exception.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
