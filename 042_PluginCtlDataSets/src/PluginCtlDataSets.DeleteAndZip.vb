' Lets a user control delete NC data records after archiving their files, zip selected files into
' numbered version folders, and decorate grid rows with file-type icons. It also opens the
' duplicate and bulk-edit dialogs and refreshes drag and toolbar state from grid events.
' DeleteFromDbAction walks the given keys and finds each NcData row in the dataset. It reads the
' connection data from the row's parent Item row and reuses one configured exchange object while
' the connection string stays the same. It then exports the file and deletes the row. The bitmap
' cache _dicBmp is filled by both grids' row handlers and is handed to the zip and duplicate
' dialogs.
Imports System.ComponentModel

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Imports PluginIface
Imports PluginIface.PluginCtlIface

Imports SolmeFen

Imports BrariTro
Imports JalleLia

Partial Public Class PluginCtlDataSets
    Inherits System.Windows.Forms.UserControl

#Region "Declaration"

#End Region

#Region "Db"
    Private Function DeleteFromDbAction(ByVal objMyTask As SolmeFen.MyTask, ByVal lKey As List(Of Keys), ds As DataSet) As Boolean
        Dim strFilenamePath As String
        Dim strInZipFileName As String

        Dim drD As DataRow
        Dim drF As DataRow
        Dim dataSource As String
        Dim dataProvider As String
        Dim conString As String

        Dim objDex As JalleLia.IClsDataExchange

        '##################################################################################################
        'Zip begin

        strInZipFileName = Date.Now.ToString("yyyyMMddHHmmssfff")

        Dim RecycleDir As String = EvteVik.EvteVik.RecycleBinDirInitialize(CStr(clsGlobal.CamSettings("RecycleBinDir", "")))

        ' Task.CurrentId is Nothing outside a running Task, so reading Value throws there; this
        ' method must run inside a Task.
        Dim i_threadId As Integer = Task.CurrentId.Value

        Dim progressChangedEventArgs As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            ' The task object is indexed by the current task id to get that task's progress
            ' record; ProgressMax is the key count, so the counter reaches it on the last key.
            progressChangedEventArgs = objMyTask(i_threadId)
            progressChangedEventArgs.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
            progressChangedEventArgs.ProgressText = clsGlobal.AssemblyResourceManager.GetString("msg_Delete", "Datensätze löschen")
            progressChangedEventArgs.ProgressValue = 0
            progressChangedEventArgs.ProgressMax = lKey.Count
        End If

        drD = Nothing
        objDex = Nothing
        strFilenamePath = String.Empty
        dataSource = String.Empty
        dataProvider = String.Empty
        conString = String.Empty
        Try
            For Each key As Keys In lKey
                If progressChangedEventArgs IsNot Nothing Then
                    'update unabhängig
                    progressChangedEventArgs.ProgressValue += 1
                End If

                'Filename ermitteln aus dataset
                drD = ds.Tables("NcData").Rows.Find(New Object() {key.Key, key.Filename})
                ' Find uses the composite primary key {Key, Filename}; if no row matches, drD is
                ' Nothing and this line throws, which the Catch below rethrows.
                strFilenamePath = drD("Filename").ToString 'Path der zu löschenden Datei
                drF = drD.GetParentRow("FK_NcData_Item")

                drD.GetParentRow("FK_NcData_Machine")
                dataSource = drF("DataSource").ToString
                dataProvider = drF("DataProvider").ToString
                ' DataSource, DataProvider and ConnectionString come from the parent Item row, not
                ' the NcData row.
                conString = drF("ConnectionString").ToString

                '######################################################
                'Datenobjekt instanzieren
                'bei neuer Domain auch neu instanzieren
                If objDex Is Nothing OrElse objDex.DbDcSrc.CnnStr <> conString Then
                    ' Runs for the first key and whenever the connection string differs from the
                    ' current source, so consecutive keys from one source share a single
                    ' configured exchange object; DbDcSrcInit must follow the source assignment
                    ' before any export.
                    objDex = _pluginParent.ObjDataExchange
                    With objDex
                        .bolNstRelDel = True 'kein neten_relog bei del -> 20240610
                        .DbDcSrc = New BrariTroCls(dataSource, dataProvider, conString) 'Darf nur einmal je Source instanziert kanne werden
                        .DbDcSrcInit()
                        ' An empty recycle directory sends output to the system temp folder; the
                        ' same empty check below also picks ExportToRecycleBin instead of
                        ' ExportToZip.
                        If RecycleDir.Length = 0 Then .strDstDir = IO.Path.GetTempPath Else .strDstDir = RecycleDir

                        ' All export and rename modes are set here, once per source, before the
                        ' first export through this object.
                        .intExpMode = JalleLia.IClsDataExchange.enumExpMode.DataMoveFilesMove
                        .intExpRowModeD = JalleLia.IClsDataExchange.enumExpRowModeD.AddUpdate
                        .intExpRowModeM = JalleLia.IClsDataExchange.enumExpRowModeD.AddUpdate
                        .intFileRenameMode = JalleLia.enumCamFileRenameMode.RenameIgnore
                        .intFileRenameModeDat = JalleLia.enumCamFileRenameMode.RenameIgnore
                        .intDatStructurMode = JalleLia.enumCamDatStructurMode.DirDatNc
                        .strSrcDataComment = ""

                        ' A new 17-digit timestamp, year through milliseconds, is taken per
                        ' source, so each connection writes under its own zip entry name.
                        strInZipFileName = Date.Now.ToString("yyyyMMddHHmmssfff")

                    End With

                End If
                '######################################################

                '######################################################
                'Dann anfangen zu exportieren und löschen
                Dim bolResZip As Boolean = False
                If RecycleDir.Length = 0 Then
                    ' ***************************************************
                    bolResZip = objDex.ExportToRecycleBin(strFilenamePath)
                Else
                    bolResZip = objDex.ExportToZip(strFilenamePath, strInZipFileName, objMyTask, progressChangedEventArgs)
                End If

                ' CancelAll from the exchange object is turned into a cancel on the task's token
                ' and the loop stops; the method still returns True afterwards.
                If objDex.CancelAll Then
                    If objMyTask IsNot Nothing Then objMyTask.Cts.Cancel()
                    Exit For
                End If

                ' ***************************************************
                If bolResZip = True Then
                    ' The source-delete flag mirrors the export result, so a record is only
                    ' removed when its file was exported successfully.
                    objDex.bolDrSrcDel = True
                Else
                    objDex.bolDrSrcDel = False
                End If

                ' ***************************************************
                'Record löschen
                If objDex.bolDrSrcDel = True Then
                    ' Delete only marks the dataset row as deleted until changes are accepted;
                    ' ImportFromDbDeleteDr is then called with the file path.
                    drD.Delete()
                    If bolResZip = True Then
                        objDex.ImportFromDbDeleteDr(strFilenamePath)
                    End If
                End If

                ' Throwing here raises OperationCanceledException, which the Catch passes on as a
                ' cancellation rather than as an error.
                If objMyTask IsNot Nothing AndAlso objMyTask.Cts.Token.IsCancellationRequested Then objMyTask.Cts.Token.ThrowIfCancellationRequested()

            Next
        Catch ex As Exception
            'if cancel
            If objMyTask IsNot Nothing AndAlso objMyTask.Cts.Token.IsCancellationRequested Then objMyTask.Cts.Token.ThrowIfCancellationRequested() Else Throw
        Finally
            ' Runs on success, cancel and error alike, so collected errors are shown before the
            ' exchange object is disposed.
            If objDex IsNot Nothing Then
                If objDex.HasErros Then
                    '20170922 bessereszip****************************************'
                    objDex.ShowDialogTask()
                End If

                objDex.Dispose()
            End If
            objDex = Nothing
        End Try

        ' The result is True whenever no exception escapes, including after a CancelAll stop.
        Return True
    End Function

