' Declares the designer-side half of a Windows Forms user control: two Infragistics grids placed
' in dockable windows, an Excel exporter for grids, and the private state fields the control keeps
' for its plugin host, file names, filter and datasets. The constructor calls InitializeComponent,
' and Dispose releases the components container before handing off to the base class.
Option Explicit On
Option Strict On
Imports MelneNor.DataFuncCore

Imports PluginIface
Imports PluginIface.PluginCtlIface

Imports MelneNor.clsGlobVar

Imports MelneNor
Imports MelneNor.AppCommEnv
Imports EvteVik

Imports MelneNor.Facility
Imports MelneNor.DataFunc
Imports MelneNor.clsAnalyzeTypeF
Imports MelneNor.clsAnalyzeType

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class PluginCtlDataSets
    Inherits System.Windows.Forms.UserControl

    'UserControl1 remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the container throws.
        Try
            ' The container is released only on explicit disposal (disposing True), not from the
            ' finalizer. The null check covers a control whose container was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers elsewhere in the class bind to these controls through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents _PluginCtlDataSetsUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraGrid2 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents UltraGridExcelExporter1 As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter

#Region "Class variables"
    ''' <summary>
    ''' Host and plugin start as Nothing, so code reading them must allow for an unset value.
    ''' </summary>
    Private myHost As IPluginHost = Nothing
    Private myPlugin As IPlugin = Nothing

    ' Création des évènements qui seront lancés aux autres sous-programmes.
    Private _UTbsMngEvent As UTbsMngEvent

    Private _Filename As String = String.Empty

    Private _DisplayMode As Integer = 0

    Private _InActionDelete As Boolean = False

    Private _Filter As String = String.Empty

    Private _dicBmp As Dictionary(Of String, Bitmap) = Nothing

    Private _objTask As SolmeFen.MyTask = Nothing

    ''' <summary>
    ''' Created once per instance, so SyncLock on it always has a non-null target.
    ''' </summary>
    Private _lockThisDs As New Object()
    Private _swElapsedDuration As String = String.Empty

    Private _fileQueue As String = "" 'filename de la queue de Main App sur Gis Monitor
    Private _fileQueueBgw As String = "" 'filename de la queue du bgwWork dans Gis Monitor

    Private _objDs As clsDsNcDatas = Nothing

    ''' <summary>
    ''' Public field, readable and replaceable by code outside this control.
    ''' </summary>
    Public _objDsDropDown As DataSet = Nothing 'Dataset utilisé pour les datas des drop down list
    Public _colUDropDown As Control.ControlCollection = Nothing

    Private _Parameter As String
    Private _Id As String
    Private _DataCnnKey1 As String = String.Empty
    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""
    Private _pluginParent As PluginIface.IFrmData = Nothing
#End Region

    ''' <summary>
    ''' InitializeComponent must run before any WithEvents control field is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
