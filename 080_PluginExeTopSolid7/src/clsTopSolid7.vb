' Drives a running TopSolid through its automation API to open, check in or convert the project
' and part document of a job. It keeps their names, universal ids, parameters and user properties
' in step with two data rows supplied by the caller. TsOpen, TsCheckin and TsConvert share one
' path: stop while a TopSolid command is active; find the project and document by stored id,
' universal id or name; create or import them when missing; push values through
' NameAndUniversalIdSet, TsParaSet and TsUserPropertiesSet; then save and open or check in. Name,
' parameter and user property writes are first compared with the stored values and only then done
' inside a StartModification/EndModification pair. Error details gather in the shared _sbErr
' buffer, which is cleared at the start of each workflow and shown when an exception reaches its
' handler. Further members export documents, build template and parameter tables for dialogs,
' manage user property definition documents and place projects in a folder path.
Option Explicit On

Imports System.Data
Imports TopSolid.Kernel.Automating
Imports MelneNor

''' <summary>
''' Only _sbErr is kept per instance; all other state lives in TopSolid and is reached through the
''' static host classes.
''' </summary>
Public Class clsTopSolid7

    ''' <summary>
    ''' Universal id domain stamped on project documents; SearchProject looks for a project by this
    ''' domain plus the project name before falling back to a plain name search.
    ''' </summary>
    Private Const _DomainPrj As String = "CAMMAN.PRJ"
    ''' <summary>
    ''' Universal id domain for job documents; SearchDocument uses it with the document name,
    ''' limited to the job's project.
    ''' </summary>
    Private Const _DomainDoc As String = "CAMMAN.DOC"
    ''' <summary>
    ''' Domain of the user property definition documents: each has the universal id (CAMMAN.PRD,
    ''' property name), which TsUserPropertyChange, TsUserPropertySet, TsUserPropsExists and
    ''' TsUserPropsCreate look up across all projects.
    ''' </summary>
    Private Const _DomainPrd As String = "CAMMAN.PRD"
    ''' <summary>
    ''' Name prefix that marks the library project holding the user property definitions, and the
    ''' value TsUserPropsCreate writes into each definition document's Domain parameter.
    ''' </summary>
    Private Const _DomainPar As String = "CAMMAN"

    ''' <summary>
    ''' Error details collected by NameAndUniversalIdSet, TsParaSetValue and TsUserPropsCreate while
    ''' a workflow runs; the exception handlers append them to the exception text. The public
    ''' workflows, TsParaSet and TsUserPropertiesSet clear it on entry.
    ''' </summary>
    Private _sbErr As New System.Text.StringBuilder

    ''' <summary>
    ''' Connects the kernel, design and drafting automation hosts; all other members call
    ''' TopSolidHost, so this has to have run first.
    ''' </summary>
    Public Sub TsConnect()

        TopSolid.Kernel.Automating.TopSolidHost.Connect()
        TopSolid.Cad.Design.Automating.TopSolidDesignHost.Connect()
        TopSolid.Cad.Drafting.Automating.TopSolidDraftingHost.Connect()

    End Sub

    ''' <summary>
    ''' Disconnects the three hosts in the same order they were connected.
    ''' </summary>
    Public Sub TsDisconnect()

        TopSolid.Kernel.Automating.TopSolidHost.Disconnect()
        TopSolid.Cad.Design.Automating.TopSolidDesignHost.Disconnect()
        TopSolid.Cad.Drafting.Automating.TopSolidDraftingHost.Disconnect()

    End Sub

    ''' <summary>
    ''' Opens the job's project and, when docName is not empty, its part document in TopSolid,
    ''' creating either one first when it is missing and the matching creation setting allows it.
    ''' prjPdmObjIdStr and docPdmObjIdStr are lookup hints on entry and come back holding the ids
    ''' actually used, so the caller can store them for the next call. Returns False when TopSolid
    ''' is busy, an object is missing and creation is off, a template dialog is cancelled, a state
    ''' check fails or an exception is caught. Each of these cases except the cancelled dialog shows
    ''' a message first.
    ''' </summary>
    Public Function TsOpen(prjName As String,
                           ByRef prjPdmObjIdStr As String,
                           docName As String,
                           ByRef docPdmObjIdStr As String,
                           strDirNc As String,
                           ByRef drD As DataRow,
                           ByRef drM As DataRow,
                           ByRef dsPropsSet As clsDsPropsSet,
                           sCamPrjPdmFlds As String) As Boolean

        Try
            ' Stops at once while a TopSolid command is active; TsIsBusy has already told the
            ' user.
            If TsIsBusy() Then
                Return False
            End If

            ' Clears errors left from an earlier call so the handler below shows only details
            ' gathered during this open.
            _sbErr.Clear()

            ' Settings are read on every call with the defaults given here: a missing setting
            ' turns off project and document creation, user property sync and template use. Adding
            ' library references to blank projects defaults to on.
            Dim bTsOpenPrjCreate As Boolean = CBool(clsGlobal.StA("TsOpenPrjCreate", False))
            Dim bTsOpenPrjUserPropertiesSet As Boolean = CBool(clsGlobal.StA("TsOpenPrjUserPropertiesSet", False))
            Dim bTsOpenDocCreate As Boolean = CBool(clsGlobal.StA("TsOpenDocCreate", False))
            Dim bTsOpenDocUserPropertiesSet As Boolean = CBool(clsGlobal.StA("TsOpenDocUserPropertiesSet", False))

            Dim TplPrj As String = Nothing
            Dim TplDoc As String = Nothing
            Dim bTsTplCreatePrjWithTpl As Boolean = CBool(clsGlobal.StA("TsTplCreatePrjWithTpl", False))
            Dim bTsTplCreateDocWithTpl As Boolean = CBool(clsGlobal.StA("TsTplCreateDocWithTpl", False))
            Dim bTsTplCreatePrjAddRefLibByBlankTpl As Boolean = CBool(clsGlobal.StA("TsTplCreatePrjAddRefLibByBlankTpl", True))

            ' The template table always gets its columns but is only filled from TopSolid when at
            ' least one template option is on, because only then are the template dialogs reached;
            ' otherwise TplPrj and TplDoc stay Nothing and blank objects are created.
            Dim dt As DataTable = GetTpl()
            If bTsTplCreatePrjWithTpl Or bTsTplCreateDocWithTpl Then
                FillTpl(dt)
            End If

            Dim bPdmSave As Boolean = False
            Dim bPrjPropertyChange As Boolean = False
            Dim bDocPdmSave As Boolean = False
            Dim bDocPropertyChange As Boolean = False

            ' SearchProject tries the stored id, then the CAMMAN.PRJ universal id, then the plain
            ' name; it may return an empty id, which the test below treats like a project that no
            ' longer exists.
            Dim prjPdmObjId As PdmObjectId = SearchProject(prjPdmObjIdStr, prjName)
            Dim prjDocId As DocumentId = Nothing
            Dim prjPdmObjState As PdmObjectState = Nothing
            If prjPdmObjId.IsEmpty OrElse Not TopSolidHost.Pdm.Exists(prjPdmObjId) Then
                If Not bTsOpenPrjCreate Then
                    MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_PrjPdmObjectIsMissing", "Das Projekt: {0} existiert nicht! Aktion Öffnen abbrechen!",
                                                prjName, prjPdmObjState.ToString), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                    Return False
                End If

                ' A cancelled template dialog stops the whole open before anything is created.
                If bTsTplCreatePrjWithTpl Then
                    If Not GetTplPrj(prjName, dt, TplPrj) Then Return False
                End If

                ' The new project gets the universal id (CAMMAN.PRJ, prjName) from
                ' NameAndUniversalIdSet just below, which is what SearchProject looks for first on
                ' later calls.
                prjPdmObjId = CreateProject(prjName, TplPrj, bTsTplCreatePrjAddRefLibByBlankTpl)

                ' bPdmSave starts True for a new project, so it is saved to the PDM even when none
                ' of the property steps changed anything.
                bPdmSave = True
                bPrjPropertyChange = False

                If NameAndUniversalIdSet(prjPdmObjId, _DomainPrj, prjName) Then
                    bPrjPropertyChange = True
                End If

                If TsParaSet(prjPdmObjId, drD, drM, dsPropsSet) Then
                    bPrjPropertyChange = True
                End If

                If bTsOpenPrjUserPropertiesSet AndAlso TsUserPropertiesSet(prjPdmObjId, strDirNc, drD, drM) Then
                    bPrjPropertyChange = True
                End If

                ' Only a name, parameter or user property change saves the project document here;
                ' a universal id set alone does not make NameAndUniversalIdSet return True,
                ' although its own modification has already been committed.
                If bPrjPropertyChange Then
                    bPdmSave = True
                    prjDocId = TopSolidHost.Documents.GetDocument(prjPdmObjId)
                    TopSolidHost.Documents.Save(prjDocId)
                    bPrjPropertyChange = False
                End If

                If bPdmSave Then
                    TopSolidHost.Pdm.Save(prjPdmObjId, True)
                    bPdmSave = False
                End If

                ' Only newly created projects are moved into the folder path given by
                ' sCamPrjPdmFlds; an existing project stays where it is.
                PdmMoveProject(prjPdmObjId, sCamPrjPdmFlds)
            End If

            ' The id string is written back even when the project was found by universal id or
            ' name, replacing whatever value the caller passed in.
            prjPdmObjIdStr = prjPdmObjId.Id
            prjPdmObjState = TopSolidHost.Pdm.GetState(prjPdmObjId)

            ' Only the states CheckedIn, Unknown and Discarded are accepted; any other state stops
            ' the open with a message naming that state.
            If prjPdmObjState <> PdmObjectState.CheckedIn AndAlso
               prjPdmObjState <> PdmObjectState.Unknown AndAlso
               prjPdmObjState <> PdmObjectState.Discarded Then

                MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_PrjPdmObjectState", "Das Projekt: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                            prjName, prjPdmObjState.ToString), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                Return False
            End If

            ' Existing projects get their name, universal id, parameters and optional user
            ' properties synced here. A project created above runs these calls a second time, and
            ' they only act where values still differ. A Discarded project is opened without any
            ' sync.
            If prjPdmObjState <> PdmObjectState.Discarded Then
                If NameAndUniversalIdSet(prjPdmObjId, _DomainPrj, prjName) Then
                    bPrjPropertyChange = True
                End If

                If TsParaSet(prjPdmObjId, drD, drM, dsPropsSet) Then
                    bPrjPropertyChange = True
                End If

                If bTsOpenPrjUserPropertiesSet AndAlso TsUserPropertiesSet(prjPdmObjId, strDirNc, drD, drM) Then
                    bPrjPropertyChange = True
                End If
            End If

            ' The project is opened and TopSolid brought to the front even when docName is empty,
            ' which makes that case a project-only open.
            TopSolidHost.Pdm.OpenProject(prjPdmObjId)
            TsAppActivate()

            If docName.Length > 0 Then
                Dim docPdmObjId As PdmObjectId = SearchDocument(prjPdmObjId, docPdmObjIdStr, docName)
                Dim docDocId As DocumentId = Nothing
                Dim docPdmObjState As PdmObjectState = Nothing
                ' Mirrors the project branch: a missing document with TsOpenDocCreate off aborts;
                ' otherwise a document template may be chosen, and a new part document is created,
                ' stamped, filled and saved.
                If docPdmObjId.IsEmpty OrElse Not TopSolidHost.Pdm.Exists(docPdmObjId) Then
                    If Not bTsOpenDocCreate Then
                        MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_DocPdmObjectIsMissing", "Das Dokument: {0} existiert nicht! Aktion Öffnen abbrechen!",
                                                    docName), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                        Return False
                    End If

                    If bTsTplCreateDocWithTpl Then
                        ' TplPrj is only set when a project was created from a template in this
                        ' call, so for an existing project GetTplDoc offers only document
                        ' templates not tied to any project template.
                        If Not GetTplDoc(dt, TplPrj, TplDoc) Then Return False
                    End If

                    ' The new document gets its name and CAMMAN.DOC universal id from the
                    ' NameAndUniversalIdSet call that follows.
                    docPdmObjId = CreateDocument(prjPdmObjId, docName, TplDoc)

                    bDocPdmSave = True
                    bDocPropertyChange = False

                    If NameAndUniversalIdSet(docPdmObjId, _DomainDoc, docName) Then
                        bDocPropertyChange = True
                    End If

                    If TsParaSet(docPdmObjId, drD, drM, dsPropsSet) Then
                        bDocPropertyChange = True
                    End If

                    If bTsOpenDocUserPropertiesSet AndAlso TsUserPropertiesSet(docPdmObjId, strDirNc, drD, drM) Then
                        bDocPropertyChange = True
                    End If

                    If bDocPropertyChange Then
                        bDocPdmSave = True
                        docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
                        TopSolidHost.Documents.Save(docDocId)
                        bDocPropertyChange = False
                    End If

                    If bDocPdmSave Then
                        TopSolidHost.Pdm.Save(docPdmObjId, True)
                        bDocPdmSave = False
                    End If
                End If

                ' When no usable document id is left, the open ends with only the project open and
                ' still returns True.
                If Not docPdmObjId.IsEmpty Then
                    docPdmObjIdStr = docPdmObjId.Id
                    docPdmObjState = TopSolidHost.Pdm.GetState(docPdmObjId)

                    ' Same state rule as for the project: CheckedIn, Unknown and Discarded pass,
                    ' and anything else aborts with a message.
                    If docPdmObjState <> PdmObjectState.CheckedIn AndAlso
                       docPdmObjState <> PdmObjectState.Unknown AndAlso
                       docPdmObjState <> PdmObjectState.Discarded Then

                        MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_DocPdmObjectState", "Das Dokument: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                                    docName, docPdmObjState.ToString), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                        Return False
                    End If

                    ' Discarded documents are opened without syncing their name, parameters or
                    ' user properties.
                    If docPdmObjState <> PdmObjectState.Discarded Then
                        If NameAndUniversalIdSet(docPdmObjId, _DomainDoc, docName) Then
                            bDocPropertyChange = True
                        End If

                        If TsParaSet(docPdmObjId, drD, drM, dsPropsSet) Then
                            bDocPropertyChange = True
                        End If

                        If bTsOpenDocUserPropertiesSet AndAlso TsUserPropertiesSet(docPdmObjId, strDirNc, drD, drM) Then
                            bDocPropertyChange = True
                        End If
                    End If

                    ' The DocumentId is fetched again here because docDocId is only set in the
                    ' creation branch above.
                    docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
                    TopSolidHost.Documents.Open(docDocId)
                End If

            End If
            Return True
        Catch ex As Exception
            ' Any exception ends the open with False; details that helpers wrote to _sbErr are
            ' shown below the exception text.
            If _sbErr.Length = 0 Then
                MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Else
                MsgBox(ex.Message & vbCrLf & _sbErr.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks in a job's project and document after syncing their properties. Unlike TsOpen, a
    ''' missing project is always created, and a missing document is imported from docFile instead
    ''' of being created blank. With TsCheckinHidden on, which is the default, nothing is opened in
    ''' the TopSolid window. The document can also be exported to the formats listed in the
    ''' TsCheckinExportExts setting, and a summary message reports the result.
    ''' </summary>
    Public Function TsCheckin(prjName As String,
                              ByRef prjPdmObjIdStr As String,
                              docName As String,
                              ByRef docPdmObjIdStr As String,
                              docFile As String,
                              strDirNc As String,
                              ByRef drD As DataRow,
                              ByRef drM As DataRow,
                              ByRef dsPropsSet As clsDsPropsSet,
                              sCamPrjPdmFlds As String) As Boolean

        Try
            If TsIsBusy() Then
                Return False
            End If

            _sbErr.Clear()

            Dim bTsCheckinPrjUserPropertiesSet As Boolean = CBool(clsGlobal.StA("TsCheckinPrjUserPropertiesSet", False))
            Dim bTsCheckinDocUserPropertiesSet As Boolean = CBool(clsGlobal.StA("TsCheckinDocUserPropertiesSet", False))
            Dim sTsCheckinExportExts As String = CStr(clsGlobal.StA("TsCheckinExportExts", ""))
            ' TsCheckinExportExts is a semicolon list in the format Export parses, such as
            ' ".stp;.jpg"; an empty value skips exporting.
            Dim bTsCheckinHidden As Boolean = CBool(clsGlobal.StA("TsCheckinHidden", True))

            Dim TplPrj As String = Nothing
            Dim bTsTplCreatePrjWithTpl As Boolean = CBool(clsGlobal.StA("TsTplCreatePrjWithTpl", False))
            Dim bTsTplCreateDocWithTpl As Boolean = CBool(clsGlobal.StA("TsTplCreateDocWithTpl", False))
            Dim bTsTplCreatePrjAddRefLibByBlankTpl As Boolean = CBool(clsGlobal.StA("TsTplCreatePrjAddRefLibByBlankTpl", True))

            Dim dt As DataTable = GetTpl()
            If bTsTplCreatePrjWithTpl Or bTsTplCreateDocWithTpl Then
                FillTpl(dt)
            End If

            Dim strMsg As String = ""
            Dim bPdmSave As Boolean = False
            Dim bPrjPropertyChange As Boolean = False
            Dim bDocPdmSave As Boolean = False
            Dim bDocPropertyChange As Boolean = False

            Dim prjPdmObjId As PdmObjectId = SearchProject(prjPdmObjIdStr, prjName)
            Dim prjDocId As DocumentId = Nothing
            Dim prjPdmObjState As PdmObjectState = Nothing
            ' There is no setting to refuse creation here: a missing project is always created,
            ' optionally from a template.
            If prjPdmObjId.IsEmpty OrElse Not TopSolidHost.Pdm.Exists(prjPdmObjId) Then
                If bTsTplCreatePrjWithTpl Then
                    If Not GetTplPrj(prjName, dt, TplPrj) Then Return False
                End If

                prjPdmObjId = CreateProject(prjName, TplPrj, bTsTplCreatePrjAddRefLibByBlankTpl)

                bPdmSave = True
                bPrjPropertyChange = False

                If NameAndUniversalIdSet(prjPdmObjId, _DomainPrj, prjName) Then
                    bPrjPropertyChange = True
                End If

                If TsParaSet(prjPdmObjId, drD, drM, dsPropsSet) Then
                    bPrjPropertyChange = True
                End If

                If bTsCheckinPrjUserPropertiesSet AndAlso TsUserPropertiesSet(prjPdmObjId, strDirNc, drD, drM) Then
                    bPrjPropertyChange = True
                End If

                If bPrjPropertyChange Then
                    bPdmSave = True
                    prjDocId = TopSolidHost.Documents.GetDocument(prjPdmObjId)
                    TopSolidHost.Documents.Save(prjDocId)
                    bPrjPropertyChange = False
                End If

                If bPdmSave Then
                    TopSolidHost.Pdm.Save(prjPdmObjId, True)
                    bPdmSave = False
                End If

                PdmMoveProject(prjPdmObjId, sCamPrjPdmFlds)
            End If

            prjPdmObjIdStr = prjPdmObjId.Id
            prjPdmObjState = TopSolidHost.Pdm.GetState(prjPdmObjId)

            If prjPdmObjState <> PdmObjectState.CheckedIn AndAlso
               prjPdmObjState <> PdmObjectState.Unknown AndAlso
               prjPdmObjState <> PdmObjectState.Discarded Then

                strMsg = clsGlobal.RmI.GetString("msg_Ts_PrjPdmObjectState", "Das Projekt: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                                 prjName, prjPdmObjState.ToString)
                MyMsgBox.Show(strMsg, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                Return False
            End If

            If prjPdmObjState <> PdmObjectState.Discarded Then
                If NameAndUniversalIdSet(prjPdmObjId, _DomainPrj, prjName) Then
                    bPrjPropertyChange = True
                End If

                If TsParaSet(prjPdmObjId, drD, drM, dsPropsSet) Then
                    bPrjPropertyChange = True
                End If

                If bTsCheckinPrjUserPropertiesSet AndAlso TsUserPropertiesSet(prjPdmObjId, strDirNc, drD, drM) Then
                    bPrjPropertyChange = True
                End If
            End If

            ' Visible only when TsCheckinHidden is off; otherwise the whole check-in runs without
            ' showing the project.
            If Not bTsCheckinHidden Then
                TopSolidHost.Pdm.OpenProject(prjPdmObjId)
                TsAppActivate()
            End If

            If docName.Length > 0 Then
                Dim docPdmObjId As PdmObjectId = SearchDocument(prjPdmObjId, docPdmObjIdStr, docName)
                Dim docDocId As DocumentId = Nothing
                Dim docPdmObjState As PdmObjectState = Nothing
                ' A found document must pass the same state check as the project. When none is
                ' found but docFile exists on disk, the file is imported into the project and its
                ' new PDM object becomes the document. With neither, nothing is checked in or
                ' reported, yet the call returns True.
                If Not docPdmObjId.IsEmpty Then
                    docPdmObjState = TopSolidHost.Pdm.GetState(docPdmObjId)

                    If docPdmObjState <> PdmObjectState.CheckedIn AndAlso
                       docPdmObjState <> PdmObjectState.Unknown AndAlso
                       docPdmObjState <> PdmObjectState.Discarded Then

                        strMsg = clsGlobal.RmI.GetString("msg_Ts_DocPdmObjectState", "Das Dokument: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                                         docName, docPdmObjState.ToString)
                        MyMsgBox.Show(strMsg, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                        Return False
                    End If

                    docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
                ElseIf IO.File.Exists(docFile) Then
                    ' Import names the document after docFile first; the NameAndUniversalIdSet
                    ' call below renames it to docName.
                    docDocId = Import(prjPdmObjId, docName, docFile)
                    If Not docDocId.IsEmpty Then
                        docPdmObjId = TopSolidHost.Documents.GetPdmObject(docDocId)
                    End If
                End If

                ' Every step from here on needs a document, so the project is only checked in when
                ' a document was found or imported.
                If Not docPdmObjId.IsEmpty Then
                    docPdmObjIdStr = docPdmObjId.Id

                    If NameAndUniversalIdSet(docPdmObjId, _DomainDoc, docName) Then
                        bDocPropertyChange = True
                    End If

                    If TsParaSet(docPdmObjId, drD, drM, dsPropsSet) Then
                        bDocPropertyChange = True
                    End If

                    If bTsCheckinDocUserPropertiesSet AndAlso TsUserPropertiesSet(docPdmObjId, strDirNc, drD, drM) Then
                        bDocPropertyChange = True
                    End If

                    ' The document is saved only when a name, parameter or user property change
                    ' was written; bDocPdmSave then also triggers the PDM save.
                    If bDocPropertyChange Then
                        bDocPdmSave = True
                        docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
                        TopSolidHost.Documents.Save(docDocId)
                        bDocPropertyChange = False
                    End If

                    If bDocPdmSave Then
                        TopSolidHost.Pdm.Save(docPdmObjId, True)
                        bDocPdmSave = False
                    End If

                    ' The document is only shown when not hidden; docDocId comes from the search,
                    ' the import or the save step above.
                    If Not bTsCheckinHidden Then
                        TopSolidHost.Documents.Open(docDocId)
                    End If

                    ' The document is checked in before the project, and each only when it is not
                    ' already CheckedIn, so checking in an already checked-in object is skipped.
                    docPdmObjState = TopSolidHost.Pdm.GetState(docPdmObjId)
                    If docPdmObjState <> PdmObjectState.CheckedIn Then
                        TopSolidHost.Pdm.CheckIn(docPdmObjId, True)
                    End If

                    prjPdmObjState = TopSolidHost.Pdm.GetState(prjPdmObjId)
                    If prjPdmObjState <> PdmObjectState.CheckedIn Then
                        TopSolidHost.Pdm.CheckIn(prjPdmObjId, True)
                    End If

                    ' Export runs after check-in; its per-format lines in sb are placed under the
                    ' check-in message so the user gets one summary.
                    If sTsCheckinExportExts.Length > 0 Then
                        Dim sb As New System.Text.StringBuilder
                        Export(docPdmObjId, docFile, sTsCheckinExportExts, sb)
                        strMsg = clsGlobal.RmI.GetString("msg_TsCheckinReady", "Projekt: {0} eingecheckt!", prjName) & vbCrLf & vbCrLf
                        sb.Insert(0, strMsg)
                        MyMsgBox.Show(sb.ToString, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)
                    Else
                        strMsg = clsGlobal.RmI.GetString("msg_TsCheckinReady", "Projekt: {0} eingecheckt!", prjName)
                        MyMsgBox.Show(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            If _sbErr.Length = 0 Then
                MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Else
                MsgBox(ex.Message & vbCrLf & _sbErr.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Converts a job document to other formats through a project that is removed afterwards. The
    ''' project is found or created, and the document is found or imported from docFile, synced and
    ''' checked in. The user then picks the target formats in dlgConvert, and Export writes each
    ''' output next to docFile. At the end the project is deleted, checked in and purged.
    ''' </summary>
    Public Function TsConvert(prjName As String,
                              ByRef prjPdmObjIdStr As String,
                              docName As String,
                              ByRef docPdmObjIdStr As String,
                              docFile As String,
                              strDirNc As String,
                              ByRef drD As DataRow,
                              ByRef drM As DataRow,
                              ByRef dsPropsSet As clsDsPropsSet,
                              sCamPrjPdmFlds As String) As Boolean

        Try
            If TsIsBusy() Then
                Return False
            End If

            _sbErr.Clear()

            Dim bTsConvertPrjUserPropertiesSet As Boolean = CBool(clsGlobal.StA("TsConvertPrjUserPropertiesSet", False))
            Dim bTsConvertDocUserPropertiesSet As Boolean = CBool(clsGlobal.StA("TsConvertDocUserPropertiesSet", False))

            Dim strExts As String = ""
            Dim strMsg As String = ""
            Dim bPdmSave As Boolean = False
            Dim bPrjPropertyChange As Boolean = False
            Dim bDocPdmSave As Boolean = False
            Dim bDocPropertyChange As Boolean = False

            Dim prjPdmObjId As PdmObjectId = SearchProject(prjPdmObjIdStr, prjName)
            Dim prjDocId As DocumentId = Nothing
            Dim prjPdmObjState As PdmObjectState = Nothing
            If prjPdmObjId.IsEmpty OrElse Not TopSolidHost.Pdm.Exists(prjPdmObjId) Then
                ' Pdm.CreateProject is called directly instead of CreateProject, so there is no
                ' template dialog and no referenced library projects.
                prjPdmObjId = TopSolidHost.Pdm.CreateProject(prjName, False)

                bPdmSave = True
                bPrjPropertyChange = False

                prjDocId = TopSolidHost.Documents.GetDocument(prjPdmObjId)

                If NameAndUniversalIdSet(prjPdmObjId, _DomainPrj, prjName) Then
                    bPrjPropertyChange = True
                End If

                If TsParaSet(prjPdmObjId, drD, drM, dsPropsSet) Then
                    bPrjPropertyChange = True
                End If

                If bTsConvertPrjUserPropertiesSet AndAlso TsUserPropertiesSet(prjPdmObjId, strDirNc, drD, drM) Then
                    bPrjPropertyChange = True
                End If

                If bPrjPropertyChange Then
                    bPdmSave = True
                    prjDocId = TopSolidHost.Documents.GetDocument(prjPdmObjId)
                    TopSolidHost.Documents.Save(prjDocId)
                    bPrjPropertyChange = False
                End If

                If bPdmSave Then
                    TopSolidHost.Pdm.Save(prjPdmObjId, True)
                    bPdmSave = False
                End If

                PdmMoveProject(prjPdmObjId, sCamPrjPdmFlds)
            End If

            prjPdmObjIdStr = prjPdmObjId.Id
            prjPdmObjState = TopSolidHost.Pdm.GetState(prjPdmObjId)

            If prjPdmObjState <> PdmObjectState.CheckedIn AndAlso
               prjPdmObjState <> PdmObjectState.Unknown AndAlso
               prjPdmObjState <> PdmObjectState.Discarded Then

                strMsg = clsGlobal.RmI.GetString("msg_Ts_PrjPdmObjectState", "Das Projekt: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                                 prjName, prjPdmObjState.ToString)
                MyMsgBox.Show(strMsg, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                Return False
            End If

            If prjPdmObjState <> PdmObjectState.Discarded Then
                If NameAndUniversalIdSet(prjPdmObjId, _DomainPrj, prjName) Then
                    bPrjPropertyChange = True
                End If

                If TsParaSet(prjPdmObjId, drD, drM, dsPropsSet) Then
                    bPrjPropertyChange = True
                End If

                If bTsConvertPrjUserPropertiesSet AndAlso TsUserPropertiesSet(prjPdmObjId, strDirNc, drD, drM) Then
                    bPrjPropertyChange = True
                End If
            End If

            If docName.Length > 0 Then
                Dim docPdmObjId As PdmObjectId = SearchDocument(prjPdmObjId, docPdmObjIdStr, docName)
                Dim docDocId As DocumentId = Nothing
                Dim docPdmObjState As PdmObjectState = Nothing
                ' A found document passes the same state check as in TsCheckin; otherwise docFile
                ' is imported when it exists.
                If Not docPdmObjId.IsEmpty Then
                    docPdmObjState = TopSolidHost.Pdm.GetState(docPdmObjId)

                    If docPdmObjState <> PdmObjectState.CheckedIn AndAlso
                       docPdmObjState <> PdmObjectState.Unknown AndAlso
                       docPdmObjState <> PdmObjectState.Discarded Then

                        strMsg = clsGlobal.RmI.GetString("msg_Ts_DocPdmObjectState", "Das Dokument: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                                         docName, docPdmObjState.ToString)
                        MyMsgBox.Show(strMsg, MsgBoxStyle.Critical)
                        Return False
                    End If

                    docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
                ElseIf IO.File.Exists(docFile) Then
                    docDocId = Import(prjPdmObjId, docName, docFile)
                    If Not docDocId.IsEmpty Then
                        docPdmObjId = TopSolidHost.Documents.GetPdmObject(docDocId)
                    End If
                End If

                If Not docPdmObjId.IsEmpty Then
                    docPdmObjIdStr = docPdmObjId.Id

                    If NameAndUniversalIdSet(docPdmObjId, _DomainDoc, docName) Then
                        bDocPropertyChange = True
                    End If

                    If TsParaSet(docPdmObjId, drD, drM, dsPropsSet) Then
                        bDocPropertyChange = True
                    End If

                    If bTsConvertDocUserPropertiesSet AndAlso TsUserPropertiesSet(docPdmObjId, strDirNc, drD, drM) Then
                        bDocPropertyChange = True
                    End If

                    If bDocPropertyChange Then
                        bDocPdmSave = True
                        docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
                        TopSolidHost.Documents.Save(docDocId)
                        bDocPropertyChange = False
                    End If

                    If bDocPdmSave Then
                        TopSolidHost.Pdm.Save(docPdmObjId, True)
                        bDocPdmSave = False
                    End If

                    docPdmObjState = TopSolidHost.Pdm.GetState(docPdmObjId)
                    If docPdmObjState <> PdmObjectState.CheckedIn Then
                        TopSolidHost.Pdm.CheckIn(docPdmObjId, True)
                    End If

                    prjPdmObjState = TopSolidHost.Pdm.GetState(prjPdmObjId)
                    If prjPdmObjState <> PdmObjectState.CheckedIn Then
                        TopSolidHost.Pdm.CheckIn(prjPdmObjId, True)
                    End If

                    ' dlgConvert gets the same exporter table that Export uses, so the extensions
                    ' it returns in _Exts can be resolved to exporters. Cancel skips exporting and
                    ' shows no message, but the project removal below still runs.
                    Dim dlg As New dlgConvert
                    dlg._dt = GetExportDt()
                    dlg._File = docFile
                    If dlg.ShowDialog() = DialogResult.OK Then
                        strExts = dlg._Exts
                        If strExts.Length > 0 Then
                            Dim sb As New System.Text.StringBuilder
                            Export(docPdmObjId, docFile, strExts, sb)
                            strMsg = clsGlobal.RmI.GetString("msg_TsConvertReady", "Dokument: {0} wurde konvertiert!", docName) & vbCrLf & vbCrLf
                            sb.Insert(0, strMsg)
                            MyMsgBox.Show(sb.ToString, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)
                        Else
                            strMsg = clsGlobal.RmI.GetString("msg_TsConvertReady", "Dokument: {0} wurde konvertiert!", docName)
                            MyMsgBox.Show(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)
                        End If
                    End If
                End If
            End If

            ' Removes the project used here whether it was created in this call or found by
            ' SearchProject, so this includes an existing project with the same name or universal
            ' id. The delete, check-in, purge sequence is the same one FillDsTsPara and
            ' TsUserPropsCreate use to remove PDM objects.
            If Not prjPdmObjId.IsEmpty AndAlso TopSolidHost.Pdm.Exists(prjPdmObjId) Then
                TopSolidHost.Pdm.DeleteSeveral(New List(Of PdmObjectId) From {prjPdmObjId})
                TopSolidHost.Pdm.CheckIn(prjPdmObjId, True)
                TopSolidHost.Pdm.PurgeSeveral(New List(Of PdmObjectId) From {prjPdmObjId})
            End If

            Return True
        Catch ex As Exception
            If _sbErr.Length = 0 Then
                MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Else
                MsgBox(ex.Message & vbCrLf & _sbErr.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Finds a project in three steps and returns the first hit. It first tries the caller's id
    ''' string, accepted only when the object exists and its PDM name still equals prjName. Next it
    ''' tries the project whose universal id is (CAMMAN.PRJ, prjName), searched across all projects.
    ''' Last it tries the first working project with that name. An empty id comes back when all
    ''' three fail. Example: a stored id whose project is now named "Old" while prjName is "New" is
    ''' dropped, and the universal id search takes over.
    ''' </summary>
    Private Function SearchProject(prjPdmObjIdStr As String, prjName As String) As PdmObjectId
        Dim prjPdmObjId As PdmObjectId = New PdmObjectId(prjPdmObjIdStr)

        If Not prjPdmObjId.IsEmpty AndAlso TopSolidHost.Pdm.Exists(prjPdmObjId) AndAlso TopSolidHost.Pdm.GetName(prjPdmObjId) <> prjName Then
            prjPdmObjId = Nothing
        End If

        If prjPdmObjId.IsEmpty OrElse Not TopSolidHost.Pdm.Exists(prjPdmObjId) Then
            prjPdmObjId = Nothing
            prjPdmObjId = TopSolidHost.Pdm.SearchDocumentByUniversalId(PdmObjectId.Empty, _DomainPrj, prjName)
            If prjPdmObjId.IsEmpty Then
                prjPdmObjId = SearchProjectByName(prjName)
            End If
        End If

        Return prjPdmObjId
    End Function

    ''' <summary>
    ''' Searches only the list returned by GetProjects(True, False) and stops at the first project
    ''' whose PDM name equals prjName; no match returns an empty id.
    ''' </summary>
    Private Function SearchProjectByName(prjName As String) As PdmObjectId
        Dim projectPdmObjId As PdmObjectId = Nothing

        Dim projects As List(Of PdmObjectId) = TopSolidHost.Pdm.GetProjects(True, False)

        For Each project In projects
            If TopSolidHost.Pdm.GetName(project) = prjName Then
                projectPdmObjId = project
                Exit For
            End If
        Next

        Return projectPdmObjId
    End Function

    ''' <summary>
    ''' An empty tplPrj makes a blank project; otherwise the project is created from that template
    ''' project. A blank project may also reference library projects from GetProjects(False, True)
    ''' when bolTsTplCreatePrjAddRefLibByBlankTpl is set. Libraries without a
    ''' LicenseModuleIdentifier property are always added; those with one are added only when their
    ''' module license is valid.
    ''' </summary>
    Private Function CreateProject(prjName As String, tplPrj As String, bolTsTplCreatePrjAddRefLibByBlankTpl As Boolean) As PdmObjectId

        Dim projectPdmObjId As PdmObjectId = Nothing

        Dim projectTplObjId As PdmObjectId = New PdmObjectId(tplPrj)
        If projectTplObjId.IsEmpty Then
            projectPdmObjId = TopSolidHost.Pdm.CreateProject(prjName, False)
            If bolTsTplCreatePrjAddRefLibByBlankTpl Then
                Dim _listLibPdmObjIds As New List(Of PdmObjectId)
                Dim _sIdModuleCaption As String = "$TopSolid.Kernel.TX.Properties.LicenseModuleIdentifier"
                For Each libPdmObjId As PdmObjectId In TopSolidHost.Pdm.GetProjects(False, True)
                    Dim libDocId As DocumentId = TopSolidHost.Documents.GetDocument(libPdmObjId)
                    ' Example: a library whose document carries the property with module 12 is
                    ' added only when IsLicenseValid(12) returns True.
                    If TopSolidHost.Documents.GetProperties(libDocId).Contains(_sIdModuleCaption) Then
                        Dim _iLibIdModule As Integer = TopSolidHost.Documents.GetPropertyIntegerValue(libDocId, "$TopSolid.Kernel.TX.Properties.LicenseModuleIdentifier")
                        If TopSolidHost.Application.IsLicenseValid(_iLibIdModule) Then
                            _listLibPdmObjIds.Add(libPdmObjId)
                        End If
                    Else
                        _listLibPdmObjIds.Add(libPdmObjId)
                    End If
                Next
                ' AddReferencedProjects is skipped when no library qualifies.
                If _listLibPdmObjIds.Count > 0 Then
                    TopSolidHost.Pdm.AddReferencedProjects(projectPdmObjId, _listLibPdmObjIds)
                End If
            End If
        Else
            projectPdmObjId = TopSolidHost.Pdm.CreateProjectWithTemplate(prjName, projectTplObjId)
        End If

        Return projectPdmObjId
    End Function

    ''' <summary>
    ''' Same three-step search as SearchProject but limited to prjPdmObjId. It tries the stored id
    ''' with a name check, then the universal id (CAMMAN.DOC, docName) inside that project, then a
    ''' name match among the project's constituents.
    ''' </summary>
    Private Function SearchDocument(prjPdmObjId As PdmObjectId, docPdmObjIdStr As String, docName As String) As PdmObjectId
        Dim docPdmObjId As PdmObjectId = New PdmObjectId(docPdmObjIdStr)

        Try
            If Not docPdmObjId.IsEmpty AndAlso TopSolidHost.Pdm.Exists(docPdmObjId) AndAlso TopSolidHost.Pdm.GetName(docPdmObjId) <> docName Then
                docPdmObjId = Nothing
            End If
        Catch ex As Exception
            'no id?
            docPdmObjId = Nothing
        End Try

        ' Reached when the stored id was empty, gone, named differently or made the check above
        ' throw.
        If docPdmObjId.IsEmpty OrElse Not TopSolidHost.Pdm.Exists(docPdmObjId) Then
            docPdmObjId = Nothing
            docPdmObjId = TopSolidHost.Pdm.SearchDocumentByUniversalId(prjPdmObjId, _DomainDoc, docName)
            If docPdmObjId.IsEmpty Then
                docPdmObjId = SearchDocumentByName(prjPdmObjId, docName)
            End If
        End If

        Return docPdmObjId
    End Function

    ''' <summary>
    ''' Scans only the objects GetConstituents returns for the project; the loop does not stop
    ''' early, so with duplicate names the last match is returned, and no match returns an empty id.
    ''' </summary>
    Private Function SearchDocumentByName(ByRef prjPdmObjId As PdmObjectId, docName As String) As PdmObjectId
        Dim foundPdmObjId As PdmObjectId = Nothing
        Dim pdmFolderIds As New List(Of PdmObjectId)
        Dim pdmObjectIds As New List(Of PdmObjectId)

        TopSolidHost.Pdm.GetConstituents(prjPdmObjId, pdmFolderIds, pdmObjectIds)
        For Each objId In pdmObjectIds
            If TopSolidHost.Pdm.GetName(objId) = docName Then
                foundPdmObjId = objId
            End If
        Next

        Return foundPdmObjId
    End Function

    ''' <summary>
    ''' Without a template a blank part document (.TopPrt) is created; both variants create it
    ''' inside prjPdmObjId.
    ''' </summary>
    Private Function CreateDocument(ByRef prjPdmObjId As PdmObjectId, docName As String, tplDoc As String) As PdmObjectId
        Dim docPdmObjId As PdmObjectId = Nothing

        Dim docTplObjId As PdmObjectId = New PdmObjectId(tplDoc)
        If docTplObjId.IsEmpty Then
            docPdmObjId = TopSolidHost.Pdm.CreateDocument(prjPdmObjId, ".TopPrt", False)
        Else
            docPdmObjId = TopSolidHost.Pdm.CreateDocumentWithTemplate(prjPdmObjId, docTplObjId)
        End If

        Return docPdmObjId
    End Function

    ''' <summary>
    ''' Imports docFile into the project with the first importer whose extension list contains the
    ''' file's extension, ignoring case. It returns the first document the import creates, after
    ''' stamping and saving it. An empty DocumentId comes back when no importer matches, the file is
    ''' missing or the import yields no document. Example: "part.STEP" gives the extension ".STEP",
    ''' which matches an importer listing ".step".
    ''' </summary>
    Private Function Import(prjPdmObjId As PdmObjectId, docName As String, docFile As String) As DocumentId
        Dim ext As String = IO.Path.GetExtension(docFile)
        Dim FileTypeName As String = ""
        Dim docExts() As String = {""}

        Dim options As List(Of KeyValue) = Nothing

        Dim iCoImporter As Integer = TopSolidHost.Application.ImporterCount
        Dim idx As Integer = -1
        For i As Integer = 0 To iCoImporter - 1

            TopSolidHost.Application.GetImporterFileType(i, FileTypeName, docExts)
            options = TopSolidHost.Application.GetImporterOptions(i)
            For Each e As String In docExts
                If e.ToLower = ext.ToLower Then
                    idx = i
                    Exit For
                End If
            Next
            If idx > -1 Then
                Exit For
            End If
        Next

        Dim docDocIds As List(Of DocumentId) = Nothing
        If idx > -1 Then
            Dim warnings As New List(Of String)
            Dim errors As New List(Of DocumentId)
            If IO.File.Exists(docFile) Then
                Dim bChgImportsPMI As Boolean = False
                ' PMI import is switched off: when the importer offers IMPORTS_PMI set to "True",
                ' it is changed to "False" and ImportWithOptions is used; otherwise the importer
                ' runs with its own options.
                options = TopSolidHost.Application.GetImporterOptions(idx)
                For i = 0 To options.Count - 1
                    Dim item As KeyValue = options(i)
                    If item.Key = "IMPORTS_PMI" AndAlso item.Value = "True" Then
                        item.Value = "False"
                        options.Item(i) = item
                        bChgImportsPMI = True
                    End If
                Next
                If bChgImportsPMI Then
                    docDocIds = TopSolidHost.Documents.ImportWithOptions(idx, options, docFile, prjPdmObjId, warnings, errors)
                Else
                    docDocIds = TopSolidHost.Documents.Import(idx, docFile, prjPdmObjId, warnings, errors)
                End If
            End If
        End If

        Dim docDocId As DocumentId = Nothing

        ' Only the first returned document is used, even when the import creates several.
        If docDocIds IsNot Nothing AndAlso docDocIds.Count > 0 Then
            docDocId = docDocIds(0)
            Dim docPdmObjId As PdmObjectId = TopSolidHost.Documents.GetPdmObject(docDocId)
            ' The document is stamped with the full docFile path as its name and universal id name
            ' in the CAMMAN.DOC domain; TsCheckin and TsConvert rename it to docName afterwards.
            NameAndUniversalIdSet(docPdmObjId, _DomainDoc, docFile)
            TopSolidHost.Documents.Save(docDocId)
            ' The DocumentId is fetched again from the PDM object after saving, and that id is
            ' what the caller receives.
            docDocId = TopSolidHost.Documents.GetDocument(docPdmObjId)
        End If

        Return docDocId
    End Function

    ''' <summary>
    ''' Writes a TopSolid viewer package for the document next to docFile, with the same name and
    ''' the extension .TopPkgViw. Success adds a "+" block to sb (extension, path, blank line), and
    ''' failure adds a "-" block that also holds the exception message. No exception leaves this
    ''' method.
    ''' </summary>
    Private Sub ExportViewerPackage(docPdmObjId As PdmObjectId,
                                    docFile As String,
                                    ByRef sb As System.Text.StringBuilder)

        Dim strExt As String = ".TopPkgViw"
        Dim strOutFile As String

        strOutFile = System.IO.Path.ChangeExtension(docFile, strExt)

        Try
            ' An existing output is renamed instead of overwritten: C:\Jobs\part.TopPkgViw becomes
            ' C:\Jobs\part_BAK_ followed by a 17-digit timestamp down to the millisecond, then
            ' .TopPkgViw.
            If System.IO.File.Exists(strOutFile) Then
                Dim strDir As String = System.IO.Path.GetDirectoryName(strOutFile)
                Dim strNam As String = System.IO.Path.GetFileNameWithoutExtension(strOutFile)
                Dim strExtOrig As String = System.IO.Path.GetExtension(strOutFile)
                Dim strFile As String = System.IO.Path.Combine(strDir, strNam & "_BAK_" & Now.ToString("yyyyMMddHHmmssfff") & strExtOrig)

                System.IO.File.Move(strOutFile, strFile)
            End If

            Dim pdmObjectIds As New List(Of PdmObjectId)
            pdmObjectIds.Add(docPdmObjId)
            TopSolidHost.Pdm.ExportViewerPackage(pdmObjectIds, False, False, True, strOutFile)

            sb.AppendLine("+ " & strExt)
            sb.AppendLine(strOutFile)
            sb.AppendLine()
        Catch ex As Exception
            sb.AppendLine("- " & strExt)
            sb.AppendLine(strOutFile)
            sb.AppendLine(ex.Message)
            sb.AppendLine()
        End Try

    End Sub

    ''' <summary>
    ''' Exports the document once per entry in strExts, a semicolon-separated list whose entries are
    ''' an extension, optionally followed by a comma and the start of an exporter type name. Viewer
    ''' packages and preview pictures go to their own methods, and every other extension is looked
    ''' up in GetExportDt. Results for all entries are appended to sb, and no exception from an
    ''' export itself leaves the loop.
    ''' </summary>
    Private Sub Export(ByRef docPdmObjId As PdmObjectId,
                       docFile As String,
                       strExts As String,
                       ByRef sb As System.Text.StringBuilder)

        Dim docDocId As DocumentId = TopSolidHost.Documents.GetDocument(docPdmObjId)

        Dim dt As DataTable = GetExportDt()

        Dim strOutFile As String

        Dim exts() = strExts.Split(";"c)

        For Each strExt As String In exts
            Dim strType As String = ""
            ' Example: ".stp,STEP" splits into strExt ".stp" and strType "STEP", which limits the
            ' lookup to exporters whose type name starts with STEP.
            Dim pA As Integer = strExt.IndexOf(",")
            If pA > -1 Then
                strType = strExt.Substring(pA + 1)
                strExt = strExt.Substring(0, pA)
            End If

            ' The comparisons are in lower case, so ".TOPPKGVIW" and ".JPG" also reach the special
            ' methods.
            Select Case strExt.ToLower
                Case ".TopPkgViw".ToLower
                    ExportViewerPackage(docPdmObjId, docFile, sb)

                Case ".jpg", ".bmp", ".png"
                    ExportPicture(docDocId, docFile, strExt, sb)

                Case Else
                    Dim dr() As DataRow
                    ' Without a type, every exporter listing the extension matches and each writes
                    ' the same output path in turn, so the earlier output is moved to a backup
                    ' file before the next export; no match exports nothing and adds no line to
                    ' sb.
                    dr = dt.Select("FileExtension='" & strExt & "'")
                    If strType.Length > 0 Then
                        dr = dt.Select("FileExtension='" & strExt & "' AND FileTypeName like '" & strType & "*'")
                    End If

                    For Each r As DataRow In dr
                        ' The output always sits next to docFile with only the extension changed;
                        ' for example C:\Jobs\part.step with ".stp" gives C:\Jobs\part.stp.
                        strOutFile = System.IO.Path.ChangeExtension(docFile, strExt)
                        Dim ExportIx As Integer = CInt(r("ExportIx"))
                        TopSolidHost.Application.GetExporterOptions(ExportIx)

                        Try
                            ' Same backup rule as in ExportViewerPackage: an existing output
                            ' becomes name_BAK_timestamp with its original extension.
                            If System.IO.File.Exists(strOutFile) Then
                                Dim strDir As String = System.IO.Path.GetDirectoryName(strOutFile)
                                Dim strNam As String = System.IO.Path.GetFileNameWithoutExtension(strOutFile)
                                Dim strExtOrig As String = System.IO.Path.GetExtension(strOutFile)
                                Dim strFile As String = System.IO.Path.Combine(strDir, strNam & "_BAK_" & Now.ToString("yyyyMMddHHmmssfff") & strExtOrig)

                                System.IO.File.Move(strOutFile, strFile)
                            End If

                            ' ExportIx is the exporter index stored by GetExportDt.
                            TopSolidHost.Documents.Export(ExportIx, docDocId, strOutFile)

                            sb.AppendLine("+ " & strExt)
                            sb.AppendLine(strOutFile)
                            sb.AppendLine()
                        Catch ex As Exception

                            sb.AppendLine("- " & strExt)
                            sb.AppendLine(strOutFile)
                            sb.AppendLine(ex.Message)
                            sb.AppendLine()
                        End Try
                    Next r
            End Select
        Next strExt

    End Sub

    ''' <summary>
    ''' Saves the PDM preview bitmap of the document's minor revision as a picture next to docFile,
    ''' with the extension strExt, and records the result in sb like the other export methods. An
    ''' empty document id or a minor revision without an id writes no picture, yet a "+" block is
    ''' still recorded, with an empty path in the first case.
    ''' </summary>
    Private Sub ExportPicture(docDocId As DocumentId,
                             docFile As String,
                             strExt As String,
                             ByRef sb As System.Text.StringBuilder)

        Dim strOutFile As String = ""

        Try
            If Not docDocId.IsEmpty Then
                Dim docName As String = ""

                strOutFile = System.IO.Path.ChangeExtension(docFile, strExt)

                docName = TopSolidHost.Documents.GetName(docDocId)
                If System.IO.File.Exists(strOutFile) Then
                    Dim strDir As String = System.IO.Path.GetDirectoryName(strOutFile)
                    Dim strNam As String = System.IO.Path.GetFileNameWithoutExtension(strOutFile)
                    Dim strExtOrig As String = System.IO.Path.GetExtension(strOutFile)
                    Dim strFile As String = System.IO.Path.Combine(strDir, strNam & "_BAK_" & Now.ToString("yyyyMMddHHmmssfff") & strExtOrig)

                    System.IO.File.Move(strOutFile, strFile)
                End If

                ' The preview comes from the document's current minor revision in the PDM, not
                ' from a fresh render, and the bitmap is disposed right after saving.
                Dim minorRevId As PdmMinorRevisionId = TopSolidHost.Documents.GetPdmMinorRevision(docDocId)
                If Not minorRevId.IsEmpty Then
                    Using map As Bitmap = TopSolidHost.Pdm.GetMinorRevisionPreviewBitmap(minorRevId)
                        map.Save(strOutFile)
                    End Using
                End If
            End If

            sb.AppendLine("+ " & strExt)
            sb.AppendLine(strOutFile)
            sb.AppendLine()
        Catch ex As Exception
            sb.AppendLine("- " & strExt)
            sb.AppendLine(strOutFile)
            sb.AppendLine(ex.Message)
            sb.AppendLine()
        End Try

    End Sub

    ''' <summary>
    ''' Writes user properties into the document behind pdmObjId: DIRNC from strDirNc, then one per
    ''' column of drD and drM, each keyed by the column name in upper case. A property only applies
    ''' when a definition document with the universal id (CAMMAN.PRD, key) exists; other columns are
    ''' passed over. Returns True when at least one value was set. Errors are shown here and give
    ''' False instead of reaching the caller.
    ''' </summary>
    Private Function TsUserPropertiesSet(ByRef pdmObjId As PdmObjectId,
                                         strDirNc As String,
                                         ByRef drD As DataRow,
                                         ByRef drM As DataRow) As Boolean

        Dim bTsUserPropertiesSet As Boolean = False
        ' Starts a fresh error list, so the check after the write loop and the handler below see
        ' only this call's errors.
        _sbErr.Clear()

        Try
            If pdmObjId.IsEmpty Then Return False

            Dim docId As DocumentId = TopSolidHost.Documents.GetDocument(pdmObjId)
            If docId.IsEmpty Then Return False

            Dim bChanged As Boolean = False

            ' A read-only first pass stops at the first property that would change or whose
            ' parameter is missing in the document; for example a drD column "Material" is checked
            ' against the definition whose universal id name is "MATERIAL".
            If TsUserPropertyChange(docId, "DIRNC", strDirNc) Then
                bChanged = True
            End If

            If Not bChanged Then
                For Each c As DataColumn In drD.Table.Columns
                    Dim strName As String = c.ColumnName.ToUpper
                    Dim strValue As String = ""
                    strValue = clsMain.NZ(drD(c.ColumnName), "")

                    If TsUserPropertyChange(docId, strName, strValue) Then
                        bChanged = True
                        Exit For
                    End If
                Next c
            End If

            If Not bChanged Then
                For Each c As DataColumn In drM.Table.Columns
                    Dim strName As String = c.ColumnName.ToUpper
                    Dim strValue As String = ""
                    strValue = clsMain.NZ(drM(c.ColumnName), "")

                    If TsUserPropertyChange(docId, strName, strValue) Then
                        bChanged = True
                        Exit For
                    End If
                Next c
            End If

            ' When nothing differs, the document is left alone without starting a modification and
            ' False is returned.
            If Not bChanged Then Return bTsUserPropertiesSet

            ' All writes happen inside one modification, and this pass visits every key, creating
            ' missing parameters, so all differing values are written, not only the first one
            ' found above. If StartModification returns False, nothing is written and the result
            ' stays False.
            If TopSolidHost.Application.StartModification(My.Application.Info.AssemblyName & "_UserPropertiesSet", False) Then
                Try
                    TopSolidHost.Documents.EnsureIsDirty(docId)
                    If TsUserPropertySet(docId, "DIRNC", strDirNc) Then
                        bTsUserPropertiesSet = True
                    End If
                    For Each c As DataColumn In drD.Table.Columns
                        Dim strName As String = c.ColumnName.ToUpper
                        Dim strValue As String = ""

                        strValue = clsMain.NZ(drD(c.ColumnName), "")

                        If TsUserPropertySet(docId, strName, strValue) Then
                            bTsUserPropertiesSet = True
                        End If
                    Next c

                    For Each c As DataColumn In drM.Table.Columns
                        Dim strName As String = c.ColumnName.ToUpper
                        Dim strValue As String = ""

                        strValue = clsMain.NZ(drM(c.ColumnName), "")

                        If TsUserPropertySet(docId, strName, strValue) Then
                            bTsUserPropertiesSet = True
                        End If
                    Next c

                    ' Errors that TsParaSetValue recorded without throwing are turned into an
                    ' exception so the modification is ended without keeping its changes.
                    If _sbErr.Length > 0 Then
                        Throw New Exception("ERROR TsUserPropertiesSet")
                    End If

                    ' EndModification(True, True) keeps the changes; (False, False) drops the
                    ' modification when nothing was written.
                    If bTsUserPropertiesSet Then
                        TopSolidHost.Application.EndModification(True, True)
                    Else
                        TopSolidHost.Application.EndModification(False, False)
                    End If

                Catch ex As Exception
                    TopSolidHost.Application.EndModification(False, False)
                    bTsUserPropertiesSet = False
                    Throw
                End Try
            End If

        Catch ex As Exception
            ' The outer handler shows the error itself and returns False, so TsOpen, TsCheckin and
            ' TsConvert continue with their next step.
            If _sbErr.Length = 0 Then
                MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Else
                MsgBox(ex.Message & vbCrLf & _sbErr.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            End If

            bTsUserPropertiesSet = False
        End Try

        Return bTsUserPropertiesSet
    End Function

    ''' <summary>
    ''' Read-only check for one user property. It returns False when no definition document with the
    ''' universal id (CAMMAN.PRD, inName) exists, and True when the document has no parameter for
    ''' that definition yet. Otherwise it returns whether the stored value differs from sVal1 after
    ''' the same conversion TsParaSetValue uses for writing.
    ''' </summary>
    Private Function TsUserPropertyChange(ByRef docId As DocumentId, inName As String, sVal1 As String) As Boolean

        Dim bTsUserPropertyChange As Boolean = False

        Dim prdPdmObjId As PdmObjectId = TopSolidHost.Pdm.SearchDocumentByUniversalId(PdmObjectId.Empty, _DomainPrd, inName)
        If Not prdPdmObjId.IsEmpty Then
            Dim prdDocId As DocumentId = TopSolidHost.Documents.GetDocument(prdPdmObjId)
            If Not prdDocId.IsEmpty Then
                Dim paraElmId As ElementId = TopSolidHost.Parameters.SearchUserPropertyParameter(docId, prdDocId)

                If paraElmId.IsEmpty Then
                    bTsUserPropertyChange = True
                Else
                    Dim _sTsParaName As String = TopSolidHost.Elements.GetName(paraElmId)

                    Dim sParaTsType As ParameterType = TopSolidHost.Parameters().GetParameterType(paraElmId)

                    If TsParaSetValue(paraElmId, _sTsParaName, inName, sParaTsType, sVal1, False) Then
                        bTsUserPropertyChange = True
                    End If
                End If

            End If
        End If

        Return bTsUserPropertyChange
    End Function

    ''' <summary>
    ''' Writing counterpart of TsUserPropertyChange, called inside the modification of
    ''' TsUserPropertiesSet. It creates the user property parameter when missing and then sets
    ''' sVal1. Returns True only when a value was written; a definition that cannot be found leaves
    ''' the document alone and returns False.
    ''' </summary>
    Private Function TsUserPropertySet(ByRef docId As DocumentId, inName As String, sVal1 As String) As Boolean
        Dim bTsUserPropertySet As Boolean = False

        Dim prdPdmObjId As PdmObjectId = TopSolidHost.Pdm.SearchDocumentByUniversalId(PdmObjectId.Empty, _DomainPrd, inName)
        If Not prdPdmObjId.IsEmpty Then
            Dim prdDocId As DocumentId = TopSolidHost.Documents.GetDocument(prdPdmObjId)
            If Not prdDocId.IsEmpty Then
                Dim paraElmId As ElementId = TopSolidHost.Parameters.SearchUserPropertyParameter(docId, prdDocId)

                If paraElmId.IsEmpty Then
                    paraElmId = TopSolidHost.Parameters.CreateUserPropertyParameter(docId, prdDocId)
                End If
                Dim _sTsParaName As String = TopSolidHost.Elements.GetName(paraElmId)

                Dim sParaTsType As ParameterType = TopSolidHost.Parameters().GetParameterType(paraElmId)

                If TsParaSetValue(paraElmId, _sTsParaName, inName, sParaTsType, sVal1, True) Then
                    bTsUserPropertySet = True
                End If
            End If
        End If

        Return bTsUserPropertySet
    End Function

    ''' <summary>
    ''' Makes the document behind pdmObjId carry strName as its name and (strDomain, strName) as its
    ''' universal id. Returns True only when the name itself changed; a change to the universal id
    ''' alone is committed but returns False. An empty id, an unchanged document or a refused
    ''' StartModification returns False with nothing written. Example: a project document already
    ''' named "P1" whose universal id is in another domain gets only the id set, and the call
    ''' returns False.
    ''' </summary>
    Private Function NameAndUniversalIdSet(ByRef pdmObjId As PdmObjectId,
                                           strDomain As String,
                                           strName As String) As Boolean

        Dim bNameAndUniversalIdSet As Boolean

        bNameAndUniversalIdSet = False
        If pdmObjId.IsEmpty Then Return False

        Dim docId As DocumentId = TopSolidHost.Documents.GetDocument(pdmObjId)
        If docId.IsEmpty Then Return False

        Dim bNameChanged As Boolean = False
        Dim oldName As String = TopSolidHost.Documents.GetName(docId)
        If strName <> oldName Then
            bNameChanged = True
        End If

        Dim uniDomain As String = ""
        Dim uniName As String = ""
        Dim uniDomOrNamChanged As Boolean = False
        TopSolidHost.Documents.GetUniversalId(docId, uniDomain, uniName)
        ' Either part of the universal id differing triggers a rewrite of both parts.
        If strDomain <> uniDomain Or strName <> uniName Then
            uniDomOrNamChanged = True
        End If

        If Not bNameChanged And Not uniDomOrNamChanged Then
            'No change required
            Return bNameAndUniversalIdSet
        End If

        ' Name and universal id are written together in one modification, made dirty first so
        ' TopSolid treats the document as changed.
        If TopSolidHost.Application.StartModification(My.Application.Info.AssemblyName & "_NameAndUniversalIdSet", False) Then

            Try
                TopSolidHost.Documents.EnsureIsDirty(docId)

                If bNameChanged Then
                    TopSolidHost.Documents.SetName(docId, strName)
                    bNameAndUniversalIdSet = True
                End If

                If uniDomOrNamChanged Then
                    TopSolidHost.Documents.SetUniversalId(docId, strDomain, strName)
                End If

                If bNameChanged Or uniDomOrNamChanged Then
                    TopSolidHost.Application.EndModification(True, True)
                Else
                    TopSolidHost.Application.EndModification(False, False)
                End If
            Catch ex As Exception
                ' The failed modification is ended without keeping changes, the call's arguments
                ' and message are added to _sbErr, and the exception goes on to the caller.
                TopSolidHost.Application.EndModification(False, False)
                _sbErr.AppendLine(String.Format("NameAndUniversalIdSet({0}, {1}, {2})",
                                                  pdmObjId.ToString,
                                                  strDomain,
                                                  strName) & vbCrLf & ex.Message)
                Throw
            End Try
        End If

        Return bNameAndUniversalIdSet
    End Function

    ''' <summary>
    ''' Builds the table of export targets used by Export and dlgConvert: ExportIx is the index
    ''' passed to the TopSolid exporter, FileTypeName the exporter's type name, and FileExtension
    ''' one extension it writes.
    ''' </summary>
    Private Function GetExportDt() As DataTable
        Dim export_Dt As New DataTable("Out")

        export_Dt.Columns.Add("ExportIx", GetType(Integer))
        export_Dt.Columns.Add("FileTypeName", GetType(String))
        export_Dt.Columns.Add("FileExtension", GetType(String))

        ' The first four rows list formats that Export handles itself (viewer package and preview
        ' pictures); their ExportIx of 99 never reaches an exporter, because Export branches on
        ' these extensions before any table lookup.
        export_Dt.Rows.Add(New Object() {99, "TopSolid'Viewer", ".TopPkgViw"})
        export_Dt.Rows.Add(New Object() {99, "JPG", ".jpg"})
        export_Dt.Rows.Add(New Object() {99, "BMP", ".bmp"})
        export_Dt.Rows.Add(New Object() {99, "PNG", ".png"})

        Dim FileTypeName As String = ""
        Dim docExts() As String = {""}

        For i As Integer = 0 To TopSolidHost.Application.ExporterCount - 1
            TopSolidHost.Application.GetExporterFileType(i, FileTypeName, docExts)
            Try
                Select Case FileTypeName.ToLower
                    ' FBX and DSTV exporters are left out, and any exception while reading an
                    ' exporter drops only that exporter.
                    Case "FBX".ToLower, "DSTV".ToLower
                    Case Else
                        Dim options As List(Of KeyValue) = TopSolidHost.Application.GetExporterOptions(i)
                        For Each e As String In docExts
                            ' An exporter with several extensions yields one row per extension,
                            ' all with the same ExportIx.
                            export_Dt.Rows.Add(New Object() {i, FileTypeName, e})
                        Next
                End Select
            Catch ex As Exception
            End Try
        Next

        ' AcceptChanges leaves every row in the Unchanged state.
        export_Dt.AcceptChanges()

        Return export_Dt

    End Function

    ''' <summary>
    ''' Copies values from drD and drM into TopSolid parameters of a project or document, using the
    ''' PropsSet table of dsPropsSet to map parameter names to column names. A read-only pass first
    ''' looks for any differing value; only then are all mapped parameters written inside one
    ''' modification. Returns True when at least one value was written. Errors are shown here and
    ''' give False.
    ''' </summary>
    Private Function TsParaSet(ByRef pdmObjId As PdmObjectId,
                               ByRef drD As DataRow,
                               ByRef drM As DataRow,
                               dsPropsSet As clsDsPropsSet) As Boolean


        Dim bTsParaSet As Boolean = False

        ' Fresh error list for this call; the check after the write loop relies on it holding only
        ' errors from that loop and the read-only pass.
        _sbErr.Clear()
        Try
            If pdmObjId.IsEmpty Then Return False

            Dim docId As DocumentId = TopSolidHost.Documents.GetDocument(pdmObjId)
            If docId.IsEmpty Then Return False

            Dim _sTypeName As String = String.Empty
            ' Documents use the TsDocParaName column of PropsSet and all other object types use
            ' TsPrjParaName, so one PropsSet row can feed different parameters at each level.
            Dim iPdmProjectType As PdmObjectType = TopSolidHost.Pdm.GetType(pdmObjId, _sTypeName)

            Dim _strTsXParaName As String = "TsPrjParaName"
            If iPdmProjectType = PdmObjectType.Document Then
                _strTsXParaName = "TsDocParaName"
            End If

            Dim drs() As DataRow
            drs = dsPropsSet.Tables("PropsSet").Select(String.Format("NOT({0} Is Null) or NOT({0} = '')", _strTsXParaName))
            If drs.Count = 0 Then Return False

            '*** Build Dictionary TS-Name -> grid-name
            Dim sDicPropNameToFile_Parameter As New Dictionary(Of String, String)
            ' Example: a row with Name "Customer" and TsPrjParaName "$X" maps parameter "$X" to
            ' column "Customer"; a project parameter named "$X" then takes drD("Customer"), or
            ' drM("Customer") when drD has no such column.
            For Each dr As DataRow In drs
                Dim _sTsPara As String = CStr(MelneNor.Common.NZ(dr(_strTsXParaName), ""))
                Dim _sWndPara As String = CStr(MelneNor.Common.NZ(dr.Item("Name"), ""))

                ' When two rows name the same parameter, the later row's column wins.
                If sDicPropNameToFile_Parameter.ContainsKey(_sTsPara) Then 'this is a ts parameter name
                    sDicPropNameToFile_Parameter(_sTsPara) = _sWndPara
                Else
                    sDicPropNameToFile_Parameter.Add(_sTsPara, _sWndPara)
                End If
            Next dr

            '*** SET Ts parameter
            Dim bTsChanged As Boolean = False
            Dim lParsIds As List(Of ElementId) = TopSolidHost.Parameters.GetParameters(docId) 'es muss jedesmal neu eingelesen werden, while laufender schleife werden neue Paras gefunden.
            ' Only parameters whose name is a key of the map are considered; the read-only pass
            ' stops at the first one whose value would change.
            For Each iParElmId As ElementId In lParsIds
                Dim sTsParaName As String = TopSolidHost.Elements.GetName(iParElmId)

                Dim sParaTsType As ParameterType = TopSolidHost.Parameters().GetParameterType(iParElmId)

                If Not sDicPropNameToFile_Parameter.ContainsKey(sTsParaName) Then Continue For 'check gridCell name

                Dim _sColName As String = sDicPropNameToFile_Parameter(sTsParaName)
                ' drD is checked first, so a column present in both rows is always taken from drD.
                If drD.Table.Columns.Contains(_sColName) Then
                    Dim _sVal1 As String = CStr(MelneNor.Common.NZ(drD(_sColName), ""))

                    If Not TsParaSetValue(iParElmId, sTsParaName, _sColName, sParaTsType, _sVal1, False) Then Continue For
                    bTsChanged = True
                    Exit For
                ElseIf drM.Table.Columns.Contains(_sColName) Then
                    Dim _sVal1 As String = CStr(MelneNor.Common.NZ(drM(_sColName), ""))

                    bTsChanged = TsParaSetValue(iParElmId, sTsParaName, _sColName, sParaTsType, _sVal1, False)

                    If bTsChanged Then Exit For
                End If
            Next

            ' No differing value means no modification and a False result.
            If Not bTsChanged Then Return bTsParaSet

            ' If StartModification returns False, nothing is written and False is returned.
            If TopSolidHost.Application.StartModification(My.Application.Info.AssemblyName & "_TsParaSet", False) Then
                Try
                    TopSolidHost.Documents.EnsureIsDirty(docId)

                    lParsIds = TopSolidHost.Parameters.GetParameters(docId) 'es muss jedesmal neu eingelesen werden
                    For Each iParElmId As ElementId In lParsIds
                        Dim sTsParaName As String = TopSolidHost.Elements.GetName(iParElmId)

                        Dim sParaTsType As ParameterType = TopSolidHost.Parameters().GetParameterType(iParElmId)

                        If Not sDicPropNameToFile_Parameter.ContainsKey(sTsParaName) Then Continue For 'check gridCell name

                        Dim _sColName As String = sDicPropNameToFile_Parameter(sTsParaName)
                        ' The write pass visits every mapped parameter, so all differing values
                        ' are written, each once.
                        If drD.Table.Columns.Contains(_sColName) Then
                            Dim _sVal1 As String = CStr(MelneNor.Common.NZ(drD(_sColName), ""))

                            'SET Ts parameter
                            If TsParaSetValue(iParElmId, sTsParaName, _sColName, sParaTsType, _sVal1, True) Then
                                bTsParaSet = True
                            End If
                        ElseIf drM.Table.Columns.Contains(_sColName) Then
                            Dim _sVal1 As String = CStr(MelneNor.Common.NZ(drM(_sColName), ""))

                            'SET Ts parameter
                            If TsParaSetValue(iParElmId, sTsParaName, _sColName, sParaTsType, _sVal1, True) Then
                                bTsParaSet = True
                            End If
                        End If
                    Next

                    ' Errors recorded by TsParaSetValue during either pass are turned into an
                    ' exception, so the modification is ended without keeping its changes.
                    If _sbErr.Length > 0 Then
                        Throw New Exception("ERROR TsParaSet")
                    End If

                    If bTsParaSet Then
                        TopSolidHost.Application.EndModification(True, True)
                    Else
                        TopSolidHost.Application.EndModification(False, False)
                    End If

                Catch ex As Exception
                    TopSolidHost.Application.EndModification(False, False)
                    Throw
                End Try
            End If

        Catch ex As Exception
            ' The error is shown here and False returned, so the calling workflow continues with
            ' its next step.
            If _sbErr.Length = 0 Then
                MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Else
                MsgBox(ex.Message & vbCrLf & _sbErr.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            End If

            bTsParaSet = False
        End Try

        Return bTsParaSet
    End Function

    ''' <summary>
    ''' Converts sVal1 to the parameter's type, compares it with the stored value and, only when
    ''' bChangeValue is True, writes it. Returns whether the value differs, so one method serves
    ''' both as the dry run (False) and as the write (True). Types other than Boolean, DateTime,
    ''' Integer, Real and Text are never reported as changed. Exceptions are recorded in _sbErr and
    ''' give False.
    ''' </summary>
    Private Function TsParaSetValue(ByRef iParElmId As ElementId,
                                    sTsParaName As String,
                                    sColName As String,
                                    ByRef sTsParaType As ParameterType,
                                    sVal1 As String,
                                    bChangeValue As Boolean) As Boolean
        Try
            Dim bTsParaSetValue As Boolean = False

            If sTsParaType = ParameterType.Boolean Then
                Dim bNew As Boolean = False
                Dim bOld As Boolean = TopSolidHost.Parameters.GetBooleanValue(iParElmId)
                ' Text that Boolean.TryParse rejects, such as "1" or "yes", counts as False, so it
                ' only reports a change when the stored value is True.
                If Not Boolean.TryParse(sVal1, bNew) Then
                    bNew = False
                End If
                'change value ?
                If bNew <> bOld Then
                    If bChangeValue Then TopSolidHost.Parameters.SetBooleanValue(iParElmId, bNew)
                    bTsParaSetValue = True
                End If
            ElseIf sTsParaType = ParameterType.DateTime Then
                Dim tNew As Date = Now
                Dim tOld As Date = TopSolidHost.Parameters.GetDateTimeValue(iParElmId)
                ' Unparsable text is replaced by the current time, which nearly always differs
                ' from the stored value, so such a parameter is reported as changed on each call.
                If Not Date.TryParse(sVal1, tNew) Then
                    tNew = Now
                End If
                'change value ?
                If Date.Compare(tNew, tOld) <> 0 Then
                    If bChangeValue Then TopSolidHost.Parameters.SetDateTimeValue(iParElmId, tNew)
                    bTsParaSetValue = True
                End If
            ElseIf sTsParaType = ParameterType.Integer Then
                Dim iNew As Integer = 0
                Dim iOld As Integer = TopSolidHost.Parameters.GetIntegerValue(iParElmId)
                ' Unparsable text, such as "abc" or "1.5", counts as 0.
                If Not Integer.TryParse(sVal1, iNew) Then
                    iNew = 0
                End If
                'change value ?
                If iNew <> iOld Then
                    If bChangeValue Then TopSolidHost.Parameters.SetIntegerValue(iParElmId, iNew)
                    bTsParaSetValue = True
                End If
            ElseIf sTsParaType = ParameterType.Real Then
                Dim rNew As Double = 0
                Dim rOld As Double = TopSolidHost.Parameters.GetRealValue(iParElmId)
                ' Unparsable text counts as 0.0, and the comparison is an exact floating point
                ' comparison.
                If Not Double.TryParse(sVal1, rNew) Then
                    rNew = 0
                End If
                'change value ?
                If rNew <> rOld Then
                    If bChangeValue Then TopSolidHost.Parameters.SetRealValue(iParElmId, rNew)
                    bTsParaSetValue = True
                End If
            ElseIf sTsParaType = ParameterType.Text Then
                ' Line breaks are flattened before comparing: CR-LF pairs, then lone CRs, become
                ' single spaces, so "A" + CR-LF + "B" gives "A B".
                If sVal1.IndexOf(vbCrLf) > -1 Then
                    sVal1 = sVal1.Replace(vbCrLf, " ")
                End If
                If sVal1.IndexOf(vbCr) > -1 Then
                    sVal1 = sVal1.Replace(vbCr, " ")
                End If
                ' Values longer than 255 characters keep only the first 255, and the comparison
                ' uses the shortened text, so a 300-character value whose first 255 characters
                ' match the stored text is not a change.
                If sVal1.Length > 255 Then
                    sVal1 = sVal1.Substring(0, 255)
                End If

                Dim sOld As String = TopSolidHost.Parameters.GetTextValue(iParElmId)
                'change value ?
                If sVal1 <> sOld Then
                    If bChangeValue Then TopSolidHost.Parameters.SetTextValue(iParElmId, sVal1)
                    bTsParaSetValue = True
                End If
            End If

            Return bTsParaSetValue

        Catch ex As Exception
            ' The failure is recorded rather than thrown, so a loop over many parameters
            ' continues; TsParaSet and TsUserPropertiesSet throw after their write loops when
            ' _sbErr is not empty.
            _sbErr.AppendLine(String.Format("TsParaSetValue({0}, {1}, {2}, {3}, {4}, {5})",
                                              iParElmId.ToString,
                                              sTsParaName,
                                              sColName,
                                              sTsParaType.ToString,
                                              sVal1,
                                              bChangeValue) & vbCrLf & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the TsPrjPara and TsDocPara tables of ds with the parameters TopSolid gives a new
    ''' project and a new part document. It creates a temporary project and document, reads them,
    ''' and removes the project again. Each row holds the parameter name, its type name and its
    ''' friendly name. Only modifiable parameters whose name starts with "$" are kept.
    ''' </summary>
    Public Sub FillDsTsPara(ds As clsDsTsPara)

        Dim dtPrj As DataTable = ds.Tables("TsPrjPara")
        Dim dtDoc As DataTable = ds.Tables("TsDocPara")

        Dim PrjName As String = "CAMMAN_temporary_project_to_get_the_parameters"
        Dim strTsParaName As String = String.Empty
        Dim strTsParaType As String = String.Empty
        Dim strTsParaFriendlyName As String = String.Empty

        Dim sTsPrj As PdmObjectId
        Dim docPrjId As DocumentId
        Dim lstParaElmId As List(Of ElementId)

        ' The temporary project and document exist only for the duration of this method; nothing
        ' read from them is saved.
        sTsPrj = TopSolidHost.Pdm.CreateProject(PrjName, False)
        docPrjId = TopSolidHost.Documents.GetDocument(sTsPrj)
        lstParaElmId = TopSolidHost.Parameters.GetParameters(docPrjId)

        For Each iParElmId As ElementId In lstParaElmId
            strTsParaName = TopSolidHost.Elements.GetName(iParElmId)
            Dim paraType As ParameterType = TopSolidHost.Parameters.GetParameterType(iParElmId)
            strTsParaType = paraType.ToString
            strTsParaFriendlyName = TopSolidHost.Elements.GetFriendlyName(iParElmId)
            ' Row values must follow the table's column order: name, type name, friendly name.
            If TopSolidHost.Elements.IsModifiable(iParElmId) And strTsParaName.StartsWith("$") Then
                dtPrj.Rows.Add(New Object() {strTsParaName, strTsParaType, strTsParaFriendlyName})
            End If
        Next

        Dim sDoc As PdmObjectId
        Dim docDocId As DocumentId
        ' A blank .TopPrt document is the same kind CreateDocument makes without a template, so
        ' the document parameters listed here match what TsOpen creates.
        sDoc = TopSolidHost.Pdm.CreateDocument(sTsPrj, ".TopPrt", False)
        docDocId = TopSolidHost.Documents.GetDocument(sDoc)
        lstParaElmId = TopSolidHost.Parameters.GetParameters(docDocId)

        For Each iParElmId As ElementId In lstParaElmId
            strTsParaName = TopSolidHost.Elements.GetName(iParElmId)
            Dim paraType As ParameterType = TopSolidHost.Parameters.GetParameterType(iParElmId)
            strTsParaType = paraType.ToString

            strTsParaFriendlyName = TopSolidHost.Elements.GetFriendlyName(iParElmId)
            If TopSolidHost.Elements.IsModifiable(iParElmId) And strTsParaName.StartsWith("$") Then
                dtDoc.Rows.Add(New Object() {strTsParaName, strTsParaType, strTsParaFriendlyName})
            End If
        Next

        ' All three closes pass bSave False and bConfirm False, so nothing is saved and no prompt
        ' appears.
        TopSolidHost.Documents.Close(docDocId, False, False)           'DocID, bSave, bConfirm
        TopSolidHost.Documents.Close(docPrjId, False, False)
        TopSolidHost.Documents.Close(docDocId, False, False)
        TopSolidHost.Pdm.CloseProject(sTsPrj)

        Dim lstPdmObjId As New List(Of PdmObjectId)
        lstPdmObjId.Add(sTsPrj)
        ' Delete, check-in and purge together remove the temporary project from the PDM;
        ' ds.AcceptChanges then marks the new rows as unchanged.
        TopSolidHost.Pdm.DeleteSeveral(lstPdmObjId)
        TopSolidHost.Pdm.CheckInSeveral(lstPdmObjId, False)
        TopSolidHost.Pdm.PurgeSeveral(lstPdmObjId)
        ds.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Sets the TsUserPropExists column of each PropsSet row to whether a user property definition
    ''' document with the universal id (CAMMAN.PRD, row Name) exists and yields a DocumentId.
    ''' </summary>
    Public Sub TsUserPropsExists(ByRef ds As DataSet)
        For Each rw As DataRow In ds.Tables("PropsSet").Rows
            Dim _sUserPropName As String = CStr(rw.Item("Name"))
            Dim sDoc As PdmObjectId
            sDoc = TopSolidHost.Pdm.SearchDocumentByUniversalId(PdmObjectId.Empty, _DomainPrd, _sUserPropName)
            If Not sDoc.IsEmpty Then
                Dim docPropId As DocumentId = TopSolidHost.Documents.GetDocument(sDoc)
                rw.Item("TsUserPropExists") = docPropId.IsEmpty = False
            Else
                rw.Item("TsUserPropExists") = False
            End If
        Next

        ' AcceptChanges keeps these computed flags from showing up as pending edits of ds.
        ds.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Writes a text dump of each element in le1 and, recursively, of its constituents into sb.
    ''' Each element gets one line per property with its type and value. Then comes one line with
    ''' the element's type name, its parameter type and value, its constituent count and its
    ''' friendly name. t counts the nesting depth and sets the number of dashes at the start of each
    ''' line.
    ''' </summary>
    Public Sub GetPropertiesAndParametersOfList(le1 As List(Of ElementId), ByRef sb As System.Text.StringBuilder, t As Integer)

        ' t is passed by value, so each level adds one dash without affecting its caller; a first
        ' call with t = 0 prints one dash, its constituents two, theirs three.
        t = t + 1

        For Each e1 As ElementId In le1

            '*** PROPERTIES
            Dim lp1 = TopSolidHost.Elements.GetConstituents(e1)
            Dim lprop1 = TopSolidHost.Elements.GetProperties(e1)
            Dim sTsTyp As String = TopSolidHost.Elements.GetTypeFullName(e1)
            Dim sNam As String = TopSolidHost.Elements.GetFriendlyName(e1)
            For Each p1 As String In lprop1
                Dim _strVal As String = String.Empty

                Dim proType As PropertyType = TopSolidHost.Elements.GetPropertyType(e1, p1)
                If proType = PropertyType.Boolean Then
                    _strVal = TopSolidHost.Elements.GetPropertyBooleanValue(e1, p1).ToString

                ElseIf proType = PropertyType.DateTime Then
                    _strVal = TopSolidHost.Elements.GetPropertyDateTimeValue(e1, p1).ToString

                ElseIf proType = PropertyType.Integer Then
                    _strVal = TopSolidHost.Elements.GetPropertyIntegerValue(e1, p1).ToString

                ElseIf proType = PropertyType.Real Then
                    _strVal = TopSolidHost.Elements.GetPropertyRealValue(e1, p1).ToString

                ElseIf proType = PropertyType.Text Then
                    _strVal = TopSolidHost.Elements.GetPropertyTextValue(e1, p1).ToString

                Else
                    _strVal = "?"

                End If

                ' Line format: dashes, element id, "; ", property name, its type in brackets, " =
                ' " and the value, with "?" for property types not handled above.
                sb.AppendLine(New String("-"c, t) & e1.Id & "; " & p1 & "(" & proType.ToString & ") = " & _strVal)
            Next p1


            '*** PARAMETERS
            Dim _strParVal As String = String.Empty

            Dim t1 As ParameterType = TopSolidHost.Parameters.GetParameterType(e1)
            If t1 = ParameterType.Boolean Then
                _strParVal = TopSolidHost.Parameters.GetBooleanValue(e1).ToString

            ElseIf t1 = ParameterType.DateTime Then
                _strParVal = TopSolidHost.Parameters.GetDateTimeValue(e1).ToString

            ElseIf t1 = ParameterType.Integer Then
                _strParVal = TopSolidHost.Parameters.GetIntegerValue(e1).ToString

            ElseIf t1 = ParameterType.Real Then
                _strParVal = TopSolidHost.Parameters.GetRealValue(e1).ToString

            ElseIf t1 = ParameterType.Text Then
                If TopSolidHost.Parameters.GetTextValue(e1) IsNot Nothing Then
                    _strParVal = TopSolidHost.Parameters.GetTextValue(e1).ToString
                End If

            Else
                _strParVal = "?"

            End If

            ' The parameter value stays empty for a Text parameter without a value and is "?" for
            ' parameter types not handled above.
            sb.AppendLine(New String("-"c, t) & e1.Id & "; " & sTsTyp & "(" & t1.ToString & ") = " & _strParVal & "; Count: " & lp1.Count & "; " & sNam)

            Dim le11 = TopSolidHost.Elements.GetConstituents(e1)
            ' Recursion stops at elements that have no constituents.
            If le11.Count > 0 Then GetPropertiesAndParametersOfList(le11, sb, t)

        Next e1
    End Sub

    ''' <summary>
    ''' Creates, updates or removes the user property definition documents listed in
    ''' ds.Tables("PropsSet"), keeping them in a library project whose name starts with CAMMAN
    ''' (created as "CAMMAN UserProperties" when none exists). Each row with TsUserPropCreate set
    ''' gets a .TopPrd document named after its Caption and described and universal-id-stamped with
    ''' its Name, holding a parameter of the type given by Datatype. For rows without the flag, an
    ''' existing document is deleted. The user is asked to finish each new or changed definition in
    ''' TopSolid. The project is saved and checked in only when something changed.
    ''' </summary>
    Public Function TsUserPropsCreate(ByRef ds As DataSet) As Boolean

        Try
            If TsIsBusy() Then
                Return False
            End If

            _sbErr.Clear()

            Dim bChanged As Boolean = False

            Dim sPrj As PdmObjectId = Nothing
            Dim sPrjNam As String = "CAMMAN UserProperties"
            Dim Name1 As String = String.Empty
            ' The first library project whose name starts with CAMMAN, ignoring case, is used, and
            ' its actual name replaces the default name in messages.
            For Each prjId In TopSolidHost.Pdm.GetProjects(False, True)
                Name1 = TopSolidHost.Pdm.GetName(prjId)
                If Name1.StartsWith(_DomainPar, StringComparison.CurrentCultureIgnoreCase) Then
                    sPrj = prjId
                    sPrjNam = Name1
                    Exit For
                End If
            Next

            If sPrj.IsEmpty Then
                sPrj = TopSolidHost.Pdm.CreateProject(sPrjNam, True)
                bChanged = True
            End If

            Dim iprjState As PdmObjectState = TopSolidHost.Pdm.GetState(sPrj)
            ' Same state rule as in TsOpen: only CheckedIn, Unknown and Discarded let the method
            ' continue.
            If iprjState <> PdmObjectState.CheckedIn AndAlso
            iprjState <> PdmObjectState.Unknown AndAlso
            iprjState <> PdmObjectState.Discarded Then
                MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_PrjPdmObjectState", "Das Projekt: {0} hat den Status: {1}! Aktion Öffnen abbrechen!",
                                            sPrjNam, iprjState.ToString), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                Return False
            End If

            TopSolidHost.Pdm.OpenProject(sPrj)
            TsAppActivate()

            Dim sToDeleteLId As New List(Of PdmObjectId)

            For Each rw In ds.Tables("PropsSet").Rows
                Dim bTsUserPropCreate As Boolean = CBool(rw.Item("TsUserPropCreate"))
                Dim _sUserPropName As String = CStr(rw.Item("Name"))
                Dim _sTsParaName As String = CStr(rw.Item("Caption"))
                Dim _sDataType As String = CStr(rw.Item("Datatype"))             'Boolean, Integer, Double, String, (DateTime)

                ' The definition document is found by its universal id (CAMMAN.PRD, Name) anywhere
                ' in the PDM, or failing that by its Caption among the library project's
                ' documents, taking the first match.
                Dim sDoc As PdmObjectId = TopSolidHost.Pdm.SearchDocumentByUniversalId(PdmObjectId.Empty, _DomainPrd, _sUserPropName)
                If sDoc.IsEmpty Then
                    Dim l1 As List(Of PdmObjectId) = TopSolidHost.Pdm.SearchDocumentByName(sPrj, _sTsParaName)
                    If l1.Count > 0 Then sDoc = l1(0)
                End If

                If bTsUserPropCreate Then
                    If sDoc.IsEmpty Then
                        'Create a document
                        sDoc = TopSolidHost.Pdm.CreateDocument(sPrj, ".TopPrd", False)
                    End If

                    Dim docDocId01 As DocumentId = TopSolidHost.Documents.GetDocument(sDoc)

                    '*** set name
                    Dim docName As String = TopSolidHost.Pdm.GetName(sDoc)
                    ' Name and description are set at PDM level outside any modification and count
                    ' as changes for the final save and check-in.
                    If docName <> _sTsParaName Then
                        TopSolidHost.Pdm.SetName(sDoc, _sTsParaName)
                        bChanged = True
                    End If

                    '*** set description
                    If TopSolidHost.Pdm.GetDescription(sDoc) <> _sUserPropName Then
                        TopSolidHost.Pdm.SetDescription(sDoc, _sUserPropName)
                        bChanged = True
                    End If

                    docDocId01 = TopSolidHost.Documents.GetDocument(sDoc)

                    Dim bModParaAddOn As Boolean = False

                    Dim bModUserPropsAddOn As Boolean = False

                    ' The parameter is looked up by element name equal to Name; the checks below
                    ' only decide whether a modification is needed and write nothing.
                    Dim paraElmId As ElementId = TopSolidHost.Elements.SearchByName(docDocId01, _sUserPropName)

                    Dim _sUniDomain As String = String.Empty
                    If paraElmId.IsEmpty Then
                        bModUserPropsAddOn = True
                    Else
                        ' GetUniversalId reuses docName to receive the universal id name, so from
                        ' here on docName no longer holds the PDM name.
                        TopSolidHost.Documents.GetUniversalId(docDocId01, _sUniDomain, docName)

                        If _sUniDomain <> _DomainPrd Or docName <> _sUserPropName Then
                            bModUserPropsAddOn = True
                        End If

                        Dim _sElmTsName As String = TopSolidHost.Elements.GetName(paraElmId)
                        If _sElmTsName <> _sUserPropName Then
                            bModUserPropsAddOn = True
                        End If

                        If TopSolidHost.Elements.GetDescription(paraElmId) <> _sUserPropName Then
                            bModUserPropsAddOn = True
                        End If

                        Dim lPrjParaElmIds01 As List(Of ElementId) = TopSolidHost.Parameters.GetParameters(docDocId01) 'es muss jedesmal neu eingelesen werden
                        For Each iPrjParaElmId01 As ElementId In lPrjParaElmIds01
                            Dim _sTsName As String = TopSolidHost.Elements.GetName(iPrjParaElmId01)

                            Dim sParaTsType As ParameterType = TopSolidHost.Parameters().GetParameterType(iPrjParaElmId01)

                            ' The document's Domain parameter must hold CAMMAN; any other value
                            ' also triggers the modification.
                            If _sTsName = "$TopSolid.Kernel.TX.Properties.Domain" Then
                                Dim _sPropVal As String = CStr(MelneNor.Common.NZ(TopSolidHost.Parameters.GetTextValue(iPrjParaElmId01), ""))
                                If _sPropVal <> _DomainPar Then
                                    bModUserPropsAddOn = True
                                End If
                            End If
                        Next
                    End If

                    If bModUserPropsAddOn Then
                        If TopSolidHost.Application.StartModification(My.Application.Info.AssemblyName & "_CreateParameter", False) Then
                            Try
                                TopSolidHost.Documents.EnsureIsDirty(docDocId01)

                                TopSolidHost.Documents.GetUniversalId(docDocId01, _sUniDomain, docName)

                                If _sUniDomain <> _DomainPrd Or docName <> _sUserPropName Then
                                    TopSolidHost.Documents.SetUniversalId(docDocId01, _DomainPrd, _sUserPropName)
                                    bModParaAddOn = True
                                End If

                                If paraElmId.IsEmpty Then
                                    ' Datatype picks the parameter type by prefix, ignoring case:
                                    ' Boolean, DateTime, Int (e.g. Integer or Int32) or Double;
                                    ' anything else, such as String, becomes a text parameter.
                                    ' Initial values are False, the current time, 0, 0.0 with an
                                    ' undefined unit, and empty text.
                                    If _sDataType.StartsWith("Boolean", StringComparison.CurrentCultureIgnoreCase) Then
                                        paraElmId = TopSolidHost.Parameters.CreateBooleanParameter(docDocId01, False)

                                    ElseIf _sDataType.StartsWith("DateTime", StringComparison.CurrentCultureIgnoreCase) Then
                                        paraElmId = TopSolidHost.Parameters.CreateDateTimeParameter(docDocId01, Now)

                                    ElseIf _sDataType.StartsWith("Int", StringComparison.CurrentCultureIgnoreCase) Then
                                        paraElmId = TopSolidHost.Parameters.CreateIntegerParameter(docDocId01, 0)

                                    ElseIf _sDataType.StartsWith("Double", StringComparison.CurrentCultureIgnoreCase) Then
                                        paraElmId = TopSolidHost.Parameters.CreateRealParameter(docDocId01, UnitType.Undefined, 0.00)
                                    Else
                                        paraElmId = TopSolidHost.Parameters.CreateTextParameter(docDocId01, String.Empty)
                                    End If
                                    bModParaAddOn = True
                                End If

                                ' A freshly created parameter gets Name as its element name and
                                ' description here, the same as an existing one whose name or
                                ' description differs.
                                Dim _sElmTsName As String = TopSolidHost.Elements.GetName(paraElmId)
                                If _sElmTsName <> _sUserPropName Then
                                    TopSolidHost.Elements.SetName(paraElmId, _sUserPropName)
                                    bModParaAddOn = True
                                End If

                                If TopSolidHost.Elements.GetDescription(paraElmId) <> _sUserPropName Then
                                    TopSolidHost.Elements.SetDescription(paraElmId, _sUserPropName)
                                    bModParaAddOn = True
                                End If

                                Dim lPrjParaElmIds01 As List(Of ElementId) = TopSolidHost.Parameters.GetParameters(docDocId01) 'es muss jedesmal neu eingelesen werden
                                For Each iPrjParaElmId01 As ElementId In lPrjParaElmIds01
                                    Dim _sTsName As String = TopSolidHost.Elements.GetName(iPrjParaElmId01)

                                    Dim sParaTsType As ParameterType = TopSolidHost.Parameters().GetParameterType(iPrjParaElmId01)

                                    If _sTsName = "$TopSolid.Kernel.TX.Properties.Domain" Then
                                        Dim _sPropVal As String = CStr(MelneNor.Common.NZ(TopSolidHost.Parameters.GetTextValue(iPrjParaElmId01), ""))
                                        If _sPropVal <> _DomainPar Then
                                            TopSolidHost.Parameters.SetTextValue(iPrjParaElmId01, _DomainPar)
                                            bModParaAddOn = True
                                        End If
                                    End If
                                Next

                                ' Commits only when something was actually written; otherwise the
                                ' modification is dropped.
                                If bModParaAddOn Then
                                    TopSolidHost.Application.EndModification(True, True)
                                Else
                                    TopSolidHost.Application.EndModification(False, False)
                                End If
                            Catch ex As Exception
                                TopSolidHost.Application.EndModification(False, False)
                                ' Row details go to _sbErr before rethrowing, so the final message
                                ' names the row that failed.
                                _sbErr.AppendLine(String.Format(" - {0}, {1}, {2}", _sUserPropName, _sTsParaName, _sDataType))
                                Throw
                            End Try
                        End If
                    End If

                    ' For a changed definition the document is opened, Name put on the clipboard
                    ' and TopSolid brought to the front. The modal message then waits until the
                    ' user has entered the parameter, after which the document is saved and closed
                    ' with confirmation.
                    If bModParaAddOn Then
                        'Open a document
                        TopSolidHost.Documents.Open(docDocId01)

                        Clipboard.SetText(_sUserPropName)
                        TsAppActivate()

                        MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_DocumentIdPropertyParameterCreate", "Bitte geben Sie den Parameter: {0} in TopSolid ein!",
                                                    _sUserPropName), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)

                        TopSolidHost.Documents.Save(docDocId01)
                        TopSolidHost.Documents.Close(docDocId01, False, True)
                        bChanged = True
                    Else
                        ' Unchanged definitions are closed without saving or prompting.
                        TopSolidHost.Documents.Close(docDocId01, False, False)
                    End If

                ElseIf sDoc.IsEmpty = False Then
                    ' Rows whose TsUserPropCreate flag is off and whose definition document exists
                    ' are collected here and removed after the loop.
                    sToDeleteLId.Add(sDoc)
                    bChanged = True
                End If
            Next

            ' Collected documents are removed with delete, check-in and purge, and then the
            ' project is saved and checked in; with no change, the project is left as it is.
            If bChanged Then
                If sToDeleteLId.Count > 0 Then
                    TopSolidHost.Pdm.DeleteSeveral(sToDeleteLId)
                    TopSolidHost.Pdm.CheckInSeveral(sToDeleteLId, False)
                    TopSolidHost.Pdm.PurgeSeveral(sToDeleteLId)
                End If
                TopSolidHost.Pdm.Save(sPrj, True)
                TopSolidHost.Pdm.CheckIn(sPrj, True)
            End If

            Return True

        Catch ex As Exception
            If _sbErr.Length = 0 Then
                MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Else
                MsgBox(ex.Message & vbCrLf & _sbErr.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves a project into the project folder path sFlds, such as "Jobs\Mill", below the working
    ''' projects root; an empty path leaves the project in place.
    ''' </summary>
    Private Sub PdmMoveProject(iPrjId As PdmObjectId,
                             sFlds As String)

        If sFlds.Length = 0 Then Exit Sub

        'target folder
        Dim iPrjFldId As PdmProjectFolderId = GetPdmPrjFldId(sFlds)
        If iPrjFldId.IsEmpty Then Exit Sub

        TopSolidHost.Pdm.MoveProject(iPrjId, iPrjFldId)
    End Sub

    ''' <summary>
    ''' Resolves a backslash-separated folder path one segment at a time, each below the previous
    ''' one, starting at the working projects root, and creates missing folders. Example:
    ''' "Jobs\Mill" finds or creates "Jobs" under the root, then "Mill" inside "Jobs", and returns
    ''' the id of "Mill".
    ''' </summary>
    Private Function GetPdmPrjFldId(sFlds As String) As PdmProjectFolderId

        Dim iPrjFldId As PdmProjectFolderId = PdmProjectFolderId.Empty

        If sFlds.Length = 0 Then Return iPrjFldId

        ' Each segment's result becomes the parent for the next, so the order of segments is the
        ' nesting order.
        Dim aFld() As String = sFlds.Split("\"c)

        For Each sFld As String In aFld
            iPrjFldId = GetPdmPrjFldIdSub(iPrjFldId, sFld)
        Next

        Return iPrjFldId
    End Function

    ''' <summary>
    ''' Returns the direct subfolder of iFldId named sFld, compared ignoring case, or creates it
    ''' when none matches; an empty iFldId stands for the working projects root.
    ''' </summary>
    Private Function GetPdmPrjFldIdSub(iFldId As PdmProjectFolderId,
                                     sFld As String) As PdmProjectFolderId

        If iFldId.IsEmpty Then iFldId = TopSolidHost.Pdm.WorkingProjectsRootFolder

        Dim pdmProjectFolderIds As New List(Of PdmProjectFolderId)
        Dim pdmObjectIds As New List(Of PdmObjectId)

        TopSolidHost.Pdm.GetProjectFolderConstituents(iFldId, pdmProjectFolderIds, pdmObjectIds)
        For Each fldId In pdmProjectFolderIds
            If TopSolidHost.Pdm.GetProjectFolderName(fldId).ToLower = sFld.ToLower Then
                Return fldId
            End If
        Next

        Return TopSolidHost.Pdm.CreateProjectFolder(iFldId, sFld)
    End Function

    ''' <summary>
    ''' Starts a TopSolid journal at the path from clsGlobal.TopAJFile, deleting an older file there
    ''' first. The path is handed over without its extension, so D:\Logs\ts.log becomes D:\Logs\ts.
    ''' </summary>
    Public Sub StartJournaling()
        Dim strFile As String = clsGlobal.TopAJFile()
        If System.IO.File.Exists(strFile) Then
            Dim errOccured As Boolean = False
            EvteVik.EvteVik.FileDelete(strFile, errOccured)
        End If
        Dim strName As String = System.IO.Path.GetFileNameWithoutExtension(strFile)
        Dim pathName As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(strFile), strName)
        TopSolidHost.Application.StartJournaling(pathName)
    End Sub

    ''' <summary>
    ''' Ends the journal started by StartJournaling.
    ''' </summary>
    Public Sub EndJournaling()
        TopSolidHost.Application.EndJournaling()
    End Sub

    ''' <summary>
    ''' Returns an empty table with the template columns that FillTpl fills and the template dialogs
    ''' read. Id is the primary key, so every row added needs a unique Id, and Typ holds a
    ''' PdmObjectType as an Integer.
    ''' </summary>
    Public Function GetTpl() As DataTable
        Dim dt As New DataTable

        Dim dtNew As DataTable = dt
        dtNew.Columns.Add("Id", GetType(Integer))
        dtNew.Columns.Add("Tpl")
        dtNew.Columns.Add("TplNam")
        dtNew.Columns.Add("Prj")
        dtNew.Columns.Add("PrjNam")
        dtNew.Columns.Add("Key")
        dtNew.Columns.Add("Doc")
        dtNew.Columns.Add("DocNam")
        dtNew.Columns.Add("DocExt")
        dtNew.Columns.Add("Typ", GetType(Integer))
        dtNew.Columns.Add("TypNam")
        dtNew.PrimaryKey = New DataColumn() {dtNew.Columns("Id")}
        dtNew = Nothing

        Return dt
    End Function


    ''' <summary>
    ''' Replaces the rows of dt with every template TopSolid reports: the documents in the two
    ''' document template roots and, from the two project template folders, each template project
    ''' plus the document templates it holds. Tpl and TplNam record which root a row came from.
    ''' </summary>
    Public Sub FillTpl(ByRef dt As DataTable)

        dt.Rows.Clear()

        Dim pUserP As New PdmObjectId
        Dim pCompP As New PdmObjectId
        Dim pCompT As New PdmObjectId
        Dim pDefaultT As New PdmObjectId

        ' The four root ids come back through ByRef arguments, and a root that is empty is
        ' skipped.
        TopSolidHost.Pdm.GetTemplates(pUserP, pCompP, pCompT, pDefaultT)

        ' Id is shared ByRef through every fill call, so numbering runs 1, 2, 3 and on across all
        ' roots and recursion levels, which the primary key on Id requires.
        Dim Id As Integer = 0
        Dim Tpl As String = String.Empty
        Dim TplNam As String = String.Empty
        Dim Prj As String = String.Empty
        Dim PrjNam As String = String.Empty
        Dim Key As String = String.Empty

        If pUserP.IsEmpty = False Then
            Tpl = pUserP.Id
            TplNam = "UserDocumentTemplates"
            PrjNam = String.Empty
            Prj = String.Empty
            Key = String.Empty
            FillDicTplDocs(pUserP, Id, Tpl, TplNam, Prj, PrjNam, Key, dt)
        End If

        If pCompP.IsEmpty = False Then
            Tpl = pCompP.Id
            TplNam = "CompanyDocumentTemplates"
            PrjNam = String.Empty
            Prj = String.Empty
            Key = String.Empty
            FillDicTplDocs(pCompP, Id, Tpl, TplNam, Prj, PrjNam, Key, dt)
        End If

        If pCompT.IsEmpty = False Then
            Tpl = pCompT.Id
            TplNam = "UserProjectTemplates"
            PrjNam = String.Empty
            Prj = String.Empty
            Key = String.Empty
            ' Project template roots are folders, so the object id string is reused to build a
            ' PdmProjectFolderId.
            Dim pfId As New PdmProjectFolderId(pCompT.Id)
            FillDicTplPrjs(pfId, Id, Tpl, TplNam, Prj, PrjNam, Key, dt)
        End If

        If pDefaultT.IsEmpty = False Then
            Tpl = pDefaultT.Id
            TplNam = "CompanyProjectTemplates"
            PrjNam = String.Empty
            Prj = String.Empty
            Key = String.Empty
            Dim pfId As New PdmProjectFolderId(pDefaultT.Id)
            FillDicTplPrjs(pfId, Id, Tpl, TplNam, Prj, PrjNam, Key, dt)
        End If

    End Sub

    ''' <summary>
    ''' Adds a row for each project-level object in folder pfId1 and recurses into its subfolders,
    ''' with Key holding the folder path joined by backslashes. For a template project, its document
    ''' template folders are added too, with Prj and PrjNam set so GetTplDoc can tie document
    ''' templates to the chosen project template. Example: a project "Mill" in root folder
    ''' "Templates" gets Key "Templates", and its document templates get Keys starting with
    ''' "Templates\Mill\".
    ''' </summary>
    Private Sub FillDicTplPrjs(pfId1 As PdmProjectFolderId,
                               ByRef Id As Integer,
                               Tpl As String,
                               TplNam As String,
                               Prj As String,
                               PrjNam As String,
                               Key As String,
                               ByRef dt As DataTable)

        Dim pdmProjectFolderIds As New List(Of PdmProjectFolderId)
        Dim pdmProjectIds As New List(Of PdmObjectId)
        Dim Doc As String = String.Empty
        Dim DocNam As String = String.Empty
        Dim DocExt As String = String.Empty
        Dim Typ As PdmObjectType = Nothing
        Dim TypNam As String = String.Empty

        TopSolidHost.Pdm.GetProjectFolderConstituents(pfId1, pdmProjectFolderIds, pdmProjectIds)

        If Key.Length = 0 Then
            Key = TopSolidHost.Pdm.GetProjectFolderName(pfId1)
        Else
            Key = Key & "\" & TopSolidHost.Pdm.GetProjectFolderName(pfId1)
        End If

        For Each pro As PdmObjectId In pdmProjectIds
            Id = Id + 1
            Prj = pro.Id
            PrjNam = TopSolidHost.Pdm.GetName(pro)
            Typ = TopSolidHost.Pdm.GetType(pro, DocExt)
            TypNam = Typ.ToString
            ' Project rows leave Doc and DocNam empty; DocExt is filled by GetType through its
            ' second argument.
            dt.Rows.Add(New Object() {Id, Tpl, TplNam, Prj, PrjNam, Key, Doc, DocNam, DocExt, Typ, TypNam})

            If Typ = PdmObjectType.Project Then
                Dim pPrdsPdmObjId01 As PdmObjectId = Nothing
                Dim pUserPrdsPdmObjId01 As PdmObjectId = Nothing
                TopSolidHost.Pdm.GetProjectTemplates(pro, pPrdsPdmObjId01, pUserPrdsPdmObjId01)
                Dim _key As String = Key & "\" & PrjNam
                FillDicTplDocs(pPrdsPdmObjId01, Id, Tpl, TplNam, Prj, PrjNam, _key, dt)
                FillDicTplDocs(pUserPrdsPdmObjId01, Id, Tpl, TplNam, Prj, PrjNam, _key, dt)
            End If
        Next

        ' Key is passed by value, so each subfolder extends the parent's path without changing it
        ' for the siblings.
        For Each pfId2 As PdmProjectFolderId In pdmProjectFolderIds
            FillDicTplPrjs(pfId2, Id, Tpl, TplNam, Prj, PrjNam, Key, dt)
        Next

    End Sub

    ''' <summary>
    ''' Adds a row for each object in the PDM folder or project pfId1 and recurses into its
    ''' subfolders, extending Key by each folder's name. Doc, DocNam, DocExt and Typ describe the
    ''' object, while Prj and PrjNam are passed through unchanged from the caller.
    ''' </summary>
    Private Sub FillDicTplDocs(pfId1 As PdmObjectId,
                               ByRef Id As Integer,
                               Tpl As String,
                               TplNam As String,
                               Prj As String,
                               PrjNam As String,
                               Key As String,
                               ByRef dt As DataTable)

        Dim pdmProjectFolderIds As New List(Of PdmObjectId)
        Dim pdmProjectIds As New List(Of PdmObjectId)
        Dim Doc As String = String.Empty
        Dim DocNam As String = String.Empty
        Dim DocExt As String = String.Empty
        Dim Typ As PdmObjectType = Nothing
        Dim TypNam As String = String.Empty

        If Key.Length = 0 Then
            Key = TopSolidHost.Pdm.GetName(pfId1)
        Else
            Key = Key & "\" & TopSolidHost.Pdm.GetName(pfId1)
        End If

        TopSolidHost.Pdm.GetConstituents(pfId1, pdmProjectFolderIds, pdmProjectIds)

        For Each pro As PdmObjectId In pdmProjectIds
            Id = Id + 1
            Doc = pro.Id
            DocNam = TopSolidHost.Pdm.GetName(pro)
            Typ = TopSolidHost.Pdm.GetType(pro, DocExt)
            TypNam = Typ.ToString
            dt.Rows.Add(New Object() {Id, Tpl, TplNam, Prj, PrjNam, Key, Doc, DocNam, DocExt, Typ, TypNam})
        Next

        For Each pfId2 As PdmObjectId In pdmProjectFolderIds
            FillDicTplDocs(pfId2, Id, Tpl, TplNam, Prj, PrjNam, Key, dt)
        Next

    End Sub

    ''' <summary>
    ''' Lets the user pick a project template when tplDt holds at least one project row. OK stores
    ''' the choice in tplPrj and returns True; Cancel returns False, which makes the caller abort.
    ''' With no project templates it returns True and leaves tplPrj alone, so a blank project is
    ''' created.
    ''' </summary>
    Private Function GetTplPrj(prjName As String, ByRef tplDt As DataTable, ByRef tplPrj As String) As Boolean
        Try
            If tplDt.Select(String.Format("Typ = {0}", CInt(PdmObjectType.Project))).Count > 0 Then
                Dim dlg As New dlgTplPrj
                dlg.pPrjName = prjName
                dlg.pDt = tplDt
                If dlg.ShowDialog() = DialogResult.OK Then
                    tplPrj = dlg.pPrj
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lets the user pick a part document template when one exists that is not tied to any project
    ''' template or, when tplPrj is set, belongs to that project template. The dialog receives the
    ''' full table and tplPrj for its own filtering. Return values follow the same rule as in
    ''' GetTplPrj.
    ''' </summary>
    Private Function GetTplDoc(ByRef tplDt As DataTable, tplPrj As String, ByRef tplDoc As String) As Boolean

        Try
            Dim dr() As DataRow = Nothing
            If tplPrj Is Nothing Then
                dr = tplDt.Select(String.Format("Typ = {0} AND DocExt = '{1}' AND Prj = '{2}'", CInt(PdmObjectType.Document), ".TopPrt", ""))
            Else
                ' Example: with tplPrj "123" the filter keeps .TopPrt document rows whose Prj is
                ' empty, as FillTpl sets for the document template roots, or "123".
                dr = tplDt.Select(String.Format("Typ = {0} AND DocExt = '{1}' AND(Prj = '{2}' OR Prj = '{3}')", CInt(PdmObjectType.Document), ".TopPrt", "", tplPrj))
            End If

            If dr.Count > 0 Then
                Dim dlg As New dlgTplDoc
                dlg.pDt = tplDt
                dlg.pPrj = tplPrj
                If dlg.ShowDialog() = DialogResult.OK Then
                    tplDoc = dlg.pDoc
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Brings the TopSolid window to the front and restores it when minimised. A failing
    ''' AppActivate on TopSolid's process id is ignored, while errors from the host calls go on to
    ''' the caller.
    ''' </summary>
    Private Sub TsAppActivate()
        Try
            Try
                AppActivate(TopSolidHost.Application.ProcessId)
            Catch ex As Exception
            End Try
            TopSolidHost.Application.BringToFrontWindow()
            If TopSolidHost.Application.IsWindowMinimized Then
                TopSolidHost.Application.RestoreWindow()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True and shows the command's name when TopSolid reports an active command. TsOpen,
    ''' TsCheckin, TsConvert and TsUserPropsCreate call this first and stop when it returns True.
    ''' </summary>
    Public Function TsIsBusy() As Boolean
        Try
            Dim sCmdName As String = TopSolidHost.Application.ActiveCommandName
            ' A Nothing or empty command name both mean TopSolid is idle.
            If sCmdName IsNot Nothing AndAlso sCmdName.Length > 0 Then
                MyMsgBox.Show(clsGlobal.RmI.GetString("msg_Ts_IsBusy", "Der Befehl: '{0}' ist in TopSolid aktiv! Bitte beenden Sie den Befehl und versuchen Sie es erneut!",
                                            sCmdName),
                              MsgBoxStyle.Information Or MsgBoxStyle.SystemModal)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
