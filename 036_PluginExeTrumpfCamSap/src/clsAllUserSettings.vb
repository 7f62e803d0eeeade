' Holds the plugin's persisted settings in private fields and shows them in a property grid
' through attributed properties grouped by category. The constructor keeps a MelneNorSettings
' store and calls LoadSettings at once, which reads each field from the store by key. Grid edits
' go through setters that compare the old and new value and set _SettingsChanged only when the
' value really differs. SaveSettings writes the fields back under the same keys, calls Save on the
' store and clears the flag, which HasChanges reports. The shared SettingsDefault fills in
' first-run values only for keys that are still missing. The key strings in LoadSettings,
' SaveSettings and SettingsDefault must match exactly, because a key spelled differently reads and
' writes a separate entry.
Imports SettingsIface
Imports GalbeVex
Imports System.ComponentModel
Imports System.Collections.ObjectModel

''' <summary>
''' Settings object whose private fields mirror keys in the MelneNorSettings store. The grid-facing
''' properties set _SettingsChanged on edit, and LoadSettings and SaveSettings copy every persisted
''' field in one pass. The store field is NonSerialized, so a serialized copy of this object carries
''' only the values, not the store.
''' </summary>
<Serializable(), DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings
  Implements IDisposable ' Folgecodezeile für Visual Basic hinzugefügt.

  ''' <summary>
  ''' The store is held by reference, so LoadSettings and SaveSettings work on the same object the
  ''' caller passed in. Anything saved through this instance is therefore seen by every other holder
  ''' of that object.
  ''' </summary>
  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    MyBase.New()
    _MelneNorSettings = objMelneNorSettings
    ' LoadSettings reads through _MelneNorSettings, so the store must be assigned before this call.
    ' If the load throws, the constructor still finishes, and the fields already read keep their
    ' values while the rest stay at their initial values.
    LoadSettings()
  End Sub

  ''' <summary>
  ''' MelneNorSettings object
  ''' </summary>
  ''' <remarks>This object gets set in the Constructor</remarks>
  ''' ******************************************************************************
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
  ''' <summary>
  ''' The property has only a getter, so the grid shows it as read-only even though the
  ''' ReadOnly(False) attribute is present. It is never loaded or saved, because its value lives in
  ''' the store itself.
  ''' </summary>
  <LocalizedDisplayMode("101")> _
  <DisplayName("AllUsersSettingsPath")> _
  <Description("AllUsersSettingsPath")> _
  <Category("General")> _
  <[ReadOnly](False)> _
  <Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      ' The path is read from the store on every call. On a deserialized copy the NonSerialized
      ' store field is Nothing, so this getter throws a NullReferenceException there.
      Return Me._MelneNorSettings.Path
    End Get
  End Property

  ''' <summary>
  ''' Dirty flag. The editable setters below set it whenever a value actually changes. It is cleared
  ''' only at the end of a LoadSettings or SaveSettings that ran without error, and HasChanges
  ''' simply returns it.
  ''' </summary>
  Private _SettingsChanged As Boolean = False

  ''' <summary>Gets whether user settings have been changed since last save.</summary>
  ''' ******************************************************************************
  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return Me._SettingsChanged
  End Function

  ''' <summary>
  ''' DcXml.
  ''' </summary>
  ''' ******************************************************************************
  Private _DcXml As String
  ''' <summary>
  ''' Browsable(False) hides this property from the grid. LoadSettings fills it from the "DcXml"
  ''' key, and SettingsDefault seeds that key in clsGlobal.StA from EvteVik.DcXml.
  ''' </summary>
  <LocalizedDisplayMode("81")> _
<DisplayName("DcXml")> _
<Description("DcXml")> _
<Category("General")> _
<[ReadOnly](True)> _
<Browsable(False)> _
  Public Property DcXml() As String
    Get
      Return _DcXml
    End Get
    Set(ByVal value As String)
      ' Unlike the editable properties, this setter never touches _SettingsChanged, so assigning
      ' DcXml leaves HasChanges as it was. VB string comparison treats Nothing and "" as equal, so
      ' replacing one with the other is skipped entirely.
      If _DcXml <> value Then
        _DcXml = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' DbDemo.
  ''' </summary>
  ''' ******************************************************************************
  Private _DbDemo As String
  ''' <summary>
  ''' Neither LoadSettings nor SaveSettings reads or writes _DbDemo. It therefore starts as Nothing
  ''' and holds only what was assigned in this instance.
  ''' </summary>
  <LocalizedDisplayMode("82")> _
