' Builds and edits a bill-of-materials tree in an UltraTree. Each node's Erzeugnis_Kennzeichen
' cell types it as EZ (the root), TS or BG, and the insert helpers keep TS children ahead of BG
' children. On load the form takes a name and paths from CmdDic, rebuilds the tree from the job
' XML, makes sure there is an EZ root and fills that root's header cells from the ncdata table of
' the caminfo XML. Context-menu actions insert, copy, cut, paste, delete and import CSV rows
' through the NodesInsert helpers, which choose the index and then reapply the per-type cell
' rules. SaveToDt flattens the tree through SaveNodeToDt into a numbered DataTable for CSV or the
' xlsx path, and marks exported nodes through IterateNodes. Every export and the accept button
' rewrite the job XML with SaveToXml, and LoadFromXml reads that file back.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports MelneNor
Imports Infragistics.Win.UltraWinTree
Imports MelneNorSettings
Imports EvteVik

Partial Public Class frmBom

    ''' <summary>
    ''' Ts and Bg insert a sibling into the active node's parent, while BgTs and BgBg insert a child
    ''' of the active node. NodeAdd and the paste handler switch between the two pairs according to
    ''' the active node's type.
    ''' </summary>
    Private Enum enumMenuType
        Ts
        Bg
        BgTs
        BgBg
    End Enum

    ''' <summary>
    ''' Mode for IterateNodesProperty: Copy clears both check cells, Save sets Checkbox2 only where
    ''' Checkbox1 is set, and SaveAll sets Checkbox2 on every node. The values are compared for
    ''' equality, so they are not combined.
    ''' </summary>
    Private Enum IterateNodeModeType
        Copy = 1
        Save = 2
        SaveAll = 4
    End Enum

    ''' <summary>
    ''' Key of the item-type column and cell (EZ, TS or BG). It is also used as an XML element name
    ''' and a DataTable column name, so changing it changes the saved XML and stops existing job
    ''' files from loading this cell.
    ''' </summary>
    Private _BomItemType As String = "Erzeugnis_Kennzeichen"
    Private _FileName As String = ""
    ''' <summary>
    ''' Path of the XML read by LoadDataFromXml. Quotes are stripped at load, and if the file does
    ''' not exist the root header keeps its defaults.
    ''' </summary>
    Private _CamInfo As String = ""
    ''' <summary>
    ''' Directory that holds the job XML and the xlsx output. It falls back to the temp path and is
    ''' created on demand before saving.
    ''' </summary>
    Private _DirJob As String = ""
    Private _XmlJob As String = ""
    Private _CsvJob As String = ""
    Private _XlsJob As String = ""
    ''' <summary>
    ''' Used only to build _CsvJob. In CSV mode SaveToDt replaces that name with one under the
    ''' directory shown in TextBox1.
    ''' </summary>
    Private _DirCsv As String = ""
    ''' <summary>
    ''' Taken from the first ncdata row. SaveToDt refuses CSV export while it is empty and uses it
    ''' as the prefix of the CSV file name.
    ''' </summary>
    Private _OrderNumber As String = ""
    ''' <summary>
    ''' Clipboard for copy, cut and paste: a clone of the selected-nodes collection, sorted by
    ''' position. Nothing means there is nothing to paste, which also hides the paste menu item.
    ''' </summary>
    Private _SelNodes As SelectedNodesCollection = Nothing

    ''' <summary>
    ''' Arguments keyed by lower-case names (filename, caminfo, dirjob, dircsv). It must be assigned
    ''' before the form loads, because Load calls ContainsKey on it.
    ''' </summary>
    Public Property CmdDic() As Dictionary(Of String, String)

    ''' <summary>
    ''' Always stores the CSV directory in the all-user settings. For the layout it either deletes
    ''' the user settings file, when Ctrl+Alt+F4 set bolLayoutRemove, or saves the form size and the
    ''' column widths.
    ''' </summary>
    Private Sub frmBom_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            StA("CsvDir") = TextBox1.Text
            StA.Save()

            If bolLayoutRemove Then
                If File.Exists(EvteVik.UserSettingsFile) Then File.Delete(EvteVik.UserSettingsFile)
            Else
                MelneNor.MyForm.LayoutSaveSize(Me, StU, LayoutSave)
                With StU

                    If LayoutSave Then
                        ' Widths are stored under keys such as
                        ' UltraTreeNodeColumns(Benennung).Size, which is the format frmBom_Load
                        ' reads back into PreferredLabelSize.
                        For Each col As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn In UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ").Columns
                            Dim strKey As String = String.Concat("UltraTreeNodeColumns(", col.Key, ").", "Size")
                            StU(strKey) = col.LayoutInfo.PreferredLabelSize
                        Next col
                    End If

                    .Save()
                End With

            End If

        Catch ex As Exception
            ' The error is shown but not rethrown and e.Cancel stays unset, so the form still
            ' closes.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub frmBom_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Ctrl+Alt+F4 sets bolLayoutRemove before closing, so FormClosing deletes the user
            ' settings file instead of saving the layout.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub frmBom_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Both settings objects are created here, before anything reads StA or StU;
            ' FormClosing uses them as well.
            StA = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile)
            StU = New MelneNorSettings.MelneNorSettings(EvteVik.UserSettingsFile)

            Dim mdir As String = StA("CsvDir", "").ToString
            ' An empty CsvDir gets a fixed default directory, which TextBox1 shows at the end of
            ' Load.
            If mdir.Length = 0 Then StA("CsvDir") = "I:\T-Netzlaufwerk\SAP_GuiXT\EZ_GuiXT_Import"

            Icon = My.Resources.icPlugin

            Button3.Text = ""
            Button4.Text = ""
            Button3.Image = Rm.GetImage("Button_Accept", Size16)
            Button4.Image = Rm.GetImage("Button_Cancel", Size16)

            ' Form
            MyForm.LayoutLoadSize(Me, StU)
            MyForm.CursorPosition(Me)
            ContextMenuStrip = ContextMenuStrip1
            ' Button6, the xlsx export of checked items only, starts hidden; Button5 is the CSV
            ' version of the same export.
            Button6.Visible = False

            ' UltraWinTree
            Dim cs As New UltraTreeColumnSet
            With cs
                ' The key CS_EZ is looked up by name in LoadData, the insert helpers,
                ' IterateNodesSub, LoadNodeFromXml and FormClosing, so all of them must use the
                ' same string.
                .Key = "CS_EZ" : .AllowSorting = Infragistics.Win.DefaultableBoolean.False
                ' Columns
                With .Columns
                    ' The item-type column comes first and is the one that shows the expansion
                    ' indicator, set just below.
                    .Add(_BomItemType).Text = "Erzeugnis Kennzeichen"
                    .Add("Checkbox1").Text = "Auswahl"
                    .Add("Checkbox2").Text = "Exportiert"
                    .Add("Materialnummer")
                    .Add("Benennung")
                    .Add("Stueckzahl").Text = "Stückzahl"
                    .Add("Auftragsnummer")
                    .Add("Fremdnummer")
                    .Add("Zeichnungsdatum")
                    .Add("Besteller")
                    .Add("Abteilung")
                    .Add("Telefon")
                End With

                Dim anycol As UltraTreeNodeColumn = Nothing
                ' Erzeugnis Kennzeichen
                anycol = .Columns(_BomItemType)
                With anycol
                    .CanShowExpansionIndicator = Infragistics.Win.DefaultableBoolean.True
                    .AllowCellEdit = Infragistics.Win.UltraWinTree.AllowCellEdit.Full
                    .ButtonDisplayStyle = Infragistics.Win.UltraWinTree.ButtonDisplayStyle.Never
                End With
                ' Checkbox1
                anycol = .Columns("Checkbox1")
                With anycol
                    Dim cke As New Infragistics.Win.CheckEditor
                    cke.CheckAlign = ContentAlignment.MiddleCenter
                    .Editor = cke
                    ' The Boolean data type lets the check editors show the True and False values
                    ' that the code writes into Checkbox1 and Checkbox2.
                    .DataType = GetType(Boolean)
                    .AllowCellEdit = Infragistics.Win.UltraWinTree.AllowCellEdit.Disallow
                End With
                ' Checkbox2
                anycol = .Columns("Checkbox2")
                With anycol
                    Dim cke As New Infragistics.Win.CheckEditor
                    cke.CheckAlign = ContentAlignment.MiddleCenter
                    .Editor = cke
                    .DataType = GetType(Boolean)
                    .AllowCellEdit = Infragistics.Win.UltraWinTree.AllowCellEdit.ReadOnly
                End With
                ' Stückzahl
                anycol = .Columns("Stueckzahl")
                With anycol
                    ' Short matches LoadNodeFromXml, which parses Stueckzahl with Short.TryParse;
                    ' values outside -32768 to 32767 fall back to 0 there.
                    .DataType = GetType(Short)
                    .AllowCellEdit = Infragistics.Win.UltraWinTree.AllowCellEdit.Disallow
                End With

                ' Editing is disallowed for the whole column set. Individual cells get their own
                ' AllowEdit in LoadData, the insert helpers, LoadNodeFromXml and
                ' IterateNodesProperty.
                .AllowCellEdit = Infragistics.Win.UltraWinTree.AllowCellEdit.Disallow
                .Columns.ColumnSet.AllowCellEdit = Infragistics.Win.UltraWinTree.AllowCellEdit.Disallow
                .BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Solid

                ' Restores the widths saved by FormClosing. A key that was never saved returns
                ' Nothing and the column keeps its default width.
                For Each col As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn In .Columns
                    Dim strKey As String = String.Concat("UltraTreeNodeColumns(", col.Key, ").", "Size")
                    If StU(strKey) Is Nothing = False Then _
                        col.LayoutInfo.PreferredLabelSize = StU(strKey)

                Next col

            End With

            With UltraTree1
                ' ColumnSettings
                With .ColumnSettings
                    .ColumnSets.Add(cs)
                    .RootColumnSet = cs
                    .TabNavigation = Infragistics.Win.UltraWinTree.TabNavigation.SpecifiedOrder
                End With

                ' Override
                With .Override
                    .ColumnSet = cs
                    .CellClickAction = Infragistics.Win.UltraWinTree.CellClickAction.EditCell
                    .LabelEdit = Infragistics.Win.DefaultableBoolean.True
                    .SelectionType = Infragistics.Win.UltraWinTree.SelectType.Extended
                    .ShowEditorButtons = Infragistics.Win.UltraWinTree.ShowEditorButtons.OnCellEnter
                    .UseEditor = Infragistics.Win.DefaultableBoolean.True

                End With

                .HideSelection = False
                .SelectionBehavior = Infragistics.Win.UltraWinTree.SelectionBehavior.SelectActiveNode
                .ShowLines = True
                .ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.VisualStudio2005
                .Font = New Font("Arial", 12)

            End With

            ' Without a filename argument the tree is named BomTest. That name also becomes the
            ' root's Benennung and the base of the job file names.
            If CmdDic.ContainsKey("filename") Then
                _FileName = CmdDic("filename")
            Else
                _FileName = "BomTest"
            End If

            Me.Text = String.Format("Stückliste - [{0}]", _FileName)

            ' Quotes are removed from path arguments so that a quoted path containing spaces works
            ' with File.Exists and Path.Combine.
            If CmdDic.ContainsKey("caminfo") Then _CamInfo = CmdDic("caminfo").Replace(ControlChars.Quote, "")

            If CmdDic.ContainsKey("dirjob") Then
                _DirJob = CmdDic("dirjob").Replace(ControlChars.Quote, "")
            Else
                _DirJob = IO.Path.GetTempPath
            End If

            If CmdDic.ContainsKey("dircsv") Then
                _DirCsv = CmdDic("dircsv").Replace(ControlChars.Quote, "")
            Else
                _DirCsv = IO.Path.GetTempPath
            End If

            ' UltraWinTree: Datei laden, wenn vorhanden
            _XmlJob = System.IO.Path.Combine(_DirJob, _FileName & ".xml")
            ' The job XML and xlsx go into _DirJob and the CSV default into _DirCsv, all named
            ' after _FileName; for example, filename Part1 gives Part1.xml and Part1.xlsx. These
            ' paths must be set before LoadData, which reads _XmlJob.
            _CsvJob = System.IO.Path.Combine(_DirCsv, _FileName & ".csv")
            _XlsJob = System.IO.Path.Combine(_DirJob, _FileName & ".xlsx")
            LoadData()
            ' SaveToDt uses this text box as the CSV output directory, and FormClosing writes it
            ' back to CsvDir.
            TextBox1.Text = StA("CsvDir")

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' The four insert items only pass their type; NodeAdd adjusts that type to fit the active
    ''' node.
    ''' </summary>
    Private Sub TsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TsToolStripMenuItem.Click
        NodeAdd(enumMenuType.Ts)
    End Sub

    Private Sub BgToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BgToolStripMenuItem.Click
        NodeAdd(enumMenuType.Bg)
    End Sub

    Private Sub BgTsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BgTsToolStripMenuItem.Click
        NodeAdd(enumMenuType.BgTs)
    End Sub

    Private Sub BgBgToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BgBgToolStripMenuItem.Click
        NodeAdd(enumMenuType.BgBg)
    End Sub

    ''' <summary>
    ''' Right-clicking an unselected node makes it the only selection, so the menu acts on it.
    ''' Right-clicking a selected node keeps a multi-selection for copy, cut and delete. With no
    ''' node under the cursor, the items keep the visibility they had at the previous opening.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip1.Opening
        Try

            ' The screen cursor position is converted to tree coordinates to find the node that
            ' was right-clicked.
            Dim p As Point = UltraTree1.PointToClient(Cursor.Position)
            Dim n As UltraTreeNode = UltraTree1.GetNodeFromPoint(p)
            If n Is Nothing Then Exit Sub

            If n.Selected = False Then
                UltraTree1.SelectedNodes.Clear()
                n.Selected = True
            End If

            ' EZ offers no copy, cut or delete, so the root cannot be removed from the menu; its
            ' Ts and Bg items are turned into child inserts by NodeAdd. Only BG shows BgTs and
            ' BgBg. Paste appears only while _SelNodes holds nodes, and Undo stays hidden for
            ' every type.
            Select Case CStr(n.Cells(_BomItemType).Value)
                Case "EZ"
                    TsToolStripMenuItem.Visible = True
                    BgToolStripMenuItem.Visible = True
                    BgTsToolStripMenuItem.Visible = False
                    BgBgToolStripMenuItem.Visible = False
                    NCopyToolStripMenuItem.Visible = False
                    NCutToolStripMenuItem.Visible = False
                    NPasteToolStripMenuItem.Visible = (_SelNodes Is Nothing = False)
                    NDelToolStripMenuItem.Visible = False
                    NUndoToolStripMenuItem.Visible = False
                Case "TS"
                    TsToolStripMenuItem.Visible = True
                    BgToolStripMenuItem.Visible = True
                    BgTsToolStripMenuItem.Visible = False
                    BgBgToolStripMenuItem.Visible = False
                    NCopyToolStripMenuItem.Visible = True
                    NCutToolStripMenuItem.Visible = True
                    NPasteToolStripMenuItem.Visible = (_SelNodes Is Nothing = False)
                    NDelToolStripMenuItem.Visible = True
                    NUndoToolStripMenuItem.Visible = False
                Case "BG"
                    TsToolStripMenuItem.Visible = True
                    BgToolStripMenuItem.Visible = True
                    BgTsToolStripMenuItem.Visible = True
                    BgBgToolStripMenuItem.Visible = True
                    NCopyToolStripMenuItem.Visible = True
                    NCutToolStripMenuItem.Visible = True
                    NPasteToolStripMenuItem.Visible = (_SelNodes Is Nothing = False)
                    NDelToolStripMenuItem.Visible = True
                    NUndoToolStripMenuItem.Visible = False

            End Select


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts an empty TS or BG next to or below the active node. The requested type is adjusted
    ''' first: on EZ, which has no parent, sibling requests become child requests; on TS, child
    ''' requests become sibling requests; on BG all four act as chosen.
    ''' </summary>
    Private Sub NodeAdd(ByVal menuType As enumMenuType)
        Try
            Dim n As UltraTreeNode = UltraTree1.ActiveNode
            If n Is Nothing Then Exit Sub

            Dim BomItemType As String = n.Cells(_BomItemType).Value
            Select Case BomItemType
                Case "EZ"
                    Select Case menuType
                        Case enumMenuType.Ts : menuType = enumMenuType.BgTs
                        Case enumMenuType.Bg : menuType = enumMenuType.BgBg
                    End Select

                Case "TS"
                    Select Case menuType
                        Case enumMenuType.BgTs : menuType = enumMenuType.Ts
                        Case enumMenuType.BgBg : menuType = enumMenuType.Bg
                    End Select

                Case "BG"
            End Select

            ' Example: the active node is a TS at index 2 under a BG and Bg is chosen. This calls
            ' NodesInsertBg(BG, 2), which moves the insertion point to the first BG after index 2,
            ' or to the end of the list.
            Select Case menuType
                Case enumMenuType.Ts
                    Dim nt As UltraTreeNode = n.Parent
                    Dim i As Integer = n.Index
                    NodesInsertTs(nt, i, False)
                Case enumMenuType.Bg
                    Dim nt As UltraTreeNode = n.Parent
                    Dim i As Integer = n.Index
                    NodesInsertBg(nt, i)
                Case enumMenuType.BgTs
                    NodesInsertTs(n, 0, True)
                Case enumMenuType.BgBg
                    NodesInsertBg(n, 0)
            End Select


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sorting by position first makes _SelNodes(0) the topmost selected node; the paste handler
    ''' filters the clipboard by that node's Level.
    ''' </summary>
    Private Sub NCopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NCopyToolStripMenuItem.Click
        Try
            _SelNodes = Nothing
            UltraTree1.SelectedNodes.SortByPosition()
            _SelNodes = Nothing
            _SelNodes = UltraTree1.SelectedNodes.Clone

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The first EZ found in the selection is deselected so the root is never removed. The
    ''' selection is cloned into _SelNodes before removal, so the clipboard is filled from the
    ''' selection as it was.
    ''' </summary>
    Private Sub NCutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NCutToolStripMenuItem.Click
        Try
            _SelNodes = Nothing

            UltraTree1.SelectedNodes.SortByPosition()
            For Each tn As UltraTreeNode In UltraTree1.SelectedNodes
                If tn.Cells(_BomItemType).Value = "EZ" Then
                    tn.Selected = False
                    Exit For
                End If
            Next tn

            _SelNodes = Nothing
            _SelNodes = UltraTree1.SelectedNodes.Clone

            ' Counting down means each index still points at an existing entry if removal shrinks
            ' the collection.
            For i As Integer = UltraTree1.SelectedNodes.Count - 1 To 0 Step -1
                UltraTree1.SelectedNodes(i).Remove()
            Next i

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Pastes each clipboard node that sits on the same level as the first one; selected
    ''' descendants of those nodes are skipped in this loop. Each source is cloned again here, so
    ''' the same clipboard can be pasted more than once.
    ''' </summary>
    Private Sub NPasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NPasteToolStripMenuItem.Click
        Try
            If _SelNodes Is Nothing Then Exit Sub
            Dim AnyTarget As UltraTreeNode = UltraTree1.ActiveNode
            If AnyTarget Is Nothing Then Exit Sub

            Dim TargetTyp As String = AnyTarget.Cells(_BomItemType).Value
            ' The Level of the topmost copied node sets the level that is pasted directly.
            Dim sourceLevel As Integer = _SelNodes(0).Level

            ' kopieren
            Dim menuType As enumMenuType
            For Each AnySource As UltraTreeNode In _SelNodes
                If AnySource.Level = sourceLevel Then
                    Dim SourceTyp As String = AnySource.Cells(_BomItemType).Value
                    ' A target of type EZ or BG takes the source as a child, and a target of type
                    ' TS takes it as a following sibling. The source type decides whether the TS
                    ' rules or the BG rules place it.
                    Select Case TargetTyp
                        Case "EZ"
                            Select Case SourceTyp
                                Case "TS" : menuType = enumMenuType.BgTs
                                Case "BG" : menuType = enumMenuType.BgBg
                            End Select

                        Case "TS"
                            Select Case SourceTyp
                                Case "TS" : menuType = enumMenuType.Ts
                                Case "BG" : menuType = enumMenuType.Bg
                            End Select

                        Case "BG"
                            Select Case SourceTyp
                                Case "TS" : menuType = enumMenuType.BgTs
                                Case "BG" : menuType = enumMenuType.BgBg
                            End Select
                    End Select

                    Select Case menuType
                        Case enumMenuType.Ts
                            Dim nt As UltraTreeNode = AnyTarget.Parent
                            Dim i As Integer = AnyTarget.Index
                            NodesInsertTsNode(nt, i, False, AnySource.Clone)
                        Case enumMenuType.Bg
                            Dim nt As UltraTreeNode = AnyTarget.Parent
                            Dim i As Integer = AnyTarget.Index
                            NodesInsertBgNode(nt, i, AnySource.Clone)
                        ' Every child insert starts from index 0 for each source. Several TS
                        ' pasted into one parent therefore end up in reverse clipboard order.
                        Case enumMenuType.BgTs
                            NodesInsertTsNode(AnyTarget, 0, True, AnySource.Clone)
                        Case enumMenuType.BgBg
                            NodesInsertBgNode(AnyTarget, 0, AnySource.Clone)
                    End Select
                End If
            Next AnySource


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same root protection as cut: the first EZ in the selection is deselected, then the
    ''' selected nodes are removed from last to first. Nothing is kept for pasting.
    ''' </summary>
    Private Sub NDelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NDelToolStripMenuItem.Click
        Try
            For Each tn As UltraTreeNode In UltraTree1.SelectedNodes
                If tn.Cells(_BomItemType).Value = "EZ" Then
                    tn.Selected = False
                    Exit For
                End If
            Next tn

            For i As Integer = UltraTree1.SelectedNodes.Count - 1 To 0 Step -1
                UltraTree1.SelectedNodes(i).Remove()
            Next i

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub NUndoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NUndoToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' Button1 exports all nodes to the xlsx path with a preview dialog. Button2 does the same as
    ''' CSV, and Button6 and Button5 are the checked-only versions (last argument True).
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            SaveToDt(UltraTree1, _XlsJob, False, True, False)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            SaveToDt(UltraTree1, _CsvJob, True, True, False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Try
            SaveToDt(UltraTree1, _XlsJob, False, True, True)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Try
            SaveToDt(UltraTree1, _CsvJob, True, True, True)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the tree to the job XML and closes. SaveToXml reports its own errors, so the form
    ''' closes even when saving fails.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            SaveToXml(UltraTree1, _XmlJob)
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Closes without saving the tree; FormClosing still stores CsvDir and the layout.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ncdata table from the caminfo XML. It returns Nothing when the file is missing,
    ''' and the Tables indexer also yields Nothing when the file has no ncdata table.
    ''' </summary>
    Private Function LoadDataFromXml() As DataTable
        If File.Exists(_CamInfo) Then
            Dim ds As New DataSet
            ds.ReadXml(_CamInfo)
            ds.AcceptChanges()
            Return ds.Tables("ncdata")
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the tree from the job XML if that file exists. It then forces the first root to be
    ''' the EZ header with unchecked flags, Benennung set to _FileName and quantity 1, and finally
    ''' overwrites header cells from the first ncdata row. A reload therefore resets saved root
    ''' values that ncdata does not supply.
    ''' </summary>
    Private Sub LoadData()
        Try
            Dim dt As DataTable = LoadDataFromXml()

            UltraTree1.Nodes.Clear()
            If File.Exists(_XmlJob) Then LoadFromXml(UltraTree1, _XmlJob)

            Dim nt As UltraTreeNode = Nothing
            ' An empty tree, because there is no job XML yet or the file has no BomItem, gets a
            ' new EZ root. Otherwise the first loaded root is reused and its type is forced to EZ.
            If UltraTree1.Nodes.Count = 0 Then
                nt = New UltraTreeNode
                With nt
                    .Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")
                    .Override.SelectionType = SelectType.Single

                    For Each cell As UltraTreeNodeCell In .Cells
                        Select Case cell.Key
                            Case _BomItemType : cell.Appearance.BackColor = Color.LightGray
                            Case "Checkbox1" : cell.AllowEdit = AllowCellEdit.Disallow
                            Case "Checkbox2" : cell.AllowEdit = AllowCellEdit.ReadOnly
                            Case "Materialnummer", "Benennung", "Stueckzahl" : cell.AllowEdit = AllowCellEdit.Disallow
                            Case Else : cell.AllowEdit = AllowCellEdit.Disallow
                        End Select
                    Next cell

                    .Cells(_BomItemType).Value = "EZ"
                    .Cells("Checkbox1").Value = False
                    .Cells("Checkbox2").Value = False
                    .Cells("Benennung").Value = _FileName
                    .Cells("Stueckzahl").Value = 1

                End With

                UltraTree1.Nodes.Add(nt)
            Else
                nt = UltraTree1.Nodes(0)

                With nt
                    ' column set
                    .Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")

                    .Override.SelectionType = SelectType.Single

                    For Each cell As UltraTreeNodeCell In .Cells
                        Select Case cell.Key
                            Case _BomItemType : cell.Appearance.BackColor = Color.LightGray
                            Case "Checkbox1" : cell.AllowEdit = AllowCellEdit.Disallow
                            Case "Checkbox2" : cell.AllowEdit = AllowCellEdit.ReadOnly
                            Case "Materialnummer", "Benennung", "Stueckzahl" : cell.AllowEdit = AllowCellEdit.Disallow
                            Case Else : cell.AllowEdit = AllowCellEdit.Disallow
                        End Select
                    Next cell

                    .Cells(_BomItemType).Value = "EZ"
                    .Cells("Checkbox1").Value = False
                    .Cells("Checkbox2").Value = False
                    .Cells("Benennung").Value = _FileName
                    .Cells("Stueckzahl").Value = 1

                End With

            End If

            ' Only row 0 of ncdata is used. Each column is optional, and only the columns that
            ' exist overwrite cells.
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    If dt.Columns.Contains("OrderNumber") Then _OrderNumber = dt.Rows(0)("OrderNumber").ToString

                    With nt

                        If dt.Columns.Contains("DrawingNumber") Then .Cells("Materialnummer").Value = dt.Rows(0)("DrawingNumber").ToString
                        If dt.Columns.Contains("Name") Then .Cells("Benennung").Value = dt.Rows(0)("Name").ToString


                        If dt.Columns.Contains("Quantity") Then
                            Dim rowQuantity As Integer = 0
                            ' A non-numeric Quantity leaves rowQuantity at 0, so the root quantity
                            ' becomes 0 instead of staying 1.
                            Integer.TryParse(dt.Rows(0)("Quantity").ToString, rowQuantity)
                            .Cells("Stueckzahl").Value = rowQuantity
                        End If

                        If dt.Columns.Contains("OrderNumber") Then .Cells("Auftragsnummer").Value = dt.Rows(0)("OrderNumber").ToString


                        If dt.Columns.Contains("ProjectName") Then .Cells("Fremdnummer").Value = dt.Rows(0)("ProjectName").ToString

                        If dt.Columns.Contains("DrawingDate") Then .Cells("Zeichnungsdatum").Value = dt.Rows(0)("DrawingDate").ToString

                        If dt.Columns.Contains("Adresstext") Then
                            ' Adresstext is split into department, orderer and phone number. The
                            ' code takes the text before Email, splits that around Tel., then
                            ' splits the part before Tel. at its first space. Example: X1 Y Z Tel.
                            ' 42 Email q gives Abteilung X1, Besteller Y Z and Telefon 42.
                            ' Matching ignores case, and without Tel. the Telefon cell is left
                            ' unchanged.
                            Dim AdrText As String = dt.Rows(0)("Adresstext").ToString.Trim
                            If AdrText.Length > 0 Then
                                Dim arrTdr() As String = Split(AdrText, "Email", 2, CompareMethod.Text)
                                Dim arrTel() As String = Split(arrTdr(0), "Tel.", 2, CompareMethod.Text)
                                Dim arrBr() As String = Split(arrTel(0), " ", 2, CompareMethod.Text)
                                If arrBr.Length >= 2 Then .Cells("Besteller").Value = arrBr(1).Trim
                                If arrBr.Length >= 1 Then .Cells("Abteilung").Value = arrBr(0).Trim
                                If arrTel.Length >= 2 Then .Cells("Telefon").Value = arrTel(1).Trim
                            End If
                        End If

                    End With
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts an empty TS into n1 at a position that keeps TS children ahead of BG children. With
    ''' isEZ True the given index is used unchanged; callers pass 0, so the TS becomes the first
    ''' child. Otherwise i2 is the active sibling's index: after a TS the new node goes directly
    ''' behind it, and on a BG the loop walks back to the last TS and inserts just after it.
    ''' </summary>
    Private Sub NodesInsertTs(ByRef n1 As UltraTreeNode, ByRef i2 As Integer, ByVal isEZ As Boolean)
        Try
            If i2 >= 0 And isEZ = False Then
                If n1.HasNodes = True Then
                    If n1.Nodes(i2) Is Nothing Then
                        i2 = 0
                    ElseIf n1.Nodes(i2).Cells(_BomItemType).Value = "BG" Then
                        ' Example: the children are TS, TS, BG, BG and the active node is at index
                        ' 3. At i=3 and i=2 the nodes are BG and at i=1 the node is TS, so i2
                        ' becomes 2 and the new TS lands before the first BG. The lower bound of
                        ' -1 lets i reach -1, where OrElse stops before indexing and i2 becomes 0.
                        For i As Integer = i2 To -1 Step -1
                            If i < 0 OrElse n1.Nodes(i).Cells(_BomItemType).Value = "TS" Then
                                i2 = i + 1
                                Exit For
                            End If
                        Next i
                    Else
                        i2 = i2 + 1
                    End If
                Else
                    i2 = 0
                End If
            End If

            Dim n2 As UltraTreeNode = Nothing

            n2 = n1.Nodes.Insert(i2)
            ' New nodes get the CS_EZ column set and single selection. Checkbox2 and the header
            ' columns become read-only, while the type, Checkbox1 and the three item columns keep
            ' the column-set setting.
            n2.Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")
            n2.Override.SelectionType = SelectType.Single
            For Each cell As UltraTreeNodeCell In n2.Cells
                Select Case cell.Key
                    Case _BomItemType
                    Case "Checkbox1"
                    Case "Checkbox2"
                        cell.AllowEdit = AllowCellEdit.ReadOnly
                    Case "Materialnummer", "Benennung", "Stueckzahl"
                    Case Else
                        cell.AllowEdit = AllowCellEdit.ReadOnly
                End Select
            Next cell

            n2.Cells(_BomItemType).Value = "TS"
            n2.Cells(_BomItemType).Value = "TS"
            n2.Cells("Checkbox1").Value = False
            n2.Cells("Checkbox2").Value = False
            n2.Cells("Stueckzahl").Value = 1
            ' The cursor goes straight into Materialnummer, so typing starts with the material
            ' number.
            n2.Cells("Materialnummer").Activate()
            n2.Cells("Materialnummer").BeginEdit()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts an empty BG into n1 behind all TS children. If the node at i2 is a TS, the code
    ''' scans forward to the first BG and inserts there, or appends when no BG follows. If the node
    ''' at i2 is a BG, the new node goes right after it, and an empty parent gets index 0. With i2 =
    ''' 0, children TS, TS, BG give index 2, and children BG, BG give index 1.
    ''' </summary>
    Private Sub NodesInsertBg(ByRef n1 As UltraTreeNode, ByRef i2 As Integer)
        Try
            Dim n2 As UltraTreeNode = Nothing

            If n1.HasNodes = True Then
                If n1.Nodes(i2) Is Nothing Then
                    i2 = n1.Nodes.Count
                ElseIf n1.Nodes(i2).Cells(_BomItemType).Value = "TS" Then
                    For i As Integer = i2 To n1.Nodes.Count - 1
                        If n1.Nodes(i).Cells(_BomItemType).Value = "BG" Then
                            i2 = i
                            Exit For
                        End If
                    Next i
                    If n1.Nodes(i2).Cells(_BomItemType).Value = "TS" Then i2 = n1.Nodes.Count
                Else
                    i2 = i2 + 1
                End If
            Else
                i2 = 0
            End If

            n2 = n1.Nodes.Insert(i2)

            n2.Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")
            n2.Override.SelectionType = SelectType.Single
            For Each cell As UltraTreeNodeCell In n2.Cells
                Select Case cell.Key
                    ' The type cell of a BG is coloured light blue, the same marking that
                    ' LoadNodeFromXml and IterateNodesProperty apply.
                    Case _BomItemType : cell.Appearance.BackColor = Color.LightBlue
                    Case "Checkbox1"
                    Case "Checkbox2"
                        cell.AllowEdit = AllowCellEdit.ReadOnly
                    Case "Materialnummer", "Benennung", "Stueckzahl"
                    Case Else
                        cell.AllowEdit = AllowCellEdit.ReadOnly
                End Select
            Next cell

            n2.Cells(_BomItemType).Value = "BG"
            n2.Cells("Checkbox1").Value = False
            n2.Cells("Checkbox2").Value = False
            n2.Cells("Stueckzahl").Value = 1
            n2.Cells("Materialnummer").Activate()
            n2.Cells("Materialnummer").BeginEdit()

            ' The parent is expanded so the new node, already in edit mode, is visible.
            n1.Expanded = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Paste version of NodesInsertTs. It uses the same index rules but inserts the given cloned
    ''' node, then runs the Copy pass over that node and its descendants. The pass reapplies the
    ''' column set and edit rules and clears Checkbox1 and Checkbox2, so a pasted item is unchecked
    ''' and not marked as exported.
    ''' </summary>
    Private Sub NodesInsertTsNode(ByRef n1 As UltraTreeNode, ByRef i2 As Integer, ByVal isEZ As Boolean, ByRef n2 As UltraTreeNode)
        Try
            If i2 >= 0 And isEZ = False Then
                If n1.HasNodes = True Then
                    If n1.Nodes(i2) Is Nothing Then
                        i2 = 0
                    ElseIf n1.Nodes(i2).Cells(_BomItemType).Value = "BG" Then
                        For i As Integer = i2 To -1 Step -1
                            If i < 0 OrElse n1.Nodes(i).Cells(_BomItemType).Value = "TS" Then
                                i2 = i + 1
                                Exit For
                            End If
                        Next i
                    Else
                        i2 = i2 + 1
                    End If
                Else
                    i2 = 0
                End If
            End If

            n1.Nodes.Insert(i2, n2)

            IterateNodesSub(n2, IterateNodeModeType.Copy)
            n1.ExpandAll()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Paste version of NodesInsertBg. It places the node behind the TS children in the same way,
    ''' then runs the same Copy pass and expands the whole parent.
    ''' </summary>
    Private Sub NodesInsertBgNode(ByRef n1 As UltraTreeNode, ByRef i2 As Integer, ByRef n2 As UltraTreeNode)
        Try
            If n1.HasNodes = True Then
                If n1.Nodes(i2) Is Nothing Then
                    i2 = n1.Nodes.Count
                ElseIf n1.Nodes(i2).Cells(_BomItemType).Value = "TS" Then
                    For i As Integer = i2 To n1.Nodes.Count - 1
                        If n1.Nodes(i).Cells(_BomItemType).Value = "BG" Then
                            i2 = i
                            Exit For
                        End If
                    Next i
                    If n1.Nodes(i2).Cells(_BomItemType).Value = "TS" Then i2 = n1.Nodes.Count
                Else
                    i2 = i2 + 1
                End If
            Else
                i2 = 0
            End If

            n1.Nodes.Insert(i2, n2)

            IterateNodesSub(n2, IterateNodeModeType.Copy)
            n1.ExpandAll()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Imports CSV rows as TS nodes, one per DataTable row, starting at the position NodesInsertTs
    ''' would choose. i2 is incremented after each insert, so the rows keep their file order.
    ''' </summary>
    Private Sub NodesInsertTss(ByRef n1 As UltraTreeNode, ByRef i2 As Integer, ByVal isEZ As Boolean, ByVal dt As DataTable)
        Try
            If i2 >= 0 And isEZ = False Then
                If n1.HasNodes = True Then
                    If n1.Nodes(i2) Is Nothing Then
                        i2 = 0
                    ElseIf n1.Nodes(i2).Cells(_BomItemType).Value = "BG" Then
                        For i As Integer = i2 To -1 Step -1
                            If i < 0 OrElse n1.Nodes(i).Cells(_BomItemType).Value = "TS" Then
                                i2 = i + 1
                                Exit For
                            End If
                        Next i
                    Else
                        i2 = i2 + 1
                    End If
                Else
                    i2 = 0
                End If
            End If

            Dim n2 As UltraTreeNode = Nothing

            For Each row As DataRow In dt.Rows
                n2 = n1.Nodes.Insert(i2)

                n2.Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")
                n2.Override.SelectionType = SelectType.Single
                For Each cell As UltraTreeNodeCell In n2.Cells
                    Select Case cell.Key
                        Case _BomItemType
                        Case "Checkbox1"
                        Case "Checkbox2"
                            cell.AllowEdit = AllowCellEdit.ReadOnly
                        Case "Materialnummer", "Benennung", "Stueckzahl"
                        Case Else
                            cell.AllowEdit = AllowCellEdit.ReadOnly
                    End Select
                Next cell

                n2.Cells(_BomItemType).Value = "TS"
                n2.Cells(_BomItemType).Value = "TS"
                n2.Cells("Checkbox1").Value = False
                n2.Cells("Checkbox2").Value = False
                n2.Cells("Stueckzahl").Value = 1

                ' Columns are read by position: the first is Materialnummer, the second Benennung,
                ' the third Stueckzahl. With three or more columns the quantity starts at 0 and
                ' only a valid integer replaces it, so 4711;Bolt;abc gives 0. A two-column file
                ' keeps the default quantity of 1.
                If dt.Columns.Count >= 1 Then
                    If row.IsNull(0) = False Then n2.Cells("Materialnummer").Value = row(0).ToString
                End If
                If dt.Columns.Count >= 2 Then
                    If row.IsNull(1) = False Then n2.Cells("Benennung").Value = row(1).ToString
                End If
                If dt.Columns.Count >= 3 Then
                    n2.Cells("Stueckzahl").Value = 0
                    If row.IsNull(2) = False Then
                        Dim anr As Integer = 0
                        If Integer.TryParse(row(2).ToString, anr) Then
                            n2.Cells("Stueckzahl").Value = anr
                        End If
                    End If
                End If

                i2 = i2 + 1
            Next row

            n1.ExpandAll()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the tree as a Bom element that holds nested BomItem elements, with one child element
    ''' per cell named after the cell key. _DirJob is created first because every call in this form
    ''' passes _XmlJob, which lies in that directory.
    ''' </summary>
    Public Sub SaveToXml(ByVal ut As UltraTree, ByVal filename As String)
        Try
            If Directory.Exists(_DirJob) = False Then Directory.CreateDirectory(_DirJob)
            Dim xrw As New XmlTextWriter(filename, System.Text.Encoding.UTF8)
            xrw.WriteStartDocument()

            ' start Bom
            xrw.WriteStartElement("Bom")

            SaveNodeToXml(xrw, ut.Nodes)

            ' end Bom
            xrw.WriteEndElement()
            xrw.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Each node becomes a BomItem element containing its cells, followed by its children's BomItem
    ''' elements nested inside it. DBNull values are written as empty text, which loads back as an
    ''' empty string, False or 0 depending on the cell.
    ''' </summary>
    Private Sub SaveNodeToXml(ByRef xr As XmlTextWriter, ByVal tnc As TreeNodesCollection)
        For Each tn2 As UltraTreeNode In tnc
            ' start BomItem
            xr.WriteStartElement("BomItem")

            ' save cells
            For Each cell As UltraTreeNodeCell In tn2.Cells
                xr.WriteStartElement(cell.Key)

                If IsDBNull(cell.Value) = True Then
                    xr.WriteString("")
                Else
                    xr.WriteString(cell.Value)
                End If

                xr.WriteEndElement()
            Next cell

            ' save nodes
            If tn2.HasNodes Then SaveNodeToXml(xr, tn2.Nodes)

            ' end BomItem
            xr.WriteEndElement()
        Next tn2
    End Sub

    ''' <summary>
    ''' Clears the tree and rebuilds it from the Bom/BomItem elements. Setting XmlResolver to
    ''' Nothing stops the document from fetching external resources such as a DTD. A malformed file
    ''' is reported by the message box and leaves an empty tree, which LoadData then fills with a
    ''' new root.
    ''' </summary>
    Public Sub LoadFromXml(ByVal ut As UltraTree, ByVal filename As String)
        Try
            ut.Nodes.Clear()

            Dim xrw As New XmlDocument
            xrw.XmlResolver = Nothing
            xrw.Load(filename)

            Dim xnl As XmlNodeList = xrw.SelectNodes("Bom/BomItem")
            LoadNodeFromXml(ut, Nothing, xnl)

            ut.ExpandAll()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one node per BomItem and adds it to the tree, or to pn, before its cells are set,
    ''' then recurses into nested BomItem elements. Cells start unchecked with quantity 0, so a
    ''' missing element keeps these defaults. Elements whose name is not a cell key are ignored.
    ''' </summary>
    Private Sub LoadNodeFromXml(ByRef ut As UltraTree, ByVal pn As UltraTreeNode, ByVal xnl As XmlNodeList)
        If xnl Is Nothing Then Exit Sub

        For Each xn As XmlNode In xnl
            Dim tn As New UltraTreeNode()
            tn.Override.ColumnSet = ut.ColumnSettings.ColumnSets.Item("CS_EZ")
            tn.Cells("Checkbox1").Value = False
            tn.Cells("Checkbox2").Value = False
            tn.Cells("Stueckzahl").Value = 0

            If pn Is Nothing Then
                ut.Nodes.Add(tn)
            Else
                pn.Nodes.Add(tn)
            End If

            For Each chn As XmlNode In xn.ChildNodes
                ' Nested BomItem elements are skipped here; the recursive call after the cells
                ' handles them.
                If chn.Name <> "BomItem" Then
                    If tn.Cells.Exists(chn.Name) Then
                        Select Case chn.Name
                            Case "Checkbox1"
                                Dim bol As Boolean = False
                                If Boolean.TryParse(chn.InnerText, bol) Then
                                    tn.Cells(chn.Name).Value = bol
                                Else
                                    tn.Cells(chn.Name).Value = False
                                End If

                            Case "Checkbox2"
                                Dim bol As Boolean = False
                                If Boolean.TryParse(chn.InnerText, bol) Then
                                    tn.Cells(chn.Name).Value = bol
                                Else
                                    tn.Cells(chn.Name).Value = False
                                End If

                            ' The quantity must fit a Short, so 70000 or non-numeric text fails to
                            ' parse and becomes 0.
                            Case "Stueckzahl"
                                Dim sh As Short = 0
                                If Short.TryParse(chn.InnerText, sh) Then
                                    tn.Cells(chn.Name).Value = sh
                                Else
                                    tn.Cells(chn.Name).Value = 0
                                End If
                            Case Else
                                tn.Cells(chn.Name).Value = chn.InnerText
                        End Select
                    End If
                End If
            Next

            ' The edit rules match IterateNodesProperty for TS and BG. LoadData later gives the
            ' first root its grey colour and locked cells.
            For Each cell As UltraTreeNodeCell In tn.Cells
                Select Case cell.Key
                    Case _BomItemType
                        If cell.Value = "BG" Then cell.Appearance.BackColor = Color.LightBlue

                    Case "Checkbox1"

                    Case "Checkbox2"
                        cell.AllowEdit = AllowCellEdit.ReadOnly
                    Case "Materialnummer", "Benennung", "Stueckzahl"
                    Case Else
                        cell.AllowEdit = AllowCellEdit.ReadOnly
                End Select
            Next cell

            ' Call next child node
            LoadNodeFromXml(ut, tn, xn.SelectNodes("BomItem"))
        Next
    End Sub

    ''' <summary>
    ''' Flattens the tree into a DataTable, optionally previews it in dlgCsv, and writes it as CSV
    ''' or through WriteDataTableToXml. It then marks exported nodes and saves the job XML. toCsv
    ''' replaces filename with a name under the TextBox1 directory, selected limits output to nodes
    ''' with Checkbox1 set, and toDlg makes writing depend on the dialog returning OK.
    ''' </summary>
    Public Sub SaveToDt(ByRef ut As UltraTree, ByVal filename As String, ByVal toCsv As Boolean, toDlg As Boolean, ByVal selected As Boolean)
        Try
            If toCsv Then
                Dim dir As String = TextBox1.Text.Trim
                If dir.Length = 0 Then
                    MyMsgBox.Show("CSV-Verzeichnis fehlt!", MsgBoxStyle.Critical, Nothing)
                    Exit Sub
                Else
                    If Directory.Exists(dir) = False Then Directory.CreateDirectory(dir)
                End If

                ' CSV export needs _OrderNumber from ncdata; without it nothing is written and no
                ' node is marked.
                If _OrderNumber.Length = 0 Then
                    MyMsgBox.Show("Auftragsnummer fehlt!", MsgBoxStyle.Critical, Nothing)
                    Exit Sub
                End If

                ' The file name is the order number, an underscore and a 14-digit local timestamp
                ' running from year to second.
                filename = System.IO.Path.Combine(dir, _OrderNumber & "_" & Now.ToString("yyyyMMddHHmmss") & ".csv")
            End If

            'dt
            Dim dt As New DataTable("Bom")
            ' The column order here is the output column order.
            With dt
                .Columns.Add("Position")
                .Columns.Add(_BomItemType).Caption = "Erzeugnis Kennzeichen"
                .Columns.Add("Materialnummer")
                .Columns.Add("Benennung")
                .Columns.Add("Auftragsnummer")
                .Columns.Add("Fremdnummer")
                .Columns.Add("Zeichnungsdatum")
                .Columns.Add("Stueckzahl").Caption = "Stückzahl"
                .Columns.Add("Besteller")
                .Columns.Add("Abteilung")
                .Columns.Add("Telefon")

                ' Position is the primary key; it stays unique because every node gets its own
                ' number and merged duplicates add no new row.
                .PrimaryKey = {.Columns("Position")}
            End With

            ' Starts at -1 because SaveNodeToDt increments before use, which gives the first node
            ' position 0000.
            Dim iPosition As Integer = -1
            SaveNodeToDt(dt, ut.Nodes, "", toCsv, selected, iPosition)

            ' Copies the root's header cells (order number, external number, drawing date,
            ' orderer, department, phone) into every row, so each output line carries them. The
            ' Try around each cell ignores errors one cell at a time.
            If ut.Nodes.Count > 0 Then
                Dim nt As UltraTreeNode = ut.Nodes(0)
                If dt.Rows.Count > 0 Then

                    For iRow As Integer = 0 To dt.Rows.Count - 1
                        For Each col As DataColumn In dt.Columns
                            Select Case col.ColumnName
                                Case "Position", _BomItemType, "Checkbox1", "Checkbox2", "Materialnummer", "Benennung", "Stueckzahl"
                                    ' do not copy any
                                Case Else
                                    Try
                                        dt.Rows(iRow)(col.ColumnName) = nt.Cells(col.ColumnName).Text
                                    Catch ex As Exception
                                    End Try
                            End Select
                        Next col
                    Next iRow
                End If
            End If

            dt.AcceptChanges()

            ' With the dialog, the grid shows the table before anything is written. Cancel writes
            ' nothing and marks nothing, but the job XML is still saved afterwards.
            If toDlg Then
                Dim dlg As New dlgCsv

                With dlg

                    .Icon = My.Resources.icPlugin
                    .Text = "CSV - [" & filename & "]"

                    .WindowState = FormWindowState.Maximized

                    .DataGridView1.Font = New Font("Arial", 12)
                    .DataGridView1.DataSource = dt
                    .DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                    .OK_Button.Text = "Erstellen"

                    ' Only DialogResult.OK leads to writing; any other result skips to the XML
                    ' save.
                    Select Case .ShowDialog
                        Case DialogResult.OK
                            If Directory.Exists(_DirJob) = False Then Directory.CreateDirectory(_DirJob)

                            If toCsv Then

                                Using sw As New StreamWriter(filename)
                                    WriteDataTable(dt, sw, True)
                                End Using

                                If selected Then
                                    ' Only the CSV path marks nodes. After a checked-only export,
                                    ' Checkbox2 is set wherever Checkbox1 is set; after a full
                                    ' export it is set on every node.
                                    IterateNodes(IterateNodeModeType.Save)
                                Else
                                    IterateNodes(IterateNodeModeType.SaveAll)
                                End If
                            Else
                                ' The xlsx path passes the table to WriteDataTableToXml and leaves
                                ' the export flags unchanged.
                                WriteDataTableToXml(filename, dt, True)
                            End If
                    End Select
                End With
                ' Saving the XML here keeps the new Checkbox2 marks in the job file.
                SaveToXml(UltraTree1, _XmlJob)
            Else
                ' Without a dialog, the same writes happen directly.
                If Directory.Exists(_DirJob) = False Then Directory.CreateDirectory(_DirJob)

                If toCsv Then
                    Using sw As New StreamWriter(filename)
                        WriteDataTable(dt, sw, True)
                    End Using

                    If selected Then
                        IterateNodes(IterateNodeModeType.Save)
                    Else
                        IterateNodes(IterateNodeModeType.SaveAll)
                    End If

                Else
                    WriteDataTableToXml(filename, dt, True)
                End If
                SaveToXml(UltraTree1, _XmlJob)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Recursively adds one row per node in tree order. Each node gets the next Position, iPosition
    ''' × 10 padded to four digits (0000, 0010, 0020…), even when its row is then skipped, so CSV
    ''' positions can have gaps. The type cell is extended with a BG path: BgKey1 is the key of the
    ''' enclosing BG, and BgKey2Id counts the BGs among the current siblings.
    ''' </summary>
    Private Sub SaveNodeToDt(ByRef dt As DataTable, ByVal tnc As TreeNodesCollection, ByVal BgKey1 As String, ByVal toCsv As Boolean, ByVal selected As Boolean, ByRef iPosition As Integer)
        ' Hauptbaugruppe ändert sich nicht.
        Dim BgKey2 As String = ""
        Dim BgKey2Id As Integer = 0
        For Each nt As UltraTreeNode In tnc
            Dim save2Asm As Boolean = True

            Dim row As DataRow = dt.NewRow
            iPosition = iPosition + 1
            row("Position") = (iPosition * 10).ToString.PadLeft(4, "0")

            For Each cel As UltraTreeNodeCell In nt.Cells
                Select Case cel.Key
                    Case _BomItemType
                        ' Example: the root EZ stays EZ, its BG children become BG_01 and BG_02,
                        ' and its TS children stay TS. Under BG_01 a TS becomes TS_01 and a BG
                        ' becomes BG_01_01.
                        If BgKey1.Length = 0 Then
                            If cel.Value = "BG" Then
                                BgKey2Id += 1
                                BgKey2 = BgKey2Id.ToString.PadLeft(2, "0")
                                row(cel.Key) = cel.Value & "_" & BgKey2
                            Else
                                row(cel.Key) = cel.Value
                            End If
                        Else
                            If cel.Value = "BG" Then
                                BgKey2Id += 1
                                BgKey2 = BgKey1 & "_" & BgKey2Id.ToString.PadLeft(2, "0")
                                row(cel.Key) = cel.Value & "_" & BgKey2
                            Else
                                row(cel.Key) = cel.Value & "_" & BgKey1
                            End If
                        End If


                    Case "Checkbox1"
                        ' In checked-only mode Checkbox1 decides whether this row is kept.
                        ' Children are still visited, so a checked item under an unchecked BG is
                        ' still exported.
                        If selected Then
                            save2Asm = cel.Value
                        End If
                    Case "Checkbox2"
                    Case Else
                        row(cel.Key) = cel.Value
                End Select
            Next cel

            If save2Asm Then
                If toCsv Then
                    ' The EZ row is left out of CSV output.
                    If row(_BomItemType).ToString.ToUpper = "EZ" Then
                        ' Nur Baugruppen sollen geschrieben werden
                    Else
                        ' entry? -> no add 
                        Dim rows() As DataRow = dt.Select(String.Format("Materialnummer = '{0}'", row("Materialnummer").ToString.Replace("'", "''")))
                        If rows.Length > 0 Then
                            '' Existing - sum count!
                            rows(0)("Stueckzahl") = CInt(Val(rows(0)("Stueckzahl")) + Val(row("Stueckzahl")))
                        Else
                            ' Not Existing - add to search key
                            dt.Rows.Add(row)
                        End If
                    End If
                Else
                    ' Output that is not CSV keeps every node, including EZ and duplicates.
                    dt.Rows.Add(row)
                End If
            End If

            ' The recursion passes BgKey2, the key of the most recent BG in this sibling loop, as
            ' the children's BgKey1.
            If nt.HasNodes Then SaveNodeToDt(dt, nt.Nodes, BgKey2, toCsv, selected, iPosition)
        Next nt
    End Sub

    ''' <summary>
    ''' Writes semicolon-separated lines: one header line of column captions, so Stückzahl and
    ''' Erzeugnis Kennzeichen appear there, then one line per row in table order. Values are not
    ''' quoted; QuoteValue only turns semicolons into commas, so every line keeps the same field
    ''' count. The caller owns and disposes the writer.
    ''' </summary>
    Public Sub WriteDataTable(ByVal sourceTable As DataTable, ByVal writer As TextWriter, ByVal includeHeaders As Boolean)
        ' make sure to enclose in try-finally block

        Dim fields() As String = Nothing

        ' first write a line with the columns name
        If (includeHeaders) Then
            Dim headerFields As List(Of String) = New List(Of String)()
            For Each column As DataColumn In sourceTable.Columns
                headerFields.Add(QuoteValue(column.Caption))
            Next column
            fields = headerFields.ToArray()
            writer.WriteLine(String.Join(";", fields))
        End If
        ' then write all the rows
        For Each row As DataRow In sourceTable.Rows
            ' DBNull and empty values become empty fields because ToString is used.
            fields = row.ItemArray.Select(Function(obj) QuoteValue(obj.ToString())).ToArray()
            writer.WriteLine(String.Join(";", fields))
        Next row
        writer.Flush()
    End Sub

    ''' <summary>
    ''' For example, M6;8 becomes M6,8.
    ''' </summary>
    Private Function QuoteValue(ByVal value As String) As String
        Return value.Replace(";", ",")
    End Function

    ''' <summary>
    ''' Applies a mode to every root node and its whole subtree.
    ''' </summary>
    Private Sub IterateNodes(ByVal IterateNodeMode As IterateNodeModeType)
        For Each nt As UltraTreeNode In UltraTree1.Nodes
            IterateNodesSub(nt, IterateNodeMode)
        Next nt
    End Sub

    ''' <summary>
    ''' Reapplies the CS_EZ column set and the per-type cell rules to node, then to each child, and
    ''' through recursion to all descendants.
    ''' </summary>
    Private Sub IterateNodesSub(ByVal node As UltraTreeNode, ByVal IterateNodeMode As IterateNodeModeType)
        ' column set
        node.Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")

        IterateNodesProperty(node, IterateNodeMode)

        For Each nt As UltraTreeNode In node.Nodes
            nt.Override.ColumnSet = UltraTree1.ColumnSettings.ColumnSets.Item("CS_EZ")

            IterateNodesProperty(nt, IterateNodeMode)

            IterateNodesSub(nt, IterateNodeMode)
        Next nt
    End Sub

    ''' <summary>
    ''' Sets edit rules and colour from the node's type: EZ is grey and fully locked, BG is light
    ''' blue, and TS keeps the default colour. It then updates the check cells according to the
    ''' mode. Save reads Checkbox1 as a Boolean condition.
    ''' </summary>
    Private Sub IterateNodesProperty(ByVal node As UltraTreeNode, ByVal IterateNodeMode As IterateNodeModeType)
        Dim BomItemType As String = node.Cells(_BomItemType).Value
        For Each cell As UltraTreeNodeCell In node.Cells
            If BomItemType = "EZ" Then
                Select Case cell.Key
                    Case _BomItemType : cell.Appearance.BackColor = Color.LightGray
                    Case "Checkbox1" : cell.AllowEdit = AllowCellEdit.Disallow
                    Case "Checkbox2" : cell.AllowEdit = AllowCellEdit.ReadOnly
                    Case "Materialnummer", "Benennung", "Stueckzahl" : cell.AllowEdit = AllowCellEdit.Disallow
                    Case Else : cell.AllowEdit = AllowCellEdit.Disallow
                End Select

            ElseIf BomItemType = "BG" Then
                Select Case cell.Key
                    Case _BomItemType : cell.Appearance.BackColor = Color.LightBlue
                    Case "Checkbox1"
                    Case "Checkbox2" : cell.AllowEdit = AllowCellEdit.ReadOnly
                    Case "Materialnummer", "Benennung", "Stueckzahl"
                    Case Else : cell.AllowEdit = AllowCellEdit.ReadOnly
                End Select

            Else
                Select Case cell.Key
                    Case _BomItemType
                    Case "Checkbox1"
                    Case "Checkbox2" : cell.AllowEdit = AllowCellEdit.ReadOnly
                    Case "Materialnummer", "Benennung", "Stueckzahl"
                    Case Else : cell.AllowEdit = AllowCellEdit.ReadOnly
                End Select
            End If
        Next cell

        ' In this method Save and SaveAll only ever set Checkbox2; only Copy resets it.
        If node.Cells.Exists("Checkbox1") And node.Cells.Exists("Checkbox2") Then
            If IterateNodeMode = IterateNodeModeType.Copy Then
                node.Cells("Checkbox1").Value = False
                node.Cells("Checkbox2").Value = False

            ElseIf IterateNodeMode = IterateNodeModeType.Save Then
                If node.Cells("Checkbox1").Value Then node.Cells("Checkbox2").Value = True

            ElseIf IterateNodeMode = IterateNodeModeType.SaveAll Then
                node.Cells("Checkbox2").Value = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a folder picker seeded with the current CSV directory. The chosen folder goes to
    ''' TextBox1, which SaveToDt reads and FormClosing stores.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        Try
            Dim fbd As New FolderBrowserDialog
            fbd.ShowNewFolderButton = True
            fbd.SelectedPath = TextBox1.Text
            If fbd.ShowDialog(Me) = DialogResult.OK Then TextBox1.Text = fbd.SelectedPath

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Imports a chosen CSV as TS items placed relative to the active node: on EZ or BG they become
    ''' the first children, and on TS they follow the active TS. Nothing happens for an empty table
    ''' or when no node is active.
    ''' </summary>
    Private Sub ImportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportToolStripMenuItem.Click
        Try
            Dim csvFile As String = ""

            Dim od As New OpenFileDialog
            od.Filter = "CSV Datei (*.csv)|*.csv"
            od.FilterIndex = 0
            od.DefaultExt = "csv"
            od.CheckFileExists = True
            If od.ShowDialog(Me) = DialogResult.OK Then
                csvFile = od.FileName
            Else : Exit Sub
            End If

            ' Every line becomes a row, including a header line if the file has one.
            Dim dt As DataTable = ReadCsvToDataTable(csvFile)
            If dt.Rows.Count = 0 Then Exit Sub

            Dim AnyTarget As UltraTreeNode = UltraTree1.ActiveNode
            If AnyTarget Is Nothing Then Exit Sub

            Dim TargetTyp As String = AnyTarget.Cells(_BomItemType).Value
            Dim SourceTyp As String = "TS"
            ' kopieren
            Dim menuType As enumMenuType
            Select Case TargetTyp
                Case "EZ"
                    Select Case SourceTyp
                        Case "TS" : menuType = enumMenuType.BgTs
                    End Select

                Case "TS"
                    Select Case SourceTyp
                        Case "TS" : menuType = enumMenuType.Ts
                    End Select

                Case "BG"
                    Select Case SourceTyp
                        Case "TS" : menuType = enumMenuType.BgTs
                    End Select
            End Select

            Select Case menuType
                Case enumMenuType.Ts

                    Dim nt As UltraTreeNode = AnyTarget.Parent
                    Dim i As Integer = AnyTarget.Index
                    NodesInsertTss(nt, i, False, dt)
                Case enumMenuType.BgTs
                    NodesInsertTss(AnyTarget, 0, True, dt)
            End Select


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads all lines into a table of string columns named Column_1 to Column_n, where n is the
    ''' field count of the first line. Longer lines are cut to n fields. A file with no lines makes
    ''' First throw, and the import handler reports that error.
    ''' </summary>
    Private Function ReadCsvToDataTable(ByVal csvFile As String) As DataTable
        Dim sourceData() As String = IO.File.ReadAllLines(csvFile)
        Dim dt As New DataTable()
        ' Fields are split only at semicolons; no quoting is recognised, so a quoted value
        ' containing a semicolon becomes two fields.
        Dim totalColumns As Integer = sourceData.First.Split(";"c).Length
        For c As Integer = 1 To totalColumns
            dt.Columns.Add(New DataColumn("Column_" & c.ToString(), GetType(String)))
        Next
        For Each line In sourceData
            Dim row = line.Split(";"c).Take(totalColumns).ToArray()
            dt.Rows.Add().ItemArray = row
        Next
        Return dt
    End Function
End Class
