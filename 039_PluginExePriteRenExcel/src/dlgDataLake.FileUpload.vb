' Uploads the checked NC files of the dialog to a data lake target, which is either a local or
' network folder or an https blob container, and writes a JSON and/or XML description beside each
' file. DataLakeRun first shows a summary of three header values and the To and Cc recipients from
' _dtOutlook, lets the user cancel, and calls UpdateNcData when a value is missing or flagged. For
' each distinct file name it copies or uploads the selected files and builds an export DataSet
' from the first _dtD row plus optional PDF extraction and number tables. GetDsJson then renames
' or drops columns and attaches recipient emails. Finally the upload history kept in Memo05 is
' merged and saved through DataUpdate, and a mail built from a template is handed to OutlookRun.
Option Explicit On
Option Strict Off

Imports System.Collections.Generic
Imports System.Data.Common
Imports System.IO
Imports System.Text

Imports Infragistics.Win.UltraWinTree
Imports System.Web

Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win

Imports Azure.Storage.Blobs
Imports System.Security
Imports Redemption

Imports MelneNorResources
Imports MelneNorSettings
Imports GalbeVex

Imports EvteVik

Imports Newtonsoft.Json
Imports PluginCtlPriteRenNumbers.clsDsPriteRenNumbers3
Imports ElraBex.LorvotroPdfExtraction

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a copy of ds shaped for export. The copy gets sEmails minus any address found in an
    ''' Adresstext of NcData, has its columns renamed or removed per the chooser table, and gains a
    ''' new Emails column. sEmails is ByRef, so the caller's string is narrowed too. DataLakeRun
    ''' reuses one sEmails for every file of a file-name group, so an address removed for one file
    ''' stays removed for the next. Requires a table named NcData; only the copy is edited.
    ''' </summary>
    Private Function GetDsJson(ByRef ds As DataSet, ByRef dsDsDataLakeColChooser As clsDsDataLakeColChooser, ByRef sEmails As String) As DataSet

        Dim ret As DataSet = ds.Copy

        ' An empty sEmails skips the filtering, and then no row receives an Emails value below.
        If sEmails.Length > 0 Then

            ' Case-insensitive sets, so differently cased spellings of one address count as the
            ' same.
            Dim hsOut As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
            Dim hsCamman As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
            ' Split keeps empty entries, e.g. 'a@x;;b@x' puts an empty string into the set
            ' alongside the two addresses.
            hsOut.UnionWith(sEmails.Split(";").ToHashSet)

            For Each row As DataRow In ret.Tables("NcData").Rows
                Dim sAdresstext As String = row("Adresstext").ToString.Trim
                If sAdresstext.Length > 0 Then
                    ' hsCamman accumulates over all rows, so each row subtracts every address
                    ' collected so far, not only its own.
                    hsCamman.UnionWith(clsGlobal.GetAllEMails(sAdresstext))
                    If hsCamman.Count > 0 Then
                        ' Example: sEmails 'a@x;b@x' with an Adresstext containing 'A@X' leaves
                        ' hsOut {b@x}, so sEmails becomes 'b@x'; once all are removed sEmails
                        ' becomes empty.
                        hsOut.ExceptWith(hsCamman)
                        If hsOut.Count = 0 Then
                            sEmails = String.Empty
                        Else
                            sEmails = String.Join(";", hsOut.ToArray)
                        End If
                    End If
                End If
            Next
        End If

        Dim ColumnName As String = String.Empty
        Dim DataLakeName As String = String.Empty

        ' Each chooser row maps a source column Key to a DataLakeName: an empty DataLakeName drops
        ' the column, a non-empty one renames it, and keys not present in NcData are ignored.
        For Each rowChooser As DataRow In dsDsDataLakeColChooser.Tables(0).Rows
            ColumnName = rowChooser("Key").ToString.Trim
            DataLakeName = rowChooser("DataLakeName").ToString.Trim
            If ret.Tables("NcData").Columns.Contains(ColumnName) Then
                If DataLakeName.Length = 0 Then
                    ret.Tables("NcData").Columns.Remove(ret.Tables("NcData").Columns(ColumnName))
                Else
                    ' Renaming to a name already used by another column throws, and the exception
                    ' reaches the per-file handler in DataLakeRun.
                    ret.Tables("NcData").Columns(ColumnName).ColumnName = DataLakeName
                End If
            End If
        Next

        ' The Emails column is added even when sEmails is empty, so exported files always carry
        ' it, holding DBNull in that case.
        ret.Tables("NcData").Columns.Add("Emails", GetType(String))
        If sEmails.Length > 0 Then
            For Each row As DataRow In ret.Tables("NcData").Rows
                row("Emails") = sEmails
            Next
            ' AcceptChanges clears the pending edits made by filling Emails.
            ret.AcceptChanges()
        End If

        Return ret

    End Function
    ''' <summary>
    ''' Returns False when the user cancels the summary box or an exception escapes the outer
    ''' handler. Failures of single files are collected in sbError and still lead to True. The first
    ''' three rows of _dtOutlook are read by position as the Adresstext, ElecTranslMode and
    ''' ElecFamily values, while recipients are selected by Status.
    ''' </summary>
    Private Function DataLakeRun() As Boolean
        Try
            Dim rowOutlook As DataRow = Nothing
            Dim sCaption As String = String.Empty
            Dim sColumnName As String = String.Empty
            Dim sText As String = String.Empty
            Dim sValue As String = String.Empty
            Dim bError As Boolean = False
            Dim bOrg_Value As Boolean = False
            Dim iMode As Integer = 0
            Dim sbMsg As StringBuilder = New StringBuilder
            Dim iCaptionLength As Integer = 0

            ' The longest of the three captions sets the padding width, so the values line up in
            ' the summary.
            sColumnName = "Adresstext"
            sText = _dtD.Columns(sColumnName).Caption
            If iCaptionLength < sText.Length Then iCaptionLength = sText.Length

            sColumnName = "ElecTranslMode"
            sText = _dtD.Columns(sColumnName).Caption
            If iCaptionLength < sText.Length Then iCaptionLength = sText.Length

            sColumnName = "ElecFamily"
            sText = _dtD.Columns(sColumnName).Caption
            If iCaptionLength < sText.Length Then iCaptionLength = sText.Length

            ' The extra 8 covers the 7 characters of the <b></b> wrapper added before padding,
            ' leaving at least one dot. E.g. a longest caption of 14 gives 22, so a 9-character
            ' caption becomes 16 characters of markup plus 6 dots.
            iCaptionLength += 8

            ' The message is built as tagged text for clsGlobal.MyMsgBox, using h1 and h2
            ' headings, b, s and the c4 and c5 tags.
            sbMsg.AppendLine(String.Format("<h1>{0}</h1>", "CAMMAN"))
            sColumnName = "Adresstext"
            sText = HttpUtility.HtmlEncode(_dtD.Columns(sColumnName).Caption)
            sText = "<b>" & sText & "</b>"
            sText = sText.PadRight(iCaptionLength, ".")
            sValue = String.Empty
            ' A row with errors marks a flagged value. The error text on Org_Value is read with
            ' Val as a mode number, giving 0 for non-numeric text.
            If _dtOutlook.Rows.Count >= 1 Then
                sValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(0)("Value").ToString.Trim)

                bOrg_Value = _dtOutlook.Rows(0).HasErrors
                iMode = Val(_dtOutlook.Rows(0).GetColumnError("Org_Value").ToString)
            End If
            ' A missing value is shown as '?' in c4. A flagged one is shown in c4 for mode 1 or 3
            ' and in c5 for mode 2. Both cases set bError, which switches the box to a question
            ' and later triggers UpdateNcData.
            If sValue.Length = 0 Then
                bError = True
                sbMsg.AppendLine(String.Format("{0} = <c4>'?'</c4>", sText))
            ElseIf bOrg_Value Then
                bError = True
                If iMode = 1 Or iMode = 3 Then
                    sbMsg.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", sText, sValue))
                ElseIf iMode = 2 Then
                    sbMsg.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", sText, sValue))
                End If
            Else
                sbMsg.AppendLine(String.Format("{0} =  '{1}'", sText, sValue))
            End If

            ' Same pattern for ElecTranslMode from row 1. With fewer than two rows, sValue stays
            ' empty, so the '?' branch wins even though bOrg_Value and iMode still hold row 0's
            ' values.
            sColumnName = "ElecTranslMode"
            sText = HttpUtility.HtmlEncode(_dtD.Columns(sColumnName).Caption)
            sText = "<b>" & sText & "</b>"
            sText = sText.PadRight(iCaptionLength, ".")
            sValue = String.Empty
            If _dtOutlook.Rows.Count >= 2 Then
                sValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(1)("Value").ToString.Trim)
                bOrg_Value = _dtOutlook.Rows(1).HasErrors
                iMode = Val(_dtOutlook.Rows(1).GetColumnError("Org_Value").ToString)
            End If
            If sValue.Length = 0 Then
                bError = True
                sbMsg.AppendLine(String.Format("{0} = <c4>'?'</c4>", sText))
            ElseIf bOrg_Value Then
                bError = True
                If iMode = 1 Or iMode = 3 Then
                    sbMsg.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", sText, sValue))
                ElseIf iMode = 2 Then
                    sbMsg.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", sText, sValue))
                End If
            Else
                sbMsg.AppendLine(String.Format("{0} =  '{1}'", sText, sValue))
            End If

            ' Same pattern for ElecFamily from row 2.
            sColumnName = "ElecFamily"
            sText = HttpUtility.HtmlEncode(_dtD.Columns(sColumnName).Caption)
            sText = "<b>" & sText & "</b>"
            sText = sText.PadRight(iCaptionLength, ".")
            sValue = String.Empty
            If _dtOutlook.Rows.Count >= 3 Then
                sValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(2)("Value").ToString.Trim)
                bOrg_Value = _dtOutlook.Rows(2).HasErrors
                iMode = Val(_dtOutlook.Rows(2).GetColumnError("Org_Value").ToString)
            End If
            If sValue.Length = 0 Then
                bError = True
                sbMsg.AppendLine(String.Format("{0} = <c4>'?'</c4>", sText))
            ElseIf bOrg_Value Then
                bError = True
                If iMode = 1 Or iMode = 3 Then
                    sbMsg.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", sText, sValue))
                ElseIf iMode = 2 Then
                    sbMsg.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", sText, sValue))
                End If
            Else
                sbMsg.AppendLine(String.Format("{0} =  '{1}'", sText, sValue))
            End If
            sbMsg.AppendLine()

            sbMsg.AppendLine(String.Format("<h1>{0}</h1>", "Email"))
            sbMsg.AppendLine(String.Format("<h2>{0}</h2>", "To:"))
            ' Status 1 rows are To recipients and Status 2 rows Cc. An Org_Rdo_Count of 0 shows
            ' the address struck through in c4, and such addresses are also left out of the emails
            ' written to the export.
            For Each row As DataRow In _dtOutlook.Select("Status = 1 AND SMTPAddress <> ''")
                If Val(row("Org_Rdo_Count").ToString) = 0 Then
                    sbMsg.AppendLine(String.Format("<s><c4>{0}</c4></s>", row("SMTPAddress").ToString))
                Else
                    sbMsg.AppendLine(String.Format("{0}", row("SMTPAddress").ToString))
                End If
            Next

            sbMsg.AppendLine(String.Format("<h2>{0}</h2>", "Cc:"))
            For Each row As DataRow In _dtOutlook.Select("Status = 2 AND SMTPAddress <> ''")
                If Val(row("Org_Rdo_Count").ToString) = 0 Then
                    sbMsg.AppendLine(String.Format("<s><c4>{0}</c4></s>", row("SMTPAddress").ToString))
                Else
                    sbMsg.AppendLine(String.Format("{0}", row("SMTPAddress").ToString))
                End If
            Next

            Dim oMsgBoxStyle As MsgBoxStyle
            ' bError only changes the caption and icon; both variants offer OK and Cancel.
            If bError Then
                sCaption = "CAMMAN Daten aktualisieren?"
                oMsgBoxStyle = MsgBoxStyle.Question Or MsgBoxStyle.OkCancel
            Else
                sCaption = "CAMMAN Daten"
                oMsgBoxStyle = MsgBoxStyle.Information Or MsgBoxStyle.OkCancel
            End If
            Dim ret As DialogResult = clsGlobal.MyMsgBox(Me, sbMsg.ToString, oMsgBoxStyle, sCaption)
            If ret = Windows.Forms.DialogResult.Cancel Then
                Return False
            End If

            ' UpdateNcData runs only after OK and only when a value was missing or flagged, before
            ' any file is copied.
            If bError Then
                UpdateNcData()
            End If

            Dim bIsHttp As Boolean = False
            Dim oBlobUriBuilder As BlobUriBuilder = Nothing
            Dim oBlobContainerClient As BlobContainerClient = Nothing

            ' _DataLakeDir decides the target: an https URL is treated as a blob container, and
            ' anything else as a directory that is created when it does not exist.
            If _DataLakeDir.Length > 0 AndAlso Not _DataLakeDir.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) AndAlso Not Directory.Exists(_DataLakeDir) Then
                Directory.CreateDirectory(_DataLakeDir)
            ElseIf _DataLakeDir.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) Then
                bIsHttp = True

                Dim oUri As New Uri(_DataLakeDir)
                oBlobUriBuilder = New BlobUriBuilder(oUri)
                ' BlobUriBuilder takes the container name from the URL path, and a container
                ' client for it is created from the rebuilt URI with default client options.
                oBlobContainerClient = New BlobServiceClient(oBlobUriBuilder.ToUri(), CType(Nothing, BlobClientOptions)).GetBlobContainerClient(oBlobUriBuilder.BlobContainerName)
            End If

            ' Copies the tree state into the Checked column; a file counts only when its node is
            ' checked and its Tag is 4.
            For Each rowDL As DataRow In _DsDataLakeUt.Tables("NcFile").Rows
                Dim sKey As String = rowDL("FullFile").ToString
                Dim oNode As UltraTreeNode = UltraTree1.GetNodeByKey(sKey)
                If oNode.CheckedState = CheckState.Checked AndAlso Val(oNode.Tag) = 4 Then
                    rowDL("Checked") = True
                Else
                    rowDL("Checked") = False
                End If
            Next
            ' AcceptChanges keeps the Checked edits from remaining as pending row changes in
            ' _DsDataLakeUt.
            _DsDataLakeUt.Tables("NcFile").AcceptChanges()

            Dim sbError As StringBuilder = New StringBuilder

            ' Distinct Filename values. Several NcFile rows can share a Filename, and each group
            ' is handled once, with its Memo05 saved through DataUpdate under that Filename.
            Dim dtFiles As DataTable = _DsDataLakeUt.Tables("NcFile").DefaultView.ToTable(True, "Filename")
            For Each rowDL As DataRow In dtFiles.Rows
                Dim sFilename As String = rowDL("Filename")

                ' The column chooser file is reloaded for each group.
                Dim dsDsDataLakeColChooser As clsDsDataLakeColChooser = New clsDsDataLakeColChooser
                dsDsDataLakeColChooser.DataLoad(_DataLakeColChooserFile)

                Dim hsEmails As HashSet(Of String) = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                Dim sEmails As String = String.Empty

                ' Only recipients with a positive Org_Rdo_Count go into the export, matching the
                ' addresses not struck through in the summary. Duplicates collapse
                ' case-insensitively.
                For Each rowOut As DataRow In _dtOutlook.Select("Status > 0 AND SMTPAddress <> '' AND Org_Rdo_Count > 0")
                    hsEmails.Add(rowOut.Item("SMTPAddress").ToString)
                Next
                If hsEmails.Count > 0 Then
                    sEmails = String.Join(";", hsEmails.ToArray)
                End If

                ' Upload candidates are checked rows of this Filename with Status 0 or 2, and
                ' quotes in the name are doubled for the Select filter. A group with no candidates
                ' is skipped entirely, including the Memo05 update and the mail.
                Dim rowsUpload As DataRow() = _DsDataLakeUt.Tables("NcFile").Select(String.Format("Filename = '{0}' AND ((Checked = True AND Status = 0) OR (Checked = True AND Status = 2))", sFilename.Replace("'", "''")))
                If rowsUpload.Count > 0 Then
                    ' Every group uses the first _dtD row as the NC record, so all files share the
                    ' same header data.
                    Dim rowNcData As DataRow = _dtD.Rows(0)
                    Dim sMemo05 As String = rowNcData("Memo05").ToString

                    Dim dsDlNew As clsDsDataLake = New clsDsDataLake()

                    ' Upload and adjust local frmUniversalDataLakeUt Dataset DataLakeData
                    If sMemo05.Length > 0 Then
                        ' The existing upload history is decoded from Memo05 and copied into
                        ' dsDlNew, so new upload rows are added to it rather than replacing it.
                        Dim dsDL As clsDsDataLake = DsDataLakeFromMemo05(sMemo05)

                        If Not DsIsEmpty(dsDL) Then
                            dsDlNew.Tables("NcFile").Merge(dsDL.Tables("NcFile"), False)
                            dsDlNew.AcceptChanges()
                        End If
                    End If

                    ' dsUploadDL collects only the files delivered successfully in this group. It
                    ' drives both the Memo05 merge and the mail list.
                    Dim dsUploadDL As clsDsDataLake = New clsDsDataLake
                    For Each rowUploadDL As DataRow In rowsUpload
                        Dim sFilenameUpload As String = rowUploadDL("FullFile").ToString

                        ' Each file has its own Try, so one failing file is logged and the others
                        ' still proceed.
                        Try

                            Dim sFilenameAusgemessene As String = Path.GetFileName(sFilenameUpload)

                            Dim sExportFilename As String = rowUploadDL("ExportFilename").ToString
                            ' Path local
                            Dim sLocalFile As String = Path.Combine(_DataLakeDir, sExportFilename)
                            ' The .xml and .json names extend the full export name, e.g. 'A.pdf'
                            ' gives 'A.pdf.json'.
                            Dim sLocalFileNameXml As String = Path.Combine(_DataLakeDir, sExportFilename & ".xml")
                            Dim sLocalFileNameJson As String = Path.Combine(_DataLakeDir, sExportFilename & ".json")

                            ' The UniqueID derived from the file name against _HsUniqueID is
                            ' written into Memo01 of the exported NC row.
                            Dim sUniqueID As String = GetUniqueIDFromFilename(sFilenameAusgemessene, _HsUniqueID)

                            Dim sbErrorLog As StringBuilder = New StringBuilder
                            Dim dtPDFExtraction As DataTable = Nothing

                            ' PDF checks run only when extraction mode is on, bit 2 of
                            ' _DataLakeInfoFileContentFormat is set and the file ends in .pdf. Any
                            ' logged error blocks the upload of that file but not of the others.
                            If clsPdf._PdfExtractionMode AndAlso
                                (_DataLakeInfoFileContentFormat And 2) = 2 AndAlso
                                sFilenameUpload.EndsWith(".pdf", StringComparison.CurrentCultureIgnoreCase) Then
                                Dim dic As Dictionary(Of String, String) = New Dictionary(Of String, String)
                                Dim sValueUniqueID As String = String.Empty

                                ' Each extracted parameter becomes one column of a single-row
                                ' table named PDF, which is later added to the export.
                                dic = GetPdfParameterDictionary(sFilenameUpload, 1, _PdfExtractionFile)

                                dtPDFExtraction = New DataTable("PDF")
                                For Each item As KeyValuePair(Of String, String) In dic
                                    dtPDFExtraction.Columns.Add(item.Key)
                                Next
                                Dim rowPDF As DataRow = dtPDFExtraction.NewRow
                                For Each item As KeyValuePair(Of String, String) In dic
                                    rowPDF(item.Key) = item.Value
                                Next
                                dtPDFExtraction.Rows.Add(rowPDF)
                                dtPDFExtraction.AcceptChanges()

                                ' The UniqueID parameter must exist, be non-empty, appear in the
                                ' file path (case-insensitive) and pass GetUniqueIDStatus. Each
                                ' failing check adds its own line, so one file can report two
                                ' errors.
                                Dim sKey As String = "UniqueID"
                                If dic.ContainsKey(sKey) Then
                                    sValueUniqueID = dic(sKey)

                                    If sValueUniqueID.Length = 0 Then
                                        sbErrorLog.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", sFilenameUpload, "UniqueID fehlt in der PDF-Datei!"))
                                    Else
                                        If sFilenameUpload.IndexOf(sValueUniqueID, StringComparison.CurrentCultureIgnoreCase) = -1 Then
                                            sbErrorLog.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", sFilenameUpload, "UniqueID ist nicht im PDF-Dateinamen vorhanden!"))
                                        End If

                                        If Not GetUniqueIDStatus(sValueUniqueID, _HsUniqueID) Then
                                            sbErrorLog.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", sFilenameUpload, "UniqueID ist nicht im den H- und B-Nummern vorhanden!"))
                                        End If
                                    End If
                                Else
                                    sbErrorLog.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", sFilenameUpload, "UniqueID fehlt in der PDF-Datei!"))
                                End If

                            End If

                            ' Only with no logged errors is the file copied, overwriting an
                            ' existing target, or uploaded under the file name of its export name.
                            If sbErrorLog.Length = 0 Then
                                If bIsHttp Then
                                    clsDataLake.UploadFromFile(oBlobContainerClient, sFilenameUpload, Path.GetFileName(sLocalFile))
                                Else
                                    File.Copy(sFilenameUpload, sLocalFile, True)
                                End If

                                Dim dsExportData As DataSet
                                ' The export starts from a clone of _dtD's schema holding the NC
                                ' row's values, so setting Memo01 here leaves _dtD untouched. The
                                ' table is addressed as NcData, the name the clone takes from
                                ' _dtD.
                                dsExportData = New DataSet("Camman")
                                dsExportData.Tables.Add(_dtD.Clone)
                                dsExportData.Tables("NcData").Rows.Add(rowNcData.ItemArray)
                                dsExportData.AcceptChanges()

                                dsExportData.Tables("NcData").Rows(0)("Memo01") = sUniqueID

                                If clsPdf._PdfExtractionMode AndAlso
                                    (_DataLakeInfoFileContentFormat And 2) = 2 AndAlso
                                    dtPDFExtraction IsNot Nothing Then
                                    dsExportData.Tables.Add(dtPDFExtraction.Copy)
                                End If

                                ' Bit 1 of _DataLakeInfoFileContentFormat adds the tables of
                                ' _DsPriteRenNumbers3, reduced to this UniqueID. The work is done
                                ' on a copy, so the shared data set stays intact.
                                If (_DataLakeInfoFileContentFormat And 1) = 1 AndAlso _DsPriteRenNumbers3 IsNot Nothing Then
                                    Dim dsPriteRenNumbers3 As PluginCtlPriteRenNumbers.clsDsPriteRenNumbers3 = CType(_DsPriteRenNumbers3.Copy, PluginCtlPriteRenNumbers.clsDsPriteRenNumbers3)

                                    Dim rowsT1 As DataRow() = dsPriteRenNumbers3.Tables("T1").Select(String.Format("U1='{0}'", sUniqueID))
                                    Dim rowsT2 As DataRow() = dsPriteRenNumbers3.Tables("T2").Select(String.Format("U2='{0}'", sUniqueID))
                                    Dim rowsT3 As DataRow() = dsPriteRenNumbers3.Tables("T3").Select(String.Format("U3='{0}'", sUniqueID))
                                    Dim sUniqueIDFound As String = String.Empty
                                    ' T1 is searched first, then T2, then T3. Without a match
                                    ' every table is cleared; otherwise all T1 rows except the
                                    ' found one are deleted.
                                    If rowsT1.Count > 0 Then
                                        sUniqueIDFound = rowsT1(0)("U1").ToString
                                    ElseIf rowsT2.Count > 0 Then
                                        sUniqueIDFound = rowsT2(0)("U1").ToString
                                    ElseIf rowsT3.Count > 0 Then
                                        sUniqueIDFound = rowsT3(0)("U1").ToString
                                    End If
                                    If sUniqueIDFound.Length = 0 Then
                                        dsPriteRenNumbers3.Clear()
                                    Else
                                        rowsT1 = dsPriteRenNumbers3.Tables("T1").Select(String.Format("U1<>'{0}'", sUniqueIDFound))
                                        For Each rowT1 As DataRow In rowsT1
                                            rowT1.Delete()
                                        Next
                                    End If
                                    ' AcceptChanges removes the deleted rows for good before the
                                    ' tables are copied into the export.
                                    dsPriteRenNumbers3.AcceptChanges()

                                    For Each dt As DataTable In dsPriteRenNumbers3.Tables
                                        dsExportData.Tables.Add(dt.Copy)
                                    Next

                                    ' Relations are rebuilt on the export copies by matching table
                                    ' and column names, then marked Nested, which affects how the
                                    ' DataSet is written as XML.
                                    For Each rel As DataRelation In dsPriteRenNumbers3.Relations
                                        Dim dcP(rel.ParentColumns.Count - 1) As DataColumn
                                        For icol As Integer = 0 To rel.ParentColumns.Count - 1
                                            dcP(icol) = dsExportData.Tables(rel.ParentTable.TableName).Columns(rel.ParentColumns(icol).ColumnName)
                                        Next
                                        Dim dcC(rel.ChildColumns.Count - 1) As DataColumn
                                        For icol As Integer = 0 To rel.ParentColumns.Count - 1
                                            dcC(icol) = dsExportData.Tables(rel.ChildTable.TableName).Columns(rel.ChildColumns(icol).ColumnName)
                                        Next

                                        Dim oRelNested As DataRelation = dsExportData.Relations.Add(rel.RelationName, dcP, dcC)
                                        oRelNested.Nested = True
                                    Next
                                End If

                                dsExportData.AcceptChanges()
                                ' GetDsJson may narrow sEmails for the following files of this
                                ' group.
                                Dim dsExport As DataSet = GetDsJson(dsExportData, dsDsDataLakeColChooser, sEmails)

                                ' Bit 1 of _DataLakeInfoFileFormat writes JSON and bit 2 writes
                                ' XML; with neither set, only the file itself is delivered. Local
                                ' files are written as UTF-8 bytes without a byte order mark.
                                If (_DataLakeInfoFileFormat And 1) = 1 Then
                                    Dim sJson As String = JsonConvert.SerializeObject(dsExport, _DataLakeJsonFormatting)
                                    If bIsHttp Then
                                        ' Upload
                                        clsDataLake.UploadFromStream(oBlobContainerClient, sJson, sLocalFileNameJson)
                                    Else
                                        ' Write
                                        Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(sJson)
                                        File.WriteAllBytes(sLocalFileNameJson, buffer)
                                    End If
                                End If

                                If (_DataLakeInfoFileFormat And 2) = 2 Then
                                    Dim sXml As String = clsDataLake.DsToString(dsExport)
                                    If bIsHttp Then
                                        ' Upload
                                        clsDataLake.UploadFromStream(oBlobContainerClient, sXml, sLocalFileNameXml)
                                    Else
                                        ' Write
                                        Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(sXml)
                                        File.WriteAllBytes(sLocalFileNameXml, buffer)
                                    End If
                                End If

                                ' The upload record holds FullFile, Filename, the current user,
                                ' the local time and Hash, in the column order of NcFile in
                                ' clsDsDataLake.
                                dsUploadDL.Tables("NcFile").Rows.Add(rowUploadDL("FullFile"), rowUploadDL("Filename"), EvteVik.EvteVik.Username,
                                                                  Now,
                                                                  rowUploadDL("Hash")
                                                                  )
                            Else
                                ' The PDF check lines move to the overall error list shown after
                                ' all groups.
                                sbError.AppendLine(sbErrorLog.ToString)
                            End If

                        Catch ex As Exception
                            ' Any copy, upload or serialisation failure for this file lands here
                            ' and keeps the file out of dsUploadDL.
                            sbError.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", sFilenameUpload, ex.Message))
                        End Try
                    Next

                    dsUploadDL.AcceptChanges()
                    ' Merge with preserveChanges False lets incoming rows overwrite history rows
                    ' that have the same primary key, if the table defines one.
                    If Not DsIsEmpty(dsUploadDL) Then
                        dsDlNew.Tables("NcFile").Merge(dsUploadDL.Tables("NcFile"), False)

                        If _dtOutlook IsNot Nothing _
                            AndAlso dsUploadDL.Tables.Contains("T_Outlook") Then
                            For Each rowOutlook In _dtOutlook.Rows
                                ' Empty SMTP addresses are stored as DBNull in T_Outlook.
                                dsDlNew.Tables("T_Outlook").Rows.Add(rowOutlook("ID"), rowOutlook("Status"), IIf(rowOutlook("SmtpAddress").ToString.Trim.Length = 0, DBNull.Value, rowOutlook("SmtpAddress")))
                            Next
                        End If
                        dsDlNew.AcceptChanges()
                    End If


                    ' Memo05 is rewritten only when the encoded history differs from the stored
                    ' text, so a group where nothing changed causes no DataUpdate.
                    Dim sMemo05All As String = DsDataLakeToMemo05(dsDlNew)

                    If sMemo05 <> sMemo05All Then
#Region "Update Memo05"
                        Try
                            ' The store is updated first and the in-memory row only after that
                            ' succeeds, so a failed DataUpdate leaves rowNcData at its old value.
                            ' An empty encoding is stored as DBNull.
                            DataUpdate(sFilename, sMemo05All)

                            If sMemo05All.Length = 0 Then
                                rowNcData("Memo05") = DBNull.Value
                            Else
                                rowNcData("Memo05") = sMemo05All
                            End If
                            rowNcData.AcceptChanges()
                        Catch ex As Exception
                            sbError.AppendLine(String.Format("Error: DataUpdate({0}); {1}", sFilename, ex.Message))
                        End Try
#End Region
                    End If

                    ' Send Email
                    Dim sMemo01 As String = String.Empty
                    Dim sUniqueIDMail As String = String.Empty
                    Dim sFilenameMail As String = String.Empty

                    ' Mail fields come from a copy of _dtD whose Memo01 lists, for each uploaded
                    ' file, the UniqueID, the file name and a blank line.
                    Dim dtOutlook As DataTable = _dtD.Copy
                    Dim sbMemo As New StringBuilder
                    dtOutlook.Rows(0).Item("Memo01") = DBNull.Value

                    ' Only successful uploads are listed. If none succeeded, Memo01 ends up as an
                    ' empty string, yet the mail is still prepared and passed to OutlookRun.
                    For Each rowF As DataRow In dsUploadDL.Tables(0).Rows
                        sMemo01 = rowF("FullFile".ToString)
                        sFilenameMail = Path.GetFileName(sMemo01)
                        sUniqueIDMail = GetUniqueIDFromFilename(sMemo01, _HsUniqueID)

                        sbMemo.AppendLine(sUniqueIDMail)
                        sbMemo.AppendLine(sFilenameMail)
                        sbMemo.AppendLine()
                    Next

                    dtOutlook.Rows(0).Item("Memo01") = sbMemo.ToString

                    ' The body template is Datalake\Datalake01.html under the configured template
                    ' directory. A missing file throws and ends the whole run through the outer
                    ' handler.
                    Dim sTextFilname As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.DirTpl), "Datalake\Datalake01.html")
                    ' The subject comes from the setting DataLakeOutlookSubject, with a default
                    ' when the setting is absent.
                    Dim strSubject As String = CType(clsGlobal.StA("DataLakeOutlookSubject", "Messergebnisse"), String)
                    Dim strBody As String = File.ReadAllText(sTextFilname, Encoding.UTF8)

                    ' For every column, the caption and value replace placeholders named after the
                    ' column in the subject, and placeholders with an ncdata_ prefix in the body.
                    ' The _caption forms are replaced before the plain column name.
                    For Each rowDT As DataRow In dtOutlook.Rows
                        For Each colDT As DataColumn In dtOutlook.Columns
                            strSubject = clsGlobal.TextReplace(strSubject, colDT.ColumnName & "_caption", colDT.Caption)
                            strSubject = clsGlobal.TextReplace(strSubject, colDT.ColumnName, rowDT.Item(colDT.ColumnName).ToString)

                            strBody = clsGlobal.HtmlTextReplace(strBody, "ncdata_" & colDT.ColumnName & "_caption", colDT.Caption)
                            strBody = clsGlobal.HtmlTextReplace(strBody, "ncdata_" & colDT.ColumnName, rowDT.Item(colDT.ColumnName).ToString)
                        Next
                        Dim strAdresstext As String = rowDT.Item("Adresstext").ToString
                        ' ncdata_department is filled with the department derived from Adresstext.
                        Dim strDepartment As String = clsGlobal.GetDepartment(strAdresstext)
                        strBody = clsGlobal.HtmlTextReplace(strBody, "ncdata_department", strDepartment)
                    Next

                    OutlookRun(strSubject, strBody)
                End If
            Next
            ' All collected per-file and DataUpdate errors are shown together once, after every
            ' group, and the method still returns True.
            If sbError.Length > 0 Then
                MsgBox(sbError.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Data Lake")
            End If
            Return True
        Catch ex As Exception
            ' Unexpected errors show the full exception text and return False.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
            Return False
        End Try
    End Function
End Class