<DisplayName("DbDemo")> _
<Description("DbDemo")> _
<Category("General")> _
<[ReadOnly](True)> _
<Browsable(False)> _
  Public Property DbDemo() As String
    Get
      Return _DbDemo
    End Get
    Set(ByVal value As String)
      ' The setter only checks for a change and does not raise the dirty flag, just like DcXml.
      If _DbDemo <> value Then
        _DbDemo = value
      End If
    End Set
  End Property


  ''' <summary>
  ''' DbStd.
  ''' </summary>
  ''' ******************************************************************************
  Private _DbStd As String
  ''' <summary>
  ''' Like DbDemo, this property is hidden from the grid and is not part of the load and save
  ''' routines, so its value lasts only as long as this instance.
  ''' </summary>
  <LocalizedDisplayMode("83")> _
<DisplayName("DbStd")> _
<Description("DbStd")> _
<Category("General")> _
<[ReadOnly](True)> _
<Browsable(False)> _
  Public Property DbStd() As String
    Get
      Return _DbStd
    End Get
    Set(ByVal value As String)
      If _DbStd <> value Then
        _DbStd = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' DcFrmSize.
  ''' </summary>
  ''' ******************************************************************************
  Private _DcFrmSize As Size
  ''' <summary>
  ''' Size is a structure, so the field starts as an empty size with width 0 and height 0 rather
  ''' than Nothing. It is not loaded or saved either.
  ''' </summary>
  <LocalizedDisplayMode("84")> _
<DisplayName("DcFrmSize")> _
<Description("DcFrmSize")> _
<Category("General")> _
<[ReadOnly](True)> _
<Browsable(False)> _
  Public Property DcFrmSize() As Size
    Get
      Return _DcFrmSize
    End Get
    Set(ByVal Value As Size)
      ' The <> operator on Size compares width and height. Setting 0 by 0 on a fresh instance
      ' therefore changes nothing.
      If _DcFrmSize <> Value Then
        _DcFrmSize = Value
      End If
    End Set
  End Property


  ''' <summary>
  ''' Connection string for Dc.
  ''' </summary>
  ''' ******************************************************************************
  Private _DcCnn As String
  ''' <summary>
  ''' The property is typed Object so that LocalizedDcKeyEditor can hand back its value, but the
  ''' value is kept in a String field. On assignment it is converted to String, which throws
  ''' InvalidCastException for a value with no string conversion. DcCnnStatus uses the same
  ''' DataConnection display name, and the grid tells the two apart only by category.
  ''' </summary>
  <LocalizedDisplayMode("100")> _
