<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlFiles
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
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
        Me.components = New System.ComponentModel.Container()
        Me._ctlFiles_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._ctlFiles_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ctlFiles_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._ctlFiles_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraListView1 = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.UltraTree1 = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me._CtlFilesFilter = New Camman.ctlFilesFilter()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraListView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_ctlFiles_Toolbars_Dock_Area_Left
        '
        Me._ctlFiles_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ctlFiles_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._ctlFiles_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._ctlFiles_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ctlFiles_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 25)
        Me._ctlFiles_Toolbars_Dock_Area_Left.Name = "_ctlFiles_Toolbars_Dock_Area_Left"
        Me._ctlFiles_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 291)
        Me._ctlFiles_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        '
        '_ctlFiles_Toolbars_Dock_Area_Right
        '
        Me._ctlFiles_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ctlFiles_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._ctlFiles_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._ctlFiles_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ctlFiles_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(301, 25)
        Me._ctlFiles_Toolbars_Dock_Area_Right.Name = "_ctlFiles_Toolbars_Dock_Area_Right"
        Me._ctlFiles_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 291)
        Me._ctlFiles_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_ctlFiles_Toolbars_Dock_Area_Top
        '
        Me._ctlFiles_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ctlFiles_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._ctlFiles_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._ctlFiles_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ctlFiles_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._ctlFiles_Toolbars_Dock_Area_Top.Name = "_ctlFiles_Toolbars_Dock_Area_Top"
        Me._ctlFiles_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(301, 0)
        Me._ctlFiles_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_ctlFiles_Toolbars_Dock_Area_Bottom
        '
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 316)
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.Name = "_ctlFiles_Toolbars_Dock_Area_Bottom"
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(301, 0)
        Me._ctlFiles_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraListView1
        '
        Me.UltraListView1.Location = New System.Drawing.Point(114, 3)
        Me.UltraListView1.Name = "UltraListView1"
        Me.UltraListView1.Size = New System.Drawing.Size(105, 166)
        Me.UltraListView1.TabIndex = 6
        Me.UltraListView1.Text = "UltraListView1"
        '
        'UltraTree1
        '
        Me.UltraTree1.Location = New System.Drawing.Point(3, 3)
        Me.UltraTree1.Name = "UltraTree1"
        Me.UltraTree1.Size = New System.Drawing.Size(105, 166)
        Me.UltraTree1.TabIndex = 5
        '
        'UltraToolTipManager1
        '
        Me.UltraToolTipManager1.ContainingControl = Me
        '
        'TextBox1
        '
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBox1.Location = New System.Drawing.Point(0, 0)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(301, 64)
        Me.TextBox1.TabIndex = 11
        Me.TextBox1.WordWrap = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.UltraTree1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.UltraListView1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TextBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(301, 291)
        Me.SplitContainer1.SplitterDistance = 223
        Me.SplitContainer1.TabIndex = 16
        '
        '_CtlFilesFilter
        '
        Me._CtlFilesFilter.Filter = Nothing
        Me._CtlFilesFilter.FilterOn = False
        Me._CtlFilesFilter.FilterText = ""
        Me._CtlFilesFilter.Location = New System.Drawing.Point(0, 0)
        Me._CtlFilesFilter.Name = "_CtlFilesFilter"
        Me._CtlFilesFilter.Size = New System.Drawing.Size(301, 25)
        Me._CtlFilesFilter.Stretch = True
        Me._CtlFilesFilter.TabIndex = 21
        Me._CtlFilesFilter.TabStop = True
        Me._CtlFilesFilter.Text = "CtlFilesFilter1"
        '
        'ctlFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me._ctlFiles_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._ctlFiles_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._CtlFilesFilter)
        Me.Controls.Add(Me._ctlFiles_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._ctlFiles_Toolbars_Dock_Area_Top)
        Me.Name = "ctlFiles"
        Me.Size = New System.Drawing.Size(301, 316)
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraListView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _ctlFiles_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ctlFiles_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ctlFiles_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _ctlFiles_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraListView1 As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents _CtlFilesFilter As Camman.ctlFilesFilter

    Public Event ToolClick As ToolClickEventHandler

    Public Event RowUpdate As RowUpdateEventHandler                      'Inserts, updated and Errors
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent

    'Soll Doppelklick im FileSearch-Tab das Bearbeiten über PlugIn verhindern (um stattdessen immer ein ShellExecute auszuführen), weil die Dateiendung nicht zum PlugIn passt?

    Private _dicBmp As Dictionary(Of String, System.Drawing.Bitmap)

    Const _ALT As Integer = 32
    Const _CTRL As Integer = 8
    Const _SHIFT As Integer = 4

#Region " Filesystem-Watcher deklarieren und initialisieren"
    'Zu Thema 7484 - Directory-Überwachung optional machen
#End Region

    'Variablen zum Speichern der Sortier-Infos bei "Workflow"-Sortierung eines Nodes:
    Private _utncNodeSort As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn
    Private _utncNodeMode As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn

    Private _CamFiles As JalleLia.CamFiles               ' A CamFiles-Object
    Private _dtT As System.Data.DataTable

    Private _dsCtlFileDir As JalleLia.DsCtlFileDir

    Private _DsCtlFilesLayout As clsDsCtlFilesLayout

End Class
