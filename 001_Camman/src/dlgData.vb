Imports System.ComponentModel
Imports System.Data.Common
Imports Infragistics.Documents.Excel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinToolbars
Imports QuadaVo
Imports Infragistics.Win.UltraWinListView
Imports JalleLia

Imports MelneNor
Imports MelneNorSerializable
Imports MelneNorSettings
Imports SolmeFen
Imports PrilaTix
Imports GalbeVex
Imports PluginIface
Imports SettingsIface
Imports BrariTro
Imports System.Data.OleDb
Imports EvteVik
Imports System.Threading


Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base form releases its handle and child controls even when
        ' disposing a component throws.
        Try
            ' Components are disposed only on an explicit Dispose call. On the finalizer path,
            ' where disposing is False, they may already have been collected.
            If disposing AndAlso components IsNot Nothing Then
                ' The container was created in InitializeComponent and holds the dock manager, the
                ' toolbars manager and both timers, because each was constructed with
                ' Me.components. Disposing it disposes all four.
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._dlgDataUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgDataUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgDataUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgDataUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgDataAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._frmData_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmData_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmData_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmData_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TimerUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.frmData_Fill_Panel = New System.Windows.Forms.Panel()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me._CtlFilterOverColumns = New Camman.ctlFilterOverColumns()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.RowFilterTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmData_Fill_Panel.SuspendLayout()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.HostControl = Me
        '
        '_dlgDataUnpinnedTabAreaLeft
        '
        Me._dlgDataUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._dlgDataUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgDataUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._dlgDataUnpinnedTabAreaLeft.Name = "_dlgDataUnpinnedTabAreaLeft"
        Me._dlgDataUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._dlgDataUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgDataUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 380)
        Me._dlgDataUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_dlgDataUnpinnedTabAreaRight
        '
        Me._dlgDataUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._dlgDataUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgDataUnpinnedTabAreaRight.Location = New System.Drawing.Point(756, 0)
        Me._dlgDataUnpinnedTabAreaRight.Name = "_dlgDataUnpinnedTabAreaRight"
        Me._dlgDataUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._dlgDataUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgDataUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 380)
        Me._dlgDataUnpinnedTabAreaRight.TabIndex = 1
        '
        '_dlgDataUnpinnedTabAreaTop
        '
        Me._dlgDataUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._dlgDataUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgDataUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._dlgDataUnpinnedTabAreaTop.Name = "_dlgDataUnpinnedTabAreaTop"
        Me._dlgDataUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._dlgDataUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgDataUnpinnedTabAreaTop.Size = New System.Drawing.Size(756, 0)
        Me._dlgDataUnpinnedTabAreaTop.TabIndex = 2
        '
        '_dlgDataUnpinnedTabAreaBottom
        '
        Me._dlgDataUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._dlgDataUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgDataUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 380)
        Me._dlgDataUnpinnedTabAreaBottom.Name = "_dlgDataUnpinnedTabAreaBottom"
        Me._dlgDataUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._dlgDataUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgDataUnpinnedTabAreaBottom.Size = New System.Drawing.Size(756, 0)
        Me._dlgDataUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_dlgDataAutoHideControl
        '
        Me._dlgDataAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgDataAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._dlgDataAutoHideControl.Name = "_dlgDataAutoHideControl"
        Me._dlgDataAutoHideControl.Owner = Me.UltraDockManager1
        Me._dlgDataAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgDataAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._dlgDataAutoHideControl.TabIndex = 4
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_frmData_Toolbars_Dock_Area_Top
        '
        Me._frmData_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._frmData_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._frmData_Toolbars_Dock_Area_Top.Name = "_frmData_Toolbars_Dock_Area_Top"
        Me._frmData_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(756, 0)
        Me._frmData_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmData_Toolbars_Dock_Area_Bottom
        '
        Me._frmData_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._frmData_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 380)
        Me._frmData_Toolbars_Dock_Area_Bottom.Name = "_frmData_Toolbars_Dock_Area_Bottom"
        Me._frmData_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(756, 0)
        Me._frmData_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmData_Toolbars_Dock_Area_Left
        '
        Me._frmData_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._frmData_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._frmData_Toolbars_Dock_Area_Left.Name = "_frmData_Toolbars_Dock_Area_Left"
        Me._frmData_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 380)
        Me._frmData_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmData_Toolbars_Dock_Area_Right
        '
        Me._frmData_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._frmData_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(756, 0)
        Me._frmData_Toolbars_Dock_Area_Right.Name = "_frmData_Toolbars_Dock_Area_Right"
        Me._frmData_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 380)
        Me._frmData_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 380)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(756, 22)
        Me.StatusStrip1.TabIndex = 19
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TimerUpdate
        '
        '
        'frmData_Fill_Panel
        '
        Me.frmData_Fill_Panel.Controls.Add(Me.UltraGrid1)
        Me.frmData_Fill_Panel.Controls.Add(Me._CtlFilterOverColumns)
        Me.frmData_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.frmData_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frmData_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.frmData_Fill_Panel.Name = "frmData_Fill_Panel"
        Me.frmData_Fill_Panel.Size = New System.Drawing.Size(756, 380)
        Me.frmData_Fill_Panel.TabIndex = 20
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Location = New System.Drawing.Point(12, 41)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(171, 95)
        Me.UltraGrid1.TabIndex = 1
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        '_CtlFilterOverColumns
        '
        Me._CtlFilterOverColumns.FilterColumns = Nothing
        Me._CtlFilterOverColumns.FilterDicPar = Nothing
        Me._CtlFilterOverColumns.FilterMode = 0
        Me._CtlFilterOverColumns.FilterOn = False
        Me._CtlFilterOverColumns.FilterRow = ""
        Me._CtlFilterOverColumns.FilterSql = ""
        Me._CtlFilterOverColumns.FilterText = ""
        Me._CtlFilterOverColumns.FilterWildcardMode = Camman.clsPGAllUsersSettings.enumFilterRowWildcard.frwOff
        Me._CtlFilterOverColumns.Location = New System.Drawing.Point(0, 0)
        Me._CtlFilterOverColumns.Name = "_CtlFilterOverColumns"
        Me._CtlFilterOverColumns.Size = New System.Drawing.Size(756, 25)
        Me._CtlFilterOverColumns.Stretch = True
        Me._CtlFilterOverColumns.TabIndex = 0
        Me._CtlFilterOverColumns.TabStop = True
        Me._CtlFilterOverColumns.Text = "CtlFilterOverColumns1"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(599, 379)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 25
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(672, 379)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 26
        '
        'RowFilterTimer
        '
        '
        'dlgData
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(756, 402)
        Me.Controls.Add(Me._dlgDataAutoHideControl)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.frmData_Fill_Panel)
        Me.Controls.Add(Me._dlgDataUnpinnedTabAreaTop)
        Me.Controls.Add(Me._dlgDataUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._dlgDataUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._dlgDataUnpinnedTabAreaRight)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Top)
        Me.MinimizeBox = False
        Me.Name = "dlgData"
        Me.ShowInTaskbar = False
        Me.Text = "dlgData"
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmData_Fill_Panel.ResumeLayout(False)
        Me.frmData_Fill_Panel.PerformLayout()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' These fields are declared WithEvents so that Handles clauses in this partial class can
    ''' attach to them. Renaming one here breaks those clauses.
    ''' </summary>
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    ''' <summary>
    ''' The auto-hide control and the four unpinned tab areas below are all owned by
    ''' UltraDockManager1. The tab areas dock to the form's edges and start at zero thickness: the
    ''' left and right areas are 0 by 380 and the top and bottom areas are 756 by 0.
    ''' </summary>
    Friend WithEvents _dlgDataAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _dlgDataUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgDataUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgDataUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgDataUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    ''' <summary>
    ''' The four toolbar dock areas share UltraToolbarsManager1, which docks within this form. Each
    ''' area is created with zero width or height.
    ''' </summary>
    Friend WithEvents _frmData_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _frmData_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmData_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents _frmData_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    ''' <summary>
    ''' InitializeComponent sets no Interval or Enabled on TimerUpdate or RowFilterTimer. Both live
    ''' in the components container, so Dispose releases them.
    ''' </summary>
    Friend WithEvents TimerUpdate As System.Windows.Forms.Timer
    ''' <summary>
    ''' The panel fills the client area and holds the grid and the filter control. The filter
    ''' control is 25 high at the top, and the grid is placed at y 41, below it.
    ''' </summary>
    Friend WithEvents frmData_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    ''' <summary>
    ''' OK_Button is the form's AcceptButton and Cancel_Button its CancelButton, so Enter and Escape
    ''' trigger them. Only Cancel_Button gets a DialogResult here; both are anchored to the bottom
    ''' right.
    ''' </summary>
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents RowFilterTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' InitializeComponent sets every filter property of this control to Nothing, empty, zero
    ''' or off, so it starts with no active filter.
    ''' </summary>
    Friend WithEvents _CtlFilterOverColumns As Camman.ctlFilterOverColumns


    Private _UGridToolTip As MelneNor.UGridToolTip
    Private _UGridUIElementDrawFilter As MelneNor.UGridUIElementDrawFilter
    Private _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' InitializeComponent does not assign these fields, so each stays Nothing until it is set.
    ''' </summary>
    Private _frmData1 As frmData
    Private _objDs As DsNcData
    Private _objTask As MyTask

#Region "DropDown"
    ''' <summary>
    ''' These drop-down fields are Public, so code outside the form can read or replace them
    ''' directly.
    ''' </summary>
    Public _objDsDropDown As DataSet
    Public _colUDropDown As Control.ControlCollection
#End Region

#Region "Database"

    ''' <summary>
    ''' _pf is an ADO.NET DbProviderFactory. _cnn is typed as the base DbConnection, so it can hold
    ''' a connection from any provider.
    ''' </summary>
    Private _dbDc As BrariTro.BrariTroCls
    Private _pf As DbProviderFactory

    Private _cnnStr As String
    Private _cnn As DbConnection
    Private _dv As DataView
    Private _bl As MelneNor.MyBindingList
    ''' <summary>
    ''' Because this is WithEvents, assigning a new binding manager moves the Handles-wired
    ''' handlers to it and detaches them from the previous one. Setting it to Nothing drops
    ''' them.
    ''' </summary>
    Private WithEvents _bm As BindingManagerBase

