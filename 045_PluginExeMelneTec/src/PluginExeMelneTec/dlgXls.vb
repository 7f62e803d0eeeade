' Builds an Excel workbook from a chosen template and fills it with values from the "ncdata" table
' of the XML file given to the constructor, a selected contact row and the dialog's own edit
' boxes; in DbMode it also picks job directories and the next file number and writes an HTML file.
' The Shown event runs DataRefresh, which fills the combo boxes. Choosing a template presets the
' address mode, the Excel mode and the printer. Search fills cb_Address, and picking an address
' fills the tbe_ boxes through the mapping cached in _dtEdt. OK then reads the XML again, fills
' the workbook names by their prefix and acts on the Excel mode bits.
Imports System.Runtime.InteropServices.Marshal
Imports MelneNor
Namespace PluginExeMelneTec
Public Class dlgXls

    ''' <summary>
    ''' Path of the XML file. It is read afresh with DataSet.ReadXml by the OK, DataRefresh and
    ''' Names handlers, and opened by btn_Xml_Click.
    ''' </summary>
    Private _xmlFile As String
    ''' <summary>
    ''' Edit-field mapping table, loaded on first use by TbEditClear or
    ''' cb_Address_SelectedIndexChanged. btn_Settings_Click sets it back to Nothing so that changed
    ''' settings are reloaded.
    ''' </summary>
    Private _dtEdt As DataTable = Nothing

    Public Sub New(xmlFile As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _xmlFile = xmlFile

    End Sub

    ''' <summary>
    ''' Does the whole export in one pass: read the selections, read the XML, resolve job paths in
    ''' DbMode, fill the workbook's defined names, then print, save and close according to the Excel
    ''' mode. The dialog closes with OK only if nothing throws; otherwise the outer Catch shows the
    ''' error and the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try

            Dim selTpl As cbValDr = Nothing
            Dim selPrinter As cbValStr = Nothing
            Dim selExcelMode As cbValInt = Nothing
            Dim selAddressMode As cbValInt = Nothing
            Dim selAddressEx As cbValDr = Nothing

            ' A template is required. Without one the click does nothing and the dialog stays
            ' open.
            If cb_Tpl.SelectedIndex = -1 Then Return
            selTpl = cb_Tpl.SelectedItem
            ' Stores the index, not the item, under a key built from the form name. DataRefresh
            ' reads it back, so the index refers to the sorted order of cb_Tpl.
            clsGlobal.StU(Me.Name & ".cb_Tpl.SelectedItem", Nothing) = cb_Tpl.SelectedIndex

            ' Printer, Excel mode and address selections are optional and stay Nothing when
            ' unselected; later steps test for Nothing before using them.
            If cb_Printer.SelectedIndex > -1 Then selPrinter = cb_Printer.SelectedItem

            If cb_ExcelMode.SelectedIndex > -1 Then selExcelMode = cb_ExcelMode.SelectedItem

            If cb_AddressMode.SelectedIndex > -1 Then selAddressMode = cb_AddressMode.SelectedItem
            If cb_Address.SelectedIndex > -1 Then selAddressEx = cb_Address.SelectedItem

            Dim ds As New DataSet
            ' The file is read again on every click, so the export uses the file's current
            ' content.
            ds.ReadXml(_xmlFile)
            ds.AcceptChanges()

            ' If the XML has no "ncdata" table, dt is Nothing and the later accesses throw into
            ' the outer Catch.
            Dim dt As DataTable = ds.Tables("ncdata")

            Dim isDbMode As Boolean = False
            ' A null DbMode cell counts as False, so no job directories, file numbers or HTML are
            ' produced.
            If Not IsDBNull(selTpl.DRow("DbMode")) Then isDbMode = CType(selTpl.DRow("DbMode"), Boolean)

            Dim dtCaq As DataTable = Nothing
            Dim dirJobs As String = Nothing
            Dim fJobs As String = Nothing
            Dim fXlsX As String = Nothing
            Dim fHtml As String = Nothing
            ' File numbering starts at 1 and rises only when existing job files with higher
            ' numbers are found.
            Dim nFileNo As Integer = 1
            Dim sFileNo As String = ""
            ' Distinct job directories in the order they were found. The first one receives the
            ' saved workbook, and each later one receives an HTML file.
            Dim colDirs As New List(Of String)
            Dim pTpl As String = ""
            Dim html As String = ""

            If isDbMode Then
                ' An empty or missing template path fails File.Exists, so the HTML text from
                ' clsGlobal.HtmlText is used instead.
                If Not IsNothing(clsGlobal.Settings.CaqHtmlTpl) Then pTpl = clsGlobal.Settings.CaqHtmlTpl.Trim
                If System.IO.File.Exists(pTpl) Then
                    html = clsGlobal.HtmlRead(pTpl)
                Else
                    html = clsGlobal.HtmlText
                End If

                ' FileNo is a numeric format string such as "000". It serves both as a search mask
                ' and as the format for the new number.
                Dim FileNo As String = clsGlobal.Settings.CaqFileNo
                Dim fn As String = clsGlobal.Settings.CaqFilename
                If dt.Rows.Count > 0 Then
                    For Each dc As DataColumn In dt.Columns
                        ' Each [Column] placeholder in the file name is replaced, ignoring case,
                        ' by that column's value in the first ncdata row, or by nothing when the
                        ' value is null. Example: "[Part]_[FileNo].xlsx" with Part = "A12" becomes
                        ' "A12_[FileNo].xlsx".
                        If fn.IndexOf(String.Format("[{0}]", dc.ColumnName), StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            If Not IsDBNull(dt.Rows(0)(dc.ColumnName)) Then
                                fn = Replace(fn, String.Format("[{0}]", dc.ColumnName), dt.Rows(0)(dc.ColumnName).ToString, , , CompareMethod.Text)
                            Else
                                fn = Replace(fn, String.Format("[{0}]", dc.ColumnName), "", , , CompareMethod.Text)
                            End If
                        End If
                    Next
                End If

                For Each drNc As DataRow In dt.Rows
                    ' Each ncdata row gets its own lookup with the configured filter. If no row
                    ' matches, a new row is added under a freshly computed key and the lookup runs
                    ' again.
                    dtCaq = clsGlobal.GetDataTableCaq(clsGlobal.Settings.DcCnn, clsGlobal.Settings.CaqFilter, drNc)
                    If dtCaq.Rows.Count = 0 Then
                        'Berechnen next RecordId() in CaQ-Datei und Kopieren DefaultEintraege erforderlich
                        Dim pk As String = clsGlobal.GetDataTableCaqPk(clsGlobal.Settings.DcCnn, clsGlobal.Settings.CaqFilenameTotalWidth)
                        clsGlobal.GetDataTableCaqRowAdd(clsGlobal.Settings.DcCnn, pk, drNc)
                        dtCaq = clsGlobal.GetDataTableCaq(clsGlobal.Settings.DcCnn, clsGlobal.Settings.CaqFilter, drNc)
                    End If
                    ' If the lookup still returns nothing, this ncdata row adds no directory and
                    ' sets no file name.
                    If dtCaq.Rows.Count > 0 Then
                        Dim pepsDir As String = dtCaq.Rows(0)("PepsDirectory").ToString
                        pepsDir = EvteVik.EvteVik.PathReplacePlaceholder(pepsDir)
                        Dim ncDir As String = dtCaq.Rows(0)("NcDirectory").ToString
                        ncDir = EvteVik.EvteVik.PathReplacePlaceholder(ncDir)
                        ' Both columns are converted directly, so a null DirectoryType or Filename
                        ' throws into the outer Catch.
                        Dim xDirType As Integer = CType(dtCaq.Rows(0)("DirectoryType"), Integer)
                        Dim xFilename As String = CType(dtCaq.Rows(0)("Filename"), String)
                        ' With DirectoryType 1, Filename becomes a subfolder of both directories,
                        ' unless a directory is empty.
                        If xDirType = 1 Then
                            If pepsDir.Length > 0 Then pepsDir = IO.Path.Combine(pepsDir, xFilename)
                            If ncDir.Length > 0 Then ncDir = IO.Path.Combine(ncDir, xFilename)
                        End If

                        ' Creates the configured subdirectories under the PEPS and NC directories
                        ' before the job directory is derived.
                        clsGlobal.DirSubCreate(pepsDir, clsGlobal.Settings.CaqDirSubJob)
                        clsGlobal.DirSubCreate(ncDir, clsGlobal.Settings.CaqDirSubNc)

                        ' The job directory is the PEPS directory, plus CaqSubDir when that is
                        ' set. It is created if missing, so GetFiles below cannot fail on a
                        ' missing folder.
                        dirJobs = pepsDir
                        If Not IsNothing(clsGlobal.Settings.CaqSubDir) AndAlso clsGlobal.Settings.CaqSubDir.Length > 0 Then
                            dirJobs = IO.Path.Combine(dirJobs, clsGlobal.Settings.CaqSubDir)
                        End If
                        If Not IO.Directory.Exists(dirJobs) Then IO.Directory.CreateDirectory(dirJobs)
                        'Berechnen FileNo
                        Dim idx As Integer = fn.IndexOf(String.Format("[{0}]", "FileNo"))
                        ' Numbering applies only when the name still contains [FileNo] and a
                        ' format is configured. This IndexOf compares case-sensitively, although
                        ' the Replace calls ignore case.
                        If idx > -1 And FileNo.Length > 0 Then
                            'Bestimmen Höchste FileNo durch Suchen Jobs auf Laufwerk
                            Dim srchFn As String = Replace(fn, String.Format("[{0}]", "FileNo"), FileNo.Replace("0", "?"), , , CompareMethod.Text)

                            ' Every '0' in the format becomes the wildcard '?'. With "000",
                            ' "A12_[FileNo].xlsx" gives the mask "A12_???.xlsx", which matches
                            ' existing workbooks, and the .html variant of the mask matches
                            ' existing HTML files.
                            Dim colFiles As New List(Of String)
                            colFiles.AddRange(IO.Directory.GetFiles(dirJobs, srchFn, IO.SearchOption.TopDirectoryOnly))
                            srchFn = IO.Path.ChangeExtension(srchFn, ".html")
                            colFiles.AddRange(IO.Directory.GetFiles(dirJobs, srchFn, IO.SearchOption.TopDirectoryOnly))

                            If colFiles.Count > 0 Then
                                Dim maxNr As Integer = 0
                                For Each fh As String In colFiles
                                    ' The digits are read at the offset where [FileNo] began in
                                    ' the pattern. The mask guarantees that position in matched
                                    ' names: "A12_007.xlsx" with idx 4 and length 3 gives "007",
                                    ' which is 7. Text that does not parse as a number is ignored.
                                    Dim sTmp As String = IO.Path.GetFileName(fh).Substring(idx, FileNo.Length)
                                    Dim iTmp As Integer = 0
                                    If Integer.TryParse(sTmp, iTmp) AndAlso iTmp > maxNr Then
                                        maxNr = iTmp
                                    End If
                                Next
                                ' The next number is the highest found plus one: a maximum of 7
                                ' gives 8, formatted as "008". With no matching files it stays 1,
                                ' giving "001".
                                If maxNr >= nFileNo Then nFileNo = maxNr + 1
                            End If
                            sFileNo = nFileNo.ToString(FileNo)
                            fJobs = Replace(fn, String.Format("[{0}]", "FileNo"), sFileNo, , , CompareMethod.Text)
                            ' fJobs and sFileNo are overwritten on each ncdata row, so the values
                            ' from the last row processed are the ones used later.
                            If Not colDirs.Contains(dirJobs) Then colDirs.Add(dirJobs)
                        Else
                            'Erstes File  im Verzeichnis XFileName
                            fJobs = fn
                            ' Without a [FileNo] placeholder the resolved name is used as it is,
                            ' and an existing file of that name is replaced by SaveAs.
                            If Not colDirs.Contains(dirJobs) Then colDirs.Add(dirJobs)
                        End If
                    End If
                Next

            End If

            'Externe html-Data
            Dim htmlData As New Dictionary(Of String, String)
            ' These keys match the "dialog_" names used in workbooks and HTML templates, and the
            ' list in btn_Names_Click repeats them. Dictionary.Add throws on a duplicate key, so
            ' each key may appear only once.
            htmlData.Add("EditCompanyName", Me.tbe_CompanyName.Text)
            htmlData.Add("EditDepartment", Me.tbe_Department.Text)
            htmlData.Add("EditOffice", Me.tbe_Office.Text)
            htmlData.Add("EditAccounts", Me.tbe_Accounts.Text)
            htmlData.Add("EditFullName", Me.tbe_Name.Text)
            htmlData.Add("EditBusinessAddressPostalCode", Me.tbe_PostalCode.Text)
            htmlData.Add("EditBusinessAddressCity", Me.tbe_City.Text)
            htmlData.Add("EditBusinessAddressStreet", Me.tbe_StreetAddress.Text)
            htmlData.Add("EditBusinessTelephoneNumber", Me.tbe_TelephoneNumber.Text)
            htmlData.Add("EditDate", Me.tbe_Date.Text)

            Dim uid As String = ""
            Dim name As String = ""
            Dim contact As String = ""
            ' Uid, name and contact come from the selected user row. Null cells, or no selection,
            ' give empty strings.
            If Me.cb_Uid.SelectedIndex > -1 Then
                Dim cbVal As cbValDr = Me.cb_Uid.SelectedItem
                If Not IsDBNull(cbVal.DRow("UID")) Then uid = CType(cbVal.DRow("UID"), String)
                If Not IsDBNull(cbVal.DRow("Name")) Then name = CType(cbVal.DRow("Name"), String)
                If Not IsDBNull(cbVal.DRow("Contact")) Then contact = CType(cbVal.DRow("Contact"), String)
            End If
            htmlData.Add("EditUid", uid)
            htmlData.Add("EditName", name)
            htmlData.Add("EditContact", contact)
            htmlData.Add("EditGarage", Me.cb_Garage.Text)
            ' XFileNo stays empty outside DbMode or when the file name has no [FileNo]
            ' placeholder.
            htmlData.Add("XFileNo", sFileNo)

            ' The template path is combined first and placeholders are replaced afterwards, so
            ' DirTpl may itself contain placeholders.
            fXlsX = IO.Path.Combine(clsGlobal.Settings.DirTpl, selTpl.Value)
            fXlsX = EvteVik.EvteVik.PathReplacePlaceholder(fXlsX)

            Dim xlApp As Object
            Try
                ' GetObject without a path attaches to a running Excel and throws when none is
                ' running. In that case a new instance is started, with a short pause to let it
                ' come up.
                xlApp = GetObject(, "Excel.Application")
            Catch ex As Exception
                xlApp = CreateObject("Excel.Application")
                System.Threading.Thread.Sleep(300)
            End Try

            xlApp.Visible = True 'Excel sichtbar machen
            ' Brings Excel to the foreground by matching its window caption.
            AppActivate(xlApp.Caption) 'Excel in den Vordergrund

            Dim xlw As Object
            ' Workbooks.Add with a file path creates a new workbook based on the template, and the
            ' template file itself is not modified.
            xlw = xlApp.Workbooks.Add(fXlsX)

            Dim nd As Object
            For Each nd In xlw.Names
                Try
                    Dim sa() As String = Nothing
                    ' Names beginning with "ncdata" are split at every underscore so that a row
                    ' number can be included. Other names are split only at the first underscore,
                    ' so "contact_Last_Name" becomes "contact" and "Last_Name".
                    If nd.Name.ToString.IndexOf("ncdata", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                        sa = Split(nd.Name, "_")
                    Else
                        sa = Split(nd.Name, "_", 2)
                    End If

                    Dim idx As Integer = 0
                    Dim col As String = Nothing
                    Dim value As String = ""

                    ' A name without a prefix is taken as an ncdata column and filled from the
                    ' first row (idx is 0). Names that match no column are left untouched.
                    If sa.Length = 1 Then
                        col = sa(0)
                        If dt.Columns.Contains(col) Then
                            value = dt.Rows(idx)(col).ToString

                            nd.RefersToRange.Value = value
                        End If
                    ElseIf sa.Length = 2 Then
                        col = sa(1)
                        Select Case sa(0).ToLower
                            Case "ncdata"
                                If dt.Columns.Contains(col) Then value = dt.Rows(idx)(col).ToString
                                ' For ncdata and dialog names whose column is unknown, the cell is
                                ' still written and set to an empty string.
                                nd.RefersToRange.Value = value
                            Case "contact"
                                ' With no address selected, contact cells keep their template
                                ' content.
                                If IsNothing(selAddressEx) Then Continue For
                                If selAddressEx.DRow.Table.Columns.Contains(col) Then value = selAddressEx.DRow(col).ToString
                                nd.RefersToRange.Value = value
                            Case "dialog"
                                If htmlData.ContainsKey(col) Then value = htmlData(col)
                                nd.RefersToRange.Value = value
                        End Select
                    ElseIf sa.Length >= 3 Then
                        ' The middle part is a 1-based row number: "ncdata_2_Part" reads row index
                        ' 1. Val returns 0 for non-numeric text.
                        col = sa(2)
                        Select Case sa(0).ToLower
                            Case "ncdata"
                                idx = CInt(Val(sa(1)))
                                ' Row numbers beyond the row count leave the cell unchanged.
                                ' Three-part contact and dialog names are ignored.
                                If dt.Columns.Contains(col) AndAlso idx <= dt.Rows.Count Then
                                    value = dt.Rows(idx - 1)(col).ToString
                                    nd.RefersToRange.Value = value
                                End If
                            Case "contact"
                            Case "dialog"
                        End Select
                    End If
                Catch ex As Exception
                    ' An error on one name is reported with that name, and the loop continues with
                    ' the next name.
                    MyMsgBox.Show(nd.Name & vbCrLf & ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
                End Try
            Next

            ' Excel mode value 1 requests printing, and only when a printer is selected. Value 2
            ' selects direct printing and, further below, closing the workbook. Mode 3 prints
            ' directly and then closes; mode 1 only switches the active printer.
            If Not IsNothing(selExcelMode) Then
                If Not IsNothing(selPrinter) AndAlso (selExcelMode.Value And 1) = 1 Then
                    'Drucken
                    If (selExcelMode.Value And 2) = 2 Then
                        ' The arguments follow Excel's PrintOut order: pages 1 to 2, 1 copy, no
                        ' preview, the selected printer, no print to file, no collate.
                        xlw.PrintOut(1, 2, 1, False, selPrinter.Value, False, False)
                    Else
                        'versuchen so oder so
                        xlApp.ActivePrinter = clsGlobal.SetActivePrinter2(xlApp.ActivePrinter, selPrinter.Value)
                    End If
                End If

                ' Saving and HTML output happen only in DbMode and only when at least one job
                ' directory was resolved.
                If isDbMode And colDirs.Count > 0 Then
                    'Html-Datei(en) in Jobs-Directories
                    For idxDir As Integer = 0 To colDirs.Count - 1
                        ' The first directory receives the saved workbook, and the HTML text is
                        ' built there. fHtml is set only in this branch, and later directories
                        ' depend on it, so this order must be kept.
                        If idxDir = 0 Then
                            fXlsX = IO.Path.Combine(colDirs.Item(idxDir), fJobs)
                            xlw.SaveAs(fXlsX)

                            fHtml = IO.Path.ChangeExtension(fJobs, ".html")

                            ' Placeholders are replaced in this order: file name, first ncdata
                            ' row, selected contact, dialog entries, then the full workbook and
                            ' PDF paths.
                            html = clsGlobal.HtmlTextReplace(html, "dialog_CaqXFileName", fJobs)
                            'NcData-Eintraege in html-Tpl
                            If dt.Rows.Count > 0 Then
                                For Each dc As DataColumn In dt.Columns
                                    html = clsGlobal.HtmlTextReplace(html, "ncdata_" & dc.ColumnName, dt.Rows(0)(dc.ColumnName).ToString)
                                Next
                            End If
                            'Kontaktdaten in html-Tpl
                            If Not IsNothing(selAddressEx) Then
                                For Each dc As DataColumn In selAddressEx.DRow.Table.Columns
                                    html = clsGlobal.HtmlTextReplace(html, "contact_" & dc.ColumnName, selAddressEx.DRow(dc.ColumnName).ToString)
                                Next
                            End If

                            'Einträge in Dialog ins html-Tpl
                            For Each kvp As KeyValuePair(Of String, String) In htmlData
                                html = clsGlobal.HtmlTextReplace(html, "dialog_" & kvp.Key, kvp.Value)
                            Next

                            ' The PDF path is derived by changing the extension and is only
                            ' written into the HTML text; no PDF is produced here.
                            Dim fPdf As String = IO.Path.ChangeExtension(fXlsX, ".pdf")

                            html = clsGlobal.HtmlTextReplace(html, "dialog_CaqXFullFile", fXlsX)
                            html = clsGlobal.HtmlTextReplace(html, "dialog_CaqPFullFile", fPdf)
                        Else
                            ' HTML is written only to directories after the first, so with a
                            ' single job directory no HTML file is written. A write is skipped
                            ' when its path equals the saved workbook path, ignoring case.
                            Dim fh As String = IO.Path.Combine(colDirs.Item(idxDir), fHtml)
                            If fXlsX.ToLower <> fh.ToLower Then
                                clsGlobal.HtmlWrite(fh, html)
                            End If
                        End If
                    Next
                End If
                ' Mode value 2 closes the workbook without saving further changes, and quits Excel
                ' when no other workbooks remain open.
                If (selExcelMode.Value And 2) = 2 Then
                    xlw.Close(False)
                    If xlApp.WorkBooks.Count = 0 Then xlApp.Quit()
                End If
            End If

            ' Reached only when every step above completed without throwing.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the form's size through MyForm.LayoutSaveSize, using the same clsGlobal.StU store that
    ''' DataRefresh reads the template index from.
    ''' </summary>
    Private Sub dlgXls_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the title and the image-only buttons, then restores the size and positions the form
    ''' through MyForm before Shown fills the lists.
    ''' </summary>
    Private Sub dlgXls_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            Me.Text = "CAMMAN -> Excel"
            Me.Icon = clsGlobal.Rm.GetIcon("CamExcel")

            Me.OK_Button.Text = ""
            Me.Cancel_Button.Text = ""
            Me.OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Me.Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            Me.btn_Settings.Text = ""
            Me.btn_Settings.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)

            MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns silently unless the typed text equals clsGlobal.AdminPassword(). After the settings
    ''' dialog returns OK, settings are reloaded, the edit mapping cache is dropped and all lists
    ''' are rebuilt.
    ''' </summary>
    Private Sub btn_Settings_Click(sender As Object, e As EventArgs) Handles btn_Settings.Click
        Try

            Dim str As String = InputBox("Kennwort:")
            If str <> clsGlobal.AdminPassword() Then Return

            Dim dlg As New dlgSettings
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                clsGlobal.Settings.LoadSettings()
                _dtEdt = Nothing
                Me.DataRefresh()
            End If
            dlg.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' The combo boxes are filled only once the form is shown, after Load has restored the layout.
    ''' </summary>
    Private Sub dlgXls_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try

            Me.DataRefresh()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every combo box from the clsGlobal tables, then restores the saved template index,
    ''' preselects the current user and prefills the search text. Setting SelectedIndex here fires
    ''' the handlers for cb_Tpl and cb_Uid.
    ''' </summary>
    Private Sub DataRefresh()
        Try

            Dim dtTpl As DataTable = clsGlobal.GetDataTableTpl(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileTpl), EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.DirTpl))
            With cb_Tpl
                .Items.Clear()
                For Each rw As DataRow In dtTpl.Rows
                    ' Column 0 serves as both display text and value, and the whole row is kept so
                    ' that OK and cb_Tpl_SelectedIndexChanged can read DbMode, AddressMode,
                    ' ExcelMode and Printer.
                    .Items.Add(New cbValDr(CType(rw(0), String), CType(rw(0), String), rw))
                Next
                ' Setting Sorted after the items are added reorders them, so the stored template
                ' index refers to the sorted position.
                .Sorted = True
            End With

            Dim dtPrinter As DataTable = clsGlobal.GetDataTablePrinter
            With cb_Printer
                .Items.Clear()
                For Each rw As DataRow In dtPrinter.Rows
                    .Items.Add(New cbValStr(CType(rw(0), String), CType(rw(0), String)))
                Next
                .Sorted = True
            End With

            Dim dtExcelMode As DataTable = clsGlobal.GetDataTableExcelMode
            With cb_ExcelMode
                .Items.Clear()
                For Each rw As DataRow In dtExcelMode.Rows
                    ' Column 1 is the display text and column 0 the integer mode, which OK tests
                    ' as bit values.
                    .Items.Add(New cbValInt(CType(rw(1), String), CType(rw(0), Integer)))
                Next
                .Sorted = True
            End With

            Dim dtAddressMode As DataTable = clsGlobal.GetDataTableAddressMode
            With cb_AddressMode
                .Items.Clear()
                For Each rw As DataRow In dtAddressMode.Rows
                    .Items.Add(New cbValInt(CType(rw(1), String), CType(rw(0), Integer)))
                Next
                .Sorted = True
            End With

            Dim dt As DataTable = clsGlobal.GetDataTablePrinter
            With cb_Printer
                .Items.Clear()
                For Each rw As DataRow In dtPrinter.Rows
                    .Items.Add(New cbValStr(CType(rw(0), String), CType(rw(0), String)))
                Next
                .Sorted = True
            End With

            Dim dtUid As DataTable = clsGlobal.GetDataTableUid(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileUid))

            ' Drops rows with a null Garage, then ToTable(True, "Garage") keeps each garage only
            ' once.
            Dim dv As New DataView(dtUid) With {.RowFilter = "Not (Garage Is Null)"}
            Dim dtGarage = dv.ToTable(True, "Garage")
            With cb_Garage
                .Items.Clear()
                For Each rw As DataRow In dtGarage.Rows
                    If Not IsDBNull(rw(0)) Then
                        Dim cbVal As New cbValStr(CType(rw(0), String), CType(rw(0), String))
                        If .Items.Contains(cbVal) = False Then
                            .Items.Add(New cbValStr(CType(rw(0), String), CType(rw(0), String)))
                        End If
                    End If
                Next
                .Sorted = True
            End With
            With cb_Uid
                .Items.Clear()
                For Each rw As DataRow In dtUid.Rows
                    ' Column 1 is displayed and column 0 is the value that FindByValue compares
                    ' with the user name.
                    .Items.Add(New cbValDr(CType(rw(1), String), CType(rw(0), String), rw))
                Next
                .Sorted = True
                ' Preselects the entry whose value equals the Windows user name, ignoring case,
                ' and falls back to "default". The selection then sets the garage through
                ' cb_Uid_SelectedIndexChanged.
                .SelectedIndex = FindByValue(cb_Uid, System.Environment.UserName)
                If .SelectedIndex = -1 Then
                    .SelectedIndex = FindByValue(cb_Uid, "default")
                End If
            End With

            ' Defaults to 0 when nothing is stored. An index no longer within the list is skipped,
            ' leaving no template selected.
            Dim tplNo As Integer = CType(clsGlobal.StU(Me.Name & ".cb_Tpl.SelectedItem", 0), Integer)
            If tplNo < cb_Tpl.Items.Count Then cb_Tpl.SelectedIndex = tplNo

            Dim col01 As String = clsGlobal.Settings.CamEmail01
            ' When CamEmail01 names a column of ncdata, the first row's value is passed through
            ' clsGlobal.GetEmail, and the result becomes the prefilled search text.
            If col01 IsNot Nothing AndAlso col01.Length > 0 Then
                Dim ds As New DataSet
                ds.ReadXml(_xmlFile)
                ds.AcceptChanges()
                If ds.Tables.Contains("ncdata") Then
                    Dim dt1 As DataTable = ds.Tables("ncdata")
                    If dt1.Rows.Count > 0 AndAlso dt1.Columns.Contains(col01) Then
                        Dim mail As String = dt1.Rows(0)(col01).ToString
                        tb_Search.Text = clsGlobal.GetEmail(mail)
                    End If
                End If
            End If

            tb_Search.Focus()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the template row's AddressMode, ExcelMode and Printer to the three combo boxes. A
    ''' value with no match sets index -1, which clears that selection.
    ''' </summary>
    Private Sub cb_Tpl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Tpl.SelectedIndexChanged
        Try

            Dim cb As ComboBox = CType(sender, ComboBox)
            If cb.SelectedIndex = -1 Then
                Return
            End If

            Dim selItem As cbValDr = cb.SelectedItem
            Me.cb_AddressMode.SelectedIndex = FindByValue(cb_AddressMode, selItem.DRow("AddressMode"))
            Me.cb_ExcelMode.SelectedIndex = FindByValue(cb_ExcelMode, selItem.DRow("ExcelMode"))
            ' Printers are matched by their display text with FindStringExact, which ignores case.
            Me.cb_Printer.SelectedIndex = Me.cb_Printer.FindStringExact(selItem.DRow("Printer").ToString)

            cb = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Reads each item's Value late-bound and compares both sides as lower-case strings, returning
    ''' the first match or -1. A DBNull argument becomes "" and so matches only an item whose value
    ''' is empty.
    ''' </summary>
    Private Function FindByValue(ByRef cb As ComboBox, Value As Object) As Integer
        For idx As Integer = 0 To cb.Items.Count - 1
            If cb.Items.Item(idx).Value.ToString.ToLower = Value.ToString.ToLower Then
                Return idx
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Address mode 0 searches the internal address list with the configured OALType; any other
    ''' mode queries the external connection on ColumnExternal. One result is selected at once, and
    ''' several results also open the drop-down.
    ''' </summary>
    Private Sub btn_Search_Click(sender As Object, e As EventArgs) Handles btn_Search.Click
        Try
            If Me.cb_AddressMode.SelectedIndex = -1 Then Return

            Dim selAddressMode As cbValInt = Me.cb_AddressMode.SelectedItem

            Me.UseWaitCursor = True

            If selAddressMode.Value = 0 Then
                Dim search As String = Me.tb_Search.Text
                ' An empty search returns early, and Finally still resets the wait cursor.
                If search.Length = 0 Then Return

                Dim col As String = clsGlobal.Settings.ColumnInternal
                Dim dt As DataTable = clsGlobal.GetDataTableAddressListFind(search, clsGlobal.Settings.OALType, False)

                With cb_Address
                    .Items.Clear()
                    For Each rw As DataRow In dt.Rows
                        ' The configured column gives both text and value. A null cell makes CType
                        ' throw into the Catch, so the list stays partly filled.
                        .Items.Add(New cbValDr(CType(rw(col), String), CType(rw(col), String), rw))
                    Next
                    If .Items.Count > 0 Then .SelectedIndex = 0
                    If .Items.Count > 1 Then .DroppedDown = True
                End With

            Else
                Dim search As String = Me.tb_Search.Text
                If search.Length = 0 Then Return

                Dim col As String = clsGlobal.Settings.ColumnExternal
                Dim dt As DataTable = clsGlobal.GetDataTableCnn(clsGlobal.Settings.DcCnnExtern, col, search)

                With cb_Address
                    .Items.Clear()
                    For Each rw As DataRow In dt.Rows
                        .Items.Add(New cbValDr(CType(rw(col), String), CType(rw(col), String), rw))
                    Next
                    If .Items.Count > 0 Then .SelectedIndex = 0
                    If .Items.Count > 1 Then .DroppedDown = True
                End With

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Clears all tbe_ boxes, then refills them from the mapping. Column 0 names the box, column 1
    ''' holds the text pattern for internal mode and column 2 for external mode. Each [Column] in
    ''' the pattern is replaced by the selected row's value, ignoring case: "[PostalCode] [City]"
    ''' becomes "12345 Town".
    ''' </summary>
    Private Sub cb_Address_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Address.SelectedIndexChanged
        Try

            TbEditClear()

            Dim cb As ComboBox = CType(sender, ComboBox)
            If cb.SelectedIndex = -1 Then Return

            If Me.cb_AddressMode.SelectedIndex = -1 Then Return
            Dim selAddressMode As cbValInt = Me.cb_AddressMode.SelectedItem

            If IsNothing(_dtEdt) Then
                _dtEdt = clsGlobal.GetDataTableEdt(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileEdt))
            End If
            Dim cbVal As cbValDr = cb.SelectedItem

            For Each rw As DataRow In _dtEdt.Rows
                Dim tbEditName As String = String.Format("tbe_{0}", rw(0).ToString)
                Dim inpValue As String = ""
                If selAddressMode.Value = 0 Then
                    inpValue = rw(1).ToString
                Else
                    inpValue = rw(2).ToString
                End If
                If inpValue.Length > 0 Then
                    Try
                        ' Controls(name) searches only the form's direct children. If the box is
                        ' not found, iec is Nothing and setting Text throws; that error is shown
                        ' and the loop moves on to the next row.
                        Dim iec As Control = Me.Controls(tbEditName)
                        For Each dc As DataColumn In cbVal.DRow.Table.Columns
                            Dim clmName As String = String.Format("[{0}]", dc.ColumnName)
                            Dim clmValue As String = cbVal.DRow(dc.ColumnName).ToString
                            If inpValue.IndexOf(clmName, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                inpValue = Replace(inpValue, clmName, clmValue, , , CompareMethod.Text)
                            End If
                        Next
                        ' Patterns starting with "IIf(" are evaluated after substitution by
                        ' clsGlobal.Eval, and the result becomes the box text.
                        If inpValue.StartsWith("IIf(", StringComparison.CurrentCultureIgnoreCase) Then
                            iec.Text = clsGlobal.Eval(inpValue)
                        Else
                            iec.Text = inpValue
                        End If
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
                    End Try
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Empties every tbe_ box named in the mapping, loading the mapping first if it is not cached.
    ''' A missing box is reported and skipped.
    ''' </summary>
    Private Sub TbEditClear()
        Try
            If IsNothing(_dtEdt) Then
                _dtEdt = clsGlobal.GetDataTableEdt(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileEdt))
            End If
            For Each rw As DataRow In _dtEdt.Rows
                Dim tbEditName As String = String.Format("tbe_{0}", rw(0).ToString)
                Dim inpValue As String = ""
                Try
                    Dim iec As Control = Me.Controls(tbEditName)
                    iec.Text = inpValue
                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
                End Try
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the XML file with the program associated with its extension in the shell.
    ''' </summary>
    Private Sub btn_Xml_Click(sender As Object, e As EventArgs) Handles btn_Xml.Click
        Try

            Dim proc As New Process()
            With proc.StartInfo
                .FileName = _xmlFile
                .UseShellExecute = True
            End With
            proc.Start()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every name a template may use, grouped as dialog, ncdata, internal contact and
    ''' external contact names, to CamExportNames.txt and opens it. Column names come from the
    ''' current XML and the two address schemas. The dialog keys must match the htmlData keys in
    ''' OK_Button_Click.
    ''' </summary>
    Private Sub btn_Names_Click(sender As Object, e As EventArgs) Handles btn_Names.Click

        Try

            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("dialog")
            sb.AppendLine()
            sb.AppendLine(String.Format("dialog_{0}", "EditCompanyName"))
            sb.AppendLine(String.Format("dialog_{0}", "EditDepartment"))
            sb.AppendLine(String.Format("dialog_{0}", "EditOffice"))
            sb.AppendLine(String.Format("dialog_{0}", "EditAccounts"))
            sb.AppendLine(String.Format("dialog_{0}", "EditFullName"))
            sb.AppendLine(String.Format("dialog_{0}", "EditBusinessAddressPostalCode"))
            sb.AppendLine(String.Format("dialog_{0}", "EditBusinessAddressCity"))
            sb.AppendLine(String.Format("dialog_{0}", "EditBusinessAddressStreet"))
            sb.AppendLine(String.Format("dialog_{0}", "EditBusinessTelephoneNumber"))
            sb.AppendLine(String.Format("dialog_{0}", "EditDate"))
            sb.AppendLine(String.Format("dialog_{0}", "EditUid"))
            sb.AppendLine(String.Format("dialog_{0}", "EditName"))
            sb.AppendLine(String.Format("dialog_{0}", "EditGarage"))
            sb.AppendLine(String.Format("dialog_{0}", "EditContact"))
            sb.AppendLine(String.Format("dialog_{0}", "XFileNo"))
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("ncdata")
            sb.AppendLine()

            Dim ds As New DataSet
            ds.ReadXml(_xmlFile)
            ds.AcceptChanges()

            Dim dt As DataTable = ds.Tables("ncdata")
            For Each dc As DataColumn In dt.Columns
                sb.AppendLine(String.Format("ncdata_{0}", dc.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("contact internal")
            sb.AppendLine()
            Dim dtInternal As DataTable = clsGlobal.GetDataTableSchemaAddressList
            For Each dc As DataColumn In dtInternal.Columns
                sb.AppendLine(String.Format("contact_{0}", dc.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("contact external")
            sb.AppendLine()
            Dim dtExternal As DataTable = clsGlobal.GetDataTableSchemaCnn(clsGlobal.Settings.DcCnnExtern)
            For Each dc As DataColumn In dtExternal.Columns
                sb.AppendLine(String.Format("contact_{0}", dc.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            Dim fName As String = IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "CamExportNames.txt")
            ' StreamWriter with only a path overwrites an existing file.
            Dim sw As New IO.StreamWriter(fName)
            sw.Write(sb.ToString)
            sw.Close()

            Dim proc As New Process()
            With proc.StartInfo
                .FileName = fName
                .UseShellExecute = True
            End With
            proc.Start()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the garage stored on the chosen user's row, or clears it when none matches.
    ''' </summary>
    Private Sub cb_Uid_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Uid.SelectedIndexChanged
        Try

            Dim cb As ComboBox = CType(sender, ComboBox)
            If cb.SelectedIndex = -1 Then
                Return
            End If

            Dim selItem As cbValDr = cb.SelectedItem
            Me.cb_Garage.SelectedIndex = FindByValue(cb_Garage, selItem.DRow("Garage"))

            cb = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub

    ''' <summary>
    ''' Results from the other address source no longer apply, so the search text and results are
    ''' cleared. Resetting the index also fires cb_Address_SelectedIndexChanged, which empties the
    ''' edit boxes.
    ''' </summary>
    Private Sub cb_AddressMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_AddressMode.SelectedIndexChanged
        Try
            Me.tb_Search.Text = ""
            Me.cb_Address.SelectedIndex = -1
            Me.cb_Address.Items.Clear()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, EvteVik.EvteVik.AsmName)
        End Try
    End Sub
End Class
End Namespace
