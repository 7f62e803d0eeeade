' Holds a set of options (three observable lists, a zip subfolder name, four tool switches and two
' duplicate-related strings) and mirrors them to and from a MelneNorSettings store, using keys
' equal to the property names. The constructor takes the store and loads from it at once, so a new
' instance matches the store and reports no changes. Each setter raises one shared dirty flag only
' when the value really differs. HasChanges reads that flag, and LoadSettings and SaveSettings
' clear it. The shared SettingsDefault seeds missing keys in a store without needing an instance.
' The component-model attributes control how a property grid groups, names and edits each value.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports MelneNorSettings
''' <summary>
''' Klasse für Settings
''' </summary>
<Serializable(), DefaultPropertyAttribute("MySetting")>
Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

    ''' <summary>
    ''' Dirty flag shared by every setter. It is cleared only when a whole load succeeds or Save
    ''' returns, so it stays True after a failed save.
    ''' </summary>
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' Backing store for every read and write. It is excluded from serialization, so only an
    ''' instance built through the constructor has one.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' LoadSettings refills these same list instances in place instead of replacing them, so
    ''' references already handed out by the getters stay current after a reload.
    ''' </summary>
    Private _lstDcs As New System.Collections.ObjectModel.ObservableCollection(Of BrariTro.BrariTroCls)
    Private _lstFilterValues As New System.Collections.ObjectModel.ObservableCollection(Of String)
    Private _lstOrderBy As New System.Collections.ObjectModel.ObservableCollection(Of String)
    Private _ZipVersionSubDir As String
    Private _ToolRowsEdit As Boolean
    Private _ToolDeleteFromDb As Boolean
    Private _ToolFileRemove As Boolean
    Private _AllowDragFile As Boolean
    Private _DuplicateExts As String
    Private _DuplicateSubDirsSort As String
    ''' <summary>
    ''' Loading here is what makes the flag start False. If the store is Nothing, the load fails
    ''' inside its Try and only a message box appears.
    ''' </summary>
    Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub
    <DisplayName("AllUsersSettingsPath"), Description("AllUsersSettingsPath"), CategoryAttribute("General")>
    <GalbeVex.LocalizedDisplayModeAttribute("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath() As String

        Get
            ' Read from the store on every call; nothing is cached in this class.
            Return _MelneNorSettings.Path
        End Get

    End Property
    <DisplayName("lstDcs"), Description("lstDcs"), CategoryAttribute("List")>
    <Editor(GetType(BrariTro.LocalizedDcCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <GalbeVex.LocalizedDisplayModeAttribute("301")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public Property lstDcs() As ObservableCollection(Of BrariTro.BrariTroCls)
        Get
            Return _lstDcs
        End Get

        Set(ByVal Value As ObservableCollection(Of BrariTro.BrariTroCls))
            ' Collection(Of T) does not override Equals, so this is a reference check. Assigning a
            ' different collection with identical items still counts as a change, while adding or
            ' removing items through the returned collection never sets the flag.
            If _lstDcs.Equals(Value) = False Then
                _lstDcs = Value
                _SettingsChanged = True
            End If
        End Set

    End Property
    <DisplayName("lstFilterValues"), Description("lstFilterValues"), CategoryAttribute("List")>
    <GalbeVex.LocalizedDisplayModeAttribute("302")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public Property lstFilterValues() As ObservableCollection(Of String)
        Get
            Return _lstFilterValues
        End Get

        Set(ByVal Value As ObservableCollection(Of String))
            ' Same reference comparison as for lstDcs.
            If _lstFilterValues.Equals(Value) = False Then
                _lstFilterValues = Value
                _SettingsChanged = True
            End If
        End Set

    End Property
    <DisplayName("lstOrderBy"), Description("lstOrderBy"), CategoryAttribute("List")>
    <GalbeVex.LocalizedDisplayModeAttribute("303")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public Property lstOrderBy() As ObservableCollection(Of String)
        Get
            Return _lstOrderBy
        End Get

        Set(ByVal Value As ObservableCollection(Of String))
            If _lstOrderBy.Equals(Value) = False Then
                _lstOrderBy = Value
                _SettingsChanged = True
            End If
        End Set

    End Property
    <DisplayName("ZipVersionSubDir"), Description("ZipVersionSubDir"), CategoryAttribute("ZipFile")>
    <GalbeVex.LocalizedDisplayModeAttribute("401")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ZipVersionSubDir() As String
        Get
            Return _ZipVersionSubDir
        End Get

        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal. Assigning "" while the field is
            ' still Nothing therefore leaves the flag False; the same holds for the other string
            ' setters.
            If _ZipVersionSubDir <> Value Then
                _ZipVersionSubDir = Value
                _SettingsChanged = True
            End If
        End Set

    End Property

    <DisplayName("ToolRowsEdit"), Description("ToolRowsEdit"), CategoryAttribute("Tools")>
    <GalbeVex.LocalizedDisplayModeAttribute("501")>
    <[ReadOnly](False)>
    <Browsable(True)> <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property ToolRowsEdit() As Boolean
        Get
            Return _ToolRowsEdit
        End Get
        Set(ByVal Value As Boolean)
            If _ToolRowsEdit <> Value Then
                _ToolRowsEdit = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("ToolDeleteFromDb"), Description("ToolDeleteFromDb"), CategoryAttribute("Tools")>
    <GalbeVex.LocalizedDisplayModeAttribute("502")>
    <[ReadOnly](False)>
    <Browsable(True)> <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property ToolDeleteFromDb() As Boolean
        Get
            Return _ToolDeleteFromDb
        End Get
        Set(ByVal Value As Boolean)
            If _ToolDeleteFromDb <> Value Then
                _ToolDeleteFromDb = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("ToolFileRemove"), Description("ToolFileRemove"), CategoryAttribute("Tools")>
    <GalbeVex.LocalizedDisplayModeAttribute("503")>
    <[ReadOnly](False)>
    <Browsable(True)> <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property ToolFileRemove() As Boolean
        Get
            Return _ToolFileRemove
        End Get
        Set(ByVal Value As Boolean)
            If _ToolFileRemove <> Value Then
                _ToolFileRemove = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("AllowDragFile"), Description("AllowDragFile"), CategoryAttribute("Tools")>
    <GalbeVex.LocalizedDisplayModeAttribute("504")>
    <[ReadOnly](False)>
    <Browsable(True)> <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))>
    Public Property AllowDragFile() As Boolean
        Get
            Return _AllowDragFile
        End Get
        Set(ByVal Value As Boolean)
            If _AllowDragFile <> Value Then
                _AllowDragFile = Value
                _SettingsChanged = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' These two setters compare and set the change flag when the value changes. SaveSettings
    ''' still writes their values.
    ''' </summary>
    <DisplayName("Dateierweiterungen"), Description("Auflistung der Dateierweiterungen."), CategoryAttribute("Duplikate")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(GalbeVex.LocalizedStrArrayEditor), GetType(Drawing.Design.UITypeEditor))>
    Public Property DuplicateExts() As String
        Get
            Return _DuplicateExts
        End Get
        Set(ByVal Value As String)
            If _DuplicateExts <> Value Then
                _DuplicateExts = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("Unterordnersortierung"), Description("Sortierung der Unterordner."), CategoryAttribute("Duplikate")>
    <GalbeVex.LocalizedDisplayModeAttribute("602")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(GalbeVex.LocalizedStrArrayEditor), GetType(Drawing.Design.UITypeEditor))>
    Public Property DuplicateSubDirsSort() As String
        Get
            Return _DuplicateSubDirsSort
        End Get
        Set(ByVal Value As String)
            If _DuplicateSubDirsSort <> Value Then
                _DuplicateSubDirsSort = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' True once any setter has stored a differing value since the last successful load or save.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function
    ''' <summary>
    ''' Settings laden
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                'Config laden

                ' The items are copied before each Clear, since the store may hold this very
                ' collection (SaveSettings puts it there).
                Dim lstStored As New System.Collections.Generic.List(Of Object)
                ' An empty collection is passed as the default argument with the key, matching how
                ' the scalar reads pass "" or False.
                For Each i As Object In .Item("lstDcs", New ObservableCollection(Of BrariTro.BrariTroCls))
                    lstStored.Add(i)
                Next
                _lstDcs.Clear()
                For Each i As Object In lstStored
                    ' Items are added as Object, so each stored item must convert to the list's
                    ' element type. Otherwise the load stops here and the error is shown.
                    _lstDcs.Add(i)
                Next

                ' The buffer is reused for each list; clearing it keeps the previous list's items
                ' out.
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

                ' Scalars go straight into the fields and bypass the setters, so loading never
                ' raises the flag. A value CType cannot convert aborts the rest of the load and
                ' leaves the later fields at their previous values.
                _ZipVersionSubDir = CType(.Item("ZipVersionSubDir", ""), String)
                _ToolRowsEdit = CType(.Item("ToolRowsEdit", False), Boolean)
                _ToolDeleteFromDb = CType(.Item("ToolDeleteFromDb", False), Boolean)
                _ToolFileRemove = CType(.Item("ToolFileRemove", False), Boolean)
                _AllowDragFile = CType(.Item("AllowDragFile", False), Boolean)

                _DuplicateExts = CType(.Item("DuplicateExts", ""), String)
                _DuplicateSubDirsSort = CType(.Item("DuplicateSubDirsSort", ""), String)


            End With
            ' Reached only when every read succeeded; after a partial load the flag keeps its old
            ' value.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub


    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                ' Each key written here must match the key LoadSettings reads. Renaming only one
                ' side means that value falls back to its default on the next load.
                .Item("lstDcs") = _lstDcs
                .Item("lstFilterValues") = _lstFilterValues
                .Item("lstOrderBy") = _lstOrderBy

                .Item("ZipVersionSubDir") = _ZipVersionSubDir
                .Item("ToolRowsEdit") = _ToolRowsEdit
                .Item("ToolDeleteFromDb") = _ToolDeleteFromDb
                .Item("ToolFileRemove") = _ToolFileRemove
                .Item("AllowDragFile") = _AllowDragFile
                .Item("DuplicateExts") = _DuplicateExts
                .Item("DuplicateSubDirsSort") = _DuplicateSubDirsSort
                ' If Save throws, the next line is skipped, so HasChanges keeps reporting pending
                ' changes.
                .Save()
                _SettingsChanged = False
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic fügt diesen Code hinzu, um das Verwerfen richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Shared, so it can prepare a store before any instance exists. It writes only absent keys and
    ''' leaves existing values untouched. It seeds the six scalar keys other than ZipVersionSubDir;
    ''' that key and the three lists rely on the defaults LoadSettings passes.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            With objSt
                Dim strT As String = ""


                strT = "ToolRowsEdit"
                If .ContainsKey(strT) = False Then
                    .Item(strT) = False
                End If
                strT = "ToolDeleteFromDb"
                If .ContainsKey(strT) = False Then
                    .Item(strT) = False
                End If
                strT = "ToolFileRemove"
                If .ContainsKey(strT) = False Then
                    .Item(strT) = False
                End If
                strT = "AllowDragFile"
                If .ContainsKey(strT) = False Then
                    .Item(strT) = False
                End If
                strT = "DuplicateExts"
                If .ContainsKey(strT) = False Then
                    .Item(strT) = ""
                End If
                strT = "DuplicateSubDirsSort"
                If .ContainsKey(strT) = False Then
                    .Item(strT) = ""
                End If
            End With

        Catch ex As Exception
            ' Shows only the message text, where the other handlers show the full exception.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub
End Class