<DisplayName("DataConnection")> _
<Description("DataConnection")> _
<Category("Camman")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <Editor(GetType(BrariTro.LocalizedDcKeyEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DcCnn() As Object
    Get
      Return _DcCnn
    End Get
    Set(ByVal Value As Object)
      ' Because Value is Object, the CType to Object makes this comparison late-bound. The flag is
      ' raised only when the runtime comparison reports a difference.
      If CType(_DcCnn, Object) <> Value Then
        _DcCnn = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Depth used for file searches.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("301")> _
<DisplayName("FileSearchDepth")> _
<Description("FileSearchDepth")> _
<Category("FileSearch")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property FileSearchDepth() As Integer
    Get
      Return _FileSearchDepth
    End Get
    Set(ByVal Value As Integer)
      ' This is an integer comparison. Writing the same value again, for example -1 over the
      ' seeded -1, leaves _SettingsChanged untouched. There is no range check, so negative depths
      ' are stored as given.
      If _FileSearchDepth <> Value Then
        _FileSearchDepth = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _FileSearchDepth As Integer

  ''' <summary>
  ''' Mode used for file searches.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("302")> _
<DisplayName("FileSearchMode")> _
<Description("FileSearchMode")> _
<Category("FileSearch")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <TypeConverter(GetType(LocalizedEnumConverter))> _
  Public Property FileSearchMode() As EvteVik.enumFileSearchMode
    Get
      Return _FileSearchMode
    End Get
    Set(ByVal Value As EvteVik.enumFileSearchMode)
      ' Enum values compare by their underlying number. LocalizedEnumConverter on the property
      ' makes the grid show them as localized names instead of raw numbers. The value
      ' SettingsDefault seeds is enumFileSearchMode.Simple.
      If _FileSearchMode <> Value Then
        _FileSearchMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _FileSearchMode As EvteVik.enumFileSearchMode

  ''' <summary>
  ''' Peps country.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("201")> _
<DisplayName("PepsCountry")> _
<Description("PepsCountry")> _
<Category("PEPS")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property PepsCountry() As String
    Get
      Return _PepsCountry
    End Get
    Set(ByVal Value As String)
      ' This is a VB string comparison, so Nothing and "" count as equal. For example, clearing a
      ' field that loaded as Nothing to "" does not mark the settings as changed, and SaveSettings
      ' then writes back the original Nothing.
      If _PepsCountry <> Value Then
        _PepsCountry = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _PepsCountry As String

  ''' <summary>
  ''' Directory for JobFiles.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("202")> _
<DisplayName("DirJob")> _
<Description("DirJob")> _
<Category("PEPS")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DirJob() As String
    Get
      Return _DirJob
    End Get
    Set(ByVal Value As String)
      ' The text is stored exactly as typed. A default from SettingsDefault keeps its
      ' $(ComDocsAppPath) token, and nothing in this class expands it.
      If _DirJob <> Value Then
        _DirJob = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _DirJob As String

  ''' <summary>
  ''' Directory for NcFiles.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("203")> _
<DisplayName("DirNc")> _
<Description("DirNc")> _
<Category("PEPS")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DirNc() As String
    Get
      Return _DirNc
    End Get
    Set(ByVal Value As String)
      ' This uses the same change test as DirJob. The seeded default also starts with the
      ' $(ComDocsAppPath) token.
      If _DirNc <> Value Then
        _DirNc = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _DirNc As String


  ''' <summary>
  ''' TimeOut.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("211")> _
<DisplayName("TimeOut")> _
<Description("TimeOut")> _
<Category("PEPS")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property TimeOut() As Integer
    Get
      Return _TimeOut
    End Get
    Set(ByVal Value As Integer)
      ' There is no range check, so zero or negative values are stored and saved unchanged. The
      ' seeded default is 15000.
      If _TimeOut <> Value Then
        _TimeOut = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _TimeOut As Integer

  ''' <summary>
  ''' SleepAfterPepsStart.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("212")> _
<DisplayName("SleepAfterPepsStart")> _
<Description("SleepAfterPepsStart")> _
<Category("PEPS")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property SleepAfterPepsStart() As Integer
    Get
      Return _SleepAfterPepsStart
    End Get
    Set(ByVal Value As Integer)
      ' SettingsDefault seeds 500 here. Like TimeOut, any Integer is accepted and saved.
      If _SleepAfterPepsStart <> Value Then
        _SleepAfterPepsStart = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _SleepAfterPepsStart As Integer

  ''' <summary>
  ''' SleepAfterPepsCmd.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("213")> _
<DisplayName("SleepAfterPepsCmd")> _
<Description("SleepAfterPepsCmd")> _
<Category("PEPS")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property SleepAfterPepsCmd() As Integer
    Get
      Return _SleepAfterPepsCmd
    End Get
    Set(ByVal Value As Integer)
      ' SettingsDefault seeds 100 here. Any Integer is accepted with no bounds check.
      If _SleepAfterPepsCmd <> Value Then
        _SleepAfterPepsCmd = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _SleepAfterPepsCmd As Integer

  ''' <summary>
  ''' Cmd.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("401")> _
<DisplayName("Cmd")> _
<Description("Cmd")> _
<Category("TEST")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property Cmd() As String
    Get
      Return _Cmd
    End Get
    Set(ByVal Value As String)
      ' This key is seeded as an empty string. Because "" equals Nothing under VB string
      ' comparison, an edit that leaves the field empty is not counted as a change.
      If _Cmd <> Value Then
        _Cmd = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _Cmd As String

  ''' <summary>
  ''' Kbf.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("402")> _
<DisplayName("Kbf")> _
<Description("Kbf")> _
<Category("TEST")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property Kbf() As String
    Get
      Return _Kbf
    End Get
    Set(ByVal Value As String)
      ' This uses the same string change test as Cmd and is also seeded empty.
      If _Kbf <> Value Then
        _Kbf = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _Kbf As String

  ''' <summary>
  ''' Connection string for Dc.
  ''' </summary>
  ''' ******************************************************************************
  Private _DcCnnStatus As String
  ''' <summary>
  ''' This follows the same pattern as DcCnn: it is typed Object for the editor, backed by a String
  ''' field and compared late-bound. It is the only key that LoadSettings and SaveSettings access
  ''' with "" instead of Nothing as the second indexer argument.
  ''' </summary>
  <LocalizedDisplayMode("501")> _
<DisplayName("DataConnection")> _
<Description("DataConnection")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <Editor(GetType(BrariTro.LocalizedDcKeyEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DcCnnStatus() As Object
    Get
      Return _DcCnnStatus
    End Get
    Set(ByVal Value As Object)
      If CType(_DcCnnStatus, Object) <> Value Then
        _DcCnnStatus = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' LogDir.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("502")> _
<DisplayName("LogDir")> _
<Description("LogDir")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
   <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property LogDir() As String
    Get
      Return _LogDir
    End Get
    Set(ByVal Value As String)
      ' This uses the same change test as the other folder properties. The seeded default sits
      ' under $(ComDocsAppPath).
      If _LogDir <> Value Then
        _LogDir = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _LogDir As String

  ''' <summary>
  ''' SapBookedPartsRemove.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("503")> _
<DisplayName("SapBookedPartsRemove")> _
<Description("SapBookedPartsRemove")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property SapBookedPartsRemove() As Boolean
    Get
      Return _SapBookedPartsRemove
    End Get
    Set(ByVal Value As Boolean)
      ' LocalizedBoolYesNoConverter makes the grid show this Boolean as a localized Yes or No.
      ' SettingsDefault seeds True.
      If _SapBookedPartsRemove <> Value Then
        _SapBookedPartsRemove = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _SapBookedPartsRemove As Boolean


  ''' <summary>
  ''' FolderPaths.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("505")> _
<DisplayName("FolderPaths")> _
<Description("FolderPaths")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
     <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property FolderPaths() As String
    Get
      Return _FolderPaths
    End Get
    Set(ByVal Value As String)
      ' The value is stored as a single string. Its seeded default is the only path default given
      ' as a network share instead of a path under $(ComDocsAppPath).
      If _FolderPaths <> Value Then
        _FolderPaths = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _FolderPaths As String

  ''' <summary>
  ''' DirMove.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("506")> _
<DisplayName("DirMove")> _
<Description("DirMove")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
     <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DirMove() As String
    Get
      Return _DirMove
    End Get
    Set(ByVal Value As String)
      ' This uses the same string change test as the other folder properties. Nothing checks that
      ' the folder exists.
      If _DirMove <> Value Then
        _DirMove = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _DirMove As String

  ''' <summary>
  ''' DirError.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("507")> _
<DisplayName("DirError")> _
<Description("DirError")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
     <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property DirError() As String
    Get
      Return _DirError
    End Get
    Set(ByVal Value As String)
      ' This uses the same pattern as DirMove, and its seeded default also starts with the
      ' $(ComDocsAppPath) token.
      If _DirError <> Value Then
        _DirError = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _DirError As String

  ''' <summary>
  ''' RNR.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("508")> _
<DisplayName("RNR")> _
<Description("RNR")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property RNR() As String
    Get
      Return _RNR
    End Get
    Set(ByVal Value As String)
      ' This holds a $(...) token string rather than a path. The seeded default is a single token,
      ' and this class performs no expansion.
      If _RNR <> Value Then
        _RNR = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _RNR As String

  ''' <summary>
  ''' XmlCopy.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("509")> _
<DisplayName("XmlCopy")> _
<Description("XmlCopy")> _
<Category("SAP")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))> Public Property XmlCopy() As Boolean
    Get
      Return _XmlCopy
    End Get
    Set(ByVal Value As Boolean)
      ' The grid shows this Boolean as Yes or No through LocalizedBoolYesNoConverter.
      ' SettingsDefault seeds True.
      If _XmlCopy <> Value Then
        _XmlCopy = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _XmlCopy As Boolean

  ''' <summary>
  ''' Values.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("510")> _
<DisplayName("Values")> _
<Description("Values")> _
<Category("SAP")> _
<[ReadOnly](True)> _
<Browsable(True)> _
 Public Property Values() As ObservableCollection(Of String)
    Get
      Return _Values
    End Get
    Set(ByVal Value As ObservableCollection(Of String))
      ' ObservableCollection does not override Equals, so this is a reference comparison.
      ' Assigning a different collection with identical items still sets the flag. Adding,
      ' removing or editing items in the existing collection bypasses the setter and leaves
      ' HasChanges False, yet SaveSettings will still write those items.
      If Not (_Values.Equals(Value)) Then
        _Values = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' The field starts as an empty collection, but LoadSettings replaces this instance with whatever
  ''' object the store returns for the "Values" key.
  ''' </summary>
  Private _Values As New ObservableCollection(Of String)

  ''' <summary>
  ''' RemoveCount.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("601")> _
<DisplayName("RemoveCount")> _
<Description("RemoveCount")> _
<Category("Remove")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property RemoveCount() As Integer
    Get
      Return _RemoveCount
    End Get
    Set(ByVal Value As Integer)
      ' There is no range check. The seeded default is 2000.
      If _RemoveCount <> Value Then
        _RemoveCount = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _RemoveCount As Integer

  ''' <summary>
  ''' RemoveBuffer.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("602")> _
<DisplayName("RemoveBuffer")> _
<Description("RemoveBuffer")> _
<Category("Remove")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property RemoveBuffer() As Integer
    Get
      Return _RemoveBuffer
    End Get
    Set(ByVal Value As Integer)
      ' The seeded default is 100, and any Integer is accepted.
      If _RemoveBuffer <> Value Then
        _RemoveBuffer = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _RemoveBuffer As Integer

  ''' <summary>
  ''' RemoveStatusValues.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("603")> _
<DisplayName("RemoveStatusValues")> _
<Description("RemoveStatusValues")> _
<Category("Remove")> _
<[ReadOnly](True)> _
<Browsable(True)> _
    Public Property RemoveStatusValues() As ObservableCollection(Of Integer)
    Get
      Return _RemoveStatusValues
    End Get
    Set(ByVal Value As ObservableCollection(Of Integer))
      ' This is a reference comparison, as for Values. Edits made in place on the existing
      ' collection do not go through this setter, so they do not set the flag.
      If Not (_RemoveStatusValues.Equals(Value)) Then
        _RemoveStatusValues = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' LoadSettings replaces this initial empty collection with the one stored under
  ''' "RemoveStatusValues".
  ''' </summary>
  Private _RemoveStatusValues As New ObservableCollection(Of Integer)

  ''' <summary>
  ''' SimulationPeps.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("701")> _
<DisplayName("SimulationPeps")> _
<Description("SimulationPeps")> _
<Category("Simulation")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property SimulationPeps() As Integer
    Get
      Return _SimulationPeps
    End Get
    Set(ByVal Value As Integer)
      ' The seeded default is 0. The setter uses the same integer change test as the other numeric
      ' settings.
      If _SimulationPeps <> Value Then
        _SimulationPeps = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _SimulationPeps As Integer

  ''' <summary>
  ''' Simulation.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("701")> _
<DisplayName("Simulation")> _
<Description("Simulation")> _
<Category("Simulation")> _
<[ReadOnly](False)> _
<Browsable(True)> _
  Public Property Simulation() As Integer
    Get
      Return _Simulation
    End Get
    Set(ByVal Value As Integer)
      ' The seeded default is 0. The property shares the display-mode key of SimulationPeps but
      ' keeps its own field and store key.
      If _Simulation <> Value Then
        _Simulation = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _Simulation As Integer

  ''' <summary>
  ''' SimulationSample.
  ''' </summary>
  ''' ******************************************************************************
  <LocalizedDisplayMode("702")> _
<DisplayName("SimulationDirSample")> _
<Description("SimulationDirSample")> _
<Category("Simulation")> _
<[ReadOnly](False)> _
<Browsable(True)> _
   <Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property SimulationDirSample() As String
    Get
      Return _SimulationDirSample
    End Get
    Set(ByVal Value As String)
      ' This is a string change test. The seeded default is a sample folder under
      ' $(ComDocsAppPath).
      If _SimulationDirSample <> Value Then
        _SimulationDirSample = Value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _SimulationDirSample As String


  ''' <summary>
  ''' Loads user settings from file.
  ''' </summary>
  ''' ******************************************************************************
  Public Sub LoadSettings() Implements ISettings.LoadSettings
    ' All reads sit in one Try. A failure on any key stops the reads that follow it: fields read
    ' before it hold the new values, later fields keep their old ones, and _SettingsChanged is not
    ' reset.
    Try
      ' This is only a local alias; every indexer call below goes through the same store object as
      ' _MelneNorSettings.
      Dim objSt As MelneNorSettings.MelneNorSettings = Me._MelneNorSettings

      ' Each indexed read returns a value that is converted implicitly to the field's type. A
      ' stored value of the wrong kind, such as text under an Integer key, throws here and lands
      ' in the Catch.
      Me._DcXml = objSt("DcXml", Nothing)
      Me._DcCnn = objSt("DcCnn", Nothing)
      Me._FileSearchDepth = objSt("FileSearchDepth", Nothing)
      Me._FileSearchMode = objSt("FileSearchMode", Nothing)
      Me._PepsCountry = objSt("PepsCountry", Nothing)
      Me._DirJob = objSt("DirJob", Nothing)
      Me._DirNc = objSt("DirNc", Nothing)
      Me._TimeOut = objSt("TimeOut", Nothing)
      Me._SleepAfterPepsStart = objSt("SleepAfterPepsStart", Nothing)
      Me._SleepAfterPepsCmd = objSt("SleepAfterPepsCmd", Nothing)
      Me._Cmd = objSt("Cmd", Nothing)
      Me._Kbf = objSt("Kbf", Nothing)
      ' This key is read with "" as the second argument, the same pair that SaveSettings uses when
      ' it writes the key.
      Me._DcCnnStatus = objSt("DcCnnStatus", "")
      Me._LogDir = objSt("LogDir", Nothing)
      Me._SapBookedPartsRemove = objSt("SapBookedPartsRemove", Nothing)
      Me._FolderPaths = objSt("FolderPaths", Nothing)
      Me._DirMove = objSt("DirMove", Nothing)
      Me._DirError = objSt("DirError", Nothing)
      Me._RNR = objSt("RNR", Nothing)
      Me._XmlCopy = objSt("XmlCopy", Nothing)
      ' This replaces the collection created at the field declaration. From now on the Values
      ' property returns whatever object the store handed back.
      Me._Values = objSt("Values", Nothing)
      Me._RemoveCount = objSt("RemoveCount", Nothing)
      Me._RemoveBuffer = objSt("RemoveBuffer", Nothing)
      ' This works like Values: the initial empty Integer collection is swapped for the stored
      ' one.
      Me._RemoveStatusValues = objSt("RemoveStatusValues", Nothing)
      Me._SimulationPeps = objSt("SimulationPeps", Nothing)
      Me._Simulation = objSt("Simulation", Nothing)
      Me._SimulationDirSample = objSt("SimulationDirSample", Nothing)
      ' This clears only the local variable; _MelneNorSettings still refers to the store.
      objSt = Nothing
      ' Reached only when every read succeeded. The fields now match the store, so no edits are
      ' pending.
      Me._SettingsChanged = False
    Catch ex As Exception
      ' Shows the full exception text, stack trace included, in a modal critical message box and
      ' swallows the error. Callers, including the constructor, cannot tell that loading failed.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Save user settings to file.
  ''' </summary>
  ''' ******************************************************************************
  Public Sub SaveSettings() Implements ISettings.SaveSettings

    ' One Try covers every write and the Save call. If any write or Save throws, _SettingsChanged
    ' keeps its value, so HasChanges still reports unsaved edits.
    Try
      With Me._MelneNorSettings

        ' Each assignment puts the field's current value into the store under the key LoadSettings
        ' reads. The collection fields are passed as the objects this instance holds.
        .Item("DcCnn", Nothing) = Me._DcCnn
        .Item("FileSearchDepth", Nothing) = Me._FileSearchDepth
        .Item("FileSearchMode", Nothing) = Me._FileSearchMode
        .Item("PepsCountry", Nothing) = Me._PepsCountry
        .Item("DirJob", Nothing) = Me._DirJob
        .Item("DirNc", Nothing) = Me._DirNc
        .Item("TimeOut", Nothing) = Me._TimeOut
        .Item("SleepAfterPepsStart", Nothing) = Me._SleepAfterPepsStart
        .Item("SleepAfterPepsCmd", Nothing) = Me._SleepAfterPepsCmd
        .Item("Cmd", Nothing) = Me._Cmd
        .Item("Kbf", Nothing) = Me._Kbf
        .Item("DcCnnStatus", "") = Me._DcCnnStatus
        .Item("LogDir", Nothing) = Me._LogDir
        .Item("SapBookedPartsRemove", Nothing) = Me._SapBookedPartsRemove
        .Item("FolderPaths", Nothing) = Me._FolderPaths
        .Item("DirMove", Nothing) = Me._DirMove
        .Item("DirError", Nothing) = Me._DirError
        .Item("RNR", Nothing) = Me._RNR
        .Item("XmlCopy", Nothing) = Me._XmlCopy
        .Item("Values", Nothing) = Me._Values
        .Item("RemoveCount", Nothing) = Me._RemoveCount
        .Item("RemoveBuffer", Nothing) = Me._RemoveBuffer
        .Item("RemoveStatusValues", Nothing) = Me._RemoveStatusValues
        .Item("SimulationPeps", Nothing) = Me._SimulationPeps
        .Item("Simulation", Nothing) = Me._Simulation
        .Item("SimulationDirSample", Nothing) = Me._SimulationDirSample
        ' Save runs only after every key has been assigned, so the whole set is persisted in one
        ' call. An exception in any earlier write skips it.
        .Save()
      End With
      ' The flag is cleared only after Save returns, so a failed save leaves the settings marked
      ' as changed.
      Me._SettingsChanged = False
    Catch ex As Exception
      ' Shows the full exception text in a critical message box and swallows the error, so callers
      ' of SaveSettings get no exception back.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region " IDisposable Support "
  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
  Private disposedValue As Boolean = False        ' Ermittelt, ob Dispose bereits aufgerufen wurde.

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' The disposing argument is not consulted and nothing is released. The method only records
    ' that it ran, so further calls have no extra effect. The store passed to the constructor is
    ' left for its owner to dispose.
    If Not Me.disposedValue Then
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ersetzen Sie diesen Code nicht. Fügen Sie weiter oben Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
    Dispose(True)
    ' Part of the standard dispose pattern: it tells the garbage collector not to run a finalizer
    ' for this object once Dispose has been called explicitly.
    GC.SuppressFinalize(Me)
  End Sub
#End Region

  ''' <summary>
  ''' Loads default settings for NEW users.
  ''' </summary>
  ''' <param name="objSt">The one and only MelneNorSettings object.</param>
  ''' <remarks>EXISTING users should get their user settings from files created with SaveDefaultSettings.</remarks>
  ''' ******************************************************************************
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    ' Every key is guarded by ContainsKey, so only missing keys receive a default and existing
    ' values are never overwritten. A second run therefore changes nothing. Only DcCnn,
    ' FileSearchDepth, FileSearchMode and DcCnnStatus are checked and written on objSt; every
    ' other key is checked and written on clsGlobal.StA.
    Try
      ' The same variable is reused for each key, so the ContainsKey test and the write that
      ' follows always use the same string.
      Dim Settingname As String = ""

      'General
      'Group 1
      Settingname = "DcXml"
      ' Copies the shared EvteVik.DcXml value as the default and stores it only when clsGlobal.StA
      ' lacks the key.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = EvteVik.EvteVik.DcXml
      Settingname = "DcCnn"
      ' The default is one string of pipe-separated fields ending in a SqlClient connection
      ' string. After LoadSettings it reaches the DcCnn property unchanged.
      If objSt.ContainsKey(Settingname) = False Then objSt(Settingname, Nothing) = "dbserver.example.Auftragsabwicklung |MicrosoftSqlServer|System.Data.SqlClient|Data Source=dbserver.example;Initial Catalog=Auftragsabwicklung;Persist Security Info=True;User ID=dbuser;Password=YOUR_PASSWORD"
      'Group 2
      Settingname = "FileSearchDepth"
      ' -1 is the seeded search depth and is written straight to objSt.
      If objSt.ContainsKey(Settingname) = False Then objSt(Settingname, Nothing) = -1
      Settingname = "FileSearchMode"
      ' The enum member itself is stored. LoadSettings converts it back when it reads the
      ' FileSearchMode key.
      If objSt.ContainsKey(Settingname) = False Then objSt(Settingname, Nothing) = EvteVik.enumFileSearchMode.Simple
      'Group 3
      Settingname = "PepsCountry"
      ' This is stored as a string, not a number, so the leading zero is kept.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "049"
      Settingname = "DirJob"
      ' Folder defaults start with an unexpanded $(ComDocsAppPath) token rather than a fixed drive
      ' path. This class does not expand it.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(ComDocsAppPath)\AddIns\CamSapTrumpf\Sample\Temp\Job"
      Settingname = "DirNc"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(ComDocsAppPath)\AddIns\CamSapTrumpf\Sample\Temp\Nc"
      Settingname = "TimeOut"
      ' These are the integer defaults for the three timing keys: 15000 here, then 500 and 100
      ' below.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 15000
      Settingname = "SleepAfterPepsStart"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 500
      Settingname = "SleepAfterPepsCmd"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 100

      'Test
      Settingname = "Cmd"
      ' The test keys Cmd and Kbf start as empty strings.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = ""
      Settingname = "Kbf"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = ""

      'SAP
      Settingname = "DcCnnStatus"
      ' This uses the same pipe-separated form as DcCnn but names a separate catalog. Like DcCnn,
      ' it is checked and written on objSt.
      If objSt.ContainsKey(Settingname) = False Then objSt(Settingname, Nothing) = "dbserver.example.Auftragsabwicklung_Prinotec_Status |MicrosoftSqlServer|System.Data.SqlClient|Data Source=dbserver.example;Initial Catalog=Auftragsabwicklung_Prinotec_Status;Persist Security Info=True;User ID=dbuser;Password=YOUR_PASSWORD"
      Settingname = "LogDir"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(ComDocsAppPath)\AddIns\CamSapTrumpf\Sample\Log"
      Settingname = "SapBookedPartsRemove"
      ' Boolean defaults are stored as Boolean values, so the Yes/No converter on the property
      ' reads them directly.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = True
      Settingname = "FolderPaths"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "\\fileserver.example\nc\03_Auftragsabwicklung\SAP_Ausgang"
      Settingname = "DirMove"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(ComDocsAppPath)\AddIns\CamSapTrumpf\Sample\Sap\Move"
      Settingname = "DirError"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(ComDocsAppPath)\AddIns\CamSapTrumpf\Sample\Sap\Error"
      Settingname = "RNR"
      ' The default is a single $(...) token string, kept exactly as written.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(LT_VORGANG\CONF_NO)"
      Settingname = "XmlCopy"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = True
      Settingname = "Values"
      ' The default template is a list of "Name=value" strings. The part after "=" is either
      ' empty, literal text, or text holding $(...) tokens such as $(Now) or $(LT_HEADER\MENGE).
      ' Entries such as "Filename=" carry an empty value but keep their name.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = New ObservableCollection(Of String) _
                        (New String() {"Filename=", _
                                       "Adresstext=$(LT_HEADER\NAME1)", _
                                       "DataArchive=1", _
                                       "Author=LANVONO", _
                                       "DataComment=$(Comment)", _
                                       "CreateDate=$(Now)", _
                                       "DncDate=", _
                                       "DrawingDate=", _
                                       "DrawingNumber=$(LT_HEADER\ZEINR)", _
                                       "LastEditDate=$(Now)", _
                                       "Machine=Norm", _
                                       "MachineSet=", _
                                       "MachineSetMax=", _
                                       "Material=AL", _
                                       "MaterialFormat=1000 x 3000", _
                                       "MaterialThickness=$(LT_PROZESS\MAT_S_MM)", _
                                       "Name=$(LT_VORGANG\ORDERID)", _
                                       "OrderNumber=$(LT_HEADER\AUFNR)", _
                                       "PartNumber=$(LT_HEADER\DOKTL)", _
                                       "Programmer=LANVONO", _
                                       "ProgramNumber=", _
                                       "ProjectName=$(FN)", _
                                       "ProjectNumber=", _
                                       "Quantity=$(LT_HEADER\MENGE)", _
                                       "Released=1", _
                                       "Validuntil=$(LT_HEADER\GLTRI)", _
                                       "Version=$(LT_HEADER\ZEIVR)", _
                                       "DataType=0", _
                                       "ElecRefFilename=$(LT_PROZESS\CREATOR)", _
                                       "ElecPosition=$(LT_PROZESS\MODULE)", _
                                       "ElecDepth=$(LT_PROZESS\VERSION)", _
                                       "ElecId=$(LT_PROZESS\FTYP)", _
                                       "ElecNegOffset=$(LT_PROZESS\STEMPEL_L_MM)", _
                                       "ElecMeasuredata=$(LT_PROZESS\KONTUR_L_MM)", _
                                       "ElecDimension=", _
                                       "ElecHoldername=$(LT_HEADER\KUNNR)", _
                                       "ElecProgram=", _
                                       "ElecFamily=", _
                                       "ElecMaterial=", _
                                       "ElecShape=", _
                                       "ElecType=", _
                                       "ElecQuality=", _
                                       "ElecPriorityPart=", _
                                       "ElecPriority=", _
                                       "ElecVirtualname=", _
                                       "ElecStartplane=$(LT_PROZESS\EDGE_R1)", _
                                       "ElecEndplane=$(LT_PROZESS\EDGE_R2)", _
                                       "ElecStartEndHeight=", _
                                       "ElecTranslMode=", _
                                       "ElecFurtherPos=", _
                                       "Text01=$(LT_VORGANG\CONF_NO)", _
                                       "Text02=$(LT_HEADER\KDAUF)", _
                                       "Text03=$(LT_HEADER\AUART)", _
                                       "Text04=$(LT_HEADER\SPLD)", _
                                       "Text05=$(LT_HEADER\MATNR)", _
                                       "Text06=$(LT_HEADER\R_MATNR)", _
                                       "Text07=$(LT_HEADER\DOKAR)", _
                                       "Text08=$(LT_HEADER\KDPOS)", _
                                       "Text09=$(LT_PROZESS\DXFPATH)", _
                                       "Text10=$(LT_PROZESS\DXFFILE)", _
                                       "Long01=", _
                                       "Long02=", _
                                       "Long03=", _
                                       "Long04=", _
                                       "Long05=", _
                                       "Double01=", _
                                       "Double02=$(LT_HEADER\MENGE)", _
                                       "Double03=", _
                                       "Double04=", _
                                       "Double05=", _
                                       "Date01=", _
                                       "Date02=", _
                                       "Date03=", _
                                       "Date04=", _
                                       "Date05=", _
                                       "Integer01=$(LT_HEADER\STATUS)", _
                                       "Integer02=$(LT_HEADER\APRIO)", _
                                       "Integer03=", _
                                       "Integer04=$(LT_PROZESS\EDGE_TYPE)", _
                                       "Integer05=", _
                                       "Memo01=", _
                                       "Memo02=", _
                                       "Memo03=", _
                                       "Memo04=", _
                                       "Memo05=", _
                                       "NestMode=", _
                                       "NestRotation=", _
                                       "NestOffset=", _
                                       "NestPartdistance=", _
                                       "NestComment=$(Error)"})
      Settingname = "RemoveCount"
      ' Seeds 2000 for RemoveCount and, just below, 100 for RemoveBuffer.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 2000
      Settingname = "RemoveBuffer"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 100
      Settingname = "RemoveStatusValues"
      ' Seeded as a two-element Integer collection, with the numbers kept exactly as given.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = New ObservableCollection(Of Integer) _
                        (New Integer() {8, 11})
      Settingname = "SimulationPeps"
      ' Both simulation settings, SimulationPeps and Simulation, start at 0.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 0
      Settingname = "Simulation"
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = 0
      Settingname = "SimulationDirSample"
      ' This is the last default, and like the other folder keys it begins with the
      ' $(ComDocsAppPath) token.
      If clsGlobal.StA.ContainsKey(Settingname) = False Then clsGlobal.StA(Settingname, Nothing) = "$(ComDocsAppPath)\AddIns\CamSapTrumpf\Sample\Sap\SAP_Sample"
    Catch ex As Exception
      ' Unlike LoadSettings and SaveSettings, only ex.Message is shown here. The error is
      ' swallowed, and every key after the failing one gets no default.
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
