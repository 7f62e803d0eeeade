' Holds the state of a Windows Forms form that implements IFrmData: grid helpers, plugin service
' hooks, database access objects, per-category filter settings, edit and save modes, and the
' embedded controls and dialogs it hosts. The data fields are typed against the provider-neutral
' System.Data.Common classes, so the concrete provider is decided only when they are assigned.
' Controls, dialogs, plugin services and the timer are declared WithEvents, so any Handles clauses
' on them attach when a field is assigned and detach when it is set back to Nothing. Field
' initializers run before the constructor body, so their defaults are in place when
' InitializeComponent builds the designer controls; Dispose releases the designer container before
' the base form.
Imports System.Data.OleDb
Imports System.Threading
Imports System.Data.SqlClient
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars
Imports QuadaVo

Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports MelneNorSettings
Imports GalbeVex
Imports MelneNorResources
Imports SolmeFen
Imports PluginExeIface
Imports PluginCtlIface
Imports PluginIface
Imports PluginExeIface.IPluginExeServices
Imports PluginCtlIface.IPluginCtlServices
Imports clsPGAllUsersSettings
Imports System.Data.Common
Imports PluginDllIface
Imports PluginDllIface.IPluginDllServices
Imports MelneNorSerializable
Imports EvteVik

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

#Region "Variables"
    Private _UGridToolTip As UGridToolTip
    Private _UGridUIElementDrawFilter As UGridUIElementDrawFilter
    Private _UTbsMngEvent As UTbsMngEvent
    Private _IsToolClick As Boolean = False
    Private _objTask As MyTask = Nothing
    Private _objTaskDvrr As MyTask = Nothing
    Private _strLastCellListDropDown As String = String.Empty

    ''' <summary>
    ''' WithEvents lets event handlers declared with Handles on these fields bind automatically;
    ''' while a field stays Nothing, no handler runs.
    ''' </summary>
    Private WithEvents _pluginCtlServices As PluginCtlServices = Nothing
    Private WithEvents _pluginDllServices As PluginDllServices = Nothing
    Private WithEvents _pluginExeServices As PluginExeServices = Nothing
    Private _InAction As Boolean = False

    Private _TimerWebBrowserInterval As Integer = 0
    Private _WebBrowserFileCopyTimeout As Integer = 0

    Private _SapDbs As String = ""
    Private _SapTimerInterval As Integer = 0

    ''' <summary>
    ''' This form-wide wildcard default is frwBoth, while the C filter group below starts at frwOff,
    ''' so the two settings are kept separately.
    ''' </summary>
    Private _FrmNcDataFilterRowWildcardMode As clsPGAllUsersSettings.enumFilterRowWildcard = clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth
    Private _FrmNcDataFilterSpecialCharFields As String = ""
    Private _FrmNcDataFilterSpecialCharMaxResultCount As Integer = 0
    Private _FrmNcDataFilterRowDlg As Boolean = False

