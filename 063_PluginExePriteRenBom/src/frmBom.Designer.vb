<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBom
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
        Me.UltraTree1 = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BgToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BgTsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BgBgToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NCopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NPasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NUndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NCutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NDelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTree1
        '
        Me.UltraTree1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.UltraTree1.Location = New System.Drawing.Point(12, 12)
        Me.UltraTree1.Name = "UltraTree1"
        Me.UltraTree1.Size = New System.Drawing.Size(792, 368)
        Me.UltraTree1.TabIndex = 0
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(468, 388)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(154, 20)
        Me.TextBox1.TabIndex = 6
        '
        'Button7
        '
        Me.Button7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button7.Location = New System.Drawing.Point(354, 386)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(112, 24)
        Me.Button7.TabIndex = 5
        Me.Button7.Text = "CSV-Verzeichnis"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button5.Location = New System.Drawing.Point(242, 386)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(112, 24)
        Me.Button5.TabIndex = 4
        Me.Button5.Text = "CSV Selektiert"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button6.Location = New System.Drawing.Point(123, 386)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(10, 24)
        Me.Button6.TabIndex = 2
        Me.Button6.Text = "XLS Selektiert"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(626, 386)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(88, 24)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "OK"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button4.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button4.Location = New System.Drawing.Point(718, 386)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(88, 24)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "Abbrechen"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(129, 386)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(112, 24)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "CSV"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(12, 386)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "XLS"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TsToolStripMenuItem, Me.BgToolStripMenuItem, Me.BgTsToolStripMenuItem, Me.BgBgToolStripMenuItem, Me.NCopyToolStripMenuItem, Me.NPasteToolStripMenuItem, Me.NUndoToolStripMenuItem, Me.NCutToolStripMenuItem, Me.NDelToolStripMenuItem, Me.ImportToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(358, 224)
        '
        'TsToolStripMenuItem
        '
        Me.TsToolStripMenuItem.Name = "TsToolStripMenuItem"
        Me.TsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.TsToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.TsToolStripMenuItem.Text = "Teilesatz hinzufügen"
        '
        'BgToolStripMenuItem
        '
        Me.BgToolStripMenuItem.Name = "BgToolStripMenuItem"
        Me.BgToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.BgToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.BgToolStripMenuItem.Text = "Baugruppe hinzufügen"
        '
        'BgTsToolStripMenuItem
        '
        Me.BgTsToolStripMenuItem.Name = "BgTsToolStripMenuItem"
        Me.BgTsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.BgTsToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.BgTsToolStripMenuItem.Text = "Baugruppe Teilesatz hinzufügen"
        '
        'BgBgToolStripMenuItem
        '
        Me.BgBgToolStripMenuItem.Name = "BgBgToolStripMenuItem"
        Me.BgBgToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.BgBgToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.BgBgToolStripMenuItem.Text = "Baugruppe Baugruppe hinzufügen"
        '
        'NCopyToolStripMenuItem
        '
        Me.NCopyToolStripMenuItem.Name = "NCopyToolStripMenuItem"
        Me.NCopyToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.NCopyToolStripMenuItem.Text = "Kopieren"
        '
        'NPasteToolStripMenuItem
        '
        Me.NPasteToolStripMenuItem.Name = "NPasteToolStripMenuItem"
        Me.NPasteToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.NPasteToolStripMenuItem.Text = "Einfügen"
        '
        'NUndoToolStripMenuItem
        '
        Me.NUndoToolStripMenuItem.Name = "NUndoToolStripMenuItem"
        Me.NUndoToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.NUndoToolStripMenuItem.Text = "Zurück"
        '
        'NCutToolStripMenuItem
        '
        Me.NCutToolStripMenuItem.Name = "NCutToolStripMenuItem"
        Me.NCutToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.NCutToolStripMenuItem.Text = "Ausschneiden"
        '
        'NDelToolStripMenuItem
        '
        Me.NDelToolStripMenuItem.Name = "NDelToolStripMenuItem"
        Me.NDelToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.NDelToolStripMenuItem.Text = "Löschen"
        '
        'ImportToolStripMenuItem
        '
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        Me.ImportToolStripMenuItem.Size = New System.Drawing.Size(357, 22)
        Me.ImportToolStripMenuItem.Text = "Import"
        '
        'frmBom
        '
        Me.AcceptButton = Me.Button3
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button4
        Me.ClientSize = New System.Drawing.Size(816, 422)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.UltraTree1)
        Me.Name = "frmBom"
        Me.Text = "Form1"
        CType(Me.UltraTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents TextBox1 As Windows.Forms.TextBox
    Friend WithEvents Button7 As Windows.Forms.Button
    Friend WithEvents Button5 As Windows.Forms.Button
    Friend WithEvents Button6 As Windows.Forms.Button
    Friend WithEvents Button3 As Windows.Forms.Button
    Friend WithEvents Button4 As Windows.Forms.Button
    Friend WithEvents Button2 As Windows.Forms.Button
    Friend WithEvents Button1 As Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As Windows.Forms.ContextMenuStrip
    Friend WithEvents TsToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents BgToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents BgTsToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents BgBgToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NCopyToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NPasteToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NUndoToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NCutToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NDelToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportToolStripMenuItem As ToolStripMenuItem
End Class