#End Region

#Region "NcData"

#Region "UltraGrid"

    'Alle Sätze mit Templates die vorhanden sind in der Farbe ändern
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        ' Shared row setup runs first; icons are then applied only to data rows of band 1.
        Try
            UltraGrid_InitializeRow(sender, e)

            '20170107
            If e.Row.IsDataRow = False Then Exit Sub

            Select Case e.Row.Band.Index
                Case 1
                    Dim extension As String = e.Row.Cells("Extension").Value.ToString
                    ' Normalises the extension: "txt" becomes ".txt", ".nc" stays, and an empty
                    ' value stays empty and is still used as a cache key.
                    If extension.Length > 0 AndAlso Not extension.StartsWith(".") Then extension = "." & extension

                    'Ist Icon vorhanden ?
                    If Not _dicBmp.ContainsKey(extension) Then
                        ' Each extension's icon is built once and cached in _dicBmp; any failure
                        ' is swallowed, leaving the row without an image.
                        _dicBmp.Add(extension, MelneNor.MyIcon.GetSmallIcon(extension).ToBitmap)
                    End If
                    e.Row.RowSelectorAppearance.ImageBackground = _dicBmp(extension)
                Case Else

            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same icon logic as the first grid but for data rows of every band, sharing the same cache.
    ''' </summary>
    Private Sub UltraGrid2_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles UltraGrid2.InitializeRow
        Try
            If e.Row.IsDataRow = False Then Exit Sub


            Dim extension As String = e.Row.Cells("Extension").Value.ToString
            If extension.Length > 0 AndAlso Not extension.StartsWith(".") Then extension = "." & extension

            'Ist Icon vorhanden ?
            If Not _dicBmp.ContainsKey(extension) Then
                _dicBmp.Add(extension, MelneNor.MyIcon.GetSmallIcon(extension).ToBitmap)
            End If
            e.Row.RowSelectorAppearance.ImageBackground = _dicBmp(extension)

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "File"
    ''' <summary>
    ''' Builds a table of the selected file rows, finds the next free two-digit version folder, lets
    ''' dlgZip adjust name and folder, then compresses the files into one zip.
    ''' </summary>
    Private Sub FilesZipRun(arrRows2() As UltraGridRow)
        Dim objCd As JalleLia.CamData
        Dim dlg As dlgZip
        Dim filename As String
        Dim dirJob As String
        Dim dirSub As String
        Dim dirZipOutPutPath As String
        Dim dirZipOutPutPathSubDirListe As List(Of String)
        Dim dirZipOutPutPathSubDirNo As Integer
        Dim dirZipOutPutPathSubDirNoMax As Integer = 0
        Dim dirZipOutPutPathSubDirSel As String
        Dim dirctoryTypeJob As Integer
        Dim dirctoryTypeSub As Integer
        Dim FileNameListe As String
        Dim dt As DataTable
        Dim dtrM As DataRow

        Try

            dt = New DataTable
            With dt
                .Columns.Add("Key")
                .Columns.Add("Filename")
                .Columns.Add("Path")
                'Zusatzinfo
                .Columns.Add("DirBase")
                .Columns.Add("ZipFilenameEntry")

                ' The key is Key, Filename and Path together; a second selected row with the same
                ' three values throws on Rows.Add and ends in the message box.
                .PrimaryKey = New DataColumn() {.Columns("Key"), .Columns("Filename"), .Columns("Path")}
            End With

            For Each rwC As Infragistics.Win.UltraWinGrid.UltraGridRow In arrRows2
                With CType(rwC.ListObject, DataRowView).Row
                    ' Walks Files to NcData to Machine to reach the machine's directory settings.
                    dtrM = .GetParentRow("FK_Files_NcData").GetParentRow("FK_NcData_Machine")

                    Dim col_key As String = .Item("Key").ToString
                    Dim col_Filename As String = .Item("Filename").ToString
                    Dim col_Path As String = .Item("Path").ToString

                    '------------------------------------------------------------

                    Dim mpCmpDir As String = dtrM("PepsDirectory").ToString
                    Dim mpNcMasterDir As String = dtrM("NcDirectory").ToString
                    Dim mpOptNcDir As String = dtrM("OptNcDirectory").ToString

                    'Bestimmen Basisdir für Darstellung in Tabelle
                    Dim col_DirBase As String = System.IO.Path.GetDirectoryName(col_Path)

                    ' The first configured directory that prefixes the path wins,
                    ' case-insensitively, in the order Peps, NC master, optional NC; e.g.
                    ' "D:\Nc\Job1\a.nc" with NcDirectory "D:\Nc" gets base "D:\Nc", otherwise the
                    ' file's own folder.
                    If mpCmpDir.Length > 0 AndAlso col_Path.StartsWith(mpCmpDir, StringComparison.CurrentCultureIgnoreCase) Then
                        col_DirBase = mpCmpDir
                    ElseIf mpNcMasterDir.Length > 0 AndAlso col_Path.StartsWith(mpNcMasterDir, StringComparison.CurrentCultureIgnoreCase) Then '20231130
                        col_DirBase = mpNcMasterDir
                    ElseIf mpOptNcDir.Length > 0 AndAlso col_Path.StartsWith(mpOptNcDir, StringComparison.CurrentCultureIgnoreCase) Then
                        col_DirBase = mpOptNcDir
                    End If

                    ' ZipFilenameEntry starts as DBNull; if it is still DBNull when the file map
                    ' is built, ToString gives an empty entry name.
                    dt.Rows.Add(New Object() {col_key, col_Filename, col_Path, col_DirBase, DBNull.Value})
                End With

            Next
            dt.AcceptChanges()

            Dim strArgs As New List(Of String)
            For Each rwC As UltraGridRow In arrRows2
                strArgs.Add(CStr(rwC.Cells("Path").Value))
            Next
            ' With no selected rows nothing is shown or written.
            If strArgs.Count = 0 Then Return

            objCd = _pluginParent.objCamData

            filename = objCd.Filename
            dirJob = objCd.DirJob

            dirSub = CStr(clsGlobal.AppSettings("ZipVersionSubDir", ""))
            dirZipOutPutPath = dirJob
            ' Output goes to the job directory, or to ZipVersionSubDir under it when that setting
            ' is not empty.
            If dirSub.Length > 0 Then dirZipOutPutPath = EvteVik.EvteVik.PathCombine(dirJob, dirSub)

            'Subdirs ermitteln
            dirZipOutPutPathSubDirListe = New List(Of String)
            If IO.Directory.Exists(dirZipOutPutPath) Then
                dirZipOutPutPathSubDirListe.AddRange(IO.Directory.GetDirectories((dirZipOutPutPath)))
            End If
            dirZipOutPutPathSubDirNoMax = 0
            dirZipOutPutPathSubDirNo = 0
            For Each s As String In dirZipOutPutPathSubDirListe
                'Vordefinierte Verzeichnis auswerten 
                If s.ToLower Like dirZipOutPutPath.ToLower & "\" & "##" Then
                    dirZipOutPutPathSubDirNo = Integer.Parse(IO.Path.GetFileName(s))
                    If dirZipOutPutPathSubDirNo > dirZipOutPutPathSubDirNoMax Then
                        dirZipOutPutPathSubDirNoMax = dirZipOutPutPathSubDirNo
                    End If
                End If
            Next
            ' The next folder is one past the highest found: folders "01" and "03" give "04", none
            ' gives "01", and "99" gives "100".
            dirZipOutPutPathSubDirNoMax += 1

            dirZipOutPutPathSubDirSel = dirZipOutPutPathSubDirNoMax.ToString("00")

            dirctoryTypeJob = objCd.DirType

            dirctoryTypeSub = 0
            ' A job type of 1 or any type with bit 2 set maps to 2, e.g. 3 And 2 = 2, while 4 maps
            ' to 0.
            If dirctoryTypeJob = 1 Or (dirctoryTypeJob And 2) = 2 Then
                dirctoryTypeSub = 2
            Else
                dirctoryTypeSub = 0
            End If


            dlg = New dlgZip
            With dlg

                .ZipFileName = filename

                .ZipDirJob = dirZipOutPutPath
                .ZipSubDir = dirZipOutPutPathSubDirSel

                .DirTypeJob = CType(dirctoryTypeSub, JalleLia.EnumCamDirType)
                .Dt = dt
                .dicBmp = _dicBmp

            End With
            ' On OK the user's file name and subfolder replace the proposed ones; any other result
            ' disposes the dialog and leaves without zipping.
            Dim dlgResult As Windows.Forms.DialogResult = dlg.ShowDialog()
            If dlgResult = Windows.Forms.DialogResult.OK Then
                filename = dlg.ZipFileName
                dirZipOutPutPathSubDirSel = dlg.ZipSubDir
            End If

            dlg.Dispose()
            dlg = Nothing
            If dlgResult <> Windows.Forms.DialogResult.OK Then Exit Sub

            FileNameListe = ""
            ' Zip path is output directory, then version subfolder, then file name plus ".zip".
            FileNameListe = EvteVik.EvteVik.PathCombine(dirZipOutPutPath & "\" & dirZipOutPutPathSubDirSel, filename & ".zip")

            Dim filesList As New Dictionary(Of String, String)
            For Each rw As DataRow In dt.Rows
                ' Keys are paths only, so two table rows that share a path but differ in Key or
                ' Filename throw here and reach the message box.
                filesList.Add(rw.Item("Path").ToString, rw.Item("ZipFilenameEntry").ToString)
            Next
            If filesList.Count = 0 Then Return

            EvteVik.EvteVik.ZipCompress4(filesList, FileNameListe)

        Catch ex As Exception
            ' Any failure in the whole run is reported with the full exception text instead of
            ' propagating.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>
    ''' Returns the parent form when it implements IFrmData; otherwise casts its owner, which throws
    ''' if the owner does not implement IFrmData, and returns Nothing without a parent form.
    ''' </summary>
    Private Function GetParentForm() As IFrmData

        If myPlugin.MainInterface.ParentForm IsNot Nothing AndAlso TypeOf (myPlugin.MainInterface.ParentForm) Is IFrmData Then
            Return CType(myPlugin.MainInterface.ParentForm, IFrmData)
        ElseIf myPlugin.MainInterface.ParentForm IsNot Nothing AndAlso myPlugin.MainInterface.ParentForm.Owner IsNot Nothing Then
            Return CType(myPlugin.MainInterface.ParentForm.Owner, IFrmData)
        Else
            Return Nothing
        End If

    End Function
    Private Function GetParentFormDr() As DataRow
        If _pluginParent.objCamData IsNot Nothing Then Return _pluginParent.objCamData.drD
        ' Without CAM data, a row is added to a schema-only copy of the bound table, so the bound
        ' table itself gets no new row.
        Return _pluginParent.DV.Table.Clone.Rows.Add(New Object() {New Object, "NULL"}) 'return empty if no sql defined
    End Function

    Private Sub SetPluginParentCtrlCaption()
        'Das Object
        If _pluginParent Is Nothing Then Exit Sub
        ' The caption reads "plugin caption - [filter text]", with the filter text built from the
        ' parent data row and the current filter.
        _pluginParent.CtrlCaption(myPlugin.Id, String.Format("{0} - [{1}]", myPlugin.Caption, NcDataFilter.GetFilterToString(GetParentFormDr, _Filter)))
    End Sub

    ''' <summary>
    ''' The destination's parameters are cleared first, then rebuilt with name, DbType and value
    ''' only; other parameter properties are not copied.
    ''' </summary>
    Private Sub CmdClone(ByRef dbCmdSrc As IDbCommand, ByRef dbCmdDst As IDbCommand)
        dbCmdDst.CommandText = dbCmdSrc.CommandText
        dbCmdDst.Parameters.Clear()
        For Each prmSrc As IDataParameter In dbCmdSrc.Parameters
            Dim prmDup As IDataParameter = dbCmdDst.CreateParameter()
            prmDup.ParameterName = prmSrc.ParameterName
            prmDup.DbType = prmSrc.DbType
            prmDup.Value = prmSrc.Value
            dbCmdDst.Parameters.Add(prmDup)
        Next
    End Sub

