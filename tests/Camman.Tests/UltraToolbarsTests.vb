Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars

Public Class UltraToolbarsTests

    ''' <summary>A form built the way the designers build one: a toolbars manager with its four dock areas and a dock manager with one pane.</summary>
    Private Class FrmDesigned
        Inherits Form

        Private components As New System.ComponentModel.Container
        Friend WithEvents UltraToolbarsManager1 As UltraToolbarsManager
        Friend WithEvents UltraDockManager1 As UltraDockManager
        Friend TextBox1 As New TextBox
        Friend ToolClickKey As String

        Public Sub New()
            Dim DockAreaPane1 As New DockAreaPane(DockedLocation.DockedRight, New Guid("54999d6d-f3b1-4b55-8771-3d5ae96cce1c"))
            Dim DockableControlPane1 As New DockableControlPane(Guid.NewGuid(), Guid.Empty, -1, New Guid("54999d6d-f3b1-4b55-8771-3d5ae96cce1c"), -1)
            UltraDockManager1 = New UltraDockManager(components)
            UltraToolbarsManager1 = New UltraToolbarsManager(components)
            CType(UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
            DockableControlPane1.Control = TextBox1
            DockableControlPane1.Text = "Pane1"
            DockAreaPane1.Panes.AddRange(New DockablePaneBase() {DockableControlPane1})
            UltraDockManager1.DockAreas.AddRange(New DockAreaPane() {DockAreaPane1})
            UltraDockManager1.HostControl = Me
            UltraToolbarsManager1.DockWithinContainer = Me
            Controls.Add(TextBox1)
            For Each pos As DockedPosition In New DockedPosition() {DockedPosition.Left, DockedPosition.Right, DockedPosition.Bottom, DockedPosition.Top}
                Controls.Add(New UltraToolbarsDockArea With {.DockedPosition = pos, .ToolbarsManager = UltraToolbarsManager1})
            Next
            CType(UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        End Sub

        Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
            ToolClickKey = e.Tool.Key
        End Sub
    End Class

    <Fact>
    Public Sub ClickOnShownMenuItemReachesToolClickWithToolKey()
        Using frm As New FrmDesigned
            With frm.UltraToolbarsManager1
                .Tools.AddRange(New ToolBase() {New PopupMenuTool("MenuPopupFile"), New ButtonTool("ToolOpen")})
                CType(.Tools("MenuPopupFile"), PopupMenuTool).Tools.AddTool("ToolOpen")
                Dim tb As UltraToolbar = .Toolbars.AddToolbar("MenuBar")
                tb.IsMainMenuBar = True
                tb.Tools.AddTool("MenuPopupFile")
            End With
            frm.Show()

            Dim menuFile As ToolStripMenuItem = CType(frm.MainMenuStrip.Items(0), ToolStripMenuItem)
            menuFile.DropDownItems(0).PerformClick()

            Assert.Equal("ToolOpen", frm.ToolClickKey)
            Assert.IsType(Of DockableWindow)(frm.TextBox1.Parent)
            Assert.True(frm.TextBox1.Parent.Parent.Visible)
        End Using
    End Sub

End Class
