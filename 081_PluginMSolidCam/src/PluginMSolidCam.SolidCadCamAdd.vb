' Creates, fills and saves documents in the CAD application held in _sdApp, which all of these
' routines share. SdDocAdd takes a template from _templatePath or lets the user pick one from a
' tree of template files. It then creates the document, applies properties through SwSetProps and
' saves it beside _filePath. SdDmSetProps and SdDmSetProps2 apply the same properties to an
' existing file by path, and the last two routines adjust the active window and the working
' directory.
Imports System.ComponentModel
Imports System.IO
Imports MelneNor

Partial Public Class PluginMSolidCam

    Private Enum SwEnumFieldType
        swCustomInfoUnknow = 0
        swCustomInfoText = 30
        SwCustomInfoDate = 64
        swCustomInfoNumber = 3
        swCustomInfoYesOrNo = 11
    End Enum
    ''' <summary>
    ''' Passed to OpenDoc6 as the document type, chosen in SdDmSetProps from the file extension.
    ''' </summary>
    Private Enum swDmEnumDocType
        swDmDocumentUnknown = 0
        swDmDocumentPart = 1
        swDmDocumentAssembly = 2
        swDmDocumentDrawing = 3
    End Enum
    ' Document Type
    Private Enum IvDocumentTypeEnum
        kPartDocumentObject = 12290
        kUnknownDocumentObject = 12289
        kDrawingDocumentObject = 12292
        kPresentationDocumentObject = 12293
        kAssemblyDocumentObject = 12291
    End Enum
    ''' <summary>
    ''' The Description attribute gives each mode a display text that can be read back through
    ''' reflection.
    ''' </summary>
    Private Enum enumMode
        <Description("SolidCadCam")> SolidCadCam = 0
        <Description("SolidWorks")> SolidWorks = 1
        <Description("Inventor")> Inventor = 2
    End Enum

#Region "VArient SolidWorks Interface"

    ''' <summary>
    ''' Needs _sdApp, _fileExtension and _filePath to be set. Cancelling the dialog leaves without
    ''' creating anything.
    ''' </summary>
    Private Shared Sub SdDocAdd()
        Dim fromFile As String = ""
        Dim toFile As String
        Dim sp As Integer
        Dim swDoc As Object
        Dim swDocTitle As String
        ' An existing template file skips the dialog entirely.
        If File.Exists(_templatePath) Then
            fromFile = _templatePath
        Else
            Dim dlg As New dlgAdd
            dlg.Text = "Neues SolidWorks Dokument"
            'Var preset from Registry
            Dim initNodeKey As String = CStr(clsGlobal.UserSettings(dlg.Name + ".TreeView.Node.Key" + _fileExtension, ""))
            Dim files As New List(Of String)
            ' Each entry of the semicolon separated preference string is a search root. Empty or
            ' missing folders are skipped.
            For Each dir As String In CType(_sdApp.GetUserPreferenceStringValue(6).Split(";"), String())
                If String.IsNullOrEmpty(dir) OrElse Not Directory.Exists(dir) Then Continue For
                ' Supported extensions gather all three template kinds. Otherwise only the
                ' matching kind is gathered, and an unknown extension takes every file.
                If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
                    files.AddRange(Directory.GetFiles(dir, "*.asmdot", SearchOption.AllDirectories))
                    files.AddRange(Directory.GetFiles(dir, "*.drwdot", SearchOption.AllDirectories))
                    files.AddRange(Directory.GetFiles(dir, "*.prtdot", SearchOption.AllDirectories))
                Else
                    Select Case _fileExtension.ToLower
                        Case ".sldasm"
                            files.AddRange(Directory.GetFiles(dir, "*.asmdot", SearchOption.AllDirectories))
                        Case ".slddrw"
                            files.AddRange(Directory.GetFiles(dir, "*.drwdot", SearchOption.AllDirectories))
                        Case ".sldprt"
                            files.AddRange(Directory.GetFiles(dir, "*.prtdot", SearchOption.AllDirectories))
                        Case Else
                            files.AddRange(Directory.GetFiles(dir, "*.*", SearchOption.AllDirectories))
                    End Select
                End If
            Next
            ' Sorting puts files in path order, so tree nodes are added in alphabetical order.
            files.Sort()
            With dlg
                .TreeView1.HideSelection = False
                .TreeView1.ImageList = .ImageList1
                'Dir
                For Each selectedFile As String In files
                    Dim dp As String = Path.GetPathRoot(selectedFile)
                    Dim ddp As String = Path.GetDirectoryName(selectedFile).Replace(dp, "").TrimStart("\"c)
                    ' This drops the trailing separator from the root, e.g. "C:\" becomes
                    ' "C:". A root without one, such as a share, stays as it is.
                    dp = dp.TrimEnd("\"c)
                    Dim dFn As String = dp
                    ' The root node's image is keyed by the root itself, so each drive gets its
                    ' own icon.
                    Dim dImgK As String = dFn
                    Dim dNode As TreeNode = Nothing
                    If .TreeView1.Nodes.ContainsKey(dFn) Then
                        dNode = .TreeView1.Nodes(dFn)
                    Else
                        If Not .ImageList1.Images.ContainsKey(dImgK) Then
                            .ImageList1.Images.Add(dImgK, MyIcon.GetSmallIcon(dFn))
                        End If
                        dNode = .TreeView1.Nodes.Add(dFn, dp, dImgK, dImgK)
                    End If
                    For Each fn As String In ddp.Split("\")
                        dFn = dFn + "\" + fn
                        ' All folder nodes share the single "dir" image, taken from the first
                        ' folder met.
                        dImgK = "dir"
                        If dNode.Nodes.ContainsKey(dFn) Then
                            dNode = dNode.Nodes(dFn)
                        Else
                            If Not .ImageList1.Images.ContainsKey(dImgK) Then
                                .ImageList1.Images.Add(dImgK, MyIcon.GetSmallIcon(dFn))
                            End If
                            dNode = dNode.Nodes.Add(dFn, fn, dImgK, dImgK)
                        End If
                    Next
                Next
                'File
                For Each selectedFile As String In files
                    Dim dp As String = Path.GetPathRoot(selectedFile)
                    Dim ddp As String = Path.GetDirectoryName(selectedFile).Replace(dp, "").TrimStart("\"c)
                    Dim fnf As String = Path.GetFileName(selectedFile)
                    Dim ext As String = Path.GetExtension(selectedFile)
                    dp = dp.TrimEnd("\"c)
                    Dim dFN As String = dp
                    Dim dImgK As String = dFN
                    Dim dNode As TreeNode = Nothing
                    If .TreeView1.Nodes.ContainsKey(dFN) Then
                        dNode = .TreeView1.Nodes(dFN)
                    Else
                        If Not .ImageList1.Images.ContainsKey(dImgK) Then
                            .ImageList1.Images.Add(dImgK, MyIcon.GetSmallIcon(dFN))
                        End If
                        dNode = .TreeView1.Nodes.Add(dFN, dp, dImgK, dImgK)
                    End If
                    For Each fn As String In ddp.Split("\")
                        dFN = dFN + "\" + fn
                        dImgK = "dir"
                        If dNode.Nodes.ContainsKey(dFN) Then
                            dNode = dNode.Nodes(dFN)
                        Else
                            If Not .ImageList1.Images.ContainsKey(dImgK) Then
                                .ImageList1.Images.Add(dImgK, MyIcon.GetSmallIcon(dFN))
                            End If
                            dNode = dNode.Nodes.Add(dFN, fn, dImgK, dImgK)
                        End If
                    Next
                    Dim fFN As String = dFN + "\" + fnf
                    ' File images are keyed by extension, so every file with the same extension
                    ' shows the same icon.
                    Dim fImgK As String = ext
                    If dNode.Nodes.ContainsKey(fFN) Then
                        dNode = dNode.Nodes(fFN)
                    Else
                        If Not .ImageList1.Images.ContainsKey(fImgK) Then
                            ' The icon is read from a copy in the Temp folder that carries the
                            ' document extension instead of the template extension. An existing
                            ' copy is reused, not overwritten.
                            Dim tmp As String = Path.Combine(Environment.GetEnvironmentVariable("Temp"), Path.GetFileNameWithoutExtension(selectedFile) + swGetExtensionFromTemplate(selectedFile))
                            If Not File.Exists(tmp) Then
                                File.Copy(selectedFile, tmp)
                            End If
                            .ImageList1.Images.Add(fImgK, MyIcon.GetSmallIcon(tmp))
                        Else
                            Dim tmp As String = Path.Combine(Environment.GetEnvironmentVariable("Temp"), Path.GetFileNameWithoutExtension(selectedFile) + swGetExtensionFromTemplate(selectedFile))
                            If Not File.Exists(tmp) Then
                                File.Copy(selectedFile, tmp)
                            End If
                            ' The image for an extension already present is replaced, so the last
                            ' file of each extension sets the icon for all of them.
                            .ImageList1.Images.RemoveByKey(fImgK)
                            .ImageList1.Images.Add(fImgK, MyIcon.GetSmallIcon(tmp))
                        End If
                        dNode = dNode.Nodes.Add(fFN, fnf, fImgK, fImgK)
                    End If
                    .TreeView1.ExpandAll()
                Next
                ' Find searches the whole tree by key. With no saved key nothing is selected.
                Dim nodes As TreeNode() = If(String.IsNullOrEmpty(initNodeKey), New TreeNode() {}, .TreeView1.Nodes.Find(initNodeKey, True))
                If nodes.Length > 0 Then
                    .TreeView1.SelectedNode = nodes(0)
                End If
            End With
            ' The CAD main window is passed as owner, so the dialog stays on top of it.
            If dlg.ShowDialog(New WindowWrapper(CInt(_sdApp.Frame.GetHWnd))) = DialogResult.OK Then
                ' The selected node's Name is its full path key, and it is saved for the next
                ' call.
                fromFile = dlg.TreeView1.SelectedNode.Name
                clsGlobal.UserSettings(dlg.Name + ".TreeView.Node.Key" + _fileExtension, Nothing) = fromFile
            Else
                dlg.Dispose()
                Exit Sub
            End If
            dlg.Dispose()
        End If
        ' The target keeps the folder and name of _filePath and takes the extension that belongs
        ' to the template, e.g. "x.sldprt" from a .prtdot template.
        Dim sExt As String = swGetExtensionFromTemplate(fromFile)
        toFile = Path.ChangeExtension(_filePath, sExt)
        swDoc = _sdApp.NewDocument(fromFile, 0, 0, 0)
        swDocTitle = swDoc.GetTitle
        ' The new document is activated by title, and ActiveDoc is fetched again so that later
        ' calls act on the activated object. sp receives the activation error code.
        _sdApp.ActivateDoc2(swDocTitle, False, sp)
        swDoc = _sdApp.ActiveDoc

        swDoc.ActiveView.FrameState = 1
        'Props
        Call SwSetProps(swDoc)
        ' Saving happens after the properties are set, so they are written to toFile.
        swDoc.SaveAs(toFile)
    End Sub
    ''' <summary>
    ''' Comparing path names case-insensitively first finds the document if it is already open. In
    ''' that case it is activated, updated, saved and closed, and nothing is opened again.
    ''' </summary>
    Private Shared Sub SdDmSetProps(ByVal swDmDocFullName As String)
        Dim fn As String = swDmDocFullName
        Dim ext As String = Path.GetExtension(swDmDocFullName)
        Dim ErrorCode As Integer
        Dim ConfigurationOption As Integer
        Dim swDoc As Object = _sdApp.GetFirstDocument
        Do While Not swDoc Is Nothing
            If StrComp(fn, swDoc.GetPathName, CompareMethod.Text) = 0 Then
                Dim swDocTitle As String = swDoc.GetTitle
                _sdApp.ActivateDoc2(swDocTitle, False, ErrorCode)
                Call SwSetProps(swDoc)

                swDoc.Save()

                _sdApp.CloseDoc(fn)

                Exit Sub
            End If
            swDoc = swDoc.GetNext
        Loop
        ' Each branch accepts both the document extension and its template extension. Any other
        ' extension does nothing.
        If StrComp(ext, ".sldprt", CompareMethod.Text) = 0 Or StrComp(ext, ".prtdot", CompareMethod.Text) = 0 Then
            swDoc = _sdApp.OpenDoc6(fn, swDmEnumDocType.swDmDocumentPart, 0, "", ConfigurationOption, ErrorCode)
            ' A failed open exits quietly. The error code is not reported.
            If swDoc Is Nothing Then Exit Sub

            Call SwSetProps(swDoc)

            swDoc.Save()

            _sdApp.CloseDoc(fn)

        ElseIf StrComp(ext, ".sldasm", CompareMethod.Text) = 0 Or StrComp(ext, ".asmdot", CompareMethod.Text) = 0 Then
            swDoc = _sdApp.OpenDoc6(fn, swDmEnumDocType.swDmDocumentAssembly, 0, "", ConfigurationOption, ErrorCode)
            If swDoc Is Nothing Then Exit Sub

            Call SwSetProps(swDoc)

            swDoc.Save()

            _sdApp.CloseDoc(fn)

        ElseIf StrComp(ext, ".slddrw", CompareMethod.Text) = 0 Or StrComp(ext, ".drwdot", CompareMethod.Text) = 0 Then
            swDoc = _sdApp.OpenDoc6(fn, swDmEnumDocType.swDmDocumentDrawing, 0, "", ConfigurationOption, ErrorCode)
            If swDoc Is Nothing Then Exit Sub

            Call SwSetProps(swDoc)

            swDoc.Save()

            _sdApp.CloseDoc(fn)

        End If

    End Sub
    ''' <summary>
    ''' Works only on a document that is already open. A closed file is left untouched, and the
    ''' document stays open after saving.
    ''' </summary>
    Private Shared Sub SdDmSetProps2(ByVal swDmDocFullName As String)
        Dim fn As String = swDmDocFullName
        Dim ext As String = Path.GetExtension(swDmDocFullName)
        Dim ErrorCode As Integer
        Dim swDoc As Object = _sdApp.GetFirstDocument
        Do While Not swDoc Is Nothing
            If StrComp(fn, swDoc.GetPathName, CompareMethod.Text) = 0 Then
                Dim swDocTitle As String = swDoc.GetTitle
                _sdApp.ActivateDoc2(swDocTitle, False, ErrorCode)

                Call SwSetProps(swDoc)

                swDoc.Save()

                Exit Sub

            End If
            swDoc = swDoc.GetNext
        Loop

    End Sub

    ''' <summary>
    ''' A frame in state 2 is moved to the top-left corner and switched to state 1. With no active
    ''' document or view, nothing happens, and any exception is ignored.
    ''' </summary>
    Private Shared Sub SdDocShow()
        Try
            'is application active doc
            Dim swDoc As Object = _sdApp.ActiveDoc
            If swDoc Is Nothing Then
                Exit Sub
            End If
            Dim swModelView As Object = swDoc.ActiveView
            If swModelView Is Nothing Then
                Exit Sub
            End If
            If swModelView.FrameState = 2 Then
                swModelView.FrameLeft = 0
                swModelView.FrameTop = 0
                ' The view is fetched again before the state is set.
                swModelView = swDoc.ActiveView
                swModelView.FrameState = 1
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Shared Sub SdWorkingDirectorySet()
        Try
            ' The ToLower comparison ignores case, so the directory is set only when it really
            ' differs. Any error is shown to the user in a message box.
            If CStr(_sdApp.GetCurrentWorkingDirectory).ToLower <> _fileDirectory.ToLower Then
                _sdApp.SetCurrentWorkingDirectory(_fileDirectory)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


#End Region ' "VArient SolidWorks Interface"


End Class