#End Region


    Private _SelFiles As List(Of String)

    ''' <summary>
    ''' These service fields are WithEvents too, so assigning or clearing one attaches or
    ''' detaches its Handles events in the same way.
    ''' </summary>
    Private WithEvents _pluginCtlServices As PluginCtlServices
    Private WithEvents _pluginDllServices As PluginDllServices
    Private WithEvents _pluginExeServices As PluginExeServices

#Region "Filter"

#Region "Filter Form"
    ''' <summary>
    ''' The wildcard mode here uses the same enum as the filter control's FilterWildcardMode, which
    ''' InitializeComponent sets to frwOff.
    ''' </summary>
    Private _FrmNcDataFilterRowWildcardMode As clsPGAllUsersSettings.enumFilterRowWildcard
    Private _FrmNcDataFilterSpecialCharFields As String
    Private _FrmNcDataFilterSpecialCharMaxResultCount As Integer
    Private _FrmNcDataFilterRowDlg As Boolean
#End Region

    ''' <summary>
    ''' Unlike _CtlFilterOverColumns, _CtlFiles is not created in InitializeComponent. Its Handles
    ''' events fire only once a control has been assigned.
    ''' </summary>
    Private WithEvents _CtlFiles As ctlFiles

    Private _objCamData As CamData
    Private _objCamFiles As CamFiles
    Private _intFilterClear As Integer

