' Builds a dialog that lists, for each machine row in the configuration dataset, the files found
' in that machine's DIRE directory, grouped by base name. The user corrects one group's values in
' a one-row grid and then writes a corrected file into the machine's DIRT directory, after which
' the group's originals go to the recycle bin. Load creates the menus and grids, and Shown fills
' the tree. Selecting a node runs DataLoad, which reads the group's file into _NcOrg and the ITEM
' row. Each grid edit passes through UltraGrid2_DataChange and then DataCheck, which rebuilds
' _NcNew and enables OK only when its Check returns no text. Compare, Editor, Remove and OK all
' work on the group held in _n2, together with the _Machine and _DirT values that DataLoad set.
Imports System.IO
Imports System.Text
Imports Infragistics.Win.UltraWinGrid

Public Class dlgError
    ''' <summary>
    ''' Holds the number of group nodes summed over all machine nodes. TVNodeTextRefresh recomputes
    ''' it, and it fills the first placeholder of the window title.
    ''' </summary>
    Private _intErr As Integer = 0
    ''' <summary>
    ''' Code page passed to Encoding.GetEncoding when DataLoad reads a file, and handed on to
    ''' clsGlobal.NcFileCreateNew. The default of 0 selects the system default code page.
    ''' </summary>
    Public _NcFileEncoding As Integer = 0
    ''' <summary>
    ''' Path of the editor executable, plus a format string whose {0} receives the file to open.
    ''' Load disables both editor controls when the path does not name an existing file, and
    ''' File.Exists returns False for an empty string.
    ''' </summary>
    Public _Editor As String = ""
    Public _EditorArgs As String = ""
    ''' <summary>
    ''' Path of the compare executable, plus a format string whose {0} is the temporary rebuilt file
    ''' and {1} the file as found in the error directory.
    ''' </summary>
    Public _Compare As String = ""
    Public _CompareArgs As String = ""
    ''' <summary>
    ''' Dataset whose ITEM table holds the single row bound to UltraGrid2. It must exist before
    ''' UltraGridInit2 runs.
    ''' </summary>
    Dim _dsNc As clsDsNc = Nothing
    ''' <summary>
    ''' Values parsed from the selected group's file. DataLoad replaces this object on every load,
    ''' and its IsSet flags decide which grid cells may be edited.
    ''' </summary>
    Dim _NcOrg As clsNc = Nothing
    ''' <summary>
    ''' Values rebuilt from the grid row on each DataCheck. Compare and OK pass it to
    ''' NcFileCreateNew, and its "Filename" entry names the output file.
    ''' </summary>
    Dim _NcNew As clsNc = Nothing
    ''' <summary>
    ''' Machine ID and target directory of the selected group, copied from the tree by DataLoad.
    ''' When they are empty, no group is selected, and Compare, Editor and OK do nothing.
    ''' </summary>
    Dim _Machine As String = ""
    Dim _DirT As String = ""
    ''' <summary>
    ''' MACHINE table from the configuration. Its DIRT, DIRC and DIRE paths have their placeholders
    ''' expanded in Shown.
    ''' </summary>
    Dim _dtCM As DataTable = Nothing
    ''' <summary>
    ''' Group node (tree level 1) currently loaded. Every action reads its child nodes, whose Name
    ''' values are full file paths.
    ''' </summary>
    Dim _n2 As TreeNode = Nothing

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        NcFileCreateNewAndRemoveError()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgError_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    ''' <summary>
    ''' Order matters here. _dsNc must be created before UltraGridInit2 binds the second grid to its
    ''' ITEM table, and the OK controls start disabled until a DataCheck passes.
    ''' </summary>
    Private Sub dlgError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.SolreTix
            OK_Button.Image = My.Resources.Button_Accept.ToBitmap
            Cancel_Button.Image = My.Resources.Button_Cancel.ToBitmap
            btn_Compare.Image = My.Resources.Button_Compare.ToBitmap
            btn_Remove.Image = My.Resources.Button_Remove.ToBitmap
            btn_Editor.Image = My.Resources.Button_Editor.ToBitmap

            Me.WindowState = FormWindowState.Maximized
            TreeView1.Font = New Font("Consolas", 10)
            ' The menu items are built in code. Because the fields are declared WithEvents, the
            ' Handles clauses further down attach as soon as these assignments happen.
            _tsmi_Refresh = New ToolStripMenuItem(My.Resources.Button_Refresh_Text, My.Resources.Button_Refresh.ToBitmap())
            _tsmi_Editor = New ToolStripMenuItem(My.Resources.Button_Editor_Text, My.Resources.Button_Editor.ToBitmap())
            _tsmi_Compare = New ToolStripMenuItem(My.Resources.Button_Compare_Text, My.Resources.Button_Compare.ToBitmap())
            _tsmi_Remove = New ToolStripMenuItem(My.Resources.Button_Remove_Text, My.Resources.Button_Remove.ToBitmap())
            _tsmi_OK = New ToolStripMenuItem(My.Resources.Button_Accept_Text, My.Resources.Button_Accept.ToBitmap())
            _cms = New ContextMenuStrip
            _cms.Items.Add(_tsmi_Refresh)
            _cms.Items.Add(_tsmi_Editor)
            _cms.Items.Add(_tsmi_Compare)
            _cms.Items.Add(_tsmi_Remove)
            _cms.Items.Add(_tsmi_OK)
            TreeView1.ContextMenuStrip = _cms

            ' Mode 0 makes the spreadsheet grid read-only; it only serves as a lookup table for
            ' the edits in UltraGrid2.
            UltraGridInit(0)
            _dsNc = New clsDsNc
            _NcOrg = New clsNc
            _NcNew = New clsNc
            UltraGridInit2()

            _tsmi_OK.Enabled = False
            OK_Button.Enabled = False

            ' Each external tool is offered only if its configured executable exists at Load time.
            If Not System.IO.File.Exists(_Editor) Then
                _tsmi_Editor.Enabled = False
                btn_Editor.Enabled = False
            End If
            If Not System.IO.File.Exists(_Compare) Then
                _tsmi_Compare.Enabled = False
                btn_Compare.Enabled = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the configuration file and rebuilds the three-level tree: machine ID, then group base
    ''' name, then full file path. Errors are shown in a message box, and whatever tree was built so
    ''' far stays in place.
    ''' </summary>
    Private Sub dlgError_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim strDsFile As String
        Try
            ' Reset here as well, although TVNodeTextRefresh sets the final value after the tree
            ' is built.
            _intErr = 0
            strDsFile = clsGlobal.CfgDsFile
            Dim DsCfg As New clsDsCfg
            DsCfg.ReadXml(strDsFile)
            DsCfg.AcceptChanges()
            clsGlobal.DsLocalize(DsCfg)
            With TreeView1
                .Nodes.Clear()
                .HideSelection = False
                ' The DataRow values are overwritten with expanded paths and then accepted, so the
                ' rows do not appear as modified.
                _dtCM = DsCfg.Tables("MACHINE")
                For Each dr As DataRow In _dtCM.Rows
                    dr("DIRT") = clsGlobal.PathReplacePlaceholder(CStr(clsDbPf.NZ(dr("DIRT"), "")))
                    dr("DIRC") = clsGlobal.PathReplacePlaceholder(CStr(clsDbPf.NZ(dr("DIRC"), "")))
                    dr("DIRE") = clsGlobal.PathReplacePlaceholder(CStr(clsDbPf.NZ(dr("DIRE"), "")))
                Next
                _dtCM.AcceptChanges()
                For Each dr As DataRow In _dtCM.Rows
                    Dim Machine As String = CStr(clsDbPf.NZ(dr("ID"), ""))
                    Dim DirT As String = CStr(clsDbPf.NZ(dr("DIRT"), ""))
                    Dim DirC As String = CStr(clsDbPf.NZ(dr("DIRC"), ""))
                    Dim DirE As String = CStr(clsDbPf.NZ(dr("DIRE"), ""))
                    ' A machine whose DIRE directory is missing contributes no node at all.
                    If Directory.Exists(DirE) Then
                        Dim NcFiles As New List(Of String)
                        NcFiles.AddRange(Directory.GetFiles(DirE, "*.*", IO.SearchOption.TopDirectoryOnly))
                        Dim ToolFiles As New List(Of String)
                        ' The loop runs backwards so that RemoveAt does not shift entries not yet
                        ' visited. Tool files leave NcFiles, so they never open a group of their
                        ' own.
                        For a As Integer = NcFiles.Count - 1 To 0 Step -1
                            If clsGlobal.IsToolFile(NcFiles(a)) Then
                                ToolFiles.Add(NcFiles(a))
                                NcFiles.RemoveAt(a)
                            End If
                        Next
                        ' Grouping ignores case, so two files whose names without extension differ
                        ' only in case share one list, keyed by the first spelling seen.
                        Dim NcFilesD As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
                        For Each strSourceFile As String In NcFiles
                            Dim strFnOhneExtension As String = clsGlobal.MyGetFileNameWithoutExtension(strSourceFile)
                            Dim strExt As String = clsGlobal.MyGetExtension(strSourceFile).ToLower
                            Dim bol2htm As Boolean = False
                            If NcFilesD.ContainsKey(strFnOhneExtension) Then
                                If bol2htm Then
                                    NcFilesD(strFnOhneExtension).Insert(0, strSourceFile)
                                Else
                                    NcFilesD(strFnOhneExtension).Add(strSourceFile)
                                End If
                            Else
                                NcFilesD(strFnOhneExtension) = New List(Of String)({strSourceFile})
                            End If
                        Next

                        ' The tool file is derived only from the first file in each group. When it
                        ' is present in the directory, it is appended to that group's list.
                        For Each kvp As KeyValuePair(Of String, List(Of String)) In NcFilesD
                            Dim strNcDummy As String = kvp.Value(0)
                            Dim strToolFileDummy As String = clsGlobal.GetToolFileFromNcFile(strNcDummy)
                            If ToolFiles.Contains(strToolFileDummy, StringComparer.OrdinalIgnoreCase) Then
                                kvp.Value.Add(ToolFiles.Find(Function(s) s.Equals(strToolFileDummy, StringComparison.OrdinalIgnoreCase)))
                            End If
                        Next

                        ' Only machines with at least one group get a node. The ContainsKey lookup
                        ' merges rows that share a machine ID into one node.
                        If NcFilesD.Count > 0 Then
                            Dim n As TreeNode
                            If .Nodes.ContainsKey(Machine) Then
                                n = .Nodes(Machine)
                            Else
                                n = .Nodes.Add(Machine, Machine)
                            End If
                            For Each kvp As KeyValuePair(Of String, List(Of String)) In NcFilesD
                                Dim strKey As String = kvp.Key
                                Dim n2 As TreeNode
                                If n.Nodes.ContainsKey(strKey) Then
                                    n2 = n.Nodes(strKey)
                                Else
                                    ' The Tag keeps the DIRT path of the row that first created
                                    ' this group node; DataLoad later copies it into _DirT.
                                    n2 = n.Nodes.Add(strKey, strKey)
                                    n2.Tag = DirT
                                End If
                                For Each strNcFile As String In kvp.Value
                                    ' Each file node's key and text are both the full path. The
                                    ' double-click, delete and copy code reads paths back from
                                    ' Name.
                                    n2.Nodes.Add(strNcFile, strNcFile)
                                    n2.Collapse()
                                Next
                            Next
                            n.Expand()
                        End If
                    End If
                Next
                ' Node texts are only finalised here, after every machine has been added, because
                ' they include child counts.
                TVNodeTextRefresh()
                .Focus()
            End With
        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Configures UltraGrid1 over clsGlobal.DtXlsx. Mode 1 allows updates only, mode 2 also allows
    ''' adding and deleting, and any other value makes the grid read-only. UltraGrid2_DataChange
    ''' later reads this DataSource back as a DataTable, so it has to stay a DataTable.
    ''' </summary>
    Private Sub UltraGridInit(intAllowUpdate As Integer)
        Try
            With UltraGrid1
                .Text = ""
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red

                If intAllowUpdate = 1 Then
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                ElseIf intAllowUpdate = 2 Then
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                Else
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                End If

                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
                ' Alternate-row colours are filled in only when nothing has set them already.
                If .DisplayLayout.Override.RowAlternateAppearance.BackColor.IsEmpty Then .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                If .DisplayLayout.Override.RowAlternateAppearance.ForeColor.IsEmpty Then .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None

                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                ' The filter row matches by "contains" and re-filters on every keystroke in a
                ' filter cell.
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterRowAppearance.BackColor = Color.Ivory
                .DisplayLayout.Override.FilterRowAppearanceActive.BackColor = Color.LightGoldenrodYellow
                .DataSource = clsGlobal.DtXlsx
                .DisplayLayout.UseFixedHeaders = True
                .DisplayLayout.PerformAutoResizeColumns(False, Infragistics.Win.UltraWinGrid.PerformAutoSizeType.VisibleRows)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A selects all rows through clsUltraGrid.SelectAll instead of the grid's default
            ' handling.
            If e.Control And e.KeyCode = Keys.A Then
                clsUltraGrid.SelectAll(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' A click that is not a right-click on a row selector commits any pending cell edit with
    ''' UpdateData.
    ''' </summary>
    Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim ui As Infragistics.Win.UIElement = CType(sender, UltraGrid).DisplayLayout.UIElement.LastElementEntered
            If ui Is Nothing Then Exit Sub
            If TypeOf (ui) Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If e.Button <> Windows.Forms.MouseButtons.Right Then
                    UltraGrid1.UpdateData()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim tv As TreeView = CType(sender, TreeView)
                ' A right-click first selects the node under the pointer, so the context menu and
                ' AfterSelect act on that node. HitTest returns Nothing over empty space.
                tv.SelectedNode = tv.HitTest(e.X, e.Y).Node
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Only file nodes (level 2) react to a double-click. They open Explorer with the file's path,
    ''' which is stored in the node's Name.
    ''' </summary>
    Private Sub TreeView1_NodeMouseDoubleClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseDoubleClick
        Try
            Dim tn As TreeNode = Nothing
            If e.Node.Level = 0 Then

            ElseIf e.Node.Level = 1 Then

            ElseIf e.Node.Level = 2 Then
                tn = e.Node
            End If
            If Not IsNothing(tn) Then
                ShellExplorer(tn.Name)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Starts Explorer and returns its process ID, or 0 if the path exists neither as a file nor as
    ''' a directory, or if starting fails. For example, an existing file C:\x\a.nc gives the
    ''' arguments /n,/e,/select,"C:\x\a.nc", which opens a new window with that file highlighted.
    ''' </summary>
    Private Function ShellExplorer(Path As String) As Integer
        Try
            Dim strPara As String = Nothing
            If IO.File.Exists(Path) Then
                strPara = String.Format("/n,/e,/select,""{0}""", Path)
            ElseIf IO.Directory.Exists(Path) Then
                strPara = String.Format("/n,/e,""{0}""", Path)
            Else
                Return 0
            End If
            Dim psi As New ProcessStartInfo("explorer.exe")
            psi.Arguments = strPara
            ' With UseShellExecute False, explorer.exe is started directly, and the system search
            ' path resolves it.
            psi.UseShellExecute = False
            Dim p As Process = Process.Start(psi)
            If Not IsNothing(p) Then
                Return p.Id
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
            Return 0
        End Try
    End Function

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Try
            ' Both branches are empty; every selection falls through to the node mapping below.
            Select Case e.Action
                Case TreeViewAction.ByKeyboard

                Case TreeViewAction.ByMouse

            End Select
            ' Maps any node to a group node: a machine node becomes its first group, a group stays
            ' itself, and a file node becomes its parent. A machine without children yields
            ' Nothing, which clears the editor.
            Dim n As TreeNode = Nothing
            If e.Node.Level = 0 Then
                If e.Node.Nodes.Count > 0 Then
                    n = e.Node.Nodes.Item(0)
                End If
            ElseIf e.Node.Level = 1 Then
                n = e.Node
            ElseIf e.Node.Level = 2 Then
                n = e.Node.Parent
            End If
            ' With bolRefresh False, DataLoad returns at once when the same group is already
            ' loaded, so grid edits survive moving between that group's nodes.
            DataLoad(n, False)
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Turns UltraGrid2 into a one-record form over _dsNc.ITEM. It also attaches lookup dropdowns,
    ''' built from the spreadsheet table, to the "#00" and "#02" columns.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid2
                .Location = New Point(0, 0)
                .Text = ""
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Default
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.SelectedAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.ActiveAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.UseFixedHeaders = True
                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                ' With OnUpdate, cell edits reach the DataRow only when UpdateData runs. That is
                ' why the mouse handlers call UpdateData before the menu actions read the row.
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
                .DataSource = _dsNc
                .DataMember = "ITEM"

                If .DisplayLayout.Override.CellAppearance.BackColor.IsEmpty Then .DisplayLayout.Override.CellAppearance.BackColor = Color.White
                If .DisplayLayout.Override.CellAppearance.ForeColor.IsEmpty Then .DisplayLayout.Override.CellAppearance.ForeColor = Color.Black
                .DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
                .DisplayLayout.UseFixedHeaders = True
                .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red
                .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.RowSpacingBefore = 10
                .DisplayLayout.Override.RowSpacingAfter = 20
                .DisplayLayout.Override.CellSpacing = 1
                ' Column layout stacks the visible columns vertically. OriginX stays 0 and OriginY
                ' grows by 2 for each visible column, so the first three sit at Y 0, 2 and 4, each
                ' spanning 2 by 2 cells with its label on top.
                For Each band_loopVariable As Infragistics.Win.UltraWinGrid.UltraGridBand In .DisplayLayout.Bands
                    band_loopVariable.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout
                    band_loopVariable.RowLayoutLabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.Top
                    band_loopVariable.RowLayoutLabelStyle = Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle.WithCellData
                    Dim i As Integer = 0
                    Dim j As Integer = 0
                    For l As Integer = 0 To band_loopVariable.Columns.Count - 1
                        With band_loopVariable
                            If Not .Columns(l).Hidden Then
                                With .Columns(l).RowLayoutColumnInfo
                                    .LabelSpan = 1
                                    .OriginX = i
                                    .OriginY = j
                                    .SpanX = 2
                                    .SpanY = 2
                                    j = j + 2
                                End With
                            End If
                        End With
                    Next
                Next
                ' The "#00" list is sorted by project and then drawing number. DropDownValidate
                ' only accepts values present in the list. UltraGrid2_DataChange later reads the
                ' ProjectNumber, DrawingNumber and Name cells of its active row.
                Dim ProjectNumberView As DataTable = clsGlobal.DtXlsx.GetDtSort("ProjectNumber ASC, DrawingNumber ASC")
                Dim dd0 As New UltraDropDown
                With dd0
                    .Name = "#00"
                    .DataSource = ProjectNumberView
                    .ValueMember = "ProjectNumber"
                    .DisplayMember = "ProjectNumber"
                End With
                ' If ITEM has no "#00" or "#02" column, this lookup throws, and the catch below
                ' reports the error.
                .DisplayLayout.Bands(0).Columns("#00").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .DisplayLayout.Bands(0).Columns("#00").ValueList = dd0

                ' The "#02" list holds the same rows, sorted by drawing number first, so its
                ' active row supplies the matching project number and name.
                Dim DrawingNumberView As DataTable = clsGlobal.DtXlsx.GetDtSort("DrawingNumber ASC, ProjectNumber ASC")
                Dim dd2 As New UltraDropDown
                With dd2
                    .Name = "#02"
                    .DataSource = DrawingNumberView
                    .ValueMember = "DrawingNumber"
                    .DisplayMember = "DrawingNumber"
                End With
                .DisplayLayout.Bands(0).Columns("#02").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .DisplayLayout.Bands(0).Columns("#02").ValueList = dd2
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Picking a dropdown item and committing a cell both go through UltraGrid2_DataChange, so
    ''' dependent columns and validation follow either kind of edit.
    ''' </summary>
    Private Sub UltraGrid2_AfterCellListCloseUp(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid2.AfterCellListCloseUp
        UltraGrid2_DataChange(sender, e)
    End Sub

    Private Sub UltraGrid2_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid2.AfterCellUpdate
        UltraGrid2_DataChange(sender, e)
    End Sub

    ''' <summary>
    ''' A click on the row selector, the error icon or an image first commits pending edits. A
    ''' right-click then opens the tree's context menu at the pointer, so the grid offers the same
    ''' actions.
    ''' </summary>
    Private Sub UltraGrid2_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid2.MouseUp
        Try
            Dim ui As Infragistics.Win.UIElement = CType(sender, UltraGrid).DisplayLayout.UIElement.LastElementEntered
            If ui Is Nothing Then Exit Sub
            If TypeOf ui Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Or TypeOf ui Is Infragistics.Win.UltraWinGrid.DataErrorIconUIElement Or TypeOf ui Is Infragistics.Win.ImageUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraGrid2.UpdateData()
                    _cms.Show(CType(sender, Control), e.X, e.Y)
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    UltraGrid2.UpdateData()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Re-validates the single ITEM row. Fields present in the file (IsSet in _NcOrg) become
    ''' editable and all others are greyed out. The values of set fields are copied into a fresh
    ''' _NcNew, and its Check result decides whether OK is enabled. Grid row 0 must exist; otherwise
    ''' the index fails and the catch reports it.
    ''' </summary>
    Private Sub DataCheck()
        Try
            Dim drNc As DataRow = CType(UltraGrid2.Rows(0).ListObject, DataRowView).Row
            ' Old row and column errors are cleared first, so a now-valid row loses its red marks.
            drNc.ClearErrors()

            _NcNew = New clsNc

            For Each cell As UltraGridCell In UltraGrid2.Rows(0).Cells
                If _NcOrg.ContainsKey(cell.Column.Key) Then
                    If _NcOrg(cell.Column.Key).IsSet Then
                        cell.Activation = Activation.AllowEdit
                        cell.Appearance.ResetBackColor()
                    Else
                        cell.Activation = Activation.Disabled
                        cell.Appearance.BackColor = SystemColors.Control
                    End If
                End If
            Next

            ' Only fields that the file actually contained are copied, so a value typed into a
            ' field the file lacked never reaches _NcNew.
            For Each col As DataColumn In drNc.Table.Columns
                If _NcNew.ContainsKey(col.ColumnName) Then
                    If _NcOrg(col.ColumnName).IsSet Then
                        _NcNew(col.ColumnName).NcValue = drNc(col.ColumnName).ToString
                    End If
                End If
            Next

            ' An empty string from Check means the row is valid. Any other text becomes the row
            ' error, and each field's own Err list is joined with CRLF into a column error, which
            ' the grid paints red through SupportDataErrorInfo.
            Dim strErr As String = _NcNew.Check

            If strErr.Length = 0 Then
                _tsmi_OK.Enabled = True
                OK_Button.Enabled = True
            Else
                _tsmi_OK.Enabled = False
                OK_Button.Enabled = False
                drNc.RowError = strErr
                For Each col As DataColumn In drNc.Table.Columns
                    If _NcNew.ContainsKey(col.ColumnName) Then
                        If _NcNew(col.ColumnName).Err.Count > 0 Then
                            drNc.SetColumnError(col, String.Join(vbCrLf, _NcNew(col.ColumnName).Err.ToArray))
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    Private Sub btn_Compare_Click(sender As Object, e As EventArgs) Handles btn_Compare.Click
        Compare()
    End Sub

    Private Sub btn_Editor_Click(sender As Object, e As EventArgs) Handles btn_Editor.Click
        Editor()
    End Sub

    Private Sub btn_Remove_Click(sender As Object, e As EventArgs) Handles btn_Remove.Click
        NcFilesRemove()
    End Sub

    ''' <summary>
    ''' Rewrites the node texts as fixed-width columns for the Consolas font. For example, a machine
    ''' "M1" with 4 groups becomes "M1" padded to 26 characters, followed by " (  4)". _intErr
    ''' becomes the sum of the group counts, and the title shows it together with _Machine and the
    ''' loaded Filename.
    ''' </summary>
    Private Sub TVNodeTextRefresh()
        With TreeView1
            _intErr = 0
            For Each n1 As TreeNode In .Nodes
                For Each n2 As TreeNode In n1.Nodes
                    n2.Text = n2.Name.PadRight(23, " "c) & " (" & n2.Nodes.Count.ToString.PadLeft(3, " "c) & ")"
                Next
                n1.Text = n1.Name.PadRight(26, " "c) & " (" & n1.Nodes.Count.ToString.PadLeft(3, " "c) & ")"
                n1.ForeColor = Color.DarkBlue
                n1.NodeFont = New Font("Consolas", 10, FontStyle.Bold)
                _intErr += n1.Nodes.Count
            Next
            ' _NcOrg must not be Nothing here. Load creates it and DataLoad replaces it, so this
            ' call is only valid after Load.
            Me.Text = String.Format(My.Resources.dlgError_Text, _intErr, _Machine, _NcOrg("Filename").NcValue)
        End With
    End Sub

    ''' <summary>
    ''' Assigned in Load; the WithEvents declaration is what lets the Handles clauses below fire.
    ''' </summary>
    Private WithEvents _cms As ContextMenuStrip
    Private WithEvents _tsmi_Refresh As ToolStripMenuItem
    Private WithEvents _tsmi_Editor As ToolStripMenuItem
    Private WithEvents _tsmi_Compare As ToolStripMenuItem
    Private WithEvents _tsmi_Remove As ToolStripMenuItem
    Private WithEvents _tsmi_OK As ToolStripMenuItem

    ''' <summary>
    ''' Forces a reload of the current group even though it is unchanged. The file is read again and
    ''' any grid edits are discarded.
    ''' </summary>
    Private Sub _tsmi_Refresh_Click(sender As Object, e As EventArgs) Handles _tsmi_Refresh.Click
        DataLoad(_n2, True)
    End Sub

    Private Sub _tsmi_Compare_Click(sender As Object, e As EventArgs) Handles _tsmi_Compare.Click
        Compare()
    End Sub

    Private Sub _tsmi_Editor_Click(sender As Object, e As EventArgs) Handles _tsmi_Editor.Click
        Editor()
    End Sub

    Private Sub _tsmi_Remove_Click(sender As Object, e As EventArgs) Handles _tsmi_Remove.Click
        NcFilesRemove()
    End Sub

    Private Sub _tsmi_OK_Click(sender As Object, e As EventArgs) Handles _tsmi_OK.Click
        NcFileCreateNewAndRemoveError()
    End Sub

    ''' <summary>
    ''' Writes the corrected content into a temporary file and opens the compare tool on it and the
    ''' original. The candidate is the last file of the group that is neither HTML nor a tool file.
    ''' The temporary name is the new Filename plus that file's lowercased extension; for example,
    ''' Filename B12 with ".NC" gives TmpDir\B12.nc.
    ''' </summary>
    Private Sub Compare()
        Try
            If IsNothing(_n2) Then Exit Sub
            If IsNothing(_NcNew) Then Exit Sub
            If _Machine.Length = 0 Then Exit Sub
            If _DirT.Length = 0 Then Exit Sub
            Dim strFnNeu As String = _NcNew("Filename").NcValue
            Dim strP As String = _n2.Name
            Dim strFnC As String = ""
            Dim strFnL As String = ""
            For Each n As TreeNode In _n2.Nodes
                Dim strT As String = n.Name
                Dim strExt As String = clsGlobal.MyGetExtension(strT).ToLower
                Dim bolHtml As Boolean = strExt.EndsWith(".html", StringComparison.CurrentCultureIgnoreCase)
                Dim bolTool As Boolean = clsGlobal.IsToolFile(strT)
                If bolTool Then
                ElseIf bolHtml Then
                Else
                    strFnC = strT
                    strFnL = IO.Path.Combine(clsGlobal.TmpDir, strFnNeu & strExt)
                End If
            Next

            If strFnL.Length > 0 Then
                ' NcFileCreateNew receives both the new and the original values along with the
                ' encoding, and the compare format receives the temporary file as {0} and the
                ' source file as {1}.
                clsGlobal.NcFileCreateNew(strFnL, strFnC, _NcNew, _NcOrg, _NcFileEncoding)
                clsGlobal.ShellNew(_Compare, String.Format(_CompareArgs, strFnL, strFnC), ProcessWindowStyle.Maximized)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the group's file in the external editor, using the same candidate rule as Compare.
    ''' strFnL serves only to confirm that a candidate was found; the editor receives the source
    ''' path strFnC.
    ''' </summary>
    Private Sub Editor()
        Try
            If IsNothing(_n2) Then Exit Sub
            If IsNothing(_NcNew) Then Exit Sub
            If _Machine.Length = 0 Then Exit Sub
            If _DirT.Length = 0 Then Exit Sub
            Dim strFnNeu As String = _NcNew("Filename").NcValue
            Dim strP As String = _n2.Name
            Dim strFnC As String = ""
            Dim strFnL As String = ""
            For Each n As TreeNode In _n2.Nodes
                Dim strT As String = n.Name
                Dim strExt As String = clsGlobal.MyGetExtension(strT).ToLower
                Dim intTyp As Integer = 0
                Dim bolHtml As Boolean = strExt.EndsWith(".html", StringComparison.CurrentCultureIgnoreCase)
                Dim bolTool As Boolean = clsGlobal.IsToolFile(strT)
                If intTyp <> 0 Then
                    IO.Path.Combine(clsGlobal.TmpDir, strFnNeu & strExt)
                ElseIf Not bolHtml And Not bolTool Then
                    strFnC = strT
                    strFnL = IO.Path.Combine(clsGlobal.TmpDir, strFnNeu & strExt)
                End If
            Next

            If strFnL.Length > 0 Then
                clsGlobal.ShellNew(_Editor, String.Format(_EditorArgs, strFnC), ProcessWindowStyle.Maximized)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, sends every file of the selected group to the recycle bin, then removes
    ''' the group node and, if it is now empty, its machine node. Because ThrowException is set,
    ''' cancelling a delete dialog raises an exception into the inner catch; files already recycled
    ''' stay recycled and the tree is not changed.
    ''' </summary>
    Private Sub NcFilesRemove()
        Try
            Dim strP As String = ""
            Try
                If IsNothing(_n2) Then Exit Sub
                strP = _n2.Name
                If MsgBox(String.Format(My.Resources.msg_NcFilesRemove, strP), vbYesNo) = vbNo Then Exit Sub
                For Each n3 As TreeNode In _n2.Nodes
                    Dim strTmp As String = n3.Name
                    If IO.File.Exists(strTmp) Then
                        My.Computer.FileSystem.DeleteFile(strTmp, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.ThrowException)
                    End If
                Next

                ' The parent is kept before the group is removed, because _n2.Parent is no longer
                ' available once the node is detached.
                Dim n2 As TreeNode = _n2.Parent
                _n2.Remove()

                If n2.Nodes.Count = 0 Then
                    n2.Remove()
                End If

                TVNodeTextRefresh()
                Exit Sub
            Catch ex As Exception
                MsgBox(ex.Message, vbOKOnly Or vbCritical)
            End Try
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the selected group after confirmation. The corrected file is written into _DirT as
    ''' the new Filename plus the original extension, the tool file is copied with the old group
    ''' name replaced, and every original is then recycled. Writing and copying happen before
    ''' deleting, so a failure or a cancelled copy dialog stops at the catch while the originals
    ''' remain.
    ''' </summary>
    Private Sub NcFileCreateNewAndRemoveError()
        Try
            If IsNothing(_n2) Then Exit Sub
            If IsNothing(_NcNew) Then Exit Sub
            If _Machine.Length = 0 Then Exit Sub
            If _DirT.Length = 0 Then Exit Sub

            Dim strP As String = _NcNew("Filename").NcValue
            Dim strP2 As String = _n2.Name
            If MsgBox(String.Format(My.Resources.msg_NcToTransfer, strP, _DirT), vbYesNo) = vbNo Then Exit Sub

            Dim strFnC As String = ""
            Dim strFnL As String = ""
            Dim strFnS As String = ""
            Dim strFnT As String = ""
            Dim strFnTl As String = ""
            Dim strFnOTl As String = ""
            For Each n As TreeNode In _n2.Nodes
                Dim strT As String = n.Name
                ' Unlike in Compare, the extension keeps its original case here, so the output
                ' name carries the source extension unchanged.
                Dim strExt As String = clsGlobal.MyGetExtension(strT)
                Dim intTyp As Integer = 0
                Dim bolHtml As Boolean = strExt.EndsWith(".html", StringComparison.CurrentCultureIgnoreCase)
                Dim bolTool As Boolean = clsGlobal.IsToolFile(strT)
                If intTyp <> 0 Then
                    strFnS = strT
                    strFnT = IO.Path.Combine(_DirT, strP & strExt)
                ElseIf bolHtml Then
                Else
                    If bolTool Then
                        strFnTl = strT
                        Dim strF As String = System.IO.Path.GetFileName(strFnTl)
                        ' The old group name is replaced case-insensitively wherever it appears in
                        ' the tool file's name; for example, A100.tl becomes B200.tl when the new
                        ' Filename is B200.
                        strF = Replace(strF, strP2, strP, , , CompareMethod.Text)
                        strFnOTl = IO.Path.Combine(_DirT, strF)
                    Else
                        strFnC = strT
                        strFnL = IO.Path.Combine(_DirT, strP & strExt)
                    End If
                End If
            Next

            If strFnL.Length > 0 Then
                clsGlobal.NcFileCreateNew(strFnL, strFnC, _NcNew, _NcOrg, _NcFileEncoding)
            End If
            If strFnT.Length > 0 Then
                My.Computer.FileSystem.CopyFile(strFnS, strFnT, FileIO.UIOption.AllDialogs)
            End If
            If strFnOTl.Length > 0 Then
                My.Computer.FileSystem.CopyFile(strFnTl, strFnOTl, FileIO.UIOption.AllDialogs)
            End If

            ' The deletion loop covers all children, including the HTML report that was not
            ' copied.
            For Each n3 As TreeNode In _n2.Nodes
                Dim strTmp As String = n3.Name
                If IO.File.Exists(strTmp) Then
                    My.Computer.FileSystem.DeleteFile(strTmp, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.ThrowException)
                End If
            Next

            ' The parent is taken before removal, as in NcFilesRemove. An emptied machine node
            ' disappears, and TVNodeTextRefresh updates the counts and the title.
            Dim n2 As TreeNode = _n2.Parent
            _n2.Remove()

            If n2.Nodes.Count = 0 Then
                n2.Remove()
            End If

            TVNodeTextRefresh()

        Catch ex As Exception
            MsgBox(ex.Message, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps "#FILENAME", "#00", "#02" and "#01" consistent after one of them changes. It looks
    ''' values up in the spreadsheet table or in the active dropdown row and writes changes into the
    ''' bound ITEM row. Only columns whose _NcOrg field IsSet are rewritten, except "#FILENAME" and
    ''' the direct "#00" clear.
    ''' </summary>
    Private Sub UltraGrid2_DataChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs)
        Try
            If e.Cell.Column.Key = "#FILENAME" Then
                Dim strFilename As String = e.Cell.Row.Cells("#FILENAME").Value.ToString
                Dim strP As String = e.Cell.Row.Cells("#00").Value.ToString
                Dim strZ As String = e.Cell.Row.Cells("#02").Value.ToString
                Dim strN As String = e.Cell.Row.Cells("#01").Value.ToString
                ' Editing the filename derives a project number from it. The first lookup keeps
                ' the current drawing number if that pair exists, and the quotes are doubled
                ' because DataTable.Select takes a filter expression.
                Dim strPNew As String = clsGlobal.GetProjectNumber(e.Cell.Text)
                Dim strZNew As String = ""
                Dim strNNew As String = ""
                Dim dt As DataTable = CType(UltraGrid1.DataSource, DataTable)
                Dim drS As DataRow() = dt.Select("ProjectNumber='" & strPNew.Replace("'", "''") & "' AND DrawingNumber='" & strZ.Replace("'", "''") & "'")
                ' If the pair is unknown, the first row of that project supplies the drawing
                ' number and name. If the project itself is unknown, all three new values stay
                ' empty, so the set fields are cleared.
                If drS.Length = 0 Then
                    drS = dt.Select("ProjectNumber='" & strPNew.Replace("'", "''") & "'")
                    If drS.Length > 0 Then
                        For Each dr As DataRow In drS
                            strZNew = CStr(clsDbPf.NZ(dr("DrawingNumber"), ""))
                            strNNew = CStr(clsDbPf.NZ(dr("Name"), ""))
                            Exit For
                        Next
                    Else
                        strPNew = ""
                    End If
                Else
                    strZNew = strZ
                    strNNew = strN
                End If
                If strPNew <> strP And _NcOrg("#00").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#00") = strPNew
                End If
                If strZNew <> strZ And _NcOrg("#02").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#02") = strZNew
                End If
                If strNNew <> strN And _NcOrg("#01").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#01") = strNNew
                End If
            ElseIf e.Cell.Column.Key = "#00" Then
                Dim strFilename As String = e.Cell.Row.Cells("#FILENAME").Value.ToString
                Dim strZ As String = e.Cell.Row.Cells("#02").Value.ToString
                Dim strN As String = e.Cell.Row.Cells("#01").Value.ToString
                Dim strPNew As String = ""
                Dim strZNew As String = ""
                Dim strFilenameNew As String = ""
                Dim strNNew As String = ""
                ' The cast relies on UltraGridInit2 having attached an UltraDropDown to this
                ' column. ActiveRow is the row the user picked.
                Dim dd As UltraDropDown = CType(e.Cell.ValueListResolved, UltraDropDown)
                If Not IsNothing(dd.ActiveRow) Then
                    strPNew = dd.ActiveRow.Cells("ProjectNumber").Text
                    strZNew = dd.ActiveRow.Cells("DrawingNumber").Text
                    ' The filename is rewritten through GetNcFilenameChange for the new project
                    ' number. When no row is active, every new value stays empty, and a differing
                    ' filename is overwritten with empty text.
                    strFilenameNew = clsGlobal.GetNcFilenameChange(strFilename, strPNew)
                    strNNew = dd.ActiveRow.Cells("Name").Text
                End If
                If strFilenameNew <> strFilename Then
                    _dsNc.Tables("ITEM").Rows(0)("#FILENAME") = strFilenameNew
                End If
                If strZNew <> strZ And _NcOrg("#02").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#02") = strZNew
                End If
                If strNNew <> strN And _NcOrg("#01").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#01") = strNNew
                End If
            ElseIf e.Cell.Column.Key = "#02" Then
                Dim strFilename As String = e.Cell.Row.Cells("#FILENAME").Value.ToString
                Dim strP As String = e.Cell.Row.Cells("#00").Value.ToString
                Dim strN As String = e.Cell.Row.Cells("#01").Value.ToString
                Dim strPNew As String = ""
                Dim strZNew As String = ""
                Dim strFilenameNew As String = ""
                Dim strNNew As String = ""
                Dim dd As UltraDropDown = CType(e.Cell.ValueListResolved, UltraDropDown)
                ' Without an active dropdown row, "#00" is cleared directly. The remaining new
                ' values stay empty and are written like in the "#00" case.
                If IsNothing(dd.ActiveRow) Then
                    _dsNc.Tables("ITEM").Rows(0)("#00") = ""
                Else
                    strPNew = dd.ActiveRow.Cells("ProjectNumber").Text
                    strZNew = dd.ActiveRow.Cells("DrawingNumber").Text
                    strFilenameNew = clsGlobal.GetNcFilenameChange(strFilename, strPNew)
                    strNNew = dd.ActiveRow.Cells("Name").Text
                End If
                If strFilenameNew <> strFilename Then
                    _dsNc.Tables("ITEM").Rows(0)("#FILENAME") = strFilenameNew
                End If
                If strPNew <> strP And _NcOrg("#00").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#00") = strPNew
                End If
                If strNNew <> strN And _NcOrg("#01").IsSet Then
                    _dsNc.Tables("ITEM").Rows(0)("#01") = strNNew
                End If
            Else
                Dim strText As String = e.Cell.Text
                Dim strKey As String = e.Cell.Column.Key
            End If
            ' Every change is re-validated so that the error marks and the OK controls follow the
            ' current row.
            DataCheck()
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Loads group node n into the form: the HTML report goes to the browser, the file text to the
    ''' text box, and the parsed values to _NcOrg and a fresh ITEM row. Nothing resets the selection
    ''' state. The call returns early when the same group Name is already loaded, unless bolRefresh
    ''' is set.
    ''' </summary>
    Public Sub DataLoad(ByRef n As TreeNode, bolRefresh As Boolean)
        Try
            If Not IsNothing(n) And Not IsNothing(_n2) AndAlso Not bolRefresh AndAlso _n2.Name = n.Name Then
                Exit Sub
            End If
            ' The row and the original values are discarded before anything is read, so a failed
            ' read leaves an empty form rather than stale data.
            _dsNc.Tables("ITEM").Clear()
            _NcOrg = New clsNc
            If IsNothing(n) Then
                _n2 = Nothing
                _Machine = ""
                _DirT = ""
                WebBrowser1.Navigate("about:blank")
                TextBox1.Text = ""
            Else
                _n2 = n
                _Machine = n.Parent.Name
                _DirT = CStr(n.Tag)
                Dim strFn As String = ""
                Dim strFnNc As String = ""
                ' If a group holds several HTML files or several data files, the last one in node
                ' order wins.
                For Each n2 As TreeNode In n.Nodes
                    If clsGlobal.MyGetExtension(n2.Name).ToLower.EndsWith(".html", StringComparison.CurrentCultureIgnoreCase) Then
                        strFn = n2.Name
                    ElseIf clsGlobal.IsToolFile(n2.Name) Then
                        Dim strTmp As String = n2.Name
                    Else
                        strFnNc = n2.Name
                    End If
                Next
                If strFn.Length > 0 Then
                    WebBrowser1.Navigate("file:///" & strFn.Replace("\", "/"))
                Else
                    WebBrowser1.Navigate("about:blank")
                End If
                If strFnNc.Length > 0 Then
                    Dim enc As Encoding = Encoding.GetEncoding(_NcFileEncoding)
                    Dim strTmp As String = IO.File.ReadAllText(strFnNc, enc)
                    ' Filename and ProjectNumber come from the group name, and GetValsFromTxtFile
                    ' then parses the file text. The IsSet flags from this parse drive DataCheck
                    ' and DataChange.
                    _NcOrg("Filename").NcValue = n.Name
                    _NcOrg("ProjectNumber").NcValue = clsGlobal.GetProjectNumber(n.Name)
                    _NcOrg.GetValsFromTxtFile(strTmp)
                    ' Text containing no CRLF at all gets its bare LFs converted so that the
                    ' multi-line TextBox shows line breaks. Text that already contains any CRLF is
                    ' left unchanged.
                    If strTmp.IndexOf(vbCrLf) = -1 Then strTmp = strTmp.Replace(vbLf, vbCrLf)
                    TextBox1.Text = strTmp
                    ' The first column receives the group name. Every column whose name is a key
                    ' in _NcOrg then takes that field's value.
                    Dim NewRow As DataRow = _dsNc.Tables("ITEM").Rows.Add(New Object() {n.Name})
                    For Each col As DataColumn In NewRow.Table.Columns
                        If _NcOrg.ContainsKey(col.ColumnName) Then
                            NewRow(col.ColumnName) = _NcOrg(col.ColumnName).NcValue
                        End If
                    Next
                    ' Accepting changes marks the loaded values as the baseline before DataCheck
                    ' sets errors on the row.
                    _dsNc.AcceptChanges()
                    DataCheck()
                Else
                    TextBox1.Text = ""
                    _dsNc.Tables("ITEM").Rows.Add(New Object() {n.Name})
                    DataCheck()
                    _dsNc.AcceptChanges()
                End If
            End If
            ' The title uses the format resource with the group count, the machine and the loaded
            ' Filename, which is empty after a reset.
            Me.Text = String.Format(My.Resources.dlgError_Text, _intErr, _Machine, _NcOrg("Filename").NcValue)
        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly Or vbCritical)
        End Try
    End Sub
End Class
