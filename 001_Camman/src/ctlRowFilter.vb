''' <summary>The saved row filters of a frmData (newest first); double-click or Enter applies one.</summary>
Public Class RowFilterApplyEventArgs
  Inherits EventArgs
  Public Sub New(id As Guid)
    Me.ID = id
  End Sub
  ''' <summary>Key of the row in the RowFilter table.</summary>
  Public ReadOnly Property ID As Guid
End Class

''' <summary>
''' Docked pane of frmData listing the saved row filters (table RowFilter of the form's DsRowFilter);
''' double-click or Enter raises FilterApply with the filter's ID.
''' </summary>
Public Class ctlRowFilter
  Inherits System.Windows.Forms.UserControl

  Public Event FilterApply(sender As Object, e As RowFilterApplyEventArgs)

  Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
  ''' <summary>
  ''' Set through DsRowFilter only; the grid's DataSource.
  ''' </summary>
  Private _DsRowFilter As DataSet
  ''' <summary>
  ''' Rebuilt whenever DsRowFilter is set, so the sort lives on this view rather than on the table.
  ''' </summary>
  Private _dv As DataView

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.DataGridView1 = New System.Windows.Forms.DataGridView()
    CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'DataGridView1
    '
    Me.DataGridView1.AllowUserToAddRows = False
    Me.DataGridView1.AllowUserToDeleteRows = False
    Me.DataGridView1.AutoGenerateColumns = False
    Me.DataGridView1.ColumnHeadersVisible = False
    Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DataGridView1.MultiSelect = False
    Me.DataGridView1.Name = "DataGridView1"
    Me.DataGridView1.ReadOnly = True
    Me.DataGridView1.RowHeadersVisible = False
    Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
    Me.DataGridView1.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.DataPropertyName = "FilterDesR", .Name = "FilterDesR", .AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill})
    Me.DataGridView1.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.DataPropertyName = "Date", .Name = "Date", .AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells})
    '
    'ctlRowFilter
    '
    Me.Controls.Add(Me.DataGridView1)
    Me.Name = "ctlRowFilter"
    Me.Size = New System.Drawing.Size(300, 200)
    CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
  End Sub

  Public Property DsRowFilter As DataSet
    Get
      Return _DsRowFilter
    End Get
    Set(value As DataSet)
      _DsRowFilter = value
      If value Is Nothing Then
        _dv = Nothing
      Else
        ' The table must be named RowFilter and supply the FilterDesR, Date and ID columns that
        ' the grid and Apply read.
        _dv = New DataView(value.Tables("RowFilter"))
      End If
      DataGridView1.DataSource = _dv
      ' Each newly assigned DataSet therefore starts sorted newest first, because the view was
      ' just replaced.
      Sort()
    End Set
  End Property

  ''' <summary>Newest filter first.</summary>
  Public Sub Sort()
    If _dv IsNot Nothing Then _dv.Sort = "Date DESC"
  End Sub

  ''' <summary>Called by frmData for every pane; the list has no layout of its own.</summary>
  Public Sub LoadLayout()
  End Sub

  Public Sub SaveLayout()
  End Sub

  Private Sub Apply()
    ' An empty grid has no current row, so nothing is raised.
    If DataGridView1.CurrentRow Is Nothing Then Exit Sub
    Dim drv As DataRowView = TryCast(DataGridView1.CurrentRow.DataBoundItem, DataRowView)
    If drv Is Nothing Then Exit Sub
    ' ID must hold a Guid; a DBNull value throws here and the calling handler shows it in a
    ' message box.
    RaiseEvent FilterApply(Me, New RowFilterApplyEventArgs(CType(drv("ID"), Guid)))
  End Sub

  Private Sub DataGridView1_CellDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
    Try
      ' A RowIndex of -1 is the header row and applies nothing.
      If e.RowIndex > -1 Then Apply()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub DataGridView1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
    Try
      If e.KeyCode = Keys.Enter Then
        ' Marks Enter as consumed so the grid skips its own Enter handling.
        e.Handled = True
        Apply()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
