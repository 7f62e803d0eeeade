''' <summary>
''' Fills a report workbook with test results by driving a spreadsheet application through
''' late-bound COM automation. The calls share state through the shared fields: GetExcelApp must
''' first set pExcelApp from the class name in pExcelClass. WorkbookNew then creates pWorkbook from
''' a template, and WorkbookUpdate writes into that workbook. WorkbookUpdate fills the header cells
''' when piExcelItem is zero, then writes each result record into row ExcelRow + piExcelItem on a
''' sheet chosen by test type. GetRangeCell turns a start column, a column offset and a row into an
''' A1-style cell address.
''' </summary>
Public Class clsExcel
  Public Shared pExcelApp As Object
  Public Shared pWorkbook As Object
  Public Shared piExcelItem As Integer = 0

  Public Shared pExcelClass As String = ""
  Public Shared pDelimiter As String = ""

  Public Shared pWorkbookClose As Integer = 0

  ''' <summary>
  ''' Attaches to a running instance of pExcelClass through GetObject, and starts a new one with
  ''' CreateObject only if that throws. If both fail, the error reaches the outer Catch, is shown in
  ''' a system-modal message box, and the function returns False. On success the application is made
  ''' visible and the function returns True.
  ''' </summary>
  Public Shared Function GetExcelApp() As Boolean
    Try
      Try
        pExcelApp = GetObject(, pExcelClass)
      Catch ex As Exception
        Try
          pExcelApp = CreateObject(pExcelClass)
        Catch ex2 As Exception
          ' Rethrowing passes the CreateObject failure to the outer handler, so the user sees that
          ' error rather than the GetObject one.
          Throw
        End Try
      End Try
      pExcelApp.Visible = True
      Return True
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Compares FullName without regard to case and closes only the first matching open workbook,
  ''' discarding unsaved changes. When nothing matches, nothing happens. pExcelApp must already be
  ''' set.
  ''' </summary>
  Public Shared Sub WorkbookClose(ByVal FullName As String)
    Dim iWorkbook
    For Each iWorkbook In pExcelApp.Workbooks
      If StrComp(iWorkbook.FullName, FullName, CompareMethod.Text) = 0 Then
        iWorkbook.Close(False)
        Return
      End If
    Next
  End Sub

  ''' <summary>
  ''' Saves the new workbook under FullName straight away and keeps it in pWorkbook, which
  ''' WorkbookUpdate writes to afterwards.
  ''' </summary>
  Public Shared Sub WorkbookNew(ByVal FullName As String, ByVal Template As String)
    pWorkbook = pExcelApp.Workbooks.Add(Template)
    pWorkbook.SaveAs(FullName)
  End Sub

  ''' <summary>
  ''' Every record is written to the same row, ExcelRow + piExcelItem, so piExcelItem selects the
  ''' output row. AName must have at least two elements. The Delimiter argument is used here, not
  ''' pDelimiter.
  ''' </summary>
  Public Shared Sub WorkbookUpdate(ByVal AName() As String, ByVal Delimiter As String)
    Dim iCRow As clsRow
    Dim iSheet As Object
    Dim iRange As String
    Dim iTab As String
    Dim iExcelRow As Integer = clsGlobal.Settings.ExcelRow

    ' The header block B6 to B16 on sheet 1 is filled from clsTxt.pHead only when piExcelItem is
    ' zero.
    If piExcelItem = 0 Then
      iSheet = pWorkbook.Worksheets(1) 'Startblatt
      iSheet.Range("B6").Value = clsTxt.pHead.Programmname
      iSheet.Range("B7").Value = clsTxt.pHead.Projekt
      iSheet.Range("B8").Value = clsTxt.pHead.Benennung
      iSheet.Range("B9").Value = clsTxt.pHead.Pruefling_Nr
      iSheet.Range("B10").Value = clsTxt.pHead.Zeichnungs_Nr
      iSheet.Range("B11").Value = clsTxt.pHead.Zeichnungsdatum
      iSheet.Range("B12").Value = clsTxt.pHead.Aenderungsdatum
      iSheet.Range("B13").Value = clsTxt.pHead.Benutzer
      iSheet.Range("B14").Value = clsTxt.pHead.Erstellt_am
      iSheet.Range("B15").Value = clsTxt.pHead.Geprueft_am
      iSheet.Range("B16").Value = clsTxt.pHead.Ergebnis
    End If


    ' Pruefungsart is uppercased, so its case does not matter; records whose type is not RB, IS,
    ' SG or HV are skipped.
    For Each iCRow In clsTxt.pCRows

      Select Case UCase(iCRow.Pruefungsart)
        Case Is = "RB"
          iSheet = pWorkbook.Worksheets(2) 'Dateikopf
          iTab = "A"
          ' Column A holds the item name: AName(0), Delimiter and AName(1) when piExcelItem is
          ' zero, otherwise Delimiter and AName(1) only.
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          If piExcelItem = 0 Then
            iSheet.Range(iRange).Value = AName(0) & Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          Else
            iSheet.Range(iRange).Value = Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          End If

          ' The start column is looked up under the key Pruefungsart_Anschluss, so records for
          ' different connections land in separate column blocks of the same row. Offsets 0 to 3
          ' then fill adjacent columns; for example, a start column of "C" at row 10 gives C10,
          ' D10, E10 and F10.
          iTab = clsGlobal.DicItem(iCRow.Pruefungsart & "_" & iCRow.Anschluss, "B")
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          ' Each measured value passes through clsTxt.GetUnitVal with the unit argument given for
          ' its column.
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Rmin, "m")

          iRange = GetRangeCell(iTab, 1, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Rmax, "m")

          iRange = GetRangeCell(iTab, 2, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Rist, "m")

          iRange = GetRangeCell(iTab, 3, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Ergebnis


        ' IS results go to sheet 3 as six columns: test time, Rmin, Rist, Usoll, Uist and the
        ' result.
        Case Is = "IS"
          iSheet = pWorkbook.Worksheets(3) 'Isolationswiderstand

          iTab = "A"
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          If piExcelItem = 0 Then
            iSheet.Range(iRange).Value = AName(0) & Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          Else
            iSheet.Range(iRange).Value = Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          End If
          iTab = clsGlobal.DicItem(iCRow.Pruefungsart & "_" & iCRow.Anschluss, "B")
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Pruefzeit
          iRange = GetRangeCell(iTab, 1, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Rmin, "M")
          iRange = GetRangeCell(iTab, 2, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Rist, "G")
          iRange = GetRangeCell(iTab, 3, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Usoll, "")
          iRange = GetRangeCell(iTab, 4, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Uist, "")
          iRange = GetRangeCell(iTab, 5, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Ergebnis

        ' SG results go to sheet 4 as five columns, ending with the result.
        Case Is = "SG"
          iSheet = pWorkbook.Worksheets(4) 'Spannungsgen

          iTab = "A"
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          If piExcelItem = 0 Then
            iSheet.Range(iRange).Value = AName(0) & Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          Else
            iSheet.Range(iRange).Value = Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          End If
          iTab = clsGlobal.DicItem(iCRow.Pruefungsart & "_" & iCRow.Anschluss, "B")
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Pruefspannung, "")
          iRange = GetRangeCell(iTab, 1, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Huellkurve, "")
          iRange = GetRangeCell(iTab, 2, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Toleranz_max, "")
          iRange = GetRangeCell(iTab, 3, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Toleranz_ist, "")
          iRange = GetRangeCell(iTab, 4, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Ergebnis

        ' HV results go to sheet 5 as ten columns; UType is converted by clsTxt.GetUType, and the
        ' result goes in the last column.
        Case Is = "HV"
          iSheet = pWorkbook.Worksheets(5) 'Hochstromverhalten

          iTab = "A"
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          If piExcelItem = 0 Then
            iSheet.Range(iRange).Value = AName(0) & Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          Else
            iSheet.Range(iRange).Value = Delimiter & AName(1) 'AName wird in clsTxt.ReadExcel gefüllt
          End If
          iTab = clsGlobal.DicItem(iCRow.Pruefungsart & "_" & iCRow.Anschluss, "B")
          iRange = GetRangeCell(iTab, 0, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Pruefzeit
          iRange = GetRangeCell(iTab, 1, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Rampenzeit
          iRange = GetRangeCell(iTab, 2, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUType(iCRow.UType)
          iRange = GetRangeCell(iTab, 3, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Usoll, "")
          iRange = GetRangeCell(iTab, 4, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Ustart, "")
          iRange = GetRangeCell(iTab, 5, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Uist, "")
          iRange = GetRangeCell(iTab, 6, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Imin, "")
          iRange = GetRangeCell(iTab, 7, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Imax, "m")
          iRange = GetRangeCell(iTab, 8, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = clsTxt.GetUnitVal(iCRow.Iist, "m")
          iRange = GetRangeCell(iTab, 9, iExcelRow + piExcelItem)
          iSheet.Range(iRange).Value = iCRow.Ergebnis
      End Select
    Next
  End Sub
  ''' <summary>
  ''' IndexStr is a start column of one or two uppercase letters, iIndexStr is how many columns to
  ''' move right, and Index is the row. A first or second character outside A to Z returns column IV
  ''' at that row.
  ''' </summary>
  Public Shared Function GetRangeCell(ByVal IndexStr As String, ByVal iIndexStr As Long, ByVal Index As Long) As String
    Dim iChar(1) As Long
    'Erstes Zeichen
    iChar(0) = Asc(Mid(IndexStr, 1, 1))
    ' Codes 65 to 90 are the ASCII letters A to Z. A zero in iChar(1) means the column has a
    ' single letter.
    If 65 <= iChar(0) And iChar(0) <= 90 Then
      If Len(IndexStr) > 1 Then
        'Zweites Zeichen
        iChar(1) = Asc(Mid(IndexStr, 2, 1))
        If 65 <= iChar(1) And iChar(1) <= 90 Then
        Else
          Return "IV" & Index
        End If
      End If
    Else
      Return "IV" & Index
    End If
    ' Each pass moves one column to the right and carries like letter digits: a single Z becomes
    ' AA, and a second letter Z becomes A while the first letter steps up. For example, "Y" with
    ' offset 3 and row 12 goes Y, Z, AA, AB and returns "AB12".
    For i As Long = 1 To iIndexStr
      If iChar(1) = 0 Then
        If iChar(0) + 1 <= 90 Then
          iChar(0) = iChar(0) + 1
        Else
          iChar(0) = 65
          iChar(1) = 65 'A
        End If
      Else
        If iChar(1) + 1 <= 90 Then
          iChar(1) += 1
        Else
          iChar(0) = iChar(0) + 1
          iChar(1) = 65 'A
        End If
      End If
    Next
    ' A column that stayed single-letter is returned without a second character.
    If iChar(1) = 0 Then
      Return Chr(iChar(0)) & Index
    End If
    If iChar(0) > 73 Then
      iChar(0) = 73
      If iChar(1) > 86 Then iChar(1) = 86
    End If
    Return Chr(iChar(0)) & Chr(iChar(1)) & Index
  End Function
End Class
