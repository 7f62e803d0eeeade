Imports JalleLia
Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' New record of a frmData (ToolRowAdd) or a copy of its active record (ToolRowCopy): the user gives
''' the new Filename, the Machine and the ProgramNumber; OK adds the row to the form's data and saves it.
''' </summary>
Public Class dlgDataAdd
  Inherits dlgFields

  ''' <summary>
  ''' Add starts with empty fields. Copy fills Filename and ProgramNumber from the main list's
  ''' active record, and Accept then takes over all of that record's values.
  ''' </summary>
  Public Enum enumDataMode
    Add = 0
    Copy = 1
  End Enum

  Friend WithEvents TextBoxFilename As System.Windows.Forms.TextBox
  Friend WithEvents ComboBoxMachine As System.Windows.Forms.ComboBox
  Friend WithEvents TextBoxProgramNumber As System.Windows.Forms.TextBox

  Private _frmData As frmData
  Private _DataMode As enumDataMode
  ''' <summary>
  ''' This is the main list's active data row, read on Load. In Copy mode it is the source of every
  ''' value. In Add mode it only presets the machine.
  ''' </summary>
  Private _drSrc As DataRow

  Public Sub New(frm As frmData, intDataMode As enumDataMode)
    InitializeComponent()
    _frmData = frm
    _DataMode = intDataMode
  End Sub

  Private Sub InitializeComponent()
    Me.TextBoxFilename = New System.Windows.Forms.TextBox() With {.Name = "TextBoxFilename", .CharacterCasing = CharacterCasing.Upper}
    Me.ComboBoxMachine = New System.Windows.Forms.ComboBox() With {.Name = "ComboBoxMachine", .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
    Me.TextBoxProgramNumber = New System.Windows.Forms.TextBox() With {.Name = "TextBoxProgramNumber"}
    AddRow("Filename", Me.TextBoxFilename)
    AddRow("Machine", Me.ComboBoxMachine)
    AddRow("ProgramNumber", Me.TextBoxProgramNumber)
    Me.ClientSize = New System.Drawing.Size(420, 130)
    Me.Name = "dlgDataAdd"
  End Sub

  Private Sub dlgDataAdd_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      ' The caption resource key depends on the mode, and the mode's name is the fallback text.
      Me.Text = clsGlobal.Rm.GetString(If(_DataMode = enumDataMode.Add, "ToolRowAdd_Caption", "ToolRowCopy_Caption"), _DataMode.ToString)
      OK_Button.Enabled = Not clsGlobal.IsDbReadOnly
      ' The combo box holds only machine names from the form's Machine table, so Accept can only
      ' store a listed machine.
      For Each dr As DataRow In _frmData.tableMachine.Rows
        ComboBoxMachine.Items.Add(CStr(dr("Machine")))
      Next
      Dim ugRow As UltraGridRow = _frmData.UltraGrid1.ActiveRow
      ' Group-by rows and other non-data rows give no source, and neither does having no active
      ' row.
      If ugRow IsNot Nothing AndAlso ugRow.IsDataRow Then _drSrc = CType(ugRow.ListObject, DataRowView).Row
      If _DataMode = enumDataMode.Copy Then
        ' Accept reads _drSrc's ItemArray in Copy mode, so without a source OK stays disabled. Key
        ' generation is also skipped, so the dialog can only be cancelled.
        If _drSrc Is Nothing Then
          OK_Button.Enabled = False
          Exit Sub
        End If
        TextBoxFilename.Text = CStr(clsGlobal.NZ(_drSrc("Filename"), ""))
        TextBoxProgramNumber.Text = CStr(clsGlobal.NZ(_drSrc("ProgramNumber"), ""))
      End If
      ' The new key follows the primary-key settings of clsPGData, counted on from the copied one.
      Dim cnn As System.Data.Common.DbConnection = _frmData.dbDc.Pf.CreateConnection
      cnn.ConnectionString = _frmData.dbDc.CnnStr
      ' In Copy mode the seed for the new key is the copied Filename. In Add mode it is an empty
      ' text. The connection is handed over unopened.
      TextBoxFilename.Text = NcDataPk.GetNewPrimaryKey(TextBoxFilename.Text, True, cnn, New clsPGData(clsGlobal.StA, clsGlobal.StU), clsNst.NcDataIsTable)
      If _drSrc IsNot Nothing Then ComboBoxMachine.SelectedItem = CStr(clsGlobal.NZ(_drSrc("Machine"), ""))
      ' A source machine that is not in the list leaves SelectedIndex at -1, so the first machine
      ' is selected instead.
      If ComboBoxMachine.SelectedIndex < 0 AndAlso ComboBoxMachine.Items.Count > 0 Then ComboBoxMachine.SelectedIndex = 0
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>A Filename that is empty or already in the database keeps the dialog open.</summary>
  Protected Overrides Function Accept() As Boolean
    Dim strFilename As String = TextBoxFilename.Text.Trim
    ' An empty Machine table leaves nothing selectable, so OK then never closes the dialog.
    If strFilename.Length = 0 OrElse ComboBoxMachine.SelectedIndex < 0 Then Return False
    Dim dt As DataTable = _frmData.objDs.Tables("NcData")
    ' Rows.Find searches the table's primary key. DataRowExists also looks in the database, which
    ' catches records that are not loaded into the form.
    If dt.Rows.Find(strFilename) IsNot Nothing OrElse _frmData.DataRowExists(strFilename) Then
      MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_FilenameExists", "'{0}' ist bereits vorhanden!", strFilename), MsgBoxStyle.Information)
      Return False
    End If
    Dim drNew As DataRow = dt.NewRow
    If _DataMode = enumDataMode.Copy Then
      ' ItemArray copies every column, including the key. The lines below then overwrite Filename,
      ' Machine, ProgramNumber and the author and date fields.
      drNew.ItemArray = _drSrc.ItemArray
    ElseIf _frmData.objNcDataFormType <> enumCamDataType.All Then
      drNew("DataType") = _frmData.objNcDataFormType
    End If
    drNew("Filename") = strFilename
    drNew("Machine") = CStr(ComboBoxMachine.SelectedItem)
    drNew("ProgramNumber") = TextBoxProgramNumber.Text.Trim
    drNew("Author") = EvteVik.EvteVik.Username
    drNew("CreateDate") = Now
    drNew("Programmer") = EvteVik.EvteVik.Username
    drNew("LastEditDate") = Now
    dt.Rows.Add(drNew)
    ' A result of zero or less means nothing was saved.
    If _frmData.DataUpdateToDb() <= 0 Then
      ' A refused save has already dropped the new row (RejectChanges).
      If drNew.RowState <> DataRowState.Detached Then dt.Rows.Remove(drNew)
      Return False
    End If
    ' AcceptChanges marks every row of NcData as unchanged, not only the new one.
    dt.AcceptChanges()
    Return True
  End Function

End Class
