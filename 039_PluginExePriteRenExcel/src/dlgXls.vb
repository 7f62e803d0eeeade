' Turns one NC data export, an XML file with an ncdata table, into a filled Word or Excel document
' built from a chosen template, or hands it to clsPdf.Open when the template is a .pdf. When the
' form is shown, DataRefresh fills the combo boxes from the template, printer, mode and user
' tables. Picking a template presets modes and printer and runs CheckConditions, which can disable
' OK. Searching fills the address list, and choosing an address fills the tbe_ edit boxes through
' the _dtEdt mapping. OK re-reads the XML, prepares optional Caq numbering and job folders,
' collects the dialog values into a dictionary and passes everything to WordOpen or ExcelOpen.
' These fill bookmarks or workbook names, insert pictures, then print, save and close as the mode
' bits ask.
Imports MelneNor

Public Class dlgXls

    ''' <summary>
    ''' Path of the NC export XML. It is parsed separately by OK, DataRefresh and btn_Names, and
    ''' once by CheckConditions; the constructor does not read it.
    ''' </summary>
    Private _xmlFile As String
    ''' <summary>
    ''' Field-mapping table, loaded on first use by TbEditClear or cb_Address_SelectedIndexChanged.
    ''' Column 0 is the tbe_ control suffix, column 1 the internal value template and column 2 the
    ''' external one. It is set back to Nothing after a settings change so the next use reloads it.
    ''' </summary>
    Private _dtEdt As DataTable = Nothing
    ''' <summary>
    ''' LayCol captions used only by CheckConditions to label placeholders in the tooltip. They are
    ''' loaded once per dialog instance and left empty when the file does not exist.
    ''' </summary>
    Private _dsLayCols As DataSet = Nothing
    ''' <summary>
    ''' Parsed XML used only by CheckConditions. It is loaded on the first check and reused for
    ''' every later template change in this dialog.
    ''' </summary>
    Private _dsXml As DataSet = Nothing

    ''' <summary>
    ''' Created in Load and used by CheckConditions to explain why a template is blocked.
    ''' </summary>
    Private _ToolTip As ToolTip = Nothing

    ''' <summary>
    ''' Only stores the path; nothing is read until the form is shown.
    ''' </summary>
    Public Sub New(xmlFile As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _xmlFile = xmlFile

    End Sub

    ''' <summary>
    ''' Builds every input the renderers need and dispatches on the template extension. Without a
    ''' template selection the click does nothing. Printer, mode and address may stay unselected and
    ''' are then passed on as Nothing. Any exception is shown and leaves the dialog open, because
    ''' DialogResult and Close are reached only after the renderer returns.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            If cb_Tpl.SelectedIndex = -1 Then Return
            Dim item_Tpl = CType(cb_Tpl.SelectedItem, cbValDr)
            ' Remembers the template position under the form name; DataRefresh restores it next
            ' time if the rebuilt list is long enough.
            clsGlobal.StU(Me.Name & ".cb_Tpl.SelectedItem", Nothing) = cb_Tpl.SelectedIndex
            Dim item_Printer As cbValStr = Nothing
            If cb_Printer.SelectedIndex > -1 Then item_Printer = CType(cb_Printer.SelectedItem, cbValStr)
            Dim item_ExcelMode As cbValInt = Nothing
            If cb_ExcelMode.SelectedIndex > -1 Then item_ExcelMode = CType(cb_ExcelMode.SelectedItem, cbValInt)
            Dim item_AddressMode As cbValInt = Nothing
            If cb_AddressMode.SelectedIndex > -1 Then item_AddressMode = CType(cb_AddressMode.SelectedItem, cbValInt)
            Dim item_Address As cbValDr = Nothing
            If cb_Address.SelectedIndex > -1 Then item_Address = CType(cb_Address.SelectedItem, cbValDr)

            Dim dsXml As New DataSet
            ' Read fresh for this run; AcceptChanges marks the loaded rows as unchanged before
            ' they are handed on.
            dsXml.ReadXml(_xmlFile)
            dsXml.AcceptChanges()
            Dim dtXml = dsXml.Tables("ncdata")

            ' CaqMode is a per-template switch taken from the template row, and DBNull counts as
            ' off.
            Dim bolCaqMode As Boolean = False
            If Not IsDBNull(item_Tpl.DRow("CaqMode")) Then
                bolCaqMode = CType(item_Tpl.DRow("CaqMode"), Boolean)
            End If

            Dim dtCaq As DataTable = Nothing
            Dim strJobDir As String = Nothing
            Dim strCaqXFileName As String = Nothing
            Dim strCaqXFullFile As String = Nothing
            Dim strCaqHFileName As String = Nothing
            ' Starts at 1 and is only ever raised inside the row loop, so after the loop it is one
            ' above the highest number found in any job folder seen so far.
            Dim intLastCaqXFileNo As Integer = 1
            Dim strCaqXFileNo As String = ""
            ' Distinct job folders in the order first seen. The renderers save the document into
            ' the first one and write the HTML companion into the others.
            Dim lstCaqXDir As New List(Of String)

            Dim strHtmlFile As String = ""
            Dim strHtmlTpl As String = ""

            If bolCaqMode Then
                ' The HTML template comes from the configured file when it exists; otherwise the
                ' built-in text from clsGlobal.HtmlText is used.
                If Not IsNothing(clsGlobal.Settings.CaqHtmlTpl) Then strHtmlFile = clsGlobal.Settings.CaqHtmlTpl.Trim()
                If IO.File.Exists(strHtmlFile) Then
                    strHtmlTpl = clsGlobal.HtmlRead(strHtmlFile)
                Else
                    strHtmlTpl = clsGlobal.HtmlText()
                End If

                Dim strCaqFileNo As String = clsGlobal.Settings.CaqFileNo
                Dim strCaqFilename As String = clsGlobal.Settings.CaqFilename
                ' Placeholders such as [ColumnName] in the configured file name are filled from
                ' the first ncdata row only, matched case-insensitively, and a DBNull value erases
                ' the placeholder. Example: "[Order]_[FileNo].xlsx" with Order = 4711 becomes
                ' "4711_[FileNo].xlsx"; [FileNo] survives unless ncdata has a column of that name.
                If dtXml.Rows.Count > 0 Then
                    For Each col As DataColumn In dtXml.Columns
                        If strCaqFilename.IndexOf(String.Format("[{0}]", col.ColumnName), StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            If Not IsDBNull(dtXml.Rows(0)(col.ColumnName)) Then
                                ' The Replace arguments 1, -1, 1 mean start at the first
                                ' character, replace every occurrence and compare as text, so case
                                ' is ignored.
                                strCaqFilename = Replace(strCaqFilename, String.Format("[{0}]", col.ColumnName), dtXml.Rows(0)(col.ColumnName).ToString(), 1, -1, 1)
                            Else
                                strCaqFilename = Replace(strCaqFilename, String.Format("[{0}]", col.ColumnName), "", 1, -1, 1)
                            End If
                        End If
                    Next
                End If

                ' Each ncdata row is looked up in the Caq database. A missing row is created with
                ' a new key and then read back, so the second query can find it.
                For Each dr As DataRow In dtXml.Rows

                    dtCaq = clsGlobal.GetDataTableCaq(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, clsGlobal.Settings.CaqFilter, dr)
                    If dtCaq.Rows.Count = 0 Then
                        ' The new key is built by GetDataTableCaqPk using the configured total
                        ' width.
                        Dim strCaqPk As String = clsGlobal.GetDataTableCaqPk(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, clsGlobal.Settings.CaqFilenameTotalWidth)
                        clsGlobal.GetDataTableCaqRowAdd(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, strCaqPk, dr)
                        dtCaq = clsGlobal.GetDataTableCaq(clsGlobal.Settings.CaqDataSource, clsGlobal.Settings.CaqInitialCatalog, clsGlobal.Settings.CaqUserId, clsGlobal.Settings.CaqPassword, clsGlobal.Settings.CaqFilter, dr)
                    End If

                    ' Only the first returned row supplies the folders, the directory type and the
                    ' file name.
                    If dtCaq.Rows.Count > 0 Then
                        Dim strPepsDir As String = dtCaq.Rows(0).Item("PepsDirectory").ToString()
                        Dim strNcDirectory As String = dtCaq.Rows(0).Item("NcDirectory").ToString()
                        Dim intDirType As Integer = CType(dtCaq.Rows(0).Item("DirectoryType"), Integer)
                        Dim strFilename As String = CType(dtCaq.Rows(0).Item("Filename"), String)

                        ' DirectoryType 1 gives each job its own subfolder, named after the
                        ' Filename column, below both the Peps and the NC directory; other types
                        ' use the directories as stored.
                        If intDirType = 1 Then
                            If strPepsDir.Length > 0 Then strPepsDir = IO.Path.Combine(strPepsDir, strFilename)
                            If strNcDirectory.Length > 0 Then strNcDirectory = IO.Path.Combine(strNcDirectory, strFilename)
                        End If

                        ' Both base folders get their configured subfolder structure before the
                        ' job folder is worked out.
                        clsGlobal.DirSubCreate(strPepsDir, clsGlobal.Settings.CaqDirSubJob)
                        clsGlobal.DirSubCreate(strNcDirectory, clsGlobal.Settings.CaqDirSubNc)

                        ' The job folder is the Peps folder, plus CaqSubDir when that setting is
                        ' non-empty.
                        strJobDir = strPepsDir
                        If Not IsNothing(clsGlobal.Settings.CaqSubDir) AndAlso clsGlobal.Settings.CaqSubDir.Length > 0 Then
                            strJobDir = IO.Path.Combine(strJobDir, clsGlobal.Settings.CaqSubDir)
                        End If

                        ' Created when missing, because Directory.GetFiles below throws on a
                        ' folder that does not exist.
                        If Not IO.Directory.Exists(strJobDir) Then IO.Directory.CreateDirectory(strJobDir)

                        ' Case-sensitive search for the literal [FileNo]. Its index is reused
                        ' below as the position of the number inside existing file names, which
                        ' works because the formatted number has the same length as the format
                        ' string.
                        Dim intFileNo As Integer = strCaqFilename.IndexOf(String.Format("[{0}]", "FileNo"))
                        If intFileNo > -1 And strCaqFileNo.Length > 0 Then
                            ' Every 0 in the number format becomes a ? wildcard. With CaqFileNo
                            ' "000", "4711_[FileNo].xlsx" becomes the pattern "4711_???.xls*",
                            ' then "4711_???.doc*" and "4711_???.html", so earlier Excel, Word and
                            ' HTML outputs are all counted.
                            Dim strSearchFilename As String = Replace(strCaqFilename, String.Format("[{0}]", "FileNo"), strCaqFileNo.Replace("0", "?"), 1, -1, 1)
                            Dim lstAllFiles As New List(Of String)
                            strSearchFilename = IO.Path.ChangeExtension(strSearchFilename, ".xls*")
                            lstAllFiles.AddRange(IO.Directory.GetFiles(strJobDir, strSearchFilename, IO.SearchOption.TopDirectoryOnly))
                            strSearchFilename = IO.Path.ChangeExtension(strSearchFilename, ".doc*")
                            lstAllFiles.AddRange(IO.Directory.GetFiles(strJobDir, strSearchFilename, IO.SearchOption.TopDirectoryOnly))
                            strSearchFilename = IO.Path.ChangeExtension(strSearchFilename, ".html")
                            lstAllFiles.AddRange(IO.Directory.GetFiles(strJobDir, strSearchFilename, IO.SearchOption.TopDirectoryOnly))

                            If lstAllFiles.Count > 0 Then
                                Dim intMaxInFile As Integer = 0
                                For Each strFile As String In lstAllFiles
                                    ' Reads the characters at the placeholder position, and names
                                    ' whose slice is not an integer are ignored. Example:
                                    ' 4711_003.xlsx and 4711_007.html give a maximum of 7.
                                    Dim strNo As String = IO.Path.GetFileName(strFile).Substring(intFileNo, strCaqFileNo.Length)
                                    Dim intNo As Integer = 0
                                    If Integer.TryParse(strNo, intNo) Then
                                        If intNo > intMaxInFile Then intMaxInFile = intNo
                                    End If
                                Next
                                ' With a maximum of 7 the next number becomes 8. A lower maximum
                                ' never lowers the number, and with no matching files it stays
                                ' where it was.
                                If intMaxInFile >= intLastCaqXFileNo Then intLastCaqXFileNo = intMaxInFile + 1
                            End If
                            ' The format string pads the number itself, so 8 with "000" gives
                            ' "008".
                            strCaqXFileNo = intLastCaqXFileNo.ToString(strCaqFileNo)

                            strCaqXFileName = Replace(strCaqFilename, String.Format("[{0}]", "FileNo"), strCaqXFileNo, 1, -1, 1)
                            If Not lstCaqXDir.Contains(strJobDir) Then
                                lstCaqXDir.Add(strJobDir)
                            End If
                        Else
                            ' Without a [FileNo] placeholder or a number format, the filled name
                            ' is used as is and strCaqXFileNo stays empty.
                            strCaqXFileName = strCaqFilename
                            If Not lstCaqXDir.Contains(strJobDir) Then lstCaqXDir.Add(strJobDir)
                        End If
                    End If

                Next

            End If

            ' Runs before the dialog values are read and may write the edited accounts number back
            ' to the external address database.
            Emb5AccountsUpdate()

            ' Keys are matched case-insensitively, so a bookmark named dialog_editfullname still
            ' finds EditFullName.
            Dim dic As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            dic.Add("EditCompanyName", tbe_CompanyName.Text)
            dic.Add("EditDepartment", tbe_Department.Text)
            dic.Add("EditOffice", tbe_Office.Text)
            dic.Add("EditAccounts", tbe_Accounts.Text)
            dic.Add("EditFullName", tbe_Name.Text)
            dic.Add("EditBusinessAddressPostalCode", tbe_PostalCode.Text)
            dic.Add("EditBusinessAddressCity", tbe_City.Text)
            dic.Add("EditBusinessAddressStreet", tbe_StreetAddress.Text)
            dic.Add("EditBusinessTelephoneNumber", tbe_TelephoneNumber.Text)
            dic.Add("EditDate", tbe_Date.Text)

            Dim strUid As String = ""
            Dim strName As String = ""
            Dim strContact As String = ""
            Dim item_Uid As cbValDr = Nothing
            ' User values default to empty strings when no user is selected or a column is DBNull,
            ' so the three user keys always exist.
            If cb_Uid.SelectedIndex > -1 Then
                item_Uid = CType(cb_Uid.SelectedItem, cbValDr)
                If Not IsDBNull(item_Uid.DRow("Uid")) Then strUid = CType(item_Uid.DRow("Uid"), String)
                If Not IsDBNull(item_Uid.DRow("Name")) Then strName = CType(item_Uid.DRow("Name"), String)
                If Not IsDBNull(item_Uid.DRow("Contact")) Then strContact = CType(item_Uid.DRow("Contact"), String)
            End If
            dic.Add("EditUid", strUid)
            dic.Add("EditName", strName)
            dic.Add("EditContact", strContact)
            dic.Add("EditGarage", cb_Garage.Text)

            ' Empty unless Caq numbering ran; templates can show it as dialog_CaqXFileNo.
            dic.Add("CaqXFileNo", strCaqXFileNo)

            ' The template value is a path relative to the template folder, and placeholders are
            ' resolved only after combining.
            Dim tplFile As String = IO.Path.Combine(clsGlobal.Settings.DirTpl, item_Tpl.Value)
            tplFile = EvteVik.EvteVik.PathReplacePlaceholder(tplFile)

            ' Output path: the template row's File column, or the template file name inside
            ' $(DirNc) when that column is empty. ReplaceParams then fills its parameters from the
            ' XML. GetPicFile also uses this path's folder to find pictures.
            Dim bm As String = item_Tpl.DRow("File").ToString()
            If bm.Length = 0 Then
                bm = IO.Path.Combine("$(DirNc)", IO.Path.GetFileName(tplFile))
            End If
            bm = clsGlobal.ReplaceParams(bm, dsXml)
            Dim strExtension As String = IO.Path.GetExtension(tplFile)
            ' Dispatches on the extension prefix, ignoring case: .pdf goes to clsPdf, anything
            ' starting with .do goes to Word, and everything else goes to Excel.
            If strExtension.StartsWith(".pdf", StringComparison.CurrentCultureIgnoreCase) Then
                clsPdf.Open(tplFile, dsXml, item_Address, dic, item_ExcelMode, item_Printer, bolCaqMode, lstCaqXDir, strCaqXFullFile, strCaqXFileName, strCaqHFileName, strHtmlTpl, bm, item_Uid)
            ElseIf strExtension.StartsWith(".do", StringComparison.CurrentCultureIgnoreCase) Then
                WordOpen(tplFile, dsXml, item_Address, dic, item_ExcelMode, item_Printer, bolCaqMode, lstCaqXDir, strCaqXFullFile, strCaqXFileName, strCaqHFileName, strHtmlTpl, bm, item_Uid)
            Else
                ExcelOpen(tplFile, dsXml, item_Address, dic, item_ExcelMode, item_Printer, bolCaqMode, lstCaqXDir, strCaqXFullFile, strCaqXFileName, strCaqHFileName, strHtmlTpl, bm, item_Uid)
            End If

            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the FullFile of the first NcFile row that belongs to this NC file, lies in the
    ''' output folder, is named strName with any extension and ends in jpg, bmp or png. Returns an
    ''' empty string when there is no NcFile table or no match. Example: output C:\Out\x.xlsx and
    ''' strName PART1_top give the pattern 'C:\Out\PART1_top.%'.
    ''' </summary>
    Private Function GetPicFile(ByRef dsXml As DataSet, strFile As String, strFilename As String, strName As String) As String
        Dim strPicFile As String = ""
        Dim strDir As String = IO.Path.GetDirectoryName(strFile)

        If dsXml.Tables.Contains("NcFile") Then

            ' Quotes in FileName are doubled; the folder and name go through LikeEscape because
            ' they sit inside LIKE patterns.
            Dim rows = dsXml.Tables("NcFile").Select(String.Format("FileName='{0}' AND FullFile like '{1}\{2}.%' AND (FullFile like '%.jpg' OR FullFile like '%.bmp' OR FullFile like '%.png')", strFilename.Replace("'", "''"), LikeEscape(strDir), LikeEscape(strName)))
            For i = 0 To rows.Length - 1
                strPicFile = CType(rows(i)("FullFile"), String)
                Exit For
            Next

        End If
        Return strPicFile
    End Function

    ''' <summary>
    ''' Quotes a value for use inside a LIKE string literal of a DataTable filter.
    ''' </summary>
    Private Function LikeEscape(s As String) As String
        ' Example: a[1]*b'c becomes a[[]1[]]b[*]b''c wrapped as a[[]1[]][*]b''c, so wildcards and
        ' brackets match literally and a quote does not end the filter string early.
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In s
            Select Case c
                Case "["c, "]"c, "*"c, "%"c
                    sb.Append("[").Append(c).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Fills a new Word document based on tplFile from the XML, address, dialog and user values,
    ''' replaces picture bookmarks, updates fields, then acts on the mode bits. The ByRef
    ''' strCaqXFullFile, strCaqHFileName and strHtmlText are set here during the Caq output.
    ''' </summary>
    Private Sub WordOpen(ByRef tplFile As String, ByRef dsXml As DataSet, ByRef item_Address As cbValDr, ByRef dic As Dictionary(Of String, String), ByRef item_ExcelMode As cbValInt, ByRef item_Printer As cbValStr, ByRef bolCaqMode As Boolean, ByRef lstCaqXDir As List(Of String), ByRef strCaqXFullFile As String, ByRef strCaqXFileName As String, ByRef strCaqHFileName As String, ByRef strHtmlText As String, ByRef strFile As String, ByRef item_Uid As cbValDr)

        ' The table is looked up as NcData while OK uses ncdata; DataSet table lookup still finds
        ' it when no other table differs only in case. The first row's Filename column is needed
        ' for picture names.
        Dim dtXml As DataTable = dsXml.Tables("NcData")
        Dim strFilename As String = CType(dtXml.Rows(0)("Filename"), String)

        Dim WordApp As Object
        Try
            ' Attaches to a running Word. GetObject throws when none is running, which is the cue
            ' to start one, followed by a short pause before it is used.
            WordApp = GetObject(, "Word.Application")
        Catch ex As Exception
            WordApp = CreateObject("Word.Application")
            System.Threading.Thread.Sleep(300)
        End Try
        WordApp.Visible = True
        clsGlobal.WordAppActivate2(WordApp)

        ' Documents.Add creates a new unsaved document from the template and leaves the template
        ' file untouched.
        Dim WordDoc As Object = WordApp.Documents.Add(tplFile)

        ' Bookmark names drive the filling: names containing campicture take a picture, and all
        ' others are split into a source prefix and a column or key. An error is reported with the
        ' bookmark's name and the loop goes on with the next one.
        For Each Bm As Object In WordDoc.Bookmarks
            Try
                If Not Bm.Name.ToString().IndexOf("campicture", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    Dim FieldsNames As String() = Nothing
                    ' Names starting with ncdata are split at every underscore so
                    ' ncdata_<row>_<column> can be read. Other names are split only at the first
                    ' underscore, so contact_, dialog_ and uid_ keys may contain underscores.
                    If Bm.Name.ToString().IndexOf("ncdata", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                        FieldsNames = Split(Bm.Name, "_")
                    Else
                        FieldsNames = Split(Bm.Name, "_", 2)
                    End If
                    Dim no As Integer = 0
                    Dim name As String = Nothing
                    Dim v1 As String = ""
                    ' A name without an underscore is taken as an ncdata column of the first row,
                    ' and it is left alone when no such column exists.
                    If FieldsNames.Length = 1 Then
                        name = FieldsNames(0)
                        If dtXml.Columns.Contains(name) Then
                            v1 = dtXml.Rows(no)(name).ToString()
                            WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), v1)
                        End If
                    ElseIf FieldsNames.Length = 2 Then
                        name = FieldsNames(1)
                        Select Case FieldsNames(0).ToLower()
                            ' Two-part ncdata and dialog names always write, using an empty string
                            ' for an unknown column or key. Contact and uid names are skipped when
                            ' nothing is selected, and unknown prefixes are ignored.
                            Case "ncdata"
                                If dtXml.Columns.Contains(name) Then v1 = dtXml.Rows(no)(name).ToString()
                                WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), v1)
                            Case "contact"
                                If Not IsNothing(item_Address) Then
                                    If item_Address.DRow.Table.Columns.Contains(name) Then v1 = item_Address.DRow(name).ToString()
                                    WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), v1)
                                End If
                            Case "dialog"
                                If dic.ContainsKey(name) Then v1 = dic(name)
                                WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), v1)
                            Case "uid"
                                If Not IsNothing(item_Uid) Then
                                    If item_Uid.DRow.Table.Columns.Contains(name) Then v1 = item_Uid.DRow(name).ToString()
                                    WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), v1)
                                End If
                        End Select
                    ElseIf FieldsNames.Length >= 3 Then
                        name = FieldsNames(2)
                        Select Case FieldsNames(0).ToLower()
                            Case "ncdata"
                                ' The row number is 1-based: ncdata_2_Length reads Rows(1). Any
                                ' parts after the column name are ignored.
                                no = CType(Val(FieldsNames(1)), Integer)
                                If dtXml.Columns.Contains(name) AndAlso no <= dtXml.Rows.Count Then
                                    v1 = dtXml.Rows(no - 1)(name).ToString()
                                    WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), v1)
                                End If
                        End Select
                    End If
                Else
                    ' The picture name is the bookmark name with campicture replaced, ignoring
                    ' case, by the NC Filename: campicture_top with Filename PART1 gives
                    ' PART1_top.
                    Dim BmPicName As String = MelneNor.Text.Vb6Replace(Bm.Name, "campicture", strFilename, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                    Dim BmPicFile As String = GetPicFile(dsXml, strFile, strFilename, BmPicName)
                    If IO.File.Exists(BmPicFile) Then
                        Dim boolDeleteOk As Boolean = False
                        Dim varBmRange = Bm.Range
                        Dim dblPicHight As Double = 0
                        Dim dblPicWidth As Double = 0
                        Dim i As Integer

                        ' Walks the inline shapes from the end so that deleting one does not shift
                        ' the indices still to be visited. Every shape whose range carries this
                        ' bookmark is deleted and its scale remembered; when there are several,
                        ' the last one deleted wins.
                        For i = WordDoc.InlineShapes.Count To 1 Step -1
                            boolDeleteOk = False
                            For Each varInlineShapeRangeBm In WordDoc.InlineShapes(i).Range.Bookmarks
                                If varInlineShapeRangeBm.name = Bm.name Then
                                    boolDeleteOk = True
                                    Exit For
                                End If
                            Next
                            If boolDeleteOk Then
                                dblPicHight = WordDoc.InlineShapes(i).ScaleHeight
                                dblPicWidth = WordDoc.InlineShapes(i).ScaleWidth
                                WordDoc.InlineShapes(i).Delete()
                            End If
                        Next
                        ' Inserted embedded, not linked (LinkToFile False, SaveWithDocument True);
                        ' the old scale is reapplied only when a replaced shape supplied one.
                        With varBmRange.InlineShapes.AddPicture(BmPicFile, False, True)
                            If dblPicHight > 0 Then
                                .ScaleHeight = dblPicHight
                            End If
                            If dblPicWidth > 0 Then
                                .ScaleWidth = dblPicWidth
                            End If
                        End With
                    Else
                        ' The bookmark text is cleared only when no picture file is found.
                        WordBm(WordDoc, Bm, Bm.Name.ToString().ToLower(), "")
                    End If
                End If
            Catch ex As Exception
                MyMsgBox.Show(Bm.Name & vbCrLf & ex.ToString(), vbSystemModal Or vbCritical, My.Application.Info.AssemblyName)
            End Try
        Next

        ' Fields are updated after all bookmarks are written, so fields that refer to bookmarks
        ' show the new text.
        WordFieldsUpdate(WordDoc)

        ' Without a mode nothing is printed, saved or closed, and the document stays open for the
        ' user.
        If Not IsNothing(item_ExcelMode) Then

            ' Bit 1 with a printer chosen makes that the active printer, and with bit 2 as well
            ' the document is printed at once. Example: mode 3 prints, while mode 1 only sets the
            ' printer.
            If Not IsNothing(item_Printer) AndAlso (item_ExcelMode.Value And 1) = 1 Then
                If (item_ExcelMode.Value And 2) = 2 Then
                    WordApp.ActivePrinter = item_Printer.Value
                    WordDoc.PrintOut()
                Else
                    WordApp.ActivePrinter = item_Printer.Value
                End If
            End If

            ' Caq output: the first job folder receives the document under the numbered name, and
            ' the HTML text is filled in that pass. Every further folder receives that HTML under
            ' the same base name with .html, unless its path equals the saved document's path.
            If bolCaqMode And lstCaqXDir.Count > 0 Then
                For i As Integer = 0 To lstCaqXDir.Count - 1
                    If i = 0 Then
                        strCaqXFullFile = IO.Path.Combine(lstCaqXDir(i), strCaqXFileName)
                        EvteVik.EvteVik.FileDirectoryCreate(strCaqXFullFile)
                        clsGlobal.WordDocSaveAs(WordApp, WordDoc, strCaqXFullFile)
                        ' The HTML file name is derived only in this first pass, so the later
                        ' passes depend on it having run.
                        strCaqHFileName = IO.Path.ChangeExtension(strCaqXFileName, ".html")

                        ' Fills the HTML placeholders from the same sources the bookmarks use:
                        ' ncdata_ from the first row, then contact_, dialog_ and uid_, and finally
                        ' the Caq paths.
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqXFileName", strCaqXFileName)
                        If dtXml.Rows.Count > 0 Then
                            For Each col As DataColumn In dtXml.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "ncdata_" & col.ColumnName, dtXml.Rows(0)(col.ColumnName).ToString())
                            Next
                        End If
                        If Not IsNothing(item_Address) Then
                            For Each col As DataColumn In item_Address.DRow.Table.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "contact_" & col.ColumnName, item_Address.DRow(col.ColumnName).ToString())
                            Next
                        End If
                        For Each kvp In dic
                            strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_" & kvp.Key, kvp.Value)
                        Next
                        If Not IsNothing(item_Uid) Then
                            For Each col As DataColumn In item_Uid.DRow.Table.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "uid_" & col.ColumnName, item_Uid.DRow(col.ColumnName).ToString())
                            Next
                        End If

                        ' The PDF path is only named for the HTML, using the saved document's path
                        ' with a .pdf extension; nothing here creates the file.
                        Dim strCaqPFullFile As String = IO.Path.ChangeExtension(strCaqXFullFile, ".pdf")
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqXFullFile", strCaqXFullFile)
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqPFullFile", strCaqPFullFile)
                    Else
                        Dim strCaqHFullFile As String = IO.Path.Combine(lstCaqXDir(i), strCaqHFileName)
                        ' The case-insensitive comparison keeps the HTML from overwriting the
                        ' saved document.
                        If Not strCaqXFullFile.ToLower() = strCaqHFullFile.ToLower() Then
                            EvteVik.EvteVik.FileDirectoryCreate(strCaqHFullFile)
                            clsGlobal.HtmlWrite(strCaqHFullFile, strHtmlText)
                        End If
                    End If
                Next
            End If

            ' Bit 4 saves the document to the output path, after any print and Caq save.
            If (item_ExcelMode.Value And 4) = 4 Then
                EvteVik.EvteVik.FileDirectoryCreate(strFile)
                clsGlobal.WordDocSaveAs(WordApp, WordDoc, strFile)
            End If

            ' Bit 2 closes the document without saving again, and quits Word only when no other
            ' document is open, so other documents stay open.
            If (item_ExcelMode.Value And 2) = 2 Then
                WordDoc.Close(False)
                If WordApp.Documents.Count = 0 Then WordApp.Quit()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes v1 into a bookmark and skips the write when the text is already equal. If the
    ''' bookmark range holds a field, the first field's result is set. Otherwise the bookmark's text
    ''' is replaced and the bookmark is added again under key over the new text, because replacing a
    ''' bookmark range's whole text removes the bookmark in Word.
    ''' </summary>
    Private Sub WordBm(ByRef doc As Object, ByRef bm As Object, key As String, v1 As String)
        Dim v0 As String = ""

        Dim objBmRange = bm.Range
        If objBmRange.Fields.Count > 0 Then
            Dim objField As Object = objBmRange.Fields(1)
            If Not objField.Result.Text Is Nothing Then v0 = objField.Result.Text
            If Not v1 = v0 Then
                objField.Result.Text = v1
            End If
        Else
            ' Looks the bookmark up again by key, the lower-cased name, to get a range that can be
            ' bookmarked again after the text change.
            Dim bmDoc As Object = doc.Bookmarks(key)
            Dim objBmDocRange As Object = bmDoc.Range
            If Not objBmDocRange.Text Is Nothing Then v0 = objBmDocRange.Text
            If Not v1 = v0 Then
                objBmDocRange.Text = v1
                doc.Bookmarks.Add(key, objBmDocRange)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates fields in every story of the document. For Each over StoryRanges yields only the
    ''' first story of each type, so each one is followed through NextStoryRange to reach further
    ''' headers, footers and text frames.
    ''' </summary>
    Public Sub WordFieldsUpdate(ByRef doc As Object)
        Dim wdMainTextStory As Object
        For Each wdMainTextStory In doc.StoryRanges
            'Update the fields without loosing our scope
            wdMainTextStory.Fields.Update()
            'Update the fields in case there is/are story range(s) added by using the Next method
            'Update the fields in any shapes
            While Not wdMainTextStory.NextStoryRange Is Nothing
                wdMainTextStory = wdMainTextStory.NextStoryRange
                wdMainTextStory.Fields.Update()
            End While
        Next
    End Sub

    ''' <summary>
    ''' Excel version of WordOpen: workbook names take the role of bookmarks, and values are written
    ''' straight into the ranges the names refer to.
    ''' </summary>
    Private Sub ExcelOpen(ByRef tplFile As String, ByRef dsXml As DataSet, ByRef item_Address As cbValDr, ByRef dic As Dictionary(Of String, String), ByRef item_ExcelMode As cbValInt, ByRef item_Printer As cbValStr, ByRef bolCaqMode As Boolean, ByRef lstCaqXDir As List(Of String), ByRef strCaqXFullFile As String, ByRef strCaqXFileName As String, ByRef strCaqHFileName As String, ByRef strHtmlText As String, ByRef strFile As String, ByRef item_Uid As cbValDr)

        Dim dtXml As DataTable = dsXml.Tables("NcData")
        Dim strFilename As String = CType(dtXml.Rows(0)("Filename"), String)

        Dim ExApp As Object
        Try
            ' Attaches to a running Excel, or starts one when GetObject throws, with a short pause
            ' before use.
            ExApp = GetObject(, "Excel.Application")
        Catch ex As Exception
            ExApp = CreateObject("Excel.Application")
            System.Threading.Thread.Sleep(300)
        End Try
        ExApp.Visible = True

        clsGlobal.ExcelAppActivate2(ExApp)
        ' Workbooks.Add creates a new unsaved workbook from the template.
        Dim ExWb As Object = ExApp.Workbooks.Add(tplFile)

        ' Same naming scheme as WordOpen, with the same prefixes and row numbering; a value
        ' written to a multi-cell range fills every cell. A name that does not refer to a range
        ' raises, and the error is reported with the name.
        For Each Nam As Object In ExWb.Names
            Try
                If Not Nam.Name.ToString().IndexOf("campicture", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    Dim FieldsNames As String() = Nothing
                    If Nam.Name.ToString().IndexOf("ncdata", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                        FieldsNames = Split(Nam.Name, "_")
                    Else
                        FieldsNames = Split(Nam.Name, "_", 2)
                    End If
                    Dim no As Integer = 0
                    Dim name As String = Nothing
                    Dim v1 As String = ""
                    If FieldsNames.Length = 1 Then
                        name = FieldsNames(0)
                        If dtXml.Columns.Contains(name) Then
                            v1 = dtXml.Rows(no)(name).ToString()
                            Nam.RefersToRange.Value = v1
                        End If
                    ElseIf FieldsNames.Length = 2 Then
                        name = FieldsNames(1)
                        Select Case FieldsNames(0).ToLower()
                            Case "ncdata"
                                If dtXml.Columns.Contains(name) Then v1 = dtXml.Rows(no)(name).ToString()
                                Nam.RefersToRange.Value = v1
                            Case "contact"
                                If Not IsNothing(item_Address) Then
                                    If item_Address.DRow.Table.Columns.Contains(name) Then v1 = item_Address.DRow(name).ToString()
                                    Nam.RefersToRange.Value = v1
                                End If
                            Case "dialog"
                                If dic.ContainsKey(name) Then v1 = dic(name)
                                Nam.RefersToRange.Value = v1
                            Case "uid"
                                If Not IsNothing(item_Uid) Then
                                    If item_Uid.DRow.Table.Columns.Contains(name) Then v1 = item_Uid.DRow(name).ToString()
                                    Nam.RefersToRange.Value = v1
                                End If
                        End Select
                    ElseIf FieldsNames.Length >= 3 Then
                        name = FieldsNames(2)
                        Select Case FieldsNames(0).ToLower()
                            Case "ncdata"
                                no = CType(Val(FieldsNames(1)), Integer)
                                If dtXml.Columns.Contains(name) AndAlso no <= dtXml.Rows.Count Then
                                    v1 = dtXml.Rows(no - 1)(name).ToString()
                                    Nam.RefersToRange.Value = v1
                                End If
                        End Select
                    End If
                Else
                    ' Same picture naming as in WordOpen: campicture in the name is replaced by
                    ' the NC Filename.
                    Dim BmPicName As String = MelneNor.Text.Vb6Replace(Nam.Name, "campicture", strFilename, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                    Dim BmPicFile As String = GetPicFile(dsXml, strFile, strFilename, BmPicName)
                    If IO.File.Exists(BmPicFile) Then
                        Dim objBmRange As Object = Nam.RefersToRange
                        Dim objBmRangeWs As Object = objBmRange.Worksheet
                        Dim intPic As Integer
                        Dim strPicAddress As String
                        Dim objPic As Object
                        ' Deletes, from the last to the first, every picture on the sheet whose
                        ' covered cell area overlaps the named range; Application.Intersect
                        ' returns Nothing when there is no overlap.
                        For intPic = objBmRangeWs.Pictures.Count To 1 Step -1
                            strPicAddress = ""
                            objPic = objBmRangeWs.Pictures(intPic)
                            ' The covered area runs from the picture's top-left cell to its
                            ' bottom-right cell, for example "$B$2:$D$6".
                            strPicAddress = objPic.TopLeftCell.Address & ":" & objPic.BottomRightCell.Address
                            objPic = Nothing
                            Dim rngIntersect As Object = ExWb.Parent.Intersect(objBmRange, objBmRangeWs.Range(strPicAddress))
                            If Not rngIntersect Is Nothing Then objBmRangeWs.Pictures(intPic).Delete()
                        Next
                        ' The new picture is placed at the range's top-left corner and only ever
                        ' shrunk, width and height separately, so it never exceeds the range but
                        ' may lose its proportions.
                        With objBmRangeWs.Pictures.Insert(BmPicFile)
                            .Top = objBmRange.Top
                            .Left = objBmRange.Left
                            If .Width > objBmRange.Width Then .Width = objBmRange.Width
                            If .Height > objBmRange.Height Then .Height = objBmRange.Height
                        End With
                    End If
                End If
            Catch ex As Exception
                MyMsgBox.Show(Nam.Name & vbCrLf & ex.ToString(), vbSystemModal Or vbCritical, My.Application.Info.AssemblyName)
            End Try
        Next

        If Not IsNothing(item_ExcelMode) Then

            ' Bit 1 with a printer: with bit 2 the workbook prints pages 1 to 2, one copy, on that
            ' printer, without preview. Without bit 2 only the active printer changes, to the
            ' value SetActivePrinter2 returns for the current and the chosen printer.
            If Not IsNothing(item_Printer) AndAlso (item_ExcelMode.Value And 1) = 1 Then
                If (item_ExcelMode.Value And 2) = 2 Then
                    ExWb.PrintOut(1, 2, 1, False, item_Printer.Value, False, False)
                Else
                    ExApp.ActivePrinter = clsGlobal.SetActivePrinter2(ExApp.ActivePrinter, item_Printer.Value)
                End If
            End If

            ' Caq output works as in WordOpen: the workbook is saved in the first folder, and the
            ' filled HTML goes to the others.
            If bolCaqMode And lstCaqXDir.Count > 0 Then
                For i As Integer = 0 To lstCaqXDir.Count - 1
                    If i = 0 Then
                        strCaqXFullFile = IO.Path.Combine(lstCaqXDir(i), strCaqXFileName)
                        EvteVik.EvteVik.FileDirectoryCreate(strCaqXFullFile)
                        clsGlobal.ExcelDocSaveAs(ExApp, ExWb, strCaqXFullFile)
                        strCaqHFileName = IO.Path.ChangeExtension(strCaqXFileName, ".html")

                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqXFileName", strCaqXFileName)
                        If dtXml.Rows.Count > 0 Then
                            For Each col As DataColumn In dtXml.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "ncdata_" & col.ColumnName, dtXml.Rows(0)(col.ColumnName).ToString())
                            Next
                        End If
                        If Not IsNothing(item_Address) Then
                            For Each col As DataColumn In item_Address.DRow.Table.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "contact_" & col.ColumnName, item_Address.DRow(col.ColumnName).ToString())
                            Next
                        End If
                        For Each kvp In dic
                            strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_" & kvp.Key, kvp.Value)
                        Next
                        If Not IsNothing(item_Uid) Then
                            For Each col As DataColumn In item_Uid.DRow.Table.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "uid_" & col.ColumnName, item_Uid.DRow(col.ColumnName).ToString())
                            Next
                        End If

                        Dim strCaqPFullFile As String = IO.Path.ChangeExtension(strCaqXFullFile, ".pdf")
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqXFullFile", strCaqXFullFile)
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqPFullFile", strCaqPFullFile)
                    Else
                        Dim strCaqHFullFile As String = IO.Path.Combine(lstCaqXDir(i), strCaqHFileName)
                        If Not strCaqXFullFile.ToLower() = strCaqHFullFile.ToLower() Then
                            EvteVik.EvteVik.FileDirectoryCreate(strCaqHFullFile)
                            clsGlobal.HtmlWrite(strCaqHFullFile, strHtmlText)
                        End If
                    End If
                Next
            End If

            ' Bit 4 saves the workbook to the output path after any Caq save.
            If (item_ExcelMode.Value And 4) = 4 Then
                EvteVik.EvteVik.FileDirectoryCreate(strFile)
                clsGlobal.ExcelDocSaveAs(ExApp, ExWb, strFile)
            End If

            ' Bit 2 closes without saving again and quits Excel only when no workbook is left
            ' open.
            If (item_ExcelMode.Value And 2) = 2 Then
                ExWb.Close(False)
                If ExApp.WorkBooks.Count = 0 Then ExApp.Quit()
            End If

        End If

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            ' Closing with Cancel skips all rendering; the size is still saved by FormClosing.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgXls_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Runs on every close, OK or Cancel, so the window size is always stored.
            MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgXls_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            _ToolTip = New ToolTip
            _ToolTip.ShowAlways = True

            Me.Text = "CAMMAN -> Excel"
            Me.Icon = clsGlobal.Rm.GetIcon("CamExcel")

            '------------------------------------------------------
            ' Buttons
            '------------------------------------------------------
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
            btn_Settings.Text = ""
            btn_Settings.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)
            btn_TplFile.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)

            ' Restores the saved size and places the dialog at the mouse cursor; the lists are
            ' filled later, in Shown.
            MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MyForm.CursorPosition(Me)
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_Settings_Click(sender As Object, e As EventArgs) Handles btn_Settings.Click
        Try
            ' Settings need the admin password, and a wrong entry returns silently. After OK the
            ' settings are reloaded, the mapping cache is dropped and all lists are rebuilt.
            If clsGlobal.MyInputBoxPassword() <> clsGlobal.AdminPassword() Then Return
            Dim dlg As New dlgSettings()
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                clsGlobal.Settings.LoadSettings()
                _dtEdt = Nothing
                DataRefresh()
            End If
            dlg.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgXls_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' DataRefresh runs after the form is first displayed, when _ToolTip already exists for
            ' CheckConditions.
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every list. Clearing resets selections, and the final template selection fires
    ''' cb_Tpl_SelectedIndexChanged, which presets modes and printer and checks conditions. An error
    ''' stops the rest of the refresh and is shown.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            Dim dt As DataTable = clsGlobal.GetDataTableTpl(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileTpl), EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.DirTpl))
            With cb_Tpl
                ' Owner drawing is switched on here, and cb_Tpl_DrawItem paints the items.
                .DrawMode = DrawMode.OwnerDrawFixed
                .SelectedIndex = -1 : .Items.Clear()
                For Each dr As DataRow In dt.Rows
                    ' Rows whose Hidden column is true are left out; NZ treats DBNull as False.
                    If Not MelneNor.Common.NZ(dr.Item("Hidden"), False) Then
                        .Items.Add(New cbValDr(CType(dr.Item(0), String), CType(dr.Item(0), String), dr))
                    End If
                Next
                ' After sorting, the index order differs from the table order; the saved template
                ' index refers to this sorted order.
                .Sorted = True
            End With

            Dim dt_Printer As DataTable = clsGlobal.GetDataTablePrinter()
            With cb_Printer
                .Items.Clear()
                For Each dr As DataRow In dt_Printer.Rows
                    .Items.Add(New cbValStr(CType(dr.Item(0), String), CType(dr.Item(0), String)))
                Next
                .Sorted = True
            End With

            Dim dtExcelMode As DataTable = clsGlobal.GetDataTableExcelMode()
            With cb_ExcelMode
                .Items.Clear()
                For Each dr As DataRow In dtExcelMode.Rows
                    ' The columns are used the other way round from the printer list: column 1 is
                    ' the caption and column 0 the integer mode value.
                    .Items.Add(New cbValInt(CType(dr.Item(1), String), CType(dr.Item(0), Integer)))
                Next
                .Sorted = True
            End With

            Dim dtAddressMode As DataTable = clsGlobal.GetDataTableAddressMode()
            With cb_AddressMode
                .Items.Clear()
                For Each dr As DataRow In dtAddressMode.Rows
                    .Items.Add(New cbValInt(CType(dr.Item(1), String), CType(dr.Item(0), Integer)))
                Next
                .Sorted = True
            End With

            Dim dtUid As DataTable = clsGlobal.GetDataTableUid(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileUid))
            Dim dv As New DataView(dtUid)
            dv.RowFilter = "Not (Garage Is Null)"
            ' ToTable(True, "Garage") returns the distinct non-null garage values from the user
            ' table.
            Dim dtGarage As DataTable = dv.ToTable(True, "Garage")

            With cb_Garage
                .Items.Clear()
                For Each dr As DataRow In dtGarage.Rows
                    If Not IsDBNull(dr(0)) Then
                        Dim item As New cbValStr(CType(dr(0), String), CType(dr(0), String))
                        If Not .Items.Contains(item) Then
                            .Items.Add(New cbValStr(CType(dr(0), String), CType(dr(0), String)))
                        End If
                    End If
                Next
                .Sorted = True
            End With

            With cb_Uid
                .Items.Clear()
                For Each dr As DataRow In dtUid.Rows
                    .Items.Add(New cbValDr(CType(dr(1), String), CType(dr(0), String), dr))
                Next
                .Sorted = True
                ' Preselects the user whose Value equals the Windows login name, ignoring case,
                ' which in turn selects that user's garage.
                .SelectedIndex = FindByValue(cb_Uid, Environment.UserName)
            End With

            ' The saved index defaults to 0. An index beyond the rebuilt list is ignored and no
            ' template is selected.
            Dim i As Integer = clsGlobal.StU(Me.Name & ".cb_Tpl.SelectedItem", 0)
            If i < cb_Tpl.Items.Count Then cb_Tpl.SelectedIndex = i

            ' Prefills the address search from a configured ncdata column of the first row, cut
            ' before any "Tel.": "Shop North Tel. 555" becomes "Shop North".
            Dim strColumnSearch As String = clsGlobal.Settings.CamColumnSearch
            If Not (strColumnSearch Is Nothing) AndAlso strColumnSearch.Length > 0 Then
                Dim dsXml As New DataSet
                dsXml.ReadXml(_xmlFile)
                dsXml.AcceptChanges()
                If dsXml.Tables.Contains("ncdata") Then
                    With dsXml.Tables("ncdata")
                        If .Rows.Count > 0 AndAlso .Columns.Contains(strColumnSearch) Then
                            Dim strSearch As String = .Rows(0)(strColumnSearch).ToString()
                            Dim ipos As Integer = strSearch.IndexOf("Tel.", StringComparison.CurrentCultureIgnoreCase)
                            If ipos > -1 Then strSearch = strSearch.Substring(0, ipos).Trim()
                            tb_Search.Text = strSearch
                        End If
                    End With
                End If
            End If

            tb_Search.Focus()

        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try

    End Sub
    ''' <summary>
    ''' Paints the item text white on the highlight colour when selected, and black on the window
    ''' colour otherwise. Errors, such as an index of -1 for an empty box, are swallowed.
    ''' </summary>
    Private Sub cb_Tpl_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cb_Tpl.DrawItem
        Try
            Dim combo As ComboBox = CType(sender, ComboBox)
            e.DrawBackground()
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                ' selection rectangle
                e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
                e.Graphics.DrawString(combo.Items(e.Index).ToString(), combo.Font, Brushes.White, New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            Else
                ' item rectangle
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
                e.Graphics.DrawString(combo.Items(e.Index).ToString(), combo.Font, Brushes.Black, New Rectangle(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A template choice presets address mode, output mode and printer from the template row, and a
    ''' value without a matching item clears that selection. The template's conditions then decide
    ''' whether OK is enabled.
    ''' </summary>
    Private Sub cb_Tpl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Tpl.SelectedIndexChanged
        Try
            Dim cb As ComboBox = CType(sender, ComboBox)
            If cb.SelectedIndex = -1 Then Return
            Dim item As cbValDr = CType(cb.SelectedItem, cbValDr)
            ' Changing the address mode fires its own handler, which clears the search text and
            ' the address list.
            cb_AddressMode.SelectedIndex = FindByValue(cb_AddressMode, item.DRow("AddressMode"))
            cb_ExcelMode.SelectedIndex = FindByValue(cb_ExcelMode, item.DRow("ExcelMode"))
            cb_Printer.SelectedIndex = cb_Printer.FindStringExact(item.DRow("Printer").ToString())
            CheckConditions()

            cb = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first index whose item Value matches Value as lower-cased text, or -1. Value is
    ''' read late-bound, so every item must expose a Value member; DBNull turns into an empty
    ''' string.
    ''' </summary>
    Private Function FindByValue(ByRef cb As ComboBox, Value As Object) As Integer
        For i As Integer = 0 To cb.Items.Count - 1
            If cb.Items(i).Value.ToString.ToLower = Value.ToString.ToLower Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Mode 0 searches the internal address list, and any other mode the external database; results
    ''' are listed by the configured display column. An empty search text returns early, and the
    ''' wait cursor is cleared in Finally on every path.
    ''' </summary>
    Private Sub btn_Search_Click(sender As Object, e As EventArgs) Handles btn_Search.Click
        Try
            If cb_AddressMode.SelectedIndex = -1 Then Return
            Dim itemAddressMode As cbValInt = CType(cb_AddressMode.SelectedItem, cbValInt)
            Me.UseWaitCursor = True
            If itemAddressMode.Value = 0 Then
                Dim strSearch As String = tb_Search.Text
                If strSearch.Length = 0 Then Return
                Dim strColumnDescription As String = clsGlobal.Settings.ColumnInternal
                Dim dt_Cnn As DataTable = clsGlobal.GetDataTableAddressListFind(strSearch, clsGlobal.Settings.OALType, False)
                With cb_Address
                    .Items.Clear()
                    For Each dr As DataRow In dt_Cnn.Rows
                        .Items.Add(New cbValDr(CType(dr(strColumnDescription), String), CType(dr(strColumnDescription), String), dr))
                    Next
                    ' Selects the first hit, which fills the edit boxes, and opens the list only
                    ' when there is a choice to make.
                    If .Items.Count > 0 Then .SelectedIndex = 0
                    If .Items.Count > 1 Then .DroppedDown = True
                End With
            Else
                Dim strSearch As String = tb_Search.Text
                If strSearch.Length = 0 Then Return
                Dim strColumnDescription As String = clsGlobal.Settings.ColumnExternal
                Dim dt_Cnn As DataTable = clsGlobal.GetDataTableCnn(clsGlobal.Settings.CnnDataSource, clsGlobal.Settings.CnnInitialCatalog, clsGlobal.Settings.CnnUserId, clsGlobal.Settings.CnnPassword, strColumnDescription, strSearch)

                With cb_Address
                    .Items.Clear()
                    For Each dr As DataRow In dt_Cnn.Rows
                        .Items.Add(New cbValDr(CType(dr(strColumnDescription), String), CType(dr(strColumnDescription), String), dr))
                    Next
                    If .Items.Count > 0 Then .SelectedIndex = 0
                    If .Items.Count > 1 Then .DroppedDown = True
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    Private Sub cb_Address_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Address.SelectedIndexChanged
        Try

            ' Clears all mapped edit boxes first, so deselecting an address leaves them empty.
            TbEditClear()

            Dim cb As ComboBox = CType(sender, ComboBox)
            If cb.SelectedIndex = -1 Then Return
            If cb_AddressMode.SelectedIndex = -1 Then Return
            Dim item_AddressMode As cbValInt = CType(cb_AddressMode.SelectedItem, cbValInt)

            If IsNothing(_dtEdt) Then _dtEdt = clsGlobal.GetDataTableEdt(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileEdt))

            Dim item_Address As cbValDr = CType(cb.SelectedItem, cbValDr)

            ' Each mapping row fills tbe_<name> from the internal (column 1) or external (column
            ' 2) template, replacing [Column] placeholders with the address values, ignoring case.
            ' Example: "[Zip] [City]" with Zip 12345 and City Town gives "12345 Town". An empty
            ' template leaves the box empty.
            For Each drEdt As DataRow In _dtEdt.Rows
                Dim strName As String = String.Format("tbe_{0}", drEdt(0).ToString())
                Dim strValue As String = ""
                If item_AddressMode.Value = 0 Then
                    strValue = drEdt(1).ToString()
                Else
                    strValue = drEdt(2).ToString()
                End If
                If strValue.Length > 0 Then
                    Try
                        ' Searches only the form's direct child controls by name. When none is
                        ' found, ctl is Nothing and the resulting error is reported for this row
                        ' only.
                        Dim ctl As Control = Me.Controls(strName)
                        For Each col As DataColumn In item_Address.DRow.Table.Columns
                            Dim strColName As String = String.Format("[{0}]", col.ColumnName)
                            Dim strColValue As String = item_Address.DRow(col.ColumnName).ToString()
                            If strValue.IndexOf(strColName, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                strValue = Replace(strValue, strColName, strColValue, 1, -1, 1)
                            End If
                        Next

                        ' Templates starting with IIf( are evaluated after substitution, so a box
                        ' can depend on address values.
                        If strValue.StartsWith("IIf(", StringComparison.CurrentCultureIgnoreCase) Then
                            ctl.Text = clsGlobal.Eval(strValue)
                        Else
                            ctl.Text = strValue
                        End If

                    Catch ex As Exception
                        MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
                    End Try
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Empties every edit box listed in the mapping table, loading the table on first use; a
    ''' missing control is reported and the rest are still cleared.
    ''' </summary>
    Private Sub TbEditClear()
        Try
            If IsNothing(_dtEdt) Then _dtEdt = clsGlobal.GetDataTableEdt(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileEdt))
            For Each drEdt As DataRow In _dtEdt.Rows
                Dim strName As String = String.Format("tbe_{0}", drEdt(0).ToString())
                Dim strValue As String = ""
                Try
                    Dim ctl As Control = Me.Controls(strName)
                    ctl.Text = strValue
                Catch ex As Exception
                    MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
                End Try
            Next
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_Xml_Click(sender As Object, e As EventArgs) Handles btn_Xml.Click
        Try
            ' Opens the XML with the program registered for its file type.
            Dim PrcOpen As New Process
            With PrcOpen
                .StartInfo.FileName = _xmlFile
                .StartInfo.UseShellExecute = True
                .Start()
                .Dispose()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_Names_Click(sender As Object, e As EventArgs) Handles btn_Names.Click
        Try

            ' Writes every placeholder name a template can use, grouped by source (dialog, ncdata,
            ' internal and external contact, uid), to CamExportNames.txt in the application folder
            ' and opens it. The prefixes match those WordOpen, ExcelOpen and the HTML filling
            ' understand.
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("dialog")
            sb.AppendLine()
            Dim lst_Dialog As List(Of String) = clsGlobal.GetLstDialog()
            For Each strDialog In lst_Dialog
                sb.AppendLine(String.Format("dialog_{0}", strDialog))
            Next
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("ncdata")
            sb.AppendLine()
            Dim ds As New DataSet
            ds.ReadXml(_xmlFile)
            ds.AcceptChanges()

            Dim dtNcData As DataTable = ds.Tables("ncdata")
            For Each col As DataColumn In dtNcData.Columns
                sb.AppendLine(String.Format("ncdata_{0}", col.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("contact internal")
            sb.AppendLine()
            Dim dtAddress As DataTable = clsGlobal.GetDataTableSchemaAddressList()
            For Each col As DataColumn In dtAddress.Columns
                sb.AppendLine(String.Format("contact_{0}", col.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("contact external")
            sb.AppendLine()
            Dim dtCnn As DataTable = clsGlobal.GetDataTableSchemaCnn(clsGlobal.Settings.CnnDataSource, clsGlobal.Settings.CnnInitialCatalog, clsGlobal.Settings.CnnUserId, clsGlobal.Settings.CnnPassword)
            For Each col As DataColumn In dtCnn.Columns
                sb.AppendLine(String.Format("contact_{0}", col.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine("uid")
            sb.AppendLine()

            Dim dtUid As DataTable = clsGlobal.GetDataTableSchemaUid()
            For Each col As DataColumn In dtUid.Columns
                sb.AppendLine(String.Format("uid_{0}", col.ColumnName))
            Next

            sb.AppendLine()
            sb.AppendLine()
            sb.AppendLine()

            Dim strFile As String = IO.Path.Combine(EvteVik.EvteVik.AppDir(), "CamExportNames.txt")
            ' The StreamWriter replaces any earlier list in the file rather than appending to it.
            Dim sw As New IO.StreamWriter(strFile)
            sw.Write(sb.ToString())
            sw.Close()

            Dim PrcOpen As New Process
            With PrcOpen
                .StartInfo.FileName = strFile
                .StartInfo.UseShellExecute = True
                .Start()
                .Dispose()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub cb_Uid_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Uid.SelectedIndexChanged
        Try
            Dim cb As ComboBox = CType(sender, ComboBox)
            If cb.SelectedIndex = -1 Then Return
            Dim item As cbValDr = CType(cb.SelectedItem, cbValDr)
            ' Choosing a user selects that user's garage, and a garage not in the list clears the
            ' garage selection.
            cb_Garage.SelectedIndex = FindByValue(cb_Garage, item.DRow("Garage"))

            cb = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub cb_AddressMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_AddressMode.SelectedIndexChanged
        Try
            ' Search results depend on the mode, so the search text and address list are cleared.
            ' Resetting the address index also clears the edit boxes through its handler.
            tb_Search.Text = ""
            cb_Address.SelectedIndex = -1
            cb_Address.Items.Clear()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub btn_TplFile_Click(sender As Object, e As EventArgs) Handles btn_TplFile.Click
        Try
            ' Opens the template editor on the same template file and folder; the lists are
            ' rebuilt only after OK.
            Dim dlg As New PluginExePriteRenExcel.dlgTpl(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.FileTpl), EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.DirTpl), False)
            Dim res As DialogResult = dlg.ShowDialog(Me)
            If res = Windows.Forms.DialogResult.OK Then
                DataRefresh()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the template's Conditions expression against the first ncdata row. True, including
    ''' when there are no conditions, enables OK and clears the red marking. False or an error
    ''' disables OK, colours the box and sets the tooltip.
    ''' </summary>
    Private Function CheckConditions() As Boolean
        Try
            If cb_Tpl.SelectedIndex = -1 Then Return False
            Dim itemTpl = CType(cb_Tpl.SelectedItem, cbValDr)

            Dim strConditionsXls As String = itemTpl.DRow("Conditions").ToString().Trim()
            Dim strConditionsToolTip As String = itemTpl.DRow("ConditionsToolTip").ToString().Trim()
            Dim strExpression = strConditionsXls
            Dim strToolTip As String = strConditionsXls

            If strConditionsXls.Length > 0 Then
                If _dsLayCols Is Nothing Then
                    _dsLayCols = New DataSet
                    Dim strLayColsFile As String = EvteVik.EvteVik.GetFileLayCols()
                    If IO.File.Exists(strLayColsFile) Then
                        _dsLayCols.ReadXml(strLayColsFile)
                        _dsLayCols.AcceptChanges()
                    End If
                End If
                Dim dtLayCols As DataTable = _dsLayCols.Tables("LayCol")

                If _dsXml Is Nothing Then
                    _dsXml = New DataSet
                    _dsXml.ReadXml(_xmlFile)
                    _dsXml.AcceptChanges()
                End If

                ' Each $(Column) placeholder is replaced by the row value in the expression and by
                ' "[Caption] value" in the tooltip, with the caption taken from LayCol for that
                ' key. Example: "'$(Mat)' = 'A'" with Mat = B and caption Material gives the
                ' expression "'B' = 'A'" and the tooltip "[Material] 'B' = 'A'".
                Dim myMatches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(strConditionsXls, "\$\(.*?\)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                For Each myMatch As System.Text.RegularExpressions.Match In myMatches
                    Dim strFind As String = myMatch.Value
                    Dim strNcData As String = strFind.Replace("$(", "").Replace(")", "")
                    Dim strNcDataValue As String = String.Empty
                    Dim strNcDataCaption As String = String.Empty
                    If _dsXml.Tables("ncdata").Rows.Count > 0 Then
                        If _dsXml.Tables("ncdata").Columns.Contains(strNcData) Then
                            strNcDataValue = _dsXml.Tables("ncdata").Rows(0)(strNcData).ToString()
                        End If
                    End If
                    Dim drLayCol As DataRow() = If(dtLayCols Is Nothing, New DataRow() {}, dtLayCols.Select(String.Format("Key='{0}'", strNcData)))
                    If drLayCol.Count > 0 AndAlso drLayCol(0) IsNot Nothing Then
                        strNcDataCaption = drLayCol(0)("Caption").ToString()
                    End If
                    strExpression = MelneNor.Text.Vb6Replace(strExpression, strFind, strNcDataValue, 1, -1, System.StringComparison.CurrentCulture)
                    ' Quoted placeholders are handled first so the caption lands before the
                    ' opening quote; the second pass handles unquoted ones.
                    strToolTip = MelneNor.Text.Vb6Replace(strToolTip, "'" & strFind, "[" & strNcDataCaption & "] '" & strNcDataValue, 1, -1, System.StringComparison.CurrentCulture)
                    strToolTip = MelneNor.Text.Vb6Replace(strToolTip, strFind, "[" & strNcDataCaption & "] " & strNcDataValue, 1, -1, System.StringComparison.CurrentCulture)
                Next
                Dim tempTable As New DataTable
                ' DataTable.Compute evaluates the text as a DataColumn expression, and an invalid
                ' one raises, so its message ends up in the tooltip through the Catch.
                Dim checkCondition As Boolean = tempTable.Compute(strExpression, "")
                If Not checkCondition Then
                    ' A configured ConditionsToolTip takes priority over the generated one.
                    If strConditionsToolTip.Length = 0 Then strConditionsToolTip = strToolTip
                    _ToolTip.SetToolTip(cb_Tpl, strConditionsToolTip)
                    cb_Tpl.BackColor = Color.Tomato
                    OK_Button.Enabled = False
                    Return False
                End If
            End If

            _ToolTip.SetToolTip(cb_Tpl, "")
            cb_Tpl.BackColor = SystemColors.Window
            OK_Button.Enabled = True

            Return True
        Catch ex As Exception
            _ToolTip.SetToolTip(cb_Tpl, ex.Message)
            cb_Tpl.BackColor = Color.Tomato
            OK_Button.Enabled = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only for external addresses (mode 1): when the Accounts edit box differs from the address's
    ''' accounts column and is not empty, UpdateEmb5 writes the new value back for the row's
    ''' LIEFERER_KEY. A missing selection, mapping row or column ends it quietly.
    ''' </summary>
    Private Sub Emb5AccountsUpdate()
        Try
            If cb_AddressMode.SelectedIndex = -1 Then Return
            Dim itemAddressMode As cbValInt = CType(cb_AddressMode.SelectedItem, cbValInt)
            If itemAddressMode.Value <> 1 Then Return
            If cb_Address.SelectedIndex = -1 Then Return
            Dim item_Address As cbValDr = CType(cb_Address.SelectedItem, cbValDr)
            ' Rows.Find searches the mapping table's primary key for the Accounts row.
            Dim dr As DataRow = _dtEdt.Rows.Find("Accounts")
            If dr Is Nothing Then Return
            Dim tbeName As String = String.Format("tbe_{0}", dr(0).ToString())
            Dim strValue As String = dr(2).ToString()
            ' Column 2 holds the external template, for example "[Acct]", and trimming the
            ' brackets gives the column name Acct.
            Dim strFiledName As String = strValue.Trim(New Char() {"["c, "]"c})
            If tbeName.Length = 0 OrElse strValue.Length = 0 Then Return
            If Not item_Address.DRow.Table.Columns.Contains(strFiledName) Then Return

            Dim intKey As Integer = CType(item_Address.DRow("LIEFERER_KEY"), Integer)
            Dim strAccountOld As String = item_Address.DRow(strFiledName).ToString().Trim()
            Dim strAccountNew As String = Me.Controls(tbeName).Text.Trim()
            ' Compared exactly after trimming; an emptied box never clears the stored value.
            If Not strAccountOld.Equals(strAccountNew) AndAlso strAccountNew.Length > 0 Then

                clsGlobal.UpdateEmb5(clsGlobal.Settings.CnnDataSource, clsGlobal.Settings.CnnInitialCatalog, clsGlobal.Settings.CnnUserId, clsGlobal.Settings.CnnPassword, intKey, strFiledName, strAccountNew)
            End If
            Return
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

End Class
