' Runs the grid actions of this data form: moving the selected rows' files to the recycle bin or a
' zip archive and deleting the rows, importing files or field values from a dialog into the active
' row, opening the import and report dialogs, and starting a timer once a web page has loaded.
' DeleteFromDbAction runs inside a task and reports progress through the entry that objMyTask
' holds for that task's id. Each delete and each data edit is saved at once through
' DataUpdateToDb. Option Compare Text makes every string comparison in this file case-insensitive,
' including the URL test.
Option Compare Text

Imports System.Data
Imports System.Threading.Tasks
Imports Camman.clsGlobal
Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports EvteVik
Imports PluginIface
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

    Private Sub DeleteFromDbAction(objMyTask As SolmeFen.MyTask,
                                   objDataExchange As ClsDataExchange)
        ' The id of the task running this method is the key for this task's progress entry in
        ' objMyTask.
        Dim i_IntId As Integer = Task.CurrentId
        Dim e As LorvotroProgressChangedEventArgs = Nothing

        If Not objMyTask Is Nothing Then
            e = objMyTask.Item(i_IntId)
            ' The flags are combined so that the text, the value and the maximum are all taken
            ' from this object.
            e.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
            e.ProgressText = "ExportToZip"
            e.ProgressValue = 0
            ' The maximum is the selection count at the start, and the value goes up once for each
            ' row that is still selected when the loop reaches it.
            e.ProgressMax = Me.UltraGrid1.Selected.Rows.Count
        End If

        Dim strZipDate As String
        ' One millisecond timestamp is made for the whole run and passed to every ExportToZip
        ' call.
        strZipDate = Now.ToString("yyyyMMddHHmmssfff")

        Dim RecycleBinDir As String
        RecycleBinDir = EvteVik.EvteVik.RecycleBinDirInitialize(CStr(clsGlobal.StA("RecycleBinDir", "")))

        Me.UltraGrid1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
        ' The selection is sorted and then copied to an array, so that Row.Delete inside the loop
        ' does not change the collection being looped over.
        Me.UltraGrid1.Selected.Rows.Sort()
        Dim MyRows As UltraGridRow() = Nothing
        ReDim MyRows(Me.UltraGrid1.Selected.Rows.Count - 1)
        Me.UltraGrid1.Selected.Rows.CopyTo(MyRows, 0)

        For Each Row As UltraGridRow In MyRows
            If Row.Selected Then
                Dim FileName As String = CStr(Row.Cells.Item("Filename").Value)
                If Not e Is Nothing Then
                    e.ProgressText = FileName
                    e.ProgressValue += 1
                End If

                ' When no recycle-bin directory is set, the file goes to the recycle bin;
                ' otherwise it is exported to a zip with the shared timestamp.
                If 0 = RecycleBinDir.Length Then
                    If objDataExchange.ExportToRecycleBin(FileName) Then
                        ' ok 
                    End If
                Else
                    objDataExchange.ExportToZip(FileName, strZipDate, Nothing, Nothing)
                End If
                If objDataExchange.bolDrSrcUpd Then DataRowRefresh(FileName)
                ' The exchange object's flags set after each export decide the row's fate.
                ' CancelAll is checked before the delete, so the row whose export set it is kept,
                ' and so are all rows after it.
                If objDataExchange.CancelAll Then Exit For
                If objDataExchange.bolDrSrcDel Then
                    Row.Delete(False)
                    DataUpdateToDb()
                End If

                If Not objMyTask Is Nothing Then
                    ' Cancellation is checked only after a file is finished, and throwing ends the
                    ' task. Rows already deleted stay deleted, because each delete has been saved.
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub ImportSelFilesToRow()
        Try
            Dim dlg As dlgData = New dlgData(False, Me)
            dlg.Owner = Me
            If dlg.ShowDialog = DialogResult.OK Then
                Dim objCamFiles As JalleLia.CamFiles = dlg.objCamFiles
                Dim ctlFilesSelFiles As List(Of String) = dlg.ctlFilesSelFiles
                Dim Datas As Dictionary(Of String, Object) = dlg.Datas
                ' With field values but no files, the values go into the active row. The filename,
                ' programnumber, machine and datatype keys are never overwritten.
                If ctlFilesSelFiles.Count = 0 And Datas.Count > 0 Then
                    Dim Row As DataRow = CType(UltraGrid1.ActiveRow.ListObject, DataRowView).Row
                    Dim bolDataChanged As Boolean = False
                    For Each entry As KeyValuePair(Of String, Object) In Datas
                        Select Case entry.Key.ToLower
                            Case Is = "filename"
                            Case Is = "programnumber"
                            Case Is = "machine"
                            Case Is = "datatype"
                            Case Else
                                ' Only values that differ are assigned, so the database write and
                                ' the rebuild of _objCamData happen only on a real change.
                                If Not Row.Item(entry.Key).Equals(entry.Value) Then
                                    Row.Item(entry.Key) = entry.Value
                                    bolDataChanged = True
                                End If
                        End Select
                    Next
                    If bolDataChanged Then
                        DataUpdateToDb()
                        _objCamData = New JalleLia.CamData(clsGlobal.Country, Row)
                    End If
                End If
                If ctlFilesSelFiles.Count > 0 Then
                    If Not _CtlFiles Is Nothing Then
                        _CtlFiles.FileSystemWatcherStop()
                    End If
                    Dim dicFileInList As Dictionary(Of String, JalleLia.CamFile) = objCamFiles.GetdicFileInList(ctlFilesSelFiles)

                    Dim colListOfCamFile As List(Of List(Of String)) = Nothing
                    If CBool(clsGlobal.StA("DlgData_SubDirReplace", False)) Then
                        ' The keys are copied to a list first, because removing from dicFile while
                        ' looping over its own Keys would throw. Keys not in the selection are
                        ' dropped, with case ignored.
                        Dim cdicFileKeys As List(Of String) = New List(Of String)(CType(objCamFiles.dicFile.Keys, Generic.IEnumerable(Of String)))
                        For Each strKey As String In cdicFileKeys
                            If Not ctlFilesSelFiles.Contains(strKey, StringComparer.OrdinalIgnoreCase) Then
                                objCamFiles.dicFile.Remove(strKey)
                            End If
                        Next
                        colListOfCamFile = objCamFiles.GetCamFilesCopy(objCamData, True, True, enumCamFileRenameMode.RenameAll, enumCamFileRenameMode.RenameAll, enumCamDatStructurMode.DatNc)
                        objCamFiles.SubDirReplace(colListOfCamFile, objCamData)
                    Else
                        ' Without subdirectory replacement, only the selected files are copied,
                        ' into the job directory.
                        colListOfCamFile = objCamFiles.GetCamFilesCopyToDir2(objCamData, dicFileInList, objCamData.DirJob, enumCamDatStructurMode.DatNc)
                    End If
                    Dim CopyErrorNames As New List(Of String)
                    ' Copy failures are gathered into CopyErrorNames. They are logged as one entry
                    ' under the data's filename, one name per line, and the log is shown only if
                    ' it has rows.
                    EvteVik.EvteVik.FilesCopy(colListOfCamFile, False, False, False, False, CopyErrorNames, Nothing)
                    Dim bolErr As Boolean = CopyErrorNames.Count <> 0
                    Dim dlgDtLog As New clsDtLog
                    If bolErr Then dlgDtLog.Add(objCamData.Filename, String.Join(vbNewLine, CopyErrorNames.ToArray))
                    If dlgDtLog.HasRows Then dlgDtLog.ShowDialog()
                    colListOfCamFile = Nothing
                    objCamFiles = Nothing
                End If
                ' A data-only import refreshes just the current row, and a file import refreshes
                ' the whole grid. If there are neither files nor data, nothing is refreshed.
                If ctlFilesSelFiles.Count = 0 AndAlso Datas.Count > 0 Then
                    DataRowRefresh2()
                ElseIf ctlFilesSelFiles.Count > 0 Then
                    DataRefresh()
                End If
            End If
            dlg.Owner = Nothing
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ImportFilesToDirs()
        Try
            ' Without loaded data there is nothing to import into, so the dialog is not opened.
            If _objCamData Is Nothing Then Exit Sub
            Dim dlg As New dlgImportFilesToDirs()
            dlg.Owner = Me
            dlg.ShowDialog()
            dlg.Owner = Nothing
            dlg.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Report()
        Try
            ' The report is refused while a row is being edited. The German text is the fallback
            ' when Rm has no resource for the key.
            If _dataEditToggle Then
                MelneNor.MyMsgBox.Show(Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" _
                                             & vbNewLine & "Aktion Abbrechen!"), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Information"))
                Exit Sub
            End If
            Dim dlg As New dlgReport(UltraGrid1)
            dlg.ShowDialog(Me)
            dlg.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub _WebBrowser_DocumentCompleted(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles _WebBrowser.DocumentCompleted
        Try
            Dim url As String = CType(sender, System.Windows.Forms.WebBrowser).Url.AbsoluteUri
            If url Is Nothing Then Exit Sub
            ' Blank pages are ignored.
            If url = "about:blank" Then Exit Sub
            ' The timer is started only when its interval is positive and this form is the active
            ' MDI tab. A failure in that check, such as a different parent type or no active tab,
            ' quietly skips the start.
            If _TimerWebBrowserInterval > 0 Then
                Try
                    If CType(Me.ParentForm, Camman.frmMdi).UltraTabbedMdiManager1.ActiveTab.Form.Name <> Me.Name Then Exit Sub
                Catch ex As Exception
                    Exit Sub
                End Try
                TimerWebBrowser.Start()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
