''' <summary>Shows a log table (clsDtLog: key and text per row), read-only.</summary>
Public Class dlgLog
  Inherits dlgInfo

  Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView

  Public Sub New(dt As DataTable)
    InitializeComponent()
    ' The grid shows the table passed in, and the settings in InitializeComponent keep it
    ' read-only.
    DataGridView1.DataSource = dt
  End Sub

  Private Sub InitializeComponent()
    Me.DataGridView1 = New System.Windows.Forms.DataGridView() With {
      .Name = "DataGridView1", .Dock = System.Windows.Forms.DockStyle.Fill, .ReadOnly = True,
      .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
      .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells}
    Me.Panel1.Controls.Add(Me.DataGridView1)
    Me.OK_Button.Visible = False
    Me.Name = "dlgLog"
    Me.Text = "Log"
  End Sub

  Private Sub dlgLog_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Without a resource manager the title "Log" from InitializeComponent stays.
    If clsGlobal.Rm IsNot Nothing Then Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Log")
  End Sub

End Class
