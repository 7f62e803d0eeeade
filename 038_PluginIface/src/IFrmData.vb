' Declares what a data form offers to its plugins. It exposes the three plugin service objects,
' the machine table, the database provider and connection, the grid, and the camera data and file
' objects. It also offers calls to load, refresh, update and lock data. DLL plugins reach the form
' through this interface, because their contract holds it as the Parent property. PluginInit hands
' the form the three service objects and the name lists for controls, DLLs and executables.
' PluginLocalize receives the toolbar manager together with the same services.
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports PluginIface.PluginCtlIface
Imports PluginIface.PluginDllIface
Imports SettingsIface

Public Interface IFrmData
    ReadOnly Property pluginCtlServices As IPluginCtlServices
    ReadOnly Property pluginDllServices As IPluginDllServices
    ReadOnly Property pluginExeServices As IPluginExeServices
    ReadOnly Property tableMachine As DataTable
    ReadOnly Property DisplayMode As Integer
    Function ObjDataExchange() As JalleLia.IClsDataExchange
    Function FilenameGet() As String
    Function FilenameSet(strFilename As String) As Boolean
    Sub CtrlCaption(ctrlName As String, value As String)
    Sub DataReadOnlyOff()
    Sub DataReadOnlyOn()
    Function DataUpdate() As Integer
    Function DataUpdateToDb() As Integer
    Sub DataLoad()
    Sub DataRefresh()
    Sub DataRowRefresh(strFilename As String)
    Sub DataRowsRefresh()
    Function ctlFilesActiveFile() As String
    Function ctlFilesActiveItem() As String
    Function ctlFilesSelFiles() As List(Of String)
    Function ctlFilesSelFilesWithZip() As List(Of String)
    ReadOnly Property dbDc As BrariTro.BrariTroCls
    ReadOnly Property DbPf As Common.DbProviderFactory
    ReadOnly Property DbCnn As Common.DbConnection
    ReadOnly Property DV As DataView
    ReadOnly Property DataReadOnly() As Boolean
    ReadOnly Property objCamData As JalleLia.CamData
    ReadOnly Property objCamFiles As JalleLia.CamFiles
    ReadOnly Property objUltraGrid As UltraGrid
    ''' <summary>
    ''' InAction is the only property in this interface with a setter, so it is the one flag that
    ''' users of the form can both read and change.
    ''' </summary>
    Property InAction() As Boolean
    ReadOnly Property FrmHandle As IntPtr
    ''' <summary>
    ''' The three dictionaries and the three service objects are passed ByRef, so an implementation
    ''' may replace the caller's variables and not just read them. intShow and the three name lists
    ''' are passed ByVal.
    ''' </summary>
    Sub PluginInit(ByRef dUT As Dictionary(Of String, MelneNor.cUT),
                        ByRef dUB As Dictionary(Of String, MelneNor.cUB),
                        ByRef dURT As Dictionary(Of String, MelneNor.cURT),
                       ByRef objPluginCtlServices As IPluginCtlServices,
                       ByRef objPluginDllServices As IPluginDllServices,
                       ByRef objPluginExeServices As IPluginExeServices,
                       ByVal intShow As Integer,
                       ByVal lstCtl As List(Of String),
                       ByVal lstDll As List(Of String),
                       ByVal lstExe As List(Of String))
    ''' <summary>
    ''' The toolbar manager and the services are again ByRef, so an assignment inside the
    ''' implementation is visible to the caller.
    ''' </summary>
    Sub PluginLocalize(ByRef objTbsMng As UltraToolbarsManager,
                       ByRef objPluginCtlServices As IPluginCtlServices,
                       ByRef objPluginDllServices As IPluginDllServices,
                       ByRef objPluginExeServices As IPluginExeServices)
End Interface
