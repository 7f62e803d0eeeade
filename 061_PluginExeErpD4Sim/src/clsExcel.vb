' Drives Excel through late-bound COM automation. Update attaches to a running Excel or starts
' one, opens or creates the workbook, writes each DataTable of the dataset into a same-named
' worksheet and saves it. Convert exports a workbook to PDF. Both first reload the COM class name
' from the settings. Save chooses the file format from the Excel version and the workbook's
' current format, and applies the access mode last set by SetXlAccessMode. Update shows errors in
' a message box, while Convert rethrows them.
Imports MelneNor
Imports EvteVik
Imports System.Runtime.InteropServices
Imports System.Threading
Imports MelneNorSettings
Imports System.IO
Imports Microsoft.VisualBasic.CompilerServices

Public Class clsExcel
    Private Shared _Classname As String = "Excel.Application"
    Public Shared _xlAccessMode As enumXlAccessMode = enumXlAccessMode.xlNoChange

    ''' <summary>
    ''' Accepts the numeric value or the enum name, ignoring case and surrounding spaces. Any other
    ''' input, such as "1" or "", gives xlNoChange, and then Save leaves out the access-mode
    ''' argument.
    ''' </summary>
    Public Shared Sub SetXlAccessMode(ByRef sXlAccessMode As String)
        Select Case sXlAccessMode.Trim.ToLower
            Case "2", "xlshared"
                _xlAccessMode = enumXlAccessMode.xlShared
            Case "3", "xlexclusive"
                _xlAccessMode = enumXlAccessMode.xlExclusive
            Case Else
                _xlAccessMode = enumXlAccessMode.xlNoChange
        End Select
    End Sub
    Public Shared Sub Update(ByVal file As String, ByRef ds As clsDsErp)
        Try
            ' The setting is read on every call, and the current value is its default.
            _Classname = CStr(clsGlobal.StA("ExcelClassname", _Classname))
            Dim app As Object = GetApp()
            AppActivate2(app)
            Dim doc As Object = Nothing

            'Daten in Excel aktualisieren

            If System.IO.File.Exists(file) Then
                doc = GetDoc(app, file)

                If doc IsNot Nothing Then
                    doc.Activate()
                Else
                    doc = app.Workbooks.Open(file)
                End If
            Else
                ' A new workbook is saved right away, after its folder is created, so that it has
                ' a path before any sheets are filled.
                doc = app.Workbooks.Add
                FileDirectoryCreate(file)
                Save(app, doc, file)
            End If

            Dim wks As Object
            For Each tbl As DataTable In ds.Tables
                wks = Nothing
                For Each ws As Object In doc.Worksheets
                    ' Strips "$" from the table name, so a table named "Orders$" matches the
                    ' worksheet "Orders".
                    If ws.Name = tbl.TableName.Replace("$", "") Then
                        wks = ws
                        Exit For
                    End If
                Next
                If wks Is Nothing Then
                    wks = doc.Worksheets.Add
                    wks.Name = tbl.TableName.Replace("$", "")
                End If

                ' Clears the whole used range, so the sheet holds only this dataset afterwards.
                wks.UsedRange.Clear()

                Dim iRow As Integer = 1

                For iC As Integer = 0 To tbl.Columns.Count - 1
                    wks.Range(GetCell(iC, iRow)).Value = tbl.Columns(iC).Caption
                Next

                For Each row As DataRow In tbl.Rows
                    iRow = iRow + 1
                    For iC As Integer = 0 To tbl.Columns.Count - 1
                        ' Only the sixth column (index 5) has its CR LF pairs replaced by LF,
                        ' starting at position 1 and replacing all occurrences (count -1).
                        If iC = 5 Then
                            wks.Range(GetCell(iC, iRow)).Value = Vb6Replace(row(iC).ToString, vbCrLf, vbLf, 1, -1, StringComparison.CurrentCulture)
                        Else
                            wks.Range(GetCell(iC, iRow)).Value = row(iC).ToString
                        End If
                    Next
                Next
            Next
            ' Save may change the extension to match the workbook's format.
            Save(app, doc, file)
            doc.Close(False)
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    Private Shared xlCol As List(Of String) = New List(Of String)({"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})

    ''' <summary>
    ''' Maps a zero-based column index and a row number to an A1 reference, for example iC=2, iR=5
    ''' gives "C5". Only 26 columns are mapped, and iC of 26 or more throws from List.Item.
    ''' </summary>
    Private Shared Function GetCell(ByVal iC As Integer, ByVal iR As Integer) As String
        Return xlCol.Item(iC) & iR.ToString
    End Function

    Public Enum enumXlAccessMode
        xlNoChange = 1
        xlShared = 2
        xlExclusive = 3
    End Enum

    ''' <summary>
    ''' Val turns a version such as "16.0" into 16. Versions below 12 save as .xls. Newer versions
    ''' keep the current format, except that a macro-enabled workbook without a VB project is saved
    ''' as .xlsx and any unlisted format as .xlsb. ChangeExtension swaps only the suffix, so "b.xls"
    ''' becomes "b.xlsx".
    ''' </summary>
    Public Shared Sub Save(ByRef app As Object, ByRef doc As Object, ByVal file As String)
        Dim ext As String
        Dim enu As Long
        With doc
            Dim xlVersion As Double = Val(app.Version)
            If xlVersion < 12 Then
                ext = ".xls"
                enu = Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal
            Else
                Select Case .FileFormat
                    Case Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook
                        ext = ".xlsx"
                        enu = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook
                    Case Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                        If .HasVBProject Then
                            ext = ".xlsm"
                            enu = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                        Else
                            ext = ".xlsx"
                            enu = Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook
                        End If
                    Case Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8
                        ext = ".xls"
                        enu = Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8
                    Case Else
                        ext = ".xlsb"
                        enu = Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel12
                End Select
            End If
            file = Path.ChangeExtension(file, ext)
            ' Turning alerts off suppresses the overwrite prompt, and they are switched back on
            ' after the save.
            app.DisplayAlerts = False
            If _xlAccessMode = enumXlAccessMode.xlNoChange Then
                .SaveAs(file, enu)
            Else
                ' The access mode is the seventh positional argument of SaveAs.
                .SaveAs(file, enu, Nothing, Nothing, Nothing, Nothing, CInt(_xlAccessMode))
            End If
            app.DisplayAlerts = True
        End With
    End Sub

    Private Shared Function GetApp() As Object
        Try
            Dim app As Object = Nothing
            Try
                ' GetObject attaches to a running instance. If none is running, it throws and a
                ' new instance is created.
                app = GetObject(, _Classname)
            Catch ex As Exception
                app = CreateObject(_Classname)
            End Try
            app.visible = True
            Return app

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Shared Sub AppActivate2(ByRef app As Object)
        app.visible = True
        ' -4140 and -4143 are Excel's minimized and normal window states, so a minimized window is
        ' restored.
        If app.WindowState = -4140 Then app.WindowState = -4143
        ' Tries AppActivate up to 10 times, 100 ms apart, and then activates by window handle in
        ' any case.
        For i = 1 To 10
            Try
                AppActivate(app.Caption)
            Catch ex As Exception
                Thread.Sleep(100)
                Continue For
            End Try
            Exit For
        Next
        WinApi.ActivateWindow(app.hwnd)
    End Sub

    Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
        Try
            Dim doc As Object = Nothing
            For Each doc In app.Workbooks
                ' Only workbooks already open in this instance are searched, comparing full paths
                ' without regard to case.
                If doc.FullName.tolower = file.ToLower Then
                    Return doc
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Shared Sub Convert(ByVal file As String, ByVal pdfFile As String)
        Try
            _Classname = CStr(clsGlobal.StA("ExcelClassname", _Classname))
            Dim app As Object = GetApp()

            Dim doc As Object = Nothing
            doc = GetDoc(app, file)
            If doc IsNot Nothing Then
                ' Type 0 is PDF. A workbook that was already open stays open, and one opened here
                ' is closed after the export.
                doc.ExportAsFixedFormat(0, pdfFile)
            Else
                doc = app.Workbooks.Open(file)
                doc.ExportAsFixedFormat(0, pdfFile)
                doc.Close()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
