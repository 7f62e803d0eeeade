Imports MelneNor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgDataExchangeImpFiles
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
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

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("1aa0882e-549a-4ccc-ab11-4d54fe53dc01"))
    Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("51674741-ee52-460d-be4c-d69de3f58969"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("1aa0882e-549a-4ccc-ab11-4d54fe53dc01"), -1)
    Dim DockAreaPane2 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedBottom, New System.Guid("e9ff09a4-ae70-4113-8df4-656b9b407570"))
    Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("21c7f0d2-4c36-486c-9d92-15c114adfa46"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("e9ff09a4-ae70-4113-8df4-656b9b407570"), -1)
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.GalsaRen1 = New GalsaRen.GalsaRen2()
    Me.CtlData1 = New ctlData()
    Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
    Me._dlgDataAddUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._dlgDataAddUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._dlgDataAddUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._dlgDataAddUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._dlgDataAddAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
    Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
    Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
    Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    Me._dlgDataAdd_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._dlgDataAdd_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._dlgDataAdd_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
    Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow()
    Me.Panel1.SuspendLayout()
    CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.WindowDockingArea1.SuspendLayout()
    Me.DockableWindow1.SuspendLayout()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.WindowDockingArea2.SuspendLayout()
    Me.DockableWindow2.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.GalsaRen1)
    Me.Panel1.Location = New System.Drawing.Point(0, 18)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(351, 352)
    Me.Panel1.TabIndex = 10
    '
    'GalsaRen1
    '
    Me.GalsaRen1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.GalsaRen1.Location = New System.Drawing.Point(0, 0)
    Me.GalsaRen1.Name = "GalsaRen1"
    Me.GalsaRen1.Size = New System.Drawing.Size(351, 352)
    Me.GalsaRen1.TabIndex = 0
    '
    'CtlData1
    '
    Me.CtlData1.AutoScroll = True
    Me.CtlData1.DataEdit = False
    Me.CtlData1.Location = New System.Drawing.Point(0, 18)
    Me.CtlData1.Name = "CtlData1"
    Me.CtlData1.Size = New System.Drawing.Size(403, 269)
    Me.CtlData1.TabIndex = 21
    '
    'StatusStrip1
    '
    Me.StatusStrip1.AutoSize = False
    Me.StatusStrip1.Location = New System.Drawing.Point(0, 370)
    Me.StatusStrip1.Name = "StatusStrip1"
    Me.StatusStrip1.Size = New System.Drawing.Size(759, 29)
    Me.StatusStrip1.TabIndex = 1
    Me.StatusStrip1.Text = "StatusStrip1"
    '
    'OK_Button
    '
    Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.OK_Button.Location = New System.Drawing.Point(598, 373)
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(67, 23)
    Me.OK_Button.TabIndex = 2
    '
    'Cancel_Button
    '
    Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Location = New System.Drawing.Point(671, 373)
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
    Me.Cancel_Button.TabIndex = 3
    '
    'UltraDockManager1
    '
    Me.UltraDockManager1.CompressUnpinnedTabs = False
    DockAreaPane1.DockedBefore = New System.Guid("e9ff09a4-ae70-4113-8df4-656b9b407570")
    DockableControlPane1.Control = Me.Panel1
    DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(560, 65, 131, 160)
    DockableControlPane1.Size = New System.Drawing.Size(100, 100)
    DockableControlPane1.Text = "Panel1"
    DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1})
    DockAreaPane1.Size = New System.Drawing.Size(351, 370)
    DockableControlPane2.Control = Me.CtlData1
    DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(115, 288, 176, 57)
    DockableControlPane2.Size = New System.Drawing.Size(100, 100)
    DockableControlPane2.Text = "CtlData1"
    DockAreaPane2.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane2})
    DockAreaPane2.Size = New System.Drawing.Size(403, 287)
    Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1, DockAreaPane2})
    Me.UltraDockManager1.HostControl = Me
    Me.UltraDockManager1.LayoutStyle = Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.FillContainer
    '
    '_dlgDataAddUnpinnedTabAreaLeft
    '
    Me._dlgDataAddUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
    Me._dlgDataAddUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._dlgDataAddUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
    Me._dlgDataAddUnpinnedTabAreaLeft.Name = "_dlgDataAddUnpinnedTabAreaLeft"
    Me._dlgDataAddUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
    Me._dlgDataAddUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 370)
    Me._dlgDataAddUnpinnedTabAreaLeft.TabIndex = 4
    '
    '_dlgDataAddUnpinnedTabAreaRight
    '
    Me._dlgDataAddUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
    Me._dlgDataAddUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._dlgDataAddUnpinnedTabAreaRight.Location = New System.Drawing.Point(759, 0)
    Me._dlgDataAddUnpinnedTabAreaRight.Name = "_dlgDataAddUnpinnedTabAreaRight"
    Me._dlgDataAddUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
    Me._dlgDataAddUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 370)
    Me._dlgDataAddUnpinnedTabAreaRight.TabIndex = 5
    '
    '_dlgDataAddUnpinnedTabAreaTop
    '
    Me._dlgDataAddUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
    Me._dlgDataAddUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._dlgDataAddUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
    Me._dlgDataAddUnpinnedTabAreaTop.Name = "_dlgDataAddUnpinnedTabAreaTop"
    Me._dlgDataAddUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
    Me._dlgDataAddUnpinnedTabAreaTop.Size = New System.Drawing.Size(759, 0)
    Me._dlgDataAddUnpinnedTabAreaTop.TabIndex = 6
    '
    '_dlgDataAddUnpinnedTabAreaBottom
    '
    Me._dlgDataAddUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me._dlgDataAddUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._dlgDataAddUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 370)
    Me._dlgDataAddUnpinnedTabAreaBottom.Name = "_dlgDataAddUnpinnedTabAreaBottom"
    Me._dlgDataAddUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
    Me._dlgDataAddUnpinnedTabAreaBottom.Size = New System.Drawing.Size(759, 0)
    Me._dlgDataAddUnpinnedTabAreaBottom.TabIndex = 7
    '
    '_dlgDataAddAutoHideControl
    '
    Me._dlgDataAddAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._dlgDataAddAutoHideControl.Location = New System.Drawing.Point(0, 0)
    Me._dlgDataAddAutoHideControl.Name = "_dlgDataAddAutoHideControl"
    Me._dlgDataAddAutoHideControl.Owner = Me.UltraDockManager1
    Me._dlgDataAddAutoHideControl.Size = New System.Drawing.Size(0, 0)
    Me._dlgDataAddAutoHideControl.TabIndex = 8
    '
    'WindowDockingArea1
    '
    Me.WindowDockingArea1.Controls.Add(Me.DockableWindow1)
    Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Right
    Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.WindowDockingArea1.Location = New System.Drawing.Point(403, 0)
    Me.WindowDockingArea1.Name = "WindowDockingArea1"
    Me.WindowDockingArea1.Owner = Me.UltraDockManager1
    Me.WindowDockingArea1.Size = New System.Drawing.Size(356, 370)
    Me.WindowDockingArea1.TabIndex = 11
    '
    'DockableWindow1
    '
    Me.DockableWindow1.Controls.Add(Me.Panel1)
    Me.DockableWindow1.Location = New System.Drawing.Point(5, 0)
    Me.DockableWindow1.Name = "DockableWindow1"
    Me.DockableWindow1.Owner = Me.UltraDockManager1
    Me.DockableWindow1.Size = New System.Drawing.Size(351, 370)
    Me.DockableWindow1.TabIndex = 27
    '
    'UltraToolbarsManager1
    '
    Me.UltraToolbarsManager1.DesignerFlags = 1
    Me.UltraToolbarsManager1.DockWithinContainer = Me
    Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
    '
    '_dlgDataAdd_Toolbars_Dock_Area_Left
    '
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.Name = "_dlgDataAdd_Toolbars_Dock_Area_Left"
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 370)
    Me._dlgDataAdd_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_dlgDataAdd_Toolbars_Dock_Area_Right
    '
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(759, 0)
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.Name = "_dlgDataAdd_Toolbars_Dock_Area_Right"
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 370)
    Me._dlgDataAdd_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_dlgDataAdd_Toolbars_Dock_Area_Top
    '
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.Name = "_dlgDataAdd_Toolbars_Dock_Area_Top"
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(759, 0)
    Me._dlgDataAdd_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_dlgDataAdd_Toolbars_Dock_Area_Bottom
    '
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 370)
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.Name = "_dlgDataAdd_Toolbars_Dock_Area_Bottom"
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(759, 0)
    Me._dlgDataAdd_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
    '
    'UltraGrid1
    '
    Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
    Me.UltraGrid1.Name = "UltraGrid1"
    Me.UltraGrid1.Size = New System.Drawing.Size(403, 78)
    Me.UltraGrid1.TabIndex = 16
    Me.UltraGrid1.Text = "UltraGrid1"
    '
    'WindowDockingArea2
    '
    Me.WindowDockingArea2.Controls.Add(Me.DockableWindow2)
    Me.WindowDockingArea2.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.WindowDockingArea2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.WindowDockingArea2.Location = New System.Drawing.Point(0, 78)
    Me.WindowDockingArea2.Name = "WindowDockingArea2"
    Me.WindowDockingArea2.Owner = Me.UltraDockManager1
    Me.WindowDockingArea2.Size = New System.Drawing.Size(403, 292)
    Me.WindowDockingArea2.TabIndex = 22
    '
    'DockableWindow2
    '
    Me.DockableWindow2.Controls.Add(Me.CtlData1)
    Me.DockableWindow2.Location = New System.Drawing.Point(0, 5)
    Me.DockableWindow2.Name = "DockableWindow2"
    Me.DockableWindow2.Owner = Me.UltraDockManager1
    Me.DockableWindow2.Size = New System.Drawing.Size(403, 287)
    Me.DockableWindow2.TabIndex = 28
    '
    'dlgDataExchangeImpFiles
    '
    Me.AcceptButton = Me.OK_Button
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(759, 399)
    Me.Controls.Add(Me._dlgDataAddAutoHideControl)
    Me.Controls.Add(Me.UltraGrid1)
    Me.Controls.Add(Me.OK_Button)
    Me.Controls.Add(Me.Cancel_Button)
    Me.Controls.Add(Me.WindowDockingArea2)
    Me.Controls.Add(Me.WindowDockingArea1)
    Me.Controls.Add(Me._dlgDataAddUnpinnedTabAreaBottom)
    Me.Controls.Add(Me._dlgDataAddUnpinnedTabAreaTop)
    Me.Controls.Add(Me._dlgDataAddUnpinnedTabAreaRight)
    Me.Controls.Add(Me._dlgDataAddUnpinnedTabAreaLeft)
    Me.Controls.Add(Me._dlgDataAdd_Toolbars_Dock_Area_Left)
    Me.Controls.Add(Me._dlgDataAdd_Toolbars_Dock_Area_Right)
    Me.Controls.Add(Me._dlgDataAdd_Toolbars_Dock_Area_Bottom)
    Me.Controls.Add(Me.StatusStrip1)
    Me.Controls.Add(Me._dlgDataAdd_Toolbars_Dock_Area_Top)
    Me.Name = "dlgDataExchangeImpFiles"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "dlgDataExhangeImpFiles"
    Me.Panel1.ResumeLayout(False)
    CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.WindowDockingArea1.ResumeLayout(False)
    Me.DockableWindow1.ResumeLayout(False)
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.WindowDockingArea2.ResumeLayout(False)
    Me.DockableWindow2.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button
  Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
  Friend WithEvents _dlgDataAddAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
  Friend WithEvents _dlgDataAddUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _dlgDataAddUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _dlgDataAddUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _dlgDataAddUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
  Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
  Friend WithEvents _dlgDataAdd_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
  Friend WithEvents _dlgDataAdd_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _dlgDataAdd_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _dlgDataAdd_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen2
  Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents CtlData1 As ctlData
  Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
  Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow

End Class
