' Reads the shared, all-users configuration out of _MelneNorSettings into the class's private
' backing fields and converts each stored item to its field's type: text, whole numbers, a Long,
' flags, colors, enums and grid-appearance values. One Try block covers the whole load, so the
' conversions run strictly from top to bottom, and a failure partway leaves some fields with new
' values and the rest with old ones. _SettingsChanged is cleared only when the load reaches the
' end; after a failed load the flag keeps the value it had before the call.
Partial Public Class clsPGAllUsersSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings

#Region "ISettings Implementation"
    ''' <summary>
    ''' Copies every shared setting from _MelneNorSettings into its backing field in one pass, in
    ''' the order listed. The first read or conversion that throws ends the pass. Fields assigned
    ''' before it already hold the new values, and every later field keeps what it held before. The
    ''' error is only shown, not rethrown, so callers see a normal return either way.
    ''' </summary>
    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        ' A single Try wraps all the assignments, so no setting has its own fallback. One bad
        ' entry stops every setting listed after it, including unrelated ones further down such as
        ' colors and timeouts.
        Try
            ' Each key string below must match, character for character, the name the value is
            ' stored under in _MelneNorSettings; the field name next to it plays no part in the
            ' lookup. If Item returns Nothing instead of throwing, CType gives Nothing for String
            ' fields, 0 for Integer fields and False for Boolean fields. Such a field then takes a
            ' default value without ending the pass.
            With _MelneNorSettings
                ' String targets accept any stored value that VB can turn into text; a stored
                ' number 5, for example, becomes "5".
                _DcCnn = CType(.Item("DcCnn"), String)
                _DcXml = CType(.Item("DcXml"), String)
                _DbDemo = CType(.Item("DbDemo"), String)
                _DbStd = CType(.Item("DbStd"), String)
                _ApplicationLanguage = CType(.Item("ApplicationLanguage"), String)
                ' Most enum settings are read in two steps: the item is first converted to
                ' Integer, then cast to the enum. The second cast does no range check, so a stored
                ' 9 gives an enumNumberDecimalSeparator holding 9 even if no member has that
                ' value. Only the first step can throw, for example on non-numeric text.
                _ApplicationNumberDecimalSeparator = CType(CType(.Item("ApplicationNumberDecimalSeparator"), Integer), enumNumberDecimalSeparator)
                _RecycleBinDir = CType(.Item("RecycleBinDir"), String)
                _LoginMode = CType(CType(.Item("LoginMode"), Integer), enumLoginMode)
                _LoginUser = CType(.Item("LoginUser"), String)
                _LoginUsers = CType(.Item("LoginUsers"), String)
                ' Converting stored text or a floating value to Integer parses and rounds it the
                ' VB way. "250" gives 250, 2.5 gives 2 and 3.5 gives 4, because halves round to
                ' even. Text such as "abc" throws InvalidCastException and ends the load at this
                ' line.
                _MdiTimerLockClearUserInterval = CType(.Item("MdiTimerLockClearUserInterval"), Integer)
                _DataEditMode = CType(CType(.Item("DataEditMode"), Integer), enumDataEditMode)
                _DataSaveMode = CType(CType(.Item("DataSaveMode"), Integer), enumDataSaveMode)
                _DataTimerUpdateInterval = CType(.Item("DataTimerUpdateInterval"), Integer)
                _DataFileInfo = CType(.Item("DataFileInfo"), String)
                ' _DataFileInfoEn is kept as a plain Integer rather than a Boolean or enum, so any
                ' whole number is accepted as stored.
                _DataFileInfoEn = CType(.Item("DataFileInfoEn"), Integer)
                _DataFileInfoMode = CType(CType(.Item("DataFileInfoMode"), Integer), enumDataFile)
                ' Boolean conversion accepts a stored Boolean, a number (zero gives False and any
                ' other number gives True) or the text "True" or "False". Text that is neither a
                ' Boolean word nor a number throws.
                _DataReleased = CType(.Item("DataReleased"), Boolean)
                _DataArchive = CType(.Item("DataArchive"), Boolean)
                ' Unlike most enum settings here, this one is cast straight from the stored object
                ' to enumDataLastEdit, without the explicit Integer step. DlgData_FilterMode,
                ' DlgData_FilterMode_Add, FileSearchMode and FrmNcDataFilterRowWildcardMode below
                ' are read the same way.
                _DataLastEdit = CType(.Item("DataLastEdit"), enumDataLastEdit)
                _DataVisibleRowsRefreshTimerInterval = CType(.Item("DataVisibleRowsRefreshTimerInterval"), Integer)
                _DataLeftMouseClickEdit = CType(.Item("DataLeftMouseClickEdit"), Boolean)
                _PepsMode = CType(CType(.Item("PepsMode"), Integer), enumPepsMode)
                _PepsCountry = CType(.Item("PepsCountry"), String)
                _PepsCmdArgs = CType(.Item("PepsCmdArgs"), String)
                _PepsIniSetDirNc = CType(.Item("PepsIniSetDirNc"), Boolean)
                _PepsExes = CType(.Item("PepsExes"), String)
                _PepsMacroFigIns = CType(.Item("PepsMacroFigIns"), String)
                _PepsMacroFigInsExts = CType(.Item("PepsMacroFigInsExts"), String)
                ' CBool here and CType(…, Boolean) elsewhere are the same VB conversion, so these
                ' flags follow the same rules as the other Boolean settings.
                _PepsMacroFileImportKbf = CBool(.Item("PepsMacroFileImportKbf"))
                _PepsMacroFileImport = CType(.Item("PepsMacroFileImport"), String)
                _PepsFileImportExts = CType(.Item("PepsFileImportExts"), String)
                _PepsCamCadMode = CType(CType(.Item("PepsCamCadMode"), Integer), enumPepsCamCadMode)
                _PepsMacroSheetOpenKbf = CBool(.Item("PepsMacroSheetOpenKbf"))
                _PepsMacroSheetOpen = CType(.Item("PepsMacroSheetOpen"), String)
                _PepsPrgCallDirNcCreate = CType(.Item("PepsPrgCallDirNcCreate"), Boolean)
                _OptiCamMode = CType(.Item("OptiCamMode"), Boolean)
                ' Both OptiCam tri-state values go through the Integer-then-enum path. Each must
                ' therefore be stored as a number or as numeric text.
                _OptiCam_P2C_ALLOW_MACHINE_CHANGE = CType(CType(.Item("OptiCam_P2C_ALLOW_MACHINE_CHANGE"), Integer), enumOptiCamTriStateBoolean)
                _OptiCam_P2C_USE_DOC_FOLDER = CType(CType(.Item("OptiCam_P2C_USE_DOC_FOLDER"), Integer), enumOptiCamTriStateBoolean)
                _PrimaryKeySynchron = CBool(.Item("PrimaryKeySynchron"))
                _PrimaryKeyMode = CType(CType(.Item("PrimaryKeyMode"), Integer), enumPrimaryKeyMode)
                _PrimaryKeyMaxLength = CType(.Item("PrimaryKeyMaxLength"), Integer)
                _PrimaryKeyNumLength = CType(.Item("PrimaryKeyNumLength"), Integer)
                _PrimaryKeyNumStep = CType(.Item("PrimaryKeyNumStep"), Integer)
                ' CharacterCasing is the Windows Forms text-box casing enum. The stored value is
                ' cast to it directly, with no check that it names a member.
                _PrimaryKeyCharacterCasing = CType(.Item("PrimaryKeyCharacterCasing"), CharacterCasing)
                _PartNumberUnique = CBool(.Item("PartNumberUnique"))
                _WebBrowserExts = CType(.Item("WebBrowserExts"), String)
                _WebBrowserTimerInterval = CType(.Item("WebBrowserTimerInterval"), Integer)
                _WebBrowserFileCopyTimeout = CType(.Item("WebBrowserFileCopyTimeout"), Integer)
                _ElcMode = CType(.Item("ElcMode"), Boolean)
                _NstMode = CType(.Item("NstMode"), Boolean)
                _NstWaitTime = CType(.Item("NstWaitTime"), Integer)
                _NstPrgName = CType(.Item("NstPrgName"), String)
                _NstShtOpenMacro = CType(.Item("NstShtOpenMacro"), String)
                _NstPepsShell = CType(.Item("NstPepsShell"), Integer)
                ' The selection and configuration flags from here down to NstRecordDeleteMode all
                ' use enumNstMode, so every one of them reads the same set of numeric codes.
                _NstSelFlagPrtAsm = CType(CType(.Item("NstSelFlagPrtAsm"), Integer), enumNstMode)
                _NstSelFlagAsmPrt = CType(CType(.Item("NstSelFlagAsmPrt"), Integer), enumNstMode)
                _NstSelFlagOrdPrt = CType(CType(.Item("NstSelFlagOrdPrt"), Integer), enumNstMode)
                _NstSelFlagOrdAsm = CType(CType(.Item("NstSelFlagOrdAsm"), Integer), enumNstMode)
                _NstSelFlagCfgOrd = CType(CType(.Item("NstSelFlagCfgOrd"), Integer), enumNstMode)
                _NstSelFlagCfgPrt = CType(CType(.Item("NstSelFlagCfgPrt"), Integer), enumNstMode)
                _NstSelFlagCfgSht = CType(CType(.Item("NstSelFlagCfgSht"), Integer), enumNstMode)
                _NstCfgLockedMachine = CType(CType(.Item("NstCfgLockedMachine"), Integer), enumNstMode)
                _NstCfgPrtNewMachine = CType(CType(.Item("NstCfgPrtNewMachine"), Integer), enumNstMode)
                _NstCfgPrtSelMachine = CType(CType(.Item("NstCfgPrtSelMachine"), Integer), enumNstMode)
                _NstCfgShtNewRel = CType(CType(.Item("NstCfgShtNewRel"), Integer), enumNstMode)
                _NstRecordDeleteMode = CType(CType(.Item("NstRecordDeleteMode"), Integer), enumNstMode)
                _NstOffsetMode = CType(.Item("NstOffsetMode"), Integer)
                _NstPrgNestComment = CType(.Item("NstPrgNestComment"), String)
                _NstPrtComparison = CType(.Item("NstPrtComparison"), String)
                _NstCfgPrgClipboardCopy = CType(.Item("NstCfgPrgClipboardCopy"), String)
                _DbCompactMode = CType(CType(.Item("DbCompactMode"), Integer), enumDbCompactMode)
                _DbSaveMode = CType(CType(.Item("DbSaveMode"), Integer), enumDbSaveMode)
                _DbSaveFileMode = CType(CType(.Item("DbSaveFileMode"), Integer), enumDbSaveFileMode)
                _DbSaveInterval = CType(.Item("DbSaveInterval"), Integer)
                _DbSaveCount = CType(.Item("DbSaveCount"), Integer)
                _DncMode = CType(.Item("DncMode"), Boolean)
                ' ProcessWindowStyle is the System.Diagnostics enum used when a process is
                ' started. It is read here for the Dnc window and below for the text editor and
                ' the compare editor.
                _DncWinStyle = CType(.Item("DncWinStyle"), ProcessWindowStyle)
                _DncTextEditor = CType(.Item("DncTextEditor"), String)
                _DncTextEditorArgs = CType(.Item("DncTextEditorArgs"), String)
                _DncTextEditorWinStyle = CType(.Item("DncTextEditorWinStyle"), ProcessWindowStyle)
                _DncCompareEditor = CType(.Item("DncCompareEditor"), String)
                _DncCompareEditorArgs = CType(.Item("DncCompareEditorArgs"), String)
                _DncCompareEditorWinStyle = CType(.Item("DncCompareEditorWinStyle"), ProcessWindowStyle)
                _ZipFileEntryExts = CType(.Item("ZipFileEntryExts"), String)
                _ZipVersionSubDir = CType(.Item("ZipVersionSubDir"), String)
                _DlgData_FilterMode = CType(.Item("DlgData_FilterMode"), enumDlgData_FilterMode)
                _DlgData_Filter = CType(.Item("DlgData_Filter"), String)
                _DlgData_FilterMode_Add = CType(.Item("DlgData_FilterMode_Add"), enumDlgData_FilterMode)
                _DlgData_Filter_Add = CType(.Item("DlgData_Filter_Add"), String)
                _DlgData_SubDirReplace = CType(.Item("DlgData_SubDirReplace"), Boolean)
                _DlgData_AcceptFilename = CType(.Item("DlgData_AcceptFilename"), Boolean)
                _PreFilterMode = CType(CType(.Item("PreFilterMode"), Integer), enumPreFilter)
                _PreFilterXDaysAgo = CType(.Item("PreFilterXDaysAgo"), Integer)
                _PreFilterLastX = CType(.Item("PreFilterLastX"), Integer)
                _PreFilterFirtsX = CType(.Item("PreFilterFirtsX"), Integer)
                _FileSearchDepth = CType(.Item("FileSearchDepth"), Integer)
                _FileSearchMode = CType(.Item("FileSearchMode"), EvteVik.enumFileSearchMode)
                _FileSearchThumbsBbShow = CType(.Item("FileSearchThumbsBbShow"), Boolean)
                _FileSearchErrorShow = CType(.Item("FileSearchErrorShow"), Boolean)
                ' Color settings are cast directly from the stored item, without first being
                ' converted through Integer or String.
                _FileSearchBackColorFilesExist = CType(.Item("FileSearchBackColorFilesExist"), Color)
                _FileSearchBackColorNoFilesExist = CType(.Item("FileSearchBackColorNoFilesExist"), Color)
                _FileSystemWatcherInternalBufferSize = CType(.Item("FileSystemWatcherInternalBufferSize"), Integer)
                _FilenamePrefix = CType(.Item("FilenamePrefix"), String)
                _FileSearchDoubleClickShellExecuteMode = CType(.Item("FileSearchDoubleClickShellExecuteMode"), Boolean)
                ' The key spells BackColor with a capital B, while the field uses a lower-case b.
                ' Only the key string matters for the lookup.
                _UgFilterRowAppearancebackColor = CType(.Item("UgFilterRowAppearanceBackColor"), Color)
                _UgFilterRowAppearanceForeColor = CType(.Item("UgFilterRowAppearanceForeColor"), Color)
                _UgFilterRowAppearanceActiveBackColor = CType(.Item("UgFilterRowAppearanceActiveBackColor"), Color)
                _UgFilterRowAppearanceActiveForeColor = CType(.Item("UgFilterRowAppearanceActiveForeColor"), Color)
                _UgRowAlternateAppearanceBackColor = CType(.Item("UgRowAlternateAppearanceBackColor"), Color)
                _UgRowAlternateAppearanceForeColor = CType(.Item("UgRowAlternateAppearanceForeColor"), Color)
                _UgSelectionOverlayColor = CType(.Item("UgSelectionOverlayColor"), Color)
                _UgActiveRowAppearanceBackColor = CType(.Item("UgActiveRowAppearanceBackColor"), Color)
                _UgActiveRowAppearanceForeColor = CType(.Item("UgActiveRowAppearanceForeColor"), Color)
                _UgActiveRowAppearanceFilterBackColor = CType(.Item("UgActiveRowAppearanceFilterBackColor"), Color)
                _UgActiveRowAppearanceFilterForeColor = CType(.Item("UgActiveRowAppearanceFilterForeColor"), Color)
                _UgDataErrorRowSelectorAppearanceBackColor = CType(.Item("UgDataErrorRowSelectorAppearanceBackColor"), Color)
                _UgDataErrorCellAppearanceForeColor = CType(.Item("UgDataErrorCellAppearanceForeColor"), Color)
                _UgAppearancFontDataSizeInPoints = CType(.Item("UgAppearancFontDataSizeInPoints"), Integer)
                _UgCaptionVisible = CType(.Item("UgCaptionVisible"), Boolean)
                ' HAlign and DefaultableBoolean are Infragistics enums. Like the Color values
                ' around them, they are cast directly from the stored item.
                _UgCaptionAppearanceTextHAlign = CType(.Item("UgCaptionAppearanceTextHAlign"), Infragistics.Win.HAlign)
                _UgCaptionAppearanceFontDataSizeInPoints = CType(.Item("UgCaptionAppearanceFontDataSizeInPoints"), Integer)
                _UgCaptionAppearanceFontDataBold = CType(.Item("UgCaptionAppearanceFontDataBold"), Infragistics.Win.DefaultableBoolean)
                _UgCaptionAppearanceForeColor = CType(.Item("UgCaptionAppearanceForeColor"), Color)
                _UgCaptionAppearanceBackColor = CType(.Item("UgCaptionAppearanceBackColor"), Color)
                _UgTemplateAddRowCellAppearance = CType(.Item("UgTemplateAddRowCellAppearance"), Color)
                _UgToolTipMode = CType(.Item("UgToolTipMode"), Boolean)
                _UgToolTipInitialDelay = CType(.Item("UgToolTipInitialDelay"), Integer)
                _UgToolTipAutoPopDelay = CType(.Item("UgToolTipAutoPopDelay"), Integer)
                ' MultiProgramCallStart is the only setting read as a Long. A stored value above
                ' the Integer range is kept here, whereas the same value would raise an
                ' OverflowException in an Integer conversion.
                _MultiProgramCallStart = CType(.Item("MultiProgramCallStart"), Long)
                _MultiProgramCallFormat = CType(.Item("MultiProgramCallFormat"), String)
                _MultiProgramCallField = CType(.Item("MultiProgramCallField"), String)
                _MultiProgramCallValuesField = CType(.Item("MultiProgramCallValuesField"), String)
                _MultiProgramCallReadOnly = CType(.Item("MultiProgramCallReadOnly"), Boolean)
                _MultiProgramCallValuesFieldOnTreeView = CType(.Item("MultiProgramCallValuesFieldOnTreeView"), Boolean)
                _MultiProgramCallValuesFieldExts = CType(.Item("MultiProgramCallValuesFieldExts"), String)
                _WinApiPostMessageSleep = CType(.Item("WinApiPostMessageSleep"), Integer)
                _WinApiPostMessageDoEvents = CType(.Item("WinApiPostMessageDoEvents"), Boolean)
                ' The wildcard mode takes the direct enum cast, while the special-character result
                ' count just below is a plain Integer with no upper or lower bound applied.
                _FrmNcDataFilterRowWildcardMode = CType(.Item("FrmNcDataFilterRowWildcardMode"), enumFilterRowWildcard)
                _FrmNcDataFilterSpecialCharFields = CType(.Item("FrmNcDataFilterSpecialCharFields"), String)
                _FrmNcDataFilterSpecialCharMaxResultCount = CType(.Item("FrmNcDataFilterSpecialCharMaxResultCount"), Integer)
                _FrmNcDataFilterRowDlg = CType(.Item("FrmNcDataFilterRowDlg"), Boolean)
                _SapTimerInterval = CType(.Item("SapTimerInterval"), Integer)
                _SapCsvEn = CType(.Item("SapCsvEn"), Integer)
                _SapFilter = CType(.Item("SapFilter"), String)
                _SapPrgCall = CType(.Item("SapPrgCall"), String)
                _SapPrgArgs = CType(.Item("SapPrgArgs"), String)
                _SapDbs = CType(.Item("SapDbs"), String)
                _MachineXmlWithDcKey = CType(.Item("MachineXmlWithDcKey"), Boolean)
                _SqlOrderBy = CType(.Item("SqlOrderBy"), Boolean)
                _SqlSelectVisibleColumns = CType(.Item("SqlSelectVisibleColumns"), Boolean)
                _CodeMeterFirmCodePriorityCam = CType(.Item("CodeMeterFirmCodePriorityCam"), String)
                _CodeMeterFirmCodePriorityNst = CType(.Item("CodeMeterFirmCodePriorityNst"), String)
                _UpdateDir = CType(.Item("UpdateDir"), String)
                _LayoutSave = CType(.Item("LayoutSave"), Boolean)
                _ImportFileDirValuesField = CType(.Item("ImportFileDirValuesField"), String)
                ' The five task timeout values are plain Integers. No minimum is enforced, so zero
                ' or negative numbers are stored exactly as read.
                _TaskTimeoutDataLoad = CType(.Item("TaskTimeoutDataLoad"), Integer)
                _TaskTimeoutDropDown = CType(.Item("TaskTimeoutDropDown"), Integer)
                _TaskTimeoutCamFiles = CType(.Item("TaskTimeoutCamFiles"), Integer)
                _TaskTimeoutDvrr = CType(.Item("TaskTimeoutDvrr"), Integer)
                _TaskTimeoutTask = CType(.Item("TaskTimeoutTask"), Integer)
                _UTbsMngRibbonVisible = CType(.Item("UTbsMngRibbonVisible"), Boolean)
                ' The two key-down settings are the last entries. The flag below is cleared only
                ' if the load gets past both of them without an exception.
                _KeyDownReturnFilterMode = CType(CType(.Item("KeyDownReturnFilterMode"), Integer), enumKeyDownReturnFilterMode)
                _KeyDownReturnMode = CType(CType(.Item("KeyDownReturnMode"), Integer), enumKeyDownReturnMode)
            End With
            ' This line runs only after every assignment above has succeeded. When any conversion
            ' throws, control jumps past it, so _SettingsChanged keeps its earlier value even
            ' though some fields have already been overwritten.
            _SettingsChanged = False
        Catch excpt As Exception
            ' excpt.ToString puts the exception type, message and stack trace into a critical
            ' message box. The box is modal, so the calling thread waits until the user closes it
            ' before LoadSettings returns.
            MsgBox(excpt.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