#End Region 'Variables

    Private _bolIsEscape As Boolean = False
    Private _dataEditToggle As Boolean = False

    Private _dbDc As BrariTroCls = Nothing
    ''' <summary>
    ''' Provider factory, connection string and connection are kept together, so the adapters below
    ''' can be built against whichever provider the factory produces.
    ''' </summary>
    Private _pf As DbProviderFactory = Nothing
    Private _cnnStr As String = Nothing
    Private _cnn As DbConnection = Nothing
    ''' <summary>
    ''' Five separate adapters are held so that each data set can be filled and updated on its own,
    ''' without re-pointing one shared adapter's commands.
    ''' </summary>
    Private _objDa As DbDataAdapter = Nothing
    Private _objDaData As DbDataAdapter = Nothing
    Private _objDaElec As DbDataAdapter = Nothing
    Private _objDaExtr As DbDataAdapter = Nothing
    Private _objDaNest As DbDataAdapter = Nothing
    ''' <summary>
    ''' No initializer, so the view is Nothing until assigned and must be checked before use.
    ''' </summary>
    Private _dv As DataView
    Private _bl As MyBindingList = Nothing

    Private _objNcDataFormType As enumCamDataType
    ''' <summary>
    ''' Table and detail each pair a name string with a key structure; the two default names differ
    ''' only in their Table or Detail suffix.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_frmData_Table"
    Private _strucUgKeyT As clsCamman.strucUgKeyStructure
    Private _UgFilenameD As String = "Ug_frmData_Detail"
    Private _strucUgKeyD As clsCamman.strucUgKeyStructure
    Private _intRecords As Integer = 0
    Private _objDs As DsNcData = Nothing
    ''' <summary>
    ''' Public, so code outside this form can read or replace the drop-down data set and control
    ''' collection directly.
    ''' </summary>
    Public _objDsDropDown As DataSet = Nothing
    Public _colUDropDown As Control.ControlCollection = Nothing
    Private _bolIsTable As Boolean = False
    ''' <summary>
    ''' Defaults are SingleEdit for editing, Question for saving and LastEditRowAndPrg for last-edit
    ''' tracking until other values are assigned.
    ''' </summary>
    Private _dataEditMode As clsPGAllUsersSettings.enumDataEditMode = enumDataEditMode.SingleEdit
    Private _dataSaveMode As clsPGAllUsersSettings.enumDataSaveMode = clsPGAllUsersSettings.enumDataSaveMode.Question
    Private _dataLastEdit As clsPGAllUsersSettings.enumDataLastEdit = clsPGAllUsersSettings.enumDataLastEdit.LastEditRowAndPrg
    Private _dataLeftMouseClickEdit As Boolean = False

    Private _dataElcMode As frmData.EnumDataElcMode = EnumDataElcMode.All
    Private _strElcPartnumber As String = ""
    Private _strElcElecFamily As String = ""

    Private _dataReadOnly As Boolean = False

    Private _UgPrevious As String = Nothing

    Private _objCamData As CamData = Nothing
    Private _objDataEdit As clsDataEdit = Nothing
    Private _objCamFiles As CamFiles = Nothing

    'Demo
    Private Const _DemoCount As Integer = 100

    Private _intFilterClear As Integer = 0
    Private WithEvents _PrilaTix As PrilaTix.PrilaTix = Nothing
    'Find D
    Private _strFilterRowD As String = Nothing
    ''' <summary>
    ''' Each Find group repeats the same set of row text, SQL text, a parameter dictionary keyed by
    ''' name, and an on flag; R adds a description and a row-filter object, and F adds a key string.
    ''' </summary>
    Private _strFilterSqlD As String = Nothing
    Private _dicFilterParD As SerializableDictionary(Of String, Object) = Nothing
    Private _bolFilterOnD As Boolean = False
    'Find E
    Private _strFilterRowE As String = Nothing
    Private _strFilterSqlE As String = Nothing
    Private _dicFilterParE As SerializableDictionary(Of String, Object) = Nothing
    Private _bolFilterOnE As Boolean = False
    'Find R
    Private _strFilterRowR As String = Nothing
    Private _strFilterSqlR As String = Nothing
    Private _dicFilterParR As SerializableDictionary(Of String, Object) = Nothing
    Private _bolFilterOnR As Boolean = False
    Private _strFilterDesR As String = Nothing
    Private _DsRowFilter As clsDsRowFilter = Nothing
    'Find F
    Private _strFilterRowF As String = Nothing
    Private _strFilterSqlF As String = Nothing
    Private _dicFilterParF As SerializableDictionary(Of String, Object) = Nothing
    Private _bolFilterOnF As Boolean = False
    Private _strFilterKeyF As String = Nothing
    'Find C
    Private _bolFilterVisibleC As Boolean = False
    ''' <summary>
    ''' The C group also keeps visibility, wildcard mode, a numeric mode, text and a column list
    ''' alongside the common filter fields.
    ''' </summary>
    Private _intFilterWildcardModeC As clsPGAllUsersSettings.enumFilterRowWildcard = clsPGAllUsersSettings.enumFilterRowWildcard.frwOff
    Private _intFilterModeC As Integer = 0
    Private _strFilterTextC As String = True
    ''' <summary>
    ''' Has no initializer, so the list is Nothing until one is assigned.
    ''' </summary>
    Private _lstFilterColumnsC As List(Of String)
    Private _strFilterRowC As String = Nothing
    Private _strFilterSqlC As String = Nothing
    Private _dicFilterParC As SerializableDictionary(Of String, Object) = Nothing
    Private _bolFilterOnC As Boolean = False

    Private _SelText As String = Nothing
    Private WithEvents _QuadaVo As QuadaVo.QuadaVo = Nothing
    Private WithEvents _GalsaRen As PropertyGrid = Nothing
    Private WithEvents _GalsaRenAll As PropertyGrid = Nothing
    Private WithEvents _CtlFiles As ctlFiles = Nothing
    Private WithEvents _WebBrowser As WebBrowser = Nothing
    Private WithEvents _CtlData As ctlData = Nothing
    Private WithEvents _TbMemo As ctlTextBox = Nothing
    Private WithEvents _CtlDnc As ctlDnc = Nothing
    Private WithEvents _CtlRowFilter As ctlRowFilter = Nothing
    Private WithEvents _DlgCamCadLog As dlgCamCadLog = Nothing
    ''' <summary>
    ''' These nesting controls are public, unlike their selection dialogs, so other code can reach
    ''' them directly.
    ''' </summary>
    Public WithEvents _CtlNstAsm As ctlNstAsm = Nothing
    Private WithEvents _DlgNstAsmSel As dlgNstAsmSel = Nothing
    Public WithEvents _CtlNstOrd As ctlNstOrd = Nothing
    Private WithEvents _DlgNstOrdSel As dlgNstOrdSel = Nothing
    Public WithEvents _CtlNstPrt As ctlNstPrt = Nothing
    Private WithEvents _DlgNstPrtSel As dlgNstPrtSel = Nothing
    Public WithEvents _CtlNstRel As ctlNstRel = Nothing

    Private _UgCellIsInEditMode As Boolean = False
    Private _UgCellSelStart As Integer = 0
    Private _UgCellSelText As String = String.Empty

    ''' <summary>
    ''' With the XDaysAgo default and 30 days, the pre-filter starts 30 days back; LastX and FirstX
    ''' both start at 100 through the constant.
    ''' </summary>
    Private _PreFilterMode As clsPGAllUsersSettings.enumPreFilter = clsPGAllUsersSettings.enumPreFilter.XDaysAgo
    Private _PreFilterXDaysAgo As Integer = 30
    Private _PreFilterLastX As Integer = _DemoCount
    Private _PreFilterFirtsX As Integer = _DemoCount

    Private WithEvents _dvrrTimer As System.Windows.Forms.Timer = Nothing

    ''' <summary>
    ''' InitializeComponent creates the designer-declared controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The debugger treats this method as non-user code and steps over it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is disposed even if disposing the container throws.
        Try
            ' The container is released only on an explicit dispose, not from a finalizer, and
            ' only when the designer created it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
