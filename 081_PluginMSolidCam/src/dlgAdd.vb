''' <summary>
''' The template for a new document: the caller fills TreeView1 (node Name = template file) and ImageList1; OK takes
''' the selected template.
''' </summary>
Public Class dlgAdd
    Inherits Form

    Friend TreeView1 As New TreeView With {.Dock = DockStyle.Fill}
    Friend ImageList1 As New ImageList
    Private WithEvents OK_Button As New Button With {.Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK, .Text = "OK", .Enabled = False}

    Public Sub New()
        Name = "dlgAdd"
        Controls.Add(TreeView1)
        Controls.Add(OK_Button)
        AddHandler TreeView1.AfterSelect, Sub() OK_Button.Enabled = TreeView1.SelectedNode.Nodes.Count = 0
    End Sub

End Class
