' Configures a data grid and moves machine data between the form's dataset and XML files, and
' fills dockable panes on demand. UltraGrid2Init either restores a grid layout saved as XML for
' this form and grid, or builds a default filterable single-band layout with drop-down lists and
' edit buttons. DataImport and DataExport both commit pending UltraGrid1 edits and call DataSave
' before showing a file dialog, then merge into or copy out of the shared _objDs through a fresh
' DsNcData. The dock manager events create an empty Panel per pane, fill it with a control when
' the pane is first shown, and remove the control when the pane is closed.
Imports System.Resources
Imports System.Windows.Forms
Imports MelneNor.clsOpenFileDialog
Imports MelneNor.clsSaveFileDialog
Imports MelneNor.ppCallBackFunctions
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid

Imports Camman.My.Resources
Imports Infragistics.Win.UltraWinToolbars
Imports JalleLia
Imports EvteVik
Imports MelneNor
Imports BrariTro
Imports MelneNor.UGrid
Imports MelneNor.UiTools
Imports System.IO
Imports MelneNorSerializable
Partial Public Class frmMachine
    Inherits System.Windows.Forms.Form

#Region "Grids"
    ''' <summary>
    ''' Takes one of two paths, depending on whether a saved layout file exists; the value lists and
    ''' the edit-button and drop-down column styles are set up only in the default path, not in the
    ''' restore path.
    ''' </summary>
    Private Sub UltraGrid2Init(ByRef ug As UltraGrid, ByRef dt As DataTable)
        Try
            ' The file sits in the user's application documents folder, named after the form and
            ' the grid, e.g. a form named frmMachine and a grid named UltraGrid2 give
            ' frmMachine_UltraGrid2.xml.
            Dim sIniFile As String = PathCombine(ComDocsAppUserDir(), $"{Name}_{ug.Name}.xml")
            If File.Exists(sIniFile) Then
                With ug
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' Binding before LoadFromXml means the bands and columns already exist when
                    ' the saved layout is applied to them.
                    .DataSource = dt
                    .DisplayLayout.LoadFromXml(sIniFile)
                    ' The stored height defaults to 0, and only a positive value is applied, so a
                    ' missing or zero setting leaves the filter row at its own height.
                    Dim height As Integer = CInt(StU($"{Name}.{.Name}.RowHeight", 0))
                    If (height > 0) Then
                        Dim filterRow As UltraGridRow = CType(.DisplayLayout.Rows.FilterRow, UltraGridRow)
                        filterRow.Height = height
                    End If
                    DefaultRowAppearanceGeneral(ug, StA)
                    UseFixedHeaders(ug)
                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True
                End With
            Else
                With ug
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' Default path: one band, a filter row above the data, and multi-column
                    ' sorting from the header.
                    .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                    ' New rows and deletions are allowed, but AllowUpdate is False, so existing
                    ' cells cannot be edited through this grid.
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True    'Löschen erlauben
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowSpanSizing
                    .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.AllowSpanSizing
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                    ' Each keystroke in the filter row re-filters immediately, and the only
                    ' operator offered is Contains.
                    .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True
                    DefaultRowAppearance(ug, StA)
                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    ' Clearing first makes DirectoryType and AddinCallMode the only value lists,
                    ' whatever the grid held before.
                    .DisplayLayout.ValueLists.Clear()
                    .DisplayLayout.ValueLists.Add("DirectoryType")
                    ' Each entry stores an integer and shows localized text, falling back to the
                    ' German default. The labels mark 6, 10, 12 and 14 as sums of 2, 4 and 8 (6 =
                    ' 2 + 4, 14 = 2 + 4 + 8), so those three values combine; 0 and 1 stand alone.
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(0, Rm.GetString("DirectoryType_0", "0 - Dateibezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(1, Rm.GetString("DirectoryType_1", "1 - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(2, Rm.GetString("DirectoryType_2", "2 - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(4, Rm.GetString("DirectoryType_4", "4 - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(6, Rm.GetString("DirectoryType_6", "2 & 4 - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(8, Rm.GetString("DirectoryType_8", "8 - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(10, Rm.GetString("DirectoryType_10", "2 & 8  - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(12, Rm.GetString("DirectoryType_12", "4 & 8  - Verzeichnisbezogen"))
                    .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(14, Rm.GetString("DirectoryType_14", "2 & 4 & 8  - Verzeichnisbezogen"))

                    .DisplayLayout.ValueLists.Add("AddinCallMode")
                    .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(0, Rm.GetString("AddinCallMode_0", "0 - Neuer Prozess"))
                    .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(1, Rm.GetString("AddinCallMode_1", "1 - Prozess öffnen"))
                    .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(2, Rm.GetString("AddinCallMode_2", "2 - Prozessende abwarten und Daten aktualisieren"))
                    .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(3, Rm.GetString("AddinCallMode_3", "3 - Prozessende abwarten und Datensatz aktualisieren"))

                    ' Binding happens after the lists exist and before the column setup below,
                    ' because Bands(0).Columns is only filled once dt is bound; every column named
                    ' below must therefore exist in dt.
                    .DataSource = dt

                    ' DropDownList restricts the cell to the DirectoryType values above.
                    .DisplayLayout.Bands(0).Columns("DirectoryType").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                    .DisplayLayout.Bands(0).Columns("DirectoryType").ValueList = .DisplayLayout.ValueLists("DirectoryType")

                    ' Path and file columns get an edit button on the cell.
                    .DisplayLayout.Bands(0).Columns("PepsCall").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("PepsDirectory").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("NcDirectory").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("OptNcDirectory").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("DncCall").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("TemplateFile").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("NcExportDirectory").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("NcExportFileExtensions").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    .DisplayLayout.Bands(0).Columns("ExportDirectory").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton

                    ' For BDE Presets CallMode
                    .DisplayLayout.Bands(0).Columns("MachineExtra02").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
                    ' DropDown, unlike DropDownList on DirectoryType, also lets the cell hold text
                    ' that is not one of the four call modes.
                    .DisplayLayout.Bands(0).Columns("MachineExtra02").ValueList = .DisplayLayout.ValueLists("AddinCallMode")

                    UseFixedHeaders(ug)
                End With
            End If
        Catch ex As Exception
            ' Errors are only shown, not rethrown, so the grid can be left partly configured.
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "Data"
    ''' <summary>
    ''' Merges a chosen XML file into _objDs. Returns quietly when there is no dataset or the dialog
    ''' is cancelled.
    ''' </summary>
    Private Sub DataImport()
        Try
            If _objDs Is Nothing Then Return
            ' Commits a cell still being edited, so DataSave persists it before the merge changes
            ' the data.
            UltraGrid1.UpdateData()
            DataSave()
            ' The format argument fills {0}, so the fallback title reads "XML- Datei wählen" and
            ' the filter below becomes "Datei (*.xml)|*.xml".
            Dim sTitle As String = Rm.GetString("OFD_Text", "{0}- Datei wählen", "XML")
            Dim sFilter As String = Rm.GetString("OFD_Filter", "Datei (*.{0})|*.{0}", "xml")
            Dim sFileName As String = ""

            Dim dlg As New OpenFileDialog
            With dlg
                .Title = sTitle
                .Filter = sFilter
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    sFileName = .FileName
                Else
                    ' A cancelled dialog disposes itself and leaves the data untouched.
                    dlg.Dispose()
                    Return
                End If
            End With
            dlg.Dispose()

            UseWaitCursor = True
            ' Reading into a DsNcData gives the file the same typed schema as _objDs before
            ' merging.
            Dim ds As New DsNcData
            ds.ReadXml(sFileName)
            ' With DataSet.Merge, incoming rows whose primary key matches an existing row
            ' overwrite its values, and all other rows are added.
            _objDs.Merge(ds)
            ds = Nothing
            ' Refreshes the view and the status text after the merge.
            DataUpdate()
            StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        Finally
            ' Runs on every exit, including the early Returns, so the wait cursor is always reset.
            UseWaitCursor = False
        End Try
    End Sub
    ''' <summary>
    ''' Writes the rows to an XML file: the selected rows if any are selected, otherwise every row
    ''' that passes the current filter, each with its child rows.
    ''' </summary>
    Private Sub DataExport()
        Try
            If _objDs Is Nothing Then Return
            UltraGrid1.UpdateData()

            ' When the filter hides every row there is nothing to export, so this returns before
            ' any dialog opens.
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Return
            DataSave()
            Dim sTitle As String = Rm.GetString("SFD_Text", "{0}- Datei speichern", "XML")
            Dim sFilter As String = Rm.GetString("SFD_Filter", "Datei (*.{0})|*.{0}", "xml")
            Dim sFileName As String = ""

            Dim dlg As New SaveFileDialog()
            With dlg
                .Title = sTitle
                .Filter = sFilter
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    sFileName = .FileName
                Else
                    dlg.Dispose()
                    Return
                End If
            End With
            dlg.Dispose()

            UseWaitCursor = True
            ' A separate DsNcData receives copies; a DataRow belongs to only one table, so the
            ' rows of _objDs cannot be added here directly.
            Dim ds As DsNcData = New DsNcData()
            With UltraGrid1
                If .Selected.Rows.Count = 0 Then
                    ' Yields the data rows that pass the filter, skipping group-by header rows.
                    Dim rws = .Rows.GetFilteredInNonGroupByRows()
                    For Each row As UltraGridRow In rws
                        ' The band key names the target table, so a row is copied into the table
                        ' with the same name in ds.
                        Dim dtAdd As DataTable = ds.Tables(row.Band.Key)
                        Dim r As DataRow = dtAdd.NewRow
                        ' Copying ItemArray transfers the values into a new row owned by ds.
                        r.ItemArray = DirectCast(row.ListObject, DataRowView).Row.ItemArray
                        dtAdd.Rows.Add(r)
                        ' Child rows are copied only for child bands that actually have rows, into
                        ' the child table of the relation keyed like the child band.
                        For Each child As UltraGridChildBand In row.ChildBands
                            If row.HasChild(child.Band) Then
                                For Each child2 As UltraGridRow In child.Rows
                                    Dim dtAdd2 As DataTable = ds.Relations(child.Key).ChildTable
                                    Dim r2 As DataRow = dtAdd2.NewRow
                                    r2.ItemArray = DirectCast(child2.ListObject, DataRowView).Row.ItemArray
                                    dtAdd2.Rows.Add(r2)
                                Next
                            End If
                        Next
                    Next
                Else
                    ' Same copying as above, applied only to the selected rows, whether or not a
                    ' filter is set.
                    For Each row As UltraGridRow In .Selected.Rows
                        Dim dtAdd As DataTable = ds.Tables(row.Band.Key)
                        Dim r As DataRow = dtAdd.NewRow
                        r.ItemArray = DirectCast(row.ListObject, DataRowView).Row.ItemArray
                        dtAdd.Rows.Add(r)
                        For Each child As UltraGridChildBand In row.ChildBands
                            If row.HasChild(child.Band) Then
                                For Each child2 As UltraGridRow In child.Rows
                                    Dim dtAdd2 As DataTable = ds.Relations(child.Key).ChildTable
                                    Dim r2 As DataRow = dtAdd2.NewRow
                                    r2.ItemArray = DirectCast(child2.ListObject, DataRowView).Row.ItemArray
                                    dtAdd2.Rows.Add(r2)
                                Next
                            End If
                        Next
                    Next
                End If
            End With

            ' DataSet.WriteXml with just a file name writes the data without the schema;
            ' DataImport supplies the schema again by reading into a typed DsNcData.
            ds.WriteXml(sFileName)
            ds = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        Finally
            UseWaitCursor = False
        End Try
    End Sub
#End Region
#Region "Events"
    ''' <summary>
    ''' Gives each pane that was not created automatically and has no control an empty placeholder
    ''' Panel, e.g. a pane with key Tools gets a panel named Panel_Tools; the real content is added
    ''' later, in PaneDisplayed.
    ''' </summary>
    Private Sub UltraDockManager1_InitializePane(sender As Object, e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
        Try
            Dim cp As Infragistics.Win.UltraWinDock.DockableControlPane
            If Not e.CreatedAutomatically AndAlso TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then
                cp = CType(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane)
                If cp.Control Is Nothing Then
                    Dim p As New Panel
                    p.Name = "Panel_" & cp.Key
                    p.Parent = Me
                    cp.Control = p
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the pane lazily: only when its panel is still empty, so showing the pane again does
    ''' not create a second control. The pane control is treated as a Panel, matching the
    ''' placeholder made in InitializePane.
    ''' </summary>
    Private Sub UltraDockManager1_PaneDisplayed(sender As Object, e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
        Try
            If e.Pane.Control Is Nothing = False AndAlso CType(e.Pane.Control, Panel).Controls.Count = 0 Then
                Dim c As Control = CtrlCreate(e.Pane.Key)
                If Not c Is Nothing Then
                    CType(e.Pane.Control, Panel).Controls.Add(c)
                    ' The control's saved layout is loaded after it is added to the panel.
                    CtrlLayoutLoad(c)
                Else 'Wenn c Nothing (Control in sub CtrlCreate nicht gefunden) close
                    ' If CtrlCreate returns Nothing for the key, the pane is closed instead of
                    ' staying empty.
                    e.Pane.Close()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraDockManager1_PaneHidden(sender As Object, e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
        Try
            ' Only a closed pane has its control removed; a pane that is merely hidden keeps it.
            If CType(e.Pane, Infragistics.Win.UltraWinDock.DockablePaneBase).Closed Then CtrlRemove(e.Pane)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A selects all grid rows.
            If e.Control And e.KeyCode = Keys.A Then
                SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.Return Then
                ' Return is handed to KeyDownReturn, and only the ReturnSave mode saves here;
                ' every other mode does nothing in this handler.
                Select Case KeyDownReturn(sender, e)
                    Case clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave
                        DataSave()
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "Do data"
    ''' <summary>
    ''' True only when an active cell exists and is in edit mode; otherwise, including after an
    ''' error, the function falls through to the default False.
    ''' </summary>
    Private Function DataCellIsInEditMode() As Boolean
        Try
            With UltraGrid1
                If Not .ActiveCell Is Nothing Then
                    If .ActiveCell.IsInEditMode = True Then
                        Return True
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Duplicates the active row as a new row in the first band, copying every column value by key.
    ''' </summary>
    Private Sub RowCopy()
        Try
            With UltraGrid1
                Dim r As UltraGridRow = .ActiveRow
                If r Is Nothing Then Return
                ' Guards: no active row, a child-band row, a non-data row such as a group-by
                ' header, or the add-row itself ends the copy.
                If r.Band.Index <> 0 Then Return 'Start Band only
                If r.IsDataRow = False Then Return
                If r.IsAddRow = True Then Return

                ' AddNew creates the new row in band 0, and the loop below copies each column's
                ' value into it from the source row r.
                Dim x As UltraGridRow = .DisplayLayout.Bands(0).AddNew
                Dim e As ColumnEnumerator = .DisplayLayout.Bands(0).Columns.GetEnumerator
                While e.MoveNext
                    x.Cells(e.Current.Key).Value = r.Cells(e.Current.Key).Value
                End While
                ' Selects the text of the copied Machine cell.
                x.Cells("Machine").SelectAll()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region
End Class