#End Region
#End Region

#Region "Dialog"
    ''' <summary>
    ''' The dialog shares the dataset, connection key and icon cache; on OK the Filename property is
    ''' set from its own backing field so its setter runs again.
    ''' </summary>
    Private Sub Duplicate(mode As Integer)

        Dim objdlg As New dlgDuplicate
        With objdlg
            .Mode = mode
            .ObjDs = _objDs
            .DataCnnKey1 = _DataCnnKey1
            .dicBmp = _dicBmp
        End With

        If objdlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Filename = _Filename
        End If
        objdlg.Dispose()
    End Sub

    Private Sub RowsEdit()
        Try
            Dim dlg As dlgRowsEdit
            dlg = New dlgRowsEdit(Me.UltraGrid1, _objDs)
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim s1 As String = _pluginParent.dbDc.DataCnnKey
                ' Oracle is matched by InitialCatalog instead of the connection key, as in
                ' DataLoadAction.
                If _pluginParent.dbDc.DataProviderType = BrariTro.enumDcPfType.Oracle Then
                    s1 = _pluginParent.dbDc.InitialCatalog
                End If

                Dim drM As DataRow = Nothing
                Dim drF As DataRow = Nothing

                ' Machine rows whose Key equals the connection key, ignoring case, have each file
                ' row reached through the dataset's second relation refreshed by file name.
                For Each drM In _objDs.Tables(0).Rows
                    If s1.ToLower = drM("Key").ToString.ToLower Then
                        ' This depends on relation order in _objDs, since the relation is taken by
                        ' index 1.
                        For Each drF In drM.GetChildRows(_objDs.Relations(1).RelationName)
                            _pluginParent.DataRowRefresh(drF("Filename").ToString)
                        Next
                    End If
                Next


            End If
            dlg.Dispose()
        Catch ex As Exception
            ' Edit errors are shown with message and stack trace and are not propagated.
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "CDD"

