' Writes the current value of each of the class's settings backing fields into the
' _MelneNorSettings store and then persists it, as the SaveSettings member of
' SettingsIface.ISettings. Control runs straight through. Every field is assigned to the store's
' Item indexer under a fixed string key, and a single Save call follows the last assignment. Only
' after Save returns is the shared _SettingsChanged flag cleared. Any exception from an assignment
' or from Save ends the sequence, is shown to the user in a message box and is not passed to the
' caller. So the only trace of a failure that this method leaves is that _SettingsChanged keeps
' its prior value.
Imports System.ComponentModel

Partial Public Class clsPGAllUsersSettings
    Inherits GalbeVex.LocalizedObject
    Implements SettingsIface.ISettings

#Region "ISettings Implementations"
    ''' <summary>
    ''' Takes no arguments and returns nothing, reading only instance fields. Callers get no error
    ''' result, because every failure is handled inside.
    ''' </summary>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        ' One Try wraps both the writes and the Save. A failure at any key therefore skips every
        ' later write, the Save call and the flag reset alike.
        Try
            ' With evaluates _MelneNorSettings once. If it is Nothing, the first .Item access
            ' raises a NullReferenceException, which lands in the Catch below, and nothing is
            ' saved.
            With _MelneNorSettings
                ' DataBase
                .Item("DcCnn") = _DcCnn
                .Item("ApplicationLanguage") = _ApplicationLanguage
                .Item("ApplicationNumberDecimalSeparator") = _ApplicationNumberDecimalSeparator
                .Item("RecycleBinDir") = _RecycleBinDir
                ' Login
                .Item("LoginMode") = _LoginMode
                ' LoginUser and LoginUsers are separate keys one letter apart, and swapping them
                ' would overwrite the other entry.
                .Item("LoginUser") = _LoginUser
                .Item("LoginUsers") = _LoginUsers
                .Item("MdiTimerLockClearUserInterval") = _MdiTimerLockClearUserInterval
                ' Data
                .Item("DataEditMode") = _DataEditMode
                .Item("DataSaveMode") = _DataSaveMode
                .Item("DataTimerUpdateInterval") = _DataTimerUpdateInterval
                .Item("DataFileInfo") = _DataFileInfo
                ' DataFileInfo, DataFileInfoEn and DataFileInfoMode are three distinct entries
                ' written side by side, each from its own field.
                .Item("DataFileInfoEn") = _DataFileInfoEn
                .Item("DataFileInfoMode") = _DataFileInfoMode
                .Item("DataReleased") = _DataReleased
                .Item("DataArchive") = _DataArchive
                .Item("DataLastEdit") = _DataLastEdit
                .Item("DataVisibleRowsRefreshTimerInterval") = _DataVisibleRowsRefreshTimerInterval
                .Item("DataLeftMouseClickEdit") = _DataLeftMouseClickEdit
                ' PEPS
                .Item("PepsMode") = _PepsMode
                .Item("PepsCountry") = _PepsCountry
                .Item("PepsCmdArgs") = _PepsCmdArgs
                .Item("PepsIniSetDirNc") = _PepsIniSetDirNc
                .Item("PepsExes") = _PepsExes
                .Item("PepsMacroFigIns") = _PepsMacroFigIns
                .Item("PepsMacroFigInsExts") = _PepsMacroFigInsExts
                .Item("PepsMacroFileImportKbf") = _PepsMacroFileImportKbf
                .Item("PepsMacroFileImport") = _PepsMacroFileImport
                .Item("PepsFileImportExts") = _PepsFileImportExts
                .Item("PepsCamCadMode") = _PepsCamCadMode
                .Item("PepsMacroSheetOpenKbf") = _PepsMacroSheetOpenKbf
                .Item("PepsMacroSheetOpen") = _PepsMacroSheetOpen
                .Item("PepsPrgCallDirNcCreate") = _PepsPrgCallDirNcCreate
                ' The OptiCam entries sit under the PEPS header. The headers are only comments,
                ' and the grouping has no effect on what is stored.
                .Item("OptiCamMode") = _OptiCamMode
                .Item("OptiCam_P2C_ALLOW_MACHINE_CHANGE") = _OptiCam_P2C_ALLOW_MACHINE_CHANGE
                .Item("OptiCam_P2C_USE_DOC_FOLDER") = _OptiCam_P2C_USE_DOC_FOLDER
                ' keys
                .Item("PrimaryKeySynchron") = _PrimaryKeySynchron
                .Item("PrimaryKeyMode") = _PrimaryKeyMode
                .Item("PrimaryKeyMaxLength") = _PrimaryKeyMaxLength
                .Item("PrimaryKeyNumLength") = _PrimaryKeyNumLength
                .Item("PrimaryKeyNumStep") = _PrimaryKeyNumStep
                .Item("PrimaryKeyCharacterCasing") = _PrimaryKeyCharacterCasing
                .Item("PartNumberUnique") = _PartNumberUnique
                ' web browser
                .Item("WebBrowserExts") = _WebBrowserExts
                .Item("WebBrowserTimerInterval") = _WebBrowserTimerInterval
                .Item("WebBrowserFileCopyTimeout") = _WebBrowserFileCopyTimeout
                ' elc
                .Item("ElcMode") = _ElcMode
                ' nst
                .Item("NstMode") = _NstMode
                .Item("NstWaitTime") = _NstWaitTime
                .Item("NstPrgName") = _NstPrgName
                .Item("NstShtOpenMacro") = _NstShtOpenMacro
                .Item("NstPepsShell") = _NstPepsShell
                .Item("NstSelFlagPrtAsm") = _NstSelFlagPrtAsm
                .Item("NstSelFlagAsmPrt") = _NstSelFlagAsmPrt
                .Item("NstSelFlagOrdPrt") = _NstSelFlagOrdPrt
                .Item("NstSelFlagOrdAsm") = _NstSelFlagOrdAsm
                .Item("NstSelFlagCfgOrd") = _NstSelFlagCfgOrd
                .Item("NstSelFlagCfgPrt") = _NstSelFlagCfgPrt
                .Item("NstSelFlagCfgSht") = _NstSelFlagCfgSht
                .Item("NstCfgLockedMachine") = _NstCfgLockedMachine
                .Item("NstCfgPrtNewMachine") = _NstCfgPrtNewMachine
                .Item("NstCfgPrtSelMachine") = _NstCfgPrtSelMachine
                .Item("NstCfgShtNewRel") = _NstCfgShtNewRel
                .Item("NstRecordDeleteMode") = _NstRecordDeleteMode
                .Item("NstOffsetMode") = _NstOffsetMode
                .Item("NstPrgNestComment") = _NstPrgNestComment
                .Item("NstPrtComparison") = _NstPrtComparison
                .Item("NstCfgPrgClipboardCopy") = _NstCfgPrgClipboardCopy
                ' db
                .Item("DbCompactMode") = _DbCompactMode
                ' DbSaveMode here and DataSaveMode in the data group are distinct keys backed by
                ' distinct fields.
                .Item("DbSaveMode") = _DbSaveMode
                .Item("DbSaveFileMode") = _DbSaveFileMode
                .Item("DbSaveInterval") = _DbSaveInterval
                .Item("DbSaveCount") = _DbSaveCount
                ' dnc
                .Item("DncMode") = _DncMode
                .Item("DncWinStyle") = _DncWinStyle
                ' text editor
                .Item("DncTextEditor") = _DncTextEditor
                .Item("DncTextEditorArgs") = _DncTextEditorArgs
                .Item("DncTextEditorWinStyle") = _DncTextEditorWinStyle
                ' compare editor
                .Item("DncCompareEditor") = _DncCompareEditor
                .Item("DncCompareEditorArgs") = _DncCompareEditorArgs
                .Item("DncCompareEditorWinStyle") = _DncCompareEditorWinStyle
                ' zip
                .Item("ZipFileEntryExts") = _ZipFileEntryExts
                .Item("ZipVersionSubDir") = _ZipVersionSubDir
                ' TFrmNcDataDlgData filter
                .Item("DlgData_FilterMode") = _DlgData_FilterMode
                .Item("DlgData_Filter") = _DlgData_Filter
                .Item("DlgData_FilterMode_Add") = _DlgData_FilterMode_Add
                .Item("DlgData_Filter_Add") = _DlgData_Filter_Add
                .Item("DlgData_SubDirReplace") = _DlgData_SubDirReplace
                .Item("DlgData_AcceptFilename") = _DlgData_AcceptFilename
                ' Prefilter
                .Item("PreFilterMode") = _PreFilterMode
                .Item("PreFilterXDaysAgo") = _PreFilterXDaysAgo
                .Item("PreFilterLastX") = _PreFilterLastX
                ' The key literal matches the field name letter for letter, so any code that reads
                ' this entry back must use this exact spelling.
                .Item("PreFilterFirtsX") = _PreFilterFirtsX
                ' file search
                .Item("FileSearchDepth") = _FileSearchDepth
                .Item("FileSearchMode") = _FileSearchMode
                .Item("FileSearchThumbsBbShow") = _FileSearchThumbsBbShow
                .Item("FileSearchErrorShow") = _FileSearchErrorShow
                .Item("FileSearchBackColorFilesExist") = _FileSearchBackColorFilesExist
                .Item("FileSearchBackColorNoFilesExist") = _FileSearchBackColorNoFilesExist
                .Item("FileSystemWatcherInternalBufferSize") = _FileSystemWatcherInternalBufferSize
                .Item("FilenamePrefix") = _FilenamePrefix
                .Item("FileSearchDoubleClickShellExecuteMode") = _FileSearchDoubleClickShellExecuteMode
                ' UG appearance
                .Item("UgFilterRowAppearanceBackColor") = _UgFilterRowAppearancebackColor
                .Item("UgFilterRowAppearanceForeColor") = _UgFilterRowAppearanceForeColor
                .Item("UgFilterRowAppearanceActiveBackColor") = _UgFilterRowAppearanceActiveBackColor
                .Item("UgFilterRowAppearanceActiveForeColor") = _UgFilterRowAppearanceActiveForeColor
                .Item("UgRowAlternateAppearanceBackColor") = _UgRowAlternateAppearanceBackColor
                .Item("UgRowAlternateAppearanceForeColor") = _UgRowAlternateAppearanceForeColor
                .Item("UgSelectionOverlayColor") = _UgSelectionOverlayColor
                .Item("UgActiveRowAppearanceBackColor") = _UgActiveRowAppearanceBackColor
                .Item("UgActiveRowAppearanceForeColor") = _UgActiveRowAppearanceForeColor
                .Item("UgActiveRowAppearanceFilterBackColor") = _UgActiveRowAppearanceFilterBackColor
                .Item("UgActiveRowAppearanceFilterForeColor") = _UgActiveRowAppearanceFilterForeColor
                .Item("UgDataErrorRowSelectorAppearanceBackColor") = _UgDataErrorRowSelectorAppearanceBackColor
                .Item("UgDataErrorCellAppearanceForeColor") = _UgDataErrorCellAppearanceForeColor
                .Item("UgAppearancFontDataSizeInPoints") = _UgAppearancFontDataSizeInPoints
                ' UG tooltips
                .Item("UgToolTipMode") = _UgToolTipMode
                .Item("UgToolTipInitialDelay") = _UgToolTipInitialDelay
                .Item("UgToolTipAutoPopDelay") = _UgToolTipAutoPopDelay
                ' UG captions
                .Item("UgCaptionVisible") = _UgCaptionVisible
                .Item("UgCaptionAppearanceTextHAlign") = _UgCaptionAppearanceTextHAlign
                .Item("UgCaptionAppearanceFontDataSizeInPoints") = _UgCaptionAppearanceFontDataSizeInPoints
                .Item("UgCaptionAppearanceFontDataBold") = _UgCaptionAppearanceFontDataBold
                .Item("UgCaptionAppearanceForeColor") = _UgCaptionAppearanceForeColor
                .Item("UgCaptionAppearanceBackColor") = _UgCaptionAppearanceBackColor
                ' UG templates
                .Item("UgTemplateAddRowCellAppearance") = _UgTemplateAddRowCellAppearance
                ' MultiProgramCallPath
                .Item("MultiProgramCallStart") = _MultiProgramCallStart
                .Item("MultiProgramCallFormat") = _MultiProgramCallFormat
                .Item("MultiProgramCallField") = _MultiProgramCallField
                .Item("MultiProgramCallValuesField") = _MultiProgramCallValuesField
                .Item("MultiProgramCallReadOnly") = _MultiProgramCallReadOnly
                .Item("MultiProgramCallValuesFieldOnTreeView") = _MultiProgramCallValuesFieldOnTreeView
                .Item("MultiProgramCallValuesFieldExts") = _MultiProgramCallValuesFieldExts
                ' WinApiPostMessage
                .Item("WinApiPostMessageSleep") = _WinApiPostMessageSleep
                .Item("WinApiPostMessageDoEvents") = _WinApiPostMessageDoEvents
                ' FrmNcDataFilterRowNew
                .Item("FrmNcDataFilterRowWildcardMode") = _FrmNcDataFilterRowWildcardMode
                .Item("FrmNcDataFilterSpecialCharFields") = _FrmNcDataFilterSpecialCharFields
                .Item("FrmNcDataFilterSpecialCharMaxResultCount") = _FrmNcDataFilterSpecialCharMaxResultCount
                .Item("FrmNcDataFilterRowDlg") = _FrmNcDataFilterRowDlg
                ' SAP
                .Item("SapTimerInterval") = _SapTimerInterval
                .Item("SapCsvEn") = _SapCsvEn
                .Item("SapFilter") = _SapFilter
                .Item("SapPrgCall") = _SapPrgCall
                .Item("SapPrgArgs") = _SapPrgArgs
                .Item("SapDbs") = _SapDbs
                .Item("MachineXmlWithDcKey") = _MachineXmlWithDcKey
                ' Db SQL Builder
                .Item("SqlOrderBy") = _SqlOrderBy
                .Item("SqlSelectVisibleColumns") = _SqlSelectVisibleColumns
                ' Codemeter
                .Item("CodeMeterFirmCodePriorityCam") = _CodeMeterFirmCodePriorityCam
                .Item("CodeMeterFirmCodePriorityNst") = _CodeMeterFirmCodePriorityNst
                ' GicCamTool folderwatcher
                .Item("UpdateDir") = _UpdateDir
                ' Layout
                .Item("LayoutSave") = _LayoutSave
                ' ImportFileDir
                .Item("ImportFileDirValuesField") = _ImportFileDirValuesField
                ' Task time outs
                .Item("TaskTimeoutDataLoad") = _TaskTimeoutDataLoad
                .Item("TaskTimeoutDropDown") = _TaskTimeoutDropDown
                .Item("TaskTimeoutCamFiles") = _TaskTimeoutCamFiles
                .Item("TaskTimeoutDvrr") = _TaskTimeoutDvrr
                .Item("TaskTimeoutTask") = _TaskTimeoutTask
                ' UTbsMngRibbonVisible follows the task timeouts only by position. Every write
                ' finishes before Save, so where a key sits in this list changes nothing that is
                ' stored.
                .Item("UTbsMngRibbonVisible") = _UTbsMngRibbonVisible
                ' TFrmNcDataMngMain EventKeyDown filter
                .Item("KeyDownReturnFilterMode") = _KeyDownReturnFilterMode
                ' This is the last write before Save. A new setting must be added above the Save
                ' call, or its value will not be part of what Save persists.
                .Item("KeyDownReturnMode") = _KeyDownReturnMode
                ' save
                .Save()
            End With
            ' Reached only when every write and the Save have returned without throwing. Clearing
            ' the flag before Save would mark the settings as saved even when Save failed.
            _SettingsChanged = False
        Catch ex As Exception
            ' ex.ToString gives the exception type, message and stack trace, not just the message.
            ' vbOKOnly is 0 and vbCritical is 16, so the combined style is 16: a critical icon
            ' with a single OK button. MsgBox is modal, so the method returns only after the user
            ' closes the box, and the exception is not rethrown.
            MsgBox(ex.ToString, vbCritical Or vbOKOnly)
        End Try
    End Sub
#End Region

End Class
