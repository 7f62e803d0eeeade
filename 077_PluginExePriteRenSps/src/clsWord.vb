''' <summary>
''' Builds a test report as a Word document through late-bound automation, exports it to PDF and
''' then moves or deletes the source files. CreateSpsDoc drives the sequence: it reads the result
''' text through clsTxt, attaches to or starts Word in GetWordApp, closes any open copy of the
''' target .doc, recreates it from pDocTemplate in DocumentNew, types the content in DocumentCreate,
''' exports a PDF beside it and finally calls FilesMove. All methods share state through Shared
''' fields, so pWordApp and pDoc must be set by GetWordApp and DocumentNew before DocumentCreate or
''' PrintDocumentCreate use them. Settings such as pWordClass, pDocTemplate, pTempFolder, pCFiles,
''' pDocReadOnly and pDelete are read here but never assigned in this class. PrintDocumentCreate
''' separately appends a bold label and value sheet built from clsCamman fields to the current pDoc.
''' </summary>
Public Class clsWord
    ''' <summary>
    ''' Word is reached only through Object references, so these integers are passed where Word's
    ''' enumeration members would otherwise appear in the late-bound calls below.
    ''' </summary>
    Public Const wdItem As Integer = 16
    Public Const wdLine As Integer = 5
    Public Const wdAlignTabLeft As Integer = 0
    Public Const wdTabLeaderSpaces As Integer = 0
    Public Const wdNumberOfPagesInDocument As Integer = 4
    Public Const wdGoToBookmark As Integer = -1
    Public Const wdPageBreak As Integer = 7
    Public Const wdGoToLine As Integer = 3
    Public Const wdGoToLast As Integer = -1
    Public Const wdExportFormatPDF As Integer = 17
    Public Const wdExportOptimizeForPrint As Integer = 0
    Public Const wdExportAllDocument As Integer = 0
    Public Const wdExportDocumentContent As Integer = 0
    Public Const wdExportCreateNoBookmarks As Integer = 0
    ''' <summary>
    ''' Read by CreateSpsDoc after export: the value 1 marks the finished .doc read-only, and any
    ''' other value leaves its attributes unchanged.
    ''' </summary>
    Public Shared pDocReadOnly As Integer
    ''' <summary>
    ''' The value 1 makes CreateSpsDoc delete the .doc after the PDF is written, clearing read-only
    ''' first, so with both flags at 1 only the PDF is left.
    ''' </summary>
    Public Shared pDelete As Integer
    ''' <summary>
    ''' Source folder of the .txt file; FilesMove replaces this text inside each path with
    ''' pTempFolder to build the target path.
    ''' </summary>
    Public Shared pFolder As String
    Public Shared pTxtFile As String
    Public Shared pDocFile As String
    Public Shared pDocPrintFile As String
    Public Shared pPrinter As String
    Public Shared pPrintFile As String
    ''' <summary>
    ''' ProgID handed to both GetObject and CreateObject in GetWordApp.
    ''' </summary>
    Public Shared pWordClass As String = ""
    Public Shared pReferenceFilename As String = ""
    ''' <summary>
    ''' Template passed to Documents.Add in DocumentNew.
    ''' </summary>
    Public Shared pDocTemplate As String = ""
    ''' <summary>
    ''' When this folder exists FilesMove moves files into it; when it does not, the files are
    ''' deleted instead.
    ''' </summary>
    Public Shared pTempFolder As String = ""
    Public Shared pCreateDateMode As clsAllUserSettings.enumWordCreateDateMode = clsAllUserSettings.enumWordCreateDateMode.Date_Ini_File_CopyRow
    ''' <summary>
    ''' Paths walked by FilesMove; each item is used as a string.
    ''' </summary>
    Public Shared pCFiles As Collection
    ''' <summary>
    ''' Late-bound Word application and current document, shared by every method here; because they
    ''' are typed as Object, each member call is resolved only when it runs.
    ''' </summary>
    Public Shared pWordApp As Object
    Public Shared pDoc As Object
    Public Shared pWordAppVersion As Integer
    ''' <summary>
    ''' Returns False without a message when the .txt is missing or either clsTxt read reports
    ''' failure; any exception is shown in a system-modal box and also returns False. Example:
    ''' Folder1 "in", Folder2 "out", FileName "A1" reads in\A1.txt and writes out\A1.doc and
    ''' out\A1.pdf.
    ''' </summary>
    Public Shared Function CreateSpsDoc(ByVal Folder1 As String, ByVal Folder2 As String, ByVal FileName As String) As Boolean
        Try
            pTxtFile = Folder1 & "\" & FileName & ".txt"
            If Not System.IO.File.Exists(pTxtFile) Then Return False
            ' pFolder is set only after the existence check, so on an early return it still holds
            ' the folder from the previous call.
            pFolder = Folder1
            pDocFile = Folder2 & "\" & FileName & ".doc"
            ' Both reads must succeed before Word is started; ReadAARst receives only the bare
            ' file name, not a path.
            If Not (clsTxt.ReadTxt(pTxtFile)) Then Return False
            If Not (clsTxt.ReadAARst(FileName)) Then Return False
            If Not (GetWordApp()) Then Return False
            ' An open copy of the same path in Word is closed without saving so the file on disk
            ' can be deleted and replaced.
            Call DocumentClose(pDocFile)
            If System.IO.File.Exists(pDocFile) Then
                ' Read-only is cleared first because File.Delete fails on a read-only file, and a
                ' previous run with pDocReadOnly = 1 leaves the .doc in that state.
                System.IO.File.SetAttributes(pDocFile, System.IO.File.GetAttributes(pDocFile) And Not System.IO.FileAttributes.ReadOnly)
                System.IO.File.Delete(pDocFile)
            End If
            ' Order matters: DocumentNew sets pDoc, which DocumentCreate and the export below
            ' depend on.
            Call DocumentNew(pDocFile)
            Call DocumentCreate()
            pDocPrintFile = Folder2 & "\" & FileName & ".pdf"
            ' Any earlier PDF is removed so the export writes a fresh file.
            If System.IO.File.Exists(pDocPrintFile) Then System.IO.File.Delete(pDocPrintFile)
            ' Word's current open directory is pointed at the output folder; the export itself
            ' still uses the full path held in pDocPrintFile.
            pWordApp.ChangeFileOpenDirectory(Folder2 & "\")
            ' Range is set to the whole document, so the From and To values do not limit the
            ' exported pages.
            pDoc.ExportAsFixedFormat(OutputFileName:=pDocPrintFile, ExportFormat:=wdExportFormatPDF, OpenAfterExport:=False, OptimizeFor:=wdExportOptimizeForPrint, _
                Range:=wdExportAllDocument, From:=1, To:=1, Item:=wdExportDocumentContent, _
                IncludeDocProps:=True, KeepIRM:=True, CreateBookmarks:=wdExportCreateNoBookmarks, DocStructureTags:=True, BitmapMissingFonts:=True, UseISO19005_1:=False)
            ' Close(True) saves pending changes, so the .doc on disk holds the typed content
            ' before it is marked read-only or deleted.
            pDoc.Close(True)
            ' Source files are touched only after the .doc and PDF exist; an exception earlier
            ' jumps to the handler and leaves them in place.
            Call FilesMove()
            If pDocReadOnly = 1 Then
                Dim fi As New System.IO.FileInfo(pDocFile)
                If fi.IsReadOnly = False Then fi.IsReadOnly = True
            End If
            ' The read-only attribute set just above is cleared again before deleting, since
            ' File.Delete would otherwise throw.
            If pDelete = 1 And pDocPrintFile <> vbNullString Then
                If System.IO.File.Exists(pDocFile) Then
                    System.IO.File.SetAttributes(pDocFile, System.IO.File.GetAttributes(pDocFile) And Not System.IO.FileAttributes.ReadOnly)
                    System.IO.File.Delete(pDocFile)
                End If
            End If
            Return True
        Catch ex As Exception
            ' Every failure in the sequence ends here, is shown modally and turns into a False
            ' result.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, vbNullString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Attaches to a running instance of pWordClass first and starts a new one only when GetObject
    ''' throws; a failure in CreateObject is rethrown to the outer handler, shown to the user and
    ''' returned as False.
    ''' </summary>
    Public Shared Function GetWordApp() As Boolean
        Try
            Try
                pWordApp = GetObject(vbNullString, pWordClass)
            Catch ex As Exception
                Try
                    pWordApp = CreateObject(pWordClass)
                Catch ex1 As Exception
                    Throw
                End Try
            End Try
            ' The instance is made visible even when it was already running, and the reference
            ' stays in pWordApp for all later calls.
            pWordApp.Visible = True
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, vbNullString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Compares full paths case-insensitively and closes only the first match, discarding its
    ''' unsaved changes; with no match nothing happens. pWordApp must already be set.
    ''' </summary>
    Public Shared Sub DocumentClose(ByVal FullName As String)
        For Each doc In pWordApp.Documents
            If StrComp(doc.FullName, FullName, CompareMethod.Text) = 0 Then
                doc.Close(False)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Saving right after creation gives pDoc its final path before any content is typed;
    ''' CreateSpsDoc's later Close(True) saves into that same file.
    ''' </summary>
    Public Shared Sub DocumentNew(ByVal FullName As String)
        pDoc = pWordApp.Documents.Add(pDocTemplate)
        pDoc.SaveAs(FullName)
    End Sub
    ''' <summary>
    ''' Types the report at the selection of pDoc's active window: a header block from clsTxt.pHead,
    ''' then one block per row of clsTxt.pCRows whose Pruefungsart in upper case is RB, IS, SG or
    ''' HV; rows of any other kind produce no output. Each row block ends with a page-count check
    ''' that keeps the block on one page where it fits.
    ''' </summary>
    Public Shared Sub DocumentCreate()
        Dim oSel As Object
        Dim lInfo As Long
        Dim lInfo1 As Long
        Dim c As String
        Dim key As String
        Dim Pruefungsart As String
        Dim oRow As clsRow
        Dim value As String

        ' Activating the window first makes the Selection read next belong to pDoc rather than to
        ' another open document.
        pDoc.ActiveWindow.Activate()
        oSel = pDoc.ActiveWindow.Selection
        ' Tab stops are cleared and the default reset so settings from the template do not shape
        ' the header.
        oSel.ParagraphFormat.TabStops.ClearAll()
        pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

        ' Stops at 4 cm and 4.5 cm line up each header line as label, tab, colon, tab, value.
        oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(4), wdAlignTabLeft, wdTabLeaderSpaces)
        oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(4.5), wdAlignTabLeft, wdTabLeaderSpaces)

        ' Word treats vbVerticalTab as a manual line break, so all header lines stay in one
        ' paragraph and share the tab stops set above.
        oSel.TypeText(clsGlobal.Rm.GetString("msg_310", "Programmname") & vbTab & ":" & vbTab & clsTxt.pHead.Programmname & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_311", "Projekt") & vbTab & ":" & vbTab & clsTxt.pHead.Projekt & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_312", "Benennung") & vbTab & ":" & vbTab & clsTxt.pHead.Benennung & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_313", "Prüfling Nr.") & vbTab & ":" & vbTab & clsTxt.pHead.Pruefling_Nr & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_314", "Zeichnungs Nr.") & vbTab & ":" & vbTab & clsTxt.pHead.Zeichnungs_Nr & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_315", "Zeichnungsdatum") & vbTab & ":" & vbTab & clsTxt.pHead.Zeichnungsdatum & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_316", "Änderungsdatum") & vbTab & ":" & vbTab & clsTxt.pHead.Aenderungsdatum & vbVerticalTab)
        ' A lone vertical tab adds an empty line between groups of header lines.
        oSel.TypeText(ControlChars.VerticalTab.ToString)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_317", "Prüfer") & vbTab & ":" & vbTab & clsTxt.pHead.Benutzer & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_318", "PRG erstellt am") & vbTab & ":" & vbTab & clsTxt.pHead.Erstellt_am & vbVerticalTab)
        oSel.TypeText(clsGlobal.Rm.GetString("msg_319", "Geprüft am") & vbTab & ":" & vbTab & clsTxt.pHead.Geprueft_am & vbVerticalTab)
        oSel.TypeText(ControlChars.VerticalTab.ToString)

        ' Only the result line of the header is bold; bold is switched off again right after it.
        oSel.Font.Bold = True
        oSel.TypeText(clsGlobal.Rm.GetString("msg_320", "Ergebnis") & vbTab & ":" & vbTab & clsTxt.pHead.Ergebnis)
        oSel.Font.Bold = False
        ' Two paragraph marks end the header paragraph and leave an empty paragraph before the row
        ' blocks.
        oSel.TypeParagraph()
        oSel.TypeParagraph()

        oSel.ParagraphFormat.TabStops.ClearAll()
        pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

        For Each oRow In clsTxt.pCRows
            ' UCase makes the match case-insensitive, so "rb" and "Rb" both take the RB branch.
            Select Case UCase(oRow.Pruefungsart)
                Case "RB"
                    ' A new paragraph is started and the page count noted before anything is
                    ' typed, so the comparison at the end of the block shows whether this block
                    ' spilled onto a further page.
                    oSel.TypeParagraph()
                    lInfo = oSel.Information(wdNumberOfPagesInDocument)
                    ' The bookmark marks the start of the block under a name such as "bm12" built
                    ' from Pruefungs_Nr; the page check jumps back to it.
                    c = "bm" & oRow.Pruefungs_Nr
                    oSel.Bookmarks.Add(Name:=c)

                    ' Stops at 0.7, 2 and 13.5 cm place number, kind, heading and result of the
                    ' bold title line.
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(0.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(2), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(13.5), wdAlignTabLeft, wdTabLeaderSpaces)

                    oSel.Font.Bold = True
                    ' Example title line: "#12", tab, "RB:", tab, heading, tab, result.
                    oSel.TypeText("#" & oRow.Pruefungs_Nr & vbTab & oRow.Pruefungsart & _
                        ":" & vbTab & oRow.Ueberschrift & vbTab & oRow.Ergebnis)
                    oSel.Font.Bold = False
                    oSel.TypeParagraph()
                    ' Stops are cleared after the title so the value lines below get their own
                    ' set.
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    ' Stops at 5.7 and 11.2 cm align the Rmin, Rmax and Rist columns on one line.
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(5.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(11.2), wdAlignTabLeft, wdTabLeaderSpaces)
                    ' GetString receives a key, a fallback text and the value for {0}; measured
                    ' values pass through clsTxt.GetUnitExp before they are inserted.
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_330", "Wartezeit = {0}s", oRow.Wartezeit) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_331", "Rmin      = {0}Ohm", clsTxt.GetUnitExp(oRow.Rmin, "")) & vbTab & clsGlobal.Rm.GetString("msg_332", "Rmax = {0}Ohm", clsTxt.GetUnitExp(oRow.Rmax, "")) & vbTab & clsGlobal.Rm.GetString("msg_333", "Rist = {0}Ohm", clsTxt.GetUnitExp(oRow.Rist, "")))

                    oSel.TypeParagraph()
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    ' Example: the block started with 3 pages (lInfo = 3) and the document now has
                    ' 4; the selection jumps to the bookmark, a page break there pushes the whole
                    ' block to the new page, and the selection returns to the last line to
                    ' continue typing. If the count is unchanged nothing moves.
                    lInfo1 = oSel.Information(wdNumberOfPagesInDocument)
                    If lInfo < lInfo1 Then
                        oSel.GoTo(wdGoToBookmark, Name:=c)
                        oSel.InsertBreak(Type:=wdPageBreak)
                        oSel.GoTo(What:=wdGoToLine, Which:=wdGoToLast)
                    End If
                Case "IS"
                    ' Same title, stops and page check as RB, followed by test time, set and
                    ' actual voltage, and Rmin and Rist lines.
                    oSel.TypeParagraph()
                    lInfo = oSel.Information(wdNumberOfPagesInDocument)
                    c = "bm" & oRow.Pruefungs_Nr
                    oSel.Bookmarks.Add(Name:=c)

                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(0.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(2), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(13.5), wdAlignTabLeft, wdTabLeaderSpaces)

                    oSel.Font.Bold = True
                    oSel.TypeText("#" & oRow.Pruefungs_Nr & vbTab & oRow.Pruefungsart & _
                        ":" & vbTab & oRow.Ueberschrift & vbTab & oRow.Ergebnis)
                    oSel.Font.Bold = False
                    oSel.TypeParagraph()
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(5.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(11.2), wdAlignTabLeft, wdTabLeaderSpaces)
                    ' The three value lines share one paragraph through vertical tabs, so the 5.7
                    ' and 11.2 cm stops apply to all of them.
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_340", "Prüfzeit   = {0}s", oRow.Pruefzeit) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_341", "Usoll      = {0}V", clsTxt.GetUnitExp(oRow.Usoll, "")) & vbTab & clsGlobal.Rm.GetString("msg_342", "Uist = {0}V", clsTxt.GetUnitExp(oRow.Uist, "")) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_343", "Rmin       = {0}Ohm", clsTxt.GetUnitExp(oRow.Rmin, "")) & vbTab & clsGlobal.Rm.GetString("msg_344", "Rist = {0}Ohm", clsTxt.GetUnitExp(oRow.Rist, "")))

                    oSel.TypeParagraph()
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    lInfo1 = oSel.Information(wdNumberOfPagesInDocument)
                    If lInfo < lInfo1 Then
                        oSel.GoTo(wdGoToBookmark, Name:=c)
                        oSel.InsertBreak(Type:=wdPageBreak)
                        oSel.GoTo(What:=wdGoToLine, Which:=wdGoToLast)
                    End If
                ' SG blocks list file, curve, connection and tolerance values one per line with
                ' the default stops only, and end with the result picture.
                Case "SG"
                    oSel.TypeParagraph()
                    lInfo = oSel.Information(wdNumberOfPagesInDocument)
                    c = "bm" & oRow.Pruefungs_Nr
                    oSel.Bookmarks.Add(Name:=c)

                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(0.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(2), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(13.5), wdAlignTabLeft, wdTabLeaderSpaces)

                    oSel.Font.Bold = True
                    oSel.TypeText("#" & oRow.Pruefungs_Nr & vbTab & oRow.Pruefungsart & _
                        ":" & vbTab & oRow.Ueberschrift & vbTab & oRow.Ergebnis)
                    oSel.Font.Bold = False
                    oSel.TypeParagraph()
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    oSel.TypeText(clsGlobal.Rm.GetString("msg_350", "Masterdatei   = {0}", oRow.Masterdatei) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_351", "Masterkurve   = {0}", oRow.Masterkurve) & vbVerticalTab)

                    oSel.TypeText(clsGlobal.Rm.GetString("msg_352", "Anschluss     = {0}", oRow.Anschluss) & vbVerticalTab)

                    oSel.TypeText(clsGlobal.Rm.GetString("msg_353", "Prüfspannung  = {0}V", clsTxt.GetUnitExp(oRow.Pruefspannung, "")) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_354", "Hüllkurve     = {0}%", clsTxt.GetUnitExp(oRow.Huellkurve, "")) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_355", "Toler. max.   = {0}%", clsTxt.GetUnitExp(oRow.Toleranz_max, "")) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_356", "Toleranz_ist  = {0}%", clsTxt.GetUnitExp(oRow.Toleranz_ist, "")) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_357", "Ergebniskurve = {0}.pcu/.bmp", oRow.Ergebniskurve) & vbVerticalTab)

                    ' With no picture path a text note is typed instead; otherwise the image is
                    ' embedded rather than linked, so the .doc and PDF do not depend on the file
                    ' staying where it is.
                    If oRow.Bild = vbNullString Then
                        oSel.TypeText(clsGlobal.Rm.GetString("msg_358", "Bild fehlt!"))
                    Else
                        oSel.InlineShapes.AddPicture(FileName:=oRow.Bild, LinkToFile:=False, SaveWithDocument:=True)
                    End If

                    oSel.TypeParagraph()

                    ' An embedded picture can easily cross a page end, in which case the whole
                    ' block moves to the next page like the other kinds.
                    lInfo1 = oSel.Information(wdNumberOfPagesInDocument)
                    If lInfo < lInfo1 Then
                        oSel.GoTo(wdGoToBookmark, Name:=c)
                        oSel.InsertBreak(Type:=wdPageBreak)
                        oSel.GoTo(What:=wdGoToLine, Which:=wdGoToLast)
                    End If
                ' HV blocks add ramp time, start voltage and a current line with minimum, maximum
                ' and actual values to the RB layout.
                Case "HV"
                    oSel.TypeParagraph()
                    lInfo = oSel.Information(wdNumberOfPagesInDocument)
                    c = "bm" & oRow.Pruefungs_Nr
                    oSel.Bookmarks.Add(Name:=c)

                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(0.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(2), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(13.5), wdAlignTabLeft, wdTabLeaderSpaces)

                    oSel.Font.Bold = True
                    oSel.TypeText("#" & oRow.Pruefungs_Nr & vbTab & oRow.Pruefungsart & _
                        ":" & vbTab & oRow.Ueberschrift & vbTab & oRow.Ergebnis)
                    oSel.Font.Bold = False
                    oSel.TypeParagraph()
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(5.7), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(11.2), wdAlignTabLeft, wdTabLeaderSpaces)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_360", "Prüfzeit   = {0}s", oRow.Pruefzeit) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_361", "Rampenzeit = {0}s", oRow.Rampenzeit) & vbVerticalTab)

                    ' The value returned by clsTxt.GetUType for oRow.UType fills {1} after both
                    ' voltages; the double tab puts Uist at the 11.2 cm stop when the Usoll text
                    ' ends before the first stop.
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_362", "Usoll      = {0}V {1}", clsTxt.GetUnitExp(oRow.Usoll, ""), clsTxt.GetUType(oRow.UType)) & vbTab & vbTab & clsGlobal.Rm.GetString("msg_367", "Uist = {0}V {1}", clsTxt.GetUnitExp(oRow.Uist, ""), clsTxt.GetUType(oRow.UType)) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_363", "Ustart     = {0}V", clsTxt.GetUnitExp(oRow.Ustart, "")) & vbVerticalTab)
                    oSel.TypeText(clsGlobal.Rm.GetString("msg_364", "Imin       = {0}A", clsTxt.GetUnitExp(oRow.Imin, "")) & vbTab & clsGlobal.Rm.GetString("msg_365", "Imax = {0}A", clsTxt.GetUnitExp(oRow.Imax, "")) & vbTab & clsGlobal.Rm.GetString("msg_366", "Iist = {0}A", clsTxt.GetUnitExp(oRow.Iist, "")))

                    oSel.TypeParagraph()
                    oSel.ParagraphFormat.TabStops.ClearAll()
                    pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

                    ' Same page check as the other kinds, using this block's bookmark in c.
                    lInfo1 = oSel.Information(wdNumberOfPagesInDocument)
                    If lInfo < lInfo1 Then
                        oSel.GoTo(wdGoToBookmark, Name:=c)
                        oSel.InsertBreak(Type:=wdPageBreak)
                        oSel.GoTo(What:=wdGoToLine, Which:=wdGoToLast)
                    End If
            End Select
        Next
        ' Releases the local reference to the selection once all rows are typed.
        oSel = Nothing
    End Sub
    ''' <summary>
    ''' Handles each path in pCFiles except those whose last three characters equal the machine's
    ''' default NC file extension, compared case-insensitively; matching files stay where they are.
    ''' </summary>
    Public Shared Sub FilesMove()
        Dim fn As String
        Dim fn1 As String

        For Each fn In pCFiles
            ' Right(fn, 3) compares exactly three characters, so only a three-character setting
            ' without the dot can ever match.
            If StrComp(clsGlobal.Settings.MachineDefaultNcFileExtension, Right(fn, 3), CompareMethod.Text) <> 0 Then
                If System.IO.Directory.Exists(pTempFolder) Then
                    ' Replace swaps every case-insensitive occurrence of pFolder in the path; with
                    ' pFolder "in" and pTempFolder "tmp", "in\A1.txt" becomes "tmp\A1.txt".
                    fn1 = Replace(fn, pFolder, pTempFolder, 1, -1, CompareMethod.Text)
                    ' File.Move throws when the target exists, so an older copy in the temp folder
                    ' is deleted first.
                    If System.IO.File.Exists(fn1) Then System.IO.File.Delete(fn1)
                    System.IO.File.Move(fn, fn1)
                Else
                    ' Without a temp folder the file is removed outright rather than kept.
                    System.IO.File.Delete(fn)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lets pending window messages run, then brings the Word window to the front by its caption;
    ''' any exception is swallowed so callers carry on regardless.
    ''' </summary>
    Public Shared Sub WordAppActivate()
        Try
            System.Windows.Forms.Application.DoEvents()
            AppActivate(pWordApp.Caption)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Appends a label and value sheet for fn to pDoc, with bold labels from clsCamman.CCapFld and
    ''' values from the dictionary returned by clsCamman.GetColFieldValue. An empty dictionary ends
    ''' the method before anything is typed; after that, every key used must be present, because
    ''' Dictionary.Item throws KeyNotFoundException for a missing key. flag = 2 adds a second,
    ''' longer block of fields.
    ''' </summary>
    Public Shared Sub PrintDocumentCreate(ByVal fn As String, ByVal flag As Integer, ByVal NewPage As Boolean)
        Dim dictfields As Dictionary(Of String, String)
        Dim oSel As Object
        Dim key As String

        dictfields = clsCamman.GetColFieldValue(fn)
        If dictfields.Count = 0 Then Exit Sub

        pDoc.ActiveWindow.Activate()
        oSel = pDoc.ActiveWindow.Selection
        ' The page break goes at the current selection, so the new sheet starts on a fresh page.
        If NewPage Then oSel.InsertBreak(Type:=wdPageBreak)

        oSel.ParagraphFormat.TabStops.ClearAll()
        pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

        oSel.TypeParagraph()
        ' Stops at 4.5, 8 and 12.5 cm give two label and value pairs per line: label, tab, value,
        ' tab, next label, tab, value.
        oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(4.5), wdAlignTabLeft, wdTabLeaderSpaces)
        oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(8), wdAlignTabLeft, wdTabLeaderSpaces)
        oSel.ParagraphFormat.TabStops.Add(pWordApp.CentimetersToPoints(12.5), wdAlignTabLeft, wdTabLeaderSpaces)

        ' Endings alternate: a value followed by a tab keeps the next field on the same line,
        ' while two vertical tabs end the line and leave an empty one. Example: machine sits alone
        ' on the first line, and projectnumber and DncDate share the next.
        key = "machine"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "projectnumber"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "DncDate"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "name"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "ElecDepth"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "filename"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "ElecId"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "ElecPosition"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "ordernumber"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "drawingnumber"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "adresstext"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "Date01"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "createdate"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        key = "Date02"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbTab)

        key = "lasteditdate"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

        ' A vertical tab after the label puts the DataComment value on its own line below it
        ' instead of beside it.
        key = "DataComment"
        oSel.Font.Bold = True
        oSel.TypeText(clsCamman.CCapFld(key) & vbVerticalTab)
        oSel.Font.Bold = False
        oSel.TypeText(dictfields.Item(key) & vbVerticalTab)

        ' Three vertical tabs set the extended block apart; it keeps the same two-per-line pattern
        ' as the fields above.
        If flag = 2 Then
            oSel.TypeText(vbVerticalTab & vbVerticalTab & vbVerticalTab)
            key = "ElecMeasuredata"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "Text04"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "Text08"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "ElecVirtualname"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "ElecDimension"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "ElecStartplane"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "ElecHoldername"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "Text07"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "ElecProgram"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "ElecEndplane"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "quantity"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "ElecStartEndHeight"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "materialformat"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "ElecTranslMode"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "Text05"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "ElecRefFilename"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "Text06"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "Text01"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "material"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "Text02"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "ElecMaterial"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbTab)

            key = "Text03"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            ' ElecShape, ElecType and ElecQuality each end with two vertical tabs, so each takes a
            ' line of its own.
            key = "ElecShape"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "ElecType"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            key = "ElecQuality"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab & vbVerticalTab)

            ' Like DataComment, ElecFurtherPos puts its value on the line under its label.
            key = "ElecFurtherPos"
            oSel.Font.Bold = True
            oSel.TypeText(clsCamman.CCapFld(key) & vbVerticalTab)
            oSel.Font.Bold = False
            oSel.TypeText(dictfields.Item(key) & vbVerticalTab)
        End If

        ' The closing paragraph mark and stop reset leave any following text with default tab
        ' stops.
        oSel.TypeParagraph()
        oSel.ParagraphFormat.TabStops.ClearAll()
        pDoc.DefaultTabStop = pWordApp.CentimetersToPoints(1.25)

        ' Releases the local reference to the selection; pDoc itself stays open for the caller.
        oSel = Nothing
    End Sub
End Class
