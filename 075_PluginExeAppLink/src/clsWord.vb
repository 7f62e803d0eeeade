' Opens or creates a Word document through late-bound COM automation, fills its bookmarks from a
' data row, and exports documents to PDF. Open loads settings, attaches to or starts Word, brings
' it forward, then reuses an already open document, opens the existing file, or creates one from a
' user-chosen template and saves it at the path. PropertySet then writes row values into matching
' bookmarks and swaps picture bookmarks for image files beside the document. The shared _Classname
' and _TplDir are set by Open before GetApp and GetTemplate read them.
Imports GalsaRen
Imports EvteVik

Public Class clsWord
  Private Shared _Classname As String = "Word.Application"
  Private Shared _TplDir As String = ""
  ''' <summary>
  ''' Image extensions are tried in this order and the first existing file wins.
  ''' </summary>
  Private Shared _Exts As String() = {".jpg", ".jpeg", ".bmp", ".png", ".gif", ".tif", ".tiff", ".wmf", ".emf", ".svg"}
  Public Shared Sub Open(ByVal file As String)
    Try
      ' Settings are reread on every call, so a changed setting takes effect on the next Open.
      _Classname = clsGlobal.StA("WordClassname", _Classname)
      _TplDir = clsGlobal.StA("WordTplDir", "")
      If _TplDir.Length > 0 Then
        _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)
      End If
      Dim _app As Object = GetApp()
      AppActivate2(_app)
      Dim _doc As Object = Nothing
      If IO.File.Exists(file) Then
        _doc = GetDoc(_app, file)
        If _doc IsNot Nothing Then
          _doc.Activate()
        Else
          _doc = _app.Documents.Open(file)
        End If
      Else
        ' An empty template path means no template was found or the dialog was cancelled, so a
        ' blank document is added.
        Dim _tpl As String = GetTemplate(_app, file)
        If _tpl.Length = 0 Then
          _doc = _app.Documents.Add
        Else
          _doc = _app.Documents.Add(_tpl)
        End If
        ' Saving right away gives the new document its target path, which PropertySet needs for
        ' locating images through FullName.
        EvteVik.EvteVik.FileDirectoryCreate(file)
        _doc.SaveAs2(file)
      End If
      PropertySet(_doc)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Shared Function GetApp() As Object
    Try
      Dim _app As Object = Nothing
      Try
        ' GetObject with no path attaches to a running instance and throws if none exists, in
        ' which case CreateObject starts a new one.
        _app = GetObject(, _Classname)
      Catch ex As Exception
        _app = CreateObject(_Classname)
      End Try
      _app.visible = True
      Return _app
    Catch ex As Exception
      Throw
    End Try
  End Function
  Private Shared Sub AppActivate2(ByRef app As Object)
    app.visible = True
    ' In Word's window state enumeration 2 is minimized and 0 is normal, so a minimized window is
    ' restored before activation.
    If app.WindowState = 2 Then
      app.WindowState = 0
    End If
    app.Activate()
    MelneNor.WinApi.ActivateWindow(app.Caption)
  End Sub

  Private Shared Function GetDoc(ByRef app As Object, ByVal file As String) As Object
    Try
      Dim _doc As Object = Nothing
      For Each _doc In app.documents
        ' Paths are compared case-insensitively, so "C:\A.docx" matches "c:\a.docx".
        If _doc.FullName.tolower = file.ToLower Then
          Return _doc
        End If
      Next
      Return Nothing
    Catch ex As Exception
      Throw
    End Try
  End Function
  Private Shared Function GetTemplate(ByRef app As Object, ByVal file As String) As String
    Try
      Dim _tpl As String = ""
      ' Maps a document extension to its template extension by replacing every "c" with "t":
      ' ".docx" gives "dotx" and ".doc" gives "dot".
      Dim _Ext As String = System.IO.Path.GetExtension(file).ToLower.Replace(".", "").Replace("c", "t")
      Dim _Dir As String = _TplDir
      ' If the configured folder does not exist, the folder of the first loaded template is
      ' searched instead.
      If Not IO.Directory.Exists(_TplDir) AndAlso app.Templates.Count > 0 Then
        _Dir = app.Templates.Item(1).Path
      End If
      If IO.Directory.GetFiles(_Dir, "*." & _Ext).Length > 0 Then
        ' Dialog type 1 is Word's file-open dialog, and Show returns -1 when the user confirms;
        ' only the first selected item is used.
        Dim _fd = app.FileDialog(1)
        _fd.AllowMultiSelect = False
        _fd.InitialFileName = _Dir & "\"
        _fd.Filters.Add(_Ext, "*." & _Ext)
        ' Selects the filter just added, which is the last one in the list.
        _fd.FilterIndex = _fd.Filters.Count
        If _fd.Show = -1 Then
          For Each itm In _fd.SelectedItems
            _tpl = itm
            Exit For
          Next
        End If
        _fd = Nothing
      End If
      Return _tpl
    Catch ex As Exception
      Throw
    End Try
  End Function
  Private Shared Sub PropertySet(ByRef doc As Object)
    Try
      Dim _Ddir As String = IO.Path.GetDirectoryName(doc.FullName)
      Dim _FNWD As String = IO.Path.GetFileNameWithoutExtension(doc.FullName)
      Dim _dr As DataRow = clsMain.GetDr()
      If _dr Is Nothing Then Return
      For Each wBm In doc.Bookmarks
        Dim _Key As String = wBm.Name.ToString.ToLower
        ' Keeps the part after the last "!", so "x!custname" becomes "custname".
        _Key = Split(_Key, "!")(Split(_Key, "!").Length - 1).ToLower
        If _Key.StartsWith("campicture") Then
          Dim _Img As String = ""
          Dim _ilen As Integer = "campicture".Length
          ' Bare "campicture" looks for report.jpg, report.jpeg and so on beside report.docx.
          ' "campicture2" looks for report2.jpg and similar first, then falls back to report.*.
          If _Key = "campicture" Then
            For Each ext In _Exts
              _Img = System.IO.Path.ChangeExtension(doc.FullName, ext)
              If System.IO.File.Exists(_Img) Then
                Exit For
              End If
            Next
          Else
            For Each ext In _Exts
              _Img = IO.Path.Combine(_Ddir, _FNWD & _Key.Substring(_ilen) & ext)
              If System.IO.File.Exists(_Img) Then
                Exit For
              End If
            Next
            If Not System.IO.File.Exists(_Img) Then
              For Each ext In _Exts
                _Img = System.IO.Path.ChangeExtension(doc.FullName, ext)
                If System.IO.File.Exists(_Img) Then
                  Exit For
                End If
              Next
            End If
          End If
          If System.IO.File.Exists(_Img) Then
            Dim _NotfndBm As Boolean = False
            Dim _wRng = wBm.Range
            Dim _ScaleHeight As Double = 0.0
            Dim _ScaleWidth As Double = 0.0
            ' Walks backwards because deleting a shape shifts later indexes. Its scale is
            ' remembered so the new picture keeps the old size.
            For iI As Integer = doc.InlineShapes.Count To 1 Step -1
              _NotfndBm = False
              For Each wBm2 In doc.InlineShapes(iI).Range.Bookmarks
                If wBm2.name = wBm.name Then
                  _NotfndBm = True
                  Exit For
                End If
              Next
              If _NotfndBm Then
                _ScaleHeight = doc.InlineShapes(iI).ScaleHeight
                _ScaleWidth = doc.InlineShapes(iI).ScaleWidth
                doc.InlineShapes(iI).Delete()
              End If
            Next
            ' The picture is embedded rather than linked and placed at the bookmark's range.
            With _wRng.InlineShapes.AddPicture(_Img, False, True)
              If _ScaleHeight > 0.0 Then
                .ScaleHeight = _ScaleHeight
              End If
              If _ScaleWidth > 0.0 Then
                .ScaleWidth = _ScaleWidth
              End If
            End With
          End If
        ElseIf _dr.Table.Columns.Contains(_Key) Then
          Dim _dbV As String = _dr.Item(_Key).ToString
          Dim _bmV As String = ""
          Dim _bmRng = wBm.Range
          ' When the bookmark wraps a field, only the first field's result is written so the field
          ' itself survives. Values that are already equal are left unchanged.
          If _bmRng.Fields.Count > 0 Then
            Dim _Field = _bmRng.Fields(1)
            If _Field.Result.Text IsNot Nothing Then
              _bmV = _Field.Result.Text
            End If
            If _dbV <> _bmV Then
              _Field.Result.Text = _dbV
            End If
          Else
            Dim _bmRng1 = doc.Bookmarks(_Key).Range
            If _bmRng1.Text IsNot Nothing Then
              _bmV = _bmRng1.Text
            End If
            If _dbV <> _bmV Then
              _bmRng1.Text = _dbV
              ' Setting Range.Text drops the bookmark, so it is re-added around the new text so
              ' later runs can find it.
              doc.Bookmarks.Add(_Key, _bmRng1)
            End If
          End If
        End If
      Next
    Catch ex As Exception
      Throw
    End Try
  End Sub
  Public Shared Sub Convert(ByVal file As String, ByVal pdfFile As String)
    Try
      _Classname = clsGlobal.StA("WordClassname", _Classname)
      Dim _app As Object = GetApp()
      Dim _doc As Object = Nothing
      _doc = GetDoc(_app, file)
      If _doc IsNot Nothing Then
        ' Format 17 is Word's PDF format. Documents opened here are closed even if the export
        ' fails, while ones already open stay open.
        _doc.SaveAs2(pdfFile, 17)
      Else
        _doc = _app.Documents.Open(file)
        Try
          _doc.SaveAs2(pdfFile, 17)
        Finally
          _doc.Close()
        End Try
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub

End Class
