''' <summary>
''' Machine picker of frmMain's ToolErpMachine: ComboBox1 holds the machines, CheckBox1 applies the choice to all
''' filtered rows instead of the selected ones.
''' </summary>
Public Class dlgM
    Inherits Form

    Friend WithEvents ComboBox1 As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
    Friend WithEvents CheckBox1 As New CheckBox With {.Dock = DockStyle.Top}
    Friend WithEvents OK_Button As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Friend WithEvents Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Name = "dlgM"
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        ' Docked controls with the higher index dock first, so Cancel_Button takes the far right
        ' and OK_Button sits to its left.
        pnl.Controls.AddRange({OK_Button, Cancel_Button})
        ' ComboBox1 docks first and sits at the very top, CheckBox1 goes under it, and the panel
        ' fills the bottom 30 pixels.
        Controls.AddRange({pnl, CheckBox1, ComboBox1})
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(300, 84)
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        ' The resource keys are built from Name, so Name must be set above before these texts are
        ' read.
        Text = clsGlobal.RmI.GetString(Name & "_Text", "Maschine")
        CheckBox1.Text = clsGlobal.RmI.GetString(Name & "_CheckBox1_Text", "Alle gefilterten Datensätze")
        OK_Button.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
        Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)
    End Sub

End Class
