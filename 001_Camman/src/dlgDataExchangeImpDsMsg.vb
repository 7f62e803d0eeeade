''' <summary>
''' Confirmation before importing another CAMMAN database (dlgDataExchangeImpDs): _DsImp lists per
''' table the rows to delete, add and edit; _ImpDbSaveToXml (checked by default) keeps a backup of the
''' current data in _ImpDbSaveXml.
''' </summary>
Public Class dlgDataExchangeImpDsMsg
  Inherits dlgInfo

  Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox

  ''' <summary>
  ''' Only the first table of this DataSet is bound to the grid. When it is Nothing, the grid stays
  ''' empty.
  ''' </summary>
  Public _DsImp As DataSet
  Public _ImpDbClear As Boolean
  Public _ImpDbMergePreserveChanges As Boolean
  Public _ImpDbOnlyMachines As Boolean
  Public _ImpDbSaveXml As String = ""
  ''' <summary>
  ''' The caller sets this before showing the dialog. Load copies it into CheckBox1, and
  ''' CheckedChanged writes the user's choice back, so the caller reads the final choice here after
  ''' the dialog closes.
  ''' </summary>
  Public _ImpDbSaveToXml As Boolean = True

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.DataGridView1 = New System.Windows.Forms.DataGridView() With {
      .Name = "DataGridView1", .Dock = System.Windows.Forms.DockStyle.Fill, .ReadOnly = True,
      .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
      .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill}
    Me.Label1 = New System.Windows.Forms.Label() With {.Name = "Label1", .Dock = System.Windows.Forms.DockStyle.Top, .Height = 40}
    Me.CheckBox1 = New System.Windows.Forms.CheckBox() With {.Name = "CheckBox1", .Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 40, .Checked = True}
    Me.Panel1.Controls.Add(Me.DataGridView1)
    Me.Panel1.Controls.Add(Me.Label1)
    Me.Panel1.Controls.Add(Me.CheckBox1)
    Me.ClientSize = New System.Drawing.Size(520, 360)
    Me.Name = "dlgDataExchangeImpDsMsg"
  End Sub

  Private Sub dlgDataExchangeImpDsMsg_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Datenbank importieren")
      ' The three import flags are shown as raw Boolean values, for example "ImpDbClear: True".
      Label1.Text = String.Format("ImpDbClear: {0}   ImpDbMergePreserveChanges: {1}   ImpDbOnlyMachines: {2}",
                                  _ImpDbClear, _ImpDbMergePreserveChanges, _ImpDbOnlyMachines)
      CheckBox1.Text = clsGlobal.Rm.GetString(Me.Name & "_CheckBox1", "Sicherung: {0}", _ImpDbSaveXml)
      CheckBox1.Checked = _ImpDbSaveToXml
      ' Any further tables in _DsImp are not shown.
      If _DsImp IsNot Nothing Then DataGridView1.DataSource = _DsImp.Tables(0)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
    _ImpDbSaveToXml = CheckBox1.Checked
  End Sub

End Class
