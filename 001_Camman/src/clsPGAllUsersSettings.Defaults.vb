' Fills a settings store with a default value for each key listed that is not already present, so
' values the user has saved are kept and only missing keys are added. Before any keys are touched,
' the three database configuration paths are passed to a global default setter. Two defaults act
' on disk: the recycle bin folder is created when its key is missing, and the store is saved when
' its file does not exist yet. Any exception ends the run early and is shown in a message box. The
' nested enumerations give each option a numeric XML code and a display text.
Option Strict Off
Option Explicit On

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors

Imports MelneNor.DconnGlobal
Imports MelneNorSettings
Imports EvteVik
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO

Partial Public Class clsPGAllUsersSettings
  Inherits GalbeVex.LocalizedObject
  Implements SettingsIface.ISettings

#Region "Shared Methods"
  ''' <summary>
  ''' Changes the store it is given in place; the parameter itself is never reassigned. Running it
  ''' again on the same store changes nothing that is already set. A null store throws on the first
  ''' ContainsKey, and the Catch below handles it.
  ''' </summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    ' Everything runs inside a single Try. An exception partway through leaves the earlier keys
    ' set, leaves the later keys missing, and skips the final Save.
    Try
      ' Datenbank-Configuration-Dateipfad setzen
      BrariTro.BrariTroGlobal.SetDcDefaults(EvteVik.EvteVik.DcXml(), EvteVik.EvteVik.DbStd(), EvteVik.EvteVik.DbDemo())

      ' One variable holds each key name, so every key literal is written once and used by both
      ' the ContainsKey check and the assignment.
      Dim strName As String = ""

      strName = "DcXml"
      ' Each line follows the same guard: a key already in the store is never overwritten, even if
      ' its stored value has a different type from the default. Option Strict Off allows values of
      ' any type to be assigned through the indexer.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = EvteVik.EvteVik.DcXml()
      strName = "DbDemo"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = EvteVik.EvteVik.DbDemo()
      strName = "DbStd"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = EvteVik.EvteVik.DbStd()

      ' DcFrmSize
      strName = "DcFrmSize"
      ' Size.Empty is 0 by 0. Until a real size is stored, that is the value readers see.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = System.Drawing.Size.Empty

      strName = "ApplicationLanguage"
      ' Takes the two-letter ISO code of the culture current at first run, for example "de" under
      ' a German culture. Because it is stored as a string, a later change of culture does not
      ' replace it.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = System.Windows.Forms.Application.CurrentCulture.TwoLetterISOLanguageName
      strName = "ApplicationNumberDecimalSeparator"
      ' The enum member is stored, not a number. The serialized form therefore depends on how the
      ' store writes enums.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNumberDecimalSeparator.ndsDefault

      strName = "RecycleBinDir"
      ' The folder is created only while the key is absent. If the user later sets another path or
      ' deletes the folder, this step does not create it again.
      If Not objSt.ContainsKey(strName) Then
        Dim strDir As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "RecycleBin")
        ' CreateDirectory also creates missing parent folders. If it fails, for example because
        ' access is denied, control jumps to the Catch and none of the later defaults are set.
        If Not Directory.Exists(strDir) Then Directory.CreateDirectory(strDir)
        objSt(strName) = strDir
      End If

      strName = "LoginMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumLoginMode.System
      strName = "LoginUser"

      strName = "LoginUsers"

      strName = "MdiTimerLockClearUserInterval"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 60000
      strName = "DataEditMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumDataEditMode.SingleEdit
      strName = "DataSaveMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumDataSaveMode.Question
      strName = "DataTimerUpdateInterval"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 500

      strName = "DataFileInfo"
      strName = "DataFileInfoEn"
      ' Stored as the plain integer 1252. For SapCsvEn further down, the same number is first
      ' passed through clsSap.GetCodeSet.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 1252

      strName = "DataFileInfoMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumDataFile.Standard

      strName = "DataReleased"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True
      strName = "DataArchive"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True
      strName = "DataLastEdit"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "DataVisibleRowsRefreshTimerInterval"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0

      strName = "DataLeftMouseClickEdit"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "PepsMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumPepsMode.MultiMode
      strName = "PepsCountry"
      ' Stored as a string so the leading zero is kept; as an integer it would become 49.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "049"
      strName = "PepsCmdArgs"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "-f camman"
      strName = "PepsIniSetDirNc"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True
      strName = "PepsExes"
      ' A semicolon-separated list of four file names, and each entry begins with a backslash.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "\pepsfab.exe;\pepscut.exe;\solidcut.exe;\solidcuta.exe"
      strName = "PepsMacroFigIns"
      ' The {0} placeholder sits inside single quotes, so whatever fills it is quoted in the macro
      ' text.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "call @@vdmins '{0}'"
      strName = "PepsMacroFigInsExts"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "*.vdm"

      strName = "PepsMacroFileImportKbf"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True

      strName = "PepsMacroFileImport"
      ' Same form as the macro above, with a second argument that is an empty pair of single
      ' quotes.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "call @@FileImport '{0}' ''"
      strName = "PepsFileImportExts"
      ' A semicolon-separated list of wildcard patterns, each of the form "*.ext".
      ' PepsMacroFigInsExts above uses the same form with a single entry.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "*.par;*.vdm;*.sat;*.iges;*.igs;*.x_t;*.xmt;*.step;*.stp;*.prt;*.asm;*.model;*.mod;*.exp;*.session;*.CATproduct;*.idas;*.vda;*.stl;*.cim;*.dgk;*.powershape;*.psm;*.vrml;*.ipt;*.sedirect;*.ics;*.med;*.dwg;*.dxf;*.span;*.sldprt"

      strName = "PepsCamCadMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumPepsCamCadMode.CamCadStd

      strName = "PepsMacroSheetOpenKbf"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True
      strName = "PepsMacroSheetOpen"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "call nsh"

      strName = "PepsPrgCallDirNcCreate"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "OptiCamMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "OptiCam_P2C_ALLOW_MACHINE_CHANGE"
      ' Uses a three-state enum rather than a Boolean, so the value can be something other than
      ' plain true or false.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumOptiCamTriStateBoolean.BooleanTrue

      strName = "OptiCam_P2C_USE_DOC_FOLDER"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumOptiCamTriStateBoolean.BooleanTrue

      strName = "PrimaryKeySynchron"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True
      strName = "PrimaryKeyMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumPrimaryKeyMode.Standard
      strName = "PrimaryKeyMaxLength"
      ' The three numeric primary-key settings below all start at 0.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0
      strName = "PrimaryKeyNumLength"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0
      strName = "PrimaryKeyNumStep"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0
      strName = "PrimaryKeyCharacterCasing"
      ' CharacterCasing.Normal is the Windows Forms value that leaves the case of text unchanged.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = CharacterCasing.Normal

      strName = "PartNumberUnique"

      strName = "WebBrowserExts"
      ' Wildcard list in "*.ext" form. ZipFileEntryExts below uses ".ext" without the asterisk, so
      ' code that reads these two lists deals with different formats.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "*.pdf;*.set;*.html;*.htm;*.doc;*.docx;*.xls;*.xlsx;*.dxf"
      strName = "WebBrowserTimerInterval"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 900

      strName = "WebBrowserFileCopyTimeout"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 2000

      strName = "ElcMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "NstMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False
      strName = "NstWaitTime"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 1000
      strName = "NstPrgName"
      ' If read as a .NET custom date-time format, yy, MM, dd and HH each give two digits for
      ' year, month, day and 24-hour hour.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "PyyMMddHH"

      strName = "NstShtOpenMacro"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "call nsh"

      strName = "NstPepsShell"
      ' Every Nst flag from here through NstRecordDeleteMode starts as NstOff.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff

      strName = "NstSelFlagPrtAsm"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstSelFlagAsmPrt"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstSelFlagOrdPrt"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstSelFlagOrdAsm"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstSelFlagCfgOrd"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstSelFlagCfgPrt"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstSelFlagCfgSht"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff

      strName = "NstCfgLockedMachine"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstCfgPrtNewMachine"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstCfgPrtSelMachine"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstCfgShtNewRel"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff


      strName = "NstRecordDeleteMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstMode.NstOff
      strName = "NstOffsetMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumNstOffsetMode.Offset

      strName = "NstPrgNestComment"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""
      strName = "NstPrtComparison"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""
      strName = "NstCfgPrgClipboardCopy"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""

      strName = "DbCompactMode"
      ' Stored as the integer 0, not as an enum member. In enumDbCompactMode, XML code "0" is
      ' NotCompact.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0

      strName = "DbSaveMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0

      strName = "DbSaveFileMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumDbSaveFileMode.db

      strName = "DbSaveInterval"
      ' Together with DbSaveCount below, these are plain integers; no range is checked here.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 1

      strName = "DbSaveCount"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 3

      strName = "DncMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "DncWinStyle"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ProcessWindowStyle.Normal

      strName = "DncTextEditor"
      ' The $(...) tokens are stored as literal text and are not expanded at this point.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "$(WinPath)\notepad.exe"
      strName = "DncTextEditorArgs"
      ' Chr(34) is a double quote, so the stored text is "$(FullFile)" including the quotes. A
      ' path containing spaces then stays one argument.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Chr(34) & "$(FullFile)" & Chr(34)
      strName = "DncTextEditorWinStyle"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ProcessWindowStyle.Normal

      strName = "DncCompareEditor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "$(Pf64Path)\WinMerge\WinMergeU.exe"
      strName = "DncCompareEditorArgs"
      ' Produces two separately quoted tokens divided by one space: "$(FullFileNc)"
      ' "$(FullFileOpt)".
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Chr(34) & "$(FullFileNc)" & Chr(34) & " " & Chr(34) & "$(FullFileOpt)" & Chr(34)

      strName = "DncCompareEditorWinStyle"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ProcessWindowStyle.Normal

      strName = "ZipFileEntryExts"
      ' Extensions here start with a dot and have no asterisk, unlike the wildcard lists above.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ".gem;.xml;.tap;.vdm;.step;.stp"
      strName = "ZipVersionSubDir"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "Version"

      ' DlgData
      strName = "DlgData_FilterMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumDlgData_FilterMode.Filter

      strName = "DlgData_Filter"
      ' Field names separated by semicolons. The comment line below repeats the value.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "Filename;Programnumber"
      '    Filename;Programnumber

      strName = "DlgData_FilterMode_Add"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumDlgData_FilterMode.FilterRow

      strName = "DlgData_Filter_Add"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = String.Empty

      strName = "DlgData_SubDirReplace"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "DlgData_AcceptFilename"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "PreFilterMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumPreFilter.Off

      strName = "PreFilterXDaysAgo"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 30
      strName = "PreFilterLastX"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 100
      strName = "PreFilterFirtsX"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 100

      strName = "FileSearchDepth"
      ' -1 is stored as the search depth; every other count in this method defaults to a
      ' non-negative number.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = -1

      strName = "FileSearchMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumFileSearchMode.Standard
      strName = "FileSearchThumbsBbShow"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False
      strName = "FileSearchErrorShow"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "FileSearchBackColorFilesExist"
      ' Color.Empty sets no colour, while the next key sets WhiteSmoke, so only one of the two
      ' search states gets a visible colour by default.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty
      strName = "FileSearchBackColorNoFilesExist"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.WhiteSmoke

      strName = "FileSystemWatcherInternalBufferSize"
      ' 8192 matches the documented default of FileSystemWatcher.InternalBufferSize, which is 8
      ' KB.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 8192

      strName = "FilenamePrefix"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = String.Empty

      strName = "FileSearchDoubleClickShellExecuteMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True

      strName = "UgFilterRowAppearanceBackColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Ivory
      strName = "UgFilterRowAppearanceForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty
      strName = "UgFilterRowAppearanceActiveBackColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.LightGoldenrodYellow
      strName = "UgFilterRowAppearanceActiveForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty

      strName = "UgRowAlternateAppearanceBackColor"
      ' SystemColors values come from the Windows colour scheme rather than fixed RGB values.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = SystemColors.Control
      strName = "UgRowAlternateAppearanceForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Black

      strName = "UgSelectionOverlayColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = SystemColors.Highlight
      strName = "UgActiveRowAppearanceBackColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = SystemColors.InactiveCaptionText
      strName = "UgActiveRowAppearanceForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = SystemColors.HighlightText
      strName = "UgActiveRowAppearanceFilterBackColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.LemonChiffon
      strName = "UgActiveRowAppearanceFilterForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty

      strName = "UgDataErrorRowSelectorAppearanceBackColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Red
      strName = "UgDataErrorCellAppearanceForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Red

      strName = "UgAppearancFontDataSizeInPoints"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 9

      strName = "UgCaptionVisible"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "UgCaptionAppearanceTextHAlign"
      ' HAlign.Default and DefaultableBoolean.Default below are the Default members of the
      ' Infragistics.Win enums. The font size next to them is -1 rather than a point size.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = HAlign.Default
      strName = "UgCaptionAppearanceFontDataSizeInPoints"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = -1
      strName = "UgCaptionAppearanceFontDataBold"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = DefaultableBoolean.Default
      strName = "UgCaptionAppearanceForeColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty
      strName = "UgCaptionAppearanceBackColor"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty

      strName = "UgTemplateAddRowCellAppearance"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = Color.Empty

      strName = "UgToolTipMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "UgToolTipInitialDelay"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 300
      strName = "UgToolTipAutoPopDelay"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 5000

      ' MultiProgramCall
      strName = "MultiProgramCallStart"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 1
      strName = "MultiProgramCallFormat"
      ' If used as a .NET numeric format, "000000" pads to six digits, so the start value 1 would
      ' become "000001".
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "000000"
      strName = "MultiProgramCallField"
      ' Both values are field names as strings, Long05 for the call field and Memo05 for the
      ' values field.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "Long05"
      strName = "MultiProgramCallValuesField"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "Memo05"
      strName = "MultiProgramCallReadOnly"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False
      strName = "MultiProgramCallValuesFieldOnTreeView"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False
      strName = "MultiProgramCallValuesFieldExts"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "*.vdm"

      strName = "WinApiPostMessageSleep"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 100

      strName = "WinApiPostMessageDoEvents"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True

      'FrmNc
      strName = "FrmNcDataFilterRowWildcardMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumFilterRowWildcard.frwBoth

      strName = "FrmNcDataFilterSpecialCharFields"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""
      strName = "FrmNcDataFilterSpecialCharMaxResultCount"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 30

      strName = "FrmNcDataFilterRowDlg"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "SapTimerInterval"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 0
      strName = "SapCsvEn"
      ' GetCodeSet runs only when the key is missing, and its result is what gets stored, not the
      ' number 1252.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = clsSap.GetCodeSet(1252)
      strName = "SapFilter"
      ' A filter expression containing numbered $(n) tokens, each inside single quotes. The tokens
      ' are stored unexpanded.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "Ordernumber = '$(19)' AND Text06 = '$(32)'"
      strName = "SapPrgCall"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "$(AppPath)\PluginExePriteRenExcel.exe"
      strName = "SapPrgArgs"
      ' Argument template with named and numbered $(...) tokens, stored as literal text.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "/hwnd $(hwnd) /f $(Temp)\CamInfo.xml /t $(20) /g $(21)"
      strName = "SapDbs"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = "Auftrag"

      strName = "MachineXmlWithDcKey"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = False

      strName = "SqlOrderBy"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True
      strName = "SqlSelectVisibleColumns"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True

      strName = "CodeMeterFirmCodePriorityCam"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""
      strName = "CodeMeterFirmCodePriorityNst"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""

      strName = "UpdateDir"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""

      strName = "LayoutSave"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True

      strName = "ImportFileDirValuesField"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = ""

      strName = "TaskTimeoutDataLoad"
      ' All five task timeouts share the value 300.
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 300
      strName = "TaskTimeoutDropDown"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 300
      strName = "TaskTimeoutCamFiles"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 300
      strName = "TaskTimeoutDvrr"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 300
      strName = "TaskTimeoutTask"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = 300

      strName = "UTbsMngRibbonVisible"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = True

      strName = "KeyDownReturnFilterMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumKeyDownReturnFilterMode.ReturnStandard
      strName = "KeyDownReturnMode"
      If Not objSt.ContainsKey(strName) Then objSt(strName) = enumKeyDownReturnMode.ReturnStandard

      ' Saves only when no file exists at the store's path, so the first run writes all defaults
      ' to disk. When the file already exists, keys added by this run stay only in memory until
      ' something else saves the store.
      If Not File.Exists(objSt.Path) Then objSt.Save()
    Catch ex As Exception
      ' The exception is swallowed after the message. The caller continues with a store that may
      ' be only partly filled and has not been saved.
      MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
    End Try
  End Sub
#End Region ' Shared Methods

#Region "Enumerations"
  ''' <summary>
  ''' In each enum, Description gives the display text and XmlEnumAttribute fixes the serialized
  ''' value as a numeric string. Renaming a member does not change what XmlSerializer writes, but
  ''' changing a code stops existing files from mapping back to the same member.
  ''' </summary>
  Public Enum enumDataEditMode
    <System.ComponentModel.Description("SingleEdit"), System.Xml.Serialization.XmlEnumAttribute("0")> SingleEdit
    ''' <summary>
    ''' The member names are shortened forms of their descriptions; the description carries the full
    ''' text.
    ''' </summary>
    <System.ComponentModel.Description("SingleEditWithVersionReleased"), System.Xml.Serialization.XmlEnumAttribute("1")> SingleEditVerRel
    <System.ComponentModel.Description("SingleEditWithVersionReleasedAndStored"), System.Xml.Serialization.XmlEnumAttribute("2")> SingleEditVerRelStored
    <System.ComponentModel.Description("FreeEdit"), System.Xml.Serialization.XmlEnumAttribute("3")> FreeEdit
    <System.ComponentModel.Description("MultiEdit"), System.Xml.Serialization.XmlEnumAttribute("4")> MultiEdit
  End Enum

  ''' <summary>
  ''' Codes 0 to 2 choose what is treated as last edited: row and program call, row only, or program
  ''' call only.
  ''' </summary>
  Public Enum enumDataLastEdit
    <System.ComponentModel.Description("Row and Programcall"), System.Xml.Serialization.XmlEnumAttribute("0")> LastEditRowAndPrg
    <System.ComponentModel.Description("Row"), System.Xml.Serialization.XmlEnumAttribute("1")> LastEditRow
    <System.ComponentModel.Description("Programcall"), System.Xml.Serialization.XmlEnumAttribute("2")> LastEditPrg
  End Enum

  Public Enum enumDataSaveMode
    <System.ComponentModel.Description("NoQuestion"), System.Xml.Serialization.XmlEnumAttribute("0")> NoQuestion
    <System.ComponentModel.Description("Question"), System.Xml.Serialization.XmlEnumAttribute("1")> Question
  End Enum

  ''' <summary>
  ''' The XML codes run from 0 to 2, and Standard (code "0") is the member the defaults above store
  ''' for DataFileInfoMode.
  ''' </summary>
  Public Enum enumDataFile
    <System.ComponentModel.Description("Standard"), System.Xml.Serialization.XmlEnumAttribute("0")> Standard
    <System.ComponentModel.Description("Caption"), System.Xml.Serialization.XmlEnumAttribute("1")> Caption
    <System.ComponentModel.Description("Old"), System.Xml.Serialization.XmlEnumAttribute("2")> Old
  End Enum

  ''' <summary>
  ''' Code "2" stands for asking before compacting, as opposed to the fixed choices at codes "0" and
  ''' "1".
  ''' </summary>
  Public Enum enumDbCompactMode
    <System.ComponentModel.Description("not compact"), System.Xml.Serialization.XmlEnumAttribute("0")> NotCompact
    <System.ComponentModel.Description("compact"), System.Xml.Serialization.XmlEnumAttribute("1")> Compact
    <System.ComponentModel.Description("ask before compact"), System.Xml.Serialization.XmlEnumAttribute("2")> AskBeforeCompact
  End Enum

#End Region ' Enumerations

End Class
