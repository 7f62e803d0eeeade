' Shows an XML list file as an editable grid and writes it back when OK is pressed. On load the
' form restores its layout, sets up the toolbar manager and fills the DataTable _objDs from the
' file named by strDataSource, or builds an empty one-column table when that file is absent. It
' then binds the table to UltraGrid1 and marks the value and display member columns in their
' headers. Right-clicking a column header stores that column in _strLastColumnName and opens a
' popup whose tools make it the value or display member, or add or remove a "Desc" column.
' DataSave copies the grid rows into a clone of the table and writes it together with its schema,
' and the closing handler stores the layout and toolbar settings and disposes the table.
Imports System.Windows.Forms
Imports MelneNor
Imports JalleLia
Imports EvteVik.EvteVik
Imports System.Data
Imports Infragistics.Win.UltraWinGrid
Imports System.Runtime.InteropServices

''' <summary>Dialog zur Ansicht und Bearbeitung von Xml-Dokumente</summary>
Public Class dlgXmlView
    ''' <summary>
    ''' Kept in a field for the lifetime of the form; it is created at the very end of
    ''' UltraTbsMngInit, after the toolbar manager has been initialized and localized.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Table behind the grid: created in the Load handler before DataLoad fills it, bound by
    ''' UltraGridInit, copied row by row into a clone by DataSave, and disposed in FormClosing.
    ''' </summary>
    Private _objDs As DataTable
    ''' <summary>
    ''' Key of the column whose header was last right-clicked; it stays empty until then, and the
    ''' member tools ignore it while it is empty.
    ''' </summary>
    Private _strLastColumnName As String = ""
    ''' <summary>
    ''' Names a column of the "NcData" table in DsNcData; DataLoad reads it through the
    ''' auto-property's backing field _strColumnName to copy that column's type and maximum length
    ''' when the list file does not exist yet.
    ''' </summary>
    Property strColumnName As String = ""
    Property strColumnCaption As String = ""
    ''' <summary>
    ''' Path of the XML file that DataLoad reads and DataSave overwrites, both through the backing
    ''' field _strDataSource; it also appears in the window title.
    ''' </summary>
    Property strDataSource As String = ""

    ''' <summary>
    ''' Compared to grid column keys without regard to case. DataLoad and the toolbar tools change
    ''' the backing fields _strValueMember and _strDisplayMember, so a caller that reads these
    ''' properties after the dialog closes gets the columns chosen in it.
    ''' </summary>
    Property strValueMember As String = ""
    Property strDisplayMember As String = ""

#Region "Button ''OK'', ''Cancel'' und Abbruch des TextEingabe mit ESC-Taste"
    ''' <summary>
    ''' The file is written before the result is set; DataSave rethrows its errors, so a failed
    ''' write lands in the Catch here and the dialog stays open with no result.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Call DataSave()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Closes without calling DataSave, so grid edits are dropped and the file keeps its old
    ''' content; FormClosing still stores layout and toolbar settings.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "DialogFenster: ''Laden'' und ''Closing''"
    ''' <summary>
    ''' Runs after either button and also when the window is closed directly; only layout and
    ''' toolbar state are stored here, never the list data.
    ''' </summary>
    Private Sub dlgXmlView_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Call MyForm.LayoutSave(Me, StU, LayoutSave)
            With StU
                If LayoutSave Then
                    ' The height comes from the filter row, which exists because UltraGridInit
                    ' sets FilterUIType to FilterRow; it is stored under the form name plus
                    ' ".UltraGrid1.RowHeight".
                    .Item(Me.Name & ".UltraGrid1.RowHeight") = CType(UltraGrid1.DisplayLayout.Rows.FilterRow, UltraGridRow).Height
                End If
            End With

            If Not bolLayoutRemove AndAlso LayoutSave Then
                ' Same path that UltraTbsMngInit passes to UTbsMng.Init, so the toolbar state
                ' saved here is the state the next opening loads.
                Dim strFileName As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraToolbarsManager1)))
                Call UltraToolbarsManager1.SaveAsXml(strFileName, True)
            End If

            _objDs.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgXmlView_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = Rm.GetIcon("ToolEdit")
            ' The default title text puts the column caption into {0} and the data source path
            ' into {1}.
            Me.Text = Rm.GetString(Me.Name & "_Text", "XML-Ansicht: {0} - [{1}]", strColumnCaption, strDataSource)

            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            Call MyForm.LayoutLoad(Me, StU)

            Call UltraTbsMngInit() ' UltraToolbarsManager initialisieren

            ' Must exist before DataLoad clears and fills it and before UltraGridInit binds it.
            _objDs = New DataTable

            Call DataLoad()

            ' Binding happens after DataLoad, so the grid receives the table's columns;
            ' UltraGridSetMember below needs those bound columns of band 0 to set their captions.
            Call UltraGridInit()

            Call UltraGridSetMember()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
 
