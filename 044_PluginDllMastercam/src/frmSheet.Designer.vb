<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSheet
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim ValueListItem15 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("f5909185-143e-44c6-bc02-e0b7a363241a"))
        Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("d17a90c3-3e51-412b-9491-0afd4bf2e880"), New System.Guid("27f2d1fc-f27f-4d1e-916f-2446f3b43dfc"), 0, New System.Guid("f5909185-143e-44c6-bc02-e0b7a363241a"), 0)
        Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("de761bc7-ff67-4703-89fe-968d3328a559"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("f5909185-143e-44c6-bc02-e0b7a363241a"), -1)
        Dim DockAreaPane2 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.Floating, New System.Guid("27f2d1fc-f27f-4d1e-916f-2446f3b43dfc"))
        Me.Panel_WSK = New System.Windows.Forms.Panel()
        Me.tb_WSK = New System.Windows.Forms.TextBox()
        Me.lb_WSK = New System.Windows.Forms.Label()
        Me.uos_WSK = New Infragistics.Win.UltraWinEditors.UltraOptionSet()
        Me.GalsaRen1 = New GalsaRen.GalsaRen2()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._frmSheetUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmSheetUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmSheetUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmSheetUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmSheetAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.WindowDockingArea3 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.Panel_WSK.SuspendLayout()
        CType(Me.uos_WSK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.WindowDockingArea1.SuspendLayout()
        Me.DockableWindow1.SuspendLayout()
        Me.DockableWindow2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel_WSK
        '
        Me.Panel_WSK.Controls.Add(Me.tb_WSK)
        Me.Panel_WSK.Controls.Add(Me.lb_WSK)
        Me.Panel_WSK.Controls.Add(Me.uos_WSK)
        Me.Panel_WSK.Location = New System.Drawing.Point(0, 18)
        Me.Panel_WSK.Name = "Panel_WSK"
        Me.Panel_WSK.Size = New System.Drawing.Size(211, 325)
        Me.Panel_WSK.TabIndex = 12
        '
        'tb_WSK
        '
        Me.tb_WSK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tb_WSK.Location = New System.Drawing.Point(12, 295)
        Me.tb_WSK.Name = "tb_WSK"
        Me.tb_WSK.Size = New System.Drawing.Size(187, 20)
        Me.tb_WSK.TabIndex = 2
        '
        'lb_WSK
        '
        Me.lb_WSK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lb_WSK.AutoSize = True
        Me.lb_WSK.Location = New System.Drawing.Point(12, 277)
        Me.lb_WSK.Name = "lb_WSK"
        Me.lb_WSK.Size = New System.Drawing.Size(60, 13)
        Me.lb_WSK.TabIndex = 1
        Me.lb_WSK.Text = "Kommentar"
        '
        'uos_WSK
        '
        Me.uos_WSK.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ValueListItem15.DataValue = "Default Item"
        ValueListItem15.DisplayText = "Default Item"
        Me.uos_WSK.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem15})
        Me.uos_WSK.Location = New System.Drawing.Point(12, 13)
        Me.uos_WSK.Name = "uos_WSK"
        Me.uos_WSK.Size = New System.Drawing.Size(187, 261)
        Me.uos_WSK.TabIndex = 0
        '
        'GalsaRen1
        '
        Me.GalsaRen1.BrowsableAttributesString = ""
        Me.GalsaRen1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.GalsaRen1.LabelWidth = 175
        Me.GalsaRen1.Location = New System.Drawing.Point(0, 18)
        Me.GalsaRen1.Name = "GalsaRen1"
        Me.GalsaRen1.Size = New System.Drawing.Size(211, 325)
        Me.GalsaRen1.TabIndex = 0
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(0, 0)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(453, 365)
        Me.ListBox1.TabIndex = 0
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.[False]
        DockAreaPane1.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
        DockAreaPane1.DockedBefore = New System.Guid("27f2d1fc-f27f-4d1e-916f-2446f3b43dfc")
        DockableControlPane1.Control = Me.Panel_WSK
        DockableControlPane1.Key = "Panel_WSK"
        DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(259, 116, 130, 200)
        DockableControlPane1.Size = New System.Drawing.Size(100, 100)
        DockableControlPane1.Text = "Panel_WSK"
        DockableControlPane2.Control = Me.GalsaRen1
        DockableControlPane2.Key = "GalsaRen1"
        DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(263, 237, 326, 110)
        DockableControlPane2.Size = New System.Drawing.Size(100, 100)
        DockableControlPane2.Text = "GalsaRen1"
        DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1, DockableControlPane2})
        DockAreaPane1.Size = New System.Drawing.Size(211, 365)
        DockAreaPane2.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
        DockAreaPane2.FloatingLocation = New System.Drawing.Point(2262, 610)
        DockAreaPane2.Size = New System.Drawing.Size(445, 182)
        Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1, DockAreaPane2})
        Me.UltraDockManager1.HostControl = Me
        Me.UltraDockManager1.ShowCloseButton = False
        '
        '_frmSheetUnpinnedTabAreaLeft
        '
        Me._frmSheetUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._frmSheetUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmSheetUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._frmSheetUnpinnedTabAreaLeft.Name = "_frmSheetUnpinnedTabAreaLeft"
        Me._frmSheetUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._frmSheetUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmSheetUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 365)
        Me._frmSheetUnpinnedTabAreaLeft.TabIndex = 3
        '
        '_frmSheetUnpinnedTabAreaRight
        '
        Me._frmSheetUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._frmSheetUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmSheetUnpinnedTabAreaRight.Location = New System.Drawing.Point(669, 0)
        Me._frmSheetUnpinnedTabAreaRight.Name = "_frmSheetUnpinnedTabAreaRight"
        Me._frmSheetUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._frmSheetUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmSheetUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 365)
        Me._frmSheetUnpinnedTabAreaRight.TabIndex = 4
        '
        '_frmSheetUnpinnedTabAreaTop
        '
        Me._frmSheetUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._frmSheetUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmSheetUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._frmSheetUnpinnedTabAreaTop.Name = "_frmSheetUnpinnedTabAreaTop"
        Me._frmSheetUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._frmSheetUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmSheetUnpinnedTabAreaTop.Size = New System.Drawing.Size(669, 0)
        Me._frmSheetUnpinnedTabAreaTop.TabIndex = 5
        '
        '_frmSheetUnpinnedTabAreaBottom
        '
        Me._frmSheetUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._frmSheetUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmSheetUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 365)
        Me._frmSheetUnpinnedTabAreaBottom.Name = "_frmSheetUnpinnedTabAreaBottom"
        Me._frmSheetUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._frmSheetUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmSheetUnpinnedTabAreaBottom.Size = New System.Drawing.Size(669, 0)
        Me._frmSheetUnpinnedTabAreaBottom.TabIndex = 6
        '
        '_frmSheetAutoHideControl
        '
        Me._frmSheetAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmSheetAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._frmSheetAutoHideControl.Name = "_frmSheetAutoHideControl"
        Me._frmSheetAutoHideControl.Owner = Me.UltraDockManager1
        Me._frmSheetAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmSheetAutoHideControl.Size = New System.Drawing.Size(0, 365)
        Me._frmSheetAutoHideControl.TabIndex = 7
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 365)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(669, 29)
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(498, 24)
        Me.ToolStripStatusLabel1.Spring = True
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(156, 24)
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(509, 368)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 9
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(582, 368)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 10
        '
        'WindowDockingArea1
        '
        Me.WindowDockingArea1.Controls.Add(Me.DockableWindow1)
        Me.WindowDockingArea1.Controls.Add(Me.DockableWindow2)
        Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Right
        Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea1.Location = New System.Drawing.Point(453, 0)
        Me.WindowDockingArea1.Name = "WindowDockingArea1"
        Me.WindowDockingArea1.Owner = Me.UltraDockManager1
        Me.WindowDockingArea1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WindowDockingArea1.Size = New System.Drawing.Size(216, 365)
        Me.WindowDockingArea1.TabIndex = 11
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.Panel_WSK)
        Me.DockableWindow1.Location = New System.Drawing.Point(5, 0)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.UltraDockManager1
        Me.DockableWindow1.Size = New System.Drawing.Size(211, 345)
        Me.DockableWindow1.TabIndex = 12
        '
        'DockableWindow2
        '
        Me.DockableWindow2.Controls.Add(Me.GalsaRen1)
        Me.DockableWindow2.Location = New System.Drawing.Point(-10000, 0)
        Me.DockableWindow2.Name = "DockableWindow2"
        Me.DockableWindow2.Owner = Me.UltraDockManager1
        Me.DockableWindow2.Size = New System.Drawing.Size(211, 345)
        Me.DockableWindow2.TabIndex = 13
        '
        'WindowDockingArea3
        '
        Me.WindowDockingArea3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WindowDockingArea3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea3.Location = New System.Drawing.Point(4, 4)
        Me.WindowDockingArea3.Name = "WindowDockingArea3"
        Me.WindowDockingArea3.Owner = Me.UltraDockManager1
        Me.WindowDockingArea3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WindowDockingArea3.Size = New System.Drawing.Size(445, 182)
        Me.WindowDockingArea3.TabIndex = 0
        '
        'frmSheet
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(669, 394)
        Me.Controls.Add(Me._frmSheetAutoHideControl)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.WindowDockingArea1)
        Me.Controls.Add(Me._frmSheetUnpinnedTabAreaTop)
        Me.Controls.Add(Me._frmSheetUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._frmSheetUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._frmSheetUnpinnedTabAreaRight)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "frmSheet"
        Me.Text = "frmSheet"
        Me.Panel_WSK.ResumeLayout(False)
        Me.Panel_WSK.PerformLayout()
        CType(Me.uos_WSK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.WindowDockingArea1.ResumeLayout(False)
        Me.DockableWindow1.ResumeLayout(False)
        Me.DockableWindow2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen2
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _frmSheetAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _frmSheetUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmSheetUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmSheetUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmSheetUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents Panel_WSK As System.Windows.Forms.Panel
    Friend WithEvents tb_WSK As System.Windows.Forms.TextBox
    Friend WithEvents lb_WSK As System.Windows.Forms.Label
    Friend WithEvents uos_WSK As Infragistics.Win.UltraWinEditors.UltraOptionSet
    Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents WindowDockingArea3 As Infragistics.Win.UltraWinDock.WindowDockingArea
End Class
