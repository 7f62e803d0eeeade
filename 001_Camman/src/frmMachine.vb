Imports System.Math
Imports GicControls.GicCtlListboxFilter_Exception

Imports GicAppBase
Imports GicAppBase.gicctlcls

Imports JalleLia.JalleLiaeraCls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMachine
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run first, because every designer field stays Nothing until it
    ''' does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Unlike the two fields below it, this one has no initializer, but reference fields start as
    ''' Nothing anyway, so all three begin empty.
    ''' </summary>
    Private _objDs As JalleLia.DsNcData
    ''' <summary>
    ''' Typed as the provider-neutral DbDataAdapter base, so an adapter from any ADO.NET provider
    ''' can be stored here.
    ''' </summary>
    Private _objDa As System.Data.Common.DbDataAdapter = Nothing
    Private _dbDc As BrariTro.BrariTroCls = Nothing

    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0

    Private _SelText As String = Nothing

    ''' <summary>
    ''' Because this field is WithEvents, each new assignment moves any Handles handlers to the new
    ''' instance, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents _QuadaVo As QuadaVo.QuadaVo = Nothing

    Private _BandIndex As Integer = 0

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose. On the finalizer path, with
            ' disposing False, other managed objects may already be finalized.
            If disposing AndAlso components IsNot Nothing Then
                ' The dock and toolbar managers were constructed with Me.components, which adds
                ' them to this container, so they are released here; the child controls in
                ' Me.Controls are disposed by the base form instead.
                components.Dispose()
            End If
        Finally
            ' This runs in Finally so the base form still releases its window handle when
            ' disposing the components container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._frmMachineUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmMachineUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmMachineUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmMachineUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmMachineAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._frmMachine_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._frmMachine_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._frmMachine_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._frmMachine_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.HostControl = Me
        '
        '_frmMachineUnpinnedTabAreaLeft
        '
        Me._frmMachineUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._frmMachineUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmMachineUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._frmMachineUnpinnedTabAreaLeft.Name = "_frmMachineUnpinnedTabAreaLeft"
        Me._frmMachineUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._frmMachineUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmMachineUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 244)
        Me._frmMachineUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_frmMachineUnpinnedTabAreaRight
        '
        Me._frmMachineUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._frmMachineUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmMachineUnpinnedTabAreaRight.Location = New System.Drawing.Point(292, 0)
        Me._frmMachineUnpinnedTabAreaRight.Name = "_frmMachineUnpinnedTabAreaRight"
        Me._frmMachineUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._frmMachineUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmMachineUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 244)
        Me._frmMachineUnpinnedTabAreaRight.TabIndex = 1
        '
        '_frmMachineUnpinnedTabAreaTop
        '
        Me._frmMachineUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._frmMachineUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmMachineUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._frmMachineUnpinnedTabAreaTop.Name = "_frmMachineUnpinnedTabAreaTop"
        Me._frmMachineUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._frmMachineUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmMachineUnpinnedTabAreaTop.Size = New System.Drawing.Size(292, 0)
        Me._frmMachineUnpinnedTabAreaTop.TabIndex = 2
        '
        '_frmMachineUnpinnedTabAreaBottom
        '
        Me._frmMachineUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._frmMachineUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmMachineUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 244)
        Me._frmMachineUnpinnedTabAreaBottom.Name = "_frmMachineUnpinnedTabAreaBottom"
        Me._frmMachineUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._frmMachineUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmMachineUnpinnedTabAreaBottom.Size = New System.Drawing.Size(292, 0)
        Me._frmMachineUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_frmMachineAutoHideControl
        '
        Me._frmMachineAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmMachineAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._frmMachineAutoHideControl.Name = "_frmMachineAutoHideControl"
        Me._frmMachineAutoHideControl.Owner = Me.UltraDockManager1
        Me._frmMachineAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmMachineAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._frmMachineAutoHideControl.TabIndex = 4
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_frmMachine_Toolbars_Dock_Area_Left
        '
        Me._frmMachine_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._frmMachine_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._frmMachine_Toolbars_Dock_Area_Left.Name = "_frmMachine_Toolbars_Dock_Area_Left"
        Me._frmMachine_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 244)
        Me._frmMachine_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMachine_Toolbars_Dock_Area_Right
        '
        Me._frmMachine_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._frmMachine_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(292, 0)
        Me._frmMachine_Toolbars_Dock_Area_Right.Name = "_frmMachine_Toolbars_Dock_Area_Right"
        Me._frmMachine_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 244)
        Me._frmMachine_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMachine_Toolbars_Dock_Area_Top
        '
        Me._frmMachine_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._frmMachine_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._frmMachine_Toolbars_Dock_Area_Top.Name = "_frmMachine_Toolbars_Dock_Area_Top"
        Me._frmMachine_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(292, 0)
        Me._frmMachine_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmMachine_Toolbars_Dock_Area_Bottom
        '
        Me._frmMachine_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmMachine_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._frmMachine_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._frmMachine_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmMachine_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 244)
        Me._frmMachine_Toolbars_Dock_Area_Bottom.Name = "_frmMachine_Toolbars_Dock_Area_Bottom"
        Me._frmMachine_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(292, 0)
        Me._frmMachine_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(292, 244)
        Me.UltraGrid1.TabIndex = 11
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 244)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(292, 22)
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'frmMachine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me._frmMachineAutoHideControl)
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me._frmMachineUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._frmMachineUnpinnedTabAreaTop)
        Me.Controls.Add(Me._frmMachineUnpinnedTabAreaRight)
        Me.Controls.Add(Me._frmMachineUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me._frmMachine_Toolbars_Dock_Area_Top)
        Me.Name = "frmMachine"
        Me.Text = "frmMachine"
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _frmMachineAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _frmMachineUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmMachineUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmMachineUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmMachineUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmMachine_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    ''' <summary>
    ''' Its Fill dock takes whatever space is left after the edge-docked areas and the status strip,
    ''' because it sits near the front of the Controls collection and WinForms lays out docked
    ''' controls from the back.
    ''' </summary>
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    ''' <summary>
    ''' The strip is 22 pixels high at y 244, and the client area is 266 high, so 266 minus 22
    ''' leaves the 244 pixel height that the grid and the side areas are given.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
End Class
