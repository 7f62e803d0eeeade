' Builds a confirmation summary of three NcData fields and the To/Cc recipients held in the
' Outlook table, lets the user confirm or cancel, and optionally updates the NC data. For each
' checked file it then exports a dataset to a data lake folder or Azure blob container as JSON
' and/or XML. For every distinct filename with status 3 rows, it assembles a "Camman" DataSet from
' the single NcData row plus filtered number tables and passes it through the column chooser
' before writing. Exported files are recorded, merged into the record kept in Memo05, and
' persisted through DataUpdate. It finally fills a mail subject and HTML template from the NcData
' row and hands them to OutlookRun, collecting per-file errors for a single message at the end.
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports System.Web
Imports System.Xml.Serialization
Imports Azure.Storage.Blobs
Imports Azure.Storage.Blobs.Specialized
Imports EvteVik
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json
Imports PluginCtlPriteRenNumbers

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

#Disable Warning IDE0044 ' Add readonly modifier
#Enable Warning IDE0044 ' Add readonly modifier
#Enable Warning IDE0044 ' Add readonly modifier

    ''' <summary>
    ''' Returns False when the user cancels or an unexpected exception escapes, and True otherwise,
    ''' even if individual exports failed, since those are only reported. Reads row 0 of _dtD and
    ''' expects rows 0, 1 and 2 of _dtOutlook to describe Adresstext, ElecTranslMode and ElecFamily
    ''' in that order.
    ''' </summary>
    Private Function DataLakeRun2() As Boolean

        Try
            Dim R1 As DataRow = Nothing
            Dim MsgBoxTitle As String = String.Empty  ' initialisieren sonst gibts compilerfehler
            Dim dbCol As String = String.Empty
            Dim dbCaption As String = String.Empty
            Dim OlValue As String = String.Empty
            Dim Update As Boolean = False   ' Adresstext="?" oder Adresstext is different then SmtpAddress
            Dim OlHasErrors As Boolean = False           ' auswerten
            Dim OlState As Integer = 0      ' 0=undefined; 1=exists; 2=email <> Adresstext.email; 3=2+rdocount=0
            Dim msgHtml As New StringBuilder
            Dim pad As Integer = 0

            ' The pad width is the longest of the three captions plus 8, so the dotted labels line
            ' up; captions of 10, 14 and 12 characters give pad = 22.
            dbCol = "Adresstext"
            dbCaption = _dtD.Columns(dbCol).Caption
            If pad < dbCaption.Length Then pad = dbCaption.Length

            dbCol = "ElecTranslMode"   ' Verkehrsart
            dbCaption = _dtD.Columns(dbCol).Caption
            If pad < dbCaption.Length Then pad = dbCaption.Length

            dbCol = "ElecFamily"    ' Verkehrsfamilie
            dbCaption = _dtD.Columns(dbCol).Caption
            If pad < dbCaption.Length Then pad = dbCaption.Length

            pad += 8

            msgHtml.AppendLine(String.Format("<h1>{0}</h1>", "CAMMAN"))

            dbCol = "Adresstext"
            ' Padding applies to the string after it is wrapped in <b></b>, which adds 7
            ' characters; a 14-character caption becomes 21 characters and gets one dot to reach
            ' 22.
            dbCaption = ("<b>" & HttpUtility.HtmlEncode(_dtD.Columns(dbCol).Caption) & "</b>").PadRight(pad, "."c)
            OlValue = String.Empty
            ' The field state comes from the column error text of Org_Value; Val turns an empty or
            ' non-numeric error text into 0.
            If _dtOutlook.Rows.Count >= 1 Then
                OlValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(0).Item("Value").ToString.Trim)
                OlHasErrors = _dtOutlook.Rows(0).HasErrors
                OlState = CInt(Val(_dtOutlook.Rows(0).GetColumnError("Org_Value").ToString))
            End If
            ' An empty value shows '?' in c4 and forces Update. A row with errors forces Update
            ' and is coloured c4 for state 1 or 3 and c5 for state 2; with any other state no line
            ' is written for the field. Rows without errors are shown plain.
            If OlValue.Length = 0 Then
                Update = True
                msgHtml.AppendLine(String.Format("{0} = <c4>'?'</c4>", dbCaption))
            ElseIf OlHasErrors = True Then
                Update = True
                If OlState = 1 Or OlState = 3 Then
                    msgHtml.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", dbCaption, OlValue))
                ElseIf OlState = 2 Then
                    msgHtml.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", dbCaption, OlValue))
                End If
            Else
                msgHtml.AppendLine(String.Format("{0} =  '{1}'", dbCaption, OlValue))
            End If

            ' Same evaluation for row 1; with fewer than two Outlook rows OlValue stays empty, so
            ' the field shows '?' and Update is set.
            dbCol = "ElecTranslMode"   ' Verkehrsart
            dbCaption = ("<b>" & HttpUtility.HtmlEncode(_dtD.Columns(dbCol).Caption) & "</b>").PadRight(pad, "."c)
            OlValue = String.Empty
            If _dtOutlook.Rows.Count >= 2 Then
                OlValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(1).Item("Value").ToString.Trim)
                OlHasErrors = _dtOutlook.Rows(1).HasErrors
                OlState = CInt(Val(_dtOutlook.Rows(1).GetColumnError("Org_Value").ToString))
            End If
            If OlValue.Length = 0 Then
                Update = True
                msgHtml.AppendLine(String.Format("{0} = <c4>'?'</c4>", dbCaption))
            ElseIf OlHasErrors = True Then
                Update = True
                If OlState = 1 Or OlState = 3 Then
                    msgHtml.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", dbCaption, OlValue))
                ElseIf OlState = 2 Then
                    msgHtml.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", dbCaption, OlValue))
                End If
            Else
                msgHtml.AppendLine(String.Format("{0} =  '{1}'", dbCaption, OlValue))
            End If

            ' Same evaluation for row 2, the third field.
            dbCol = "ElecFamily"    ' Verkehrsfamilie
            dbCaption = ("<b>" & HttpUtility.HtmlEncode(_dtD.Columns(dbCol).Caption) & "</b>").PadRight(pad, "."c)
            OlValue = String.Empty
            If _dtOutlook.Rows.Count >= 3 Then
                OlValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(2).Item("Value").ToString.Trim)
                OlHasErrors = _dtOutlook.Rows(2).HasErrors
                OlState = CInt(Val(_dtOutlook.Rows(2).GetColumnError("Org_Value").ToString))
            End If
            If OlValue.Length = 0 Then
                Update = True
                msgHtml.AppendLine(String.Format("{0} = <c4>'?'</c4>", dbCaption))
            ElseIf OlHasErrors = True Then
                Update = True
                If OlState = 1 Or OlState = 3 Then
                    msgHtml.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", dbCaption, OlValue))
                ElseIf OlState = 2 Then
                    msgHtml.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", dbCaption, OlValue))
                End If
            Else
                msgHtml.AppendLine(String.Format("{0} =  '{1}'", dbCaption, OlValue))
            End If

            msgHtml.AppendLine()

            msgHtml.AppendLine(String.Format("<h1>{0}</h1>", "Email"))
            msgHtml.AppendLine(String.Format("<h2>{0}</h2>", "To:"))
            ' Status 1 rows go under To and status 2 rows under Cc, skipping blank addresses. An
            ' address whose Org_Rdo_Count is 0 is struck through in c4, and the same condition
            ' keeps it out of the shared-with list built later.
            For Each row As DataRow In _dtOutlook.Select("Status = 1 AND SMTPAddress <> ''")
                If Val(row("Org_Rdo_Count").ToString) = 0 Then
                    msgHtml.AppendLine(String.Format("<s><c4>{0}</c4></s>", row("SMTPAddress").ToString))
                Else
                    msgHtml.AppendLine(String.Format("{0}", row("SMTPAddress").ToString))
                End If
            Next
            msgHtml.AppendLine(String.Format("<h2>{0}</h2>", "Cc:"))
            For Each row As DataRow In _dtOutlook.Select("Status = 2 AND SMTPAddress <> ''")
                If Val(row("Org_Rdo_Count").ToString) = 0 Then
                    msgHtml.AppendLine(String.Format("<s><c4>{0}</c4></s>", row("SMTPAddress").ToString))
                Else
                    msgHtml.AppendLine(String.Format("{0}", row("SMTPAddress").ToString))
                End If
            Next

            Dim vbStyle As MsgBoxStyle
            ' Update only changes the title and icon; both variants offer OK/Cancel, and Cancel
            ' returns before anything is written.
            If Update Then
                MsgBoxTitle = "CAMMAN Daten aktualisieren?"
                vbStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.Question
            Else
                MsgBoxTitle = "CAMMAN Daten"
                vbStyle = MsgBoxStyle.OkCancel Or MsgBoxStyle.Information
            End If
            If clsGlobal.MyMsgBox(Me, msgHtml.ToString(), vbStyle, MsgBoxTitle) = DialogResult.Cancel Then
                Return False
            End If

            ' UpdateNcData runs only after the user confirms and before any file is exported.
            If Update Then
                UpdateNcData()
            End If

            Dim DataLakeStorage As Boolean = False
            Dim blobUriBuilder As BlobUriBuilder = Nothing
            Dim blobContainerClient As BlobContainerClient = Nothing

            ' A local directory is created if missing. An https address switches to blob storage,
            ' with the container taken from the URL path. An empty _DataLakeDir takes neither
            ' branch, so Path.Combine yields bare file names relative to the current directory.
            If _DataLakeDir.Length > 0 AndAlso Not _DataLakeDir.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) AndAlso Not Directory.Exists(_DataLakeDir) Then
                Directory.CreateDirectory(_DataLakeDir)       ' wegen PriteRenExcel.exe to Reg
            ElseIf _DataLakeDir.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) Then
                DataLakeStorage = True
                Dim uri As New Uri(_DataLakeDir)
                blobUriBuilder = New BlobUriBuilder(uri)
                blobContainerClient = New BlobServiceClient(blobUriBuilder.ToUri).GetBlobContainerClient(blobUriBuilder.BlobContainerName)
            End If

            ' A file counts as checked only if its tree node, looked up by FullFile, is checked
            ' and its Tag evaluates to 4. AcceptChanges keeps these flag edits from showing as
            ' pending changes.
            For Each row As DataRow In _DsDataLakeUt.Tables("NcFile").Rows
                Dim Key As String = row("FullFile").ToString
                Dim Ult As UltraTreeNode = UltraTree1.GetNodeByKey(Key)
                If Ult.CheckedState = CheckState.Checked AndAlso Val(CType(Ult, SubObjectBase).Tag) = 4 Then
                    row("Checked") = True
                Else
                    row("Checked") = False
                End If
            Next
            _DsDataLakeUt.Tables("NcFile").AcceptChanges()

            Dim sbErrorMessage As New StringBuilder
            ' Distinct filenames, so several NcFile rows sharing a name produce one export pass
            ' and one mail.
            Dim dtFullFileFilename As DataTable = _DsDataLakeUt.Tables("NcFile").DefaultView.ToTable(True, "Filename")
            For Each rowFilename As DataRow In dtFullFileFilename.Rows
                Dim FilenameSource As String = CStr(rowFilename.Item("Filename"))
                ' The column chooser is reloaded from its file for every filename.
                Dim dsColChooser As New clsDsDataLakeColChooser
                dsColChooser.DataLoad(_DataLakeColChooserFile)

                Dim HsSMTPAddress As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                Dim DataExplicitlySharedWith As String = String.Empty

                ' Any status above 0 with a non-blank address and a positive Org_Rdo_Count is
                ' shared. The HashSet drops duplicates case-insensitively, so the same address in
                ' two cases appears once in the ';'-joined list.
                For Each rowOutlook As DataRow In _dtOutlook.Select("Status > 0 AND SMTPAddress <> '' AND Org_Rdo_Count > 0")
                    HsSMTPAddress.Add(rowOutlook("SMTPAddress").ToString)
                Next
                If HsSMTPAddress.Count > 0 Then
                    DataExplicitlySharedWith = String.Join(";", HsSMTPAddress.ToArray)
                End If

                ' Only this filename's rows with Status 3 are exported; single quotes are doubled
                ' so the filter expression stays valid. With no match, the export, record update
                ' and mail are all skipped for this filename.
                Dim rowDatalakContainer() As DataRow = _DsDataLakeUt.Tables("NcFile").Select(String.Format("Filename = '{0}' AND Status = 3", FilenameSource.Replace("'", "''")))
                If rowDatalakContainer.Count > 0 Then
                    ' existiert schon ein NcData row im lake? && mit welchen dataid sind daraus gewachsen?
                    Dim row As DataRow = _dtD.Rows(0)
                    ' Memo05 of the first NcData row carries the existing data lake record. It is
                    ' loaded first so entries from this pass are merged onto it rather than
                    ' replacing it.
                    Dim InMemo05 As String = row("Memo05").ToString
                    Dim dsDataLake As New clsDsDataLake
                    If InMemo05.Length > 0 Then
                        Dim ds As clsDsDataLake = DsDataLakeFromMemo05(InMemo05)
                        If Not DsIsEmpty(ds) Then
                            dsDataLake.Tables("NcFile").Merge(ds.Tables("NcFile"))
                            dsDataLake.AcceptChanges()
                        End If
                    End If

                    ' dsdl collects only the files successfully processed in this pass.
                    Dim dsdl As New clsDsDataLake

                    For Each dataLakeRow As DataRow In rowDatalakContainer
                        Dim FullFauleName As String = dataLakeRow("FullFile").ToString
                        Try
                            ' alle files kopieren
                            Dim Filename As String = Path.GetFileName(FullFauleName)
                            Dim ExportFilename As String = dataLakeRow("ExportFilename").ToString
                            ' The millisecond timestamp (_yyyyMMddHHmmssfff) gives each export its
                            ' own name, so repeated exports of one ExportFilename do not overwrite
                            ' each other.
                            Dim TimeStamp As String = "_" & DateAndTime.Now.ToString("yyyyMMddHHmmssfff")
                            Dim XMLFilename As String = Path.Combine(_DataLakeDir, ExportFilename + TimeStamp + ".xml")
                            Dim JsonFilename As String = Path.Combine(_DataLakeDir, ExportFilename + TimeStamp + ".json")
                            ' The unique ID derived from the file name is written into Memo01 of
                            ' the exported copy and selects the number rows below.
                            Dim Uid As String = GetUniqueIDFromFilename(Filename, _HsUniqueID)
                            Dim sb As New StringBuilder

                            If sb.Length = 0 Then
                                ' A clone of the NcData schema with only the current row, so
                                ' setting Memo01 affects this copy and not _dtD.
                                Dim dsdl2 As New DataSet("Camman")
                                dsdl2.Tables.Add(_dtD.Clone)
                                dsdl2.Tables("NcData").Rows.Add(row.ItemArray)
                                dsdl2.AcceptChanges()
                                dsdl2.Tables("NcData").Rows(0)("Memo01") = Uid

                                ' CAMMAN
                                ' _DsPriteRenNumbers3 emptyneuen ds machen, verfügbare zeilen einfügen, ... machen. done in dlgPriteRenStartDialog.DoStartExcel29PriteRenPlausi
                                If (_DataLakeInfoFileContentFormat And 1) = 1 AndAlso _DsPriteRenNumbers3 IsNot Nothing Then
                                    Dim dsPriteRenNumbers3 As clsDsPriteRenNumbers3 = _DsPriteRenNumbers3.Copy
                                    Dim rowT1() As DataRow = dsPriteRenNumbers3.Tables("T1").Select(String.Format("U1='{0}'", Uid))
                                    Dim rowT2() As DataRow = dsPriteRenNumbers3.Tables("T2").Select(String.Format("U2='{0}'", Uid))
                                    Dim rowT3() As DataRow = dsPriteRenNumbers3.Tables("T3").Select(String.Format("U3='{0}'", Uid))

                                    Dim FullTextCode As String = String.Empty
                                    If rowT1.Count > 0 Then
                                        FullTextCode = rowT1(0).Item("U1").ToString
                                    ElseIf rowT2.Count > 0 Then
                                        FullTextCode = rowT2(0).Item("U1").ToString
                                    ElseIf rowT3.Count > 0 Then
                                        FullTextCode = rowT3(0).Item("U1").ToString
                                    End If
                                    If FullTextCode.Length = 0 Then
                                        dsPriteRenNumbers3.Clear()
                                    Else
                                        ' alle übrigen zeilen löschen
                                        rowT1 = dsPriteRenNumbers3.Tables("T1").Select(String.Format("U1<>'{0}'", FullTextCode))
                                        For Each rowDelete As DataRow In rowT1
                                            rowDelete.Delete()
                                        Next
                                    End If
                                    dsPriteRenNumbers3.AcceptChanges()

                                    ' Tables are copied in, then relations rebuilt against the
                                    ' copied columns, since a DataRelation must use columns of its
                                    ' own DataSet. Nested = True writes child rows inside their
                                    ' parents in XML.
                                    For Each dt As DataTable In dsPriteRenNumbers3.Tables
                                        dsdl2.Tables.Add(dt.Copy)
                                    Next

                                    For Each dr As DataRelation In dsPriteRenNumbers3.Relations
                                        Dim p(dr.ParentColumns.Count - 1) As DataColumn
                                        For ix As Integer = 0 To dr.ParentColumns.Count - 1
                                            p(ix) = dsdl2.Tables(dr.ParentTable.TableName).Columns(dr.ParentColumns(ix).ColumnName)
                                        Next
                                        Dim c(dr.ChildColumns.Count - 1) As DataColumn
                                        For ix As Integer = 0 To dr.ParentColumns.Count - 1
                                            c(ix) = dsdl2.Tables(dr.ChildTable.TableName).Columns(dr.ChildColumns(ix).ColumnName)
                                        Next
                                        dsdl2.Relations.Add(dr.RelationName, p, c).Nested = True
                                    Next
                                End If
                                dsdl2.AcceptChanges()

                                ' col chooser
                                Dim dsJson As DataSet = GetDsJson(dsdl2, dsColChooser, DataExplicitlySharedWith)

                                ' Bit 1 of _DataLakeInfoFileFormat writes JSON and bit 2 writes
                                ' XML. A value of 3 writes both, and 0 writes neither, though the
                                ' file is still recorded in dsdl.
                                If (_DataLakeInfoFileFormat And 1) = 1 Then
                                    Dim json As String = JsonConvert.SerializeObject(dsJson, _DataLakeJsonFormatting)
                                    If DataLakeStorage Then
                                        clsDataLake.UploadFromStream(blobContainerClient, json, JsonFilename)
                                    Else
                                        ' Local files are written as UTF-8 bytes;
                                        ' Encoding.UTF8.GetBytes adds no byte order mark.
                                        Dim encodedBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(json)
                                        System.IO.File.WriteAllBytes(JsonFilename, encodedBytes)
                                    End If
                                End If

                                If (_DataLakeInfoFileFormat And 2) = 2 Then
                                    Dim xml As String = clsDataLake.DsToString(dsJson)
                                    If DataLakeStorage Then
                                        clsDataLake.UploadFromStream(blobContainerClient, xml, XMLFilename)
                                    Else
                                        Dim encodedBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(xml)
                                        System.IO.File.WriteAllBytes(XMLFilename, encodedBytes)
                                    End If
                                End If

                                ' megre bestehende filenamen (dsdl.tables("ncfile")) mit files die entfernt wurden ('dsdl2')
                                ' noch nicht vorhanden files (dsdl2) werden hinzugefügt
                                dsdl.Tables("NcFile").Rows.Add(New Object() {dataLakeRow("FullFile"),
                                                                      dataLakeRow("Filename"),
                                                                      EvteVik.EvteVik.Username,
                                                                      DateAndTime.Now,
                                                                      dataLakeRow("Hash")
                                                                        })
                            Else
                                ' ex. unique id schon in dsdl.tables("ncfile")
                                sbErrorMessage.AppendLine(sb.ToString)
                            End If
                        Catch ex As Exception
                            ' A failing file is reported and skipped: it is not added to dsdl, and
                            ' the loop continues with the next file.
                            sbErrorMessage.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", FullFauleName, ex.Message))
                        End Try
                    Next
                    dsdl.AcceptChanges()

                    ' Only a non-empty pass changes the record; otherwise dsDataLake still holds
                    ' what Memo05 contained.
                    If Not DsIsEmpty(dsdl) Then
                        ' noch nicht vorhanden files wurden hinzugefügt
                        dsDataLake.Tables("NcFile").Merge(dsdl.Tables("NcFile"))

                        If _dtOutlook IsNot Nothing AndAlso dsdl.Tables.Contains("T_Outlook") Then
                            For Each R1 In _dtOutlook.Rows
                                dsDataLake.Tables("T_Outlook").Rows.Add(New Object() {R1("ID"),
                                                                        R1("Status"),
                                                                        IIf(R1("SmtpAddress").ToString.Trim.Length = 0, DBNull.Value, R1("SmtpAddress"))})
                            Next
                        End If
                        dsDataLake.AcceptChanges()
                    End If

                    ' datalake update
                    ' alte ID's vergleichen, neue zugewiesen
                    Dim OutMemo05 As String = DsDataLakeToMemo05(dsDataLake)
                    ' DataUpdate runs only if the serialized record changed. On success the
                    ' in-memory Memo05 follows, with an empty result stored as DBNull, and
                    ' AcceptChanges clears the pending edit. If DataUpdate throws, Memo05 keeps
                    ' its old value and the error is collected.
                    If InMemo05 <> OutMemo05 Then
                        Try
                            DataUpdate(FilenameSource, OutMemo05)
                            If OutMemo05.Length = 0 Then
                                row("Memo05") = DBNull.Value
                            Else
                                row("Memo05") = OutMemo05
                            End If
                            row.AcceptChanges()
                        Catch ex As Exception
                            sbErrorMessage.AppendLine(String.Format("Error: DataUpdate({0}); {1}", FilenameSource, ex.Message))
                        End Try
                    End If

                    Dim FullFilename As String = String.Empty
                    Dim UidNew As String = String.Empty
                    Dim FilenameNew As String = String.Empty
                    ' A copy of NcData feeds the mail. Its Memo01 lists each file from this pass
                    ' as the ID, the file name and a blank line.
                    Dim dtData As DataTable = _dtD.Copy
                    Dim sbMemo01 As New StringBuilder

                    dtData.Rows(0).Item("Memo01") = DBNull.Value

                    For Each rowNcFile As DataRow In dsdl.Tables(0).Rows
                        FullFilename = rowNcFile.Item("FullFile".ToString)
                        FilenameNew = Path.GetFileName(FullFilename)
                        UidNew = GetUniqueIDFromFilename(FullFilename, _HsUniqueID)
                        sbMemo01.AppendLine(UidNew)
                        sbMemo01.AppendLine(FilenameNew)
                        sbMemo01.AppendLine()
                    Next
                    dtData.Rows(0).Item("Memo01") = sbMemo01.ToString

                    ' The template is read as UTF-8. If it is missing, ReadAllText throws into the
                    ' outer handler, which returns False even though the files were already
                    ' exported.
                    Dim TplFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.DirTpl), "Datalake\Datalake02.html")
                    Dim MailSubject As String = clsGlobal.StA("DataLakeOutlookSubject", "Messergebnisse")

                    Dim HtmlText As String = File.ReadAllText(TplFile, System.Text.Encoding.UTF8)

                    ' For each column, the _caption placeholder is replaced before the plain
                    ' column name in both subject and HTML, and the department derived from
                    ' Adresstext is filled in afterwards.
                    For Each rowdtData As DataRow In dtData.Rows
                        ' Email-Text ersetzen
                        For Each colDtData As DataColumn In dtData.Columns
                            MailSubject = clsGlobal.TextReplace(MailSubject, colDtData.ColumnName & "_caption", colDtData.Caption)
                            MailSubject = clsGlobal.TextReplace(MailSubject, colDtData.ColumnName, rowdtData(colDtData.ColumnName).ToString)
                            HtmlText = clsGlobal.HtmlTextReplace(HtmlText, "ncdata_" & colDtData.ColumnName & "_caption", colDtData.Caption)
                            HtmlText = clsGlobal.HtmlTextReplace(HtmlText, "ncdata_" & colDtData.ColumnName, rowdtData(colDtData.ColumnName).ToString)
                        Next
                        Dim Adress As String = rowdtData("Adresstext").ToString
                        Dim Dispatch As String = clsGlobal.GetDepartment(Adress)

                        ' HTML part
                        HtmlText = clsGlobal.HtmlTextReplace(HtmlText, "ncdata_department", Dispatch)
                    Next

                    ' One mail is prepared for each filename that had exportable rows.
                    OutlookRun(MailSubject, HtmlText)
                End If
            Next
            ' Errors collected across all filenames are shown in one system-modal box, and the
            ' method still returns True.
            If sbErrorMessage.Length > 0 Then
                MsgBox(sbErrorMessage.ToString, vbCritical Or vbSystemModal, "Data Lake")
            End If
            Return True

        Catch ex As Exception
            ' Only failures outside the per-file and DataUpdate handlers reach here. Files already
            ' written stay in place.
            MsgBox(ex.ToString, vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
            Return False
        End Try

    End Function
End Class
