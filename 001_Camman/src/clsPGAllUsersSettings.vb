Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports Infragistics.Win

Imports GalbeVex


<Serializable()>
<DefaultProperty("MySetting")>
Partial Public Class clsPGAllUsersSettings
  Inherits LocalizedObject
  Implements SettingsIface.ISettings

  ''' <summary>
  ''' Dirty flag for the whole object. A setter raises it only when the new value differs from the
  ''' stored one, and no setter lowers it again, so once True it stays True.
  ''' </summary>
  Private _SettingsChanged As Boolean = False

  '''<summary>
  '''MelneNorSettings
  '''</summary>
  <NonSerialized()>
  Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

  ''' <summary>
  ''' Holds the DcCnn value as a String while the DcCnn property is typed Object. Every read
  ''' therefore returns this String boxed as Object. Every write goes through a run-time String
  ''' conversion before it lands here.
  ''' </summary>
  Private _DcCnn As String
  Private _DcXml As String

  Private _DbDemo As String
  Private _DbStd As String

  ''' <summary>
  ''' Starts as Size.Empty, which is 0 by 0, until a value is assigned. Size is a structure, so code
  ''' that reads it through DcFrmSize gets a copy of the stored value.
  ''' </summary>
  Private _DcFrmSize As Size

  ''' <summary>
  ''' Starts as Nothing. A caller that reads ApplicationLanguage before any value is assigned gets
  ''' Nothing, not an empty string.
  ''' </summary>
  Private _ApplicationLanguage As String

  ''' <summary>
  ''' Each enum-typed field starts at the underlying value 0. That is the member of its enum defined
  ''' as 0, or an unnamed value if the enum has no such member.
  ''' </summary>
  Private _ApplicationNumberDecimalSeparator As enumNumberDecimalSeparator

  ''' <summary>
  ''' Holds a folder path as plain text. The RecycleBinDir setter compares and stores it as given,
  ''' with no normalising of case, separators or trailing backslashes.
  ''' </summary>
  Private _RecycleBinDir As String

  ''' <summary>
  ''' _LoginUser and _LoginUsers are separate strings. No setter here checks that the single user
  ''' appears in the users value, or the other way round.
  ''' </summary>
  Private _LoginMode As enumLoginMode
  Private _LoginUser As String
  ''' <summary>
  ''' Edited through LocalizedStrArrayEditor in the grid but kept as one String field, so the object
  ''' holds a single text value rather than a collection.
  ''' </summary>
  Private _LoginUsers As String

  ''' <summary>
  ''' Its property has no range attribute, so the grid and code alike can store 0 or a negative
  ''' Integer here.
  ''' </summary>
  Private _MdiTimerLockClearUserInterval As Integer

  Private _DataEditMode As enumDataEditMode
  Private _DataSaveMode As enumDataSaveMode
  ''' <summary>
  ''' The grid editor for this interval starts at 1. The refresh interval in
  ''' _DataVisibleRowsRefreshTimerInterval starts at 0 there. Neither lower bound is checked when
  ''' code assigns the property.
  ''' </summary>
  Private _DataTimerUpdateInterval As Integer
  Private _DataFileInfo As String
  ''' <summary>
  ''' Integer companion to _DataFileInfo and _DataFileInfoMode. The three are stored independently,
  ''' and no setter changes or checks the others.
  ''' </summary>
  Private _DataFileInfoEn As Integer
  Private _DataFileInfoMode As enumDataFile
  ''' <summary>
  ''' Boolean fields start False. Their properties are shown through LocalizedBoolYesNoConverter,
  ''' which affects only how the grid displays and parses the value; the field itself stays an
  ''' ordinary Boolean.
  ''' </summary>
  Private _DataReleased As Boolean
  Private _DataArchive As Boolean
  Private _DataLastEdit As enumDataLastEdit
  Private _DataVisibleRowsRefreshTimerInterval As Integer
  Private _DataLeftMouseClickEdit As Boolean

  ''' <summary>
  ''' The Peps fields below are read and written only through their own properties in this class.
  ''' Setting one never adjusts another, for example setting PepsMode leaves PepsExes untouched.
  ''' </summary>
  Private _PepsMode As enumPepsMode
  Private _PepsCountry As String
  Private _PepsCmdArgs As String
  Private _PepsIniSetDirNc As Boolean
  ''' <summary>
  ''' Kept as one String and edited in the grid through LocalizedStrArrayEditor, as are
  ''' _PepsMacroFigInsExts, _PepsFileImportExts and _WebBrowserExts.
  ''' </summary>
  Private _PepsExes As String
  ''' <summary>
  ''' This starts as "" rather than Nothing, unlike most String fields, so a read before loading
  ''' returns an empty string. The same applies to the other fields initialised to "".
  ''' </summary>
  Private _PepsMacroFigIns As String = ""
  Private _PepsMacroFigInsExts As String = ""
  ''' <summary>
  ''' This flag and _PepsMacroFileImport are separate fields. The flag can be True while the macro
  ''' text is still "", and nothing here rejects that pair.
  ''' </summary>
  Private _PepsMacroFileImportKbf As Boolean
  Private _PepsMacroFileImport As String = ""
  Private _PepsFileImportExts As String = ""
  Private _PepsCamCadMode As enumPepsCamCadMode
  ''' <summary>
  ''' This flag is paired by name with _PepsMacroSheetOpen but stored separately. The macro text
  ''' keeps its value whichever way the flag is set.
  ''' </summary>
  Private _PepsMacroSheetOpenKbf As Boolean
  Private _PepsMacroSheetOpen As String = ""
  Private _PepsPrgCallDirNcCreate As Boolean

  Private _OptiCamMode As Boolean
  ''' <summary>
  ''' Typed as enumOptiCamTriStateBoolean rather than Boolean, so it holds whatever enum value is
  ''' assigned. Like _OptiCam_P2C_USE_DOC_FOLDER, it starts at that enum's 0 value.
  ''' </summary>
  Private _OptiCam_P2C_ALLOW_MACHINE_CHANGE As enumOptiCamTriStateBoolean
  Private _OptiCam_P2C_USE_DOC_FOLDER As enumOptiCamTriStateBoolean

  Private _PrimaryKeySynchron As Boolean
  Private _PrimaryKeyMode As enumPrimaryKeyMode
  ''' <summary>
  ''' The key length fields are independent Integers starting at 0. Nothing stops
  ''' _PrimaryKeyNumLength from exceeding _PrimaryKeyMaxLength, or _PrimaryKeyNumStep from being 0
  ''' or negative.
  ''' </summary>
  Private _PrimaryKeyMaxLength As Integer
  Private _PrimaryKeyNumLength As Integer
  Private _PrimaryKeyNumStep As Integer
  ''' <summary>
  ''' Uses the Windows Forms CharacterCasing enum, whose 0 value is CharacterCasing.Normal. That is
  ''' the value before anything is assigned.
  ''' </summary>
  Private _PrimaryKeyCharacterCasing As CharacterCasing
  Private _PartNumberUnique As Boolean

  Private _WebBrowserExts As String = ""
  ''' <summary>
  ''' The timer interval and the copy timeout both start at 0. Their properties carry no range
  ''' attribute, so any Integer is accepted.
  ''' </summary>
  Private _WebBrowserTimerInterval As Integer
  Private _WebBrowserFileCopyTimeout As Integer

  Private _ElcMode As Boolean

  Private _NstMode As Boolean
  Private _NstWaitTime As Integer
  Private _NstPrgName As String
  Private _NstShtOpenMacro As String
  ''' <summary>
  ''' Stored as Integer even though its property exposes enumNstPepsShellMode. The property converts
  ''' in both directions, and the field keeps the raw number last given.
  ''' </summary>
  Private _NstPepsShell As Integer
  ''' <summary>
  ''' The enumNstMode fields from here through _NstRecordDeleteMode share one enum type but are
  ''' independent. Each one has its own property and its own change check.
  ''' </summary>
  Private _NstSelFlagPrtAsm As enumNstMode
  Private _NstSelFlagAsmPrt As enumNstMode
  Private _NstSelFlagOrdPrt As enumNstMode
  Private _NstSelFlagOrdAsm As enumNstMode
  Private _NstSelFlagCfgOrd As enumNstMode
  Private _NstSelFlagCfgPrt As enumNstMode
  Private _NstSelFlagCfgSht As enumNstMode
  Private _NstCfgLockedMachine As enumNstMode
  Private _NstCfgPrtNewMachine As enumNstMode
  Private _NstCfgPrtSelMachine As enumNstMode
  Private _NstCfgShtNewRel As enumNstMode
  Private _NstRecordDeleteMode As enumNstMode
  Private _NstOffsetMode As Integer
  Private _NstPrgNestComment As String
  Private _NstPrtComparison As String = ""
  Private _NstCfgPrgClipboardCopy As String

  Private _DbCompactMode As enumDbCompactMode
  Private _DbSaveMode As enumDbSaveMode
  Private _DbSaveFileMode As enumDbSaveFileMode
  Private _DbSaveInterval As Integer
  Private _DbSaveCount As Integer

  Private _DncMode As Boolean
  ''' <summary>
  ''' ProcessWindowStyle comes from System.Diagnostics, and its 0 value is
  ''' ProcessWindowStyle.Normal. The three window-style fields in this group therefore start as
  ''' Normal.
  ''' </summary>
  Private _DncWinStyle As ProcessWindowStyle
  Private _DncTextEditor As String
  Private _DncTextEditorArgs As String
  Private _DncTextEditorWinStyle As ProcessWindowStyle
  Private _DncCompareEditor As String
  Private _DncCompareEditorArgs As String
  Private _DncCompareEditorWinStyle As ProcessWindowStyle

  Private _ZipFileEntryExts As String
  Private _ZipVersionSubDir As String

  Private _DlgData_FilterMode As enumDlgData_FilterMode
  Private _DlgData_FilterMode_Add As enumDlgData_FilterMode
  Private _DlgData_Filter As String
  Private _DlgData_Filter_Add As String
  Private _DlgData_SubDirReplace As Boolean
  Private _DlgData_AcceptFilename As Boolean

  Private _PreFilterMode As enumPreFilter
  Private _PreFilterXDaysAgo As Integer
  Private _PreFilterLastX As Integer
  Private _PreFilterFirtsX As Integer

  Private _SqlOrderBy As Boolean
  Private _SqlSelectVisibleColumns As Boolean

  Private _FileSearchDepth As Integer
  ''' <summary>
  ''' Typed with EvteVik.enumFileSearchMode. Like the other enum fields, it starts at the enum's 0
  ''' value.
  ''' </summary>
  Private _FileSearchMode As EvteVik.enumFileSearchMode
  Private _FileSearchThumbsBbShow As Boolean
  Private _FileSearchErrorShow As Boolean
  ''' <summary>
  ''' Color fields start as Color.Empty. Color equality compares state and name as well as the ARGB
  ''' value, so Color.Empty is not equal even to Color.FromArgb(0), which has the same numbers.
  ''' </summary>
  Private _FileSearchBackColorFilesExist As Color
  Private _FileSearchBackColorNoFilesExist As Color
  Private _FileSystemWatcherInternalBufferSize As Integer
  Private _FilenamePrefix As String
  Private _FileSearchDoubleClickShellExecuteMode As Boolean

  Private _UgFilterRowAppearancebackColor As Color
  Private _UgFilterRowAppearanceForeColor As Color

  Private _UgFilterRowAppearanceActiveBackColor As Color
  Private _UgFilterRowAppearanceActiveForeColor As Color

  Private _UgRowAlternateAppearanceBackColor As Color
  Private _UgRowAlternateAppearanceForeColor As Color

  Private _UgSelectionOverlayColor As Color

  Private _UgActiveRowAppearanceBackColor As Color
  Private _UgActiveRowAppearanceForeColor As Color
  Private _UgActiveRowAppearanceFilterBackColor As Color
  Private _UgActiveRowAppearanceFilterForeColor As Color

  Private _UgDataErrorRowSelectorAppearanceBackColor As Color
  Private _UgDataErrorCellAppearanceForeColor As Color

  ''' <summary>
  ''' Point sizes are kept as Integer, so a fractional size such as 8.25 points cannot be held in
  ''' this field.
  ''' </summary>
  Private _UgAppearancFontDataSizeInPoints As Integer

  Private _UgCaptionVisible As Boolean

  ''' <summary>
  ''' Uses the Infragistics HAlign enum for caption text alignment. It starts at that enum's 0
  ''' value, like the other enum fields.
  ''' </summary>
  Private _UgCaptionAppearanceTextHAlign As HAlign
  Private _UgCaptionAppearanceFontDataSizeInPoints As Integer
  ''' <summary>
  ''' Infragistics DefaultableBoolean rather than Boolean. Besides True and False it can hold
  ''' Default, which leaves the setting to the appearance the grid would otherwise use.
  ''' </summary>
  Private _UgCaptionAppearanceFontDataBold As DefaultableBoolean
  Private _UgCaptionAppearanceForeColor As Color
  Private _UgCaptionAppearanceBackColor As Color

  Private _UgTemplateAddRowCellAppearance As Color
  Private _UgToolTipMode As Boolean
  Private _UgToolTipInitialDelay As Integer
  Private _UgToolTipAutoPopDelay As Integer

  ''' <summary>
  ''' The only Long field in the class. The explicit = 0 gives the same value a Long would have
  ''' without an initialiser.
  ''' </summary>
  Private _MultiProgramCallStart As Long = 0
  Private _MultiProgramCallFormat As String = ""
  Private _MultiProgramCallField As String = ""
  Private _MultiProgramCallValuesField As String = ""
  Private _MultiProgramCallReadOnly As Boolean
  Private _MultiProgramCallValuesFieldOnTreeView As Boolean
  Private _MultiProgramCallValuesFieldExts As String

  ''' <summary>
  ''' A sleep amount and a DoEvents flag stored side by side. Each starts at its type default, 0 and
  ''' False.
  ''' </summary>
  Private _WinApiPostMessageSleep As Integer
  Private _WinApiPostMessageDoEvents As Boolean

  Private _FrmNcDataFilterRowWildcardMode As enumFilterRowWildcard
  Private _FrmNcDataFilterSpecialCharFields As String
  Private _FrmNcDataFilterSpecialCharMaxResultCount As Integer
  Private _FrmNcDataFilterRowDlg As Boolean

  ''' <summary>
  ''' _SapTimerInterval and _SapCsvEn are plain Integers starting at 0, with no bounds applied in
  ''' this class.
  ''' </summary>
  Private _SapTimerInterval As Integer
  Private _SapCsvEn As Integer
  Private _SapFilter As String

  Private _SapPrgCall As String
  Private _SapPrgArgs As String
  Private _SapDbs As String

  Private _MachineXmlWithDcKey As Boolean

  ''' <summary>
  ''' Two separate strings, one per priority setting, each starting as Nothing because neither has
  ''' an initialiser.
  ''' </summary>
  Private _CodeMeterFirmCodePriorityCam As String
  Private _CodeMeterFirmCodePriorityNst As String

  Private _UpdateDir As String

  Private _LayoutSave As Boolean

  Private _ImportFileDirValuesField As String = ""

  ''' <summary>
  ''' The five task timeouts are independent Integer fields, each starting at 0. This class gives
  ''' them no shared default and no range check.
  ''' </summary>
  Private _TaskTimeoutDataLoad As Integer
  Private _TaskTimeoutDropDown As Integer
  Private _TaskTimeoutCamFiles As Integer
  Private _TaskTimeoutDvrr As Integer
  Private _TaskTimeoutTask As Integer

  Private _UTbsMngRibbonVisible As Boolean

  ''' <summary>
  ''' The two KeyDownReturn settings are separate enums. Each starts at its enum's 0 value until
  ''' assigned.
  ''' </summary>
  Private _KeyDownReturnFilterMode As enumKeyDownReturnFilterMode
  Private _KeyDownReturnMode As enumKeyDownReturnMode

  '''<summary>
  '''Initialisierung
  '''</summary>
  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)

    ' Until LoadSettings runs, fields hold their declared defaults: Nothing for most strings, 0
    ' for numbers and enums, False for flags, and empty Color and Size values.
    MyBase.New()

    ' This must be assigned before anything reads AllUsersSettingsPath, which dereferences it.
    ' LoadSettings runs only after it is in place.
    _MelneNorSettings = objMelneNorSettings

    ' LoadSettings runs inside the constructor, so any exception it throws leaves New and the
    ' caller gets no instance. _SettingsChanged is not reset after this call. If loading assigns
    ' through the property setters, the object can already count as changed once construction
    ' ends.
    LoadSettings()

  End Sub

#Region "Properties"

#Region "General"

  ''' <summary>
  ''' There is no setter, so the grid shows this value read-only despite ReadOnly(False), and it
  ''' never affects _SettingsChanged.
  ''' </summary>
  <DisplayName("AllUsersSettingsPath"), Description("AllUsersSettingsPath")>
  <Category("General")>
  <LocalizedDisplayMode("99")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      ' The field is NonSerialized, so a deserialized instance has Nothing here and this getter
      ' throws NullReferenceException until the field is set again.
      Return _MelneNorSettings.Path
    End Get
  End Property

  ''' <summary>
  ''' The grid edits this through BrariTro.LocalizedDcKeyEditor. Whatever that editor returns
  ''' reaches the setter as Object and is turned into the stored String there.
  ''' </summary>
  <DisplayName("DataConnection"), Description("DataConnection")>
  <Category("General")>
  <LocalizedDisplayMode("100")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(BrariTro.LocalizedDcKeyEditor), GetType(UITypeEditor))>
  Public Property DcCnn() As Object
    Get
      ' Hands back the stored String as Object. A field that still holds Nothing is returned as
      ' Nothing, so callers must handle both before converting to text.
      Return _DcCnn
    End Get
    Set(ByVal Value As Object)
      ' DcCnn is typed Object but stored as String, so this comparison and the assignment below
      ' convert at run time; a value with no String conversion throws here instead of being
      ' stored.
      If _DcCnn <> Value Then
        _DcCnn = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' DcXml, DbDemo, DbStd and DcFrmSize are hidden from the grid, and their setters never raise
  ''' _SettingsChanged, so changing only these leaves the object marked unchanged.
  ''' </summary>
  <DisplayName("DcXml"), Description("DcXml")>
  <Category("General")>
  <LocalizedDisplayMode("81")>
  <[ReadOnly](True)>
  <Browsable(False)>
  Public Property DcXml() As String
    Get
      Return _DcXml
    End Get
    Set(ByVal Value As String)
      If _DcXml <> Value Then
        _DcXml = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' ReadOnly(True) and Browsable(False) only shape the property grid. Code can still assign DbDemo
  ''' and DbStd freely, and the assignments take effect.
  ''' </summary>
  <DisplayName("DbDemo"), Description("DbDemo")>
  <Category("General")>
  <LocalizedDisplayMode("82")>
  <[ReadOnly](True)>
  <Browsable(False)>
  Public Property DbDemo() As String
    Get
      Return _DbDemo
    End Get
    Set(ByVal Value As String)
      If _DbDemo <> Value Then
        _DbDemo = Value
      End If
    End Set
  End Property

  <DisplayName("DbStd"), Description("DbStd")>
  <Category("General")>
  <LocalizedDisplayMode("83")>
  <[ReadOnly](True)>
  <Browsable(False)>
  Public Property DbStd() As String
    Get
      Return _DbStd
    End Get
    Set(ByVal Value As String)
      If _DbStd <> Value Then
        _DbStd = Value
      End If
    End Set
  End Property

  <DisplayName("DcFrmSize"), Description("DcFrmSize")>
  <Category("General")>
  <LocalizedDisplayMode("84")>
  <[ReadOnly](True)>
  <Browsable(False)>
  Public Property DcFrmSize() As Size
    Get
      ' Returns a copy of the stored Size. Changing Width or Height on the returned value leaves
      ' _DcFrmSize as it was, so a change needs a fresh assignment through the setter.
      Return _DcFrmSize
    End Get
    Set(ByVal Value As Size)
      ' Size compares Width and Height together, so a change in either one counts as different.
      If _DcFrmSize <> Value Then
        _DcFrmSize = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The grid offers a list through LocalizedListBoxEditorLanguage. The setter itself accepts any
  ''' String, including values that list would not show.
  ''' </summary>
  <DisplayName("ApplicationLanguage"), Description("ApplicationLanguage")>
  <Category("General")>
  <LocalizedDisplayMode("102")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedListBoxEditorLanguage), GetType(UITypeEditor))>
  Public Property ApplicationLanguage() As String
    Get
      Return _ApplicationLanguage
    End Get
    Set(ByVal Value As String)
      ' Visual Basic string comparison treats Nothing and "" as equal, so switching between them
      ' neither stores the new value nor raises the flag. This holds for every String setter in
      ' the class.
      If _ApplicationLanguage <> Value Then
        _ApplicationLanguage = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The setter only stores the separator choice and raises the flag. It changes no culture or
  ''' number format itself.
  ''' </summary>
  <DisplayName("ApplicationNumberDecimalSeparator"), Description("ApplicationNumberDecimalSeparator")>
  <Category("General")>
  <LocalizedDisplayMode("103")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property ApplicationNumberDecimalSeparator() As enumNumberDecimalSeparator
    Get
      Return _ApplicationNumberDecimalSeparator
    End Get
    Set(ByVal Value As enumNumberDecimalSeparator)
      If _ApplicationNumberDecimalSeparator <> Value Then
        _ApplicationNumberDecimalSeparator = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "RecycleBin"

  ''' <summary>
  ''' LocalizedFolderNameEditor helps pick a folder in the grid. The setter does not check that the
  ''' path exists or can be written, so any text is stored.
  ''' </summary>
  <DisplayName("RecycleBinDir"), Description("RecycleBinDir")>
  <Category("RecycleBin")>
  <LocalizedDisplayMode("104")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFolderNameEditor), GetType(UITypeEditor))>
  Public Property RecycleBinDir() As String
    Get
      Return _RecycleBinDir
    End Get
    Set(ByVal Value As String)
      ' Only the stored text is compared; a path that names the same folder in a different
      ' spelling counts as a change.
      If _RecycleBinDir <> Value Then
        _RecycleBinDir = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Login"

  ''' <summary>
  ''' The login mode is stored independently of LoginUser and LoginUsers. Switching modes leaves
  ''' both user values as they were.
  ''' </summary>
  <DisplayName("LoginMode"), Description("LoginMode")>
  <Category("Login")>
  <LocalizedDisplayMode("105")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property LoginMode() As enumLoginMode
    Get
      Return _LoginMode
    End Get
    Set(ByVal Value As enumLoginMode)
      ' The enum setters store any value of the underlying type, including values that are not
      ' defined members of the enum.
      If _LoginMode <> Value Then
        _LoginMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' A single free-text user name. The setter stores it as entered, without trimming, and without
  ''' checking it against LoginUsers.
  ''' </summary>
  <DisplayName("LoginUser"), Description("LoginUser")>
  <Category("Login")>
  <LocalizedDisplayMode("106")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property LoginUser() As String
    Get
      Return _LoginUser
    End Get
    Set(ByVal Value As String)
      If _LoginUser <> Value Then
        _LoginUser = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("LoginUsers"), Description("LoginUsers")>
  <Category("Login")>
  <LocalizedDisplayMode("171")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property LoginUsers() As String
    Get
      Return _LoginUsers
    End Get
    Set(ByVal Value As String)
      If _LoginUsers <> Value Then
        _LoginUsers = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Mdi"

  ''' <summary>
  ''' This property has no numeric editor and no LocalizedMinMax attribute, unlike
  ''' DataTimerUpdateInterval, so the grid falls back to plain Integer entry.
  ''' </summary>
  <DisplayName("MdiTimerLockClearUserInterval"), Description("MdiTimerLockClearUserInterval")>
  <Category("Mdi")>
  <LocalizedDisplayMode("107")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property MdiTimerLockClearUserInterval() As Integer
    Get
      Return _MdiTimerLockClearUserInterval
    End Get
    Set(ByVal Value As Integer)
      ' Example: with the field at 30, assigning 30 changes nothing. Assigning 60 stores 60 and
      ' sets _SettingsChanged to True, and the flag stays True even if 30 is assigned back later.
      If _MdiTimerLockClearUserInterval <> Value Then
        _MdiTimerLockClearUserInterval = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Data"

  ''' <summary>
  ''' DataEditMode and DataSaveMode are separate enums with separate setters. Choosing one value
  ''' never forces or limits the other.
  ''' </summary>
  <DisplayName("DataEditMode"), Description("DataEditMode")>
  <Category("Data")>
  <LocalizedDisplayMode("109")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property DataEditMode() As enumDataEditMode
    Get
      Return _DataEditMode
    End Get
    Set(ByVal Value As enumDataEditMode)
      If _DataEditMode <> Value Then
        _DataEditMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("DataSaveMode"), Description("DataSaveMode")>
  <Category("Data")>
  <LocalizedDisplayMode("110")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property DataSaveMode() As enumDataSaveMode
    Get
      Return _DataSaveMode
    End Get
    Set(ByVal Value As enumDataSaveMode)
      If _DataSaveMode <> Value Then
        _DataSaveMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The numeric up-down converter and editor work with LocalizedMinMax to bound entry in the grid.
  ''' The setter compares and stores the plain Integer only.
  ''' </summary>
  <DisplayName("DataTimerUpdateInterval"), Description("DataTimerUpdateInterval")>
  <Category("Data")>
  <LocalizedDisplayMode("111")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
  <LocalizedMinMax(1, Integer.MaxValue, 1)>
  Public Property DataTimerUpdateInterval() As Integer
    Get
      Return _DataTimerUpdateInterval
    End Get
    Set(ByVal Value As Integer)
      ' The range 1 to Integer.MaxValue is enforced only by the grid editor; this setter stores
      ' any Integer, including 0 or negative values.
      If _DataTimerUpdateInterval <> Value Then
        _DataTimerUpdateInterval = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The filter string alternates a description and a pattern, separated by "|". Here that gives
  ''' two entries: *.txt and *.*.
  ''' </summary>
  <DisplayName("DataFileInfo"), Description("DataFileInfo")>
  <Category("Data")>
  <LocalizedDisplayMode("221")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedFileNameEditor), GetType(UITypeEditor))>
  <LocalizedFileNameEditorAttribute("Text Files (*.txt)|*.txt|All Files (*.*)|*.*", 0, True)>
  Public Property DataFileInfo() As String
    Get
      Return _DataFileInfo
    End Get
    Set(ByVal Value As String)
      ' Only the text of the path is compared. A file name that changes only in letter case still
      ' counts as a change and raises the flag.
      If _DataFileInfo <> Value Then
        _DataFileInfo = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("DataFileInfoEn"), Description("DataFileInfoEn")>
  <Category("Data")>
  <LocalizedDisplayMode("222")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property DataFileInfoEn() As Integer
    Get
      Return _DataFileInfoEn
    End Get
    Set(ByVal Value As Integer)
      ' Any Integer is accepted, because no range attribute or check applies here, unlike the
      ' interval properties above.
      If _DataFileInfoEn <> Value Then
        _DataFileInfoEn = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' DataFileInfoMode is an enumDataFile choice stored on its own. Changing it does not clear or
  ''' rewrite DataFileInfo or DataFileInfoEn.
  ''' </summary>
  <DisplayName("DataFileInfoMode"), Description("DataFileInfoMode")>
  <Category("Data")>
  <LocalizedDisplayMode("223")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property DataFileInfoMode() As enumDataFile
    Get
      Return _DataFileInfoMode
    End Get
    Set(ByVal Value As enumDataFile)
      If _DataFileInfoMode <> Value Then
        _DataFileInfoMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' DataReleased and DataArchive are independent flags. Both may be True at once, as no setter
  ''' here compares them.
  ''' </summary>
  <DisplayName("DataReleased"), Description("DataReleased")>
  <Category("Data")>
  <LocalizedDisplayMode("113")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property DataReleased() As Boolean
    Get
      Return _DataReleased
    End Get
    Set(ByVal Value As Boolean)
      If _DataReleased <> Value Then
        _DataReleased = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("DataArchive"), Description("DataArchive")>
  <Category("Data")>
  <LocalizedDisplayMode("184")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property DataArchive() As Boolean
    Get
      Return _DataArchive
    End Get
    Set(ByVal Value As Boolean)
      If _DataArchive <> Value Then
        _DataArchive = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Shown through LocalizedEnumConverter. The grid works with enum members, while code may assign
  ''' any value of the underlying type.
  ''' </summary>
  <DisplayName("DataLastEdit"), Description("DataLastEdit")>
  <Category("Data")>
  <LocalizedDisplayMode("169")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property DataLastEdit() As enumDataLastEdit
    Get
      Return _DataLastEdit
    End Get
    Set(ByVal Value As enumDataLastEdit)
      If _DataLastEdit <> Value Then
        _DataLastEdit = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The numeric editor with LocalizedMinMax starting at 0 lets the grid accept 0 here, which
  ''' DataTimerUpdateInterval's editor would refuse.
  ''' </summary>
  <DisplayName("DataVisibleRowsRefreshTimerInterval"), Description("DataVisibleRowsRefreshTimerInterval")>
  <Category("Data")>
  <LocalizedDisplayMode("173")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedNumericUpDownTypeConverter))>
  <Editor(GetType(LocalizedNumericUpDownTypeEditor), GetType(UITypeEditor))>
  <LocalizedMinMax(0, Integer.MaxValue, 1)>
  Public Property DataVisibleRowsRefreshTimerInterval() As Integer
    Get
      Return _DataVisibleRowsRefreshTimerInterval
    End Get
    Set(ByVal Value As Integer)
      ' The lower bound here is 0, not 1 as for DataTimerUpdateInterval. The bound lives only in
      ' the grid editor; this setter accepts any Integer.
      If _DataVisibleRowsRefreshTimerInterval <> Value Then
        _DataVisibleRowsRefreshTimerInterval = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' A flag that only gets stored here. Turning it on or off raises _SettingsChanged and touches no
  ''' other setting.
  ''' </summary>
  <DisplayName("DataLeftMouseClickEdit"), Description("DataLeftMouseClickEdit")>
  <Category("Data")>
  <LocalizedDisplayMode("174")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property DataLeftMouseClickEdit() As Boolean
    Get
      Return _DataLeftMouseClickEdit
    End Get
    Set(ByVal Value As Boolean)
      If _DataLeftMouseClickEdit <> Value Then
        _DataLeftMouseClickEdit = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Peps"

  ''' <summary>
  ''' PepsMode is shown as an enum through LocalizedEnumConverter. Switching it leaves every other
  ''' Peps setting as it was, because none of these setters reads another field.
  ''' </summary>
  <DisplayName("PepsMode"), Description("PepsMode")>
  <Category("Peps")>
  <LocalizedDisplayMode("114")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property PepsMode() As enumPepsMode
    Get
      Return _PepsMode
    End Get
    Set(ByVal Value As enumPepsMode)
      If _PepsMode <> Value Then
        _PepsMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Free text with no list editor or converter. The grid shows a plain text box, and the setter
  ''' stores whatever string arrives.
  ''' </summary>
  <DisplayName("PepsCountry"), Description("PepsCountry")>
  <Category("Peps")>
  <LocalizedDisplayMode("115")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PepsCountry() As String
    Get
      Return _PepsCountry
    End Get
    Set(ByVal Value As String)
      If _PepsCountry <> Value Then
        _PepsCountry = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The argument string is stored exactly as entered. This class does not split, quote or check
  ''' it.
  ''' </summary>
  <DisplayName("PepsCmdArgs"), Description("PepsCmdArgs")>
  <Category("Peps")>
  <LocalizedDisplayMode("116")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PepsCmdArgs() As String
    Get
      Return _PepsCmdArgs
    End Get
    Set(ByVal Value As String)
      If _PepsCmdArgs <> Value Then
        _PepsCmdArgs = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PepsIniSetDirNc"), Description("PepsIniSetDirNc")>
  <Category("Peps")>
  <LocalizedDisplayMode("117")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property PepsIniSetDirNc() As Boolean
    Get
      Return _PepsIniSetDirNc
    End Get
    Set(ByVal Value As Boolean)
      If _PepsIniSetDirNc <> Value Then
        _PepsIniSetDirNc = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PepsExes"), Description("PepsExes")>
  <Category("Peps")>
  <LocalizedDisplayMode("118")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property PepsExes() As String
    Get
      Return _PepsExes
    End Get
    Set(ByVal Value As String)
      If _PepsExes <> Value Then
        _PepsExes = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PepsMacroFigIns"), Description("PepsMacroFigIns")>
  <Category("Peps")>
  <LocalizedDisplayMode("119")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PepsMacroFigIns() As String
    Get
      Return _PepsMacroFigIns
    End Get
    Set(ByVal Value As String)
      If _PepsMacroFigIns <> Value Then
        _PepsMacroFigIns = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PepsMacroFigInsExts"), Description("PepsMacroFigInsExts")>
  <Category("Peps")>
  <LocalizedDisplayMode("120")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property PepsMacroFigInsExts() As String
    Get
      Return _PepsMacroFigInsExts
    End Get
    Set(ByVal Value As String)
      If _PepsMacroFigInsExts <> Value Then
        _PepsMacroFigInsExts = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Because the flag and PepsMacroFileImport are separate properties, setting both in one step
  ''' raises _SettingsChanged once for each real change; the flag stays True after either.
  ''' </summary>
  <DisplayName("PepsMacroFileImportKbf"), Description("PepsMacroFileImportKbf")>
  <Category("Peps")>
  <LocalizedDisplayMode("121")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property PepsMacroFileImportKbf() As Boolean
    Get
      Return _PepsMacroFileImportKbf
    End Get
    Set(ByVal Value As Boolean)
      If _PepsMacroFileImportKbf <> Value Then
        _PepsMacroFileImportKbf = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Before any assignment this returns "" rather than Nothing, so a caller testing for Nothing
  ''' alone will not see it as unset.
  ''' </summary>
  <DisplayName("PepsMacroFileImport"), Description("PepsMacroFileImport")>
  <Category("Peps")>
  <LocalizedDisplayMode("122")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PepsMacroFileImport() As String
    Get
      Return _PepsMacroFileImport
    End Get
    Set(ByVal Value As String)
      If _PepsMacroFileImport <> Value Then
        _PepsMacroFileImport = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PepsFileImportExts"), Description("PepsFileImportExts")>
  <Category("Peps")>
  <LocalizedDisplayMode("123")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property PepsFileImportExts() As String
    Get
      Return _PepsFileImportExts
    End Get
    Set(ByVal Value As String)
      If _PepsFileImportExts <> Value Then
        _PepsFileImportExts = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' PepsCamCadMode uses its own enumPepsCamCadMode, shown through LocalizedEnumConverter. It
  ''' starts at that enum's 0 value.
  ''' </summary>
  <DisplayName("PepsCamCadMode"), Description("PepsCamCadMode")>
  <Category("Peps")>
  <LocalizedDisplayMode("124")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property PepsCamCadMode() As enumPepsCamCadMode
    Get
      Return _PepsCamCadMode
    End Get
    Set(ByVal Value As enumPepsCamCadMode)
      If _PepsCamCadMode <> Value Then
        _PepsCamCadMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' This Kbf flag and PepsMacroSheetOpen below are stored independently. The flag can be True
  ''' while the macro string is still empty.
  ''' </summary>
  <DisplayName("PepsMacroSheetOpenKbf"), Description("PepsMacroSheetOpenKbf")>
  <Category("Peps")>
  <LocalizedDisplayMode("125")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property PepsMacroSheetOpenKbf() As Boolean
    Get
      Return _PepsMacroSheetOpenKbf
    End Get
    Set(ByVal Value As Boolean)
      If _PepsMacroSheetOpenKbf <> Value Then
        _PepsMacroSheetOpenKbf = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PepsMacroSheetOpen"), Description("PepsMacroSheetOpen")>
  <Category("Peps")>
  <LocalizedDisplayMode("126")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PepsMacroSheetOpen() As String
    Get
      Return _PepsMacroSheetOpen
    End Get
    Set(ByVal Value As String)
      If _PepsMacroSheetOpen <> Value Then
        _PepsMacroSheetOpen = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only stores the flag. Nothing in this class creates a directory when it is set.
  ''' </summary>
  <DisplayName("PepsPrgCallDirNcCreate"), Description("PepsPrgCallDirNcCreate")>
  <Category("Peps")>
  <LocalizedDisplayMode("127")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property PepsPrgCallDirNcCreate() As Boolean
    Get
      Return _PepsPrgCallDirNcCreate
    End Get
    Set(ByVal Value As Boolean)
      If _PepsPrgCallDirNcCreate <> Value Then
        _PepsPrgCallDirNcCreate = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "OptiCam"

  ''' <summary>
  ''' The two tri-state OptiCam properties keep their values whether OptiCamMode is True or False,
  ''' because no setter here reads another property.
  ''' </summary>
  <DisplayName("OptiCamMode"), Description("OptiCamMode")>
  <Category("OptiCam")>
  <LocalizedDisplayMode("128")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property OptiCamMode() As Boolean
    Get
      Return _OptiCamMode
    End Get
    Set(ByVal Value As Boolean)
      If _OptiCamMode <> Value Then
        _OptiCamMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Tri-state values go through LocalizedEnumConverter like the other enums. Code may still store
  ''' any value of the underlying type.
  ''' </summary>
  <DisplayName("OptiCam_P2C_ALLOW_MACHINE_CHANGE"), Description("OptiCam_P2C_ALLOW_MACHINE_CHANGE")>
  <Category("OptiCam")>
  <LocalizedDisplayMode("129")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property OptiCam_P2C_ALLOW_MACHINE_CHANGE() As enumOptiCamTriStateBoolean
    Get
      Return _OptiCam_P2C_ALLOW_MACHINE_CHANGE
    End Get
    Set(ByVal Value As enumOptiCamTriStateBoolean)
      If _OptiCam_P2C_ALLOW_MACHINE_CHANGE <> Value Then
        _OptiCam_P2C_ALLOW_MACHINE_CHANGE = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("OptiCam_P2C_USE_DOC_FOLDER"), Description("OptiCam_P2C_USE_DOC_FOLDER")>
  <Category("OptiCam")>
  <LocalizedDisplayMode("130")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property OptiCam_P2C_USE_DOC_FOLDER() As enumOptiCamTriStateBoolean
    Get
      Return _OptiCam_P2C_USE_DOC_FOLDER
    End Get
    Set(ByVal Value As enumOptiCamTriStateBoolean)
      If _OptiCam_P2C_USE_DOC_FOLDER <> Value Then
        _OptiCam_P2C_USE_DOC_FOLDER = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "PrimaryKey"

  <DisplayName("PrimaryKeySynchron"), Description("PrimaryKeySynchron")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("131")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property PrimaryKeySynchron() As Boolean
    Get
      Return _PrimaryKeySynchron
    End Get
    Set(ByVal Value As Boolean)
      If _PrimaryKeySynchron <> Value Then
        _PrimaryKeySynchron = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' PrimaryKeyMode is stored separately from the length, step and casing settings. Changing it
  ''' does not reset them.
  ''' </summary>
  <DisplayName("PrimaryKeyMode"), Description("PrimaryKeyMode")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("132")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property PrimaryKeyMode() As enumPrimaryKeyMode
    Get
      Return _PrimaryKeyMode
    End Get
    Set(ByVal Value As enumPrimaryKeyMode)
      If _PrimaryKeyMode <> Value Then
        _PrimaryKeyMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The three PrimaryKey Integer properties have no editor bounds. Example: NumLength 12 with
  ''' MaxLength 8 is stored as given, because no setter compares the two.
  ''' </summary>
  <DisplayName("PrimaryKeyMaxLength"), Description("PrimaryKeyMaxLength")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("133")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PrimaryKeyMaxLength() As Integer
    Get
      Return _PrimaryKeyMaxLength
    End Get
    Set(ByVal Value As Integer)
      If _PrimaryKeyMaxLength <> Value Then
        _PrimaryKeyMaxLength = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PrimaryKeyNumLength"), Description("PrimaryKeyNumLength")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("134")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PrimaryKeyNumLength() As Integer
    Get
      Return _PrimaryKeyNumLength
    End Get
    Set(ByVal Value As Integer)
      If _PrimaryKeyNumLength <> Value Then
        _PrimaryKeyNumLength = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("PrimaryKeyNumStep"), Description("PrimaryKeyNumStep")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("135")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property PrimaryKeyNumStep() As Integer
    Get
      Return _PrimaryKeyNumStep
    End Get
    Set(ByVal Value As Integer)
      If _PrimaryKeyNumStep <> Value Then
        _PrimaryKeyNumStep = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' CharacterCasing values are Normal 0, Upper 1 and Lower 2. Assigning Upper over a stored Normal
  ''' stores 1 and raises _SettingsChanged.
  ''' </summary>
  <DisplayName("PrimaryKeyCharacterCasing"), Description("PrimaryKeyCharacterCasing")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("136")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property PrimaryKeyCharacterCasing() As CharacterCasing
    Get
      Return _PrimaryKeyCharacterCasing
    End Get
    Set(ByVal Value As CharacterCasing)
      If _PrimaryKeyCharacterCasing <> Value Then
        _PrimaryKeyCharacterCasing = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' PartNumberUnique sits in the PrimaryKey category but is stored independently of the key
  ''' settings above it.
  ''' </summary>
  <DisplayName("PartNumberUnique"), Description("PartNumberUnique")>
  <Category("PrimaryKey")>
  <LocalizedDisplayMode("137")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property PartNumberUnique() As Boolean
    Get
      Return _PartNumberUnique
    End Get
    Set(ByVal Value As Boolean)
      If _PartNumberUnique <> Value Then
        _PartNumberUnique = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "WebBrowser"

  ''' <summary>
  ''' The extensions are kept as one String edited through LocalizedStrArrayEditor. The setter
  ''' compares the whole text, so reordering the same entries counts as a change.
  ''' </summary>
  <DisplayName("WebBrowserExts"), Description("WebBrowserExts")>
  <Category("WebBrowser")>
  <LocalizedDisplayMode("138")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <Editor(GetType(LocalizedStrArrayEditor), GetType(UITypeEditor))>
  Public Property WebBrowserExts() As String
    Get
      Return _WebBrowserExts
    End Get
    Set(ByVal Value As String)
      If _WebBrowserExts <> Value Then
        _WebBrowserExts = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' WebBrowserTimerInterval and WebBrowserFileCopyTimeout have no numeric editor or bounds, so 0
  ''' or negative values are stored as given.
  ''' </summary>
  <DisplayName("WebBrowserTimerInterval"), Description("WebBrowserTimerInterval")>
  <Category("WebBrowser")>
  <LocalizedDisplayMode("139")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property WebBrowserTimerInterval() As Integer
    Get
      Return _WebBrowserTimerInterval
    End Get
    Set(ByVal Value As Integer)
      If _WebBrowserTimerInterval <> Value Then
        _WebBrowserTimerInterval = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("WebBrowserFileCopyTimeout"), Description("WebBrowserFileCopyTimeout")>
  <Category("WebBrowser")>
  <LocalizedDisplayMode("140")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property WebBrowserFileCopyTimeout() As Integer
    Get
      Return _WebBrowserFileCopyTimeout
    End Get
    Set(ByVal Value As Integer)
      If _WebBrowserFileCopyTimeout <> Value Then
        _WebBrowserFileCopyTimeout = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Elc"

  ''' <summary>
  ''' The only property in the Elc category. It stores a flag and raises _SettingsChanged on a real
  ''' change, as the others do.
  ''' </summary>
  <DisplayName("ElcMode"), Description("ElcMode")>
  <Category("Elc")>
  <LocalizedDisplayMode("141")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property ElcMode() As Boolean
    Get
      Return _ElcMode
    End Get
    Set(ByVal Value As Boolean)
      If _ElcMode <> Value Then
        _ElcMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#Region "Nesting"

  ''' <summary>
  ''' Turning NstMode off does not clear or reset the Nesting settings below. They keep their values
  ''' for when it is turned on again.
  ''' </summary>
  <DisplayName("NstMode"), Description("NstMode")>
  <Category("Nesting")>
  <LocalizedDisplayMode("142")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
  Public Property NstMode() As Boolean
    Get
      Return _NstMode
    End Get
    Set(ByVal Value As Boolean)
      If _NstMode <> Value Then
        _NstMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' A plain Integer with no unit or range applied here. 0 and negative values are stored as given.
  ''' </summary>
  <DisplayName("NstWaitTime"), Description("NstWaitTime")>
  <Category("Nesting")>
  <LocalizedDisplayMode("143")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property NstWaitTime() As Integer
    Get
      Return _NstWaitTime
    End Get
    Set(ByVal Value As Integer)
      If _NstWaitTime <> Value Then
        _NstWaitTime = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' NstPrgName and NstShtOpenMacro are free text, stored as entered with no check that they name
  ''' anything that exists.
  ''' </summary>
  <DisplayName("NstPrgName"), Description("NstPrgName")>
  <Category("Nesting")>
  <LocalizedDisplayMode("144")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property NstPrgName() As String
    Get
      Return _NstPrgName
    End Get
    Set(ByVal Value As String)
      If _NstPrgName <> Value Then
        _NstPrgName = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstShtOpenMacro"), Description("NstShtOpenMacro")>
  <Category("Nesting")>
  <LocalizedDisplayMode("145")>
  <[ReadOnly](False)>
  <Browsable(True)>
  Public Property NstShtOpenMacro() As String
    Get
      Return _NstShtOpenMacro
    End Get
    Set(ByVal Value As String)
      If _NstShtOpenMacro <> Value Then
        _NstShtOpenMacro = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The grid sees enumNstPepsShellMode through LocalizedEnumConverter, while the value itself
  ''' lives in the Integer field _NstPepsShell.
  ''' </summary>
  <DisplayName("NstPepsShell"), Description("NstPepsShell")>
  <Category("Nesting")>
  <LocalizedDisplayMode("146")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstPepsShell() As enumNstPepsShellMode
    Get
      ' CType from Integer to an enum never fails. A stored 7, for example, comes back as enum
      ' value 7 even if no member has that value.
      Return CType(_NstPepsShell, enumNstPepsShellMode)
    End Get
    Set(ByVal Value As enumNstPepsShellMode)
      ' The change check uses the Integer form. Example: with 2 stored, assigning the member worth
      ' 2 does nothing, and a member worth 3 stores 3 and raises the flag.
      If _NstPepsShell <> CInt(Value) Then
        _NstPepsShell = CInt(Value)
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The selection flags below all use enumNstMode and the same compare-then-store pattern.
  ''' Changing one never changes another.
  ''' </summary>
  <DisplayName("NstSelFlagPrtAsm"), Description("NstSelFlagPrtAsm")>
  <Category("Nesting")>
  <LocalizedDisplayMode("147")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagPrtAsm() As enumNstMode
    Get
      Return _NstSelFlagPrtAsm
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagPrtAsm <> Value Then
        _NstSelFlagPrtAsm = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstSelFlagAsmPrt"), Description("NstSelFlagAsmPrt")>
  <Category("Nesting")>
  <LocalizedDisplayMode("148")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagAsmPrt() As enumNstMode
    Get
      Return _NstSelFlagAsmPrt
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagAsmPrt <> Value Then
        _NstSelFlagAsmPrt = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstSelFlagOrdPrt"), Description("NstSelFlagOrdPrt")>
  <Category("Nesting")>
  <LocalizedDisplayMode("149")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagOrdPrt() As enumNstMode
    Get
      Return _NstSelFlagOrdPrt
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagOrdPrt <> Value Then
        _NstSelFlagOrdPrt = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstSelFlagOrdAsm"), Description("NstSelFlagOrdAsm")>
  <Category("Nesting")>
  <LocalizedDisplayMode("150")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagOrdAsm() As enumNstMode
    Get
      Return _NstSelFlagOrdAsm
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagOrdAsm <> Value Then
        _NstSelFlagOrdAsm = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstSelFlagCfgOrd"), Description("NstSelFlagCfgOrd")>
  <Category("Nesting")>
  <LocalizedDisplayMode("151")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagCfgOrd() As enumNstMode
    Get
      Return _NstSelFlagCfgOrd
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagCfgOrd <> Value Then
        _NstSelFlagCfgOrd = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstSelFlagCfgPrt"), Description("NstSelFlagCfgPrt")>
  <Category("Nesting")>
  <LocalizedDisplayMode("152")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagCfgPrt() As enumNstMode
    Get
      Return _NstSelFlagCfgPrt
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagCfgPrt <> Value Then
        _NstSelFlagCfgPrt = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstSelFlagCfgSht"), Description("NstSelFlagCfgSht")>
  <Category("Nesting")>
  <LocalizedDisplayMode("165")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstSelFlagCfgSht() As enumNstMode
    Get
      Return _NstSelFlagCfgSht
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstSelFlagCfgSht <> Value Then
        _NstSelFlagCfgSht = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' The configuration settings from here on share the enumNstMode type with the selection flags
  ''' above. They are still stored in separate fields.
  ''' </summary>
  <DisplayName("NstCfgLockedMachine"), Description("NstCfgLockedMachine")>
  <Category("Nesting")>
  <LocalizedDisplayMode("170")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstCfgLockedMachine() As enumNstMode
    Get
      Return _NstCfgLockedMachine
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstCfgLockedMachine <> Value Then
        _NstCfgLockedMachine = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstCfgPrtNewMachine"), Description("NstCfgPrtNewMachine")>
  <Category("Nesting")>
  <LocalizedDisplayMode("176")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstCfgPrtNewMachine() As enumNstMode
    Get
      Return _NstCfgPrtNewMachine
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstCfgPrtNewMachine <> Value Then
        _NstCfgPrtNewMachine = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstCfgPrtSelMachine"), Description("NstCfgPrtSelMachine")>
  <Category("Nesting")>
  <LocalizedDisplayMode("179")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstCfgPrtSelMachine() As enumNstMode
    Get
      Return _NstCfgPrtSelMachine
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstCfgPrtSelMachine <> Value Then
        _NstCfgPrtSelMachine = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  <DisplayName("NstCfgShtNewRel"), Description("NstCfgShtNewRel")>
  <Category("Nesting")>
  <LocalizedDisplayMode("181")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstCfgShtNewRel() As enumNstMode
    Get
      Return _NstCfgShtNewRel
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstCfgShtNewRel <> Value Then
        _NstCfgShtNewRel = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' NstRecordDeleteMode reuses enumNstMode rather than a delete-specific enum. It is stored like
  ''' the other Nesting settings and raises _SettingsChanged on a real change.
  ''' </summary>
  <DisplayName("NstRecordDeleteMode"), Description("NstRecordDeleteMode")>
  <Category("Nesting")>
  <LocalizedDisplayMode("182")>
  <[ReadOnly](False)>
  <Browsable(True)>
  <TypeConverter(GetType(LocalizedEnumConverter))>
  Public Property NstRecordDeleteMode() As enumNstMode
    Get
      Return _NstRecordDeleteMode
    End Get
    Set(ByVal Value As enumNstMode)
      If _NstRecordDeleteMode <> Value Then
        _NstRecordDeleteMode = Value
        _SettingsChanged = True
      End If
    End Set
  End Property

#End Region

#End Region

End Class
