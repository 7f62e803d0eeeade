' Builds a confirmation summary of the current NC record and mail recipients and, once the user
' accepts, writes the collected data to a local folder or an Azure blob container. It then stores
' the updated file history back into the NCDATA Memo05 column and prepares one mail per exported
' file name. DataLakeRun3 drives the whole sequence and uses the shared form state: _dtD,
' _dtOutlook, _DsDataLakeUt, _Filename and the directory fields. Memo05 is read and written
' through DsDataLakeFromMemo05 and DsDataLakeToMemo05, which swap real folders for $(DirJob),
' $(DirNc) and $(DirOpt) placeholders. DataUpdate persists the new value, and CheckData decides
' when the OK button can start the run.
Imports System.IO
Imports System.Text
Imports System.Web
Imports BrariTro
Imports Infragistics.Win.UltraWinTree
Imports Newtonsoft.Json

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

#Region "DataLakeRun"

#Region "DataLakeRun private"

    ''' <summary>
    ''' Returns False if the user cancels the summary dialog or an unhandled exception occurs, and
    ''' True otherwise, even when per-file errors were collected and shown. The steps run in a fixed
    ''' order: summary and confirmation, optional UpdateNcData, target setup, syncing tree checks
    ''' into NcFile, then one export, Memo05 update and mail per distinct file name.
    ''' </summary>
    Private Function DataLakeRun3() As Boolean
        Try
            Dim drOutlook As DataRow = Nothing

            Dim sMsg As String = String.Empty
            Dim sCaption As String = String.Empty
            Dim sValue As String = String.Empty
            Dim sColName As String = String.Empty

            Dim bDataChange As Boolean = False
            Dim bDataError As Boolean = False
            Dim iDataError As Integer = 0

            Dim sbMessage As New StringBuilder

            ' The label width is the longest of the three captions plus 8. For captions of 10, 14
            ' and 9 characters, CaptionLenMax is 22. That is enough room for the 7 characters of
            ' the bold tags and at least one padding dot.
            Dim CaptionLenMax As Integer = 0
            sColName = "Adresstext"
            sCaption = _dtD.Columns(sColName).Caption
            If CaptionLenMax < sCaption.Length Then CaptionLenMax = sCaption.Length

            sColName = "ElecTranslMode"
            sCaption = _dtD.Columns(sColName).Caption
            If CaptionLenMax < sCaption.Length Then CaptionLenMax = sCaption.Length

            sColName = "ElecFamily"
            sCaption = _dtD.Columns(sColName).Caption
            If CaptionLenMax < sCaption.Length Then CaptionLenMax = sCaption.Length

            CaptionLenMax += 8

            sbMessage.AppendLine(String.Format("<h1>{0}</h1>", "CAMMAN"))

            sColName = "Adresstext"
            ' The padding is applied to the tagged and HTML-encoded string. With a width of 22 and
            ' a 6-letter caption, "<b>Family</b>" has 13 characters and gets 9 dots, so the values
            ' line up in the message box.
            sCaption = ("<b>" & HttpUtility.HtmlEncode(_dtD.Columns(sColName).Caption) & "</b>").PadRight(CaptionLenMax, "."c)

            sValue = String.Empty
            ' Rows 0, 1 and 2 of _dtOutlook supply the values for the three fields by position. A
            ' missing row leaves the value empty and produces the '?' line. Val of an empty column
            ' error gives 0.
            If _dtOutlook.Rows.Count >= 1 Then
                sValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(0)("Value").ToString.Trim)
                bDataError = _dtOutlook.Rows(0).HasErrors
                iDataError = Val(_dtOutlook.Rows(0).GetColumnError("Org_Value").ToString)
            End If

            ' An empty value or a row with errors sets bDataChange, which later switches the
            ' dialog to a question and triggers UpdateNcData. Error code 1 or 3 is shown with c4
            ' and 2 with c5. A row that has errors but any other code adds no line for that field.
            If sValue.Length = 0 Then
                bDataChange = True
                sbMessage.AppendLine(String.Format("{0} = <c4>'?'</c4>", sCaption))
            ElseIf bDataError Then
                bDataChange = True
                If iDataError = 1 Or iDataError = 3 Then
                    sbMessage.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", sCaption, sValue))
                ElseIf iDataError = 2 Then
                    sbMessage.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", sCaption, sValue))
                End If
            Else
                sbMessage.AppendLine(String.Format("{0} =  '{1}'", sCaption, sValue))
            End If

            sColName = "ElecTranslMode"
            sCaption = ("<b>" & HttpUtility.HtmlEncode(_dtD.Columns(sColName).Caption) & "</b>").PadRight(CaptionLenMax, "."c)

            sValue = String.Empty
            If _dtOutlook.Rows.Count >= 2 Then
                sValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(1)("Value").ToString.Trim)
                bDataError = _dtOutlook.Rows(1).HasErrors
                iDataError = Val(_dtOutlook.Rows(1).GetColumnError("Org_Value").ToString)
            End If

            If sValue.Length = 0 Then
                bDataChange = True
                sbMessage.AppendLine(String.Format("{0} = <c4>'?'</c4>", sCaption))
            ElseIf bDataError Then
                bDataChange = True
                If iDataError = 1 Or iDataError = 3 Then
                    sbMessage.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", sCaption, sValue))
                ElseIf iDataError = 2 Then
                    sbMessage.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", sCaption, sValue))
                End If
            Else
                sbMessage.AppendLine(String.Format("{0} =  '{1}'", sCaption, sValue))
            End If

            sColName = "ElecFamily"
            sCaption = ("<b>" & HttpUtility.HtmlEncode(_dtD.Columns(sColName).Caption) & "</b>").PadRight(CaptionLenMax, "."c)

            sValue = String.Empty
            If _dtOutlook.Rows.Count >= 3 Then
                sValue = HttpUtility.HtmlEncode(_dtOutlook.Rows(2)("Value").ToString.Trim)
                bDataError = _dtOutlook.Rows(2).HasErrors
                iDataError = Val(_dtOutlook.Rows(2).GetColumnError("Org_Value").ToString)
            End If

            If sValue.Length = 0 Then
                bDataChange = True
                sbMessage.AppendLine(String.Format("{0} = <c4>'?'</c4>", sCaption))
            ElseIf bDataError Then
                bDataChange = True
                If iDataError = 1 Or iDataError = 3 Then
                    sbMessage.AppendLine(String.Format("{0} =  <c4>'{1}'</c4>", sCaption, sValue))
                ElseIf iDataError = 2 Then
                    sbMessage.AppendLine(String.Format("{0} =  <c5>'{1}'</c5>", sCaption, sValue))
                End If
            Else
                sbMessage.AppendLine(String.Format("{0} =  '{1}'", sCaption, sValue))
            End If

            sbMessage.AppendLine()

            sbMessage.AppendLine(String.Format("<h1>{0}</h1>", "Email"))
            sbMessage.AppendLine(String.Format("<h2>{0}</h2>", "To:"))
            ' Status 1 rows are listed as To recipients. An address whose Org_Rdo_Count is 0 is
            ' shown struck through with c4, and the same addresses are later left out of the mail
            ' address list.
            For Each drTo As DataRow In _dtOutlook.Select("Status = 1 AND SMTPAddress <> ''")
                If Val(drTo("Org_Rdo_Count").ToString) = 0 Then
                    sbMessage.AppendLine(String.Format("<s><c4>{0}</c4></s>", drTo("SMTPAddress").ToString))
                Else
                    sbMessage.AppendLine(String.Format("{0}", drTo("SMTPAddress").ToString))
                End If
            Next
            sbMessage.AppendLine(String.Format("<h2>{0}</h2>", "Cc:"))
            ' The Cc list applies the same rule to Status 2 rows.
            For Each drCc As DataRow In _dtOutlook.Select("Status = 2 AND SMTPAddress <> ''")
                If Val(drCc("Org_Rdo_Count").ToString) = 0 Then
                    sbMessage.AppendLine(String.Format("<s><c4>{0}</c4></s>", drCc("SMTPAddress").ToString))
                Else
                    sbMessage.AppendLine(String.Format("{0}", drCc("SMTPAddress").ToString))
                End If
            Next

            Dim sButtons As MsgBoxStyle
            If bDataChange Then
                sMsg = "CAMMAN Daten aktualisieren?"
                sButtons = MsgBoxStyle.OkCancel Or MsgBoxStyle.Question
            Else
                sMsg = "CAMMAN Daten"
                sButtons = MsgBoxStyle.OkCancel Or MsgBoxStyle.Information
            End If

            ' Cancel stops here, before any database update, file write or upload happens.
            If clsGlobal.MyMsgBox(Me, sbMessage.ToString, sButtons, sMsg) = DialogResult.Cancel Then Return False


            '41 update
            If bDataChange Then UpdateNcData()

            '70 upload & toBlob
            Dim bIsServiceUrl As Boolean = False
            Dim uri As Uri
            Dim Builder As Azure.Storage.Blobs.BlobUriBuilder = Nothing
            Dim cntr3 As Azure.Storage.Blobs.BlobContainerClient = Nothing
            If _DataLakeDir.Length > 0 AndAlso
                    Not _DataLakeDir.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) Then
                If Not Directory.Exists(_DataLakeDir) Then Directory.CreateDirectory(_DataLakeDir)
            ElseIf _DataLakeDir.StartsWith("https://", StringComparison.CurrentCultureIgnoreCase) Then
                bIsServiceUrl = True
                uri = New Uri(_DataLakeDir)
                Builder = New Azure.Storage.Blobs.BlobUriBuilder(uri)
                Dim ServiceClient As New Azure.Storage.Blobs.BlobServiceClient(Builder.ToUri())
                cntr3 = ServiceClient.GetBlobContainerClient(Builder.BlobContainerName)
            End If


            ' Copies the tree state into the NcFile rows. A row counts as Checked only when its
            ' node is checked and the node Tag evaluates to 4. AcceptChanges then clears the row
            ' states so these edits are not seen as pending changes.
            For Each drNc As DataRow In _DsDataLakeUt.Tables("NcFile").Rows
                '23
                Dim sFullFile As String
                Dim Node As UltraTreeNode
                sFullFile = drNc("FullFile").ToString
                Node = UltraTree1.GetNodeByKey(sFullFile)
                If Node.CheckedState = CheckState.Checked AndAlso
                        Val(Node.Tag) = 4 Then
                    drNc("Checked") = True
                Else
                    drNc("Checked") = False
                End If
            Next
            _DsDataLakeUt.Tables("NcFile").AcceptChanges()

            Dim sbError As New StringBuilder

            'Local Parameter
            Dim dt As DataTable

            ' ToTable with distinct=True yields one row per Filename. Each name below produces at
            ' most one JSON/XML pair, one Memo05 update and one mail.
            dt = _DsDataLakeUt.Tables("NcFile").DefaultView.ToTable(True, {"Filename"})
            For Each drFilename As DataRow In dt.Rows
                '30
                Dim sFilenameUnique As String = CStr(drFilename("Filename"))
                Dim ColChooser As New clsDsDataLakeColChooser

                ' A fresh column chooser is loaded from _DataLakeColChooserFile for each file name
                ' and is passed to GetDsJson.
                ColChooser.DataLoad(_DataLakeColChooserFile)

                ' Collects To and Cc addresses (Status > 0) that have a positive Org_Rdo_Count.
                ' The HashSet drops duplicates regardless of case. The result is joined with ";"
                ' and stays empty if none qualify.
                Dim hsEmail As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                Dim sToCc As String = String.Empty
                For Each drOutlook3 As DataRow In _dtOutlook.Select("Status > 0 AND SMTPAddress <> '' AND Org_Rdo_Count > 0")
                    hsEmail.Add(drOutlook3("SMTPAddress").ToString)
                Next
                If hsEmail.Count > 0 Then sToCc = String.Join(";", hsEmail.ToArray)


                Dim sNow As String
                Dim sFileJson As String
                Dim sFileXml As String
                ' The suffix is an underscore plus 17 timestamp digits down to milliseconds, so
                ' file "Part" becomes Part_ followed by those digits, with .json or .xml.
                sNow = "_" & Now.ToString("yyyyMMddHHmmssfff")
                sFileXml = Path.Combine(_DataLakeDir, sFilenameUnique & sNow & ".xml")
                sFileJson = Path.Combine(_DataLakeDir, sFilenameUnique & sNow & ".json")
                Dim drNc() As DataRow
                ' Only Status 3 rows of this file name are exported. Single quotes are doubled so
                ' the name works inside the DataTable filter literal.
                drNc = _DsDataLakeUt.Tables("NcFile").Select(String.Format("Filename = '{0}' AND Status = 3", sFilenameUnique.Replace("'", "''")))
                If drNc.Count > 0 Then

                    ' bei Memo05 die sichtbaren verschweißen mit unsichtbaren  bzw. den bisherigen HistoryMemo05 anfügen. --> DataLake
                    Dim drNcData2 As DataRow = _dtD.Rows(0)
                    ' Only the first _dtD row is used. Its Memo05 history is parsed, restricted to
                    ' _Filename with placeholders resolved, and merged into DataLake so that the
                    ' new entries are appended to it.
                    Dim sMemo05 As String = drNcData2("Memo05").ToString
                    Dim DataLake As New clsDsDataLake
                    If sMemo05.Length > 0 Then
                        Dim DsDataLake3 As clsDsDataLake
                        DsDataLake3 = DsDataLakeFromMemo05(sMemo05)
                        If Not DsIsEmpty(DsDataLake3) Then
                            DataLake.Tables("NcFile").Merge(DsDataLake3.Tables("NcFile"), False)
                            DataLake.AcceptChanges()
                        End If
                    End If

                    ' Info aus Export(Filetype), Kopie(Maße, ...) und Korrektur(!) zusammenführen  --> DataLake
                    '50 create mini-ds for json/xml
                    Dim DsJson As New DataSet("Camman")
                    ' The mini dataset copies _dtD's schema and its first row. The lookup by
                    ' "NcData" relies on that cloned table carrying this name.
                    DsJson.Tables.Add(_dtD.Clone)

                    DsJson.Tables("NcData").Rows.Add(drNcData2.ItemArray)
                    DsJson.AcceptChanges()

                    '60 collect Info to DataLake.Tables("NcFile").
                    Dim hsUniqueId As New SortedSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
                    Dim DataLakeLocal As New clsDsDataLake
                    'Local Parameter
                    Dim dr As DataRow
                    ' Each exported row adds its unique ID to the sorted set and a history row to
                    ' DataLakeLocal. An exception for one row is recorded in sbError and the loop
                    ' continues with the next row.
                    For Each dr In drNc
                        '60
                        Dim sFullFile As String
                        sFullFile = dr("FullFile").ToString
                        Try
                            Dim sNcFilename As String = Path.GetFileName(sFullFile)
                            Dim sNcFilenameDataLake As String = dr("ExportFilename").ToString
                            Dim sFullFileDL As String = Path.Combine(_DataLakeDir, sNcFilenameDataLake)
                            Dim sUniqueId As String = GetUniqueIDFromFilename(sNcFilename, _HsUniqueID)
                            If sUniqueId.Length > 0 Then hsUniqueId.Add(sUniqueId)

                            'Local Parameter
                            Dim sbLocalError As New StringBuilder
                            If sbLocalError.Length = 0 Then
                                DataLakeLocal.Tables("NcFile").Rows.Add(
                                    dr("FullFile"),
                                    dr("Filename"),
                                    dr("ExportUser"),
                                    dr("ExportDate"),
                                    dr("ExportHash"))
                            Else
                                sbError.AppendLine(sbLocalError.ToString)
                            End If
                        Catch ex As Exception
                            sbError.AppendLine(String.Format("Error: FileCopy({0}) to Data Lake; {1}", sFullFile, ex.Message))
                        End Try

                    Next
                    ' Memo01 of the mini dataset gets the sorted, case-insensitively distinct IDs
                    ' joined with ";", or DBNull when none were found.
                    If hsUniqueId.Count = 0 Then
                        DsJson.Tables(0).Rows(0)("Memo01") = DBNull.Value
                    Else
                        DsJson.Tables(0).Rows(0)("Memo01") = String.Join(";", hsUniqueId.ToArray)
                    End If
                    ' GetDsJson builds the output dataset from the record, the column chooser and
                    ' the recipient list. Both the JSON and the XML output are produced from it.
                    Dim DsJson2 As DataSet = GetDsJson(DsJson, ColChooser, sToCc)

                    '80 write json
                    If (_DataLakeInfoFileFormat And 1) = 1 Then
                        Dim myJsonString As String
                        ' JSON output is written when bit 1 of _DataLakeInfoFileFormat is set. The
                        ' text is uploaded to the container for a URL target, or written as UTF-8
                        ' bytes to the local path.
                        myJsonString = JsonConvert.SerializeObject(DsJson2, _DataLakeJsonFormatting)
                        If bIsServiceUrl Then
                            '85 upload
                            clsDataLake.UploadFromStream(cntr3, myJsonString, sFileJson)
                        Else
                            Dim myJsonBytes As Byte()
                            myJsonBytes = System.Text.Encoding.UTF8.GetBytes(myJsonString)
                            File.WriteAllBytes(sFileJson, myJsonBytes)
                        End If

                    End If
                    ' Bit 2 selects XML, so a value of 1 writes only JSON, 2 only XML and 3 both.
                    ' The XML string follows the same upload or local-write choice.
                    If (_DataLakeInfoFileFormat And 2) = 2 Then
                        Dim MyXmlString As String
                        MyXmlString = clsDataLake.DsToString(DsJson2)
                        If bIsServiceUrl Then
                            '85 upload
                            clsDataLake.UploadFromStream(cntr3, MyXmlString, sFileXml)
                        Else
                            Dim myBytes As Byte()
                            '85 save
                            myBytes = System.Text.Encoding.UTF8.GetBytes(MyXmlString)
                            File.WriteAllBytes(sFileXml, myBytes)
                        End If
                    End If

                    DataLakeLocal.AcceptChanges()

                    ' New history rows are merged into the Memo05 set only when the run added any.
                    ' Outlook rows are appended to DataLake's T_Outlook only if DataLakeLocal has
                    ' that table, with blank addresses stored as DBNull.
                    If Not DsIsEmpty(DataLakeLocal) Then
                        DataLake.Tables("NcFile").Merge(DataLakeLocal.Tables("NcFile"), False)

                        If Not _dtOutlook Is Nothing Then
                            If DataLakeLocal.Tables.Contains("T_Outlook") Then
                                For Each drOutlook In _dtOutlook.Rows
                                    DataLake.Tables("T_Outlook").Rows.Add(
                                        drOutlook("ID"),
                                        drOutlook("Status"),
                                        IIf(drOutlook("SmtpAddress").ToString.Trim.Length = 0,
                                            DBNull.Value,
                                            drOutlook("SmtpAddress")))
                                Next
                            End If
                        End If
                        DataLake.AcceptChanges()
                    End If
                    '90 update
                    Dim sMemo05New3 As String
                    ' DsDataLakeToMemo05 modifies DataLake in place, dropping rows of other file
                    ' names and turning folders back into placeholders, before serializing it.
                    sMemo05New3 = DsDataLakeToMemo05(DataLake)
                    ' The database and the in-memory row are written only when the serialized
                    ' history changed. A failure is recorded in sbError and the local row keeps
                    ' its old Memo05.
                    If sMemo05 <> sMemo05New3 Then
                        Try
                            DataUpdate(sFilenameUnique, sMemo05New3)
                            ' An empty serialization is stored as DBNull, matching what DataUpdate
                            ' writes for a blank value.
                            If sMemo05New3.Length = 0 Then
                                drNcData2("Memo05") = DBNull.Value
                            Else
                                drNcData2("Memo05") = sMemo05New3
                            End If
                            drNcData2.AcceptChanges()

                        Catch ex As Exception
                            sbError.AppendLine(String.Format("Error: DataUpdate({0}); {1}", sFilenameUnique, ex.Message))
                        End Try
                    End If

                    Dim sNcFile As String = String.Empty
                    Dim sUniqueId2 As String = String.Empty
                    Dim sNcFilename2 As String = String.Empty
                    ' A copy of _dtD serves as the mail data, so overwriting Memo01 with the file
                    ' list does not touch the original record.
                    Dim dtOutlookMsg As DataTable : dtOutlookMsg = _dtD.Copy
                    Dim sbOutlookMsg As New StringBuilder
                    dtOutlookMsg.Rows(0)("Memo01") = DBNull.Value
                    ' Each exported file contributes its unique ID, its file name and a blank line
                    ' to Memo01 of the mail data.
                    For Each dr2 As DataRow In DataLakeLocal.Tables(0).Rows
                        sNcFile = dr2("FullFile".ToString)
                        sNcFilename2 = Path.GetFileName(sNcFile)
                        sUniqueId2 = GetUniqueIDFromFilename(sNcFile, _HsUniqueID)
                        sbOutlookMsg.AppendLine(sUniqueId2)
                        sbOutlookMsg.AppendLine(sNcFilename2)
                        sbOutlookMsg.AppendLine()
                    Next
                    dtOutlookMsg.Rows(0)("Memo01") = sbOutlookMsg.ToString
                    ' The template is Datalake\Datalake02.html under the resolved template folder.
                    ' The subject comes from the DataLakeOutlookSubject setting, with a fallback
                    ' text as the default.
                    Dim sHtmlFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.DirTpl), "Datalake\Datalake02.html")
                    Dim sSubject As String = clsGlobal.StA("DataLakeOutlookSubject", "Messergebnisse")
                    Dim sHtmlCode As String = File.ReadAllText(sHtmlFile, Encoding.UTF8)
                    For Each dr3 As DataRow In dtOutlookMsg.Rows
                        Dim sCol As DataColumn
                        For Each sCol In dtOutlookMsg.Columns
                            ' The "_caption" token is replaced before the bare column token. Since
                            ' the column name is a prefix of that token, reversing the order would
                            ' replace the prefix first and leave "_caption" text behind.
                            sSubject = clsGlobal.TextReplace(sSubject, sCol.ColumnName & "_caption", sCol.Caption)
                            sSubject = clsGlobal.TextReplace(sSubject, sCol.ColumnName, dr3(sCol.ColumnName).ToString)

                            sHtmlCode = clsGlobal.HtmlTextReplace(sHtmlCode, "ncdata_" & sCol.ColumnName & "_caption", sCol.Caption)
                            sHtmlCode = clsGlobal.HtmlTextReplace(sHtmlCode, "ncdata_" & sCol.ColumnName, dr3(sCol.ColumnName).ToString)

                        Next
                        ' The department placeholder is derived from the record's Adresstext.
                        Dim strCamAdr As String = dr3("Adresstext").ToString
                        Dim strDepartment = clsGlobal.GetDepartment(strCamAdr)
                        sHtmlCode = clsGlobal.HtmlTextReplace(sHtmlCode, "ncdata_department", strDepartment)

                    Next

                    ' One mail is prepared per distinct file name that had Status 3 rows.
                    OutlookRun(sSubject, sHtmlCode)

                End If
            Next

            ' Collected file and update errors are shown together once all file names are
            ' processed.
            If sbError.Length > 0 Then
                MsgBox(sbError.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Data Lake")
            End If

            Return True
        Catch ex As Exception
            ' Any exception not handled per file ends the run with its full text and returns
            ' False.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills dtD with the NCDATA rows for sFilename, then fills dtM with the MACHINE rows for the
    ''' Machine value of the first dtD row. If no row is found, an empty machine name is queried.
    ''' The connection is closed in Finally on both success and failure.
    ''' </summary>
    Private Sub GetNcData(ByVal sFilename As String, ByRef dtD As DataTable, ByRef dtM As DataTable, ByRef sCnnStrBrowsable As String)

        Dim sDcCnn As String = clsGlobal.StACam("DcCnn", "")
        Dim Dc As New BrariTroCls(sDcCnn)
        Dc.Init()
        sCnnStrBrowsable = Dc.CnnStrBrowsable
        Dim dcCnn As Common.DbConnection
        dcCnn = Dc.Pf.CreateConnection()
        dcCnn.ConnectionString = Dc.CnnStr
        If dcCnn.State <> ConnectionState.Open Then dcCnn.Open()
        Try
            Dim _dcCmd As Common.DbCommand = dcCnn.CreateCommand

            _dcCmd = dcCnn.CreateCommand

            _dcCmd.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
            _dcCmd.Parameters.Add(clsDbPf.CreateParameter(_dcCmd, "@FILENAME", DbType.String, 225, sFilename))
            clsDbPf.CommandFix(_dcCmd)
            dtD = New DataTable("NcData")
            dtD.Load(_dcCmd.ExecuteReader)

            ' Read Machine
            Dim sMachine As String = String.Empty
            For Each dr As DataRow In dtD.Rows
                sMachine = dr("Machine").ToString
                Exit For
            Next
            ' Read Machine
            _dcCmd = dcCnn.CreateCommand
            _dcCmd.CommandText = "SELECT * FROM MACHINE WHERE MACHINE=@MACHINE"
            _dcCmd.Parameters.Add(clsDbPf.CreateParameter(_dcCmd, "@MACHINE", DbType.String, 100, sMachine))
            clsDbPf.CommandFix(_dcCmd)
            dtM = New DataTable()
            dtM.Load(_dcCmd.ExecuteReader)

        Finally
            If dcCnn.State <> ConnectionState.Closed Then dcCnn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sets Memo05 of every NCDATA row with the given Filename inside a transaction. A blank or
    ''' whitespace value is stored as DBNull. Any failure rolls the transaction back and is rethrown
    ''' to the caller, which records it.
    ''' </summary>
    Private Sub DataUpdate(ByVal strFilename As String, ByVal strMemo05 As String)
        Try

            Dim sDcCnn As String = clsGlobal.StACam("DcCnn", "")
            Dim dc As New BrariTroCls(sDcCnn)
            dc.Init()

            Dim dcCnn As Common.DbConnection
            dcCnn = dc.Pf.CreateConnection()
            dcCnn.ConnectionString = dc.CnnStr

            Dim sSql As String = ""
            Dim dcCmd As Common.DbCommand = Nothing

            Dim dcTrans As Common.DbTransaction = Nothing
            If dcCnn.State = ConnectionState.Closed Then dcCnn.Open()
            sSql = "UPDATE NCDATA SET " & "Memo05 = @Memo05" &
            " WHERE " & "Filename = @Filename"

            dcCmd = dcCnn.CreateCommand()
            dcCmd.CommandText = sSql
            If strMemo05.Trim.Length = 0 Then
                dcCmd.Parameters.Add(clsDbPf.CreateParameter(dcCmd, "@Memo05", DbType.String, DBNull.Value))
            Else
                dcCmd.Parameters.Add(clsDbPf.CreateParameter(dcCmd, "@Memo05", DbType.String, strMemo05))
            End If

            dcCmd.Parameters.Add(clsDbPf.CreateParameter(dcCmd, "@Filename", DbType.String, 225, strFilename))
            clsDbPf.CommandFix(dcCmd) '19_0310 Alter Provider
            dcTrans = dcCnn.BeginTransaction
            dcCmd.Transaction = dcTrans
            Try
                dcCmd.ExecuteNonQuery()
                dcTrans.Commit()
            Catch Exception As Exception
                dcTrans.Rollback()
                Throw
            Finally
                If dcCnn.State = ConnectionState.Open Then dcCnn.Close()
            End Try
        Catch ex As Exception
            Throw ex

        End Try
    End Sub
    ''' <summary>
    ''' Replaces the $(DirJob), $(DirNc) and $(DirOpt) tokens case-insensitively with the current
    ''' folders, skipping any folder that is empty. For example, with _DirJob "C:\J", the value
    ''' "$(DirJob)\a.nc" becomes "C:\J\a.nc".
    ''' </summary>
    Private Function DirFromPlaceholder(ByVal strValue As String) As String
        If _DirJob.Length > 0 AndAlso strValue.IndexOf("$(DirJob)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strValue = MelneNor.Text.Vb6Replace(strValue, "$(DirJob)", _DirJob, 1, -1,
                           StringComparison.CurrentCultureIgnoreCase)
        End If
        If _DirNc.Length > 0 AndAlso strValue.IndexOf("$(DirNc)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strValue = MelneNor.Text.Vb6Replace(strValue, "$(DirNc)", _DirNc, 1, -1,
                           StringComparison.CurrentCultureIgnoreCase)
        End If
        If _DirOpt.Length > 0 AndAlso strValue.IndexOf("$(DirOpt)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strValue = MelneNor.Text.Vb6Replace(strValue, "$(DirOpt)", _DirOpt, 1, -1,
                           StringComparison.CurrentCultureIgnoreCase)
        End If
        Return strValue
    End Function
    ''' <summary>
    ''' Reverses DirFromPlaceholder, and the order of the checks matters. With _DirJob "C:\J" and
    ''' _DirNc "C:\J\Nc", the value "C:\J\Nc\a.nc" becomes "$(DirJob)\Nc\a.nc". The later $(DirNc)
    ''' check then no longer matches.
    ''' </summary>
    Private Function DirToPlaceholder(ByVal strValue As String) As String
        If _DirJob.Length > 0 AndAlso strValue.IndexOf(_DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strValue = MelneNor.Text.Vb6Replace(strValue, _DirJob, "$(DirJob)", 1, -1,
                           StringComparison.CurrentCultureIgnoreCase)
        End If
        If _DirNc.Length > 0 AndAlso strValue.IndexOf(_DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strValue = MelneNor.Text.Vb6Replace(strValue, _DirNc, "$(DirNc)", 1, -1,
                           StringComparison.CurrentCultureIgnoreCase)
        End If
        If _DirOpt.Length > 0 AndAlso strValue.IndexOf(_DirOpt, StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strValue = MelneNor.Text.Vb6Replace(strValue, _DirOpt, "$(DirOpt)", 1, -1,
                           StringComparison.CurrentCultureIgnoreCase)
        End If
        Return strValue
    End Function
    ''' <summary>
    ''' Parses the stored history and walks the rows backwards so deletions do not shift the rows
    ''' still to be visited. Rows of other file names are deleted, compared in lower case, and kept
    ''' rows get real folder paths. AcceptChanges then removes the deleted rows.
    ''' </summary>
    Private Function DsDataLakeFromMemo05(ByVal strMemo05 As String) As clsDsDataLake

        Dim Ds As clsDsDataLake : Ds = DsDlFromString(strMemo05)

        Dim dr As DataRow = Nothing
        For i As Integer = Ds.Tables("NcFile").Rows.Count - 1 To 0 Step -1
            dr = Ds.Tables("NcFile").Rows(i)
            If dr("Filename").ToString.ToLower = _Filename.ToLower Then
                dr("FullFile") = DirFromPlaceholder(dr("FullFile").ToString)
            Else
                dr.Delete()
            End If
        Next
        Ds.AcceptChanges()

        Return Ds
    End Function

    ''' <summary>
    ''' Takes the dataset late-bound as Object and changes it in place: it drops rows of other file
    ''' names and converts folders to placeholders before serializing the result with DsDlToString.
    ''' </summary>
    Private Function DsDataLakeToMemo05(ByRef DsDataLake As Object) As String
        Dim sMemo05 As String = String.Empty
        Dim dr As DataRow = Nothing
        For i = DsDataLake.Tables("NcFile").Rows.Count - 1 To 0 Step -1
            dr = DsDataLake.Tables("NcFile").Rows(i)
            If dr("Filename").ToString.ToLower = _Filename.ToLower Then
                dr("FullFile") = DirToPlaceholder(dr("FullFile").ToString)
            Else
                dr.Delete()
            End If
        Next
        DsDataLake.AcceptChanges()

        Return DsDlToString(DsDataLake)
    End Function

    ''' <summary>
    ''' Enables OK only when _Filename is set and NcFile has a checked row for it with Status 0 or
    ''' 2. Any exception disables the button and shows the message.
    ''' </summary>
    Private Sub CheckData()
        Try
            If _Filename.Length > 0 AndAlso Not _DsDataLakeUt Is Nothing AndAlso
                _DsDataLakeUt.Tables("NcFile").Select(
                    String.Format("Filename = '{0}' AND Checked = True AND (Status = 0 OR Status = 2)", _Filename.Replace("'", "''"))
                    ).Count > 0 Then
                OK_Button.Enabled = True
            Else
                OK_Button.Enabled = False
            End If
        Catch ex As Exception
            OK_Button.Enabled = False
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

#End Region

#End Region


End Class
