' Creates Inventor documents from templates and copies a source file together with its reference
' model. IvDocAdd takes _templatePath if that file exists; otherwise it lets the user pick from a
' tree of template files found under the active design project's template folders. It then adds an
' Inventor document of the type that matches the template extension, applies IvSetProps and saves
' it next to _filePath. IvDocAdd uses _ivApp without acquiring it, so _ivApp must already be set.
' IvDocCopy acquires _ivApp and _scApp, opens _filePath in _scApp, saves it to _copyPath,
' optionally copies and relinks the reference model, then closes and releases both COM references.
Imports PluginMIface.PluginM
Imports System.IO
Imports System.Runtime.InteropServices
Imports MelneNorSettings.MelneNorSettings
Imports MelneNor
Imports SettingsIface.SettingsIface


Partial Public Class PluginMSolidCam

    '   Inventor: Object Model: Function Reference By Namespace: http://help.autodesk.com/view/INVNTOR/2017/ENU/?guid=GUID-F50CC313-5C84-4F44-8B95-3BC2D01C47B1
    Private Shared Sub IvDocAdd()


        ' Holds the full path of the template to copy; the dialog branch fills it from the
        ' selected node, and cancelling leaves the method before it is used.
        Dim fnpFileCopyToNewName As String = ""
        ' An existing configured template bypasses the dialog entirely.
        If System.IO.File.Exists(_templatePath) Then
            fnpFileCopyToNewName = _templatePath
        Else
            Dim frm As New dlgAdd
            ' The last choice is stored under the form name plus ".TreeView.Node.Key" plus the
            ' current extension, so each extension remembers its own selection.
            Dim lastNodeKey As String = UserSettings(frm.Name & ".TreeView.Node.Key" & _fileExtension, "")

            Dim templatesList As New List(Of String)
            ' TemplatesPath may list several folders separated by semicolons; empty entries and
            ' missing folders are skipped.
            For Each path As String In CType(_ivApp.DesignProjectManager.ActiveDesignProject.TemplatesPath.Split(";"), String())
                If String.IsNullOrEmpty(path) OrElse Not Directory.Exists(path) Then Continue For
                ' For a supported extension, templates of all five Inventor kinds are offered;
                ' otherwise only files with the current extension are offered. Every search
                ' recurses into subfolders.
                If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
                    templatesList.AddRange(Directory.GetFiles(path, "*.ipt", SearchOption.AllDirectories))
                    templatesList.AddRange(Directory.GetFiles(path, "*.dwg", SearchOption.AllDirectories))
                    templatesList.AddRange(Directory.GetFiles(path, "*.iam", SearchOption.AllDirectories))
                    templatesList.AddRange(Directory.GetFiles(path, "*.idw", SearchOption.AllDirectories))
                    templatesList.AddRange(Directory.GetFiles(path, "*.ipn", SearchOption.AllDirectories))
                Else
                    templatesList.AddRange(Directory.GetFiles(path, "*" & _fileExtension, SearchOption.AllDirectories))
                End If
            Next
            ' Sorting by full path adds sibling nodes in alphabetical order.
            templatesList.Sort()

            With frm
                .TreeView1.HideSelection = False
                .TreeView1.ImageList = .ImageList1
                ' This pass builds only drive and folder nodes; the next pass walks the same list
                ' again and adds the file leaves.
                For Each fnp As String In templatesList
                    Dim driveRoot As String = System.IO.Path.GetPathRoot(fnp)
                    ' Example: for C:\Tpl\Sub\a.ipt the root is "C:\" and filePath becomes
                    ' "Tpl\Sub".
                    Dim filePath As String = System.IO.Path.GetDirectoryName(fnp).Replace(driveRoot, "").TrimStart("\"c)
                    Dim fileName As String = System.IO.Path.GetFileName(fnp)
                    Dim fileExtension As String = System.IO.Path.GetExtension(fnp)

                    ' instead of GetPathRoot() = C:
                    driveRoot = driveRoot.TrimEnd("\"c) '; remove: \
                    ' Node keys accumulate the path, giving "C:", "C:\Tpl", "C:\Tpl\Sub" in the
                    ' example, so every key equals a real directory path.
                    Dim currentNodeKey As String = driveRoot

                    Dim currentNodeImageKey As String = currentNodeKey

                    Dim currentNode As TreeNode = Nothing
                    If .TreeView1.Nodes.ContainsKey(currentNodeKey) Then
                        currentNode = .TreeView1.Nodes(currentNodeKey)
                    Else
                        If Not .ImageList1.Images.ContainsKey(currentNodeImageKey) Then
                            ' Each drive icon is cached in the image list under the drive key, so
                            ' it is fetched only once per drive.
                            .ImageList1.Images.Add(currentNodeImageKey, MyIcon.GetSmallIcon(currentNodeKey))
                        End If
                        currentNode = .TreeView1.Nodes.Add(currentNodeKey, driveRoot, currentNodeImageKey, currentNodeImageKey)
                    End If

                    ' A file lying directly in the root leaves filePath empty, and Split then
                    ' yields one empty segment, which adds a node with empty text keyed "C:\".
                    For Each dirSubText As String In filePath.Split("\")
                        currentNodeKey &= "\" & dirSubText
                        ' All folder nodes share one "dir" image, taken from the first folder that
                        ' needs it.
                        currentNodeImageKey = "dir"
                        If currentNode.Nodes.ContainsKey(currentNodeKey) Then
                            currentNode = currentNode.Nodes(currentNodeKey)
                        Else
                            If Not .ImageList1.Images.ContainsKey(currentNodeImageKey) Then
                                .ImageList1.Images.Add(currentNodeImageKey, MyIcon.GetSmallIcon(currentNodeKey))
                            End If
                            currentNode = currentNode.Nodes.Add(currentNodeKey, dirSubText, currentNodeImageKey, currentNodeImageKey)
                        End If
                    Next
                Next

                For Each fnp As String In templatesList
                    Dim driveRoot As String = System.IO.Path.GetPathRoot(fnp)
                    Dim filePath As String = System.IO.Path.GetDirectoryName(fnp).Replace(driveRoot, "").TrimStart("\"c)
                    Dim fileName As String = System.IO.Path.GetFileName(fnp)
                    Dim fileExtension As String = System.IO.Path.GetExtension(fnp)

                    ' instead of GetPathRoot() = C:
                    driveRoot = driveRoot.TrimEnd("\"c) '; remove: \
                    Dim currentNodeKey As String = driveRoot

                    Dim currentNodeImageKey As String = currentNodeKey

                    Dim currentNode As TreeNode = Nothing
                    If .TreeView1.Nodes.ContainsKey(currentNodeKey) Then
                        currentNode = .TreeView1.Nodes(currentNodeKey)
                    Else
                        If Not .ImageList1.Images.ContainsKey(currentNodeImageKey) Then
                            .ImageList1.Images.Add(currentNodeImageKey, MyIcon.GetSmallIcon(currentNodeKey))
                        End If
                        currentNode = .TreeView1.Nodes.Add(currentNodeKey, driveRoot, currentNodeImageKey, currentNodeImageKey)
                    End If

                    For Each dirSubText As String In filePath.Split("\")
                        currentNodeKey &= "\" & dirSubText
                        currentNodeImageKey = "dir"
                        If currentNode.Nodes.ContainsKey(currentNodeKey) Then
                            currentNode = currentNode.Nodes(currentNodeKey)
                        Else
                            If Not .ImageList1.Images.ContainsKey(currentNodeImageKey) Then
                                .ImageList1.Images.Add(currentNodeImageKey, MyIcon.GetSmallIcon(currentNodeKey))
                            End If
                            currentNode = currentNode.Nodes.Add(currentNodeKey, dirSubText, currentNodeImageKey, currentNodeImageKey)
                        End If
                    Next

                    ' instead of GetFileName() = BANG2A.IDW
                    currentNodeKey &= "\" & fileName
                    ' File leaves use their extension as the image key, so files of one type share
                    ' an icon. The extension keeps its on-disk casing, so ".IPT" and ".ipt" get
                    ' separate images.
                    currentNodeImageKey = fileExtension
                    ' The leaf key ends with the file name, which makes it the template's full
                    ' path, the value read back after the dialog closes.
                    If currentNode.Nodes.ContainsKey(currentNodeKey) Then
                        currentNode = currentNode.Nodes(currentNodeKey)
                    Else
                        If Not .ImageList1.Images.ContainsKey(currentNodeImageKey) Then
                            .ImageList1.Images.Add(currentNodeImageKey, MyIcon.GetSmallIcon(currentNodeKey))
                        End If
                        currentNode = currentNode.Nodes.Add(currentNodeKey, fileName, currentNodeImageKey, currentNodeImageKey)
                    End If

                    ' ExpandAll runs after each file is added, so the finished tree opens fully
                    ' expanded.
                    .TreeView1.ExpandAll()
                Next

                ' Find searches every level of the tree; an empty stored key selects nothing.
                Dim nodes As TreeNode() = If(String.IsNullOrEmpty(lastNodeKey), New TreeNode() {}, .TreeView1.Nodes.Find(lastNodeKey, True))
                If nodes.Length > 0 Then .TreeView1.SelectedNode = nodes(0)
            End With

            ' The dialog is owned by Inventor's main window through its handle; any result other
            ' than OK disposes the form and leaves without creating a document.
            If frm.ShowDialog(New MelneNor.WindowWrapper(CType(CInt(_ivApp.MainFrameHWND), IntPtr))) <> DialogResult.OK Then
                frm.Dispose()
                Return
            End If

            ' A node's Name is its key, which for a file leaf is the full template path.
            fnpFileCopyToNewName = frm.TreeView1.SelectedNode.Name

            ' The choice is saved before the form is disposed, so the same leaf is preselected
            ' next time.
            UserSettings(frm.Name & ".TreeView.Node.Key" & _fileExtension, Nothing) = fnpFileCopyToNewName
            frm.Dispose()
        End If

        ' The extension is lower-cased so the Select Case matches templates of any casing.
        Dim _fne2 As String = System.IO.Path.GetExtension(fnpFileCopyToNewName).ToLower

        ' Example: _filePath D:\Job\part1.xyz with an .ipt template gives D:\Job\part1.ipt.
        Dim newIvDoc As String = System.IO.Path.ChangeExtension(_filePath, _fne2)

        ' .dwg and .idw both open as drawing documents, and any other extension becomes an unknown
        ' document. Every branch creates a visible document from the template, sets properties,
        ' then saves it under newIvDoc as the document itself rather than as a copy.
        Select Case _fne2
            Case ".dwg"
                Dim ivDoc As Object = _ivApp.Documents.Add(IvDocumentTypeEnum.kDrawingDocumentObject, fnpFileCopyToNewName, True)
                IvSetProps(ivDoc)
                ivDoc.SaveAs(newIvDoc, False)
            Case ".iam"
                Dim ivDoc As Object = _ivApp.Documents.Add(IvDocumentTypeEnum.kAssemblyDocumentObject, fnpFileCopyToNewName, True)
                IvSetProps(ivDoc)
                ivDoc.SaveAs(newIvDoc, False)
            Case ".idw"
                Dim ivDoc As Object = _ivApp.Documents.Add(IvDocumentTypeEnum.kDrawingDocumentObject, fnpFileCopyToNewName, True)
                IvSetProps(ivDoc)
                ivDoc.SaveAs(newIvDoc, False)
            Case ".ipn"
                Dim ivDoc As Object = _ivApp.Documents.Add(IvDocumentTypeEnum.kPresentationDocumentObject, fnpFileCopyToNewName, True)
                IvSetProps(ivDoc)
                ivDoc.SaveAs(newIvDoc, False)
            Case ".ipt"
                Dim ivDoc As Object = _ivApp.Documents.Add(IvDocumentTypeEnum.kPartDocumentObject, fnpFileCopyToNewName, True)
                IvSetProps(ivDoc)
                ivDoc.SaveAs(newIvDoc, False)
            Case Else ' other, eg. .txt.
                Dim ivDoc As Object = _ivApp.Documents.Add(IvDocumentTypeEnum.kUnknownDocumentObject, fnpFileCopyToNewName, True)
                IvSetProps(ivDoc)
                ivDoc.SaveAs(newIvDoc, False)
        End Select
    End Sub

    '   Inventor: Object Model: Function Reference By Namespace: http://help.autodesk.com/view/INVNTOR/2017/ENU/?guid=GUID-6B0F5E36-160B-4D92-8F61-B725BB4C384B
    Private Shared Sub IvDocCopy()
        Try
            ' The Finally block still releases both COM references after this and the other early
            ' returns.
            If Not GetIvApp() Then Return

            AppActivate(_ivApp.Caption)
            If _ivApp.WindowState = 32515 Then _ivApp.WindowState = 32514

            ' The source file and its extension are checked before anything is deleted or opened.
            If Not IO.File.Exists(_filePath) Then
                MyMsgBox.Show(ResourceManager.GetString("MSG_FileIsMissing", "File: '{0}' does not exists!", _filePath), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                Return
            End If

            If Not _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
                MyMsgBox.Show(ResourceManager.GetString("MSG_Extensions", "Extention must be: '{0}'!", Join(_supportedExtensions.ToArray, "', '")), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                Return
            End If

            ' An existing copy is deleted before _scApp is obtained, so it is gone even if
            ' obtaining _scApp then fails.
            If IO.File.Exists(_copyPath) Then EvteVik.EvteVik.FileDelete(_copyPath, False)

            If Not GetScApp() Then Return

            ' The file is reopened only when _scApp has nothing open or holds a different path.
            ' The comparison ignores case, so an already open source is reused.
            If _scApp.Path Is Nothing Then
                _scApp.Open(_filePath, Nothing)
            ElseIf _scApp.Path.ToLower <> _filePath.ToLower Then
                _scApp.Open(_filePath, Nothing)
            End If
            _scApp.SaveAs(_copyPath)

            ' With _cRef set, the reference model is copied beside the copy under the copy's base
            ' name. Example: _copyPath D:\Out\job2.xyz and reference C:\M\base.ipt give
            ' D:\Out\job2.ipt.
            If _cRef Then
                Dim fnpReferenceModel As String = _scApp.ReferenceModel
                If System.IO.File.Exists(fnpReferenceModel) Then
                    Dim fnpRefModel As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_copyPath), System.IO.Path.GetFileNameWithoutExtension(_copyPath) & System.IO.Path.GetExtension(fnpReferenceModel))
                    ' An existing target is kept rather than overwritten; its properties are still
                    ' set and _scApp is still pointed at it.
                    If Not System.IO.File.Exists(fnpRefModel) Then System.IO.File.Copy(fnpReferenceModel, fnpRefModel)
                    IvAsSetProps2(fnpRefModel)
                    _scApp.ChangeReferenceModel(fnpRefModel)
                End If
            End If

            _scApp.Close()

        Catch ex As Exception
            ' Any failure is shown with its full exception text, and the routine ends without
            ' rethrowing.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Finally
            ' Releasing in Finally frees both COM references on every exit path, including errors
            ' and early returns.
            ReleaseScAppCOMReference()
            ReleaseIvAppCOMReference()
        End Try

    End Sub

End Class
