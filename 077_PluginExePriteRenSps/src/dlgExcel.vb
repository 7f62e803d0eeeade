''' <summary>
''' /cmd e: the test-bench result files (*.txt) of ExcelFolder that are ticked go into one workbook made from
''' ExcelTemplate through Excel (clsExcel), one row per file from ExcelRow on; the file name, split at
''' ExcelDelimiter, names the row. With ExcelWorkbookClose the workbook is closed when it is written.
''' </summary>
Public Class dlgExcel
  Inherits Form

  ''' <summary>
  ''' Items hold bare file names, all ticked at start; WriteWorkbook joins each with ExcelFolder
  ''' again to read it.
  ''' </summary>
  Private ReadOnly _Files As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
  Private ReadOnly _Workbook As New TextBox With {.Dock = DockStyle.Fill}
  ''' <summary>
  ''' DialogResult None keeps a click on OK from closing the form; only a finished WriteWorkbook
  ''' sets OK.
  ''' </summary>
  Private ReadOnly _Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.None}
  Private ReadOnly _Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

  Public Sub New()
    Name = "dlgExcel"
    Text = clsGlobal.Rm.GetString(Name & "_Text", "SPS - Excel")
    Icon = My.Resources.icPlugin
    Size = New Size(480, 400)
    Dim pnlFile As New TableLayoutPanel With {.Dock = DockStyle.Top, .Height = 30, .ColumnCount = 2}
    pnlFile.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
    pnlFile.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 40))
    Dim btnFile As New Button With {.Text = "...", .Dock = DockStyle.Fill}
    AddHandler btnFile.Click, AddressOf ChooseWorkbook
    pnlFile.Controls.Add(_Workbook)
    pnlFile.Controls.Add(btnFile)
    Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
    pnlButtons.Controls.AddRange({_Cancel, _Ok})
    AddHandler _Ok.Click, AddressOf WriteWorkbook
    Controls.AddRange({_Files, pnlFile, pnlButtons})
    AcceptButton = _Ok
    CancelButton = _Cancel
    ' A missing folder leaves the list empty, and WriteWorkbook then does nothing.
    If IO.Directory.Exists(clsGlobal.Settings.ExcelFolder) Then
      For Each strFile As String In IO.Directory.GetFiles(clsGlobal.Settings.ExcelFolder, "*.txt")
        _Files.Items.Add(IO.Path.GetFileName(strFile), True)
      Next
    End If
  End Sub

  Private Sub ChooseWorkbook(sender As Object, e As EventArgs)
    Using dlg As New SaveFileDialog With {.Filter = clsGlobal.Settings.ExcelFilter1, .InitialDirectory = clsGlobal.Settings.ExcelFolder}
      If dlg.ShowDialog(Me) = DialogResult.OK Then _Workbook.Text = dlg.FileName
    End Using
  End Sub

  Private Sub WriteWorkbook(sender As Object, e As EventArgs)
    Try
      ' Without a target path or a ticked file the dialog simply stays open.
      If _Workbook.Text.Trim.Length = 0 OrElse _Files.CheckedItems.Count = 0 Then Exit Sub
      clsExcel.pExcelClass = clsGlobal.Settings.ExcelClass
      If Not clsExcel.GetExcelApp() Then Exit Sub
      ' A workbook already open under that path is closed before a new one is made from
      ' ExcelTemplate at the same path.
      clsExcel.WorkbookClose(_Workbook.Text)
      clsExcel.WorkbookNew(_Workbook.Text, clsGlobal.Settings.ExcelTemplate)
      ' Reset to 0 and raised after each file, so it counts the files written in the order of the
      ' ticked list.
      clsExcel.piExcelItem = 0
      For Each strName As String In _Files.CheckedItems
        Dim strFile As String = IO.Path.Combine(clsGlobal.Settings.ExcelFolder, strName)
        ' A file that cannot be read ends the loop, but the rows written so far are still saved
        ' below.
        If Not clsTxt.ReadTxt(strFile) Then Exit For
        ' Split with limit 2 cuts only at the first delimiter: "A_B_C" with "_" gives {"A",
        ' "B_C"}; "A" alone gives {"A"}, which the next line pads to {"A", ""} so WorkbookUpdate
        ' always gets two parts.
        Dim aName() As String = Split(IO.Path.GetFileNameWithoutExtension(strFile), clsGlobal.Settings.ExcelDelimiter, 2)
        If aName.Length < 2 Then aName = {aName(0), ""}
        clsExcel.WorkbookUpdate(aName, clsGlobal.Settings.ExcelDelimiter)
        clsExcel.piExcelItem += 1
      Next
      clsExcel.pWorkbook.Save()
      If clsGlobal.Settings.ExcelWorkbookClose Then clsExcel.WorkbookClose(clsExcel.pWorkbook.FullName)
      ' Setting the result closes the form; after an exception the message is shown and the form
      ' stays open for another try.
      DialogResult = DialogResult.OK
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

End Class
