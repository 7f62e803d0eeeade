<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlUgFilterDatetime
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Friend WithEvents tb1 As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents tb2 As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tb1 = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.tb2 = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        CType(Me.tb1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tb2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tb1
        '
        Me.tb1.Location = New System.Drawing.Point(0, 0)
        Me.tb1.Name = "tb1"
        Me.tb1.Size = New System.Drawing.Size(50, 21)
        Me.tb1.TabIndex = 0
        '
        'tb2
        '
        Me.tb2.Location = New System.Drawing.Point(50, 0)
        Me.tb2.Name = "tb2"
        Me.tb2.Size = New System.Drawing.Size(50, 21)
        Me.tb2.TabIndex = 1
        '
        'ctlUgFilterDatetime
        '
        Me.Controls.Add(Me.tb2)
        Me.Controls.Add(Me.tb1)
        Me.Name = "ctlUgFilterDatetime"
        Me.Size = New System.Drawing.Size(100, 20)
        CType(Me.tb1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tb2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
