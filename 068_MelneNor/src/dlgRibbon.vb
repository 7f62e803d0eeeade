' Edits a ribbon layout kept as a flat table of Tab, Group, Tool and IsFirstInGroup rows, and
' turns it into a nested dictionary of tabs and groups plus generated Visual Basic source text.
' Two DataSets with the schema from GetDs are held: _ds is the layout of the current layout file,
' shown in UltraGrid1 with its Tools list in UltraGrid2, and _dsB is a shared table of per-tool
' placements shown in UltraGrid3 and stored in a fixed CammanRibbon file. _dsB has to be read
' before DataLoad, because DataLoad asks it for each tool's tab and group and adds any tool it
' lacks. Rows move between the grids by drag and drop. DataUpdate2 writes shared placements over
' the matching rows of _ds, and GetDURT rebuilds _dURT and the text from _ds whenever a layout is
' loaded or saved.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports EvteVik.EvteVik

Public Class dlgRibbon
    ''' <summary>
    ''' Created at the end of UltraTbsMngInit, once UltraToolbarsManager1 has been set up; it wraps
    ''' that manager.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Settings loaded from AllUserSettingsFileCam and handed to UGrid.DefaultRowAppearance when
    ''' each of the three grids is set up.
    ''' </summary>
    Private _StACam As MelneNorSettings.MelneNorSettings = Nothing
    ''' <summary>
    ''' Set by the caller before loading. Every key becomes a row of the Tools table, and its tool
    ''' types decide how popups are expanded in DataLoad; when it is Nothing, DataLoad builds no
    ''' rows.
    ''' </summary>
    Public _dUT As Dictionary(Of String, cUT)
    ''' <summary>
    ''' Bars walked by DataLoad to give tools a default tab and group. It is iterated with no
    ''' Nothing check, so it must be set whenever _dUT is set.
    ''' </summary>
    Public _dUB As Dictionary(Of String, cUB)
    ''' <summary>
    ''' Layout file path. Only its file name and extension are used: GetXmlFile and GetTxtFile take
    ''' the name and GetXmlFileB takes the extension. The directory part plays no role.
    ''' </summary>
    Public _LayFile As String = String.Empty
    ''' <summary>
    ''' Filled by GetDURT from the Ribbon table of _ds. Because it is passed ByRef, GetDURT puts a
    ''' new dictionary here when the field is still Nothing.
    ''' </summary>
    Public _dURT As Dictionary(Of String, cURT)

    ''' <summary>
    ''' Loads, merges and saves with no grid interaction: reads the shared file, builds _ds from the
    ''' dictionaries and the layout XML, overlays shared placements, then writes the layout XML, its
    ''' text file and the shared file.
    ''' </summary>
    Public Sub RibbonLoad()
        ' Both DataSets are recreated here, so any grid already bound to the old tables stays on
        ' those old table objects.
        _StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam())
        _dsB = GetDs()
        _ds = GetDs()
        ' Must run before DataLoad, because GetRibbonTabName and GetRibbonTabGroupName read _dsB
        ' while DataLoad builds rows.
        DataLoadXmlB()
        DataLoad()
        ' Runs after DataLoad so that shared placements replace both the default rows and rows
        ' read from the layout XML.
        DataUpdate2()
        ' Writes _ds together with the generated text first, then the shared table, which now also
        ' holds the tools that DataLoad added to _dsB.
        DataSaveXml()
        DataSaveXmlB()
    End Sub

    ''' <summary>
    ''' dlgRibbon Load
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A System.EventArgs that contains the event data.</param>
    Private Sub dlgRibbon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The title shows only the file name of _LayFile, not its folder.
            Me.Text = "Ribbon - [" & IO.Path.GetFileName(_LayFile) & "]"
            UltraDockManager1.PaneFromControl(UltraGrid2).Text = "Tools"
            UltraDockManager1.PaneFromControl(UltraGrid3).Text = "Common"

            'Load Style Cam
            _StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam())
            _dsB = GetDs()
            _ds = GetDs()

            'Load Data
            DataLoadXmlB()
            DataLoad()

            'Init ToolBar
            UltraTbsMngInit()

            'Init UltraGrid1
            UltraGrid1Init()

            'Init UltraGrid2
            UltraGrid2Init()

            'Init UltraGrid3
            UltraGrid3Init()
        Catch ex As Exception
            ' Any load failure is only reported. Whatever steps ran before it stay in effect, and
            ' the form still opens.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' dlgRibbon FormClosing
    ''' </summary>
    Private Sub dlgRibbon_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing saves only the shared table. Changes to _ds reach disk only through
            ' ToolSave, or through RibbonLoad.
            DataSaveXmlB()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' UltraGrid2 SelectionDrag
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A System.EventArgs that contains the event data.</param>
    Private Sub UltraGrid2_SelectionDrag(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid2.SelectionDrag
        ' UltraGrid2 lists the Tools table. Its rows are offered as Copy, so every drop handler
        ' takes a Copy branch for them. The pending edit is committed in UltraGrid1, not in
        ' UltraGrid2, which is read-only.
        Try
            'AppCatActiveRow *** BEGIN ***
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            'AppCatActiveRow *** END ***
            UltraGrid2.DoDragDrop(UltraGrid2.Selected.Rows, DragDropEffects.Copy)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Commits the grid and accepts changes so rows deleted in UltraGrid1 leave the Ribbon table,
    ''' instead of staying there as Deleted rows until the next save.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            _ds.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Rows dragged inside UltraGrid1 are offered only as Move, which the DragDrop handler treats
    ''' as reordering.
    ''' </summary>
    Private Sub UltraGrid1_SelectionDrag(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid1.SelectionDrag
        Try
            'AppCatActiveRow *** BEGIN ***
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            'AppCatActiveRow *** END ***
            UltraGrid1.DoDragDrop(UltraGrid1.Selected.Rows, DragDropEffects.Move)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraGrid1.DragDrop
        Try
            ' Maps the screen drop point to grid client coordinates and looks for the row under
            ' it; r is Nothing when the pointer is not over any row.
            Dim r As Infragistics.Win.UltraWinGrid.UltraGridRow = TryCast(Me.UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(Me.UltraGrid1.PointToClient(New Point(e.X, e.Y))).GetContext(GetType(UltraGridRow), True), UltraGridRow)
            Dim RowColl As Infragistics.Win.UltraWinGrid.SelectedRowsCollection = Nothing
            ' A payload that is not a selected-rows collection makes GetData fail or return
            ' Nothing; in either case the drop is ignored without a message.
            Try
                RowColl = CType(e.Data.GetData(GetType(Infragistics.Win.UltraWinGrid.SelectedRowsCollection)), Infragistics.Win.UltraWinGrid.SelectedRowsCollection)
            Catch ex As Exception
                Exit Sub
            End Try
            If RowColl Is Nothing Then Exit Sub
            'ЗАПОЛНЯЕМ DataTable - внутренний Cat - [_STUBS_TabGroupTool] *** BEGIN ***
            Dim ToolColumn As String = String.Empty
            ' Distinct tool names already in the Ribbon table when the drop starts. The copy
            ' branches skip any dragged tool found here, so copying never adds a tool the table
            ' already holds. Both the Tools and Ribbon tables have a Tool column, so the cell
            ' lookup works for rows from either grid.
            Dim UttListDataTable As List(Of String) = (From dRow In _ds.Tables("Ribbon") Select dRow.Field(Of String)("Tool")).Distinct.ToList
            'ЗАПОЛНЯЕМ DataTable - внутренний Cat - [_STUBS_TabGroupTool] *** END ***
            If Not r Is Nothing AndAlso Not r.IsDataRow Then r = Nothing
            If Not r Is Nothing Then
                ' ListIndex is the row's position in the bound list and is used directly as a
                ' position in Rows, so the two orders have to match.
                Dim index As Integer = r.ListIndex
                If e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
                    ' Copy onto a row: each new row takes Tab, Group and IsFirstInGroup from the
                    ' target row, and only Tool is replaced. For example, dropping ToolA and ToolB
                    ' on a row at position 3 in Tab1/Group2 inserts ToolA at 3 and ToolB at 4, and
                    ' the target moves to 5, all in Tab1/Group2.
                    Dim NewRowItemArray(_ds.Tables("Ribbon").Columns.Count - 1) As Object
                    _ds.Tables("Ribbon").Rows(index).ItemArray.CopyTo(NewRowItemArray, 0)
                    For Each ItemRow As UltraGridRow In RowColl
                        ToolColumn = CType(ItemRow.Cells("Tool").Value, String)
                        If Not UttListDataTable.Contains(ToolColumn) Then
                            Dim NewRow As DataRow = _ds.Tables("Ribbon").NewRow()
                            NewRow.ItemArray = NewRowItemArray
                            NewRow.Item("Tool") = ToolColumn
                            ' The primary key is Tab, Group and Tool. A tool already in the
                            ' target's tab and group would raise a constraint error, and the
                            ' Contains test keeps such tools out.
                            _ds.Tables("Ribbon").Rows.InsertAt(NewRow, index)
                            index += 1
                        End If
                    Next
                    ' Accepting the changes leaves the inserted rows Unchanged, so they are not
                    ' counted as pending additions.
                    _ds.Tables("Ribbon").AcceptChanges()
                ElseIf e.Effect = System.Windows.Forms.DragDropEffects.Move Then
                    'Чтоб не было эффекта , что строка по которой push добавятся в конец таблицы , 
                    'при move , а не вставляется перед ней , как это должно быть , делаем так
                    Dim objColl As New List(Of Object())
                    Dim DataRowColl As New List(Of DataRow)
                    For Each Ur As UltraGridRow In RowColl
                        Dim objArray(_ds.Tables("Ribbon").Columns.Count - 1) As Object
                        Dim dr As DataRow = CType(Ur.ListObject, DataRowView).Row
                        ' Rows from another table, such as UltraGrid3 rows bound to _dsB, end the
                        ' drop here. This check sits in the collection loop, before any row is
                        ' removed, so nothing changes.
                        If Not dr.Table Is _ds.Tables("Ribbon") Then Exit Sub
                        dr.ItemArray.CopyTo(objArray, 0)
                        objColl.Add(objArray)
                        DataRowColl.Add(dr)
                    Next
                    'Удаляем строки в _ds(Ribbon), т.к далее мы делаем Accept и строки удалятся из dsExtern и Extern в том числе
                    For Each dr1 As DataRow In DataRowColl
                        ' Remove deletes and detaches each dragged row, which shifts the positions
                        ' of rows that follow it.
                        _ds.Tables("Ribbon").Rows.Remove(dr1)
                    Next
                    ' The removals are accepted before reinserting, so the new rows cannot clash
                    ' with removed rows on the primary key.
                    _ds.Tables("Ribbon").AcceptChanges()
                    'Заполняем перед какой строкой вставлять
                    index = r.ListIndex
                    'Заполняем строками отправленные оббъекты в методе Drag
                    For Each objArray As Object() In objColl
                        ' index holds the target's position read after the removal and is raised
                        ' before each insert. Moved rows therefore land right after the target, in
                        ' their dragged order: with the target at 1 after removal, two moved rows
                        ' go to 2 and 3.
                        index += 1
                        Dim NewRowDest As DataRow = _ds.Tables("Ribbon").NewRow()
                        ' The copied values are assigned between BeginEdit and EndEdit, so the new
                        ' row is filled before it is inserted.
                        NewRowDest.BeginEdit()
                        NewRowDest.ItemArray = objArray
                        NewRowDest.EndEdit()
                        ' InsertAt with a position beyond Rows.Count adds the row at the end, so
                        ' dropping onto the last row still works.
                        _ds.Tables("Ribbon").Rows.InsertAt(NewRowDest, index)
                    Next
                    _ds.Tables("Ribbon").AcceptChanges()
                End If
            ElseIf e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
                ' Copy onto empty space starts from TAB, GROUP and False. When the table has rows,
                ' all four values are then taken from the last row, so the new tools join that
                ' row's tab and group.
                Dim NewRowItemArray(_ds.Tables("Ribbon").Columns.Count - 1) As Object
                NewRowItemArray(0) = "TAB"
                NewRowItemArray(1) = "GROUP"
                NewRowItemArray(3) = False
                ' Example: if the last row is (File, Common, ToolOpen, True), every copied tool
                ' gets File, Common and True, and only Tool changes.
                If _ds.Tables("Ribbon").Rows.Count > 0 Then _ds.Tables("Ribbon").Rows(_ds.Tables("Ribbon").Rows.Count - 1).ItemArray.CopyTo(NewRowItemArray, 0)
                For Each ItemRow As UltraGridRow In RowColl
                    ToolColumn = CType(ItemRow.Cells("Tool").Value, String)
                    If Not UttListDataTable.Contains(ToolColumn) Then
                        NewRowItemArray(2) = ToolColumn
                        ' Rows.Add with a value array builds a new row each time, so the same
                        ' array is reused with only Tool changed.
                        _ds.Tables("Ribbon").Rows.Add(NewRowItemArray)
                    End If
                Next
                _ds.Tables("Ribbon").AcceptChanges()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraGrid1.DragOver
        Try
            ' Begins with the allowed effect: Copy for rows from UltraGrid2, Move for rows from
            ' UltraGrid1. Within 20 pixels of the top or bottom edge the grid scrolls one line.
            e.Effect = e.AllowedEffect
            Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim Pt As Point = uGrid.PointToClient(New Point(e.X, e.Y))

            'Проверка на выход за область Е грида.
            If Pt.Y < 20 Then
                'Top - Автоскролинг для e.Y > ..
                UltraGrid1.ActiveRowScrollRegion.Scroll(Infragistics.Win.UltraWinGrid.RowScrollAction.LineUp)
            ElseIf Pt.Y > (uGrid.Height - 20) Then
                'Bottom - Автоскролинг для e.Y > ..
                UltraGrid1.ActiveRowScrollRegion.Scroll(Infragistics.Win.UltraWinGrid.RowScrollAction.LineDown)
            End If

            ' Over a data row any allowed effect is kept. Elsewhere only Copy survives, which
            ' matches DragDrop: Move needs a target row, while Copy onto empty space appends.
            Dim UiE As Infragistics.Win.UIElement = UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(Pt)
            If Not UiE Is Nothing Then
                Dim boRow As Infragistics.Win.UltraWinGrid.UltraGridRow = TryCast(UiE.GetContext(GetType(UltraGridRow), True), UltraGridRow)
                If Not boRow Is Nothing Then
                    If boRow.IsDataRow Then
                        Exit Sub
                    End If

                End If
            End If

            If e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
                Exit Sub
            End If
            'Nope!
            e.Effect = DragDropEffects.None

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' UltraGrid1 DoubleClickCell
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs
    ''' that contains the event data.</param>
    Private Sub UltraGrid1_DoubleClickCell(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid1.DoubleClickCell
        ' Fills down Tab and Group within the selection. The first selected cell of each column
        ' with non-empty text, after Trim, gives the value, and later selected cells in that
        ' column take it. Example: Tab cells "File ", "Edit", "View" all become "File". Cells are
        ' visited in the order of the Selected.Cells collection.
        Try
            Dim vTabSnap As String = String.Empty
            Dim vGroupSnap As String = String.Empty
            If UltraGrid1.Selected.Cells.Count = 0 Then Exit Sub
            Dim gCell As Infragistics.Win.UltraWinGrid.UltraGridCell
            For Each gCell In UltraGrid1.Selected.Cells
                If gCell.Column.Key = "Tab" Then
                    If vTabSnap.Length = 0 Then
                        vTabSnap = gCell.Value.ToString.Trim
                    Else
                        gCell.Value = vTabSnap
                    End If
                ElseIf gCell.Column.Key = "Group" Then
                    If vGroupSnap.Length = 0 Then
                        vGroupSnap = gCell.Value.ToString.Trim
                    Else
                        gCell.Value = vGroupSnap
                    End If
                End If
            Next
            ' UpdateMode is OnUpdate, so the new values reach the Ribbon table only after
            ' UpdateData.
            UltraGrid1.UpdateData()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same commit as for UltraGrid1, applied to the shared table, so deleted placements leave _dsB
    ''' right away.
    ''' </summary>
    Private Sub UltraGrid3_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid3.AfterRowsDeleted
        Try
            UltraGrid3.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid3.UpdateData()
            _dsB.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' UltraGrid3 offers its rows only as Move. UltraGrid1 rejects rows that do not belong to _ds,
    ''' so UltraGrid3 rows can only be reordered inside UltraGrid3.
    ''' </summary>
    Private Sub UltraGrid3_SelectionDrag(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid3.SelectionDrag
        Try
            'AppCatActiveRow *** BEGIN ***
            UltraGrid3.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid3.UpdateData()
            'AppCatActiveRow *** END ***
            UltraGrid3.DoDragDrop(UltraGrid3.Selected.Rows, DragDropEffects.Move)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same logic as the UltraGrid1 drop, applied to _dsB. Tools copied from UltraGrid2 land here
    ''' as well. This version does not catch GetData failures on their own, so a foreign payload is
    ''' reported by the outer handler.
    ''' </summary>
    Private Sub UltraGrid3_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraGrid3.DragDrop
        Try
            Dim r As Infragistics.Win.UltraWinGrid.UltraGridRow = TryCast(Me.UltraGrid3.DisplayLayout.UIElement.ElementFromPoint(Me.UltraGrid3.PointToClient(New Point(e.X, e.Y))).GetContext(GetType(UltraGridRow), True), UltraGridRow)
            Dim RowColl As Infragistics.Win.UltraWinGrid.SelectedRowsCollection = CType(e.Data.GetData(GetType(Infragistics.Win.UltraWinGrid.SelectedRowsCollection)), Infragistics.Win.UltraWinGrid.SelectedRowsCollection)
            If RowColl Is Nothing Then Exit Sub
            'ЗАПОЛНЯЕМ DataTable - внутренний Cat - [_STUBS_TabGroupTool] *** BEGIN ***
            Dim ToolColumn As String = String.Empty
            ' Existing tool names in the shared table; a copied tool already placed anywhere in
            ' _dsB is skipped.
            Dim UttListDataTable As List(Of String) = (From dRow In _dsB.Tables("Ribbon") Select dRow.Field(Of String)("Tool")).Distinct.ToList
            'ЗАПОЛНЯЕМ DataTable - внутренний Cat - [_STUBS_TabGroupTool] *** END ***
            If Not r Is Nothing AndAlso Not r.IsDataRow Then r = Nothing
            If Not r Is Nothing Then
                Dim index As Integer = r.ListIndex
                If e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
                    Dim NewRowItemArray(_dsB.Tables("Ribbon").Columns.Count - 1) As Object
                    _dsB.Tables("Ribbon").Rows(index).ItemArray.CopyTo(NewRowItemArray, 0)
                    For Each ItemRow As UltraGridRow In RowColl
                        ToolColumn = CType(ItemRow.Cells("Tool").Value, String)
                        If Not UttListDataTable.Contains(ToolColumn) Then
                            Dim NewRow As DataRow = _dsB.Tables("Ribbon").NewRow()
                            NewRow.ItemArray = NewRowItemArray
                            NewRow.Item("Tool") = ToolColumn
                            _dsB.Tables("Ribbon").Rows.InsertAt(NewRow, index)
                            index += 1
                        End If
                    Next
                    _dsB.Tables("Ribbon").AcceptChanges()
                ElseIf e.Effect = System.Windows.Forms.DragDropEffects.Move Then
                    'Чтоб не было эффекта , что строка по которой push добавятся в конец таблицы , 
                    'при move , а не вставляется перед ней , как это должно быть , делаем так
                    Dim objColl As New List(Of Object())
                    Dim DataRowColl As New List(Of DataRow)
                    For Each Ur As UltraGridRow In RowColl
                        Dim objArray(_dsB.Tables("Ribbon").Columns.Count - 1) As Object
                        Dim dr As DataRow = CType(Ur.ListObject, DataRowView).Row
                        ' Rows from UltraGrid1, which belong to _ds, end the move before anything
                        ' is removed.
                        If Not dr.Table Is _dsB.Tables("Ribbon") Then Exit Sub
                        dr.ItemArray.CopyTo(objArray, 0)
                        objColl.Add(objArray)
                        DataRowColl.Add(dr)
                    Next
                    'Удаляем строки в _dsB(Ribbon), т.к далее мы делаем Accept и строки удалятся из dsExtern и Extern в том числе
                    For Each dr1 As DataRow In DataRowColl
                        _dsB.Tables("Ribbon").Rows.Remove(dr1)
                    Next
                    _dsB.Tables("Ribbon").AcceptChanges()
                    'Заполняем перед какой строкой вставлять
                    index = r.ListIndex
                    'Заполняем строками отправленные оббъекты в методе Drag
                    For Each objArray As Object() In objColl
                        index += 1
                        Dim NewRowDest As DataRow = _dsB.Tables("Ribbon").NewRow()
                        NewRowDest.BeginEdit()
                        NewRowDest.ItemArray = objArray
                        NewRowDest.EndEdit()
                        ' A position beyond the end of Rows appends the row.
                        _dsB.Tables("Ribbon").Rows.InsertAt(NewRowDest, index)
                    Next
                    _dsB.Tables("Ribbon").AcceptChanges()
                End If
            ElseIf e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
                Dim NewRowItemArray(_dsB.Tables("Ribbon").Columns.Count - 1) As Object
                NewRowItemArray(0) = "TAB"
                NewRowItemArray(1) = "GROUP"
                NewRowItemArray(3) = False
                ' Copy onto empty space inherits Tab, Group and IsFirstInGroup from the last row
                ' of _dsB when there is one; otherwise it uses TAB, GROUP and False.
                If _dsB.Tables("Ribbon").Rows.Count > 0 Then _dsB.Tables("Ribbon").Rows(_dsB.Tables("Ribbon").Rows.Count - 1).ItemArray.CopyTo(NewRowItemArray, 0)
                For Each ItemRow As UltraGridRow In RowColl
                    ToolColumn = CType(ItemRow.Cells("Tool").Value, String)
                    If Not UttListDataTable.Contains(ToolColumn) Then
                        NewRowItemArray(2) = ToolColumn
                        _dsB.Tables("Ribbon").Rows.Add(NewRowItemArray)
                    End If
                Next
                _dsB.Tables("Ribbon").AcceptChanges()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid3_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraGrid3.DragOver
        Try
            ' Same effect rules as UltraGrid1: Move only over a data row, and Copy anywhere in the
            ' grid.
            e.Effect = e.AllowedEffect
            Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim Pt As Point = uGrid.PointToClient(New Point(e.X, e.Y))

            'Проверка на выход за область Е грида.
            If Pt.Y < 20 Then
                'Top - Автоскролинг для e.Y > ..
                UltraGrid3.ActiveRowScrollRegion.Scroll(Infragistics.Win.UltraWinGrid.RowScrollAction.LineUp)
            ElseIf Pt.Y > (uGrid.Height - 20) Then
                'Bottom - Автоскролинг для e.Y > ..
                UltraGrid3.ActiveRowScrollRegion.Scroll(Infragistics.Win.UltraWinGrid.RowScrollAction.LineDown)
            End If

            Dim UiE As Infragistics.Win.UIElement = UltraGrid3.DisplayLayout.UIElement.ElementFromPoint(Pt)
            If Not UiE Is Nothing Then
                Dim boRow As Infragistics.Win.UltraWinGrid.UltraGridRow = TryCast(UiE.GetContext(GetType(UltraGridRow), True), UltraGridRow)
                If Not boRow Is Nothing Then
                    If boRow.IsDataRow Then
                        Exit Sub
                    End If

                End If
            End If

            If e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
                Exit Sub
            End If
            'Nope!
            e.Effect = DragDropEffects.None
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same fill-down of Tab and Group as in UltraGrid1, applied to the shared placements.
    ''' </summary>
    Private Sub UltraGrid3_DoubleClickCell(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid3.DoubleClickCell
        Try
            Dim vTabSnap As String = String.Empty
            Dim vGroupSnap As String = String.Empty
            If UltraGrid3.Selected.Cells.Count = 0 Then Exit Sub
            Dim gCell As Infragistics.Win.UltraWinGrid.UltraGridCell
            For Each gCell In UltraGrid3.Selected.Cells
                If gCell.Column.Key = "Tab" Then
                    If vTabSnap.Length = 0 Then
                        vTabSnap = gCell.Value.ToString.Trim
                    Else
                        gCell.Value = vTabSnap
                    End If
                ElseIf gCell.Column.Key = "Group" Then
                    If vGroupSnap.Length = 0 Then
                        vGroupSnap = gCell.Value.ToString.Trim
                    Else
                        gCell.Value = vGroupSnap
                    End If
                End If
            Next
            UltraGrid3.UpdateData()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' getDs
    ''' System.Data.DataSet
    ''' </summary>
    ''' <returns>Возвращает объект DataSet</returns>
    Private Function GetDs() As System.Data.DataSet
        ' Builds the schema that _ds, _dsB and the temporary set in DataLoadXml all share. The
        ' drop code writes Ribbon values by index 0 to 3, and rows are copied between the sets as
        ' ItemArray, so column order must stay Tab, Group, Tool, IsFirstInGroup.
        Dim dsExtern As New System.Data.DataSet("UTBM")
        Dim nTable As System.Data.DataTable = dsExtern.Tables.Add("Tools")
        nTable.Columns.Add("Tool", GetType(String))
        ' The Tools key lets DataLoadXml use Rows.Find with a single tool name.
        nTable.PrimaryKey = New System.Data.DataColumn() {nTable.Columns(0)}
        nTable = Nothing
        Dim nCatTable As System.Data.DataTable = dsExtern.Tables.Add("Ribbon")
        nCatTable.Columns.Add("Tab", GetType(String))
        nCatTable.Columns.Add("Group", GetType(String))
        nCatTable.Columns.Add("Tool", GetType(String))
        nCatTable.Columns.Add("IsFirstInGroup", GetType(Boolean))
        ' The composite key lets one tool sit in several tab and group pairs but only once in each
        ' pair. Rows.Find with three values in DataLoad relies on this key order.
        nCatTable.PrimaryKey = New System.Data.DataColumn() {nCatTable.Columns(0) _
                                                            , nCatTable.Columns(1) _
                                                            , nCatTable.Columns(2)}
        nCatTable = Nothing
        Return dsExtern
    End Function
    ''' <summary>
    ''' DataLoad
    ''' </summary>
    Public Sub DataLoad()
        ' Builds the Ribbon table of _ds from _dUT and _dUB, uses _dsB for placements and seeds
        ' _dsB, then replaces the built Ribbon rows with the layout XML when that file exists.
        Try
            ' Clear empties both the Tools and Ribbon tables of _ds.
            _ds.Clear()
            If Not _dUT Is Nothing Then
                'Заполним Tools
                Dim dtT As DataTable = _ds.Tables("Tools")
                ' The Tools table gets every key of _dUT. It is the set of known tools, and
                ' DataLoadXml later drops Ribbon rows for tools missing from it.
                For Each Kvp As KeyValuePair(Of String, cUT) In _dUT
                    dtT.Rows.Add(New Object() {Kvp.Key})
                Next
                dtT.AcceptChanges()
                dtT = Nothing
                Dim sTab As String = String.Empty
                Dim sGroup As String = String.Empty
                Dim dtR As DataTable = _ds.Tables("Ribbon")
                'Заполним Ribbon
                For Each kvpb As KeyValuePair(Of String, cUB) In _dUB
                    If Not kvpb.Key.StartsWith("Ribbon") Then
                        If Not kvpb.Value.UTools Is Nothing Then
                            For Each kvpt As cUTP In kvpb.Value.UTools
                                ' Passes for every tool except the popups MenuPopupWindow and
                                ' MenuPopupFileList, which add nothing here.
                                If Not _dUT(kvpt.UKey).UToolType = enumToolType.PopupMenuTool OrElse
                                            Not (kvpt.UKey = "MenuPopupWindow" Or kvpt.UKey = "MenuPopupFileList") Then
                                    ' Any other popup is expanded into its child tools, and the
                                    ' popup key is the default tab and group. Example: popup MenuX
                                    ' holding ToolA, with no placement in _dsB, gives (MenuX,
                                    ' MenuX, ToolA, False).
                                    If _dUT(kvpt.UKey).UToolType = enumToolType.PopupMenuTool AndAlso
                                                Not (kvpt.UKey = "MenuPopupWindow" Or kvpt.UKey = "MenuPopupFileList") Then
                                        For Each kvptt As cUTP In _dUT(kvpt.UKey).UTools
                                            sTab = GetRibbonTabName(kvptt.UKey, kvpt.UKey)
                                            sGroup = GetRibbonTabGroupName(kvptt.UKey, kvpt.UKey)
                                            ' Checking the composite key before Add avoids the
                                            ' constraint error a duplicate row would raise.
                                            If dtR.Rows.Find(New Object() {sTab, sGroup, kvptt.UKey}) Is Nothing Then
                                                dtR.Rows.Add(New Object() {sTab, sGroup, kvptt.UKey, False})
                                            End If
                                        Next
                                    Else
                                        ' Walks the whole bar again, not just kvpt. Find keeps
                                        ' repeats out, so each non-popup tool on the bar gives one
                                        ' row, with the bar key as its default tab and group.
                                        For Each kvptt As cUTP In kvpb.Value.UTools
                                            If Not _dUT(kvptt.UKey).UToolType = enumToolType.PopupMenuTool Then
                                                sTab = GetRibbonTabName(kvptt.UKey, kvpb.Key)
                                                sGroup = GetRibbonTabGroupName(kvptt.UKey, kvpb.Key)
                                                If dtR.Rows.Find(New Object() {sTab, sGroup, kvptt.UKey}) Is Nothing Then
                                                    dtR.Rows.Add(New Object() {sTab, sGroup, kvptt.UKey, False})
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        ElseIf Not kvpb.Value.UTools Is Nothing Then
                            For Each kvpt As cUTP In kvpb.Value.UTools
                                sTab = GetRibbonTabName(kvpt.UKey, kvpb.Key)
                                sGroup = GetRibbonTabGroupName(kvpt.UKey, kvpb.Key)
                                If dtR.Rows.Find(New Object() {sTab, sGroup, kvpt.UKey}) Is Nothing Then
                                    dtR.Rows.Add(New Object() {sTab, sGroup, kvpt.UKey, False})
                                End If
                            Next
                        End If
                    End If
                Next
                ' The bar-based rows are accepted before the per-tool pass below adds more.
                dtR.AcceptChanges()
                dtR = Nothing
                'Пополняем общую таблицу
                Dim nTable As System.Data.DataTable = _ds.Tables("Tools")
                For Each Kvpt As KeyValuePair(Of String, cUT) In _dUT
                    ' Every tool gets a row, with its own key as default tab and group, except
                    ' ToolWindows, ToolFileList, keys starting with ToolRowColResize, and popups
                    ' other than MenuPopupWindow, MenuPopupFileList and MenuRowColResize. Tools
                    ' placed on no bar still appear this way. Example: ToolZ with no placement
                    ' gives (ToolZ, ToolZ, ToolZ, False).
                    If Not Kvpt.Key = "ToolWindows" AndAlso
                        Not Kvpt.Key = "ToolFileList" AndAlso
                        Not Kvpt.Key.StartsWith("ToolRowColResize") AndAlso
                        Not (Kvpt.Value.UToolType = enumToolType.PopupMenuTool AndAlso
                            Not (Kvpt.Key = "MenuPopupWindow" Or Kvpt.Key = "MenuPopupFileList" Or Kvpt.Key = "MenuRowColResize")) Then
                        sTab = GetRibbonTabName(Kvpt.Key, Kvpt.Key)
                        sGroup = GetRibbonTabGroupName(Kvpt.Key, Kvpt.Key)
                        If _ds.Tables("Ribbon").Rows.Find(New Object() {sTab, sGroup, Kvpt.Key}) Is Nothing Then
                            _ds.Tables("Ribbon").Rows.Add(New Object() {sTab, sGroup, Kvpt.Key, False})
                        End If
                    End If
                Next
                nTable.AcceptChanges()
                nTable = Nothing

                ' Adds to _dsB each tool of _dUT that it lacks, copying the first matching _ds
                ' row, or using placeholder Tab and Group values when no row exists. Single quotes
                ' are doubled for the filter, so It's becomes 'It''s'.
                For Each Kvpt As KeyValuePair(Of String, cUT) In _dUT
                    If _dsB.Tables("Ribbon").Select(String.Format("Tool='{0}'", Replace(Kvpt.Key, "'", "''"))).Count = 0 Then
                        Dim rDs As DataRow() = _ds.Tables("Ribbon").Select(String.Format("Tool='{0}'", Replace(Kvpt.Key, "'", "''")))
                        If rDs.Count = 0 Then
                            _dsB.Tables("Ribbon").Rows.Add(New Object() {"Tab", "Group", Kvpt.Key, False})
                        Else
                            _dsB.Tables("Ribbon").Rows.Add(rDs(0).ItemArray)
                        End If
                    End If
                Next
                _dsB.Tables("Ribbon").AcceptChanges()
            End If
            ' The layout XML in the 2_DS folder takes precedence: DataLoadXml clears the Ribbon
            ' rows built above and keeps the Tools table. Without the file, the built rows stay
            ' and no text is generated.
            Dim strXmlFile As String = GetXmlFile()
            If File.Exists(strXmlFile) Then
                'Проверка на существование XML - если TRUE - Загружаем
                DataLoadXml(strXmlFile)
                'GetDURT&&Txt
                Dim IncText As String = String.Empty
                ' The dictionary and the text are rebuilt only when a layout file was read.
                ' TextBox1 shows the generated text.
                GetDURT(_dURT, IncText)
                TextBox1.Text = IncText
                Me.Text = "Ribbon - [" & IO.Path.GetFileName(_LayFile) & "]"
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' GetRibbonTabName
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="Defaultvalue"></param>
    ''' <returns></returns>
    Private Function GetRibbonTabName(ByVal value As String, ByVal Defaultvalue As String) As String
        ' The first _dsB row that Select returns for the tool decides the tab. When _dsB has no
        ' row for the tool, the caller's default is returned, such as the bar or popup key.
        Dim rDs As DataRow() = _dsB.Tables("Ribbon").Select(String.Format("Tool='{0}'", Replace(value, "'", "''")))
        If rDs.Count = 0 Then
            Return Defaultvalue
        Else
            Return rDs(0)("Tab").ToString
        End If
    End Function

    ''' <summary>
    ''' Looked up separately from the tab, with its own Select, but with the same filter, so both
    ''' read the same first matching row.
    ''' </summary>
    Private Function GetRibbonTabGroupName(ByVal value As String, ByVal Defaultvalue As String) As String
        Dim rDs As DataRow() = _dsB.Tables("Ribbon").Select(String.Format("Tool='{0}'", Replace(value, "'", "''")))
        If rDs.Count = 0 Then
            Return Defaultvalue
        Else
            Return rDs(0)("Group").ToString
        End If
    End Function

    ''' <summary>
    ''' Sets up this dialog's own toolbar: five tools, one bar named TbBar holding every tool whose
    ''' key starts with "Tool" (here all five), and the ribbon from UltraTbsMngInitRibbon. The keys
    ''' must match those handled in UltraToolbarsManager1_ToolClick.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            Dim dUT As New Dictionary(Of String, cUT)
            dUT.Add("ToolOpen", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            ' Shortcuts: Ctrl+U updates, Ctrl+S saves and Ctrl+E closes; Open and Customize have
            ' none.
            dUT.Add("ToolUpdate", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.CtrlU, False, Nothing))
            dUT.Add("ToolSave", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.CtrlS, False, Nothing))
            dUT.Add("ToolClose", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.CtrlE, False, Nothing))
            dUT.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))

            Dim dUB As New Dictionary(Of String, cUB)
            Dim UTools1 As New List(Of cUTP)
            For Each Kvp As KeyValuePair(Of String, cUT) In dUT
                If Kvp.Key.StartsWith("Tool") Then
                    UTools1.Add(New cUTP(Kvp.Key, DefaultableBoolean.False))
                End If
            Next
            dUB.Add("TbBar", New cUB(DockedPosition.Right, 0, 0, False, False, UTools1))

            Dim dURT As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
            ' ToolSave is the only key passed to UTbsMng.Init in this prohibited list.
            Dim UStateProhibitedToolsKey As New List(Of String)(New String() {"ToolSave"})
            ' The state file name joins the form name and the manager name, for example
            ' dlgRibbon_UltraToolbarsManager1.xml for a form named dlgRibbon, inside
            ' ComDocsAppUserDir.
            Dim XmlAppFile As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraToolbarsManager1)))
            UTbsMng.Init(UltraToolbarsManager1, dUT, dUB, dURT, XmlAppFile, UStateProhibitedToolsKey)
            UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.RmI, "Camman")
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

            ' The restore point is taken after Init, Localize and the customize setting, so it
            ' captures the fully configured toolbars.
            UltraToolbarsManager1.CreateRestorePoint()
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Three tabs with one group each. Group keys are prefixed with their tab key. This is the same
    ''' shape of nested dictionary that GetDURT builds from the table and writes out as a function
    ''' of the same name.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim dURT As New Dictionary(Of String, cURT)
        'Ribbon ***RibbonTabFile*** 
        Dim dURTG_RibbonTabFile As New Dictionary(Of String, cURTG)
        dURTG_RibbonTabFile.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolOpen", DefaultableBoolean.False),
                                                                                            New cUTP("ToolClose", DefaultableBoolean.False)})))

        dURT.Add("RibbonTabFile", New cURT(False, dURTG_RibbonTabFile))
        'Ribbon ***RibbonTabTool*** 
        Dim dURTG_RibbonTabTool As New Dictionary(Of String, cURTG)
        dURTG_RibbonTabTool.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolUpdate", DefaultableBoolean.False),
                                                                                            New cUTP("ToolSave", DefaultableBoolean.False)})))

        dURT.Add("RibbonTabTool", New cURT(False, dURTG_RibbonTabTool))
        'Ribbon ***RibbonTabLayout*** 
        Dim dURTG_RibbonTabLayout As New Dictionary(Of String, cURTG)
        ' ToolCustomize is the only entry here marked True; GetDURT derives this same flag from
        ' IsFirstInGroup.
        dURTG_RibbonTabLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolCustomize", DefaultableBoolean.True)})))

        dURT.Add("RibbonTabLayout", New cURT(False, dURTG_RibbonTabLayout))

        Return dURT
    End Function
    ''' <summary>
    ''' UltraGrid1 Init
    ''' </summary>
    Private Sub UltraGrid1Init()
        Try
            With Me.UltraGrid1
                'Сетки
                .Dock = System.Windows.Forms.DockStyle.Fill
                .Text = ""

                'Сетки
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                'Разрешаем вставлять/ Удалять/ Обновлять строки в сетки нельзя
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True

                'Разрешаем множественные изменения
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.[All]

                'Удаление/Вставление строк в заголовке -> Селектор
                'Селектор строк 
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.ListIndex

                'Для примера - ширина строки 
                .DisplayLayout.Override.BorderStyleRowSelector = Infragistics.Win.UIElementBorderStyle.RaisedSoft
                .DisplayLayout.Override.RowSelectorWidth = 100

                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                'Разрешаем Выборки
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                UGrid.DefaultRowAppearance(Me.UltraGrid1, _StACam)
                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None

                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                ' With OnUpdate, edits reach the DataTable only when UpdateData runs. That is why
                ' the save, update, delete and drag handlers each call ExitEditMode and UpdateData
                ' before reading the table.
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                ' Binds to the table object itself; if _ds is replaced later, the grid stays on
                ' the old table.
                .DataSource = _ds.Tables("Ribbon")
                UGrid.UseFixedHeaders(Me.UltraGrid1)
                .AllowDrop = True
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' UltraGrid2 Init
    ''' </summary>
    Private Sub UltraGrid2Init()
        Try
            With Me.UltraGrid2
                'Сетки
                .Dock = System.Windows.Forms.DockStyle.Fill
                .Text = ""

                'Сетки
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                'Разрешаем вставлять/ Удалять/ Обновлять строки в сетки нельзя
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                'Разрешаем множественные изменения
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.[All]
                'Удаление/Вставление строк в заголовке -> Селектор
                'Селектор строк 
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.ListIndex
                'Для примера - ширина строки 
                .DisplayLayout.Override.BorderStyleRowSelector = Infragistics.Win.UIElementBorderStyle.RaisedSoft
                .DisplayLayout.Override.RowSelectorWidth = 100

                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                'Разрешаем Выборки
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                UGrid.DefaultRowAppearance(Me.UltraGrid2, _StACam)
                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None

                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                ' Shows the Tools table of _ds, which DataLoad fills from the keys of _dUT and
                ' which DataLoadXmlWithDialog replaces from a file.
                .DataSource = _ds.Tables("Tools")
                UGrid.UseFixedHeaders(Me.UltraGrid2)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' UltraGrid3 Init
    ''' </summary>
    Private Sub UltraGrid3Init()
        Try
            With Me.UltraGrid3
                'Сетки
                .Dock = System.Windows.Forms.DockStyle.Fill
                .Text = ""
                'Сетки
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                'Разрешаем вставлять/ Удалять/ Обновлять строки в сетки нельзя
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                'Разрешаем множественные изменения
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.[All]
                'Удаление/Вставление строк в заголовке -> Селектор
                'Селектор строк 
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.ListIndex
                'Для примера - ширина строки 
                .DisplayLayout.Override.BorderStyleRowSelector = Infragistics.Win.UIElementBorderStyle.RaisedSoft
                .DisplayLayout.Override.RowSelectorWidth = 100

                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                'Разрешаем Выборки
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                UGrid.DefaultRowAppearance(Me.UltraGrid3, _StACam)
                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None

                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                .DataSource = _dsB.Tables("Ribbon")
                UGrid.UseFixedHeaders(Me.UltraGrid3)
                .AllowDrop = True
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches the five tools set up in UltraTbsMngInit. Save writes both files, and Update
    ''' commits both grids before merging shared placements into _ds.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolOpen" Then
                DataLoadXmlWithDialog()
            ElseIf e.Tool.Key = "ToolSave" Then
                DataSaveXml()
                DataSaveXmlB()
            ElseIf e.Tool.Key = "ToolUpdate" Then
                DataUpdate()
            ElseIf e.Tool.Key = "ToolClose" Then
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Root folder under ComDocsDir that holds the 1_DS, 2_DS and 2_TXT subfolders.
    ''' </summary>
    Private Function GetDirTmpLayout() As String
        Return Path.Combine(ComDocsDir(), "_CAMMAN10_Layout")
    End Function
    ''' <summary>
    ''' GetXmlFileB
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetXmlFileB() As String
        Dim xTmpDir As String = Path.Combine(GetDirTmpLayout(), "1_DS")
        If Not Directory.Exists(xTmpDir) Then Directory.CreateDirectory(xTmpDir)
        Dim xFileName As String = "CammanRibbon"
        Dim xExtension As String = Path.GetExtension(_LayFile)
        Return Path.Combine(xTmpDir, xFileName & xExtension)
    End Function
    ''' <summary>
    ''' GetXmlFile
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetXmlFile() As String
        Dim xTmpDir As String = Path.Combine(GetDirTmpLayout(), "2_DS")
        If Not Directory.Exists(xTmpDir) Then Directory.CreateDirectory(xTmpDir)
        Dim xFileName As String = Path.GetFileNameWithoutExtension(_LayFile)
        Dim xExtension As String = Path.GetExtension(_LayFile)
        Return Path.Combine(xTmpDir, xFileName & xExtension)
    End Function
    ''' <summary>
    ''' GetTxtFile
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTxtFile() As String
        Dim xTmpDir As String = Path.Combine(GetDirTmpLayout(), "2_TXT")
        If Not Directory.Exists(xTmpDir) Then Directory.CreateDirectory(xTmpDir)
        Dim xFileName As String = Path.GetFileNameWithoutExtension(_LayFile)
        Dim xExtension As String = ".txt"
        Return Path.Combine(xTmpDir, xFileName & xExtension)
    End Function

    ''' <summary>
    ''' Lets the user pick a layout XML, starting in the 2_DS folder. It replaces all of _ds with
    ''' the file contents, including the Tools table, and regenerates the text, without running
    ''' DataUpdate2.
    ''' </summary>
    Private Sub DataLoadXmlWithDialog()
        Try
            Using New WaitCursor
                Dim pathTmp As String = GetXmlFile()
                Dim OpenFileDialog As New System.Windows.Forms.OpenFileDialog
                OpenFileDialog.Filter = "XML Files (*.xml)|*.xml"
                OpenFileDialog.FilterIndex = 0
                OpenFileDialog.DefaultExt = "xml"
                OpenFileDialog.InitialDirectory = Path.GetDirectoryName(pathTmp)
                OpenFileDialog.FileName = Path.GetFileName(pathTmp)
                If OpenFileDialog.ShowDialog(Me) = DialogResult.OK Then
                    pathTmp = OpenFileDialog.FileName
                    ' Removes the 2_DS segment, so _CAMMAN10_Layout\2_DS\Lay.xml becomes
                    ' _CAMMAN10_Layout\Lay.xml. Since only the name and extension are used later,
                    ' GetXmlFile points back to the chosen file.
                    _LayFile = pathTmp.Replace("\2_DS\", "\")
                    ' Clearing both tables first means the Tools list now comes only from the
                    ' file, not from _dUT.
                    _ds.Clear()
                    If File.Exists(pathTmp) Then
                        Dim xrSettings As New XmlReaderSettings
                        ' DTD processing is prohibited and no resolver is set, so the reader
                        ' fetches no external entities or documents.
                        xrSettings.DtdProcessing = DtdProcessing.Prohibit
                        xrSettings.XmlResolver = Nothing
                        Using xr As XmlReader = XmlReader.Create(pathTmp, xrSettings)
                            _ds.ReadXml(xr)
                        End Using
                    End If
                    _ds.AcceptChanges()
                    'GetDURT&&Txt
                    Dim IncText As String = String.Empty
                    GetDURT(_dURT, IncText)
                    TextBox1.Text = IncText
                    Me.Text = "Ribbon - [" & IO.Path.GetFileName(_LayFile) & "]"
                End If
                OpenFileDialog = Nothing
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' The wait cursor flag is reset even when loading fails.
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads the file into a fresh DataSet with the same schema, then copies into _ds only the
    ''' Ribbon rows whose tool exists in the current Tools table. Example: a row for ToolOld, which
    ''' is no longer in _dUT, is dropped. The file's Tools table is not used.
    ''' </summary>
    Private Sub DataLoadXml(xmlFile As String)
        Dim dsTmp As DataSet = GetDs()
        If File.Exists(xmlFile) Then
            dsTmp.ReadXml(xmlFile)
        End If
        dsTmp.AcceptChanges()

        _ds.Tables("Ribbon").Clear()
        Dim drDs As DataRow
        For Each drDs In dsTmp.Tables("Ribbon").Rows
            ' Uses the Tools primary key; tool names are compared exactly as stored.
            If _ds.Tables("Tools").Rows.Find(drDs("Tool").ToString) Is Nothing Then
                'При обновлении их надо удалять 
                Continue For
            End If
            _ds.Tables("Ribbon").Rows.Add(drDs.ItemArray)
        Next
        _ds.Tables("Ribbon").AcceptChanges()
    End Sub

    ''' <summary>
    ''' Commits UltraGrid1, writes _ds with its inline schema so both tables and their column types
    ''' come back on ReadXml, then regenerates the text and writes it to the 2_TXT file.
    ''' </summary>
    Private Sub DataSaveXml()
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            _ds.AcceptChanges()

            Using New WaitCursor
                Dim pathTmp As String = GetXmlFile()
                Dim pathTxt As String = GetTxtFile()
                _ds.WriteXml(pathTmp, XmlWriteMode.WriteSchema)
                Dim TxtToFile As String = String.Empty
                ' The text comes from the just-committed _ds, so the file on disk matches the XML
                ' written above.
                GetDURT(_dURT, TxtToFile)
                TextBox1.Text = TxtToFile
                IO.File.WriteAllText(pathTxt, TxtToFile)
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Both DataSets stay Nothing until GetDs runs in RibbonLoad or in the Load handler, so every
    ''' method that uses them depends on one of those running first.
    ''' </summary>
    Private _dsB As System.Data.DataSet = Nothing
    Private _ds As System.Data.DataSet = Nothing

    ''' <summary>
    ''' Reloads the shared table from its file. When the file is missing, _dsB stays empty and
    ''' DataLoad later seeds it with every tool of _dUT.
    ''' </summary>
    Private Sub DataLoadXmlB()
        _dsB.Clear()
        _dsB.AcceptChanges()
        Dim pathTmp As String = GetXmlFileB()
        If File.Exists(pathTmp) Then
            _dsB.ReadXml(pathTmp)
        End If
        _dsB.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Commits pending UltraGrid3 edits so the file holds what the grid shows.
    ''' </summary>
    Private Sub DataSaveXmlB()
        Try
            UltraGrid3.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid3.UpdateData()
            _dsB.AcceptChanges()

            Using New WaitCursor
                Dim pathTmp As String = GetXmlFileB()
                _dsB.WriteXml(pathTmp, XmlWriteMode.WriteSchema)
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Commits both editable grids before merging, so edits in progress in either grid are part of
    ''' the merge.
    ''' </summary>
    Private Sub DataUpdate()
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            _ds.AcceptChanges()

            UltraGrid3.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid3.UpdateData()
            _dsB.AcceptChanges()

            DataUpdate2()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' For each tool that has rows in both tables, drops all of its _ds rows and adds the _dsB rows
    ''' in their place, at the end of the table. Tools with no _dsB rows keep their _ds rows, and
    ''' _dsB rows whose tool is not in _ds are not added. Example: _ds (T1, G1, ToolA) and (T2, G2,
    ''' ToolA) with _dsB (T9, G9, ToolA) end as one row (T9, G9, ToolA).
    ''' </summary>
    Private Sub DataUpdate2()
        Try
            Dim ToolCatTmp As New List(Of String)
            Dim drCatsLine As New List(Of DataRow)
            For Each drCatTmp As DataRow In _dsB.Tables("Ribbon").Rows
                ' When _dsB has several rows for one tool, the name repeats in the lists and all
                ' of those rows are added back later.
                If _ds.Tables("Ribbon").Select(String.Format("Tool='{0}'", Replace(drCatTmp("Tool").ToString, "'", "''"))).Count > 0 Then
                    ToolCatTmp.Add(drCatTmp("Tool").ToString)
                    drCatsLine.Add(drCatTmp)
                End If
            Next
            If ToolCatTmp.Count = 0 Then
                Exit Sub
            End If
            Dim ToolCat As New List(Of String)
            For Each drCatTmp As DataRow In drCatsLine
                ToolCat.Add(Replace(drCatTmp("Tool").ToString, "'", "''"))
            Next
            If ToolCat.Count = 0 Then
                Exit Sub
            End If
            ' Quotes are doubled inside the IN list: ToolA and It's give Tool IN('ToolA',
            ' 'It''s').
            For Each arow As DataRow In _ds.Tables("Ribbon").Select("Tool IN('" + String.Join("', '", ToolCat.ToArray) + "')")
                arow.Delete()
            Next
            ' Deleted rows are removed before the _dsB rows are added back with possibly the same
            ' keys.
            _ds.AcceptChanges()
            For Each drCatTmp As DataRow In drCatsLine
                _ds.Tables("Ribbon").Rows.Add(drCatTmp.ItemArray)
            Next
            _ds.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Groups the Ribbon table by Tab, then Group, then Tool. It fills dURT and, in parallel,
    ''' writes the same structure as source code for a function named UltraTbsMngInitRibbon, using
    ''' types qualified with MelneNor. Indentation is Chr(9) tabs, where PadLeft(3, Chr(9)) on an
    ''' empty string gives three.
    ''' </summary>
    Private Sub GetDURT(ByRef dURT As Dictionary(Of String, cURT), ByRef txtString As String)
        Dim Txt As New StringBuilder
        Txt.AppendLine("".PadLeft(2, Chr(9)) & "Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)")
        Txt.AppendLine("".PadLeft(3, Chr(9)) & "'*** Ribbon")
        Txt.AppendLine("".PadLeft(3, Chr(9)) & "Dim dURT As New Dictionary(Of String, MelneNor.cURT)")
        ' ByRef lets a Nothing dictionary be replaced by a new one visible to the caller; an
        ' existing one is cleared and refilled in place.
        If dURT Is Nothing Then
            dURT = New Dictionary(Of String, cURT)
        Else
            dURT.Clear()
        End If

        ' Works on a copy of the table, so the RowFilter changes below do not touch the view the
        ' grid shows.
        Dim DvDs As DataView = _ds.Tables("Ribbon").Copy.DefaultView

        ' Distinct tabs, taken before any filter is set. ToTable with distinct keeps the
        ' first-seen order of rows in the view.
        Dim dsUnion As DataTable = DvDs.ToTable(True, "Tab")
        For Each Dr As DataRow In dsUnion.Rows
            Dim Tab As String = Dr("Tab").ToString
            Txt.AppendLine("".PadLeft(3, Chr(9)) & "'Ribbon " & Tab)
            Txt.AppendLine("".PadLeft(3, Chr(9)) & String.Format("Dim dURTG_{0} As New Dictionary(Of String, MelneNor.cURTG)", Tab))

            Dim dURTG As New Dictionary(Of String, cURTG)
            ' Narrows the copy to one tab and then, below, to one tab and group. Each later
            ' assignment replaces the earlier filter.
            DvDs.RowFilter = String.Format("Tab='{0}'", Replace(Tab, "'", "''"))
            Dim dsG As DataTable = DvDs.ToTable(True, "Group")
            For Each DRG As DataRow In dsG.Rows
                Dim Group As String = DRG("Group").ToString
                Dim cURTG As New cURTG(False, New List(Of cUTP))
                Txt.AppendLine("".PadLeft(3, Chr(9)) & String.Format("dURTG_{0}.Add(""{1}"", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() ", Tab, Group) & "{")
                DvDs.RowFilter = String.Format("Tab='{0}' AND Group='{1}'", Replace(Tab, "'", "''"), Replace(Group, "'", "''"))
                ' Because the key forbids the same tool twice in one tab and group, this yields
                ' one entry per tool in that group.
                Dim dsG2 As DataTable = DvDs.ToTable(True, "Tool", "IsFirstInGroup")
                For i As Integer = 0 To dsG2.Rows.Count - 1
                    Dim DR2 As DataRow = dsG2.Rows(i)
                    Dim TT As String = CType(DR2.Item("Tool"), String)
                    Dim TG As String = "Infragistics.Win.DefaultableBoolean.False"
                    If CType(DR2.Item("IsFirstInGroup"), Boolean) = True Then
                        TG = "Infragistics.Win.DefaultableBoolean.True"
                    End If
                    Dim comma As String = ","
                    ' Every tool line but the last ends with a comma, so the emitted array
                    ' initializer is well formed.
                    If i = dsG2.Rows.Count - 1 Then
                        comma = ""
                    End If
                    ' Example for ToolOpen with IsFirstInGroup False: New
                    ' MelneNor.cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.False),
                    ' followed by a comma unless it is the last tool.
                    Txt.AppendLine("".PadLeft(4, Chr(9)) & String.Format("New MelneNor.cUTP(""{0}"", {1}){2}", TT, TG, comma))
                    'ValueCollection
                    If CType(DR2.Item("IsFirstInGroup"), Boolean) = True Then
                        cURTG.UTools.Add(New cUTP(TT, DefaultableBoolean.True))
                    Else
                        cURTG.UTools.Add(New cUTP(TT, DefaultableBoolean.False))
                    End If
                Next
                Txt.AppendLine("".PadLeft(3, Chr(9)) & "})))")
                ' Groups are distinct within a tab and tabs are distinct, so neither Add meets a
                ' duplicate key.
                dURTG.Add(Group, cURTG)
            Next
            Txt.AppendLine("".PadLeft(3, Chr(9)) & String.Format("dURT.Add(""{0}"", New MelneNor.cURT(False, dURTG_{0}))", Tab))
            Dim cURT As New cURT(False, dURTG)
            dURT.Add(Tab, cURT)
        Next
        Txt.AppendLine("".PadLeft(3, Chr(9)) & "Return dURT")
        Txt.AppendLine("".PadLeft(2, Chr(9)) & "End Function")
        ' The caller's string is set only once the whole text has been built.
        txtString = Txt.ToString
    End Sub
End Class
