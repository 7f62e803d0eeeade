' Handles two PDF tasks. Convert writes a PDF beside a source file by way of clsWord or clsExcel.
' Open copies the first job-data row into the table from GetDataTableCam, one row per column, with
' a caption and datatype taken from the localized LayCol table where one matches. It then either
' calls PdfSettings or calls PdfUpdate and opens the result. Errors are shown in a message box.
Imports System.IO
Imports System.Data
Imports MelneNor.Common
Imports ElraBex.ElraBex


Public Class clsPdf

    Private Shared _PdfModeSettingsCam As Integer = 0

    Public Shared Sub Convert(ByVal file As String)
        Try
            ' Only the extension changes, so C:\job\a.xlsx gives C:\job\a.pdf; any existing PDF
            ' there is deleted first.
            Dim pdfFile As String = System.IO.Path.ChangeExtension(file, ".pdf")
            If System.IO.File.Exists(pdfFile) = True Then
                System.IO.File.Delete(pdfFile)
            End If

            ' Extensions beginning with ".do", such as .doc, .docx or .dotx, go to Word; every
            ' other extension goes to Excel.
            If System.IO.Path.GetExtension(file).StartsWith(".do", StringComparison.CurrentCultureIgnoreCase) = True Then
                clsWord.Convert(file, pdfFile)
            Else
                clsExcel.Convert(file, pdfFile)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Shared Sub Open(pdfTemplate As String, pdfFile As String, xHwnd As IntPtr, bSettings As Boolean)
        Try
            Dim pdfDir As String = CStr(clsGlobal.StA("PdfTplDir", ""))
            If pdfDir.Length > 0 Then
                pdfDir = EvteVik.EvteVik.PathReplacePlaceholder(pdfDir)
            End If

            _PdfModeSettingsCam = clsGlobal.StA("PdfModeSettingsCam", 0)

            Dim dtCam As DataTable = ElraBex.ElraBex.GetDataTableCam()
            ' The shared table is emptied so that it holds only the columns of this job.
            dtCam.Rows.Clear()

            Dim ds As New JalleLia.DsLayCols
            ds.DataLoadLocalize()
            Dim dt As DataTable = ds.Tables("LayCol")

            Dim strCaption As String = String.Empty
            Dim strDatatype As String = String.Empty
            Dim drCol As DataRow = Nothing

            ' With no job data, dr is Nothing and reading dr.Table raises an exception, which the
            ' Catch below reports.
            Dim dr As DataRow = clsMain.GetDr()

            For Each col As DataColumn In dr.Table.Columns
                strCaption = col.ColumnName
                strDatatype = col.DataType.ToString()

                If Not dt Is Nothing Then
                    ' Find searches LayCol's primary key. The caption falls back from Caption to
                    ' Name to the column name, and the datatype falls back to the column's .NET
                    ' type name, such as "System.String".
                    drCol = dt.Rows.Find(col.ColumnName)
                    If Not drCol Is Nothing Then
                        strCaption = drCol("Caption").ToString
                        If strCaption.Length = 0 Then
                            strCaption = drCol("Name").ToString
                            If strCaption.Length = 0 Then
                                strCaption = col.ColumnName
                            End If
                        End If
                        strDatatype = drCol("Datatype").ToString
                        If strDatatype.Length = 0 Then
                            strDatatype = col.DataType.ToString()
                        End If
                    End If
                End If

                ' Each column becomes a row keyed "ncdata_" plus its name, so column ORDER gives
                ' "ncdata_ORDER" with its value as text.
                dtCam.Rows.Add("ncdata_" & col.ColumnName, strCaption, strDatatype, dr(col.ColumnName).ToString)
            Next
            dtCam.AcceptChanges()

            ' A template is asked for only when neither the PDF nor the given template exists and
            ' the settings view was not requested.
            If File.Exists(pdfFile) = False AndAlso File.Exists(pdfTemplate) = False AndAlso Not bSettings Then
                pdfTemplate = GetTemplate(pdfDir, xHwnd)
            End If

            ' The settings view opens when cfg was given, or when no PDF exists and no template
            ' was chosen (for example on cancel); otherwise PdfUpdate runs with the template and
            ' settings mode.
            If (File.Exists(pdfFile) = False And pdfTemplate.Length = 0) Or bSettings = True Then
                PdfSettings(pdfDir, pdfTemplate, dtCam)
            Else
                If PdfUpdate(pdfDir, pdfTemplate, pdfFile, dtCam, CType(_PdfModeSettingsCam, EnumPdfSettingsCam)) = True Then
                    ' The PDF is opened in its associated viewer through the shell, and only when
                    ' PdfUpdate returns True.
                    Dim psi As New ProcessStartInfo
                    psi.FileName = pdfFile
                    psi.UseShellExecute = True
                    Process.Start(psi)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Function GetTemplate(ByVal pdfDir As String, ByVal xHwnd As IntPtr) As String
        Try
            Dim strTemplate As String = ""
            Dim strFilter As String = "pdf"
            Dim strInitialDirectory As String = pdfDir
            If Not Directory.Exists(pdfDir) Then
                strInitialDirectory = pdfDir
            End If
            Dim dlg As New OpenFileDialog
            dlg.CheckFileExists = True
            dlg.Multiselect = False
            ' The start folder is set only when one is configured, and the dialog is owned by the
            ' caller's window handle.
            If strInitialDirectory.Length > 0 Then
                dlg.InitialDirectory = strInitialDirectory
            End If
            dlg.Filter = String.Format("{0} files (*.{0})|*.{0}", strFilter)
            If dlg.ShowDialog(New MelneNor.WindowWrapper(xHwnd)) = DialogResult.OK Then
                strTemplate = dlg.FileName
            End If
            dlg = Nothing
            Return strTemplate
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
