<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgPropertyGrid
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
        Me.GalsaRen1 = New GalsaRen.GalsaRen()
        Me.SuspendLayout()
        '
        'GalsaRen1
        '
        Me.GalsaRen1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GalsaRen1.LabelWidth = 125
        Me.GalsaRen1.Location = New System.Drawing.Point(0, 0)
        Me.GalsaRen1.Name = "GalsaRen1"
        Me.GalsaRen1.Size = New System.Drawing.Size(292, 266)
        Me.GalsaRen1.TabIndex = 0
        '
        'dlgPropertyGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.GalsaRen1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.Name = "dlgPropertyGrid"
        Me.Text = "dlgPropertyGrid"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GalsaRen1 As GalsaRen.GalsaRen
End Class
