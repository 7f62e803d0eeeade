' Holds the plugin's all-user settings as typed fields that a PropertyGrid edits through the
' component-model attributes on each property. The shared SettingsDefault first adds any missing
' key to a MelneNorSettings store. The constructor then hands that store to LoadSettings, which
' converts each stored value into its field. Every setter compares the new value with its field
' and raises one shared dirty flag only on a real change; HasChanges reports that flag.
' SaveSettings writes every field back under the same key names and calls the store's Save, so the
' key strings in SettingsDefault, LoadSettings and SaveSettings must stay identical.
Imports SettingsIface

Imports GalbeVex
Imports MelneNorSettings
Imports System.Xml
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization


''' <summary>
''' Settings object shown in a property grid and backed by a MelneNorSettings store. Values are copied
''' into fields by LoadSettings and written back only by SaveSettings. Edits in between live only in
''' this object.
''' </summary>
<Serializable()>
<DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject 'http://www.codeproject.com/Articles/10206/Localization-of-a-PropertyGrid-Part
    Implements ISettings
    Implements IDisposable
    '----------------------------- Enum -----------------------------
    Public Enum enumWordCreateDateMode
        ''' <summary>
        ''' XmlEnum gives each member its number as XML text, so XmlSerializer writes "0", "1" or
        ''' "2" instead of the member name. LoadSettings also maps stored numbers straight onto
        ''' these members, so renumbering them changes the meaning of every store and XML file
        ''' already written.
        ''' </summary>
        <XmlEnum("0"), Description("Date_CopyRow")> Date_CopyRow = 0
        <XmlEnum("1"), Description("Date_Ini_File_CopyRow")> Date_Ini_File_CopyRow = 1
        <XmlEnum("2"), Description("Date_File_CopyRow")> Date_File_CopyRow = 2
    End Enum

    ''' <summary>
    ''' Dirty flag shared by every setter. It becomes True only when a setter sees a value different
    ''' from its field. LoadSettings resets it after a complete read, and SaveSettings resets it
    ''' once the store's Save has returned.
    ''' </summary>
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' Marked NonSerialized, so a copy made by binary serialization keeps the field values but has
    ''' Nothing here. On such a copy AllUsersSettingsPath, LoadSettings and SaveSettings would all
    ''' dereference Nothing, and no member of this class can supply a store after construction.
    ''' </summary>
    <NonSerialized()>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    'Default-Settings
    Private _WordClass As String
    Private _WordCreateDateMode As enumWordCreateDateMode
    Private _WordDelete As Boolean
    Private _WordReadOnly As Boolean
    Private _WordReferenceFilename As String
    Private _WordSpsFile As String
    Private _WordTemplate As String
    Private _WordTempFolder As String
    Private _ExcelClass As String
    Private _ExcelDelimiter As String
    Private _ExcelFilter1 As String
    Private _ExcelFilter2 As String
    Private _ExcelFolder As String
    Private _ExcelRow As Integer
    Private _ExcelTemplate As String
    Private _ExcelWorkbookClose As Boolean
    Private _Print1File As String
    Private _Print1Template As String
    Private _Print2File As String
    Private _Print2Template As String
    Private _MergeDocsFilter As String
    Private _MergeDocsWinStyle As ProcessWindowStyle
    Private _MachineFilter As String
    Private _MachineInitDir As String
    Private _MachineDefaultDatFileExtension As String
    Private _MachineDefaultDncCall As String
    Private _MachineDefaultMachine As String
    Private _MachineDefaultMachineExtra03 As String
    Private _MachineDefaultNcDirectory As String
    Private _MachineDefaultNcExportDirectory As String
    Private _MachineDefaultNcExportFileExtensions As String
    Private _MachineDefaultNcFileExtension As String
    Private _MachineDefaultPepsCall As String
    Private _MachineDefaultPepsDirectory As String
    Private _MachineDefaultPepsFileExtension As String
    ''' <summary>
    ''' Created once here and then reused: LoadSettings clears and refills this same instance rather
    ''' than replacing it, so anything bound to it keeps getting its change events. Only the
    ''' DescriptionLst setter swaps in a different instance.
    ''' </summary>
    Private _DescriptionLst As ObservableCollection(Of String) = New ObservableCollection(Of String)
    ''' <summary>
    ''' Only Dispose(Boolean) writes this, and no other member reads it, so LoadSettings and
    ''' SaveSettings still run after Dispose.
    ''' </summary>
    Private disposedValue As Boolean

    ''' <summary>
    ''' Loads immediately, so the store must already hold every key read in LoadSettings.
    ''' SettingsDefault fills exactly those keys. With a Nothing store the load fails inside its Try,
    ''' shows a message box and passes the exception on to the caller.
    ''' </summary>
    Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        ' The store is kept by reference and used for every later load, save and Path read.
        ' Nothing in this class disposes it, so it stays the caller's to release.
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub


    ''' <summary>
    ''' Reads the store's Path on every call instead of caching it. It has no field, is not part of
    ''' LoadSettings or SaveSettings and never touches the dirty flag.
    ''' </summary>
    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <Category("General")>
    <LocalizedDisplayMode("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property


    <DisplayName("WordClass")>
    <Description("WordClass")>
    <Category("Word")>
    <LocalizedDisplayMode("201")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property WordClass As String
        Get
            Return _WordClass
        End Get
        Set
            ' Every string property uses this test. Visual Basic's string <> treats Nothing and ""
            ' as equal, so assigning "" to a field that holds Nothing (or the reverse) leaves the
            ' field as it was and does not set the dirty flag.
            If _WordClass <> Value Then
                _WordClass = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("WordCreateDate")>
    <Description("WordCreateDate")>
    <Category("Word")>
    <LocalizedDisplayMode("202")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property WordCreateDateMode As enumWordCreateDateMode
        Get
            Return _WordCreateDateMode
        End Get
        Set
            ' Compares enum values, so picking the entry that is already selected leaves the dirty
            ' flag untouched. A value outside 0 to 2 is still accepted, because an enum variable
            ' can hold any Integer.
            If _WordCreateDateMode <> Value Then
                _WordCreateDateMode = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property

    <DisplayName("WordDelete")>
    <Description("WordDelete")>
    <Category("Word")>
    <LocalizedDisplayMode("203")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property WordDelete As Boolean
        Get
            Return _WordDelete
        End Get
        Set
            ' The Boolean setters use the same change test. Toggling a value twice returns the
            ' field to its loaded value, but the flag stays True, because nothing resets it except
            ' a load or a save.
            If _WordDelete <> Value Then
                _WordDelete = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property
    <DisplayName("WordReadOnly")>
    <Description("WordReadOnly")>
    <Category("Word")>
    <LocalizedDisplayMode("204")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property WordReadOnly As Boolean
        Get
            Return _WordReadOnly
        End Get
        Set
            If _WordReadOnly <> Value Then
                _WordReadOnly = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property
    <DisplayName("WordReferenceFilename")>
    <Description("WordReferenceFilename")>
    <Category("Word")>
    <LocalizedDisplayMode("205")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property WordReferenceFilename As String
        Get
            Return _WordReferenceFilename
        End Get
        Set
            If _WordReferenceFilename <> Value Then
                _WordReferenceFilename = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The editor pair attaches LocalizedFileNameEditor with a filter in file-dialog form: display
    ''' text, then "|", then the pattern. The setter itself accepts any string, whether or not it
    ''' matches that filter or names an existing file.
    ''' </summary>
    <DisplayName("WordSpsFile")>
    <Description("WordSpsFile")>
    <Category("Word")>
    <LocalizedDisplayMode("206")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Txt Files (*.txt)|*.txt", 0, True)>
    Public Property WordSpsFile As String
        Get
            Return _WordSpsFile
        End Get
        Set
            If _WordSpsFile <> Value Then
                _WordSpsFile = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("WordTemplate")>
    <Description("WordTemplate")>
    <Category("Word")>
    <LocalizedDisplayMode("207")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Dot,Dotx Files (*.dot,*.dotx)|*.dot,*.dotx", 0, True)>
    Public Property WordTemplate As String
        Get
            Return _WordTemplate
        End Get
        Set
            If _WordTemplate <> Value Then
                _WordTemplate = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("WordTempFolder")>
    <Description("WordTempFolder")>
    <Category("Word")>
    <LocalizedDisplayMode("208")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Dot,Dotx Files (*.dot,*.dotx)|*.dot,*.dotx", 0, True)>
    Public Property WordTempFolder As String
        Get
            Return _WordTempFolder
        End Get
        Set
            If _WordTempFolder <> Value Then
                _WordTempFolder = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("ExcelClass")>
    <Description("ExcelClass")>
    <Category("Excel")>
    <LocalizedDisplayMode("301")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ExcelClass As String
        Get
            Return _ExcelClass
        End Get
        Set
            If _ExcelClass <> Value Then
                _ExcelClass = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("ExcelDelimiter")>
    <Description("ExcelDelimiter")>
    <Category("Excel")>
    <LocalizedDisplayMode("302")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ExcelDelimiter As String
        Get
            Return _ExcelDelimiter
        End Get
        Set
            ' Any string is accepted here, including an empty one or several characters;
            ' SettingsDefault seeds "-".
            If _ExcelDelimiter <> Value Then
                _ExcelDelimiter = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' ExcelFilter1 and ExcelFilter2 hold whole filter strings as text, in the same display|pattern
    ''' form as the editor filters above. They are plain strings to the grid and get no editor.
    ''' </summary>
    <DisplayName("ExcelFilter1")>
    <Description("ExcelFilter1")>
    <Category("Excel")>
    <LocalizedDisplayMode("303")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ExcelFilter1 As String
        Get
            Return _ExcelFilter1
        End Get
        Set
            If _ExcelFilter1 <> Value Then
                _ExcelFilter1 = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("ExcelFilter2")>
    <Description("ExcelFilter2")>
    <Category("Excel")>
    <LocalizedDisplayMode("304")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ExcelFilter2 As String
        Get
            Return _ExcelFilter2
        End Get
        Set
            If _ExcelFilter2 <> Value Then
                _ExcelFilter2 = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses the folder editor rather than the file editor. As with every path property here, the
    ''' text is stored unchecked and need not exist.
    ''' </summary>
    <DisplayName("ExcelFolder")>
    <Description("ExcelFolder")>
    <Category("Excel")>
    <LocalizedDisplayMode("305")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ExcelFolder As String
        Get
            Return _ExcelFolder
        End Get
        Set
            If _ExcelFolder <> Value Then
                _ExcelFolder = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Plain Integer with no range check in the setter or in LoadSettings, so 0 or a negative row
    ''' is kept exactly as entered or stored. SettingsDefault seeds 9.
    ''' </summary>
    <DisplayName("ExcelRow")>
    <Description("ExcelRow")>
    <Category("Excel")>
    <LocalizedDisplayMode("306")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ExcelRow As Integer
        Get
            Return _ExcelRow
        End Get
        Set
            If _ExcelRow <> Value Then
                _ExcelRow = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property

    <DisplayName("ExcelTemplate")>
    <Description("ExcelTemplate")>
    <Category("Excel")>
    <LocalizedDisplayMode("307")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Dot,Dotx Files (*.dot,*.dotx)|*.dot,*.dotx", 0, True)>
    Public Property ExcelTemplate As String
        Get
            Return _ExcelTemplate
        End Get
        Set
            If _ExcelTemplate <> Value Then
                _ExcelTemplate = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ExcelWorkbookClose")>
    <Description("ExcelWorkbookClose")>
    <Category("Excel")>
    <LocalizedDisplayMode("308")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property ExcelWorkbookClose As Boolean
        Get
            Return _ExcelWorkbookClose
        End Get
        Set
            If _ExcelWorkbookClose <> Value Then
                _ExcelWorkbookClose = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property

    ''' <summary>
    ''' Print1 and Print2 each pair an output file (doc/docx filter) with a template (dot/dotx
    ''' filter). The four values are separate keys and are loaded and saved independently.
    ''' </summary>
    <DisplayName("Print1File")>
    <Description("Print1File")>
    <Category("Print1")>
    <LocalizedDisplayMode("221")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Doc,Docx Files (*.doc,*.docx)|*.doc,*.docx", 0, True)>
    Public Property Print1File As String
        Get
            Return _Print1File
        End Get
        Set
            If _Print1File <> Value Then
                _Print1File = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("Print1Template")>
    <Description("Print1Template")>
    <Category("Print1")>
    <LocalizedDisplayMode("222")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Dot,Dotx Files (*.dot,*.dotx)|*.dot,*.dotx", 0, True)>
    Public Property Print1Template As String
        Get
            Return _Print1Template
        End Get
        Set
            If _Print1Template <> Value Then
                _Print1Template = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("Print2File")>
    <Description("Print2File")>
    <Category("Print2")>
    <LocalizedDisplayMode("231")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Doc,Docx Files (*.doc,*.docx)|*.doc,*.docx", 0, True)>
    Public Property Print2File As String
        Get
            Return _Print2File
        End Get
        Set
            If _Print2File <> Value Then
                _Print2File = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("Print2Template")>
    <Description("Print2Template")>
    <Category("Print2")>
    <LocalizedDisplayMode("232")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedFileNameEditorAttribute("Dot,Dotx Files (*.dot,*.dotx)|*.dot,*.dotx", 0, True)>
    Public Property Print2Template As String
        Get
            Return _Print2Template
        End Get
        Set
            If _Print2Template <> Value Then
                _Print2Template = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MergeDocsFilter")>
    <Description("MergeDocsFilter")>
    <Category("MergeDocs")>
    <LocalizedDisplayMode("241")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MergeDocsFilter As String
        Get
            Return _MergeDocsFilter
        End Get
        Set
            If _MergeDocsFilter <> Value Then
                _MergeDocsFilter = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property

    ''' <summary>
    ''' No TypeConverter attribute is given here, so the grid uses the standard enum converter and
    ''' lists the ProcessWindowStyle member names as they stand.
    ''' </summary>
    <DisplayName("MergeDocsWinStyle")>
    <Description("MergeDocsWinStyle")>
    <Category("MergeDocs")>
    <LocalizedDisplayMode("242")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MergeDocsWinStyle As ProcessWindowStyle
        Get
            Return _MergeDocsWinStyle
        End Get
        Set
            If _MergeDocsWinStyle <> Value Then
                _MergeDocsWinStyle = Value
                _SettingsChanged = True
                Return
            End If
        End Set
    End Property
    ''' <summary>
    ''' MachineFilter holds a complete multi-pair filter string; see the default in SettingsDefault
    ''' for its shape.
    ''' </summary>
    <DisplayName("MachineFilter")>
    <Description("MachineFilter")>
    <Category("Machine")>
    <LocalizedDisplayMode("251")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineFilter As String
        Get
            Return _MachineFilter
        End Get
        Set
            If _MachineFilter <> Value Then
                _MachineFilter = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineInitDir")>
    <Description("MachineInitDir")>
    <Category("Machine")>
    <LocalizedDisplayMode("252")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property MachineInitDir As String
        Get
            Return _MachineInitDir
        End Get
        Set
            If _MachineInitDir <> Value Then
                _MachineInitDir = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultDatFileExtension")>
    <Description("MachineDefaultDatFileExtension")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("410")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultDatFileExtension As String
        Get
            Return _MachineDefaultDatFileExtension
        End Get
        Set
            If _MachineDefaultDatFileExtension <> Value Then
                _MachineDefaultDatFileExtension = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultDncCall")>
    <Description("MachineDefaultDncCall")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("403")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultDncCall As String
        Get
            Return _MachineDefaultDncCall
        End Get
        Set
            If _MachineDefaultDncCall <> Value Then
                _MachineDefaultDncCall = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultMachine")>
    <Description("MachineDefaultMachine")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("401")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultMachine As String
        Get
            Return _MachineDefaultMachine
        End Get
        Set
            If _MachineDefaultMachine <> Value Then
                _MachineDefaultMachine = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultMachineExtra03")>
    <Description("MachineDefaultMachineExtra03")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("407")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property MachineDefaultMachineExtra03 As String
        Get
            Return _MachineDefaultMachineExtra03
        End Get
        Set
            If _MachineDefaultMachineExtra03 <> Value Then
                _MachineDefaultMachineExtra03 = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultNcDirectory")>
    <Description("MachineDefaultNcDirectory")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("404")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property MachineDefaultNcDirectory As String
        Get
            Return _MachineDefaultNcDirectory
        End Get
        Set
            If _MachineDefaultNcDirectory <> Value Then
                _MachineDefaultNcDirectory = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultNcExportDirectory")>
    <Description("MachineDefaultNcExportDirectory")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("406")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property MachineDefaultNcExportDirectory As String
        Get
            Return _MachineDefaultNcExportDirectory
        End Get
        Set
            If _MachineDefaultNcExportDirectory <> Value Then
                _MachineDefaultNcExportDirectory = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultNcExportFileExtensions")>
    <Description("MachineDefaultNcExportFileExtensions")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("411")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultNcExportFileExtensions As String
        Get
            Return _MachineDefaultNcExportFileExtensions
        End Get
        Set
            If _MachineDefaultNcExportFileExtensions <> Value Then
                _MachineDefaultNcExportFileExtensions = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultNcFileExtension")>
    <Description("MachineDefaultNcFileExtension")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("409")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultNcFileExtension As String
        Get
            Return _MachineDefaultNcFileExtension
        End Get
        Set
            If _MachineDefaultNcFileExtension <> Value Then
                _MachineDefaultNcFileExtension = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds a whole command line as one string. The seeded default contains embedded quote
    ''' characters, so compare and edit it as a single value rather than as a path.
    ''' </summary>
    <DisplayName("MachineDefaultPepsCall")>
    <Description("MachineDefaultPepsCall")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("402")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultPepsCall As String
        Get
            Return _MachineDefaultPepsCall
        End Get
        Set
            If _MachineDefaultPepsCall <> Value Then
                _MachineDefaultPepsCall = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultPepsDirectory")>
    <Description("MachineDefaultPepsDirectory")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("405")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <EditorAttribute(GetType(LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property MachineDefaultPepsDirectory As String
        Get
            Return _MachineDefaultPepsDirectory
        End Get
        Set
            If _MachineDefaultPepsDirectory <> Value Then
                _MachineDefaultPepsDirectory = Value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("MachineDefaultPepsFileExtension")>
    <Description("MachineDefaultPepsFileExtension")>
    <Category("MachineDefault")>
    <LocalizedDisplayMode("408")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MachineDefaultPepsFileExtension As String
        Get
            Return _MachineDefaultPepsFileExtension
        End Get
        Set
            If _MachineDefaultPepsFileExtension <> Value Then
                _MachineDefaultPepsFileExtension = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' [ReadOnly](True) stops the grid from assigning a new collection through this property. Code
    ''' can still call the setter.
    ''' </summary>
    <DisplayName("DescriptionLst")>
    <Description("DescriptionLst")>
    <Category("Description")>
    <LocalizedDisplayMode("500")>
    <[ReadOnly](True)>
    <Browsable(True)>
    Public Property DescriptionLst As ObservableCollection(Of String)
        Get
            Return _DescriptionLst
        End Get
        Set
            ' ObservableCollection keeps reference equality, so a different collection with
            ' identical items still counts as a change. Adding to or removing from the collection
            ' the getter returns never runs this setter, so such edits leave HasChanges False,
            ' even though SaveSettings writes them.
            If Not _DescriptionLst.Equals(Value) Then
                _DescriptionLst = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the flag only and does not compare the fields with the store. A value edited and
    ''' then typed back by hand still reports True.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        Return _SettingsChanged
    End Function

    ''' <summary>
    ''' Reads the keys in field order, converting each with CStr, CInt or CBool, then refills the
    ''' description list. If a read or conversion throws part-way through, fields assigned before it
    ''' already hold the new values and later fields keep their old ones. A message box then shows
    ''' the full exception text, and Throw passes the same exception on with its stack trace intact.
    ''' </summary>
    Public Sub LoadSettings() Implements ISettings.LoadSettings
        Try
            With _MelneNorSettings
                'Default-Settings
                _WordClass = CStr(.Item("WordClass"))
                ' CInt accepts the enum that SaveSettings writes as well as a plain number or
                ' numeric text. For example, the 2 seeded by SettingsDefault, or "2", both become
                ' Date_File_CopyRow.
                _WordCreateDateMode = CInt(.Item("WordCreateDateMode"))
                _WordDelete = CBool(.Item("WordDelete"))
                _WordReadOnly = CBool(.Item("WordReadOnly"))
                _WordReferenceFilename = CStr(.Item("WordReferenceFilename"))
                _WordSpsFile = CStr(.Item("WordSpsFile"))
                _WordTemplate = CStr(.Item("WordTemplate"))
                _WordTempFolder = CStr(.Item("WordTempFolder"))
                _ExcelClass = CStr(.Item("ExcelClass"))
                _ExcelDelimiter = CStr(.Item("ExcelDelimiter"))
                _ExcelFilter1 = CStr(.Item("ExcelFilter1"))
                _ExcelFilter2 = CStr(.Item("ExcelFilter2"))
                _ExcelFolder = CStr(.Item("ExcelFolder"))
                _ExcelRow = CInt(.Item("ExcelRow"))
                _ExcelTemplate = CStr(.Item("ExcelTemplate"))
                _ExcelWorkbookClose = CBool(.Item("ExcelWorkbookClose"))
                _Print1File = CStr(.Item("Print1File"))
                _Print1Template = CStr(.Item("Print1Template"))
                _Print2File = CStr(.Item("Print2File"))
                _Print2Template = CStr(.Item("Print2Template"))
                _MergeDocsFilter = CStr(.Item("MergeDocsFilter"))
                ' Same conversion as the date mode: a stored ProcessWindowStyle.Maximized or 3
                ' gives Maximized, and the seeded Normal is 0.
                _MergeDocsWinStyle = CInt(.Item("MergeDocsWinStyle"))
                _MachineFilter = CStr(.Item("MachineFilter"))
                _MachineInitDir = CStr(.Item("MachineInitDir"))
                _MachineDefaultDatFileExtension = CStr(.Item("MachineDefaultDatFileExtension"))
                _MachineDefaultDncCall = CStr(.Item("MachineDefaultDncCall"))
                _MachineDefaultMachine = CStr(.Item("MachineDefaultMachine"))
                _MachineDefaultMachineExtra03 = CStr(.Item("MachineDefaultMachineExtra03"))
                _MachineDefaultNcDirectory = CStr(.Item("MachineDefaultNcDirectory"))
                _MachineDefaultNcExportDirectory = CStr(.Item("MachineDefaultNcExportDirectory"))
                _MachineDefaultNcExportFileExtensions = CStr(.Item("MachineDefaultNcExportFileExtensions"))
                _MachineDefaultNcFileExtension = CStr(.Item("MachineDefaultNcFileExtension"))
                _MachineDefaultPepsCall = CStr(.Item("MachineDefaultPepsCall"))
                _MachineDefaultPepsDirectory = CStr(.Item("MachineDefaultPepsDirectory"))
                _MachineDefaultPepsFileExtension = CStr(.Item("MachineDefaultPepsFileExtension"))
                ' Clear raises one Reset event and each Add raises an Add event on the existing
                ' instance. Views bound to it therefore empty out and then gain one row per stored
                ' entry.
                _DescriptionLst.Clear()
                ' Unlike the scalar keys, this read passes an empty collection as the second
                ' argument to Item, the same call form SettingsDefault uses for this key. Items
                ' are copied one by one into the object's own list.
                For Each el In .Item("DescriptionLst", New ObservableCollection(Of String))
                    _DescriptionLst.Add(el)
                Next


            End With
            ' Reached only when every read has succeeded, so a load that throws keeps the previous
            ' dirty state.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Writes every field under the key LoadSettings reads, then persists the store with Save. Any
    ''' exception, whether from a write or from Save, is shown with its full text and swallowed, not
    ''' rethrown. The caller can only notice the failure through HasChanges, which stays True
    ''' because the reset below is skipped.
    ''' </summary>
    Public Sub SaveSettings() Implements ISettings.SaveSettings
        Try
            With _MelneNorSettings
                'Default-Settings
                .Item("WordClass") = _WordClass
                ' The enum itself is written, not its number; LoadSettings turns it back into the
                ' field through CInt.
                .Item("WordCreateDateMode") = _WordCreateDateMode
                .Item("WordDelete") = _WordDelete
                .Item("WordReadOnly") = _WordReadOnly
                .Item("WordReferenceFilename") = _WordReferenceFilename
                .Item("WordSpsFile") = _WordSpsFile
                .Item("WordTemplate") = _WordTemplate
                .Item("WordTempFolder") = _WordTempFolder
                .Item("ExcelClass") = _ExcelClass
                .Item("ExcelDelimiter") = _ExcelDelimiter
                .Item("ExcelFilter1") = _ExcelFilter1
                .Item("ExcelFilter2") = _ExcelFilter2
                .Item("ExcelFolder") = _ExcelFolder
                .Item("ExcelRow") = _ExcelRow
                .Item("ExcelTemplate") = _ExcelTemplate
                .Item("ExcelWorkbookClose") = _ExcelWorkbookClose
                .Item("Print1File") = _Print1File
                .Item("Print1Template") = _Print1Template
                .Item("Print2File") = _Print2File
                .Item("Print2Template") = _Print2Template
                .Item("MergeDocsFilter") = _MergeDocsFilter
                .Item("MergeDocsWinStyle") = _MergeDocsWinStyle
                .Item("MachineFilter") = _MachineFilter
                .Item("MachineInitDir") = _MachineInitDir
                .Item("MachineDefaultDatFileExtension") = _MachineDefaultDatFileExtension
                .Item("MachineDefaultDncCall") = _MachineDefaultDncCall
                .Item("MachineDefaultMachine") = _MachineDefaultMachine
                .Item("MachineDefaultMachineExtra03") = _MachineDefaultMachineExtra03
                .Item("MachineDefaultNcDirectory") = _MachineDefaultNcDirectory
                .Item("MachineDefaultNcExportDirectory") = _MachineDefaultNcExportDirectory
                .Item("MachineDefaultNcExportFileExtensions") = _MachineDefaultNcExportFileExtensions
                .Item("MachineDefaultNcFileExtension") = _MachineDefaultNcFileExtension
                .Item("MachineDefaultPepsCall") = _MachineDefaultPepsCall
                .Item("MachineDefaultPepsDirectory") = _MachineDefaultPepsDirectory
                .Item("MachineDefaultPepsFileExtension") = _MachineDefaultPepsFileExtension
                ' Written after all scalar keys, so a failure on an earlier key means this list
                ' and the Save call are both skipped.
                .Item("DescriptionLst") = _DescriptionLst
                .Save()

            End With
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' There are no disposable members, so both branches are empty. The method only records that
    ''' disposal happened, and a second call changes nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If
        End If
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub



#Region " Static Methodes "
    ''' <summary>
    ''' Each key is tested with ContainsKey and written only when absent, so values already in the
    ''' store are kept and repeated calls change nothing. Save is never called here, so the seeded
    ''' values exist only in the store object until something such as SaveSettings persists them.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim sKey As String = ""
            'Word Übersetzungen
            sKey = "WordClass"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "Word.Application"

            sKey = "WordCreateDateMode"
            ' Seeded as a plain Integer; LoadSettings maps 2 to Date_File_CopyRow.
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = 2

            sKey = "WordDelete"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = False

            sKey = "WordReadOnly"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = False

            sKey = "WordReferenceFilename"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "Referenzdatensatz"

            sKey = "WordSpsFile"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\ESM\CAMMAN40\SPS.txt"

            sKey = "WordTemplate"
            ' $(...) tokens, here and in the other defaults, are kept as literal text. Nothing in
            ' this class replaces them, so the grid shows and saves them unexpanded.
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(ComDocsAppPath)\PluginExePriteRenSps\SPS.dot"
            sKey = "WordTempFolder"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(ComDocsAppPath)\PluginExePriteRenSps\SPS.dot"

            'Excel Übersetzungen
            sKey = "ExcelClass"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "Excel.Application"

            sKey = "ExcelDelimiter"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "-"

            sKey = "ExcelFilter1"
            ' File-dialog filter form: display text "(*.xls;*.xlsx)", then "|", then the pattern
            ' "*.xls;*.xlsx". Inside a pattern, ";" separates several extensions.
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "(*.xls;*.xlsx)|*.xls;*.xlsx"

            sKey = "ExcelFilter2"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "(*.xlt;*.xltx)|*.xlt;*.xltx"

            sKey = "ExcelFolder"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\ESM\CAMMAN40\TEMP"

            sKey = "ExcelRow"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = 9


            sKey = "ExcelTemplate"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(ComDocsAppPath)\PluginExePriteRenSps\SPS.xlt"

            sKey = "ExcelWorkbookClose"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = False

            'Print1
            sKey = "Print1File"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\ESM\CAMMAN40\TEMP\Print1.doc"

            sKey = "Print1Template"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(ComDocsAppPath)\PluginExePriteRenSps\SPSPrint1.dot"

            'Print2
            sKey = "Print2File"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\ESM\CAMMAN40\TEMP\Print2.doc"

            sKey = "Print2Template"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(ComDocsAppPath)\PluginExePriteRenSps\SPSPrint2.dot"

            'Merge Documents 
            sKey = "MergeDocsFilter"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "(*.pdf)|*.pdf"

            sKey = "MergeDocsWinStyle"
            ' Seeded as the enum member Normal, whose value is 0, matching the form SaveSettings
            ' writes later.
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = ProcessWindowStyle.Normal

            'Machine Dialog
            sKey = "MachineFilter"
            ' Two display|pattern pairs joined by a further "|", giving four segments: *.xml files
            ' first, then *.prg files.
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "Neue Prüfprogramme(*.xml)|*.xml|Alte Prüfprogramme(*.prg)|*.prg"

            'Machine Dialog
            sKey = "MachineInitDir"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\Projects\VS2012\Ixdalin\B5772\B5772\PRG"

            'Machine Default
            sKey = "MachineDefaultDatFileExtension"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "dat"

            sKey = "MachineDefaultDncCall"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(File)"

            sKey = "MachineDefaultMachine"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "$(Filename)"

            sKey = "MachineDefaultMachineExtra03"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\ESM\CAMMAN40\TEMP"

            sKey = "MachineDefaultNcDirectory"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\TEMP\SPS\NC"
            sKey = "MachineDefaultNcExportDirectory"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\TEMP\SPS\TEMP"

            sKey = "MachineDefaultNcExportFileExtensions"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "txt"


            sKey = "MachineDefaultNcFileExtension"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "txt"

            sKey = "MachineDefaultPepsCall"
            ' Each doubled quote inside a Visual Basic string literal stands for one quote
            ' character. The stored value is therefore two quoted paths separated by a space, and
            ' it begins with a quote character.
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = """C:\Projects\VS2012\Ixdalin\B5772\B5772\bin\Debug\B5772.exe"" ""C:\ESM\CAMMAN40\SpsInfo.txt"""

            sKey = "MachineDefaultPepsDirectory"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "C:\TEMP\SPS\JOB"


            sKey = "MachineDefaultPepsFileExtension"
            If Not objSt.ContainsKey(sKey) Then objSt.Item(sKey) = "doc"


            sKey = "DescriptionLst"
            ' AndAlso evaluates the Item call only when the key is absent. An existing
            ' DescriptionLst entry, even an empty one, is therefore never replaced, and an absent
            ' key gets the 22 strings below in this order.
            If Not objSt.ContainsKey(sKey) AndAlso objSt.Item(sKey, New System.Collections.ObjectModel.ObservableCollection(Of String)).Count = 0 Then
                Dim D As New ObservableCollection(Of String)
                D.Add("RB_U-V=B")
                D.Add("RB_U-X=B")
                D.Add("RB_V-W=F")
                D.Add("RB_V-Y=F")
                D.Add("RB_W-U=J")
                D.Add("RB_W-Z=J")
                D.Add("IS_U-V=B")
                D.Add("IS_U-X=B")
                D.Add("IS_V-W=H")
                D.Add("IS_V-Y=H")
                D.Add("IS_W-U=N")
                D.Add("IS_W-Z=N")
                D.Add("SG_U-V=B")
                D.Add("SG_U-X=B")
                D.Add("SG_V-W=G")
                D.Add("SG_V-Y=G")
                D.Add("SG_W-U=L")
                D.Add("SG_W-Z=L")
                D.Add("HV_Wicklung-Körper=B")
                D.Add("HV_U-Körper=B")
                D.Add("HV_V-Körper=L")
                D.Add("HV_W-Körper=V")
                ' The new collection becomes the stored value. LoadSettings later copies its items
                ' into the object's own list instead of adopting this instance.
                objSt.Item(sKey) = D
            End If

        Catch ex As Exception
            ' Shows only the message and continues without rethrowing. Keys after the one that
            ' failed stay unseeded, so a later LoadSettings on this store can then fail on them.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
