' Toolbar handling for the datasets control. It decides which tools are visible, runs the clicked
' tool, and reloads the data behind both grids. UltraToolbarsManager_ToolsVisible and
' UltraToolbarsManager1_ToolClick each read the same state from the grid returned by GetActiveUg:
' the active row's Key, Filename and Path, and the selected rows split into header rows (band 0)
' and file rows. One method turns that state into visibility and the other turns it into action
' arguments. DataLoad locks both grids and the toolbar, queues one task per configured connection
' with each task filling its own clone of _objDs, runs the tasks under a MyTask dialog, and merges
' the results back into _objDs only if no newer load has replaced this one.
Imports BrariTro
Imports SolmeFen
Imports JalleLia
Imports System.IO
Imports MelneNor
Imports PluginIface
Imports System.Data.Common
Imports EvteVik
Imports GalsaRen
Imports System.Collections.ObjectModel
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class PluginCtlDataSets
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Sets Visible on each tool from the current grid state. In UltraGrid1 only a band-1 active
    ''' row supplies a Path, while in the other grid every active data row does. For UltraGrid1,
    ''' selected rows are counted as header or file rows according to the band of the first selected
    ''' row alone.
    ''' </summary>
    Private Sub UltraToolbarsManager_ToolsVisible()
        Try

            Dim strKey As String = String.Empty
            Dim strFilename As String = String.Empty
            Dim strPath As String = String.Empty
            Dim strExtension As String = String.Empty
            Dim intRowsSelectedHeader As Integer = 0
            Dim intRowsSelectedFile As Integer = 0

            ' When GetActiveUg returns Nothing, both counts stay 0 and strPath stays empty. Every
            ' selection- or path-dependent tool is then hidden.
            Dim sug As UltraGrid = GetActiveUg()
            If sug IsNot Nothing Then
                If sug.Name = "UltraGrid1" Then
                    Dim r As UltraGridRow = sug.ActiveRow
                    If r IsNot Nothing Then
                        If r.IsDataRow Then
                            strKey = CStr(r.Cells("Key").Value)
                            strFilename = CStr(r.Cells("Filename").Value)
                            Dim intBand As Integer = r.Band.Index
                            If r.Band.Index = 1 Then
                                strPath = CStr(r.Cells("Path").Value)
                                ' GetExtension keeps the leading dot: "C:\jobs\part.nc" gives
                                ' ".nc". A path without an extension gives an empty string.
                                strExtension = System.IO.Path.GetExtension(strPath)
                            End If
                        End If
                    End If

                    ' Example: three selected band-0 rows set intRowsSelectedHeader to 3 and leave
                    ' intRowsSelectedFile at 0. Mixed bands are counted under the first row's
                    ' band.
                    If sug.Selected.Rows.Count > 0 Then
                        If sug.Selected.Rows(0).Band.Index = 0 Then
                            intRowsSelectedHeader = sug.Selected.Rows.Count
                        Else
                            intRowsSelectedFile = sug.Selected.Rows.Count
                        End If
                    End If
                Else
                    Dim r As UltraGridRow = sug.ActiveRow
                    If r IsNot Nothing Then
                        If r.IsDataRow Then
                            strKey = CStr(r.Cells("Key").Value)
                            strFilename = CStr(r.Cells("Filename").Value)
                            Dim intBand As Integer = r.Band.Index
                            strPath = CStr(r.Cells("Path").Value)
                            strExtension = System.IO.Path.GetExtension(strPath)
                        End If
                    End If

                    ' Outside UltraGrid1 every selected row counts as a file row, whatever its
                    ' band.
                    intRowsSelectedFile = sug.Selected.Rows.Count

                End If
            End If

            ' Tools are matched by key in branch order, and the first matching branch decides.
            ' Tools with an empty key are skipped and keep their current visibility.
            For Each itmTool As ToolBase In Me.UltraToolbarsManager1.Tools
                If itmTool.Key <> "" Then
                    If itmTool.Key = "ToolCustomize" Then
                        itmTool.SharedProps.Visible = True

                    ElseIf itmTool.Key = "ToolDeleteFromDb" Then
                        ' The delete and remove tools need both a matching selection and
                        ' _DisplayMode 0. In any other display mode they stay hidden.
                        itmTool.SharedProps.Visible = (intRowsSelectedHeader <> 0) AndAlso _DisplayMode = 0

                    ElseIf itmTool.Key = "ToolZip" Then
                        itmTool.SharedProps.Visible = (intRowsSelectedFile <> 0)

                    ElseIf itmTool.Key = "ToolExplorer" Then
                        ' Explorer depends only on the active row having a Path, not on any
                        ' selection.
                        itmTool.SharedProps.Visible = (strPath.Length <> 0)

                    ElseIf itmTool.Key = "ToolFileRemove" Then
                        itmTool.SharedProps.Visible = (intRowsSelectedFile <> 0) AndAlso _DisplayMode = 0

                    ElseIf itmTool.Key = "ToolWebBrowser" Then
                        If (strPath.Length = 0) OrElse _DisplayMode <> 0 Then
                            itmTool.SharedProps.Visible = False
                        Else
                            ' The WebBrowserExts setting is passed through
                            ' GetExtentionsWithStarDot, and the active row's extension is tested
                            ' against the result with StrLikeVal. A match shows the tool.
                            Dim strExtentions As String = EvteVik.EvteVik.GetExtentionsWithStarDot(CStr(clsGlobal.CamSettings("WebBrowserExts", "")))
                            itmTool.SharedProps.Visible = MelneNor.Text.StrLikeVal(strExtension, strExtentions)
                        End If

                    ElseIf itmTool.Key.StartsWith("PluginCtl") Then
                        ' A PluginCtl tool is shown only when its key is registered in
                        ' PluginCtlInfos and the active path's extension matches that plugin's own
                        ' Extensions list.
                        Dim ptCtlInfos As IPluginCtlInfos = _pluginParent.pluginCtlServices.PluginCtlInfos
                        If ptCtlInfos.ContainsKey(itmTool.Key) Then
                            If (strPath.Length = 0) Then
                                itmTool.SharedProps.Visible = False
                            Else
                                Dim strExtentions As String = EvteVik.EvteVik.GetExtentionsWithStarDot(ptCtlInfos(itmTool.Key).Extensions)
                                itmTool.SharedProps.Visible = MelneNor.Text.StrLikeVal(strExtension, strExtentions)
                            End If
                        Else
                            itmTool.SharedProps.Visible = False
                        End If
                        ptCtlInfos = Nothing
                    ElseIf itmTool.Key.StartsWith("PluginExe") Then

                    Else
                        ' Keys starting with PluginExe hit the empty branch above and keep their
                        ' visibility. Every remaining key is shown, except the clipboard copy,
                        ' which needs selected file rows.
                        Select Case itmTool.Key
                            Case "ToolClipboardCopy"
                                Dim bolVisible As Boolean = (intRowsSelectedFile <> 0)
                                itmTool.SharedProps.Visible = bolVisible

                            Case Else
                                itmTool.SharedProps.Visible = True

                        End Select
                    End If
                End If
            Next

        Catch ex As Exception
            ' An exception ends the loop early, so tools after the failing one keep their previous
            ' visibility.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Collects the same row state as UltraToolbarsManager_ToolsVisible but also keeps the selected
    ''' rows themselves. Band-0 selections go into astrSelectedFiles and file-row selections into
    ''' astrSelectedPlugins. The tool key then selects the action.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            Dim strKey As String = String.Empty
            Dim strFilename As String = String.Empty
            Dim strPath As String = String.Empty
            Dim strExtension As String = String.Empty
            Dim intBand As Integer = 0
            Dim intRowsSelectedHeader As Integer = 0
            Dim astrSelectedFiles() As UltraGridRow = Nothing

            Dim intRowsSelectedPlugin As Integer = 0
            Dim astrSelectedPlugins() As UltraGridRow = Nothing

            Dim sug As UltraGrid = GetActiveUg()
            If sug IsNot Nothing Then
                If sug.Name = "UltraGrid1" Then
                    Dim r As UltraGridRow = sug.ActiveRow
                    If r IsNot Nothing Then
                        If r.IsDataRow Then
                            strKey = CStr(r.Cells("Key").Value)
                            strFilename = CStr(r.Cells("Filename").Value)
                            intBand = r.Band.Index
                            If r.Band.Index = 1 Then
                                strPath = CStr(r.Cells("Path").Value)
                                strExtension = System.IO.Path.GetExtension(strPath)
                            End If
                        End If
                    End If

                    If sug.Selected.Rows.Count > 0 Then
                        If sug.Selected.Rows(0).Band.Index = 0 Then
                            intRowsSelectedHeader = sug.Selected.Rows.Count
                            ' ReDim to count - 1 yields exactly count slots, and CopyTo fills them
                            ' from index 0.
                            ReDim astrSelectedFiles(intRowsSelectedHeader - 1)
                            sug.Selected.Rows.CopyTo(astrSelectedFiles, 0)
                        Else
                            intRowsSelectedPlugin = sug.Selected.Rows.Count
                            ReDim astrSelectedPlugins(intRowsSelectedPlugin - 1)
                            sug.Selected.Rows.CopyTo(astrSelectedPlugins, 0)
                        End If
                    End If


                Else
                    Dim r As UltraGridRow = sug.ActiveRow
                    If r IsNot Nothing Then
                        If r.IsDataRow Then
                            strKey = CStr(r.Cells("Key").Value)
                            strFilename = CStr(r.Cells("Filename").Value)
                            intBand = r.Band.Index
                            strPath = CStr(r.Cells("Path").Value)
                            strExtension = System.IO.Path.GetExtension(strPath)
                        End If
                    End If

                    intRowsSelectedPlugin = sug.Selected.Rows.Count
                    ' With nothing selected the count is 0, so ReDim(-1) gives a zero-length array
                    ' and CopyTo copies nothing. In UltraGrid1, by contrast, astrSelectedPlugins
                    ' stays Nothing unless file rows are selected.
                    ReDim astrSelectedPlugins(intRowsSelectedPlugin - 1)
                    sug.Selected.Rows.CopyTo(astrSelectedPlugins, 0)

                End If
            End If

            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    Me.UltraToolbarsManager1.Customize()

                ElseIf e.Tool.Key = "ToolFilter" Then
                    FilterApply()

                ElseIf e.Tool.Key = "ToolFiles" Then
                    CtlFilesShow()

                ElseIf e.Tool.Key = "ToolRefresh" Then
                    ' Assigns the current _Filename back through the Filename property, so the
                    ' property setter runs again with the same name.
                    Me.Filename = _Filename

                ElseIf e.Tool.Key = "ToolSortOff" Then
                    If sug IsNot Nothing Then
                        MelneNor.UGrid.ClearAllSortedColumns(sug)
                    End If

                ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                    If sug IsNot Nothing Then
                        ' intBand comes from the active data row and is 0 when there is none.
                        MelneNor.UGrid.ShowPropertyColumns(sug, UGrid.enumGridLayoutMode.Table, intBand)
                    End If

                ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                    If sug IsNot Nothing Then
                        MelneNor.UGrid.ShowPropertyGrid(sug, UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.UserSettings, clsGlobal.LayoutSave)
                    End If

                ElseIf e.Tool.Key = "ToolDeleteFromDb" Then
                    ' Deleting from the database requires header rows to be selected, matching the
                    ' visibility rule for this tool.
                    If intRowsSelectedHeader > 0 Then
                        DeleteFromDb()
                    End If


                ElseIf e.Tool.Key = "ToolZip" Then
                    ' FilesZipRun receives only the file-row selection, never header rows.
                    FilesZipRun(astrSelectedPlugins)

                ElseIf e.Tool.Key = "ToolExplorer" Then
                    clsGlobal.ShellExplorer(strPath)

                ElseIf e.Tool.Key = "ToolFileRemove" Then
                    If intRowsSelectedPlugin > 0 Then
                        FilesRemoveRun(astrSelectedPlugins)
                    End If

                ElseIf e.Tool.Key = "ToolWebBrowser" Then
                    ' Web-browser and PluginCtl tools are not executed here. The host receives
                    ' "key;path", for example "ToolWebBrowser;C:\data\a.htm", through Feedback.
                    myHost.Feedback(myPlugin, New PluginEventArgs(String.Format("{0};{1}", e.Tool.Key, strPath), myPlugin))

                ElseIf e.Tool.Key = "ToolClipboardCopy" Then
                    If intRowsSelectedPlugin > 0 Then
                        FilesCopyToClipboard(astrSelectedPlugins)
                    End If

                ElseIf e.Tool.Key.StartsWith("PluginCtl", StringComparison.CurrentCultureIgnoreCase) Then
                    myHost.Feedback(myPlugin, New PluginEventArgs(String.Format("{0};{1}", e.Tool.Key, strPath), myPlugin))

                ElseIf e.Tool.Key.StartsWith("PluginDll", StringComparison.CurrentCultureIgnoreCase) Then

                ElseIf e.Tool.Key = "ToolReportXlsx" Then
                    If sug IsNot Nothing Then
                        ExcelReport(sug)
                    End If

                ElseIf e.Tool.Key = "ToolRowsEdit" Then
                    ' RowsEdit reloads data first and loads files only when the files control is
                    ' visible. Both duplicate tools always reload with files before calling
                    ' Duplicate with 0 or 1.
                    Dim bolCalled As Boolean = CtlFilesVisible()
                    DataLoad(_Filename, bolCalled)
                    RowsEdit()

                ElseIf e.Tool.Key = "ToolDuplicateLink" Then
                    Dim bolCalled As Boolean = True
                    DataLoad(_Filename, bolCalled)
                    Duplicate(0)

                ElseIf e.Tool.Key = "ToolDuplicateRemove" Then
                    Dim bolCalled As Boolean = True
                    DataLoad(_Filename, bolCalled)
                    Duplicate(1)

                Else

                End If
            End If

        Catch ex As Exception
            ' Shows the message and stack trace rather than the full ToString used by the
            ' visibility method.
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads _objDs from every connection in the lstDcs setting. Toolbar and grids are disabled
    ''' and their events suspended until the Finally block restores them. bolLoadFiles is handed
    ''' unchanged to each DataLoadAction.
    ''' </summary>
    Private Sub DataLoad(strFilename As String, bolLoadFiles As Boolean)
        Dim sw As Stopwatch = New Stopwatch()
        ' The stopwatch has not started yet, so this stores a zero duration while loading.
        _swElapsedDuration = sw.Elapsed.Duration.ToString
        sw.Start()
        Dim sqlCnn As IDbConnection = Nothing
        Dim objCommand As IDbCommand = Nothing
        Try
            Me.Refresh()
            Me.UltraToolbarsManager1.Enabled = False
            Me.UltraGrid1.Enabled = False
            Me.UltraGrid2.Enabled = False

            Me.UltraGrid1.EventManager.AllEventsEnabled = False
            Me.UltraGrid1.BeginUpdate()
            Me.UltraGrid1.SuspendRowSynchronization()

            Me.UltraGrid2.EventManager.AllEventsEnabled = False
            Me.UltraGrid2.BeginUpdate()
            Me.UltraGrid2.SuspendRowSynchronization()


            'load datas
            _DataCnnKey1 = String.Empty
            ' Clearing drops the old rows before the clones are taken, so each clone starts with
            ' the schema and no data.
            _objDs.Clear()

            ' The connection comes from the parent's provider factory and connection string and is
            ' not opened here. Each task receives it only through objCommand.
            sqlCnn = _pluginParent.DbPf.CreateConnection
            sqlCnn.ConnectionString = _pluginParent.dbDc.CnnStr

            Dim objLstDcs As ObservableCollection(Of BrariTro.BrariTroCls) = clsGlobal.AppSettings("lstDcs", New ObservableCollection(Of BrariTroCls))
            Dim lstFltrVals As ObservableCollection(Of String) = clsGlobal.AppSettings("lstFilterValues", New ObservableCollection(Of String))
            ' intFltrVals selects which stored filter is used.
            Dim intFltrVals As Integer = clsGlobal.AppSettings("intFilterValues", 0)
            Dim lstOrdBy As ObservableCollection(Of String) = clsGlobal.AppSettings("lstOrderBy", New ObservableCollection(Of String))

            ' The default filter applies when no filters are stored or the index is out of range.
            ' For example, two stored filters and an index of 2 fall back to this default.
            Dim strFltr As String = "$(Filename)=@(Filename)"
            If lstFltrVals.Count > 0 Then
                If intFltrVals < lstFltrVals.Count Then
                    strFltr = lstFltrVals(intFltrVals)
                End If
            End If
            Me._Filter = strFltr

            Dim strOrdBy As String = "Filename"
            If lstOrdBy.Count > 0 Then
                ' Example: {"Filename", "Path DESC"} becomes "Filename, Path DESC".
                strOrdBy = Join(lstOrdBy.ToArray, ", ")
            End If

            ' The filter command is built once and the same instance is passed to every task.
            Dim strCommand As IDbCommand = NcDataFilter.GetFilterCommand(_pluginParent.dbDc, _Filename, strFltr, strOrdBy, objLstDcs)

            objCommand = sqlCnn.CreateCommand()
            objCommand.CommandText = "SELECT * FROM MACHINE"

            Dim objTask As New MyTask(_pluginParent, MyTask.enumMyTask.mtForm, clsGlobal.AppResourceManager.GetString("msg_DataLoad", "Daten laden"))
            ' _objTask marks this run as the current load, which the identity check after Run
            ' relies on.
            Me._objTask = objTask
            Dim objLstDs As List(Of DataSet) = New List(Of DataSet)()

            For Each dcLoop As BrariTroCls In objLstDcs
                ' Only the first connection in the list sets _DataCnnKey1. For Oracle the initial
                ' catalog is used instead of the connection key, as in DataLoadAction.
                If Me._DataCnnKey1.Length = 0 Then
                    Dim s As String = dcLoop.DataCnnKey
                    If dcLoop.DataProviderType = enumDcPfType.Oracle Then
                        s = dcLoop.InitialCatalog
                    End If
                    Me._DataCnnKey1 = s
                End If

                ' DataSet.Clone copies structure only, so each task starts from an empty set with
                ' the same tables.
                Dim ds As DataSet = _objDs.Clone
                objLstDs.Add(ds)
                ' Each iteration gets its own dcLoop and ds, so every task fills a separate clone
                ' and no two tasks write to the same DataSet. The Task is created unstarted and
                ' only runs once objTask runs it.
                objTask.TaskAdd(New System.Threading.Tasks.Task(Sub() DataLoadAction(objTask, dcLoop, strCommand, objCommand, ds, bolLoadFiles)))
            Next
            ' Run is given the parent form's handle as owner and a timeout from
            ' TaskTimeoutDataLoad.
            objTask.Run(New WindowWrapper(_pluginParent.FrmHandle), clsGlobal.TaskTimeoutDataLoad)
            ' A reported error is shown, but the rows that did load are still merged afterwards.
            If objTask.ErrMsg.Length > 0 Then
                MsgBox(objTask.ErrMsg)
            End If
            ' Run's dialog runs the message loop: a load started there (Filename set again, e.g. by the part window when
            ' the files change) has replaced this one and filled _objDs, so this one's older rows are not merged.
            If Me._objTask IsNot objTask Then Exit Sub
            ' Releasing _objTask before merging lets a later load start cleanly.
            Me._objTask = Nothing

            ' Clones are merged in the order of lstDcs. AcceptChanges then marks the merged rows
            ' as unchanged, so they do not appear as added rows.
            For Each ds As DataSet In objLstDs
                _objDs.Merge(ds)
            Next
            _objDs.AcceptChanges()

        Catch ex As Exception
            ' SystemModal keeps the error box above other windows while the grids are still
            ' disabled.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        Finally
            ' The Finally block also runs after the early Exit Sub, so a superseded load still
            ' re-enables the grids and toolbar and disposes its command and connection.
            Me.UltraGrid1.EndUpdate()
            Me.UltraGrid2.EndUpdate()
            Me.UltraToolbarsManager1.Enabled = True

            Me.UltraGrid1.ResumeRowSynchronization()
            Me.UltraGrid1.EndUpdate()
            Me.UltraGrid1.EventManager.AllEventsEnabled = True

            Me.UltraGrid2.ResumeRowSynchronization()
            Me.UltraGrid2.EndUpdate()
            Me.UltraGrid2.EventManager.AllEventsEnabled = True

            Me.UltraGrid1.Enabled = True
            Me.UltraGrid2.Enabled = True

            Me.UltraGrid1.Refresh()
            Me.UltraGrid2.Refresh()

            sw.Stop()

            ' The command and connection are disposed here, after Run has returned.
            If objCommand IsNot Nothing Then objCommand.Dispose()
            If sqlCnn IsNot Nothing Then sqlCnn.Dispose()

            ' The elapsed time is stored before SetPluginParentCtrlCaption, which reads it into
            ' the caption.
            _swElapsedDuration = sw.Elapsed.Duration.ToString
            SetPluginParentCtrlCaption()
        End Try
    End Sub

End Class
