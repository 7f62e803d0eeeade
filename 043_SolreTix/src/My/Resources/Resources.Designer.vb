Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SolreTix.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property Button_Accept() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Accept", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Button_Accept_Text() As String
            Get
                Return ResourceManager.GetString("Button_Accept_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property Button_Cancel() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Cancel", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property Button_Compare() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Compare", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Button_Compare_Text() As String
            Get
                Return ResourceManager.GetString("Button_Compare_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property Button_Editor() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Editor", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Button_Editor_Text() As String
            Get
                Return ResourceManager.GetString("Button_Editor_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property Button_Refresh() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Refresh", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Button_Refresh_Text() As String
            Get
                Return ResourceManager.GetString("Button_Refresh_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property Button_Remove() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Button_Remove", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property Button_Remove_Text() As String
            Get
                Return ResourceManager.GetString("Button_Remove_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Icon, ähnelt einem (Symbol).
        '''</summary>
        Friend ReadOnly Property SolreTix() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("SolreTix", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_MACHINE_Column_DIRC_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_MACHINE_Column_DIRC_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_MACHINE_Column_DIRE_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_MACHINE_Column_DIRE_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_MACHINE_Column_DIRT_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_MACHINE_Column_DIRT_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_MACHINE_Column_EXTS_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_MACHINE_Column_EXTS_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_MACHINE_Column_ID_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_MACHINE_Column_ID_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_PDF_Column_DIR_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_PDF_Column_DIR_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_CFG_Table_PDF_Column_ID_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_CFG_Table_PDF_Column_ID_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_CamCnnStr_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_CamCnnStr_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_CamProviderName_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_CamProviderName_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_Clampingparts_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_Clampingparts_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_Compare_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_Compare_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_CompareArgs_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_CompareArgs_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_Editor_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_Editor_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_EditorArgs_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_EditorArgs_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_LogDir_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_LogDir_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_LogErrorMode_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_LogErrorMode_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_MaxLengthErrorMode_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_MaxLengthErrorMode_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_NcFileEncoding_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_NcFileEncoding_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_DocumentElement_Table_Config_Column_Xlsx_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_DocumentElement_Table_Config_Column_Xlsx_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_LOG_Table_ITEM_Column_ADDITIONALINFO_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_LOG_Table_ITEM_Column_ADDITIONALINFO_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_LOG_Table_ITEM_Column_DATE_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_LOG_Table_ITEM_Column_DATE_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_LOG_Table_ITEM_Column_ID_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_LOG_Table_ITEM_Column_ID_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_LOG_Table_ITEM_Column_MESSAGE_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_LOG_Table_ITEM_Column_MESSAGE_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_LOG_Table_ITEM_Column_METHODE_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_LOG_Table_ITEM_Column_METHODE_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataSet_LOG_Table_ITEM_Column_SEVERITY_Caption() As String
            Get
                Return ResourceManager.GetString("DataSet_LOG_Table_ITEM_Column_SEVERITY_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dlgDirC_Text() As String
            Get
                Return ResourceManager.GetString("dlgDirC_Text", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dlgError_Text() As String
            Get
                Return ResourceManager.GetString("dlgError_Text", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dlgLog_Text() As String
            Get
                Return ResourceManager.GetString("dlgLog_Text", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property frmMain_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_Text", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H_Err_Html01() As String
            Get
                Return ResourceManager.GetString("H_Err_Html01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H_Err_Html02() As String
            Get
                Return ResourceManager.GetString("H_Err_Html02", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H_Err_KeyMissing() As String
            Get
                Return ResourceManager.GetString("H_Err_KeyMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H_Err_KeyNotUnique() As String
            Get
                Return ResourceManager.GetString("H_Err_KeyNotUnique", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H_Err_StrMaxLengh() As String
            Get
                Return ResourceManager.GetString("H_Err_StrMaxLengh", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H_Err_ValMissing() As String
            Get
                Return ResourceManager.GetString("H_Err_ValMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H00() As String
            Get
                Return ResourceManager.GetString("H00", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H01() As String
            Get
                Return ResourceManager.GetString("H01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H02() As String
            Get
                Return ResourceManager.GetString("H02", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H03() As String
            Get
                Return ResourceManager.GetString("H03", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H04() As String
            Get
                Return ResourceManager.GetString("H04", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H05() As String
            Get
                Return ResourceManager.GetString("H05", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H06() As String
            Get
                Return ResourceManager.GetString("H06", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H07() As String
            Get
                Return ResourceManager.GetString("H07", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H08() As String
            Get
                Return ResourceManager.GetString("H08", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H09() As String
            Get
                Return ResourceManager.GetString("H09", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H10() As String
            Get
                Return ResourceManager.GetString("H10", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H11() As String
            Get
                Return ResourceManager.GetString("H11", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H12() As String
            Get
                Return ResourceManager.GetString("H12", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H13() As String
            Get
                Return ResourceManager.GetString("H13", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H14() As String
            Get
                Return ResourceManager.GetString("H14", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H15() As String
            Get
                Return ResourceManager.GetString("H15", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H16() As String
            Get
                Return ResourceManager.GetString("H16", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H17() As String
            Get
                Return ResourceManager.GetString("H17", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H18() As String
            Get
                Return ResourceManager.GetString("H18", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H19() As String
            Get
                Return ResourceManager.GetString("H19", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H20() As String
            Get
                Return ResourceManager.GetString("H20", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H21() As String
            Get
                Return ResourceManager.GetString("H21", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H22() As String
            Get
                Return ResourceManager.GetString("H22", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H23() As String
            Get
                Return ResourceManager.GetString("H23", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H24() As String
            Get
                Return ResourceManager.GetString("H24", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H25() As String
            Get
                Return ResourceManager.GetString("H25", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H26() As String
            Get
                Return ResourceManager.GetString("H26", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H27() As String
            Get
                Return ResourceManager.GetString("H27", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H28() As String
            Get
                Return ResourceManager.GetString("H28", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H29() As String
            Get
                Return ResourceManager.GetString("H29", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property H30() As String
            Get
                Return ResourceManager.GetString("H30", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property HFILENAME() As String
            Get
                Return ResourceManager.GetString("HFILENAME", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property HMEMO04() As String
            Get
                Return ResourceManager.GetString("HMEMO04", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property HTEXT01() As String
            Get
                Return ResourceManager.GetString("HTEXT01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_imp_dir_error_is_missing() As String
            Get
                Return ResourceManager.GetString("msg_imp_dir_error_is_missing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_imp_dir_tranfer_is_missing() As String
            Get
                Return ResourceManager.GetString("msg_imp_dir_tranfer_is_missing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_imp_machine() As String
            Get
                Return ResourceManager.GetString("msg_imp_machine", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_imp_machine_is_missing() As String
            Get
                Return ResourceManager.GetString("msg_imp_machine_is_missing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo01_00() As String
            Get
                Return ResourceManager.GetString("msg_Memo01_00", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo01_01() As String
            Get
                Return ResourceManager.GetString("msg_Memo01_01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo01_02() As String
            Get
                Return ResourceManager.GetString("msg_Memo01_02", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_00() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_00", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_01() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_02() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_02", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_03() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_03", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_04() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_04", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_05() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_05", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_06() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_06", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_07() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_07", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Memo02_0X() As String
            Get
                Return ResourceManager.GetString("msg_Memo02_0X", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Nc_Err_00_01() As String
            Get
                Return ResourceManager.GetString("msg_Nc_Err_00_01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Nc_Err_02_01() As String
            Get
                Return ResourceManager.GetString("msg_Nc_Err_02_01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_Nc_Err_FILENAME_01() As String
            Get
                Return ResourceManager.GetString("msg_Nc_Err_FILENAME_01", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_NcFilesRemove() As String
            Get
                Return ResourceManager.GetString("msg_NcFilesRemove", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_NcToTransfer() As String
            Get
                Return ResourceManager.GetString("msg_NcToTransfer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_ready() As String
            Get
                Return ResourceManager.GetString("msg_ready", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property msg_start() As String
            Get
                Return ResourceManager.GetString("msg_start", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgDirT() As String
            Get
                Return ResourceManager.GetString("MsgDirT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgErrorImportFilesToMachineFromNcDir() As String
            Get
                Return ResourceManager.GetString("MsgErrorImportFilesToMachineFromNcDir", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgErrorImportFileToMachine() As String
            Get
                Return ResourceManager.GetString("MsgErrorImportFileToMachine", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgImportIsRunning() As String
            Get
                Return ResourceManager.GetString("MsgImportIsRunning", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgLog() As String
            Get
                Return ResourceManager.GetString("MsgLog", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgLogDirIsMissing() As String
            Get
                Return ResourceManager.GetString("MsgLogDirIsMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgLogRun() As String
            Get
                Return ResourceManager.GetString("MsgLogRun", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgMachine() As String
            Get
                Return ResourceManager.GetString("MsgMachine", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgMazatrolViewerFile() As String
            Get
                Return ResourceManager.GetString("MsgMazatrolViewerFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgMazatrolViewerFileIsMissing() As String
            Get
                Return ResourceManager.GetString("MsgMazatrolViewerFileIsMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgStackTrace() As String
            Get
                Return ResourceManager.GetString("MsgStackTrace", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgXlsxFile() As String
            Get
                Return ResourceManager.GetString("MsgXlsxFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgXlsxFileIsMissing() As String
            Get
                Return ResourceManager.GetString("MsgXlsxFileIsMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgXmlDs() As String
            Get
                Return ResourceManager.GetString("MsgXmlDs", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MsgXmlDsIsMissing() As String
            Get
                Return ResourceManager.GetString("MsgXmlDsIsMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Table_XLSX_Column_DrawingNumber_Caption() As String
            Get
                Return ResourceManager.GetString("Table_XLSX_Column_DrawingNumber_Caption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Table_XLSX_Column_ProjectNumber_Caption() As String
            Get
                Return ResourceManager.GetString("Table_XLSX_Column_ProjectNumber_Caption", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
