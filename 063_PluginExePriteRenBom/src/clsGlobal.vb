Imports ClosedXML.Excel

''' <summary>
''' The globals of the bill-of-materials form: its settings stores, resources and layout flags, and the xlsx export.
''' </summary>
Public Class clsGlobal

  Public Shared Rm As MelneNorResources.MelneNorResourceManager
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings

  Public Shared Size16 As New Size(16, 16)
  Public Shared LayoutSave As Boolean = True
  ''' <summary>Set by Ctrl+Alt+F4: the user layout is deleted when the form closes.</summary>
  Public Shared bolLayoutRemove As Boolean = False

  ''' <summary>
  ''' Writes the table as the first sheet of an Excel workbook (xlsx), a row per data row; with includeHeaders a
  ''' first row of the column captions, as WriteDataTable writes them into the CSV.
  ''' </summary>
  Public Shared Sub WriteDataTableToXml(ByVal filename As String, ByVal sourceTable As DataTable, ByVal includeHeaders As Boolean)
    Using wb As New XLWorkbook
      Dim ws As IXLWorksheet = wb.Worksheets.Add(sourceTable.TableName)
      Dim iRow As Integer = 1
      If includeHeaders Then
        For iCol As Integer = 0 To sourceTable.Columns.Count - 1
          ws.Cell(1, iCol + 1).Value = sourceTable.Columns(iCol).Caption
        Next
        iRow = 2
      End If
      ws.Cell(iRow, 1).InsertData(sourceTable)
      wb.SaveAs(filename)
    End Using
  End Sub

End Class
