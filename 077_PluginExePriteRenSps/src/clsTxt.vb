' Parses a semicolon-separated test report text file into shared state: one header object (pHead)
' and a collection of row objects (pCRows), one per test line. ReadTxt must run first, because it
' creates pHead, pCRows and clsWord.pCFiles, and then sends each line to a reader chosen by its
' two-letter prefix. ReadAARst then adds more header fields from a database row keyed by file
' name. The remaining helpers format or scale numeric strings and write text using the same
' encoding.
Imports System.IO
Imports System.Text

Public Class clsTxt
  Public Shared pHead As clsHead
  Public Shared pCRows As Collection
  Public Const pSeparator As String = ";"
  ''' <summary>
  ''' Code page 1252 is used both for reading reports and for writing text in TxtFileWrite, so the
  ''' two stay byte-compatible.
  ''' </summary>
  Public Shared pEn As Encoding = Encoding.GetEncoding(1252)

  ''' <summary>
  ''' Resets all shared state on every call, so a previous report's rows and file list never carry
  ''' over. The report file itself is always the first entry of clsWord.pCFiles. On any exception it
  ''' shows a message box and returns False, leaving whatever was parsed up to that point in place.
  ''' </summary>
  Public Shared Function ReadTxt(File As String) As Boolean
    Try
      pHead = New clsHead
      pCRows = New Collection
      clsWord.pCFiles = New Collection
      clsWord.pCFiles.Add(File)

      Dim aLines() As String = IO.File.ReadAllLines(File, pEn)
      For Each Line As String In aLines
        ' The prefix match ignores case, so "rb" and "RB" are read the same way; lines with any
        ' other prefix are skipped silently.
        Select Case UCase(Left(Line, 2))
          Case Is = "AA" : ReadAA(Line)
          Case Is = "RB" : ReadRB(Line)
          Case Is = "IS" : ReadIS(Line)
          Case Is = "SG" : ReadSG(Line)
          Case Is = "HV" : ReadHV(Line)
        End Select
      Next

      Return True
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' All double quotes are removed before splitting, so a quoted field that contains ";" is still
  ''' split at that separator. Fields are matched by zero-based index, and indexes not listed are
  ''' ignored.
  ''' </summary>
  Public Shared Sub ReadAA(s As String)
    s = Replace(s, """", Nothing, , , CompareMethod.Text)
    Dim aVal = Split(s, pSeparator, , CompareMethod.Text)
    Dim v As String
    For i As Long = LBound(aVal) To UBound(aVal)
      v = aVal(i)
      Select Case i
        Case Is = 2 : pHead.Programmname = v
        Case Is = 4
          ' The result is "good" only when the field's numeric value is exactly 1; "1.0" counts,
          ' but "", "0" and "2" all give the error text.
          If 1.0 = Val(v) Then v = clsGlobal.Rm.GetString("msg_301", "Gut") Else v = clsGlobal.Rm.GetString("msg_302", "Fehler")
          pHead.Ergebnis = v
        ' Fields 6, 7 and 9 are combined as "f6, f7 - f9"; if field 6 is missing, the later
        ' appends still run on an unset value.
        Case Is = 6 : pHead.Geprueft_am = v
        Case Is = 7 : pHead.Geprueft_am &= ", " & v
        Case Is = 9 : pHead.Geprueft_am &= " - " & v
        Case Is = 12 : pHead.Benennung = v
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Turns scientific notation into an SI prefix. For example, "1.5E-3" with Unit "V" gives k=4,
  ''' e=-3 and basis "1.5", so the result is "1.5 mV". The "E" search ignores case.
  ''' </summary>
  Public Shared Function GetUnitExp(v As String, Optional Unit As String = "") As String
    Dim k As Long = InStr(1, v, "E", CompareMethod.Text)
    If k = 0 Then Return v & " " & Unit

    Dim e As Long = Val(Mid(v, k + 1))
    Dim basis As String = Left(v, k - 1)
    If e = -18 Then Return basis & " a" & Unit
    If e = -15 Then Return basis & " f" & Unit
    If e = -12 Then Return basis & " p" & Unit
    If e = -9 Then Return basis & " n" & Unit
    If e = -6 Then Return basis & " µ" & Unit
    If e = -3 Then Return basis & " m" & Unit
    If e = -2 Then Return basis & " c" & Unit
    If e = -1 Then Return basis & " d" & Unit
    If e = 1 Then Return basis & " da" & Unit
    If e = 2 Then Return basis & " h" & Unit
    If e = 3 Then Return basis & " k" & Unit
    If e = 6 Then Return basis & " M" & Unit
    If e = 9 Then Return basis & " G" & Unit
    If e = 12 Then Return basis & " T" & Unit
    If e = 15 Then Return basis & " P" & Unit
    If e = 18 Then Return basis & " E" & Unit
    ' An exponent with no matching prefix, such as E4, returns the original string with the unit
    ' appended.
    Return v & " " & Unit
  End Function

  Public Shared Sub ReadRB(s As String)
    Dim r As New clsRow
    s = Replace(s, """", Nothing, , , CompareMethod.Text)
    Dim aVal = Split(s, pSeparator, , CompareMethod.Text)
    Dim v As String
    For i As Long = LBound(aVal) To UBound(aVal)
      v = aVal(i)
      Select Case i
        Case Is = 0 : r.Pruefungsart = v
        Case Is = 1 : r.Pruefungs_Nr = v
        Case Is = 2
          r.Ueberschrift = v
          ' Anschluss is the text after the last space, so "Pin X12" gives "X12"; with no space,
          ' Anschluss stays unset.
          Dim k As Long = InStrRev(v, " ", , CompareMethod.Text)
          If k > 0 Then r.Anschluss = Mid(v, k + 1)
        Case Is = 3
          If 1.0 = Val(v) Then v = clsGlobal.Rm.GetString("msg_301", "Gut") Else v = clsGlobal.Rm.GetString("msg_302", "Fehler")
          r.Ergebnis = v
        Case Is = 4 : r.Wartezeit = v
        Case Is = 5 : r.Rmin = v
        Case Is = 6 : r.Rmax = v
        Case Is = 7 : r.Rist = v
      End Select
    Next
    pCRows.Add(r)
  End Sub

  ''' <summary>
  ''' Uses the same layout as ReadRB for fields 0–3; fields 7 and 8 are skipped.
  ''' </summary>
  Public Shared Sub ReadIS(s As String)
    Dim r As New clsRow
    s = Replace(s, """", Nothing, , , CompareMethod.Text)
    Dim aVal = Split(s, pSeparator, , CompareMethod.Text)
    Dim v As String
    For i As Long = LBound(aVal) To UBound(aVal)
      v = aVal(i)
      Select Case i
        Case Is = 0 : r.Pruefungsart = v
        Case Is = 1 : r.Pruefungs_Nr = v
        Case Is = 2
          r.Ueberschrift = v
          Dim k As Long = InStrRev(v, " ", , CompareMethod.Text)
          If k > 0 Then
            r.Anschluss = Mid(v, k + 1)
          End If
        Case Is = 3
          If 1.0 = Val(v) Then v = clsGlobal.Rm.GetString("msg_301", "Gut") Else v = clsGlobal.Rm.GetString("msg_302", "Fehler")
          r.Ergebnis = v
        Case Is = 4 : r.Pruefzeit = v
        Case Is = 5 : r.Usoll = v
        Case Is = 6 : r.Rmin = v
        Case Is = 9 : r.Uist = v
        Case Is = 10 : r.Rist = v
      End Select
    Next
    pCRows.Add(r)
  End Sub

  ''' <summary>
  ''' Field 11 names the image and curve files relative to clsWord.pFolder, which must already be
  ''' set before ReadTxt runs.
  ''' </summary>
  Public Shared Sub ReadSG(s As String)
    Dim r As New clsRow
    s = Replace(s, """", Nothing, , , CompareMethod.Text)
    Dim aVal = Split(s, pSeparator, , CompareMethod.Text)
    Dim v As String
    For i As Long = LBound(aVal) To UBound(aVal)
      v = aVal(i)
      Select Case i
        Case Is = 0 : r.Pruefungsart = v
        Case Is = 1 : r.Pruefungs_Nr = v
        Case Is = 2
          r.Ueberschrift = v
          Dim k As Long = InStrRev(v, " ", , CompareMethod.Text)
          If k > 0 Then r.Anschluss = Mid(v, k + 1)
        Case Is = 3
          If 1.0 = Val(v) Then v = clsGlobal.Rm.GetString("msg_301", "Gut") Else v = clsGlobal.Rm.GetString("msg_302", "Fehler")
          r.Ergebnis = v
        Case Is = 4 : r.Masterdatei = v
        Case Is = 5 : r.Masterkurve = v
        Case Is = 6 : r.Pruefspannung = v
        Case Is = 7 : r.Huellkurve = v
        Case Is = 8 : r.Toleranz_max = v
        Case Is = 10 : r.Toleranz_ist = v
        Case Is = 11
          ' The literal ".pcu/.bmp" is removed so that both the .bmp and the .pcu extensions can
          ' be added to the same base name.
          v = Replace(v, ".pcu/.bmp", Nothing, , , CompareMethod.Text)
          r.Bild = clsWord.pFolder & "\" & v & ".bmp"
          ' Only files that exist are kept and added to clsWord.pCFiles; a missing file leaves the
          ' property as Nothing.
          If Not IO.File.Exists(r.Bild) Then r.Bild = Nothing
          If r.Bild <> Nothing Then clsWord.pCFiles.Add(r.Bild)
          r.PCU = clsWord.pFolder & "\" & v & ".pcu"
          If Not IO.File.Exists(r.PCU) Then r.PCU = Nothing
          If r.PCU <> Nothing Then clsWord.pCFiles.Add(r.PCU)
          ' Ergebniskurve keeps the base name after the extensions are removed, even when neither
          ' file exists.
          r.Ergebniskurve = v
      End Select
    Next
    pCRows.Add(r)
  End Sub

  Public Shared Sub ReadHV(s As String)
    Dim r As New clsRow
    s = Replace(s, """", Nothing, , , CompareMethod.Text)
    Dim aVal = Split(s, pSeparator, , CompareMethod.Text)
    Dim v As String
    For i As Long = LBound(aVal) To UBound(aVal)
      v = aVal(i)
      Select Case i
        Case Is = 0 : r.Pruefungsart = v
        Case Is = 1 : r.Pruefungs_Nr = v
        Case Is = 2
          r.Ueberschrift = v
          Dim k As Long = InStrRev(v, " ", , CompareMethod.Text)
          If k > 0 Then
            r.Anschluss = Mid(v, k + 1)
          End If

        Case Is = 3
          If 1.0 = Val(v) Then v = clsGlobal.Rm.GetString("msg_301", "Gut") Else v = clsGlobal.Rm.GetString("msg_302", "Fehler")
          r.Ergebnis = v
        Case Is = 4 : r.Pruefzeit = v
        Case Is = 5 : r.Rampenzeit = v
        Case Is = 6 : r.Usoll = v
        Case Is = 7 : r.Ustart = v
        Case Is = 8 : r.Imin = v
        Case Is = 9 : r.Imax = v
        Case Is = 10 : r.UType = v
        Case Is = 11 : r.Uist = v
        Case Is = 12 : r.Iist = v
      End Select
    Next
    pCRows.Add(r)
  End Sub

  ''' <summary>
  ''' Needs pHead from an earlier ReadTxt call. The file name is sent as a parameter, not joined
  ''' into the SQL text.
  ''' </summary>
  Public Shared Function ReadAARst(FileName As String) As Boolean
    Dim Cnn As Common.DbConnection = Nothing
    Try
      Dim CnnStr As String = clsGlobal.StACam("DcCnn", "")
      Dim Dc As New BrariTro.BrariTroCls(CnnStr)
      Dc.Init()
      Cnn = Dc.Pf.CreateConnection
      Cnn.ConnectionString = Dc.CnnStr
      If Cnn.State = ConnectionState.Closed Then Cnn.Open()
      Dim s As String = "SELECT * FROM NCDATA WHERE FILENAME = @FILENAME"
      Dim Command As Common.DbCommand = Cnn.CreateCommand
      Command.CommandText = s
      Command.Parameters.Add(BrariTro.clsDbPf.CreateParameter(Command, "@FILENAME", DbType.String, 225, FileName))
      BrariTro.clsDbPf.CommandFix(Command)
      Dim dt As New DataTable("NCDATA")
      dt.Load(Command.ExecuteReader)
      ' The connection is closed as soon as the rows are loaded into the DataTable; the Finally
      ' block still disposes it if an exception happens earlier.
      If Cnn.State = ConnectionState.Open Then Cnn.Close()
      ' Every matching row is applied in turn, so when several rows share a FILENAME, the last
      ' row's values stay in pHead.
      For Each dr As DataRow In dt.Rows
        For Each column As DataColumn In dt.Columns
          ' Column names are compared in lower case, so the database column casing does not
          ' matter.
          Select Case LCase(column.ColumnName)
            Case Is = "filename" : pHead.Pruefling_Nr = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "drawingnumber" : pHead.Zeichnungs_Nr = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "createtime" : pHead.Zeichnungsdatum = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "lastedittime" : pHead.Aenderungsdatum = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "adresstext" : pHead.Benutzer = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "createdate" : pHead.Erstellt_am = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "programmer" : pHead.Pruefer = clsCamman.NZ(dr(column.ColumnName), "")
            Case Is = "projectnumber" : pHead.Projekt = clsCamman.NZ(dr(column.ColumnName), "")
          End Select
        Next
      Next
      Return True
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    Finally
      If Cnn IsNot Nothing Then Cnn.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Scales a base-unit value into the given prefix. For example, "1500" with "k" gives e=-3, so
  ''' the result is 1500×10^-3 = 1.5. An unknown or empty prefix leaves e=0 and returns the value
  ''' unchanged, and non-numeric input returns 0.
  ''' </summary>
  Public Shared Function GetUnitVal(v As String, Unit As String) As Double
    If Not IsNumeric(v) Then Return 0
    Dim e As Long
    Dim d As Double = Val(v)
    If Unit = "a" Then e = 18
    If Unit = "f" Then e = 15
    If Unit = "p" Then e = 12
    If Unit = "n" Then e = 9
    If Unit = "µ" Then e = 6
    If Unit = "m" Then e = 3
    If Unit = "c" Then e = 2
    If Unit = "d" Then e = 1
    If Unit = "da" Then e = -1
    If Unit = "h" Then e = -2
    If Unit = "k" Then e = -3
    If Unit = "M" Then e = -6
    If Unit = "G" Then e = -9
    If Unit = "T" Then e = -12
    If Unit = "P" Then e = -15
    If Unit = "E" Then e = -18
    Return d * 10 ^ e
  End Function

  Public Shared Function GetUType(v As String) As String
    ' The numeric value is turned back into text and compared, so "1", "1.0" and " 1" all map to
    ' "AC" and 2 maps to "DC"; any other input is returned as given.
    If 1 = Trim(CStr(Val(v))) Then Return "AC"
    If 2 = Trim(CStr(Val(v))) Then Return "DC"
    Return v
  End Function

  Public Shared Sub TxtFileWrite(sFile As String, sText As String)
    ' Overwrites any existing file completely.
    IO.File.WriteAllText(sFile, sText, pEn)
  End Sub

End Class
