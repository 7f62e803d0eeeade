' Wraps a text box that shows and edits one column of the parent data form's current row, with a
' column picker, a context menu for clipboard, file, find/replace, font and print actions, and a
' button whose icon shows the edit state. ColumnComboBoxDataSource fills the picker first;
' choosing a column rebinds the text box through the parent form and then refreshes the caption
' shown by the plugin host. Edits are committed by DataUpdate on a button click or when focus
' leaves the box, and Escape cancels them. The _EventsEnabled flag is shared by all of these
' paths: it is cleared while rebinding, so values loaded by the binding neither raise TextChanged
' nor get committed back.
Imports System.ComponentModel
Imports System.Drawing.Printing

Public Class ctlTextBox

  ''' <summary>
  ''' Raised by TextBox1_TextChanged only while events are enabled and the box is editable, so
  ''' rebinding and read-only display do not reach subscribers.
  ''' </summary>
  Event TextChanged(sender As Object, e As EventArgs)
  Private _PrintDialog As New PrintDialog()
  ''' <summary>
  ''' WithEvents wires the PrintPage handler below, and one document is shared by page setup,
  ''' preview and print, so margins chosen in page setup apply to both preview and print.
  ''' </summary>
  Private WithEvents _PrintDocument As New PrintDocument
  Private _PageSetupDialog As New PageSetupDialog
  Private _PrintPreviewDialog As New PrintPreviewDialog
  Private _PrinterSettings As New PrinterSettings
  ''' <summary>
  ''' When False, TextChanged is not forwarded and DataUpdate does nothing; the column-change
  ''' handlers clear it around rebinding and also restore it in their Catch blocks.
  ''' </summary>
  Private _EventsEnabled As Boolean = True
  ''' <summary>
  ''' Holds the key of the column last picked in the combo box. Only SelectedIndexChanged sets it,
  ''' ToolColumnChange does not.
  ''' </summary>
  Private _DataMember As String = ""
  Private _dataReadOnly As Boolean = False

  ''' <summary>
  ''' Stays Nothing when no host form implementing IFrmData is found, and SetPluginParentCtrlCaption
  ''' then does nothing.
  ''' </summary>
  Private _pluginParent As PluginIface.IFrmData = Nothing

  Private Sub ctlTextBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    Try
      ' The host must be resolved before the caption is set, because SetPluginParentCtrlCaption
      ' reads _pluginParent.
      _pluginParent = GetParentForm()
      SetPluginParentCtrlCaption()
      ' Mono's TextBox shows a menu of its own ahead of its ContextMenuStrip (with Find/Replace): it is taken away.
      TextBox1.ContextMenu = Nothing
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Reading returns the inner box's text; writing goes through SetText, so a caller on another
  ''' thread is marshalled to the UI thread.
  ''' </summary>
  Public Overrides Property Text() As String
    Get
      Return TextBox1.Text
    End Get
    Set(value As String)
      SetText(value)
    End Set
  End Property

  ''' <summary>
  ''' From a foreign thread, Invoke re-enters this same method on the thread that owns TextBox1,
  ''' where the Else branch sets the text. Invoke waits until that is done.
  ''' </summary>
  Private Sub SetText(value As String)
    If (Me.TextBox1.InvokeRequired = True) Then
      TextBox1.Invoke(New Action(Of String)(AddressOf SetText), (value))
    Else
      TextBox1.Text = value
    End If
  End Sub

  ''' <summary>
  ''' Repaints only the inner text box.
  ''' </summary>
  Public Shadows Sub Update()
    TextBox1.Update()
  End Sub

  Public Property EventsEnabled As Boolean
    Get
      Return _EventsEnabled
    End Get
    Set(value As Boolean)
      _EventsEnabled = value
    End Set
  End Property

  Public ReadOnly Property DataMember() As String
    Get
      Return _DataMember
    End Get
  End Property


  ''' <summary>
  ''' Builds a Key/Caption table from the layout rows whose Datatype starts with "String", sorts it
  ''' by caption and binds it to the picker, then selects the entry whose Key equals dataMember,
  ''' ignoring case. dtLayCols must have Datatype, Key and Caption columns.
  ''' </summary>
  Public Sub ColumnComboBoxDataSource(ByRef dtLayCols As DataTable, dataMember As String)
    Try

      Dim dtColData As New DataTable
      dtColData.Columns.Add("Key", GetType(String))
      dtColData.Columns.Add("Caption", GetType(String))

      For Each drLayout As DataRow In dtLayCols.Rows
        ' IndexOf = 0 makes this a case-insensitive prefix test. "String" and "string" pass, while
        ' "System.String" gives 7 and is left out.
        If drLayout("Datatype").ToString.IndexOf("String", StringComparison.CurrentCultureIgnoreCase) = 0 Then
          dtColData.Rows.Add(New String() {drLayout("Key").ToString, drLayout("Caption").ToString})
        End If
      Next

      dtColData.DefaultView.Sort = "Caption"
      ' ToTable copies the rows in view order, so the combo items appear sorted by caption.
      dtColData = dtColData.DefaultView.ToTable

      With Me.ToolColumnComboBox.ComboBox
        .BindingContext = Me.BindingContext
        .DataSource = dtColData
        .DisplayMember = "Caption"
        .ValueMember = "Key"
      End With

      With Me.ToolColumnComboBox
        ' Setting SelectedItem raises SelectedIndexChanged, which binds the text box to the
        ' matched column. Return stops at the first match.
        For Each dRowView As DataRowView In .Items
          If dRowView("Key").ToString.ToLower = dataMember.ToLower Then
            .SelectedItem = dRowView
            Return
          End If
        Next
      End With

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "ContextMenuStripe"

  ''' <summary>
  ''' First every editing item follows the read-only state and Copy follows the selection. A
  ''' read-only box stops there. In an editable box, Paste then depends on clipboard text, Cut,
  ''' Clear and Copy on a non-empty selection, and Undo on CanUndo. Save, Find, Font and the print
  ''' items are not changed here.
  ''' </summary>
  Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
    Try
      ToolPaste.Enabled = Not TextBox1.ReadOnly
      ToolClear.Enabled = Not TextBox1.ReadOnly
      ToolCut.Enabled = Not TextBox1.ReadOnly
      ToolUndo.Enabled = Not TextBox1.ReadOnly
      ToolOpen.Enabled = Not TextBox1.ReadOnly
      ToolReplace.Enabled = Not TextBox1.ReadOnly
      ToolReplaceAll.Enabled = Not TextBox1.ReadOnly
      ToolCopy.Enabled = TextBox1.SelectionLength > 0

      If TextBox1.ReadOnly Then Return

      ToolPaste.Enabled = My.Computer.Clipboard.ContainsText
      ToolClear.Enabled = TextBox1.SelectionLength > 0
      ToolCut.Enabled = ToolClear.Enabled
      ToolCopy.Enabled = ToolClear.Enabled
      ToolUndo.Enabled = TextBox1.CanUndo
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolUndo.Click
    Try
      If TextBox1.ReadOnly Then Return
      TextBox1.Undo()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolCut.Click
    Try
      If TextBox1.ReadOnly Then Return
      ' The selection is copied before it is emptied. Opening enables Cut only when the selection
      ' is non-empty, and Clipboard.SetText rejects an empty string.
      My.Computer.Clipboard.SetText(TextBox1.SelectedText)
      TextBox1.SelectedText = ""
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolCopy.Click
    Try
      My.Computer.Clipboard.SetText(TextBox1.SelectedText)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolPaste.Click
    Try
      If TextBox1.ReadOnly Then Return
      ' Replaces the selection, or inserts at the caret when nothing is selected.
      TextBox1.SelectedText = My.Computer.Clipboard.GetText
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolClear.Click
    Try
      If TextBox1.ReadOnly Then Return
      TextBox1.SelectedText = ""
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolSelectAll.Click
    Try
      TextBox1.SelectAll()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Replaces the whole text with the contents of the chosen file. The dialog is disposed on both
  ''' the cancel path and the OK path.
  ''' </summary>
  Private Sub ToolOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolOpen.Click
    Try
      If TextBox1.ReadOnly Then Return
      Dim fn As String = ""
      Dim ofd As New OpenFileDialog
      With (ofd)
        .Title = clsGlobal.Rm.GetString("OFD_Title_ctlTextBox", "Datei öffnen")
        .Filter = clsGlobal.Rm.GetString("OFD_Filter_ctlTextBox", "Text Dateien (*.txt)|*.txt|All Dateien (*.*)|*.*")
        .CheckFileExists = True
        .Multiselect = False

        If .ShowDialog = DialogResult.Cancel Then
          ofd.Dispose()
          Return
        End If
        fn = .FileName
      End With
      ofd.Dispose()
      If System.IO.File.Exists(fn) = False Then Return
      TextBox1.Text = MelneNor.TxtFile.ReadToEnd(fn)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the current text to the chosen file, whether the box is read-only or not.
  ''' </summary>
  Private Sub ToolSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolSave.Click
    Try

      Dim sfd As New SaveFileDialog
      Dim FileAs As String
      With sfd
        .Title = clsGlobal.Rm.GetString("SFD_Textbox_Title", "Datei speichern unter")
        .Filter = clsGlobal.Rm.GetString("SFD_Textbox_Filter", "Text Dateien (*.txt)|*.txt|All Dateien (*.*)|*.*")

        If .ShowDialog = DialogResult.Cancel Then
          sfd.Dispose()
          Return
        End If
        FileAs = .FileName
      End With
      sfd.Dispose()

      MelneNor.TxtFile.Write(FileAs, TextBox1.Text, False)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolFind.Click
    Try
      Me.FindNext()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' If the selection equals the search text, ignoring case (normally the hit left by the last
  ''' FindNext), Paste replaces it and keeps the undo buffer; FindNext then moves on from the end of
  ''' the replacement. Example: in "a cat, a Cat", find "cat" and replace "dog". The first click
  ''' only selects "cat" at 2, and the second turns it into "dog" and selects "Cat" at 9.
  ''' </summary>
  Private Sub ToolReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolReplace.Click
    Try
      If TextBox1.ReadOnly Then Return
      Dim strFind As String = Me.ToolFindStr.Text
      Dim strReplace As String = Me.ToolReplaceStr.Text

      If strFind.Length = 0 Then Return
      If TextBox1.Text.Length = 0 Then Return

      If TextBox1.SelectedText.ToLower = strFind.ToLower Then
        TextBox1.Paste(strReplace)
      End If

      Me.FindNext()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  Private Sub ToolReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolReplaceAll.Click
    Try
      If TextBox1.ReadOnly Then Return
      Dim strFind As String = Me.ToolFindStr.Text
      Dim strReplace As String = Me.ToolReplaceStr.Text

      If strFind.Length = 0 Then Return
      If TextBox1.Text.Length = 0 Then Return

      ' Selecting all and pasting keeps the change as one undoable edit. Replace with start 1,
      ' count -1 and CompareMethod.Text replaces every match, ignoring case: "Cat cat" becomes
      ' "dog dog".
      TextBox1.SelectAll()
      TextBox1.Paste(Replace(TextBox1.Text, strFind, strReplace, 1, -1, CompareMethod.Text))

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolFont.Click
    Try

      Dim FontDialog As New FontDialog
      ' Only the display font changes, and printing draws with this same font.
      FontDialog.Font = TextBox1.Font
      If FontDialog.ShowDialog() = DialogResult.OK Then
        TextBox1.Font = FontDialog.Font
      End If
      FontDialog.Dispose()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolPageSetup.Click
    Try
      ' Page settings are stored on the shared document, so later previews and prints use them.
      _PageSetupDialog.Document = _PrintDocument
      _PageSetupDialog.ShowDialog()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolPrintPreview.Click
    Try
      _PrintPreviewDialog.Document = Me._PrintDocument
      _PrintPreviewDialog.ShowDialog()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolPrint.Click
    Try
      'Beginnen Sie mit der Anordnung für den Druckbefehl.
      ' The same PrinterSettings object is reused, so the printer chosen is kept for the next
      ' print.
      Me._PrintDocument.PrinterSettings = Me._PrinterSettings
      _PrintDialog.Document = Me._PrintDocument

      ' Überprüfen Sie, ob die Anordnung als gültig festgelegt wird.

      If _PrintDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
        'Drucken Sie einfach das Dokument.
        _PrintDocument.Print()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The whole text is drawn in one call from the page origin, and HasMorePages is never set, so
  ''' each print job has a single page.
  ''' </summary>
  Private Sub _PrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles _PrintDocument.PrintPage
    Try
      e.Graphics.DrawString(TextBox1.Text, TextBox1.Font, System.Drawing.Brushes.Black, 0, 0)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Searches case-insensitively from the end of the current selection. If nothing is found and
  ''' that start was past 0, it searches again from 0, so the search wraps around. Example: in
  ''' "abcabc" with "abc" selected at 3, the search from 6 fails and the one from 0 selects index 0.
  ''' It returns True when a hit is selected and rethrows errors to the calling handler.
  ''' </summary>
  Private Function FindNext() As Boolean
    Try

      Dim strFind As String = ToolFindStr.Text
      Dim intPos As Int32

      If strFind.Length = 0 Then Return False
      If TextBox1.Text.Length = 0 Then Return False

      With TextBox1
        Dim posList As New List(Of Integer)
        posList.Add(.SelectionStart + .SelectionLength)
        ' With a start of 0 the first pass already covers the whole text, so no second pass is
        ' added.
        If posList(0) > 0 Then posList.Add(0)

        For Each pos As Integer In posList

          intPos = .Text.IndexOf(strFind, pos, StringComparison.CurrentCultureIgnoreCase)
          If intPos > -1 Then
            .SelectionStart = intPos
            .SelectionLength = strFind.Length
            .ScrollToCaret()
            Return True
          End If
        Next
      End With
      Return False
    Catch ex As Exception
      Throw
    End Try
  End Function

#End Region


#Region "TextBox"

  Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
    If Not _EventsEnabled OrElse TextBox1.ReadOnly Then Return
    ' Modified is set by user edits, so the button switches to the edit icon only for typed
    ' changes.
    If TextBox1.Modified Then
      Me.Button1.Image = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
    End If
    RaiseEvent TextChanged(sender, e)
  End Sub


#End Region

#Region "ComboBox"

  ''' <summary>
  ''' Drops any binding and binds Text directly to the parent form's DV for the chosen key, with
  ''' formatting on. If DV has no rows the box stays unbound. Events are off while binding, so the
  ''' loaded value is not forwarded as a change.
  ''' </summary>
  Private Sub ToolColumnChange_Click(sender As Object, e As EventArgs) Handles ToolColumnChange.Click
    Try
      If ToolColumnComboBox.SelectedItem Is Nothing Then Return

      Dim dataMember As String = ToolColumnComboBox.SelectedItem("Key")
      TextBox1.DataBindings.Clear()

      _EventsEnabled = False
      ' This is clsGlobal's lookup, not the private GetParentForm below, and it returns the
      ' frmData holding the view.
      Dim frmData As frmData = clsGlobal.GetParentForm(Me)
      If frmData.DV.Count > 0 Then
        If TextBox1.DataBindings.Count = 0 Then
          TextBox1.DataBindings.Add("Text", frmData.DV, dataMember, True)
        Else
          If TextBox1.DataBindings.Item(0).BindingMemberInfo.BindingMember <> dataMember Then
            TextBox1.DataBindings.Clear()
            TextBox1.DataBindings.Add("Text", frmData.DV, dataMember, True)
          End If
        End If
      End If
      frmData = Nothing
      _EventsEnabled = True
      SetPluginParentCtrlCaption()
    Catch ex As Exception
      _EventsEnabled = True
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub ToolColumnComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolColumnComboBox.SelectedIndexChanged
    Try
      ' Without a parent data form there is nothing to bind to, so the selection is ignored.
      If clsGlobal.GetParentForm(Me) Is Nothing Then Return

      If ToolColumnComboBox.SelectedItem Is Nothing Then Return
      Dim dataMember As String = ToolColumnComboBox.SelectedItem("Key")
      _DataMember = dataMember

      _EventsEnabled = False
      Dim parentfrm As frmData = clsGlobal.GetParentForm(Me)
      ' Binding is delegated to the parent form's BlToCtl while events are off, so the loaded
      ' value is neither forwarded nor committed.
      parentfrm.BlToCtl(TextBox1, dataMember)
      _EventsEnabled = True
      SetPluginParentCtrlCaption()
    Catch ex As Exception
      _EventsEnabled = True
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region "Button"

  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    DataUpdate()
  End Sub

  Private Sub TextBox1_Leave(sender As Object, e As EventArgs) Handles TextBox1.Leave
    DataUpdate()
  End Sub

  ''' <summary>
  ''' Commits the pending edit through the first binding's manager. If the commit throws, for
  ''' example on a value the column cannot take, the edit is cancelled and the bound value returns
  ''' without a message. It does nothing while events are off, the box is read-only, or the box is
  ''' unbound.
  ''' </summary>
  Sub DataUpdate()
    Try
      If Not _EventsEnabled Then Return
      If TextBox1.ReadOnly Then Return
      If TextBox1.DataBindings.Count = 0 Then Return
      Try
        TextBox1.DataBindings.Item(0).BindingManagerBase.EndCurrentEdit()
      Catch ex As Exception
        TextBox1.DataBindings.Item(0).BindingManagerBase.CancelCurrentEdit()
      End Try
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Passes the button's mouse-up on to the host.
  ''' </summary>
  Public Event TbMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
  Private Sub Button1_MouseUp(sender As Object, e As MouseEventArgs) Handles Button1.MouseUp
    RaiseEvent TbMouseUp(sender, e)
  End Sub

#End Region

#Region "key events"

  Event TextBoxKeyDown(sender As Object, e As KeyEventArgs)

  Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
    Try
      ' Escape cancels the pending edit, so the box shows the bound value again. Every key, Escape
      ' included, is then forwarded.
      If e.KeyCode = Keys.Escape AndAlso TextBox1.DataBindings.Count > 0 Then
        TextBox1.DataBindings.Item(0).BindingManagerBase.CancelCurrentEdit()
      End If
      RaiseEvent TextBoxKeyDown(sender, e)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Commits only when the user has edited the text. There is no binding-count check or error
  ''' handling here, so the box must be bound and errors reach the caller.
  ''' </summary>
  Sub DataExitEditMode()
    With TextBox1
      If .Modified Then
        .DataBindings.Item(0).BindingManagerBase.EndCurrentEdit()
      End If
    End With
  End Sub

#End Region


#Region "Property DataReadOnly"

  ''' <summary>
  ''' Besides locking the box and changing the button icon, read-only also disables the editing menu
  ''' items, TextChanged forwarding and DataUpdate.
  ''' </summary>
  Public Property DataReadOnly() As Boolean
    Get
      Return _dataReadOnly
    End Get
    Set(ByVal value As Boolean)
      If value Then
        TextBox1.ReadOnly = True
        Button1.Image = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
      Else
        TextBox1.ReadOnly = False
        Button1.Image = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
      End If
      _dataReadOnly = value
    End Set
  End Property
#End Region

#Region "Plugin"

  ''' <summary>
  ''' Uses the containing form if it implements IFrmData; otherwise it uses that form's Owner, as
  ''' for a child window opened by the data form.
  ''' </summary>
  Private Function GetParentForm() As PluginIface.IFrmData

    Dim ParentForm As PluginIface.IFrmData
    If Not Me.ParentForm Is Nothing AndAlso TypeOf Me.ParentForm Is PluginIface.IFrmData Then
      ParentForm = Me.ParentForm
    ElseIf Not Me.ParentForm.Owner Is Nothing Then
      ParentForm = Me.ParentForm.Owner
    Else
      ParentForm = Nothing
    End If

    Return ParentForm
  End Function

  Private Sub SetPluginParentCtrlCaption()
    If _pluginParent Is Nothing Then Exit Sub
    ' Combines the resource text with the picker's displayed caption; with the default text, a
    ' column captioned "Notes" gives "Memo - [Notes]". The host receives this caption together
    ' with the control's Name.
    Dim strCtrlName As String = String.Format("{0} - [{1}]", clsGlobal.Rm.GetString("TbMemo_Text", "Memo"), Me.ToolColumnComboBox.Text)
    _pluginParent.CtrlCaption(Me.Name, strCtrlName)
  End Sub

#End Region


End Class
