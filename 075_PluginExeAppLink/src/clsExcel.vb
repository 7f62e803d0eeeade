' Opens or creates Excel workbooks through late-bound COM automation, fills their named ranges
' from a data set, and can then save, print, close or export them to PDF. Open attaches to or
' starts Excel (GetApp) and brings it to the front (AppActivate2). It then reuses an already open
' workbook (GetDoc), opens the file from disk, or, if the file is missing, builds a new workbook
' from a template picked by GetTemplate and saves it. PropertySet then writes pictures, barcodes
' and data values into the named ranges. All settings live in Shared fields that callers set
' before calling Open. The helpers rethrow their errors, Open shows them in a message box, and
' Convert passes them on.
Imports System.IO
Imports System.Runtime.InteropServices
Imports MelneNor
Imports EvteVik

Public Class clsExcel
	''' <summary>
	''' COM class name handed to GetObject and CreateObject; Open and Convert overwrite it from the
	''' "ExcelClassname" setting on every call, falling back to the current value.
	''' </summary>
	Private Shared _Classname As String = "Excel.Application"
	''' <summary>
	''' Template folder read from the "ExcelTplDir" setting with placeholders replaced; when the
	''' folder does not exist, GetTemplate uses Excel's own TemplatesPath instead.
	''' </summary>
	Private Shared _TplDir As String = ""
	''' <summary>
	''' Picture extensions in search priority order: every lookup walks this array from .jpg to .svg
	''' and takes the first match, so the order decides which file wins when several exist.
	''' </summary>
	Private Shared _Exts() As String = {".jpg", ".jpeg", ".bmp", ".png", ".gif", ".tif", ".tiff", ".wmf", ".emf", ".ico", ".svg"}
	''' <summary>
	''' When 1, PropertySet reads each name's comment to plan barcodes, pictures and text; in any
	''' other mode only "campicture" names and data-column names are filled.
	''' </summary>
	Friend Shared _Mode As Integer = 0

	'Options
	Friend Shared _ZipFile As String = String.Empty
	Friend Shared _TplFile As String = String.Empty
	Friend Shared _Printer As String = String.Empty
	Friend Shared _Close As Boolean = False
	''' <summary>
	''' Access mode passed to SaveAs when a new workbook is saved; xlNoChange means the argument is
	''' left out entirely.
	''' </summary>
	Public Shared _xlAccessMode As enumXlAccessMode = enumXlAccessMode.xlNoChange
	Public Sub New()
	End Sub
	''' <summary>
	''' Maps the text option to an access mode after trimming and lowercasing, so " XLShared " and
	''' "2" both give xlShared; any other value, including an empty string, resets to xlNoChange.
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
    Public Shared Sub Open(ByVal file As String)
        Try
            'Optionale Zip-Datei anhängen
            If _ZipFile.Length > 0 AndAlso System.IO.File.Exists(file) Then
                clsZip.ZipFileAppend(_ZipFile, file)
            End If
            'Einstellungen
            _Classname = CStr(clsGlobal.StA("ExcelClassname", _Classname))
            _TplDir = CStr(clsGlobal.StA("ExcelTplDir", ""))
            If _TplDir.Length > 0 Then
                _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
            End If
            'App erzeugen
            Dim app As Object = GetApp()
            'appTo Front
            AppActivate2(app)
            'vorhandene Datei oder Vorlage
            Dim d As Object = Nothing
            ' An existing path is first looked up among the open workbooks, so an already open
            ' file is activated rather than opened twice.
            If System.IO.File.Exists(file) Then
                d = GetDoc(app, file)
                If d IsNot Nothing Then
                    d.Activate()
                Else
                    d = app.Workbooks.Open(file) 'e.g in browser 'file:/// C:/tmp/sample.xlsx'
                End If
            Else
                'Template
                Dim tpl As String = GetTemplate(app, file)
                If tpl.Length = 0 Then
                    d = app.Workbooks.Add()
                Else
                    d = app.Workbooks.Add(tpl)
                End If

                ' The target folder is created before SaveAs, because saving into a missing folder
                ' would fail.
                EvteVik.EvteVik.FileDirectoryCreate(file)
                Dim ext As String
                Dim format As Long
                ' Val reads the leading number of the version string, for example "16.0" gives 16;
                ' versions below 12 always save as .xls regardless of the workbook's format.
                If Val(app.Version) < 12 Then
                    ext = ".xls"
                    format = -4143 'xlNormal
                Else
                    ' The extension and save format follow the format of the new workbook, which
                    ' comes from the template; format 52 falls back to .xlsx/51 when the workbook
                    ' has no VB project, and any format not listed is saved as .xlsb with format
                    ' 50.
                    Select Case d.FileFormat
                        Case 51
                            'xlOpenXMLWorkbook = 51,
                            ext = ".xlsx"
                            format = 51
                        Case 52
                            'xlOpenXMLWorkbookMacroEnabled = 52,
                            If d.HasVBProject Then
                                ext = ".xlsm"
                                format = 52
                            Else
                                ext = ".xlsx"
                                format = 51
                            End If
                        Case 56
                            'xlExcel8 97-2003 = 56
                            ext = ".xls"
                            format = 56
                        Case Else
                            ext = ".xlsb"
                            format = 50
                    End Select
                End If
                ' The requested extension is replaced by the chosen one, so a requested
                ' "report.xls" built from an .xlsx template is saved as "report.xlsx".
                file = System.IO.Path.ChangeExtension(file, ext)
                If _xlAccessMode = enumXlAccessMode.xlNoChange Then
                    d.SaveAs(file, format)
                Else
                    d.SaveAs(file, format, , , , , CInt(_xlAccessMode))
                End If
            End If

            'template variable replace in doc:
            PropertySet(d)

            ' Saving happens only when the workbook will be closed or printed, so placeholder
            ' values written by PropertySet reach disk before the workbook is closed unsaved.
            If _Close Or _Printer.Length > 0 Then
                d.Save()
            End If
            If _Printer.Length > 0 Then
                Try
                    ' The printer name is resolved through clsPrinter and assigned to Excel's
                    ' ActivePrinter before PrintOut, so the print goes to the chosen printer.
                    app.ActivePrinter = clsPrinter.SetActivePrinter2(app.ActivePrinter, clsPrinter.FindPrinter(_Printer))
                    d.PrintOut()
                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                    ' A print failure shows the error and leaves Open at once, so the workbook is
                    ' not closed even when _Close is set.
                    Exit Sub
                End Try
            End If
            If _Close Then
                ' Close(False) discards any changes, which is safe here because the workbook was
                ' saved just above.
                d.Close(False)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

	''' <summary>
	''' GetObject without a path attaches to a running Excel instance; if none is running it throws,
	''' and CreateObject starts a new one. Either way the application is made visible before it is
	''' returned.
	''' </summary>
	Private Shared Function GetApp() As Object
		Try
			Dim app As Object = Nothing
			Try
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
    ''' <summary>
    ''' Restores a minimized window and then tries to focus it by caption up to 10 times, waiting
    ''' 100 ms after each failure (about one second at most). The final call activates the window by
    ''' handle, whether or not a caption attempt worked.
    ''' </summary>
    Private Shared Sub AppActivate2(ByRef app As Object)
        app.visible = True

        'ist das Programm minimiert
        If app.WindowState = -4140 Then ' xlMinimized
            app.WindowState = -4143 '= xlNormal
        End If
        For i As Integer = 1 To 10
            Try
                AppActivate(app.Caption)
                Exit For
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try

        Next
        Call MelneNor.WinApi.ActivateWindow(app.hwnd)
    End Sub
	''' <summary>
	''' Compares each open workbook's full path with the file case-insensitively and returns the
	''' first match, or Nothing when none matches; a relative or differently written path will not
	''' match.
	''' </summary>
	Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
		Try
			Dim doc As Object = Nothing
			For Each doc In app.Workbooks
				If doc.FullName.tolower = file.ToLower Then
					Return doc
				End If
			Next
			Return Nothing
		Catch ex As Exception
			Throw
		End Try
	End Function

    ''' <summary>
    ''' An explicit _TplFile that exists always wins. Otherwise the template extension comes from
    ''' the target file: ".xlsx" becomes "xlsx", then "xltx"; ".xlsm" gives "xltm"; ".xls" gives
    ''' "xlt".
    ''' </summary>
    Private Shared Function GetTemplate(ByRef app As Object, ByVal file As String) As String
        Try
            If System.IO.File.Exists(_TplFile) Then
                Return _TplFile
            End If
            Dim tplName As String = ""
            Dim tplExt As String = IO.Path.GetExtension(file).ToLower.Replace(".", "").Replace("s", "t")
            Dim tplDir As String = _TplDir
            If Not System.IO.Directory.Exists(_TplDir) Then
                tplDir = CStr(app.TemplatesPath)
            End If
            ' The picker is shown only when the template folder holds at least one file with that
            ' extension; otherwise an empty name is returned and Open adds a blank workbook.
            If System.IO.Directory.GetFiles(tplDir, "*." & tplExt).Length > 0 Then
                'Dialog
                Dim fd = app.FileDialog(1)
                fd.AllowMultiSelect = False
                fd.Filters.Clear()
                fd.Filters.Add(clsGlobal.Rm.GetString("OpenFileDialog_Filter01_Des", "Vorlage"), "*." & tplExt, 1)
                fd.InitialFileName = tplDir
                fd.Show()
                ' With multi-select off, at most one item is returned; if the dialog is cancelled
                ' the count is zero and tplName stays empty.
                For i As Object = 1 To fd.SelectedItems.Count
                    tplName = CStr(fd.SelectedItems(i))
                Next
                fd = Nothing
            End If
            Return tplName
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Works in three passes over the workbook's names: plan targets from comments (mode 1 only),
    ''' remove old pictures and shapes that overlap image targets, then write images or values. It
    ''' exits early when there is no data set or the NCDATA table has no row.
    ''' </summary>
    Private Shared Sub PropertySet(ByRef doc As Object)
        Try
            ' The folder and base name of the saved workbook are used later to name barcode files
            ' and to find "campicture" images next to the workbook.
            Dim dir As String = IO.Path.GetDirectoryName(doc.FullName)
            Dim file As String = IO.Path.GetFileNameWithoutExtension(doc.FullName)
            'Daten
            Dim ds As DataSet = clsMain.GetDs()
            If ds Is Nothing Then
                Exit Sub
            End If
            Dim drData As DataRow = Nothing
            If ds.Tables.Contains("NCDATA") Then
                If ds.Tables("NCDATA").Rows.Count > 0 Then
                    drData = ds.Tables("NCDATA").Rows(0)
                End If
            End If
            If drData Is Nothing Then
                Exit Sub
            End If
            Dim drMachine As DataRow = Nothing
            If ds.Tables.Contains("NCMACHINE") Then
                If ds.Tables("NCMACHINE").Rows.Count > 0 Then
                    drMachine = ds.Tables("NCMACHINE").Rows(0)
                End If
            End If

            'Alle Properties
            Dim picturTarget As New Dictionary(Of String, String)(5)
            Dim barcodeTarget As New Dictionary(Of String, String)(5)
            Dim other As New Dictionary(Of String, String)(5)
            Dim ppName As String = ""
            Dim ppTarget As String = ""
            Dim prmalias As Dictionary(Of String, String) = Nothing
            ' Margin in points kept on each side when an image is fitted into its range.
            Dim efect As Integer = 1
            If _Mode = 1 Then
                clsUBarcode.Init()
                Dim cd As New JalleLia.CamData(clsGlobal.Country, drData, drMachine)
                ' Barcode images go into a fixed subfolder of the user's temp folder, which is
                ' created on first use.
                Dim barcodeDir As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "CammanPluginExeAppLink")
                If Not System.IO.Directory.Exists(barcodeDir) Then
                    System.IO.Directory.CreateDirectory(barcodeDir)
                End If
                ' Each name's comment is the instruction: text starting with "/code" makes a
                ' barcode, "/picture" inserts a file, and anything else becomes literal cell text.
                ' Placeholders in the comment are resolved through cd first.
                For Each pp In doc.Names
                    If pp.Comment IsNot Nothing Then
                        '!QR-Code=lfdnr
                        ppName = pp.Name
                        ppTarget = pp.Comment.ToString.Trim
                        If ppTarget.Length > 0 Then
                            ppTarget = cd.ReplaceParams(ppTarget, "", "", Nothing)
                            'line feed:
                            ppTarget = MelneNor.Text.Vb6Replace(ppTarget, "$(CrLf)", vbCrLf, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                            ' The comment is parsed as command-line style arguments; missing keys
                            ' keep the defaults: code "QR", width and height 0.
                            If ppTarget.StartsWith("/code", StringComparison.OrdinalIgnoreCase) Then
                                prmalias = MelneNor.Common.GetCommandLineArgs(ppTarget)
                                Dim code As String = "QR"
                                Dim barcodeFile As String = ""
                                Dim data As String = "https://www.company.example/"
                                Dim width As Integer = 0
                                Dim height As Integer = 0
                                If prmalias.ContainsKey("code") Then
                                    code = prmalias.Item("code")
                                End If
                                If prmalias.ContainsKey("data") Then
                                    data = prmalias.Item("data")
                                End If
                                If prmalias.ContainsKey("width") Then
                                    ' Val turns non-numeric text into 0, which the size checks
                                    ' below replace with the default for that code type.
                                    width = CInt(Val(prmalias.Item("width")))
                                End If
                                If prmalias.ContainsKey("height") Then
                                    height = CInt(Val(prmalias.Item("height")))
                                End If
                                'file:
                                barcodeFile = System.IO.Path.Combine(barcodeDir, file & "_" & ppName & ".png")
                                If System.IO.File.Exists(barcodeFile) Then
                                    EvteVik.EvteVik.FileDelete(barcodeFile, False)
                                End If
                                ' QR codes default to 100 by 100; codes "128" and "39" default to
                                ' 300 by 60. An unknown code gets an empty path, so its cell is
                                ' cleared but no image is added.
                                If code.ToLower = "qr" Then
                                    If width <= 0 Then
                                        width = 100
                                    End If
                                    If height <= 0 Then
                                        height = 100
                                    End If
                                    clsUBarcode.GetBitmap(code, barcodeFile, data, width, height)
                                    barcodeTarget.Add(ppName, barcodeFile)
                                ElseIf code.ToLower = "128" Then
                                    If width <= 0 Then
                                        width = 300
                                    End If
                                    If height <= 0 Then
                                        height = 60
                                    End If
                                    clsUBarcode.GetBitmap(code, barcodeFile, data, width, height)
                                    barcodeTarget.Add(ppName, barcodeFile)
                                ElseIf code.ToLower = "39" Then
                                    If width <= 0 Then
                                        width = 300
                                    End If
                                    If height <= 0 Then
                                        height = 60
                                    End If
                                    clsUBarcode.GetBitmap(code, barcodeFile, data, width, height)
                                    barcodeTarget.Add(ppName, barcodeFile)
                                Else
                                    barcodeTarget.Add(ppName, "")
                                End If
                            ElseIf ppTarget.StartsWith("/picture", StringComparison.OrdinalIgnoreCase) Then
                                'Alle Picture-Parameters
                                prmalias = MelneNor.Common.GetCommandLineArgs(ppTarget)
                                ' The "picture" key must be present, otherwise Item throws and the
                                ' whole PropertySet fails.
                                Dim pic As String = prmalias.Item("picture")
                                If pic.IndexOf("*") <> 0 Then
                                    Dim dir1 As String = System.IO.Path.GetDirectoryName(pic)
                                    Dim file1 As String = System.IO.Path.GetFileName(pic)
                                    ' The directory is searched with the file part as a pattern,
                                    ' and the first match in _Exts order becomes the picture; if
                                    ' none matches, pic stays empty.
                                    Dim piclist() As String = System.IO.Directory.GetFiles(dir1, file1, SearchOption.TopDirectoryOnly)
                                    pic = ""
                                    'Nach Priorität (bmp zuletzt) den passenden Pfad suchen: 
                                    For Each se As String In _Exts
                                        For Each filePath As String In piclist
                                            If filePath.EndsWith(se, StringComparison.CurrentCultureIgnoreCase) Then
                                                pic = filePath
                                                Exit For
                                            End If
                                        Next
                                        If pic.Length > 0 Then
                                            Exit For
                                        End If
                                    Next
                                End If

                                ' A missing file still registers the name with an empty path, so
                                ' the cell text is cleared later without inserting an image.
                                If System.IO.File.Exists(pic) Then
                                    picturTarget.Add(ppName, pic)
                                Else
                                    picturTarget.Add(ppName, "")
                                End If
                            Else
                                'TextBox, Checkbox etc
                                other.Add(ppName, ppTarget)
                            End If
                        End If
                    End If
                Next

            End If

            'alle pp durchgehen
            For Each p In doc.Names
                'Sprache bestimmen:
                Dim u() As String = Strings.Split(p.Name.ToString.ToLower, "!")
                Dim withColor As Boolean = False
                If u(u.Length - 1).ToLower.StartsWith("campicture") Then
                    withColor = True
                End If
                'Sind in der Vorlage StdPicture-Parameter aufgeführt?
                If _Mode = 1 Then
                    ' In mode 1, names planned as pictures or barcodes also need their old images
                    ' cleared, since a new image will be placed on them.
                    If picturTarget.ContainsKey(p.Name) OrElse barcodeTarget.ContainsKey(p.Name) Then
                        'Falls vorhanden, dort Image, macro sonst
                        withColor = True
                    End If
                End If

                If withColor Then
                    Dim rngParam = p.RefersToRange
                    Dim wsParam = rngParam.Worksheet
                    ' Counting down keeps the indexes of items not yet checked valid while items
                    ' are deleted.
                    For iParam As Integer = wsParam.Pictures.Count To 1 Step -1
                        Dim rngRemoveText As String = "" '"A21:D24"
                        Dim pi = wsParam.Pictures(iParam)
                        ' Each picture's covered area is built from its corner cells, for example
                        ' "$A$21:$D$24", and intersected with the named range; Intersect returns
                        ' Nothing when they do not overlap, so only overlapping pictures are
                        ' removed.
                        rngRemoveText = CStr(pi.TopLeftCell.Address & ":" & pi.BottomRightCell.Address)
                        pi = Nothing
                        Dim rngRemove = doc.Parent.Intersect(rngParam, wsParam.Range(rngRemoveText))
                        If rngRemove IsNot Nothing Then
                            wsParam.Pictures(iParam).Delete
                        End If

                    Next

                    ' The same overlap removal runs over Shapes, which also covers pictures added
                    ' earlier by AddPicture.
                    For iParam As Integer = wsParam.Shapes.Count To 1 Step -1
                        Dim rngRemoveText As String = "" '"A21:D24"
                        Dim pi = wsParam.Shapes(iParam)
                        rngRemoveText = CStr(pi.TopLeftCell.Address & ":" & pi.BottomRightCell.Address)
                        pi = Nothing
                        Dim rngRemove = doc.Parent.Intersect(rngParam, wsParam.Range(rngRemoveText))
                        If rngRemove IsNot Nothing Then
                            wsParam.Shapes(iParam).Delete
                        End If

                    Next


                End If

            Next
            'Alle Gesetzten Parameters ersetzen:
            For Each p In doc.Names
                Dim pName As String = p.Name.ToString.ToLower
                If barcodeTarget.ContainsKey(p.Name) Then
                    Dim pic As String = CStr(barcodeTarget.Item(p.Name))
                    'as image
                    Dim rngParam = p.RefersToRange
                    ' The placeholder text is cleared before the image is placed, even when no
                    ' image file was produced.
                    p.RefersToRange.Value = ""

                    If pic.Length > 0 Then
                        ' With the aspect ratio locked, setting Width also scales Height. Example:
                        ' a 200 by 50 range with efect 1 gives width 198; if the height then
                        ' exceeds 48 it is cut to 48, which narrows the width too, and Top becomes
                        ' range top plus (50 - 48) / 2 = 1.
                        Dim pic1 = rngParam.Worksheet.Shapes.AddPicture(pic, 0, -1, -1, -1, -1, -1)
                        With pic1
                            .LockAspectRatio = -1
                            .Width = rngParam.Width - (2 * efect)
                            If .Height > (rngParam.Height - (2 * efect)) Then
                                .Height = rngParam.Height - (2 * efect)
                            End If
                            .Top = rngParam.Top + (rngParam.Height - .Height) / 2
                            .Left = rngParam.Left + (rngParam.Width - .Width) / 2
                        End With
                    End If

                ElseIf picturTarget.ContainsKey(p.Name) Then
                    Dim pic As String = CStr(picturTarget.Item(p.Name))
                    'as image
                    Dim rngParam = p.RefersToRange
                    p.RefersToRange.Value = ""

                    If pic.Length > 0 Then
                        Dim pic1 = rngParam.Worksheet.Shapes.AddPicture(pic, 0, -1, -1, -1, -1, -1)
                        With pic1
                            .LockAspectRatio = -1
                            .Width = rngParam.Width - (2 * efect)
                            If .Height > (rngParam.Height - (2 * efect)) Then
                                .Height = rngParam.Height - (2 * efect)
                            End If
                            .Top = rngParam.Top + (rngParam.Height - .Height) / 2
                            .Left = rngParam.Left + (rngParam.Width - .Width) / 2
                        End With
                    End If

                ElseIf other.ContainsKey(p.Name) Then
                    ' Literal comment text, already placeholder-resolved, replaces the cell value
                    ' as is.
                    p.RefersToRange.Value = other.Item(p.Name)
                Else
                    'other Value-Placeholders:
                    Dim u() As String = Strings.Split(pName, "!")
                    pName = u(u.Length - 1).ToLower
                    If pName.StartsWith("campicture") Then
                        '   StdPicture
                        'parameter:
                        Dim pathPic As String = ""
                        ' A bare "campicture" looks for an image named like the workbook, for
                        ' example "Order.jpg". "campicture2" appends the suffix, giving
                        ' "Order2.jpg", then tries the next extension in _Exts.
                        Dim il As Integer = "campicture".Length
                        If pName = "campicture" Then
                            For Each se As String In _Exts
                                pathPic = IO.Path.ChangeExtension(doc.FullName, se)
                                If System.IO.File.Exists(pathPic) Then
                                    Exit For
                                End If
                            Next
                        Else
                            For Each se As String In _Exts
                                pathPic = IO.Path.Combine(dir, file & pName.Substring(il) & se)
                                If System.IO.File.Exists(pathPic) Then
                                    Exit For
                                End If
                            Next
                        End If
                        Dim rng = p.RefersToRange
                        Dim ws = rng.Worksheet
                        ' When no candidate exists, pathPic holds the last path tried and the
                        ' check fails, so nothing is inserted and the cell is left unchanged.
                        If System.IO.File.Exists(pathPic) Then
                            Dim pic = ws.Shapes.AddPicture(pathPic, 0, -1, -1, -1, -1, -1)
                            With pic
                                .LockAspectRatio = -1
                                .Width = rng.Width - (2 * efect)
                                If .Height > (rng.Height - (2 * efect)) Then
                                    .Height = rng.Height - (2 * efect)
                                End If
                                .Top = rng.Top + (rng.Height - .Height) / 2
                                .Left = rng.Left + (rng.Width - .Width) / 2
                            End With
                        End If
                    ElseIf drData.Table.Columns.Contains(pName) Then
                        '   von der Datenbank
                        Dim rtValue As String = drData.Item(pName).ToString
                        Dim value As String = ""
                        'value,text immer string
                        If p.RefersToRange.Value IsNot Nothing Then
                            value = CStr(p.RefersToRange.Value.ToString)
                        End If
                        If Not rtValue = value Then
                            Dim dtValue As Date
                            Dim dbValue As Double = 0
                            ' Names containing "date", or "validuntil", are stored as real dates
                            ' when the text parses in the current culture, so Excel can format
                            ' them.
                            If (pName.IndexOf("date") > -1 Or pName = "validuntil") AndAlso rtValue.Length > 0 AndAlso Date.TryParse(rtValue, dtValue) Then
                                p.RefersToRange.Value = CDate(dtValue)
                            ElseIf pName.IndexOf("double") > -1 Or pName = "materialthickness" Or pName = "elecstartplane" Or pName = "elecendplane" Or pName = "elecstartendheight" Or pName = "nestoffset" Or pName = "nestpartdistance" AndAlso rtValue.Length > 0 Then
                                ' A decimal comma becomes a dot before parsing with the invariant
                                ' culture, so "1,5" is stored as the number 1.5; text that does
                                ' not parse is written as plain text.
                                rtValue = rtValue.Replace(",", ".")
                                If Double.TryParse(rtValue, System.Globalization.NumberStyles.AllowDecimalPoint Or System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, dbValue) Then
                                    p.RefersToRange.Value = dbValue
                                Else
                                    p.RefersToRange.Value = drData.Item(pName).ToString
                                End If
                            Else
                                p.RefersToRange.Value = drData.Item(pName).ToString
                            End If
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the workbook if it is already open and exports it without closing it. Otherwise it
    ''' opens the file, exports it, and closes it in Finally, so a failed export still releases the
    ''' workbook. Errors are rethrown to the caller.
    ''' </summary>
    Public Shared Sub Convert(ByVal file As String, ByVal pdfFile As String)
        Try
            _Classname = CStr(clsGlobal.StA("ExcelClassname", _Classname))
            'App erzeugen
            Dim app As Object = GetApp()
            Dim d As Object = Nothing
            d = GetDoc(app, file)
            If d IsNot Nothing Then
                d.ExportAsFixedFormat(0, pdfFile)
            Else
                d = app.Workbooks.Open(file)
                Try
                    d.ExportAsFixedFormat(0, pdfFile)
                Finally
                    d.Close()
                End Try
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Values 2 and 3 are passed to SaveAs as integers, and SetXlAccessMode also accepts them as
    ''' text.
    ''' </summary>
    Public Enum enumXlAccessMode As Integer
        xlNoChange = 1
        xlShared = 2
        xlExclusive = 3
    End Enum
End Class
