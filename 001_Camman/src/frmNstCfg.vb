Imports MelneNor
Imports PluginIface
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to its events; it stays Nothing
    ''' until code assigns it.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' Starts False for every new form instance.
    ''' </summary>
    Private _IsToolClick As Boolean = False
    Private _objTask As SolmeFen.MyTask = Nothing
    Private _NstCfgShtNewRel As Integer = 0
    ''' <summary>
    ''' The offset mode starts at Offset until another value is assigned.
    ''' </summary>
    Private _NstOffsetMode As clsPGAllUsersSettings.enumNstOffsetMode = clsPGAllUsersSettings.enumNstOffsetMode.Offset

    Dim mNstCfg As clsNstCfg = Nothing
    ''' <summary>
    ''' These dictionaries are not created here, so they are Nothing until code assigns them. With
    ''' the default comparer, String keys match case-sensitively, and Add throws on a duplicate key.
    ''' </summary>
    Dim mCNstSht As Dictionary(Of String, clsNstSht)
    Dim mCNstOrdPrt As Dictionary(Of String, clsNstPrt)
    Dim mCNstPrt As Dictionary(Of String, clsNstPrt)
    Dim mCNstPrg As Dictionary(Of String, clsNstPrg)

    'Variables for DB
    Private _objDs As clsDsNstCfg
    ''' <summary>
    ''' The adapters use the provider-neutral System.Data.Common base type, so any ADO.NET provider
    ''' can supply them.
    ''' </summary>
    Private _objDaNstCfg As System.Data.Common.DbDataAdapter = Nothing
    Private _objDaNstCfgOrd As System.Data.Common.DbDataAdapter = Nothing
    Private _objDaNstCfgSht As System.Data.Common.DbDataAdapter = Nothing
    Private _dbDc As BrariTro.BrariTroCls = Nothing
    ''' <summary>
    ''' A DbProviderFactory creates provider-specific connections, commands and adapters from one
    ''' provider choice.
    ''' </summary>
    Private _pf As System.Data.Common.DbProviderFactory = Nothing

    Private _cnnStr As String = Nothing
    ''' <summary>
    ''' The connection starts Nothing and is not in the components container, so Dispose does not
    ''' release it.
    ''' </summary>
    Private _cnn As System.Data.Common.DbConnection = Nothing
    '
    Private _dv As DataView 'Buffer dei dati
    Private _bl As MyBindingList = Nothing
    '
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
    '
    Private _UgFilenameT As String = "Ug_frmNstCfg_Table"
    Private _UgKeyT As String = "Standard"
    ''' <summary>
    ''' In an UltraGrid, band index zero is the root band of the bound data.
    ''' </summary>
    Private _BandIndex As Integer = 0
    '
    Private _WsId As String = ""
    Private _UserId As String = ""

    ''' <summary>
    ''' No handler fires until an instance is assigned here.
    ''' </summary>
    Private WithEvents _pluginCtlServices As PluginCtlServices = Nothing
    ''' <summary>
    ''' As with the field above, assigning a new instance to a WithEvents field moves its
    ''' Handles-bound handlers from the old instance to the new one.
    ''' </summary>
    Private WithEvents _pluginDllServices As PluginDllServices = Nothing
    Private WithEvents _pluginExeServices As PluginExeServices = Nothing

    Private _InAction As Boolean = False

#Region "Property"
    ''' <summary>
    ''' Events from this control reach Handles clauses only after an instance is assigned.
    ''' </summary>
    Private WithEvents _CtlFiles As ctlFiles = Nothing