#Region "Grid: ''UltraGrid1_'' Ereignisse"
    Private Sub UltraGrid1_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Comparison binds tighter than And, so this reads e.Control And (e.KeyCode = Keys.A);
            ' Ctrl+A selects everything through UGrid.SelectAll.
            If e.Control And e.KeyCode = Keys.A Then
                Call UGrid.SelectAll(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            ' The UI element last entered by the mouse shows which part of the grid was clicked,
            ' and with none the click is ignored. GetContext returns the enclosing column header,
            ' or Nothing when the click was not on a header.
            Dim objLastElementEntered As Infragistics.Win.UIElement = CType(sender, UltraGrid).DisplayLayout.UIElement.LastElementEntered
            If objLastElementEntered Is Nothing Then Exit Sub
            Dim objColumnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(objLastElementEntered.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)

            If TypeOf objLastElementEntered Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                ' A click on a row selector with any button except the right one commits pending
                ' cell edits to the DataTable.
                If Not e.Button = MouseButtons.Right Then
                    ' UltraGrid mit aktuellen Daten aktualisieren
                    Call UltraGrid1.UpdateData()
                End If

            ElseIf Not objColumnHeader Is Nothing Then
                ' Only a right-click on a column header opens the popup; the remembered key is
                ' what the member tools in UltraToolbarsManager1_ToolClick then apply.
                If e.Button = MouseButtons.Right Then
                    ' Popup-Menü anzeigen wenn die rechte Maustaste gedrückt wurde
                    _strLastColumnName = objColumnHeader.Column.Key
                    UltraToolbarsManager1.ShowPopup("MenuPopupCols")
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterCellCancelUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        Try
            ' Cancelling a cell edit removes any error mark that UltraGrid1_Error set on that
            ' cell.
            Call UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A successful cell update clears the cell's error mark as well.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            Call UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowCancelUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            Call UGrid.SetUgError(e.Row, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
    End Sub

    Private Sub UltraGrid1_CellChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        Try
            ' nur Datenzellen
            If Not e.Cell.IsDataCell Then Exit Sub

            ' When an edit is typed back to its original value, the cell's error text is set to
            ' empty. Any exception in this handler is ignored without a message, unlike in the
            ' other handlers.
            If e.Cell.DataChanged AndAlso e.Cell.Value.Equals(e.Cell.OriginalValue) Then
                Call UGrid.SetUgError(e.Cell, "")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A data error is marked on the cell if one is given, otherwise on the row, and the text is
    ''' shown there rather than in a dialog.
    ''' </summary>
    Private Sub UltraGrid1_Error(sender As Object, e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        Try
            If e.DataErrorInfo.Cell IsNot Nothing Then
                Call UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
            ElseIf e.DataErrorInfo.Row IsNot Nothing Then
                Call UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
            End If

            'Don't display a message box.
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid: Initialisieren und laden der Standarddaten"
    ''' <summary>UltraGrid initialisieren</summary>
    Private Sub UltraGridInit()
        ' All display settings are applied before DataSource is assigned; UseFixedHeaders then
        ' runs on the bound grid.
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill

                .Text = ""

                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                ' New rows are entered in a fixed add row at the top, rows can be deleted and
                ' cells edited, and copy, paste and undo work across several cells.
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True

                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy _
                                                                Or AllowMultiCellOperation.Paste _
                                                                Or AllowMultiCellOperation.Undo


                ' Benötigt wenn Hintergrundfarbe gesetzt wird
                If .DisplayLayout.Override.RowAlternateAppearance.BackColor.IsEmpty Then
                    ' Colors are filled in only when unset, so colors already given elsewhere are
                    ' kept.
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                End If
                If .DisplayLayout.Override.RowAlternateAppearance.ForeColor.IsEmpty Then
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
                End If

                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement

                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Synchronized
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None

                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                ' A filter row under the headers filters each column with "Contains" as the only
                ' operator and applies it whenever a filter cell's value changes; FormClosing
                ' reads this row's height.
                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
                .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange


                ' Standard RowAppearance setzen
                Call UGrid.DefaultRowAppearance(UltraGrid1, StA)

                ' Daten zuweisen
                .DataSource = _objDs

                ' FixedHeaders einbinden
                Call UGrid.UseFixedHeaders(UltraGrid1)

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Grid: UltraToolbarsMng.. "
    ''' <summary>UltraToolbarsManager initialisieren</summary>
    Private Sub UltraTbsMngInit()
        Try
            ' Property Tools mit Standartwerte füllen und Eigenschaften setzen
            Dim dicTools As New Dictionary(Of String, cUT)
            ' Each key names a tool; ToolCustomize is the only tool with a shortcut, F4. The popup
            ' MenuPopupCols below holds the four column tools and is what a header right-click
            ' shows.
            dicTools.Add("ToolCustomize", New cUT(enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.F4, False, Nothing))
            dicTools.Add("ToolValueMember", New cUT(enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDisplayMember", New cUT(enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDescShow", New cUT(enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDescHidden", New cUT(enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))

            ' Property Tools - MenuPopup mit Standartwerte füllen
            dicTools.Add("MenuPopupCols", New cUT(enumToolType.PopupMenu, _
                                                  Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, _
                                                  Shortcut.None, False, _
                                                  New List(Of cUTP) From {New cUTP("ToolValueMember", Infragistics.Win.DefaultableBoolean.True), _
                                                                          New cUTP("ToolDisplayMember", Infragistics.Win.DefaultableBoolean.Default), _
                                                                          New cUTP("ToolDescShow", Infragistics.Win.DefaultableBoolean.True), _
                                                                            New cUTP("ToolDescHidden", Infragistics.Win.DefaultableBoolean.Default)}))

            ' Infragistics.Win.UltraWinToolbars.DockedPosition.Top, -1, -1 bedeuted Werte werden aus dem xml File geholt
            ' Properties Bar mit Standartwerte füllen
            Dim dicBars As New Dictionary(Of String, cUB)
            ' The toolbar "TbBar" carries the same four column tools plus ToolCustomize.
            dicBars.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Top, -1, -1, _
                                         False, False, _
                                         New List(Of cUTP) From {New cUTP("ToolValueMember", Infragistics.Win.DefaultableBoolean.True), _
                                                               New cUTP("ToolDisplayMember", Infragistics.Win.DefaultableBoolean.Default), _
                                                                 New cUTP("ToolDescShow", Infragistics.Win.DefaultableBoolean.True), _
                                                                  New cUTP("ToolDescHidden", Infragistics.Win.DefaultableBoolean.Default), _
                                                                 New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)}))

            ' Properties RibbonTabs mit Standartwerte füllen
            Dim dicRibbonTabs As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' Properties Tools-ComboDropDownButton mit Standartwerte füllen
            Dim lstCDI As New List(Of String)

            ' UltraToolbarsManager initialisieren
            Dim strFileName As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraToolbarsManager1)))
            ' lstCDI stays empty, so no combo drop-down items are defined. Init receives the file
            ' that FormClosing writes.
            Call UTbsMng.Init(UltraToolbarsManager1, dicTools, dicBars, dicRibbonTabs, strFileName, lstCDI)

            ' UltraToolbarsManager lokalisieren
            Call UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            ' Customizing is enabled and the restore point is taken after localizing, so it
            ' records the toolbars in their localized state.
            UltraToolbarsManager1.CreateRestorePoint()

            ' Eigenschaften für die Positionierung abspeichern
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>UltraToolbarsManager Eigenschaften für Ribbon füllen</summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        ' Builds two ribbon tabs with one group each: "RibbonTabTool" holds the four column tools
        ' and "RibbonTabLayout" holds ToolCustomize. The dictionary keys are the tab and group
        ' keys.
        Dim dicRibbonTabs As New Dictionary(Of String, cURT)

        ' RibbonTab: tool
        Dim dicTab As New Dictionary(Of String, cURTG)
        dicTab.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolValueMember", Infragistics.Win.DefaultableBoolean.False), _
                                                                                  New cUTP("ToolDisplayMember", Infragistics.Win.DefaultableBoolean.False), _
                                                                                  New cUTP("ToolDescShow", Infragistics.Win.DefaultableBoolean.False), _
                                                                                  New cUTP("ToolDescHidden", Infragistics.Win.DefaultableBoolean.False)}))
        dicRibbonTabs.Add("RibbonTabTool", New cURT(False, dicTab))

        ' RibbonTab: Layout 
        Dim dicLayout As New Dictionary(Of String, cURTG)
        dicLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)}))
        dicRibbonTabs.Add("RibbonTabLayout", New cURT(False, dicLayout))

        Return dicRibbonTabs
    End Function
