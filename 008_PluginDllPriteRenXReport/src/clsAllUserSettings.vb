Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' All-user settings of the report: the databases, filters, sort order and report columns.
''' </summary>
<Serializable(), DefaultPropertyAttribute("lstDcs")>
Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

    ''' <summary>
    ''' The flag is set only by the four property setters, that is, when a whole list is replaced.
    ''' Adding to or removing from a list leaves it False.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' This field is kept out of serialization, so a deserialized copy has no store. Only the
    ''' constructor sets it.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' The four lists are created here, and LoadSettings refills them in place, so references
    ''' handed out by the getters stay valid across a reload.
    ''' </summary>
    Private _lstDcs As New ObservableCollection(Of BrariTro.BrariTroCls)
    Private _lstFilterValues As New ObservableCollection(Of String)
    Private _lstOrderBy As New ObservableCollection(Of String)
    Private _lstReportColumns As New ObservableCollection(Of String)

    ''' <summary>
    ''' Because the constructor loads at once, a new object starts with the stored lists and with
    ''' HasChanges False.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

    ''' <summary>
    ''' The Editor attribute makes a PropertyGrid open the given collection editor for this list.
    ''' </summary>
    <DisplayName("lstDcs"), Description("lstDcs"), CategoryAttribute("List")>
    <Editor(GetType(BrariTro.LocalizedDcCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property lstDcs() As ObservableCollection(Of BrariTro.BrariTroCls)
        Get
            Return _lstDcs
        End Get
        Set(ByVal Value As ObservableCollection(Of BrariTro.BrariTroCls))
            ' The setter swaps the instance. LoadSettings then refills the new collection, and the
            ' old one is no longer updated.
            _lstDcs = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("lstFilterValues"), Description("lstFilterValues"), CategoryAttribute("List")>
    Public Property lstFilterValues() As ObservableCollection(Of String)
        Get
            Return _lstFilterValues
        End Get
        Set(ByVal Value As ObservableCollection(Of String))
            _lstFilterValues = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("lstOrderBy"), Description("lstOrderBy"), CategoryAttribute("List")>
    Public Property lstOrderBy() As ObservableCollection(Of String)
        Get
            Return _lstOrderBy
        End Get
        Set(ByVal Value As ObservableCollection(Of String))
            _lstOrderBy = Value
            _SettingsChanged = True
        End Set
    End Property

    <DisplayName("lstReportColumns"), Description("lstReportColumns"), CategoryAttribute("List")>
    Public Property lstReportColumns() As ObservableCollection(Of String)
        Get
            Return _lstReportColumns
        End Get
        Set(ByVal Value As ObservableCollection(Of String))
            _lstReportColumns = Value
            _SettingsChanged = True
        End Set
    End Property

    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function

    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                ' The items are copied before each Clear, since the store may hold this very
                ' collection (SaveSettings puts it there).
                Dim lstStored As New System.Collections.Generic.List(Of Object)
                ' Suppose the stored list is this same collection and holds three items. Clear
                ' would then leave nothing to add back, but the snapshot keeps all three.
                For Each i As Object In .Item("lstDcs", New ObservableCollection(Of BrariTro.BrariTroCls))
                    lstStored.Add(i)
                Next
                _lstDcs.Clear()
                For Each i As Object In lstStored
                    ' Items arrive as Object and are converted on Add. An item of the wrong type
                    ' throws, and the Catch reports it. The lists after the failing one stay as
                    ' they were, while the failing one is left cleared and partly filled.
                    _lstDcs.Add(i)
                Next
                lstStored.Clear()
                For Each i As Object In .Item("lstFilterValues", New ObservableCollection(Of String))
                    lstStored.Add(i)
                Next
                _lstFilterValues.Clear()
                For Each i As Object In lstStored
                    _lstFilterValues.Add(i)
                Next
                lstStored.Clear()
                For Each i As Object In .Item("lstOrderBy", New ObservableCollection(Of String))
                    lstStored.Add(i)
                Next
                _lstOrderBy.Clear()
                For Each i As Object In lstStored
                    _lstOrderBy.Add(i)
                Next
                lstStored.Clear()
                For Each i As Object In .Item("lstReportColumns", New ObservableCollection(Of String))
                    lstStored.Add(i)
                Next
                _lstReportColumns.Clear()
                For Each i As Object In lstStored
                    _lstReportColumns.Add(i)
                Next
            End With
            ' This line is reached only when all four lists have loaded, so a failed load leaves
            ' the flag as it was.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                ' The store receives the live collections themselves, not snapshots taken here.
                .Item("lstDcs") = _lstDcs
                .Item("lstFilterValues") = _lstFilterValues
                .Item("lstOrderBy") = _lstOrderBy
                .Item("lstReportColumns") = _lstReportColumns
                .Save()
                ' The flag is cleared only after Save returns, so a failed save keeps HasChanges
                ' True if it was True.
                _SettingsChanged = False
            End With
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the caller cannot tell a failed save from a
            ' successful one.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Nothing is released here; this only stops finalization of this object.
        GC.SuppressFinalize(Me)
    End Sub
End Class
