<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LorvotroFrmTask
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SolmeFen1 = New SolmeFen()
        Me.SuspendLayout()
        '
        'SolmeFen1
        '
        Me.SolmeFen1._prog = Nothing
        Me.SolmeFen1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.SolmeFen1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SolmeFen1.Location = New System.Drawing.Point(0, 0)
        Me.SolmeFen1.Name = "SolmeFen1"
        Me.SolmeFen1.Padding = New System.Windows.Forms.Padding(3)
        Me.SolmeFen1.Size = New System.Drawing.Size(475, 113)
        Me.SolmeFen1.TabIndex = 0
        '
        'LorvotroFrmTask
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 113)
        Me.ControlBox = False
        Me.Controls.Add(Me.SolmeFen1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "LorvotroFrmTask"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "LorvotroFrmTask"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SolmeFen1 As SolmeFen
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

End Class