#Region "DragDrop"
    ''' <summary>
    ''' Dragging starts only when AllowDragFile is set and the first selected row is in the file
    ''' band; only that first row's band is checked.
    ''' </summary>
    Private Sub UltraGrid1_SelectionDrag(sender As Object, e As CancelEventArgs) Handles UltraGrid1.SelectionDrag
        Dim ultra As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim rws As Infragistics.Win.UltraWinGrid.UltraGridRow()

        Try
            If CBool(clsGlobal.AppSettings("AllowDragFile", False)) = False Then Return

            ultra = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            rws = Nothing
            If ultra.Selected.Rows.Count > 0 AndAlso ultra.Selected.Rows(0).Band.Index = 1 Then 'file
                ReDim rws(ultra.Selected.Rows.Count - 1)
                ultra.Selected.Rows.CopyTo(rws, 0)

                SetFileDropList(rws)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The second grid puts every selection into the drop list, since no band check is made; errors
    ''' here are ignored.
    ''' </summary>
    Private Sub UltraGrid2_SelectionDrag(sender As Object, e As CancelEventArgs) Handles UltraGrid2.SelectionDrag
        Dim ultra As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim rws As Infragistics.Win.UltraWinGrid.UltraGridRow()

        Try
            If CBool(clsGlobal.AppSettings("AllowDragFile", False)) = False Then Return

            ultra = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            rws = Nothing
            If ultra.Selected.Rows.Count > 0 Then 'file
                ReDim rws(ultra.Selected.Rows.Count - 1)
                ultra.Selected.Rows.CopyTo(rws, 0)

                SetFileDropList(rws)
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "CDDToolbar"
    ''' <summary>
    ''' Toolbar tool visibility is recomputed whenever the active row or the selection changes in
    ''' either grid.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowActivate
        UltraToolbarsManager_ToolsVisible()
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        UltraToolbarsManager_ToolsVisible()
    End Sub
    Private Sub UltraGrid2_AfterRowActivate(sender As Object, e As EventArgs) Handles UltraGrid2.AfterRowActivate
        UltraToolbarsManager_ToolsVisible()
    End Sub

    Private Sub UltraGrid2_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGrid2.AfterSelectChange
        UltraToolbarsManager_ToolsVisible()
    End Sub

#End Region
#End Region

End Class
