''' <summary>
''' Columns to take over from a record of another database (dlgData): each listed column shows the
''' current value (record of the main list) and the value of the chosen record
''' (drSrc); the checked columns and their new values are returned in Datas.
''' </summary>
Public Class dlgDataCol
  Inherits dlgFields

  Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox

  Private _lstCol As New List(Of String)
  Private _drSrc As DataRow
  Public ReadOnly Property Datas As New Dictionary(Of String, Object)

  ''' <param name="strKeyFrmData">connection of the main list (the record that is changed)</param>
  ''' <param name="strKeyCtrl">connection of the dialog's database (the record the values come from)</param>
  Public Sub New(strKeyFrmData As String, strKeyCtrl As String, drFrmData As DataRow, drCtrl As DataRow, lstColumns As List(Of String))
    InitializeComponent()
    _drSrc = drCtrl
    Me.Text = String.Format("{0} <- {1}", strKeyFrmData, strKeyCtrl)
    For Each strCol As String In lstColumns
      If Not drFrmData.Table.Columns.Contains(strCol) OrElse Not drCtrl.Table.Columns.Contains(strCol) Then Continue For
      Select Case strCol.ToLower
        Case "filename", "programnumber", "machine", "datatype"
          Continue For
      End Select
      _lstCol.Add(strCol)
      CheckedListBox1.Items.Add(String.Format("{0}: {1} <- {2}", strCol, drFrmData(strCol), drCtrl(strCol)),
                                Not drFrmData(strCol).Equals(drCtrl(strCol)))
    Next
  End Sub

  Private Sub InitializeComponent()
    Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox() With {.Name = "CheckedListBox1", .CheckOnClick = True, .Height = 260, .HorizontalScrollbar = True}
    AddRow(Nothing, Me.CheckedListBox1)
    Me.ClientSize = New System.Drawing.Size(560, 320)
    Me.Name = "dlgDataCol"
  End Sub

  Protected Overrides Function Accept() As Boolean
    Datas.Clear()
    For Each i As Integer In CheckedListBox1.CheckedIndices
      Datas(_lstCol(i)) = _drSrc(_lstCol(i))
    Next
    Return True
  End Function

End Class
