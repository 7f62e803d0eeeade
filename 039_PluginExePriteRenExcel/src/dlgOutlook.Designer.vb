<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgOutlook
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
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.btn_Save = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.btn_Settings = New System.Windows.Forms.Button()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.btn_Copy1 = New System.Windows.Forms.Button()
        Me.btn_Copy2 = New System.Windows.Forms.Button()
        Me.btn_Copy3 = New System.Windows.Forms.Button()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(762, 466)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(82, 23)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'btn_Save
        '
        Me.btn_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Save.Location = New System.Drawing.Point(668, 466)
        Me.btn_Save.Name = "btn_Save"
        Me.btn_Save.Size = New System.Drawing.Size(82, 23)
        Me.btn_Save.TabIndex = 2
        Me.btn_Save.Text = "Speichern"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(580, 466)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(82, 23)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "Outlook"
        '
        'btn_Settings
        '
        Me.btn_Settings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Settings.Location = New System.Drawing.Point(492, 466)
        Me.btn_Settings.Name = "btn_Settings"
        Me.btn_Settings.Size = New System.Drawing.Size(82, 23)
        Me.btn_Settings.TabIndex = 0
        Me.btn_Settings.Text = "Einstellungen"
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.UltraGrid1.Location = New System.Drawing.Point(12, 12)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(832, 448)
        Me.UltraGrid1.TabIndex = 0
        '
        'btn_Copy1
        '
        Me.btn_Copy1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Copy1.Location = New System.Drawing.Point(12, 466)
        Me.btn_Copy1.Name = "btn_Copy1"
        Me.btn_Copy1.Size = New System.Drawing.Size(152, 23)
        Me.btn_Copy1.TabIndex = 1
        Me.btn_Copy1.Text = "Besteller >>Techn.Ansp."
        '
        'btn_Copy2
        '
        Me.btn_Copy2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Copy2.Location = New System.Drawing.Point(171, 466)
        Me.btn_Copy2.Name = "btn_Copy2"
        Me.btn_Copy2.Size = New System.Drawing.Size(152, 23)
        Me.btn_Copy2.TabIndex = 2
        Me.btn_Copy2.Text = "Besteller >>Abliefern an"
        '
        'btn_Copy3
        '
        Me.btn_Copy3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_Copy3.Location = New System.Drawing.Point(330, 466)
        Me.btn_Copy3.Name = "btn_Copy3"
        Me.btn_Copy3.Size = New System.Drawing.Size(152, 23)
        Me.btn_Copy3.TabIndex = 3
        Me.btn_Copy3.Text = "Techn.Ansp.>>Abliefern an"
        '
        'UltraToolTipManager1
        '
        Me.UltraToolTipManager1.ContainingControl = Me
        '
        'dlgOutlook
        '
        Me.AcceptButton = Me.btn_Save
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(856, 496)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.btn_Copy3)
        Me.Controls.Add(Me.btn_Save)
        Me.Controls.Add(Me.btn_Copy2)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.btn_Copy1)
        Me.Controls.Add(Me.btn_Settings)
        Me.Controls.Add(Me.UltraGrid1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgOutlook"
        Me.Text = "dlgOutlook"
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btn_Settings As System.Windows.Forms.Button
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents btn_Save As System.Windows.Forms.Button
    Friend WithEvents btn_Copy1 As System.Windows.Forms.Button
    Friend WithEvents btn_Copy2 As System.Windows.Forms.Button
    Friend WithEvents btn_Copy3 As System.Windows.Forms.Button
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
End Class
