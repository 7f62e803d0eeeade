' Opens or copies CAM and CAD documents by driving two COM automation objects: `_sdApp` for the
' CAD side and `_scApp` for the CAM side. The shared fields `_filePath`, `_fileExtension`,
' `_copyPath` and `_cRef` select the work. `SdDocOpen` sorts the requested file by extension. It
' reuses an open document, opens it by type, imports a foreign file and saves it as a part, or
' adds a new document when the file is missing. `SdDocCopy` saves a CAM document under a new name
' and can also copy its reference model. Both routines release both COM references in their
' Finally blocks, whichever way they exit.
Imports System.IO
Imports System.Runtime.InteropServices
Imports MelneNor
Imports EvteVik.EvteVik
Imports GalbeVex
Imports MelneNorSettings.SettingsBase
Imports MelneNorSettings.SettingsPlugins
Partial Public Class PluginMSolidCam



    ''' <summary>
    ''' Open SOLIDWORKS document
    ''' </summary>
    Private Shared Sub SdDocOpen()
        Try

            ' The list is rebuilt on each call, so the CAD extension checks below always see these
            ' six part, assembly and drawing extensions and their template forms.
            _solidWorksExtensions = New List(Of String)
            _solidWorksExtensions.AddRange({".sldprt", ".prtdot", ".sldasm", ".asmdot", ".slddrw", ".drwdot"})
            If Not GetSdApp() Then Exit Sub
            ' AppActivate with the process ID brings the CAD window to the foreground before any
            ' document work starts.
            AppActivate(_sdApp.GetProcessID)

            'Document manager is running on it's last state so needs to be minimized.
            If _sdApp.FrameState = 2 Then _sdApp.FrameState = 1

            SdWorkingDirectorySet()

            ' Full file name with path
            If Not File.Exists(_filePath) Then
                ' A missing CAM file falls back to a same-named part, then a same-named assembly.
                ' After that swap, `_fileExtension` holds a CAD extension, so the dispatch below
                ' takes the CAD branch rather than opening anything in the CAM application.
                If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
                    ' SolidCam file extension
                    If File.Exists(Path.ChangeExtension(_filePath, ".sldprt")) Then
                        _fileExtension = ".sldprt"
                        _filePath = Path.ChangeExtension(_filePath, _fileExtension)
                    ElseIf File.Exists(Path.ChangeExtension(_filePath, ".sldasm")) Then
                        _fileExtension = ".sldasm"
                        _filePath = Path.ChangeExtension(_filePath, _fileExtension)
                    Else
                        ' When neither fallback exists, a new document is created and shown
                        ' instead of opening one.
                        SdDocAdd()
                        SdDocShow()
                        Exit Sub
                    End If


                ElseIf _solidWorksExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
                    SdDocAdd()
                    SdDocShow()
                    Exit Sub

                Else
                    ' This branch is reached only for a missing file whose extension is in neither
                    ' list, and it ends the call without opening anything.
                    MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_FileIsMissing", "File: '{0}' does not exists!", New Object() {_filePath}), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                    Exit Sub
                End If
            End If


            ' Reached only when the file exists, because each missing-file path above either exits
            ' or rewrites `_filePath` to an existing file.
            If _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then ' SolidCam file extension
                If Not GetScApp() Then Exit Sub
                Dim solidCamTempFolder As String = GetSolidCamTemporaryFolder("SolidCAM")
                ' A Nothing path means the CAM application has no job loaded.
                If _scApp.Path Is Nothing Then
                    ' No documents are open so just open needed document.
                    _scApp.Open(_filePath, Nothing)

                    ' Document name includes directory name.
                    If Directory.Exists(solidCamTempFolder) Then
                        ' The assembly is looked for in a subfolder named after the job. For
                        ' example, "Bracket" with temp folder T gives T\Bracket\Bracket.sldasm,
                        ' and properties are set only if that file exists.
                        Dim smFnp As String = Path.Combine(solidCamTempFolder, Path.GetFileNameWithoutExtension(_filePath) & "\" & Path.GetFileNameWithoutExtension(_filePath) & ".sldasm")
                        If File.Exists(smFnp) Then SdDmSetProps2(smFnp)
                    End If
                    SdDocShow()
                    Exit Sub
                Else
                    ' The comparison ignores case. When the loaded job is already this file,
                    ' nothing is reopened and control falls through to the plain show on the next
                    ' branch.
                    If _scApp.Path.ToLower <> _filePath.ToLower Then
                        ' Some document is loaded but not the one we need.
                        _scApp.Open(_filePath, Nothing)
                        ' Now temporary directory includes document name subdirectory.
                        If Directory.Exists(solidCamTempFolder) Then
                            Dim smFnp As String = Path.Combine(solidCamTempFolder, Path.GetFileNameWithoutExtension(_filePath) & "\" & Path.GetFileNameWithoutExtension(_filePath) & ".sldasm")
                            If File.Exists(smFnp) Then SdDmSetProps2(smFnp)
                        End If
                        SdDocShow()
                        Exit Sub
                    End If
                End If
                SdDocShow()

            ElseIf _solidWorksExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then ' SOLIDWORKS file extension
                Dim outConfigurationErrors As Integer
                Dim outDocumentError As Integer
                Dim swDoc = _sdApp.GetFirstDocument
                ' Walks the CAD application's open documents as a chain through GetNext, stopping
                ' at Nothing.
                While Not swDoc Is Nothing
                    ' The path match is case-insensitive, so an already open document is activated
                    ' by its title and reused instead of being opened a second time.
                    If StrComp(_filePath, swDoc.GetPathName, vbTextCompare) = 0 Then
                        Dim cN As String = swDoc.GetTitle
                        _sdApp.ActivateDoc2(cN, False, outDocumentError)
                        SwSetProps(swDoc)
                        SdDocShow()
                        Exit Sub
                    End If
                    swDoc = swDoc.GetNext
                End While

                ' Each template extension opens with the same document type as its document
                ' extension, passing 0 options and an empty configuration name.
                If StrComp(_fileExtension, ".sldprt", vbTextCompare) = 0 Or _
                    StrComp(_fileExtension, ".prtdot", vbTextCompare) = 0 Then
                    swDoc = _sdApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocPART), 0, "", outConfigurationErrors, outDocumentError)
                    SwSetProps(swDoc)
                    SdDocShow()
                    Exit Sub

                ElseIf StrComp(_fileExtension, ".sldasm", vbTextCompare) = 0 Or _
                    StrComp(_fileExtension, ".asmdot", vbTextCompare) = 0 Then
                    swDoc = _sdApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocASSEMBLY), 0, "", outConfigurationErrors, outDocumentError)
                    SwSetProps(swDoc)
                    SdDocShow()
                    Exit Sub

                ElseIf StrComp(_fileExtension, ".slddrw", vbTextCompare) = 0 Or _
                    StrComp(_fileExtension, ".drwdot", vbTextCompare) = 0 Then
                    swDoc = _sdApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocDRAWING), 0, "", outConfigurationErrors, outDocumentError)
                    SwSetProps(swDoc)
                    SdDocShow()
                    Exit Sub
                End If


            ElseIf _fileExtension.Length > 0 Then ' Save As...
                Dim outConfigurationErrors As Integer
                Dim outDocumentError As Integer
                ' `fnp` keeps the original file because `_filePath` is permanently redirected to
                ' the .sldprt name, which SdDocShow and the lookups below then use.
                Dim fnp As String = _filePath
                _filePath = Path.ChangeExtension(_filePath, ".sldprt")
                Dim swDoc = _sdApp.GetFirstDocument
                While Not swDoc Is Nothing
                    If StrComp(_filePath, swDoc.GetPathName, vbTextCompare) = 0 Then
                        Dim cN As String = swDoc.GetTitle
                        _sdApp.ActivateDoc2(cN, False, outDocumentError)
                        SwSetProps(swDoc)
                        SdDocShow()
                        Exit Sub
                    End If
                    swDoc = swDoc.GetNext
                End While

                ' A part converted earlier is reopened from disk instead of being imported again.
                If File.Exists(_filePath) Then
                    swDoc = _sdApp.OpenDoc6(_filePath, CInt(swDocumentTypes_e.swDocPART), 0, "", outConfigurationErrors, outDocumentError)
                    SwSetProps(swDoc)
                    SdDocShow()
                    Exit Sub
                End If

                ' _fileExtension is stored lower-cased, so ".SAT" takes the ".sat" branch.
                Select Case _fileExtension
                    Case ".sat"
                        ' The load arguments differ only between .sat and every other extension.
                        ' The imported document is taken from ActiveDoc because LoadFile2's return
                        ' value is not used.
                        _sdApp.LoadFile2(fnp, "r")
                        swDoc = _sdApp.ActiveDoc
                    Case Else
                        _sdApp.LoadFile2(fnp, "10 0")
                        swDoc = _sdApp.ActiveDoc
                End Select
                SwSetProps(swDoc)
                ' Saving writes the converted model to the .sldprt path, so the next open of the
                ' same file takes the existing-part branch.
                swDoc.SaveAs(_filePath)
                SdDocShow()
                Exit Sub
            End If

        Catch ex As Exception
            ' Any exception is shown with its full text. The Finally block still runs, including
            ' after each Exit Sub above.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Finally
            ReleaseScAppCOMReference() ' Release the COM reference from the SolidCam.Application object    
            ReleaseSdAppCOMReference() ' Release the COM reference from the SOLIDWORKS Document Manager object
        End Try
    End Sub


    Private Shared Sub SdDocCopy()
        Try
            If Not GetSdApp() Then Exit Sub
            AppActivate(_sdApp.GetProcessID)

            'Document manager is running on it's last state so needs to be minimized.
            If _sdApp.FrameState = 2 Then _sdApp.FrameState = 1

            ' Copying needs an existing CAM file with a supported extension. Unlike opening, there
            ' is no fallback to CAD files and nothing is created.
            If Not File.Exists(_filePath) Then
                MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_FileIsMissing", "File: '{0}' does not exists!", New Object() {_filePath}), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                Exit Sub
            End If

            If Not _supportedExtensions.Contains(_fileExtension, StringComparer.OrdinalIgnoreCase) Then
                MyMsgBox.Show(clsGlobal.ResourceManager.GetString("MSG_Extensions", "Extention must be: '{0}'!", New Object() {Join(_supportedExtensions.ToArray, "', '")}), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
                Exit Sub
            End If

            ' An existing copy target is deleted first so that SaveAs writes a fresh file.
            If File.Exists(_copyPath) Then FileDelete(_copyPath, False)

            If Not GetScApp() Then Exit Sub
            ' The job is opened only when nothing is loaded or a different file is loaded.
            ' Otherwise the job already loaded is saved under the new name.
            If _scApp.Path Is Nothing Then
                ' No documents are open so just open needed document.
                _scApp.Open(_filePath, Nothing)
            ElseIf _scApp.Path.ToLower <> _filePath.ToLower Then
                ' Some document is loaded but not the one we need.
                _scApp.Open(_filePath, Nothing)
            End If

            _scApp.SaveAs(_copyPath)
            If _cRef Then
                Dim fnpO As String = _scApp.ReferenceModel
                If File.Exists(fnpO) Then
                    ' The copied reference takes the copy's folder and name with the reference's
                    ' own extension. For example, copy D:\Out\Job2 with reference
                    ' D:\In\Job1.sldprt gives D:\Out\Job2.sldprt.
                    Dim fnpN As String = Path.Combine(Path.GetDirectoryName(_copyPath), Path.GetFileNameWithoutExtension(_copyPath) & Path.GetExtension(fnpO))
                    ' An existing file at that name is kept rather than overwritten, and it is
                    ' still used as the new reference.
                    If Not File.Exists(fnpN) Then File.Copy(fnpO, fnpN)
                    SdDmSetProps(fnpN)
                    ' The job saved under the copy name is pointed at the copied reference model,
                    ' so the copy no longer depends on the source job's model.
                    _scApp.ChangeReferenceModel(fnpN)
                End If
            End If
            ' Closing the job here leaves the CAM application with no document open once the copy
            ' is finished.
            _scApp.Close()
            Exit Sub

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Finally
            ReleaseScAppCOMReference()  ' Release the COM reference from the SolidCam.Application object    
            ReleaseSdAppCOMReference() ' Release the COM reference from the SOLIDWORKS Document Manager object
        End Try
    End Sub


End Class
