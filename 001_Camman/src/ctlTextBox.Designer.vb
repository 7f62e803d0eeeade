<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlTextBox
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.ToolUndo = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolCut = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolCopy = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolPaste = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolClear = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolSelectAll = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolOpen = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolSave = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolColumnDropDown = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolColumnComboBox = New System.Windows.Forms.ToolStripComboBox()
    Me.ToolColumnChange = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolFindReplaceDropDown = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolFindStr = New System.Windows.Forms.ToolStripTextBox()
    Me.ToolFind = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolReplaceStr = New System.Windows.Forms.ToolStripTextBox()
    Me.ToolReplace = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolReplaceAll = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolFont = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
    Me.ToolPageSetup = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolPrintPreview = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolPrint = New System.Windows.Forms.ToolStripMenuItem()
    Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
    Me.Button1 = New System.Windows.Forms.Button()
    Me.TextBox1 = New System.Windows.Forms.TextBox()
    Me.ContextMenuStrip1.SuspendLayout()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainer1.Panel1.SuspendLayout()
    Me.SplitContainer1.Panel2.SuspendLayout()
    Me.SplitContainer1.SuspendLayout()
    Me.SuspendLayout()
    '
    'ContextMenuStrip1
    '
    Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolUndo, Me.ToolStripSeparator1, Me.ToolCut, Me.ToolCopy, Me.ToolPaste, Me.ToolStripSeparator2, Me.ToolClear, Me.ToolSelectAll, Me.ToolStripSeparator3, Me.ToolOpen, Me.ToolSave, Me.ToolStripSeparator4, Me.ToolColumnDropDown, Me.ToolStripSeparator5, Me.ToolFindReplaceDropDown, Me.ToolStripSeparator6, Me.ToolFont, Me.ToolStripSeparator7, Me.ToolPageSetup, Me.ToolPrintPreview, Me.ToolPrint})
    Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
    Me.ContextMenuStrip1.Size = New System.Drawing.Size(164, 354)
    '
    'ToolUndo
    '
    Me.ToolUndo.Name = "ToolUndo"
    Me.ToolUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
    Me.ToolUndo.Size = New System.Drawing.Size(163, 22)
    Me.ToolUndo.Text = "Undo"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
    '
    'ToolCut
    '
    Me.ToolCut.Name = "ToolCut"
    Me.ToolCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
    Me.ToolCut.Size = New System.Drawing.Size(163, 22)
    Me.ToolCut.Text = "Cut"
    '
    'ToolCopy
    '
    Me.ToolCopy.Name = "ToolCopy"
    Me.ToolCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
    Me.ToolCopy.Size = New System.Drawing.Size(163, 22)
    Me.ToolCopy.Text = "Copy"
    '
    'ToolPaste
    '
    Me.ToolPaste.Name = "ToolPaste"
    Me.ToolPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
    Me.ToolPaste.Size = New System.Drawing.Size(163, 22)
    Me.ToolPaste.Text = "Paste"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(160, 6)
    '
    'ToolClear
    '
    Me.ToolClear.Name = "ToolClear"
    Me.ToolClear.Size = New System.Drawing.Size(163, 22)
    Me.ToolClear.Text = "Clear"
    '
    'ToolSelectAll
    '
    Me.ToolSelectAll.Name = "ToolSelectAll"
    Me.ToolSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
    Me.ToolSelectAll.Size = New System.Drawing.Size(163, 22)
    Me.ToolSelectAll.Text = "SelectAll"
    '
    'ToolStripSeparator3
    '
    Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
    Me.ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
    '
    'ToolOpen
    '
    Me.ToolOpen.Name = "ToolOpen"
    Me.ToolOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
    Me.ToolOpen.Size = New System.Drawing.Size(163, 22)
    Me.ToolOpen.Text = "Open"
    '
    'ToolSave
    '
    Me.ToolSave.Name = "ToolSave"
    Me.ToolSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
    Me.ToolSave.Size = New System.Drawing.Size(163, 22)
    Me.ToolSave.Text = "Save"
    '
    'ToolStripSeparator4
    '
    Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
    Me.ToolStripSeparator4.Size = New System.Drawing.Size(160, 6)
    '
    'ToolColumnDropDown
    '
    Me.ToolColumnDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolColumnComboBox, Me.ToolColumnChange})
    Me.ToolColumnDropDown.Name = "ToolColumnDropDown"
    Me.ToolColumnDropDown.Size = New System.Drawing.Size(163, 22)
    Me.ToolColumnDropDown.Text = "Column"
    '
    'ToolColumnComboBox
    '
    Me.ToolColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.ToolColumnComboBox.Name = "ToolColumnComboBox"
    Me.ToolColumnComboBox.Size = New System.Drawing.Size(121, 23)
    '
    'ToolColumnChange
    '
    Me.ToolColumnChange.Name = "ToolColumnChange"
    Me.ToolColumnChange.Size = New System.Drawing.Size(181, 22)
    Me.ToolColumnChange.Text = "ColumnChange"
    '
    'ToolStripSeparator5
    '
    Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
    Me.ToolStripSeparator5.Size = New System.Drawing.Size(160, 6)
    '
    'ToolFindReplaceDropDown
    '
    Me.ToolFindReplaceDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolFindStr, Me.ToolFind, Me.ToolReplaceStr, Me.ToolReplace, Me.ToolReplaceAll})
    Me.ToolFindReplaceDropDown.Name = "ToolFindReplaceDropDown"
    Me.ToolFindReplaceDropDown.Size = New System.Drawing.Size(163, 22)
    Me.ToolFindReplaceDropDown.Text = "Find/Replace"
    '
    'ToolFindStr
    '
    Me.ToolFindStr.Name = "ToolFindStr"
    Me.ToolFindStr.Size = New System.Drawing.Size(100, 23)
    '
    'ToolFind
    '
    Me.ToolFind.Name = "ToolFind"
    Me.ToolFind.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F3), System.Windows.Forms.Keys)
    Me.ToolFind.Size = New System.Drawing.Size(163, 22)
    Me.ToolFind.Text = "Find"
    '
    'ToolReplaceStr
    '
    Me.ToolReplaceStr.Name = "ToolReplaceStr"
    Me.ToolReplaceStr.Size = New System.Drawing.Size(100, 23)
    '
    'ToolReplace
    '
    Me.ToolReplace.Name = "ToolReplace"
    Me.ToolReplace.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
    Me.ToolReplace.Size = New System.Drawing.Size(163, 22)
    Me.ToolReplace.Text = "Replace"
    '
    'ToolReplaceAll
    '
    Me.ToolReplaceAll.Name = "ToolReplaceAll"
    Me.ToolReplaceAll.Size = New System.Drawing.Size(163, 22)
    Me.ToolReplaceAll.Text = "ReplaceAll"
    '
    'ToolStripSeparator6
    '
    Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
    Me.ToolStripSeparator6.Size = New System.Drawing.Size(160, 6)
    '
    'ToolFont
    '
    Me.ToolFont.Name = "ToolFont"
    Me.ToolFont.Size = New System.Drawing.Size(163, 22)
    Me.ToolFont.Text = "Font"
    '
    'ToolStripSeparator7
    '
    Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
    Me.ToolStripSeparator7.Size = New System.Drawing.Size(160, 6)
    '
    'ToolPageSetup
    '
    Me.ToolPageSetup.Name = "ToolPageSetup"
    Me.ToolPageSetup.Size = New System.Drawing.Size(163, 22)
    Me.ToolPageSetup.Text = "PageSetup"
    '
    'ToolPrintPreview
    '
    Me.ToolPrintPreview.Name = "ToolPrintPreview"
    Me.ToolPrintPreview.Size = New System.Drawing.Size(163, 22)
    Me.ToolPrintPreview.Text = "PrintPreview"
    '
    'ToolPrint
    '
    Me.ToolPrint.Name = "ToolPrint"
    Me.ToolPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
    Me.ToolPrint.Size = New System.Drawing.Size(163, 22)
    Me.ToolPrint.Text = "Print"
    '
    'SplitContainer1
    '
    Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
    Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
    Me.SplitContainer1.Name = "SplitContainer1"
    '
    'SplitContainer1.Panel1
    '
    Me.SplitContainer1.Panel1.Controls.Add(Me.Button1)
    Me.SplitContainer1.Panel1MinSize = 5
    '
    'SplitContainer1.Panel2
    '
    Me.SplitContainer1.Panel2.Controls.Add(Me.TextBox1)
    Me.SplitContainer1.Size = New System.Drawing.Size(150, 150)
    Me.SplitContainer1.SplitterDistance = 25
    Me.SplitContainer1.SplitterWidth = 1
    Me.SplitContainer1.TabIndex = 6
    '
    'Button1
    '
    Me.Button1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.Button1.Location = New System.Drawing.Point(0, 0)
    Me.Button1.Name = "Button1"
    Me.Button1.Size = New System.Drawing.Size(25, 150)
    Me.Button1.TabIndex = 0
    Me.Button1.UseVisualStyleBackColor = True
    '
    'TextBox1
    '
    Me.TextBox1.ContextMenuStrip = Me.ContextMenuStrip1
    Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TextBox1.Location = New System.Drawing.Point(0, 0)
    Me.TextBox1.Multiline = True
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
    Me.TextBox1.Size = New System.Drawing.Size(124, 150)
    Me.TextBox1.TabIndex = 0
    Me.TextBox1.WordWrap = False
    '
    'ctlTextBox
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.SplitContainer1)
    Me.Name = "ctlTextBox"
    Me.ContextMenuStrip1.ResumeLayout(False)
    Me.SplitContainer1.Panel1.ResumeLayout(False)
    Me.SplitContainer1.Panel2.ResumeLayout(False)
    Me.SplitContainer1.Panel2.PerformLayout()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainer1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents ToolUndo As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolCut As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolCopy As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolPaste As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolClear As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolSelectAll As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolOpen As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolSave As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolColumnDropDown As ToolStripMenuItem
  Friend WithEvents ToolFindReplaceDropDown As ToolStripMenuItem
  Friend WithEvents ToolFont As ToolStripMenuItem
  Friend WithEvents ToolPageSetup As ToolStripMenuItem
  Friend WithEvents ToolPrintPreview As ToolStripMenuItem
  Friend WithEvents ToolPrint As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
  Friend WithEvents ToolColumnComboBox As ToolStripComboBox
  Friend WithEvents ToolColumnChange As ToolStripMenuItem
  Friend WithEvents ToolFindStr As ToolStripTextBox
  Friend WithEvents ToolFind As ToolStripMenuItem
  Friend WithEvents ToolReplace As ToolStripMenuItem
  Friend WithEvents ToolReplaceAll As ToolStripMenuItem
  Friend WithEvents ToolReplaceStr As ToolStripTextBox
  Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