#End Region

    Private _objCamData As JalleLia.CamData = Nothing
    Private _objDataEdit As clsDataEdit = Nothing
    ''' <summary>
    ''' These data and file helpers start Nothing and have no owner that disposes them with the
    ''' form.
    ''' </summary>
    Private _objCamFiles As JalleLia.CamFiles = Nothing

    ''' <summary>
    ''' InitializeComponent must run before any code touches the controls or the timer, because they
    ''' are Nothing until then.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form dispose even if releasing a component throws.
        Try
            ' Components are released only on an explicit Dispose, not from the finalizer. The
            ' container holds the toolbars manager, the dock manager and TimerUpdate, so this also
            ' stops the timer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._frmMachine_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmMachine_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmMachine_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmMachine_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._frmNstCfgUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmNstCfgUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmNstCfgUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmNstCfgUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmNstCfgAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.TimerUpdate = New System.Windows.Forms.Timer(Me.components)
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 240)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(284, 22)
        Me.StatusStrip1.TabIndex = 15
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_frmMachine_Toolbars_Dock_Area_Top
        '
        Me._frmMachine_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._frmMachine_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._frmMachine_Toolbars_Dock_Area_Top.Name = "_frmMachine_Toolbars_Dock_Area_Top"
        Me._frmMachine_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(284, 0)
        Me._frmMachine_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMachine_Toolbars_Dock_Area_Bottom
        '
        Me._frmMachine_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._frmMachine_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 240)
        Me._frmMachine_Toolbars_Dock_Area_Bottom.Name = "_frmMachine_Toolbars_Dock_Area_Bottom"
        Me._frmMachine_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(284, 0)
        Me._frmMachine_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMachine_Toolbars_Dock_Area_Left
        '
        Me._frmMachine_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._frmMachine_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._frmMachine_Toolbars_Dock_Area_Left.Name = "_frmMachine_Toolbars_Dock_Area_Left"
        Me._frmMachine_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 240)
        Me._frmMachine_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMachine_Toolbars_Dock_Area_Right
        '
        Me._frmMachine_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._frmMachine_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(284, 0)
        Me._frmMachine_Toolbars_Dock_Area_Right.Name = "_frmMachine_Toolbars_Dock_Area_Right"
        Me._frmMachine_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 240)
        Me._frmMachine_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.HostControl = Me
        '
        '_frmNstCfgUnpinnedTabAreaLeft
        '
        Me._frmNstCfgUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._frmNstCfgUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmNstCfgUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._frmNstCfgUnpinnedTabAreaLeft.Name = "_frmNstCfgUnpinnedTabAreaLeft"
        Me._frmNstCfgUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._frmNstCfgUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmNstCfgUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 240)
        Me._frmNstCfgUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_frmNstCfgUnpinnedTabAreaRight
        '
        Me._frmNstCfgUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._frmNstCfgUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmNstCfgUnpinnedTabAreaRight.Location = New System.Drawing.Point(284, 0)
        Me._frmNstCfgUnpinnedTabAreaRight.Name = "_frmNstCfgUnpinnedTabAreaRight"
        Me._frmNstCfgUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._frmNstCfgUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmNstCfgUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 240)
        Me._frmNstCfgUnpinnedTabAreaRight.TabIndex = 1
        '
        '_frmNstCfgUnpinnedTabAreaTop
        '
        Me._frmNstCfgUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._frmNstCfgUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmNstCfgUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._frmNstCfgUnpinnedTabAreaTop.Name = "_frmNstCfgUnpinnedTabAreaTop"
        Me._frmNstCfgUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._frmNstCfgUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmNstCfgUnpinnedTabAreaTop.Size = New System.Drawing.Size(284, 0)
        Me._frmNstCfgUnpinnedTabAreaTop.TabIndex = 2
        '
        '_frmNstCfgUnpinnedTabAreaBottom
        '
        Me._frmNstCfgUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._frmNstCfgUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmNstCfgUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 240)
        Me._frmNstCfgUnpinnedTabAreaBottom.Name = "_frmNstCfgUnpinnedTabAreaBottom"
        Me._frmNstCfgUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._frmNstCfgUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmNstCfgUnpinnedTabAreaBottom.Size = New System.Drawing.Size(284, 0)
        Me._frmNstCfgUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_frmNstCfgAutoHideControl
        '
        Me._frmNstCfgAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmNstCfgAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._frmNstCfgAutoHideControl.Name = "_frmNstCfgAutoHideControl"
        Me._frmNstCfgAutoHideControl.Owner = Me.UltraDockManager1
        Me._frmNstCfgAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmNstCfgAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._frmNstCfgAutoHideControl.TabIndex = 4
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(284, 240)
        Me.UltraGrid1.TabIndex = 20
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'frmNstCfg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me._frmNstCfgAutoHideControl)
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me._frmNstCfgUnpinnedTabAreaTop)
        Me.Controls.Add(Me._frmNstCfgUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._frmNstCfgUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._frmNstCfgUnpinnedTabAreaRight)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Top)
        Me.Name = "frmNstCfg"
        Me.Text = "frmNstCfg"
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Renaming any of these fields breaks the Handles clauses and designer code that refer to
    ''' them.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' Created with the components container and docked within this form, so it is disposed with
    ''' the form.
    ''' </summary>
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    ''' <summary>
    ''' Each of the four dock areas points its ToolbarsManager at UltraToolbarsManager1 and docks at
    ''' one side. Each starts with zero thickness in its docked direction.
    ''' </summary>
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    ''' <summary>
    ''' Hosted by this form and created in the components container; CompressUnpinnedTabs is off.
    ''' </summary>
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    ''' <summary>
    ''' The auto-hide control and the four unpinned tab areas all name UltraDockManager1 as their
    ''' Owner.
    ''' </summary>
    Friend WithEvents _frmNstCfgAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _frmNstCfgUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmNstCfgUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmNstCfgUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmNstCfgUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    ''' <summary>
    ''' The grid docks with Fill and is added second to Controls. WinForms lays out docked controls
    ''' from the last added first, so the grid takes whatever space the status strip, toolbar areas
    ''' and tab areas leave.
    ''' </summary>
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    ''' <summary>
    ''' The timer is created in the components container, so it is disposed with the form.
    ''' WithEvents lets handlers attach through Handles clauses.
    ''' </summary>
    Friend WithEvents TimerUpdate As System.Windows.Forms.Timer
End Class