#End Region


#Region "Routinen, die zum ui-Projekt lokal sind"

    ''' <summary>Datengrid laden</summary>
    Private Sub DataLoad()
        Try
            Me.UseWaitCursor = True

            ' Clear removes rows only; columns and schema of the table stay.
            _objDs.Clear()

            ' When the file exists, its own embedded schema defines the columns. The table name is
            ' set to "Item" before reading, which is the name the clone in DataSave carries when
            ' it writes.
            If IO.File.Exists(_strDataSource) Then
                ' Xml-Datei vorhanden, DataTable lesen
                _objDs.TableName = "Item"
                Call _objDs.ReadXmlSchema(_strDataSource)
                Call _objDs.ReadXml(_strDataSource)
            Else
                ' Xml-Datei nicht vorhanden, Schema und Table neu erstellen
                _objDs.TableName = "Item"
                With _objDs
                    Dim objNcData As New DsNcData
                    ' The new "Id" column takes the type and maximum length of the _strColumnName
                    ' column of the "NcData" table and is written as an XML attribute. If no such
                    ' column exists, the indexer returns Nothing, the next line throws, and the
                    ' Catch reports it before the members are checked.
                    Dim objDataColumn As DataColumn = objNcData.Tables("NcData").Columns(_strColumnName)
                    ' Neues DataColumn mit Dateneigenschaften von objDataColumn anfügen
                    Dim objColumn As DataColumn = .Columns.Add("Id", objDataColumn.DataType)
                    objColumn.ColumnMapping = MappingType.Attribute
                    objColumn.MaxLength = objDataColumn.MaxLength

                    ' WICHTIG: Schlüsselspalte festlegen, wenn nur ein Feld vorhanden ist
                    If .Columns.Count = 1 Then
                        ' A newly built list has just this column, so "Id" becomes the primary key
                        ' and the table rejects duplicate values.
                        .PrimaryKey = New DataColumn() {objColumn}
                    End If
                End With
            End If

            ' Marks all loaded rows as unchanged, so the grid starts with no pending changes.
            _objDs.AcceptChanges()

            ' Vorhandensein der Members prüfen
            If Not _objDs.Columns.Contains(_strValueMember) Then
                ' Example: with strValueMember left empty and a new list, Contains("") is false,
                ' so both members become "Id". If reading the file threw above, this check is
                ' never reached.
                _strValueMember = _objDs.Columns(0).ColumnName
            End If
            If Not _objDs.Columns.Contains(_strDisplayMember) Then
                _strDisplayMember = _objDs.Columns(0).ColumnName
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>Daten Grid speichern</summary>
    Private Sub DataSave()
        Try
            ' Clone copies the columns and constraints but no rows.
            Dim objDsChanges As DataTable = _objDs.Clone

            Dim objUltraGridRowEnumerator As RowEnumerator = UltraGrid1.Rows.GetEnumerator
            While objUltraGridRowEnumerator.MoveNext()
                Dim objUltraGridRow As UltraGridRow = objUltraGridRowEnumerator.Current
                With objDsChanges
                    ' ListObject is the table row behind each grid row, so rows are written in the
                    ' order the grid shows them, for example after sorting by a header. Rows deleted
                    ' in the grid are not written.
                    .Rows.Add(CType(objUltraGridRow.ListObject, DataRowView).Row.ItemArray)
                End With
            End While

            ' WriteSchema embeds the schema in the file, which DataLoad reads back with
            ' ReadXmlSchema before the data; the existing file is overwritten.
            objDsChanges.WriteXml(_strDataSource, XmlWriteMode.WriteSchema)

        Catch ex As Exception
            ' Rethrows so that OK_Button_Click reports the error and does not close the dialog.
            Throw
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' The tool keys checked below are the ones defined in UltraTbsMngInit.
            If e.Tool.Key = "" Then Exit Sub

            If e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolValueMember" Then
                ' _strLastColumnName is empty until a column header has been right-clicked. While
                ' it is empty, the members stay as they are.
                If _strLastColumnName <> "" Then _strValueMember = _strLastColumnName
                Call UltraGridSetMember()
            ElseIf e.Tool.Key = "ToolDisplayMember" Then
                If _strLastColumnName <> "" Then _strDisplayMember = _strLastColumnName
                Call UltraGridSetMember()
            ElseIf e.Tool.Key = "ToolDescShow" Then
                If Not _objDs.Columns.Contains("Desc") Then
                    ' Adds an optional text column "Desc", written as an attribute like "Id";
                    ' nothing happens when it already exists.
                    Dim objColumn As DataColumn = _objDs.Columns.Add("Desc", GetType(String))
                    objColumn.ColumnMapping = MappingType.Attribute
                End If
            ElseIf e.Tool.Key = "ToolDescHidden" Then
                If _objDs.Columns.Contains("Desc") Then
                    ' Removing the column drops its values from every row, so they are not written
                    ' on OK.
                    _objDs.Columns.Remove("Desc")

                    ' The comparison ignores case. Each member falls back to "Id", which is
                    ' the key column of a newly created list.
                    If _strDisplayMember.ToLower = "Desc".ToLower Then
                        _strDisplayMember = "Id"
                        Call UltraGridSetMember()
                    End If
                    If _strValueMember.ToLower = "Desc".ToLower Then
                        _strValueMember = "Id"
                        Call UltraGridSetMember()
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGridSetMember()
        Try
            ' Only band 0 is used because the grid is set to a single band. A column that matches
            ' both members gets the combined suffix, so in a new list where both members are "Id"
            ' the header reads "Id" followed by the " - ({0} & {1})" text filled with
            ' "ValueMember" and "DisplayMember". Every other column is reset to its plain key,
            ' which clears earlier marks on each call.
            For Each objColumn As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                If objColumn.Key.ToLower = _strValueMember.ToLower And objColumn.Key.ToLower = _strDisplayMember.ToLower Then
                    objColumn.Header.Caption = objColumn.Key & Rm.GetString("ViewColCapValueDisplayMember", " - ({0} & {1})", "ValueMember", "DisplayMember")
                ElseIf objColumn.Key.ToLower = _strValueMember.ToLower Then
                    objColumn.Header.Caption = objColumn.Key & Rm.GetString("ViewColCapValueMember", " - ({0})", "ValueMember")
                ElseIf objColumn.Key.ToLower = _strDisplayMember.ToLower Then
                    objColumn.Header.Caption = objColumn.Key & Rm.GetString("ViewColCapDisplayMember", " - ({0})", "DisplayMember")
                Else
                    objColumn.Header.Caption = objColumn.Key
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
