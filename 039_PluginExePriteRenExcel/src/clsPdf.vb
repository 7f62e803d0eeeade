' Fills a PDF from a template using the first row of the "NcData" table, the dialog values and an
' optional uid row. It then prints, copies or opens the result, depending on the bits of the Excel
' mode value. Each value becomes a name/caption/datatype/value row, with captions and datatypes
' looked up in the localized LayCol layout, and that table goes to ElraBex.PdfUpdate. In CAQ mode
' the finished PDF is copied into the first listed directory. The HTML text then has its
' "ncdata_", "contact_", "dialog_" and "uid_" placeholders filled in and is written into the
' remaining directories.
Imports System.Collections.Generic
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Diagnostics
Imports EvteVik
Imports JalleLia
Imports GalbeVex
Imports ElraBex

Public Class clsPdf

#Region "Variables"

Public Shared _PdfExtractionMode As Boolean = False
''' <summary>
''' Read again from the "PdfModeSettingsCam" setting on every call to Open (default 0), then cast to
''' ElraBex.EnumPdfSettingsCam for PdfUpdate.
''' </summary>
Private Shared _PdfModeSettingsCam As Integer = 0

#End Region

    ''' <summary>
    ''' Opens the file with its associated application through the shell; any failure is shown in a
    ''' critical message box instead of being thrown to the caller.
    ''' </summary>
    Public Shared Sub ProcessExecute(ByVal fileName As String)
        Try
            Process.Start(New ProcessStartInfo() With {.FileName = fileName, .UseShellExecute = True, .WindowStyle = ProcessWindowStyle.Normal})
        Catch e As Exception
            MsgBox(e.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Open"
    ''' <summary>
    '''   Open as Pdf
    ''' </summary>
    ''' <param name="tplFile">template file</param>
    ''' <param name="dsXml">dataset with xml data</param>
    ''' <param name="item_ExcelMode">1=print, 2=preview</param>
    ''' <param name="item_Printer">printer name</param>
    ''' <param name="bolCaqMode">True: extended CAQ mode</param>
    ''' <param name="lstCaqXDir">list of directories</param>
    ''' <param name="strCaqXFullFile">output file with full path for the CAQ mode</param>
    ''' <param name="strCaqXFileName">output file for the CAQ mode excluding path</param>
    ''' <param name="strCaqHFileName">output file for the CAQ mode excluding path but with the extension ".html" (HtmlFileName)</param>
    ''' <param name="strHtmlText">html text of the pdf</param>
    Public Shared Sub Open(ByRef tplFile As String, ByRef dsXml As DataSet, ByRef item_Address As cbValDr, ByRef dic As Dictionary(Of String, String), ByRef item_ExcelMode As cbValInt, ByRef item_Printer As cbValStr, ByRef bolCaqMode As Boolean, ByRef lstCaqXDir As List(Of String), ByRef strCaqXFullFile As String, ByRef strCaqXFileName As String, ByRef strCaqHFileName As String, ByRef strHtmlText As String, ByRef strFile As String, ByRef item_Uid As cbValDr)
        Dim dt As DataTable
        Dim strFileName As String
        Dim strDirTpl As String

        ' The table must have at least one row, because row 0 is read directly and an empty table
        ' throws here.
        dt = dsXml.Tables("NcData")

        strFileName = dt.Rows(0)("Filename")

        strDirTpl = clsGlobal.StA("DirTpl", "")
        If (strDirTpl.Length > 0) Then
            strDirTpl = EvteVik.EvteVik.PathReplacePlaceholder(strDirTpl)
        End If
        _PdfModeSettingsCam = CType(clsGlobal.StA("PdfModeSettingsCam", 0), Integer)

        Dim dtPdf As DataTable = ElraBex.ElraBex.GetDataTableCam()
        ' The rows are cleared so the table passed to PdfUpdate holds only the values gathered in
        ' this call.
        dtPdf.Rows.Clear()

        ' Table LayCol
        '   contains name, caption and datatype
        Dim dsLay As New JalleLia.DsLayCols()
        dsLay.DataLoadLocalize()
        Dim dtLayCol As DataTable = dsLay.Tables("LayCol")

        If Not (dtLayCol Is Nothing) Then

            Dim colCaption As String = String.Empty
            Dim colDatatype As String = String.Empty

            Dim drLayCol As DataRow = Nothing
            Dim dr As DataRow = dt.Rows(0)

            For Each col As DataColumn In dr.Table.Columns
                colCaption = col.ColumnName
                colDatatype = col.DataType.ToString
                ' Rows.Find looks up LayCol by its primary key, which is matched against the
                ' column name. Caption falls back from Caption to Name to the column name, and
                ' Datatype falls back to the column's .NET type.
                drLayCol = dtLayCol.Rows.Find(col.ColumnName)
                If Not (drLayCol Is Nothing) Then
                    colCaption = drLayCol("Caption").ToString
                    If (colCaption.Length = 0) Then
                        colCaption = drLayCol("Name").ToString
                        If (colCaption.Length = 0) Then
                            colCaption = col.ColumnName
                        End If
                    End If
                    colDatatype = drLayCol("Datatype").ToString
                    If (colDatatype.Length = 0) Then
                        colDatatype = col.DataType.ToString
                    End If
                End If
                ' The four values go in the order name, caption, datatype, value, which must match
                ' the column order of the table from GetDataTableCam; the "ncdata_" prefix keeps
                ' these names apart from the dialog and uid entries.
                dtPdf.Rows.Add("ncdata_" & col.ColumnName, colCaption, colDatatype, dr(col.ColumnName).ToString)
            Next

            For Each strName As String In dic.Keys
                ' Dialog entries have no column type of their own, so "String" is the default when
                ' LayCol gives no datatype.
                colDatatype = "String"
                drLayCol = dtLayCol.Rows.Find(strName)
                If Not (drLayCol Is Nothing) Then
                    colCaption = drLayCol("Caption").ToString
                    If (colCaption.Length = 0) Then
                        colCaption = drLayCol("Name").ToString
                        If (colCaption.Length = 0) Then
                            colCaption = strName
                        End If
                    End If
                    colDatatype = drLayCol("Datatype").ToString
                    If (colDatatype.Length = 0) Then
                        colDatatype = "String"
                    End If
                End If
                dtPdf.Rows.Add("dialog_" & strName, colCaption, colDatatype, dic(strName).ToString)
            Next

            If Not (IsNothing(item_Uid)) Then
                dr = item_Uid.DRow
                For Each col As DataColumn In item_Uid.DRow.Table.Columns
                    colCaption = col.ColumnName
                    colDatatype = col.DataType.ToString
                    drLayCol = dtLayCol.Rows.Find(col.ColumnName)
                    If Not (drLayCol Is Nothing) Then
                        colCaption = drLayCol("Caption").ToString
                        If (colCaption.Length = 0) Then
                            colCaption = drLayCol("Name").ToString
                            If (colCaption.Length = 0) Then
                                colCaption = col.ColumnName
                            End If
                        End If
                        colDatatype = drLayCol("Datatype").ToString
                        If (colDatatype.Length = 0) Then
                            colDatatype = col.DataType.ToString
                        End If
                    End If
                    dtPdf.Rows.Add("uid_" & col.ColumnName, colCaption, colDatatype, dr(col.ColumnName).ToString)
                Next
            End If

            ' Marks all added rows as unchanged before the table is handed over. If LayCol could
            ' not be loaded, the table stays empty but PdfUpdate is still called.
            dtPdf.AcceptChanges()

        End If

        ElraBex.ElraBex.PdfUpdate(strDirTpl, tplFile, strFile, dtPdf, CType(_PdfModeSettingsCam, ElraBex.ElraBex.EnumPdfSettingsCam))

        ' When no mode is given, the PDF is only generated: nothing is printed, copied or opened.
        If Not (IsNothing(item_ExcelMode)) Then
            ' Printing needs both bits set: a value of 3 prints, while 1 or 2 alone does not.
            If Not (IsNothing(item_Printer)) AndAlso (item_ExcelMode.Value And 1) = 1 AndAlso (item_ExcelMode.Value And 2) = 2 Then
                PdfPrint(strFile, item_Printer.Value)
            End If
            ' CAQ-Modus: wir rufen einen anderen Pfad auf (zusätzlich, sonst nix)
            If (bolCaqMode And lstCaqXDir.Count > 0) Then
                Dim strCaqXPFullFile As String
                For i As Integer = 0 To lstCaqXDir.Count - 1 ' Jeden Eintrag aus lstCaqXDir durchlaufen
                    ' Only the first directory receives the PDF copy and the placeholder
                    ' substitution. For example, with directories {"C:\A", "C:\B"} and file name
                    ' "job.xyz", the PDF is copied to C:\A\job.xyz and the HTML text is written to
                    ' C:\B\job.html.
                    If (i = 0) Then
                        strCaqXFullFile = System.IO.Path.Combine(lstCaqXDir.Item(i), strCaqXFileName)
                        EvteVik.EvteVik.FileDirectoryCreate(strCaqXFullFile)
                        Dim lstTmp As New List(Of String)(New String() {strFile, strCaqXFullFile})
                        ' The list holds the source followed by the target; strCaqXFullFile is
                        ' ByRef, so the caller receives the copy's path.
                        EvteVik.EvteVik.FileCopy(lstTmp, False, True)
                        ' The HTML file name keeps the base name and swaps the extension, so
                        ' "job.xyz" becomes "job.html"; later iterations depend on this value
                        ' being set here first.
                        strCaqHFileName = System.IO.Path.ChangeExtension(strCaqXFileName, ".html")
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqXFileName", strCaqXFileName)
                        If (dt.Rows.Count > 0) Then
                            For Each col As DataColumn In dt.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "ncdata_" & col.ColumnName, dt.Rows.Item(0).Item(col.ColumnName).ToString)
                            Next
                        End If
                        ' Address values feed only the HTML placeholders, under the "contact_"
                        ' prefix; they never enter the PDF value table.
                        If Not (IsNothing(item_Address)) Then
                            For Each col As DataColumn In item_Address.DRow.Table.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "contact_" & col.ColumnName, item_Address.DRow.Item(col.ColumnName).ToString)
                            Next
                        End If
                        For Each kvp As KeyValuePair(Of String, String) In dic
                            strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_" & kvp.Key, kvp.Value)
                        Next
                        If Not (IsNothing(item_Uid)) Then
                            For Each col As DataColumn In item_Uid.DRow.Table.Columns
                                strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "uid_" & col.ColumnName, item_Uid.DRow.Item(col.ColumnName).ToString)
                            Next
                        End If

                        ' the copied pdf's full file: same path like XFullFile, with the extension ".pdf"
                        strCaqXPFullFile = System.IO.Path.ChangeExtension(strCaqXFullFile, ".pdf")
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqXFullFile", strCaqXFullFile)
                        strHtmlText = clsGlobal.HtmlTextReplace(strHtmlText, "dialog_CaqPFullFile", strCaqXPFullFile)
                    Else
                        Dim strCaqHFullFile As String = System.IO.Path.Combine(lstCaqXDir.Item(i), strCaqHFileName)
                        ' The comparison ignores case, so the HTML is not written over the copied
                        ' PDF when both resolve to the same path.
                        If Not (strCaqXFullFile.ToLower = strCaqHFullFile.ToLower) Then
                            EvteVik.EvteVik.FileDirectoryCreate(strCaqHFullFile)
                            clsGlobal.HtmlWrite(strCaqHFullFile, strHtmlText)
                        End If
                    End If
                Next
            End If

            ' The PDF is opened whenever bit 2 is clear: a value of 1 opens it, while 2 or 3 do
            ' not.
            If (item_ExcelMode.Value And 2) <> 2 Then
                ProcessExecute(strFile)
            End If
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Prints through the shell's "printto" verb for the file type, passing the printer name as the
    ''' argument.
    ''' </summary>
    Private Shared Sub PdfPrint(ByVal pdfFile As String, ByVal printerName As String)
        Dim prc As New System.Diagnostics.Process
        prc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        prc.StartInfo.Verb = "printto"
        prc.StartInfo.FileName = pdfFile
        ' The printer name is quoted so that a name with spaces stays one argument for the "printto"
        ' verb.
        prc.StartInfo.Arguments = """" & printerName & """"
        prc.StartInfo.CreateNoWindow = True
        prc.StartInfo.UseShellExecute = True
        prc.Start()
        ' After the application becomes idle, it gets up to 3000 ms to exit on its own. If it is
        ' still running and CloseMainWindow cannot send a close request, the process is killed so
        ' the print handler does not stay open.
        prc.WaitForInputIdle()
        If Not prc.HasExited Then
            If Not prc.WaitForExit(3000) AndAlso Not prc.CloseMainWindow Then
                prc.Kill()
            End If
        End If
        prc.Close()
    End Sub
End Class
