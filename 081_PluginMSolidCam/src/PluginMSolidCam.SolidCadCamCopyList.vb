' Copies of SolidWorks assemblies, drawings, parts and SolidCAM .prz files arrive as original/copy
' path pairs in _lstCamFilesCopy, and this code rewires each copy so it points at the other copies
' instead of the originals. Assembly copies are handled first: their references are replaced, the
' changed child file names are recorded per assembly, and then SdDmSetProps runs on each copy.
' Drawing copies follow the same steps but record nothing. Each .prz pair is then opened in
' SolidCAM, saved under its copy path and, when _cRef is set, moved to the copied reference model,
' with the recorded names used to clean the SolidCAM temporary folder.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.IO

Imports MelneNor
Imports EvteVik
Imports GalbeVex
Imports GalsaRen
Imports Infragistics.Win.UltraWinGrid
Imports MelneNorResources
Imports MelneNorSettings

Partial Public Class PluginMSolidCam
    ' Reference bei SolidCam benötigt

#Region "Combine"
    ''' <summary>
    ''' Each entry of _lstCamFilesCopy is read as (0) original path and (1) copy path. All
    ''' SolidWorks and SolidCAM work happens inside one Try, so the Finally releases both COM
    ''' references on every exit, including the early Returns.
    ''' </summary>
    Private Shared Sub SdDocCopy2()
        Try
            ' Begin
            Dim lstLstCamFilesAssy As New List(Of List(Of String))
            Dim lstLstCamFilesDraw As New List(Of List(Of String))
            Dim lstLstCamFilesPart As New List(Of List(Of String))
            Dim lstLstCamFilesPrz As New List(Of List(Of String))
            ' Entries are sorted by the extension of the original path, ignoring case. Entries
            ' with any other extension are dropped here and never processed.
            For Each lstCamFiles As List(Of String) In _lstCamFilesCopy
                If lstCamFiles(0).EndsWith(".sldasm", StringComparison.CurrentCultureIgnoreCase) Then
                    lstLstCamFilesAssy.Add(lstCamFiles)
                ElseIf lstCamFiles(0).EndsWith(".slddrw", StringComparison.CurrentCultureIgnoreCase) Then
                    lstLstCamFilesDraw.Add(lstCamFiles)
                ElseIf lstCamFiles(0).EndsWith(".sldprt", StringComparison.CurrentCultureIgnoreCase) Then
                    lstLstCamFilesPart.Add(lstCamFiles)
                ElseIf lstCamFiles(0).EndsWith(".prz", StringComparison.CurrentCultureIgnoreCase) Then
                    lstLstCamFilesPrz.Add(lstCamFiles)
                End If
            Next
            ' Only when all four groups are empty does the method leave before the SolidWorks
            ' application is touched.
            If lstLstCamFilesAssy.Count = 0 And lstLstCamFilesDraw.Count = 0 And lstLstCamFilesPart.Count = 0 And lstLstCamFilesPrz.Count = 0 Then
                Return
            End If

            ' vorher setze leere Referenzen
            Dim strFileSource As String = ""

            ' If GetSdApp returns False, the method exits and only the Finally cleanup runs.
            If Not GetSdApp() Then Exit Sub

            ' http://www.vbforums.com/showthread.php?276700-VB-Set-Focus-to-a-Window
            AppActivate(_sdApp.GetProcessID)
            ' A FrameState of 2 is set to 1 before any document work begins.
            If _sdApp.FrameState = 2 Then
                _sdApp.FrameState = 1
            End If

            Dim strSearchString As String
            Dim strReplaceString As String
            ' The key is the lower-cased original assembly path. The value lists the file names of
            ' children whose copy has a different file name. The .prz step reads this later to
            ' delete stale children in the temporary folder.
            Dim dicSubItemsPerCamFile As New Dictionary(Of String, List(Of String))

            For Each lstCamFiles As List(Of String) In lstLstCamFilesAssy
                Dim lstSubitemsPerCamFile As New List(Of String)
                ' Dependencies are read from the copy, not the original, because the copy is the
                ' file whose references are rewritten.
                strFileSource = lstCamFiles(1)
                ' SolidDNA01
                Dim bResolveReference As Boolean = True
                Dim bSearchSubfolder As Boolean = False
                Dim bLoadAllConfigurations As Boolean = False
                Dim vReferences As Object = _sdApp.GetDocumentDependencies2(strFileSource, _
                                                                            bResolveReference, _
                                                                            bSearchSubfolder, _
                                                                            bLoadAllConfigurations)
                ' The loop starts at index 1 and steps by 2, so only the odd elements 1, 3, 5 and
                ' so on are taken as referenced paths.
                For i As Integer = 1 To UBound(vReferences) Step 2 ' ' SolidDNA02
                    strSearchString = vReferences(i)
                    strReplaceString = ""
                    ' capture return value (ErrorCode) when calling ReplaceReferencedDocument
                    If strSearchString.EndsWith(".sldasm", System.StringComparison.CurrentCultureIgnoreCase) Then
                        ' Lookups compare original paths case-insensitively, and the first match
                        ' wins. A reference with no matching original, or with an extension other
                        ' than .sldasm or .sldprt, leaves strReplaceString empty and is not
                        ' replaced.
                        For Each lstCopydata As List(Of String) In lstLstCamFilesAssy
                            If lstCopydata(0).ToLower = strSearchString.ToLower Then
                                strReplaceString = lstCopydata(1)
                                Exit For
                            End If
                        Next
                    ElseIf strSearchString.EndsWith(".sldprt", System.StringComparison.CurrentCultureIgnoreCase) Then
                        For Each lstCopydata As List(Of String) In lstLstCamFilesPart
                            If lstCopydata(0).ToLower = strSearchString.ToLower Then
                                strReplaceString = lstCopydata(1)
                                Exit For
                            End If
                        Next
                    End If
                    ' The replacement is written into the copied file strFileSource, swapping the
                    ' original child path for the copied child path.
                    If strReplaceString.Length > 0 Then
                        Dim ret As Boolean = _
                            _sdApp.ReplaceReferencedDocument(strFileSource, _
                                                             strSearchString, _
                                                             strReplaceString)
                        ' A child is recorded only if the replacement succeeded and its file name
                        ' actually changed. For example, Old.sldprt copied to New.sldprt records
                        ' Old.sldprt, while a copy into another folder under the same name records
                        ' nothing.
                        If ret AndAlso Path.GetFileName(strSearchString).ToLower <> Path.GetFileName(strReplaceString).ToLower Then
                            lstSubitemsPerCamFile.Add(Path.GetFileName(strSearchString))
                        End If
                    End If
                Next
                ' If two assembly entries share the same original path, ignoring case, the second
                ' Add throws, and the Catch reports the error.
                If lstSubitemsPerCamFile.Count > 0 Then
                    dicSubItemsPerCamFile.Add(lstCamFiles(0).ToLower, lstSubitemsPerCamFile)
                End If
            Next
            ' Properties are set in a separate pass, only after every assembly copy has had its
            ' references replaced.
            For Each lstCamFiles As List(Of String) In lstLstCamFilesAssy
                strFileSource = lstCamFiles(1)
                SdDmSetProps(strFileSource)
            Next

            ' Drawings reuse the assembly and part lookup tables. Replacement results are not
            ' checked, and no child names are recorded for drawings.
            For Each lstCamFiles As List(Of String) In lstLstCamFilesDraw
                strFileSource = lstCamFiles(1)
                ' SolidDNA01
                Dim bResolveReference As Boolean = True
                Dim bSearchSubfolder As Boolean = False
                Dim bLoadAllConfigurations As Boolean = False
                Dim vReferences As Object = _sdApp.GetDocumentDependencies2(strFileSource, _
                                                                            bResolveReference, _
                                                                            bSearchSubfolder, _
                                                                            bLoadAllConfigurations)
                For i As Integer = 1 To UBound(vReferences) Step 2 ' ' SolidDNA02
                    strSearchString = vReferences(i)
                    strReplaceString = ""
                    ' capture return value (ErrorCode) when calling ReplaceReferencedDocument
                    ' Wenn Zeichnung und Modelle die selbe ID neu erhalten sollen müssen sie z.Z. über 
                    ' PDM gekoppelt sein.
                    If strSearchString.EndsWith(".sldasm", System.StringComparison.CurrentCultureIgnoreCase) Then
                        For Each lstCopydata As List(Of String) In lstLstCamFilesAssy
                            If lstCopydata(0).ToLower = strSearchString.ToLower Then
                                strReplaceString = lstCopydata(1)
                                Exit For
                            End If
                        Next
                    ElseIf strSearchString.EndsWith(".sldprt", System.StringComparison.CurrentCultureIgnoreCase) Then
                        For Each lstCopydata As List(Of String) In lstLstCamFilesPart
                            If lstCopydata(0).ToLower = strSearchString.ToLower Then
                                strReplaceString = lstCopydata(1)
                                Exit For
                            End If
                        Next
                    End If
                    If strReplaceString.Length > 0 Then
                        Dim ret As Boolean = _
                            _sdApp.ReplaceReferencedDocument(strFileSource, _
                                                             strSearchString, _
                                                             strReplaceString)
                    End If
                Next
            Next
            ' As with the assemblies, drawing properties are set only after all drawing references
            ' are rewritten.
            For Each lstCamFiles As List(Of String) In lstLstCamFilesDraw
                strFileSource = lstCamFiles(1)
                SdDmSetProps(strFileSource)
            Next
            ' SolidCAM is started only when at least one .prz pair exists. Returning here still
            ' runs the Finally cleanup.
            If lstLstCamFilesPrz.Count = 0 Then
                Return
            End If

            ' Macro in Solidcam starten
            If Not GetScApp() Then Exit Sub

            Dim strSolidCamImportFolder As String = "SolidCAM"

            ' The temporary folder is resolved once, from the subfolder name "SolidCAM", and is
            ' reused for every .prz pair.
            Dim strSolidCamTemporaryFolder As String = GetSolidCamTemporaryFolder(strSolidCamImportFolder)

            Dim strReferenceModel As String
            ' Here index 0 is the original .prz file to open and index 1 is the copy path it is
            ' saved to.
            For Each lstimportFiles As List(Of String) In lstLstCamFilesPrz
                Dim sImportFile As String = lstimportFiles(0) ' e.g. C:\Sources\Personal\Testdata\dst\ProjectTest\Project_1\3D_Folder\Parts\TestC.sldprt
                Dim sExportFile As String = lstimportFiles(1) ' e.g. C:\Sources\Personal\Testdata\dst\ProjectTest\Project_1\CAM_Folder\3-3DCAM\Parts\TestC\TestC_setup_1.prz

                ' Any existing file at the copy path is deleted first, so SaveAs writes a fresh
                ' file.
                If File.Exists(sExportFile) Then
                    File.Delete(sExportFile)
                End If

                ' The original is opened only if no document is open or a different one is,
                ' comparing paths case-insensitively. This avoids reopening a file that is already
                ' loaded.
                If _scApp.Path Is Nothing Then
                    _scApp.Open(sImportFile, Nothing)
                Else
                    If _scApp.Path.ToLower <> sImportFile.ToLower Then ' e.g. C:/sources/personal/testdata/dst/projecttest/project_1/3d_folder/parts/testc.sldprt
                        ' from history Part
                        _scApp.Open(sImportFile, Nothing)
                    End If
                End If

                ' Save Menu
                ' SolidDNA03
                _scApp.SaveAs(sExportFile)

                ' AssysEngis
                If _cRef Then

                    ' Load Referencemodel
                    Dim strRefModelOld As String = _scApp.ReferenceModel ' C:/GitHub/Testdata/dst/ProjectTest/Project_1/3D_Folder/Parts/TestCPt3Asm.SLDASM
                    ' The old reference model is mapped to its copy using the same first-match,
                    ' case-insensitive lookup as above. If no copy is found, the string stays
                    ' empty and the reference model is left unchanged.
                    strReferenceModel = "" ' new
                    If strRefModelOld.EndsWith(".sldasm", System.StringComparison.CurrentCultureIgnoreCase) Then
                        For Each lstCopydata As List(Of String) In lstLstCamFilesAssy
                            If lstCopydata(0).ToLower = strRefModelOld.ToLower Then
                                strReferenceModel = lstCopydata(1)
                                Exit For
                            End If
                        Next
                    ElseIf strRefModelOld.EndsWith(".sldprt", System.StringComparison.CurrentCultureIgnoreCase) Then
                        For Each lstCopydata As List(Of String) In lstLstCamFilesPart
                            If lstCopydata(0).ToLower = strRefModelOld.ToLower Then
                                strReferenceModel = lstCopydata(1)
                                Exit For
                            End If
                        Next
                    End If
                    ' Temporary-folder cleanup runs only after a successful mapping and only if
                    ' the temporary folder exists.
                    If strReferenceModel.Length > 0 Then

                        ' SolidDNA_NET_Manual5SP4_20190521.pdf, Seite 140
                        ' SolidDNA03
                        _scApp.ChangeReferenceModel(strReferenceModel)

                        ' check if export folder exists
                        Dim strFolder As String

                        If Directory.Exists(strSolidCamTemporaryFolder) Then
                            RemoveNcFiles(strSolidCamTemporaryFolder, sExportFile)

                            ' The dictionary is keyed by the original assembly path, so this
                            ' matches only when the old reference model was one of the processed
                            ' assemblies that had renamed children.
                            If dicSubItemsPerCamFile.ContainsKey(strRefModelOld.ToLower) Then
                                For Each strSubitem As String In dicSubItemsPerCamFile(strRefModelOld.ToLower)
                                    ' Each old child file is looked for in a subfolder named after
                                    ' the export file. For example, export TestC_setup_1.prz and
                                    ' child Old.sldprt give <temp>\TestC_setup_1\Old.sldprt.
                                    strSubitem = Path.Combine(strSolidCamTemporaryFolder, _
                                                              Path.GetFileNameWithoutExtension(sExportFile) & _
                                                              "\" & _
                                                              strSubitem)
                                    If File.Exists(strSubitem) Then
                                        File.Delete(strSubitem)
                                    End If
                                Next
                            End If

                            ' The expected assembly is <temp>\<export name>\<export name>.sldasm,
                            ' for example TestC_setup_1\TestC_setup_1.sldasm. It gets
                            ' SdDmSetProps2 only if it exists.
                            strFolder = Path.Combine(strSolidCamTemporaryFolder, Path.GetFileNameWithoutExtension(sExportFile) & "\" & _
                                                           Path.GetFileNameWithoutExtension(sExportFile) & ".sldasm")
                            ' SolidDNA04
                            If File.Exists(strFolder) Then
                                Call SdDmSetProps2(strFolder)
                            End If
                        End If
                    End If
                End If
                ' SolidDNA05 
                ' SolidDNA06
                _scApp.Close()
            Next


        Catch ex As Exception
            ' Any exception stops the remaining processing and is shown in a system-modal critical
            ' message box titled with the assembly name.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        Finally
            ' Both COM application references are released here on success, on an early Return and
            ' after an exception.
            ReleaseScAppCOMReference()
            ReleaseSdAppCOMReference()
        End Try
    End Sub

#End Region
End Class