#Region "Filter Row"
    ''' <summary>
    ''' The row-filter fields here have the same shape as the column-filter fields below. Each
    ''' set keeps a filter part, a WHERE text, a SerializableDictionary and an on flag.
    ''' </summary>
    Private _strFilterRowR As String		'Filter Part, berechnet
    Private _strFilterSqlR As String		' Filter WHERE, berechnet
    Private _dicFilterParR As SerializableDictionary(Of String, Object)
    Private _bolFilterOnR As Boolean
    ''' <summary>
    ''' Only the row filter keeps a description. The column set below has no matching field.
    ''' </summary>
    Private _strFilterDesR As String		' Filter Beschreibung

#End Region
    'Filters for Column
    Private _bolFilterVisibleC As Boolean
    ''' <summary>
    ''' These fields line up with properties of _CtlFilterOverColumns: FilterWildcardMode,
    ''' FilterMode, FilterText and FilterColumns. The column set adds a visibility flag that the row
    ''' set lacks.
    ''' </summary>
    Private _intFilterWildcardModeC As clsPGAllUsersSettings.enumFilterRowWildcard
    Private _intFilterModeC As Integer		'Normale Filter, Wildcard Filter
    Private _strFilterTextC As String		'Filter Text, zur Einstellung des Filters
    Private _lstFilterColumnsC As List(Of String)  'Shown Filter Columns, zur Einstellung des Filters
    ''' <summary>
    ''' These computed fields line up with the control's FilterRow, FilterSql, FilterDicPar and
    ''' FilterOn properties, which InitializeComponent clears to empty, Nothing or False.
    ''' </summary>
    Private _strFilterRowC As String		'Filter Part, berechnet
    Private _strFilterSqlC As String		' Filter WHERE, berechnet
    Private _dicFilterParC As SerializableDictionary(Of String, Object)
    Private _bolFilterOnC As Boolean

#End Region

    Private _UgCellIsInEditMode As Boolean
    Private _UgCellSelStart As Integer
    Private _UgCellSelText As String
    ''' <summary>
    ''' The pre-filter mode uses clsPGAllUsersSettings.enumPreFilter. The three Integer counts that
    ''' follow default to 0 until they are assigned.
    ''' </summary>
    Private _PreFilterMode As clsPGAllUsersSettings.enumPreFilter
    Private _PreFilterXDaysAgo As Integer
    Private _PreFilterLastX As Integer
    Private _PreFilterFirtsX As Integer

End Class
