' Provides a modal bulk editor in which the user fills values into a single template row; on OK
' those values are written to every NcData row of the passed dataset, both in each data source's
' database and in memory. Load builds the toolbar, creates the one-row table from the NcData
' schema, and binds it to UltraGrid1 with either the layout saved at the last closing or the
' stored default layout. It then copies column editors from the caller's grid. DataUpdateToDb
' picks the columns that were filled in and hands the work to a MyTask, whose action builds one
' parameterized UPDATE keyed by filename and runs it once per child row of each data source row.
' Grid and toolbar layouts are saved on closing under file names built from the assembly name,
' form name and control name.
Imports System.Data.Common
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms
Imports SolmeFen
Imports MelneNor
Imports JalleLia

Public Class dlgRowsEdit
   ''' <summary>
   ''' Holds the event helper created at the end of UltraTbsMngInit for UltraToolbarsManager1.
   ''' </summary>
   Private _UTbsMngEvent As UTbsMngEvent

   ''' <summary>
   ''' Task runner for the update; it is set only while DataUpdateToDb runs and is reset to Nothing
   ''' afterwards.
   ''' </summary>
   Private _objTask As MyTask = Nothing
   ''' <summary>
   ''' Dataset with the rows to change. Tables(0) holds data source rows with DataSource,
   ''' DataProvider and ConnectionString, and Relations(1) links each of them to the NcData rows the
   ''' update is applied to.
   ''' </summary>
   Private _objDs As DataSet = Nothing
   ''' <summary>
   ''' One-row edit table with the NcData schema. Its single row holds the values to apply, and
   ''' columns left DBNull are not written. It is disposed on closing.
   ''' </summary>
   Private _objDt As DataTable = Nothing

   ''' <summary>
   ''' Caller's grid, used only as the source of column styles, value lists, sort comparers and date
   ''' formats in UltraGridColInit.
   ''' </summary>
   Private _ug As UltraGrid
   Private _bolIsEscape As Boolean

   Private _lstFile As List(Of String)

   ''' <summary>
   ''' File name stem passed to the UGrid default layout load and save; together with _UgKeyT it
   ''' selects the stored default layout.
   ''' </summary>
   Private _UgFilenameT As String = "Ug_PluginCtlDataSets_dlgRowsEdit"
   ''' <summary>
   ''' Key of the default layout. It is read from user settings on Load, shown in brackets in the
   ''' title and stored again on closing.
   ''' </summary>
   Private _UgKeyT As String = "Standard_Layout"
   ''' <summary>
   ''' Identifying columns that must keep their per-row values. They are hidden, kept out of the
   ''' column chooser and skipped when the columns to update are picked.
   ''' </summary>
   Private _AryCol As String() = {"filename", "programnumber", "machine", "datatype", "nestmode"}

    '**
    Public Sub New(ByRef ug As UltraGrid, ByRef objDs As clsDsNcDatas)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _ug = ug
        ' Both references are only stored; the grid and the edit table are built later in Load.
        _objDs = objDs
    End Sub

    '**
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' DataUpdateToDb returns 0 when nothing was written (no rows, no filled column, or the
            ' user answered No), so the dialog stays open for more editing. Both -1 (error) and 1
            ' (success) close it with OK.
            If (DataUpdateToDb() = 0) Then Return

            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = DialogResult.Cancel
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Sub dlgRowsEdit_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The form layout is saved first. The filter-row height is stored separately because
            ' UltraGridInit reads it back after the grid XML is loaded.
            MyForm.LayoutSave(Me, clsGlobal.UserSettings, clsGlobal.LayoutSave)
            With clsGlobal.UserSettings
                If clsGlobal.LayoutSave AndAlso UltraGrid1.DisplayLayout.Rows.FilterRow IsNot Nothing Then
                    .Setting(Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
                ' The layout key is stored even when layout saving is off, so the next Load starts
                ' from the same default layout key.
                .Setting(Name & "_UgLayout") = _UgKeyT
            End With

            If clsGlobal.LayoutSave Then
                ' Same file name that UltraTbsMngInit passes to UTbsMng.Init for the toolbar
                ' manager.
                Dim filename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(filename, True)

                ' Same file name that UltraGridInit checks for; whether it exists decides between
                ' restoring this layout and falling back to the default layout.
                filename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(filename)
            End If

            ' The one-row edit table created in DataTableInit is disposed here because the dialog
            ' owns it.
            _objDt.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Sub dlgRowsEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Icon = clsGlobal.AssemblyResourceManager.GetIcon("ToolRowsEdit")
            Text = clsGlobal.AssemblyResourceManager.GetString(Name & "_Text", "Daten bearbeiten")

            OK_Button.Image = clsGlobal.AssemblyResourceManager.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.AssemblyResourceManager.GetImage("Button_Cancel", clsGlobal.Size16)

            ' immer als letztes, sonst Fehler bei der Grid Größe
            MyForm.LayoutLoad(Me, clsGlobal.UserSettings)

            ' Order matters here. The toolbar must exist before UltraGridInit and LayoutEdit set
            ' its state buttons, and DataTableInit must run before the grid is bound to _objDt.
            UltraTbsMngInit()
            DataTableInit()

            ' Reads the stored default layout key and falls back to Standard_Layout when none is
            ' stored.
            _UgKeyT = CStr(clsGlobal.UserSettings.Setting(Name & "_UgLayout", _UgKeyT))
            ' UltraGridInit returns True only when the grid XML from the last closing was
            ' restored. Otherwise it has applied the base settings and ColumnLayout, and the
            ' stored default layout is then loaded without a dialog.
            If Not UltraGridInit() Then
                ResetLayoutUg2(False)
            Else
                Text = clsGlobal.AppResourceManager.GetString(Name & "_Text", "Daten bearbeiten") & " - " & "[" & _UgKeyT & "]"
            End If

            ' Runs after whichever layout was loaded, so styles, value lists and the hidden
            ' identifying columns override anything that layout contained. Layout editing then
            ' starts switched off.
            UltraGridColInit()
            UltraGridColHidden()
            LayoutEdit(False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A is routed to UGrid.SelectAll for this grid.
            If e.Control And e.KeyCode = Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.Escape Then
                _bolIsEscape = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As UltraGrid = DirectCast(sender, UltraGrid)

            ' Uses the last UI element the mouse entered to find what was clicked; there is
            ' nothing to do when none was entered.
            Dim t As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If t Is Nothing Then Return

            Dim c As UltraGridCell = TryCast(t.GetContext(GetType(UltraGridCell)), UltraGridCell)
            ' A click outside any cell leaves edit mode, which commits the cell being edited into
            ' the bound row.
            If c Is Nothing Then
                ug.PerformAction(UltraGridAction.ExitEditMode)
            End If

            ' A right click on the row selector header or the corner region opens the property
            ' popup menu defined in UltraTbsMngInit.
            If TypeOf (t) Is RowSelectorHeaderUIElement Or TypeOf (t) Is RowColRegionIntersectionUIElement Then
                If e.Button = MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf (t) Is RowSelectorUIElement Then
                ' A click with any other button on a row selector pushes pending edits into the
                ' bound row.
                If e.Button = MouseButtons.Right Then Return

                UltraGrid1.UpdateData()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Function UltraGridInit() As Boolean
        Try
            ' Same file name that FormClosing writes; when it exists, the saved layout is restored
            ' on top of the bound table.
            Dim filename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Name, UltraGrid1.Name))
            If System.IO.File.Exists(filename) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""

                    ' The table is bound before the XML layout is loaded, so the layout is applied
                    ' to the bound columns.
                    .DataSource = _objDt
                    .DisplayLayout.LoadFromXml(filename)

                    ' A value of 0 means no height was stored; a stored height only applies when
                    ' the restored layout has a filter row.
                    Dim iRowHeight As Integer = CInt(clsGlobal.UserSettings(Name & ".UltraGrid1.RowHeight", 0))
                    If iRowHeight > 0 AndAlso .DisplayLayout.Rows.FilterRow IsNot Nothing Then
                        .DisplayLayout.Rows.FilterRow.Height = iRowHeight
                    End If

                    ' Row appearance comes from the shared settings and the active and selected
                    ' highlighting is turned off, as in UltraGridInit2, except that
                    ' DefaultRowAppearanceGeneral is used here.
                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.CamSettings)
                    .DisplayLayout.SelectionOverlayColor = Nothing
                    .DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False
                    .DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False
                    .DisplayLayout.SelectionOverlayBorderThickness = 0

                    UGrid.UseFixedHeaders(UltraGrid1)
                    ' Updates are switched on after the XML load, whatever the saved layout
                    ' contained.
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                End With

                Return True
            End If

            ' With no saved file the grid gets the base settings, the detail column layout with
            ' the table view button off, and only the dataarchive and datacomment columns visible
            ' until ResetLayoutUg2 loads the default layout.
            UltraGridInit2()

            UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout
            DirectCast(UltraToolbarsManager1.Tools("ToolTableView"), StateButtonTool).InitializeChecked(False)

            For Each c As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                Select Case c.Key.ToLower
                    Case "dataarchive", "datacomment"
                    Case Else
                        c.Hidden = True
                End Select
            Next

            ' False tells Load to load the stored default layout.
            Return False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    '**
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                ' One band laid out vertically. Rows cannot be added or deleted, so the template
                ' row stays the only row.
                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True

                ' Enables copy, paste and similar operations across selected cells of the template
                ' row.
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                .DisplayLayout.Override.SelectTypeCol = SelectType.Extended
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.Both
                .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.WithinBand
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.Both
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.CamSettings)
                .DisplayLayout.SelectionOverlayColor = Nothing
                .DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False
                .DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False
                .DisplayLayout.SelectionOverlayBorderThickness = 0

                ' Cell changes reach the bound row when a cell changes or loses focus, so
                ' DataUpdateToDb reads current values from _objDt.
                .UpdateMode = UpdateMode.OnCellChangeOrLostFocus

                ' The table is bound last, after all override settings are in place.
                .DataSource = _objDt
                UGrid.UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '**
    Private Sub UltraGridColInit()
        Try
            ' Walks the caller's grid and copies editor settings onto columns of this grid with
            ' the same key; keys that do not exist here are skipped.
            For Each c As UltraGridColumn In _ug.DisplayLayout.Bands(0).Columns
                If Not UltraGrid1.DisplayLayout.Bands(0).Columns.Exists(c.Key) Then Continue For

                Dim col As UltraGridColumn = UltraGrid1.DisplayLayout.Bands(0).Columns(c.Key)
                ' A failure on one column is reported, and the loop continues with the next
                ' column.
                Try
                    col.Style = c.Style
                    col.CellMultiLine = c.CellMultiLine

                    If c.SortComparer IsNot Nothing Then
                        col.SortComparer = c.SortComparer
                    End If

                    ' Format and input mask are copied only for DateTime columns, so other columns
                    ' keep their own formatting.
                    If c.DataType Is GetType(DateTime) Then
                        col.Format = c.Format
                        col.MaskInput = c.MaskInput
                    End If

                    ' Value lists are copied for all three drop-down styles, so the template row
                    ' offers the same choices as the caller's grid.
                    If ((c.Style = UltraWinGrid.ColumnStyle.DropDownList) Or (c.Style = UltraWinGrid.ColumnStyle.DropDownValidate)) Then
                        col.ValueList = c.ValueList
                    ElseIf (c.Style = UltraWinGrid.ColumnStyle.DropDown) Then
                        col.ValueList = c.ValueList
                    End If
                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try

                col = Nothing
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the identifying columns in _AryCol again. It is called after every action that can
    ''' load or edit a layout, because such a layout could show them.
    ''' </summary>
    Private Sub UltraGridColHidden()
        For Each c As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
            If _AryCol.Contains(c.Key.ToLower) Then
                c.ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                c.Hidden = True
            End If
        Next
    End Sub

    '**
    Private Sub UltraTbsMngInit()
      ' Tools are declared once by key and then placed into the property popup menu, the top
      ' docked bar and the ribbon tabs, so one key can appear in several places.
      Try
         'Tools
         Dim tools As New Dictionary(Of String, cUT) From {
            {"ToolCustomize", New cUT(enumToolType.link, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing)},
            {"ToolTableView", New cUT(enumToolType.StateButton, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
            {"ToolEdit", New cUT(enumToolType.StateButton, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
            {"ToolPropertyColumns", New cUT(enumToolType.link, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
            {"ToolPropertyGrid", New cUT(enumToolType.link, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
            {"ToolResetLayoutUg", New cUT(enumToolType.link, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
            {"ToolSaveLayoutUg", New cUT(enumToolType.link, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing)},
            {"MenuPopupProperty", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP) From {
                New cUTP("ToolPropertyColumns", DefaultableBoolean.Default),
                New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default)
                })}
         }


         'ToolbarsDock
         Dim toolbarsDock As New Dictionary(Of String, cUB) From {
            {"TbBar", New cUB(DockedPosition.Top, -1, -1, False, False, New List(Of cUTP) From {
                New cUTP("ToolTableView", DefaultableBoolean.True),
                New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                New cUTP("ToolEdit", DefaultableBoolean.True),
                New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                New cUTP("ToolCustomize", DefaultableBoolean.True)
                })}
         }


         'Ribbon
         Dim ribbon As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

         ' The file name here is the same one FormClosing uses to save the toolbar manager.
         UTbsMng.Init(UltraToolbarsManager1, tools, toolbarsDock, ribbon, EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Name, "UltraToolbarsManager1")), New List(Of String) From {"ToolResetLayoutUg"})
         UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.AssemblyResourceManager, "ToolRowsEdit")

         With UltraToolbarsManager1.ToolbarSettings
            .AllowCustomize = DefaultableBoolean.True
         End With

         'Restore Punkt immer nach dem Erstellen von UTbsMng
         UltraToolbarsManager1.CreateRestorePoint()

         _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   '*****
   Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
      ' Builds two ribbon tabs: one holds the edit-mode button and the other groups the layout
      ' tools. Each group key maps to its list of tools.
      Dim ret As New Dictionary(Of String, cURT)

      Dim tab As New Dictionary(Of String, cURTG) From {
               {"RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP) From {
                     New cUTP("ToolEdit", DefaultableBoolean.False)
                     })}
      }
      ret.Add("RibbonTabTool", New cURT(False, tab))

      tab = New Dictionary(Of String, cURTG) From {
               {"RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP) From {
                     New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                     New cUTP("ToolPropertyGrid", DefaultableBoolean.False)
                     })},
               {"RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP) From {
                     New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)
                     })},
               {"RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP) From {
                     New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)
                     })},
               {"RibbonTabLayout_Table", New cURTG(False, New List(Of cUTP) From {
                     New cUTP("ToolTableView", DefaultableBoolean.False)
                     })},
               {"RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP) From {
                     New cUTP("ToolCustomize", DefaultableBoolean.False)
                     })}
         }
      ret.Add("RibbonTabLayout", New cURT(False, tab))

      Return ret
   End Function

   '**
   Private Sub DataTableInit()
      Dim dt As DataTable
      Dim objDsLayCols As DsLayCols
      Try
         Dim ds As New DsNcData
         ' Clone copies only the NcData schema and no rows, so the table starts empty.
         dt = ds.Tables("NcData").Clone
         ' Adds the single template row: the first column gets "NewRow" and the others get their
         ' default value or DBNull. Columns still DBNull on OK count as untouched and are not
         ' updated.
         dt.Rows.Add("NewRow")
         ' Marks the template row as Unchanged instead of Added.
         dt.AcceptChanges()

         'LayoutCols
         objDsLayCols = New DsLayCols
         ' Captions come from the localized layout column table; keys that are not columns of
         ' NcData are ignored.
         objDsLayCols.DataLoadLocalize()

         For Each r As DataRow In objDsLayCols.Tables("LayCol").Rows
            Dim key As String = CType(r("Key"), String)
            With dt
               If .Columns.Contains(key) Then
                  .Columns(key).Caption = CType(r("Caption"), String)
               End If
            End With
         Next

         ' Assigned only after the captions are set, so after an error _objDt stays Nothing.
         _objDt = dt
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
      Try
         ' Tools without a key are ignored; each handled key returns after its action.
         If e.Tool.Key <> "" Then
            If e.Tool.Key = "ToolCustomize" Then
               UltraToolbarsManager1.Customize()
               Return
            End If

            ' Checked means table view (no row layout); unchecked means the detail column layout.
            If e.Tool.Key = "ToolTableView" Then
               If CType(e.Tool, StateButtonTool).Checked Then
                  UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.None
               Else
                  UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout
               End If

               Return
            End If

            If e.Tool.Key = "ToolEdit" Then
               If CType(e.Tool, StateButtonTool).Checked Then
                  LayoutEdit(True)
               Else
                  LayoutEdit(False)
               End If
               Return
            End If

            ' The property dialogs open in the mode that matches the current row layout style. The
            ' identifying columns are hidden again afterwards because the dialog may have shown
            ' them.
            If e.Tool.Key = "ToolPropertyColumns" Then
               If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                  UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Detail, 0)
               Else
                  UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
               End If

               UltraGridColHidden()
               Return
            End If

            If e.Tool.Key = "ToolPropertyGrid" Then
               If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                  UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Detail, False, -1, clsGlobal.UserSettings, clsGlobal.LayoutSave)
               Else
                  UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.UserSettings, clsGlobal.LayoutSave)
               End If

               UltraGridColHidden()
               Return
            End If

            ' A reset can load a layout that shows the identifying columns, so they are hidden
            ' again.
            If e.Tool.Key = "ToolResetLayoutUg" Then
               ResetLayoutUg()
               UltraGridColHidden()

               Return
            End If

            If e.Tool.Key = "ToolSaveLayoutUg" Then
               SaveLayoutUg()
               Return
            End If
         End If
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   '**
   Private Sub dlgRowsEdit_Shown(sender As Object, e As EventArgs) Handles Me.Shown
      Try
         With UltraGrid1
            ' Moves focus into the template row; Rows(0) exists because DataTableInit added one
            ' row. The action sequence enters edit mode and ends on the last cell of that row.
            .Focus()
            .PerformAction(UltraGridAction.FirstRowInGrid)

            .Rows(0).Activate()
            .PerformAction(UltraGridAction.EnterEditMode)
            .PerformAction(UltraGridAction.PrevCell)
            .PerformAction(UltraGridAction.LastCellInRow)
         End With
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   '**
   Private Sub UltraGridLayoutsSave()
      Try
         ' Writes each keyed layout of the grid's Layouts collection to its own XML file named
         ' from form, grid and layout key, without the assembly name prefix used elsewhere.
         For Each objGridLayout As UltraGridLayout In UltraGrid1.Layouts
            If objGridLayout.Key.Length > 0 Then
               Dim filename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", Name, UltraGrid1.Name, objGridLayout.Key))
               objGridLayout.SaveAsXml(filename)
               If _lstFile.Contains(filename, StringComparer.CurrentCultureIgnoreCase) Then _lstFile.Remove(filename)
            End If
         Next
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

    '**
    Private Sub LayoutEdit(ByVal bEditMode As Boolean)
        Try
            With UltraGrid1
                ' True unlocks moving and sizing of columns, labels, cells and rows. False locks
                ' all of them and fixes the row size. Column swapping stays off in both modes.
                If bEditMode Then
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.Both
                    .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.WithinBand
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.Both
                    .DisplayLayout.Override.AllowRowLayoutCellSizing = RowLayoutSizing.Both
                    .DisplayLayout.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.Both
                    .DisplayLayout.Override.RowSizing = RowSizing.Free
                Else
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.NotAllowed
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.None
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.None
                    .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.None
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.None
                    .DisplayLayout.Override.AllowRowLayoutCellSizing = RowLayoutSizing.None
                    .DisplayLayout.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.None
                    .DisplayLayout.Override.RowSizing = RowSizing.Fixed
                End If

                ' Syncs the ToolEdit button with the mode; InitializeChecked sets its state
                ' without raising the ToolClick that calls this method.
                DirectCast(UltraToolbarsManager1.Tools("ToolEdit"), StateButtonTool).InitializeChecked(bEditMode)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

   '**
   Private Sub ResetLayoutUg()
      Try
         ' Only when a default layout was actually loaded, the table view button is synced to the
         ' loaded row layout style, the base grid settings are applied again and column editors
         ' are copied from the caller's grid.
         If ResetLayoutUg2(True) Then
            If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
               DirectCast(UltraToolbarsManager1.Tools("ToolTableView"), StateButtonTool).InitializeChecked(False)
            Else
               DirectCast(UltraToolbarsManager1.Tools("ToolTableView"), StateButtonTool).InitializeChecked(True)
            End If
            UltraGridInit2()
            UltraGridColInit()
         End If

         ' Edit mode is switched off whether or not a layout was loaded.
         LayoutEdit(False)
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   '**
   Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
      Dim aryTable As New List(Of String) From {"NcData"}
      ' showDlg is True from the toolbar and False from Load; the result tells whether a stored
      ' default layout was loaded.
      Dim bolRet As Boolean = UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.UserSettings, clsGlobal.LayoutSave, clsGlobal.LayoutSettings, UltraGrid1, _UgKeyT, aryTable, showDlg)

      'siehe Form_Load
      If Not bolRet AndAlso UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
         ' When no stored layout was loaded and the grid is still in ColumnLayout, as
         ' UltraGridInit leaves it, UGrid.ToggleLayout switches it to detail mode.
         UGrid.ToggleLayout(UltraGrid1, 10, UGrid.enumGridLayoutMode.Detail)
      End If

      ' The title always shows the current layout key in brackets after a reset.
      Text = clsGlobal.AppResourceManager.GetString(Name & "_Text", "Daten bearbeiten") & " - " & "[" & _UgKeyT & "]"

      Return bolRet
   End Function

   '**
   Private Sub SaveLayoutUg()
      Try
         Dim aryTable As New List(Of String) From {"NcData"}
         ' Stores the current grid layout as the default layout for the NcData table under
         ' _UgFilenameT and _UgKeyT.
         UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.UserSettings, clsGlobal.LayoutSave, clsGlobal.LayoutSettings, UltraGrid1, _UgKeyT, aryTable)

         Text = clsGlobal.AppResourceManager.GetString(Name & "_Text", "Daten bearbeiten") & " - " & "[" & _UgKeyT & "]"

         LayoutEdit(False)
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

    'Datenfeld speichern
    '*****
    Private Function DataUpdateToDb() As Integer
        Try
            ' cntDs is the number of NcData rows to update; it drives the empty check and the
            ' choice between the singular and plural question text.
            Dim cntDs As Integer = _objDs.Tables("NcData").Rows.Count
            If cntDs = 0 Then Return 0

            ' Values are read from the template row, so an empty edit table means there is nothing
            ' to apply.
            If _objDt.Rows.Count = 0 Then Return 0

            'Alle Spalten auf Unterschiede prüfen
            Dim ColumnKeys As New List(Of String)
            ' A column is written only when it is visible, is not an identifying column and is
            ' filled in the template row. Example: if the user fills only datacomment, ColumnKeys
            ' is {datacomment} and the statement becomes UPDATE NCDATA SET datacomment =
            ' @datacomment WHERE FILENAME = @Filename.
            For Each c As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                If c.Hidden Then Continue For
                If _AryCol.Contains(c.Key.ToLower) Then Continue For
                If IsDBNull(_objDt.Rows(0)(c.Key)) Then Continue For

                ColumnKeys.Add(c.Key)
            Next
            ' When nothing is filled in, 0 keeps the dialog open without asking.
            If ColumnKeys.Count = 0 Then Return 0

            Dim msgText As String = Nothing
            If cntDs = 1 Then
                msgText = clsGlobal.AppResourceManager.GetString("Msg_DataRowUpdate_1", "Wollen Sie {0} Datensatz aktualisieren?", cntDs)
            Else
                msgText = clsGlobal.AppResourceManager.GetString("Msg_DataRowUpdate_2", "Wollen Sie {0} Datensätze aktualisieren?", cntDs)
            End If
            ' Answering No returns 0, so nothing is written and the dialog stays open.
            If MyMsgBox.Show(msgText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, clsGlobal.AppResourceManager.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then Return 0

            Dim ret As Integer = 0
            Using New WaitCursor()
               _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.AssemblyResourceManager.GetString("msg_Update", "Datensätze aktualisieren"))
               ' The lambda captures ColumnKeys, which the action extends with Filename.
               _objTask.TaskAdd(New Task(Sub() DataUpdateToDbAction(_objTask, ColumnKeys)))

               ' Errors from the task surface through ErrMsg rather than an exception; any message
               ' turns the result into -1.
               _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
               If _objTask.ErrMsg.Length > 0 Then
                  MsgBox(_objTask.ErrMsg)
                  ret = -1
               Else
                  ret = 1
               End If
               _objTask = Nothing
            End Using

            ' Accepts the values the action wrote back into the child rows. This runs for both
            ' results, so rows updated before an error are also marked unchanged.
            _objDs.AcceptChanges()

            Return ret
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Return -1
        End Try
   End Function

   '***
   Private Function DataUpdateToDbAction(ByVal objMyTask As MyTask, ByVal lstCol As List(Of String)) As Boolean
      ' The method runs inside a Task, so Task.CurrentId selects the progress entry this task
      ' reports to through MyTask.
      Dim nTaskIndex As Integer = Task.CurrentId.Value
      Dim objMyTaskIfc As LorvotroProgressChangedEventArgs = Nothing
      If objMyTask IsNot Nothing Then
         objMyTaskIfc = objMyTask(nTaskIndex)
         objMyTaskIfc.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
         objMyTaskIfc.ProgressText = clsGlobal.AssemblyResourceManager.GetString("msg_Update", "Datensätze aktualisieren")
         objMyTaskIfc.ProgressValue = 0
         ' The progress maximum is the row count of Tables(1). The progress value counts processed
         ' child rows across all data sources: 2 rows under the first source and 3 under the
         ' second end at 5.
         objMyTaskIfc.ProgressMax = _objDs.Tables(1).Rows.Count
      End If

      Dim objDsDr As DataRow = Nothing
      ' The single template row that holds the values to apply.
      Dim objDtDr As DataRow = _objDt.Rows(0)

      Dim objCol As String = String.Empty
      Dim objDataSource As String = String.Empty
      Dim objDataProvider As String = String.Empty
      Dim objConnectionString As String = String.Empty

      Dim objDateNow As Date = Now()
      ' Prefix for long text columns: short date, short time and user name, followed by a space
      ' and put before the new text.
      Dim objFormatComment As String = String.Format("{0} {1} {2} ", objDateNow.ToShortDateString(), objDateNow.ToShortTimeString, EvteVik.EvteVik.Username)

      Dim objColName As String = Nothing
      Dim objDbCmd As IDbCommand = Nothing
      ' Only the first data source row is used to build the command template, because Exit For
      ' stops after it. The connection is created but never opened; it only supplies a command for
      ' the right provider.
      For Each dr As DataRow In _objDs.Tables(0).Rows
         objDataSource = dr("DataSource").ToString()
         objDataProvider = dr("DataProvider").ToString()
         objConnectionString = dr("ConnectionString").ToString()

         Dim objDcc As New BrariTro.BrariTroCls(objDataSource, objDataProvider, objConnectionString)
         Dim objDcCnn As DbConnection = objDcc.Pf.CreateConnection()

         objDcCnn.ConnectionString = objDcc.CnnStr
         objDbCmd = objDcCnn.CreateCommand()

         Dim lstCols As New List(Of String)
         For Each objColName In lstCol
            lstCols.Add(String.Format("{0} = @{0}", objColName))
         Next

         ' Column names come from the grid column keys, and the values go in as parameters.
         objDbCmd.CommandText = "UPDATE NCDATA SET " & String.Join(", ", lstCols.ToArray) & " WHERE FILENAME = @Filename"

         Dim objDbParameter As IDbDataParameter

         ' Parameters are added in the same order as lstCol, and Filename is appended last to
         ' both, so Parameters(i) matches lstCol(i) in the loops below. With lstCol {dataarchive,
         ' datacomment} the order is @dataarchive, @datacomment, @Filename.
         For Each objColName In lstCol
            objDbParameter = objDbCmd.CreateParameter()
            objDbParameter.ParameterName = "@" & objColName
            objDbParameter.Value = objDtDr(objColName)
            objDbCmd.Parameters.Add(objDbParameter)
         Next

         'Filename fix dazugegeben
         objColName = "Filename"
         objDbParameter = objDbCmd.CreateParameter()
         objDbParameter.ParameterName = "@" & objColName
         ' The template row's Filename value is only a placeholder; it is replaced by each child
         ' row's own filename before each execution.
         objDbParameter.Value = objDtDr(objColName)
         objDbCmd.Parameters.Add(objDbParameter)
         ' The passed list is the same instance as ColumnKeys in DataUpdateToDb, so Filename is
         ' added there too.
         lstCol.Add(objColName)
         Exit For 'eine Datenquelle kommt nur aus der Anwendung
      Next

      Dim intTaskInfoIndex As Integer = 0
      Try
         ' Each data source row gets its own connection, and every NcData child row reached
         ' through Relations(1) is updated with one statement of its own.
         For Each dr As DataRow In _objDs.Tables(0).Rows
            objDataSource = dr("DataSource").ToString()
            objDataProvider = dr("DataProvider").ToString()
            objConnectionString = dr("ConnectionString").ToString()

            Dim objDsDrChild() As DataRow = dr.GetChildRows(_objDs.Relations(1).RelationName)
            Dim objDcc As New BrariTro.BrariTroCls(objDataSource, objDataProvider, objConnectionString)

            Dim objDcCnnOffice As IDbConnection = objDcc.Pf.CreateConnection()
            objDcCnnOffice.ConnectionString = objDcc.CnnStr

            Dim objDbCmdOffice As IDbCommand = objDcCnnOffice.CreateCommand()
            ' A command belongs to its connection, so the template's text and parameters are
            ' copied onto a command of this data source's connection.
            CmdClone(objDbCmd, objDbCmdOffice)
            BrariTro.clsDbPf.CommandFix(objDbCmdOffice)

            ' The connection is opened once per data source and is closed in Finally even when a
            ' row fails.
            objDcCnnOffice.Open()
            Try
               BrariTro.clsDbPf.CommandFix(objDbCmdOffice)

               For Each objDsDr In objDsDrChild 'Für Programmnummer
                  intTaskInfoIndex += 1
                  If objMyTaskIfc IsNot Nothing Then objMyTaskIfc.ProgressValue = intTaskInfoIndex

                  For intParameterIndex As Integer = 0 To lstCol.Count - 1
                     objColName = lstCol.Item(intParameterIndex)

                     ' Filename keeps the child row's own value, so the WHERE clause matches that
                     ' row's filename.
                     If objColName.ToLower = "filename" Then
                        'unverändert
                        CType(objDbCmdOffice.Parameters(intParameterIndex), DbParameter).Value = objDsDr(objColName)
                     ElseIf _objDt.Columns(objColName).DataType Is GetType(String) AndAlso _objDt.Columns(objColName).MaxLength > 255 Then
                        If objDsDr(objColName).ToString.Length = 0 Then
                           CType(objDbCmdOffice.Parameters(intParameterIndex), DbParameter).Value = objFormatComment & objDtDr(objColName)
                        Else
                           CType(objDbCmdOffice.Parameters(intParameterIndex), DbParameter).Value = objFormatComment & objDtDr(objColName) & vbNewLine & objDsDr(objColName)        'neuer Kommentar
                        End If
                     Else
                        CType(objDbCmdOffice.Parameters(intParameterIndex), DbParameter).Value = objDtDr(objColName)
                     End If
                  Next

                  MyTask.CommandExecuteNonQuery(objMyTask, CType(objDbCmdOffice, DbCommand))

                  'relational Tabellen entkoppeln
                  For intParameterIndex As Integer = 0 To lstCol.Count - 1
                     objColName = lstCol.Item(intParameterIndex)

                     ' Writes the same values into the in-memory child row, building long text
                     ' from the old value before it is overwritten, so memory matches what was
                     ' just sent to the database.
                     If objColName.ToLower <> "filename" Then  'unverändert
                        If _objDt.Columns(objColName).DataType Is GetType(String) AndAlso _objDt.Columns(objColName).MaxLength > 255 Then
                           If objDsDr(objColName).ToString.Length = 0 Then
                              objDsDr(objColName) = objFormatComment & objDtDr(objColName)
                           Else
                              objDsDr(objColName) = objFormatComment & objDtDr(objColName) & vbNewLine & objDsDr(objColName)        'neuer Kommentar
                           End If
                        Else
                           objDsDr(objColName) = objDtDr(objColName)
                        End If
                     End If
                  Next

                  ' Cancellation is checked after each row, so rows already executed keep their
                  ' update when the task stops.
                  If objMyTask.Cts.Token.IsCancellationRequested Then objMyTask.Cts.Token.ThrowIfCancellationRequested() 'Abbruch kommt von Page Task
               Next

            Finally
               objDcCnnOffice.Close()
            End Try
         Next
      Catch ex As Exception
          ' When cancellation was requested, the cancellation exception replaces the original
          ' error; any other error is rethrown unchanged to the task.
          If objMyTask.Cts.Token.IsCancellationRequested Then
              objMyTask.Cts.Token.ThrowIfCancellationRequested() 'Abbruch kommt von Page Task
          Else
              Throw
          End If
      End Try

      Return True
   End Function

   '*****
   Private Sub CmdClone(ByRef dbCmdSrc As IDbCommand, ByRef dbCmdDst As IDbCommand)
      ' Copies the text and each parameter's name, DbType and value. The destination's parameters
      ' are cleared first so repeated calls do not pile up parameters.
      dbCmdDst.CommandText = dbCmdSrc.CommandText

      dbCmdDst.Parameters.Clear()
      For Each dbParaSrc As IDataParameter In dbCmdSrc.Parameters
         Dim dbParaDst As IDataParameter = dbCmdDst.CreateParameter()

         dbParaDst.ParameterName = dbParaSrc.ParameterName
         dbParaDst.DbType = dbParaSrc.DbType
         dbParaDst.Value = dbParaSrc.Value

         dbCmdDst.Parameters.Add(dbParaDst)
      Next
   End Sub

End Class
