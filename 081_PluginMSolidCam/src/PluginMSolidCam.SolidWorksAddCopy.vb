' Creates a new SolidWorks document from a template, and copies the file at _filePath to _copyPath
' through the _scApp COM object. SwDocAdd uses _templatePath if that file exists; otherwise it
' asks the user to pick a template from a tree dialog. It then opens a new SolidWorks document
' from that template and saves it beside _filePath with the extension derived from the template.
' SwDocCopy first obtains _swApp and _scApp through GetSwApp and GetScApp. It saves the opened
' file under _copyPath and can point the copy at a copy of its reference model. Both COM
' references are released afterwards.
Imports MSReg = Microsoft.Win32
Imports System.IO
Imports MelneNor
Imports EvteVik
Imports System.Reflection

Partial Public Class PluginMSolidCam
  Private Shared Sub SwDocAdd()
    Dim tpl As String = ""

    If System.IO.File.Exists(_templatePath) Then
      tpl = _templatePath
    Else
      Dim dlg = New dlgAdd With {.Text = "Neues SolidWorks Dokument"}

      ' The last chosen node key is stored per dialog name and per file extension, so each
      ' document type remembers its own template.
      Dim keySel As String = clsGlobal.UserSettings(dlg.Name & ".TreeView.Node.Key" & _fileExtension, "")

      Dim l = New List(Of String)
      ' Folders come from SolidWorks user preference string 6 as a semicolon-separated list; empty
      ' or missing entries are skipped.
      Dim dirs As String() = _swApp.GetUserPreferenceStringValue(6).Split(";")
      For Each dir As String In dirs
        If String.IsNullOrEmpty(dir) OrElse Not Directory.Exists(dir) Then Continue For
        ' Supported extensions list all three template kinds, and this test comes first, so the
        ' per-extension branches only apply to extensions outside that list. Any other extension
        ' lists every file.
        If _supportedExtensions.Contains(_fileExtension, System.StringComparer.OrdinalIgnoreCase) Then
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.asmdot", System.IO.SearchOption.AllDirectories))
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.drwdot", System.IO.SearchOption.AllDirectories))
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.prtdot", System.IO.SearchOption.AllDirectories))
        ElseIf _fileExtension.ToLower = ".sldasm" Then
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.asmdot", System.IO.SearchOption.AllDirectories))
        ElseIf _fileExtension.ToLower = ".slddrw" Then
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.drwdot", System.IO.SearchOption.AllDirectories))
        ElseIf _fileExtension.ToLower = ".sldprt" Then
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.prtdot", System.IO.SearchOption.AllDirectories))
        Else
          l.AddRange(System.IO.Directory.GetFiles(dir, "*.*", System.IO.SearchOption.AllDirectories))
        End If
      Next
      ' Sorting the full paths gives the tree a stable alphabetical order.
      l.Sort()

      With dlg
        .TreeView1.HideSelection = False
        .TreeView1.ImageList = .ImageList1

        ' Node keys are cumulative paths: C:\Tpl\Parts\a.prtdot gives the root key "C:" (trailing
        ' backslash trimmed), then "C:\Tpl" and "C:\Tpl\Parts", so ContainsKey reuses existing
        ' branches. Roots use the drive as image key; folders share the key "dir".
        For Each s As String In l
          Dim rtp = IO.Path.GetPathRoot(s)
          Dim dn = IO.Path.GetDirectoryName(s).Replace(rtp, "").TrimStart("\"c)
          Dim fn = IO.Path.GetFileName(s)
          Dim fe = IO.Path.GetExtension(s)
          rtp = rtp.TrimEnd("\"c)
          Dim nk = rtp
          Dim nki = nk
          Dim nd As TreeNode = Nothing
          If .TreeView1.Nodes.ContainsKey(nk) Then
            nd = .TreeView1.Nodes(nk)
          Else
            If Not .ImageList1.Images.ContainsKey(nki) Then
              .ImageList1.Images.Add(nki, MyIcon.GetSmallIcon(nk))
            End If
            nd = .TreeView1.Nodes.Add(nk, rtp, nki, nki)
          End If

          Dim dx = dn.Split("\")
          For Each d In dx
            nk &= "\" & d
            nki = "dir"
            If nd.Nodes.ContainsKey(nk) Then
              nd = nd.Nodes(nk)
            Else
              If Not .ImageList1.Images.ContainsKey(nki) Then
                .ImageList1.Images.Add(nki, MyIcon.GetSmallIcon(nk))
              End If
              nd = nd.Nodes.Add(nk, d, nki, nki)
            End If
          Next
        Next

        ' Repeats the folder walk to reach each file's parent node, then adds the file under the
        ' key of its full path with its extension as image key.
        For Each s As String In l
          Dim rtp = IO.Path.GetPathRoot(s)
          Dim dn = IO.Path.GetDirectoryName(s).Replace(rtp, "").TrimStart("\"c)
          Dim fn = IO.Path.GetFileName(s)
          Dim fe = IO.Path.GetExtension(s)
          rtp = rtp.TrimEnd("\"c)
          Dim nk = rtp
          Dim nki = nk
          Dim nd As TreeNode = Nothing
          If .TreeView1.Nodes.ContainsKey(nk) Then
            nd = .TreeView1.Nodes(nk)
          Else
            If Not .ImageList1.Images.ContainsKey(nki) Then
              .ImageList1.Images.Add(nki, MyIcon.GetSmallIcon(nk))
            End If
            nd = .TreeView1.Nodes.Add(nk, rtp, nki, nki)
          End If

          Dim dx = dn.Split("\")
          For Each d In dx
            nk &= "\" & d
            nki = "dir"
            If nd.Nodes.ContainsKey(nk) Then
              nd = nd.Nodes(nk)
            Else
              If Not .ImageList1.Images.ContainsKey(nki) Then
                .ImageList1.Images.Add(nki, MyIcon.GetSmallIcon(nk))
              End If
              nd = nd.Nodes.Add(nk, d, nki, nki)
            End If
          Next
          ' Add template file nodes
          nk &= "\" & fn
          nki = fe
          If nd.Nodes.ContainsKey(nk) Then
            nd = nd.Nodes(nk)
          Else
            ' Documents with extension but no image in imageList
            If Not .ImageList1.Images.ContainsKey(nki) Then
              ' The icon comes from a copy in the Temp folder that has the document extension the
              ' template produces; an existing copy of that name is reused, not refreshed.
              Dim t = IO.Path.Combine(Environment.GetEnvironmentVariable("Temp"), IO.Path.GetFileNameWithoutExtension(s) & swGetExtensionFromTemplate(s))
              If Not IO.File.Exists(t) Then
                IO.File.Copy(s, t)
              End If
              .ImageList1.Images.Add(nki, MyIcon.GetSmallIcon(t))
            Else
              Dim t = IO.Path.Combine(Environment.GetEnvironmentVariable("Temp"), IO.Path.GetFileNameWithoutExtension(s) & swGetExtensionFromTemplate(s))
              If Not IO.File.Exists(t) Then
                IO.File.Copy(s, t)
              End If
              ' Images are keyed by extension, so this replacement changes the icon of every node
              ' of that extension to the one from the latest template.
              .ImageList1.Images.RemoveByKey(nki)
              .ImageList1.Images.Add(nki, MyIcon.GetSmallIcon(t))
            End If
            nd = nd.Nodes.Add(nk, fn, nki, nki)
          End If
          .TreeView1.ExpandAll()
        Next

        ' SetNode Selection
        Dim a() = If(String.IsNullOrEmpty(keySel), New TreeNode() {}, .TreeView1.Nodes.Find(keySel, True))
        If a.Length > 0 Then
          .TreeView1.SelectedNode = a(0)
        End If
      End With

      ' The dialog is owned by the SolidWorks main window through its window handle.
      If dlg.ShowDialog(New WindowWrapper(CType(CInt(_swApp.Frame.GetHWnd), IntPtr))) <> DialogResult.OK Then
        dlg.Dispose()
        Exit Sub
      End If
      ' Node keys are full paths, so the selected node's Name serves directly as the template
      ' path.
      tpl = dlg.TreeView1.SelectedNode.Name
      clsGlobal.UserSettings(dlg.Name & ".TreeView.Node.Key" & _fileExtension, Nothing) = tpl
      dlg.Dispose()
    End If

    Dim newExt As String = swGetExtensionFromTemplate(tpl)

    ' The new file keeps the folder and base name of _filePath and takes the extension derived
    ' from the template.
    Dim newFnp1 As String = System.IO.Path.ChangeExtension(_filePath, newExt)

    Dim newDoc As Object = _swApp.NewDocument(tpl, 0, 0, 0)
    Dim newDocTitle As String = newDoc.GetTitle
    Dim swErr As Integer = 0
    ' Activating by title makes the new document the active one, so ActiveDoc refers to it before
    ' the view is maximized and properties are set.
    _swApp.ActivateDoc2(newDocTitle, False, swErr)
    newDoc = _swApp.ActiveDoc
    newDoc.ActiveView.FrameState = 1 ' swWindowState_S.swWindowMaximized
    ' 1 statt swWindowMaximized um VB-Warnungen zu Unterdrücken

    SwSetProps(newDoc)

    ' Saving comes after SwSetProps so that the saved file holds the properties.
    newDoc.SaveAs(newFnp1)

  End Sub
  Private Shared Sub SwDocCopy()
    ' neues Dokument kopieren
    Try
      If Not GetSwApp(
                     ) Then Exit Sub

      ' take focused
      AppActivate(_swApp.GetProcessID)

      ' swApp sichtbar
      If _swApp.FrameState = 2 Then
        ' swWindowState_e.swWindowMinimized
        _swApp.FrameState = 1 'swWindowMaximized
      End If

      ' Both checks end the copy before any COM object for the copy is created.
      If Not System.IO.File.Exists(_filePath) Then
        MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_FileIsMissing", "File: '{0}' does not exists!", _filePath), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Exit Sub
      End If

      If Not _supportedExtensions.Contains(_fileExtension, System.StringComparer.OrdinalIgnoreCase) Then
        MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_Extensions", "Extention must be: '{0}'!", Join(_supportedExtensions.ToArray, "', '")), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Exit Sub
      End If


      ' delete
      If System.IO.File.Exists(_copyPath) Then
        ' Any earlier file at _copyPath is removed before SaveAs writes there.
        EvteVik.EvteVik.FileDelete(_copyPath, False)
      End If

      ' Create empty scApp COM object
      If Not GetScApp(
                     ) Then Exit Sub

      ' A Nothing path means no file is open yet. A file is opened only when _scApp does not
      ' already hold _filePath, compared case-insensitively.
      If _scApp.Path Is Nothing Then
        _scApp.Open(_filePath, Nothing)
      Else
        If _scApp.Path.ToLower <> _filePath.ToLower Then
          _scApp.Open(_filePath, Nothing)
        End If
      End If

      ' SaveAs
      _scApp.SaveAs(_copyPath)

      ' With _cRef set, the reference model is copied next to the copy with the copy's base name
      ' and the model's extension. For example, copy D:\Out\Job2.x and model C:\M\Part.sldprt give
      ' D:\Out\Job2.sldprt. An existing file of that name is kept; it then receives properties and
      ' becomes the new reference.
      If _cRef Then
        Dim fnp2dm As String = _scApp.ReferenceModel
        If System.IO.File.Exists(fnp2dm) Then
          Dim fnp1dm As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_copyPath), System.IO.Path.GetFileNameWithoutExtension(_copyPath) & System.IO.Path.GetExtension(fnp2dm))
          If Not System.IO.File.Exists(fnp1dm) Then
            System.IO.File.Copy(fnp2dm, fnp1dm)
          End If
          SwDmSetProps(fnp1dm)
          _scApp.ChangeReferenceModel(fnp1dm)
        End If
      End If

      _scApp.Close()

    Catch ex As Exception
      ' Any failure is shown as the full exception text in a system-modal box.
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)

    Finally
      ' Finally also runs after the early Exit Sub statements inside Try, so both COM references
      ' are released on every path.
      ReleaseScAppCOMReference()
      ReleaseSwAppCOMReference()
    End Try

  End Sub
End Class
