' Shows, in a dialog, a read-only report of the rows selected in a parent grid that is passed to
' the constructor. On Load it builds the toolbars, creates an empty table cloned from the parent's
' "NcData" table plus an "Image" byte column, and applies either the grid layout XML saved earlier
' or a stored default layout. On Shown, DataLoad runs a MyTask that copies each selected parent
' row into a new table, attaches the first picture file found for that row as bytes, and binds the
' result to UltraGrid1. Toolbar clicks switch between table and detail view and between edit and
' view mode, load or save named layouts, and export the grid. FormClosing writes the form, toolbar
' and grid layout back to the per-user files and settings that the next Load reads.
Imports System.Threading
Imports SolmeFen
Imports SolmeFen.MyTask
Imports MelneNor
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.DocumentExport
Imports Infragistics.Win.UltraWinToolbars
Imports System.IO
Imports JalleLia
Imports System.Threading.Tasks
Imports EvteVik


Public Class dlgReport
    ''' <summary>
    ''' Event helper for the toolbars manager, created only once all tools exist; the field keeps it
    ''' referenced while the form is open.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' Set only while DataLoad runs its background task, then reset to Nothing.
    ''' </summary>
    Private _objTask As MyTask = Nothing
    ''' <summary>
    ''' Table bound to UltraGrid1: first the empty clone from DataTableInit, then replaced by the
    ''' filled table from DataLoad, and disposed on closing.
    ''' </summary>
    Private _objDs As DataTable

    ''' <summary>
    ''' Parent grid. Its DataSource must be a DataSet with an "NcData" table, its selected rows
    ''' become the report rows, and its band 0 columns supply the column styles.
    ''' </summary>
    Private _ug As UltraGrid                            ' Hauptdatenbereich

    ''' <summary>
    ''' Set by Escape in UltraGrid1 and cleared at the start of each DataLoad.
    ''' </summary>
    Private _bolIsEscape As Boolean                 ' Escape
    Private _lstFile As New List(Of String)

    ''' <summary>
    ''' Storage name and current layout key passed to UGrid.DefaultLayoutLoad/Save. The key is
    ''' replaced from user settings on Load, shown in the title and stored again on closing.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_Report"
    Private _UgKeyT As String = "Standard_Report"

    ''' <summary>
    ''' Only stores the reference. The parent grid must already be bound when Load runs, because
    ''' DataTableInit and DataLoad read its DataSource.
    ''' </summary>
    Public Sub New(ByRef ug As UltraGrid)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        _ug = ug
    End Sub

    ''' <summary>
    ''' Saves the named grid layouts and closes with OK. If anything throws before Close, the
    ''' message is shown and the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try

            DataSave()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Closes without DataSave, so named layouts are not written; FormClosing still stores form and
    ''' layout settings.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for both OK and Cancel. The XML file names written here are the same ones UltraGridInit
    ''' and UTbsMng.Init read on the next Load.
    ''' </summary>
    Private Sub dlgReport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Save form settings
            MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            With clsGlobal.StU
                If clsGlobal.LayoutSave Then
                    ' Read back in UltraGridInit, where only a value above 0 is applied.
                    .Item(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
                ' Stored unconditionally, so the next Load starts with the last used layout key
                ' even when LayoutSave is off.
                .Item(Me.Name & "_Report", Nothing) = _UgKeyT
            End With

            ' When bolLayoutRemove is set, no XML is written and any existing files are left as
            ' they are.
            If Not clsGlobal.bolLayoutRemove Then
                If clsGlobal.LayoutSave Then
                    Dim strFileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(strFileName, True)
                    ' Whether this file exists decides, in UltraGridInit, between the saved layout
                    ' and the default setup.
                    strFileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(strFileName)
                End If
            End If

            ' Disposed only after the grid layout above has been saved.
            _objDs.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters. The toolbars must exist before UltraGridInit and LayoutEdit look up
    ''' "ToolTableView" and "ToolEdit". DataTableInit must run before the grid is bound, because the
    ''' "Image" column must already exist. Rows are not loaded here; Shown does that.
    ''' </summary>
    Private Sub dlgReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try


            ' *** Initialize Form Control

            Me.Icon = clsGlobal.Rm.GetIcon("ToolReport")
            Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Bericht")

            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            ' *** Form Layout Load
            MyForm.LayoutLoad(Me, clsGlobal.StU)

            ' Builds the tools that the grid setup below checks and unchecks.
            UltraTbsMngInit()

            ' Initialize UltraGrids
            DataTableInit()

            ' Falls back to "Standard_Report" when no key was stored.
            _UgKeyT = CType(clsGlobal.StU.Item(Me.Name & "_Report", _UgKeyT), String)

            ' Without a saved grid XML, the stored default layout for _UgKeyT is loaded without a
            ' dialog, and that call also puts the key into the title.
            If Not UltraGridInit() Then         ' returns true -> load layout, false -> default
                ResetLayoutUg2(False)
            Else
                Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Bericht") & " - [" & _UgKeyT & "]"
            End If

            ' Runs after whichever layout was applied, so the parent's column settings are set on
            ' top of it.
            UltraGridColInit()

            ' Opens in view mode: column moving and sizing are off, and ToolEdit is unchecked.
            LayoutEdit(False)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Both operands are Boolean, so the non-short-circuit And still gives Ctrl together
            ' with A.
            If e.Control And e.KeyCode = Windows.Forms.Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Windows.Forms.Keys.Escape Then
                _bolIsEscape = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A right click on the row selector header or on the region intersection opens the popup
    ''' defined as "MenuPopupProperty" in UltraTbsMngInit.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            ' Show Popup for Property-Dialog
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            ' The element last entered by the mouse; without one there is nothing to act on.
            Dim uiElement As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If uiElement Is Nothing Then Exit Sub

            Dim Cell As UltraGridCell = CType(uiElement.GetContext(GetType(UltraGridCell)), UltraGridCell)
            ' A click outside any cell activates a cell through the grid action instead.
            If Cell Is Nothing Then
                ug.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ActivateCell)
            End If
            If TypeOf (uiElement) Is RowSelectorHeaderUIElement Or TypeOf (uiElement) Is RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the saved XML layout was loaded, and False when the default setup was
    ''' applied or an exception occurred. Both paths need the "Image" column from DataTableInit;
    ''' without it Columns("Image") throws and the result is False.
    ''' </summary>
    Private Function UltraGridInit() As Boolean

        Try
            Dim pfadFileXml As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If IO.File.Exists(pfadFileXml) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' Bound first so that band 0 and its "Image" column exist when the layout and
                    ' renderer are applied.
                    .DataSource = _objDs

                    .DisplayLayout.LoadFromXml(pfadFileXml)
                    Dim nRowHeight As Integer = CType(clsGlobal.StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0), Integer)
                    ' The default of 0 means no height was stored, so only a positive value
                    ' overrides the one in the layout XML.
                    If nRowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = nRowHeight

                    ' Displays the Byte() values of "Image" as pictures instead of raw data.
                    .DisplayLayout.Bands(0).Columns("Image").Editor = New EmbeddableImageRenderer
                    .DisplayLayout.Bands(0).Columns("Image").Header.Caption = clsGlobal.Rm.GetString("DataSet_Camman_Table_NcData_Column_Image_Caption", "Bild")

                    UGrid.UseFixedHeaders(UltraGrid1)

                    Return True
                End With
            Else
                ' Default path: base settings, then detail (column layout) view with ToolTableView
                ' unchecked, which matches the mapping in ToolClick where unchecked means
                ' ColumnLayout.
                UltraGridInit2()

                ' *** BEGIN - View Style Single
                UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout
                CType(UltraToolbarsManager1.Tools.Item("ToolTableView"), StateButtonTool).InitializeChecked(False)

                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Base setup shared by the first load without XML and by ResetLayoutUg. It makes the grid
    ''' single-band and read-only, allows only copying of cells, sorts on several columns by header
    ''' clicks, and shows images in the "Image" column.
    ''' </summary>
    Private Sub UltraGridInit2()

        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                ' Grid
                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                ' No adding, deleting or editing; the report is only a view of copied data.
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False

                ' Multi-cell operations are limited to copying.
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowSpanSizeIntoOtherSpans
                .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.AllowSpanSizeIntoOtherSpans

                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard

                UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
                ' Selected and active appearances are switched off, so rows keep the look set by
                ' DefaultRowAppearance.
                .DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False
                .DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False

                ' Binding here makes the "Image" column available for the next two lines.
                .DataSource = _objDs

                .DisplayLayout.Bands(0).Columns("Image").Editor = New EmbeddableImageRenderer
                .DisplayLayout.Bands(0).Columns("Image").Header.Caption = clsGlobal.Rm.GetString("DataSet_Camman_Table_NcData_Column_Image_Caption", "Bild")
            End With

            UGrid.UseFixedHeaders(UltraGrid1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' For each parent band 0 column whose key also exists in UltraGrid1, copies the style,
    ''' multi-line setting, custom sort comparer, date format and mask, and drop-down value list.
    ''' Columns present in only one grid are left unchanged.
    ''' </summary>
    Private Sub UltraGridColInit()
        ' Übertrage evtl. Änderungen am Spalten-Layout

        Try
            Dim col As UltraGridColumn
            For Each col In _ug.DisplayLayout.Bands(0).Columns   ' Für alle Spalten angepaßter Band0 ...

                If UltraGrid1.DisplayLayout.Bands(0).Columns.Exists(col.Key) Then

                    With UltraGrid1.DisplayLayout.Bands(0).Columns(col.Key)
                        ' The inner Try reports a failure on one column and lets the loop go on
                        ' with the next.
                        Try

                            .Style = col.Style
                            .CellMultiLine = col.CellMultiLine

                            ' Keeps the grid's own comparer when the parent has none.
                            If col.SortComparer IsNot Nothing Then .SortComparer = col.SortComparer

                            ' Format and input mask are copied only for DateTime columns.
                            If col.DataType Is GetType(DateTime) Then
                                .Format = col.Format
                                .MaskInput = col.MaskInput
                            End If

                            ' The value list is copied for the three drop-down styles; other
                            ' styles keep their own list.
                            If col.Style = ColumnStyle.DropDownList Or col.Style = ColumnStyle.DropDownValidate Then
                                .ValueList = col.ValueList
                            ElseIf col.Style = ColumnStyle.DropDown Then
                                .ValueList = col.ValueList
                            End If

                        Catch ex As Exception
                            MsgBox(ex.ToString, MsgBoxStyle.Critical)
                        End Try
                    End With

                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Describes every tool by key, type, display style and shortcut (F4 for ToolCustomize), plus
    ''' one top toolbar and the ribbon. It hands all of them, with the toolbar XML path, to
    ''' UTbsMng.Init and then localizes them. The keys here are the ones ToolClick and the popup
    ''' lookups compare against.
    ''' </summary>
    Private Sub UltraTbsMngInit()

        Try
            ' *** Toolbars Initialize

            ' Creates the manager with all its Tools
            Dim theUTbsMngT As New Dictionary(Of String, cUT) From {
                {"ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.F4, False, Nothing)},
                {"ToolTableView", New cUT(enumToolType.StateButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolEdit", New cUT(enumToolType.StateButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolLayoutLoad", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolLayoutSave", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolPropertyColumns", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolPropertyGrid", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolReportDocx", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolReportXlsx", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolReportPdf", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolReportXps", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"ToolReportHtml", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, Nothing)},
                {"MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.DefaultForToolType, Shortcut.None, False, New List(Of cUTP) From {
                    New cUTP("ToolPropertyColumns", DefaultableBoolean.Default),
                    New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                    New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                    New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default)})
                }}

            ' Creates Toolbars
            Dim theUTbsMngB As New Dictionary(Of String, cUB) From {
                {"TbBar", New cUB(DockedPosition.Top, -1, -1, False, False, New List(Of cUTP) From {
                    New cUTP("ToolTableView", DefaultableBoolean.True),
                    New cUTP("ToolLayoutLoad", DefaultableBoolean.True),
                    New cUTP("ToolLayoutSave", DefaultableBoolean.Default),
                    New cUTP("ToolEdit", DefaultableBoolean.True),
                    New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                    New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                    New cUTP("ToolReportDocx", DefaultableBoolean.True),
                    New cUTP("ToolReportXlsx", DefaultableBoolean.Default),
                    New cUTP("ToolReportPdf", DefaultableBoolean.Default),
                    New cUTP("ToolReportXps", DefaultableBoolean.Default),
                    New cUTP("ToolReportHtml", DefaultableBoolean.Default),
                    New cUTP("ToolCustomize", DefaultableBoolean.True)})
                }}

            ' Ribbon tabs and groups come from a separate builder.
            Dim theRibbonTabT As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
            ' The five export tools are passed to UTbsMng.Init as a separate list.
            Dim lstUltraToolbarInsertToolToMenu As New List(Of String) From {"ToolReportDocx", "ToolReportXlsx", "ToolReportPdf", "ToolReportXps", "ToolReportHtml"}

            ' Same XML path that FormClosing saves the toolbars to.
            UTbsMng.Init(UltraToolbarsManager1, theUTbsMngT, theUTbsMngB, theRibbonTabT, EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1")), lstUltraToolbarInsertToolToMenu)
            UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")

            ' *** BEGIN - Set the Edit mode As Toolbars are ready
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' Recorded after the tools are complete and customizing is allowed, so later
            ' customization can return to this state.
            UltraToolbarsManager1.CreateRestorePoint()

            ' Created last so the helper sees the finished set of tools.
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds three ribbon tabs: "RibbonTabTool" with the edit group, "RibbonTabLayout" with five
    ''' groups, and "RibbonTabExtras" with the export group. Dictionary.Add throws on a repeated
    ''' key, so tab and group keys must stay unique.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)

        Dim theRibbonTabT As New Dictionary(Of String, cURT)    ' Key = Ribbon Tab-Key

        ' ************************************************************************
        ' ###  RibbonTab_Edit
        ' ************************************************************************

        Dim theRibbonTabGT As New Dictionary(Of String, cURTG)  ' Key = Ribbon Group-Key
        ' Reassigned to a new list for each group, so groups never share a list instance.
        Dim lTools As List(Of cUTP)

        With theRibbonTabGT
            lTools = New List(Of cUTP) From {
             New cUTP("ToolEdit", DefaultableBoolean.False)
            }
            .Add("RibbonTabTool_Edit", New cURTG(False, lTools))

            theRibbonTabT.Add("RibbonTabTool", New cURT(False, theRibbonTabGT))
        End With

        ' ************************************************************************
        ' ###  RibbonTab_Layout
        ' ************************************************************************

        Dim theRibbonTabGL As New Dictionary(Of String, cURTG)  ' Key = Ribbon Group-Key

        With theRibbonTabGL
            lTools = New List(Of cUTP) From {
                New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                New cUTP("ToolPropertyGrid", DefaultableBoolean.False)
                }
            .Add("RibbonTabLayout_Common", New cURTG(False, lTools))

            lTools = New List(Of cUTP) From {
                New cUTP("ToolLayoutLoad", DefaultableBoolean.False),
                New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)
                }
            .Add("RibbonTabLayout_Reset", New cURTG(False, lTools))

            lTools = New List(Of cUTP) From {
                New cUTP("ToolLayoutSave", DefaultableBoolean.False),
                New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)
                }
            .Add("RibbonTabLayout_Save", New cURTG(False, lTools))

            ' One group per tool for the view switch, and below for customizing.
            lTools = New List(Of cUTP) From {New cUTP("ToolTableView", DefaultableBoolean.False)}
            .Add("RibbonTabLayout_Table", New cURTG(False, lTools))

            lTools = New List(Of cUTP) From {New cUTP("ToolCustomize", DefaultableBoolean.False)}

            .Add("RibbonTabLayout_Menu", New cURTG(False, lTools))

            theRibbonTabT.Add("RibbonTabLayout", New cURT(False, theRibbonTabGL))
        End With

        ' ************************************************************************
        ' ###  RibbonTab_Extras
        ' ************************************************************************

        Dim theRibbonTabGE As New Dictionary(Of String, cURTG)  ' Key = Ribbon Group-Key

        With theRibbonTabGE
            ' The export tools appear here in a different order than on the toolbar, with Xlsx
            ' last.
            .Add("RibbonTabExtras_Report", New cURTG(False, New List(Of cUTP) From {
                 New cUTP("ToolReportDocx", DefaultableBoolean.False),
                 New cUTP("ToolReportPdf", DefaultableBoolean.False),
                 New cUTP("ToolReportXps", DefaultableBoolean.False),
                 New cUTP("ToolReportHtml", DefaultableBoolean.False),
                 New cUTP("ToolReportXlsx", DefaultableBoolean.False)
            }))

            theRibbonTabT.Add("RibbonTabExtras", New cURT(False, theRibbonTabGE))
        End With

        Return theRibbonTabT
    End Function

    ''' <summary>
    ''' Replaces the report table with copies of the parent's selected rows. It returns without
    ''' change when the parent shows no rows or nothing is selected, leaving the empty table bound.
    ''' Parent events are off while the task runs, and Finally restores them together with
    ''' AllowDelete, which DataLoadAction sets to False.
    ''' </summary>
    Private Sub DataLoad()
        ' Captured before DataLoadAction changes it, so Finally can restore the original value.
        Dim eAllowDelete As DefaultableBoolean = _ug.DisplayLayout.Override.AllowDelete
        Try

            UltraGrid1.Refresh()

            If _ug.Rows.FilteredInRowCount = 0 Then Exit Sub

            ' With no selection, the active row is selected so that a single current row still
            ' makes a report; if that still leaves nothing selected, it exits.
            If _ug.Selected.Rows.Count = 0 Then UGrid.SelectActiveRow(_ug)
            If _ug.Selected.Rows.Count = 0 Then Exit Sub

            Using New WaitCursor
                ' *** BEGIN - Task
                Dim dt As DataTable

                _bolIsEscape = False

                Dim TsPb As ToolStripProgressBar = CType(StatusStrip1.Items.Item("ToolStripProgressBar1"), ToolStripProgressBar)

                ' Keeps the parent's handlers from running while the task sorts its selection and
                ' changes AllowDelete.
                _ug.EventManager.AllEventsEnabled = False

                ' New schema-only clone plus "Image", the same shape as DataTableInit, so the
                ' bound layout's columns still match.
                dt = CType(_ug.DataSource, DataSet).Tables("NcData").Clone

                dt.Columns.Add("Image", GetType(System.Byte()))

                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, "DataLoad")
                ' The task fills dt through the lambda; the rows are taken from the parent's
                ' current selection.
                _objTask.TaskAdd(New Task(Sub() DataLoadAction(_objTask, dt)))
                _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
                ' Errors reported by the task are shown, and the table is still bound with
                ' whatever rows were added before the error.
                If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)
                _objTask = Nothing
                ' Marks the added rows as Unchanged, so the bound table has no pending Added rows.
                dt.AcceptChanges()

                _ug.EventManager.AllEventsEnabled = True

                ' Replaces the empty table bound at Load.
                _objDs = dt
            End Using

            UltraGrid1.DataSource = _objDs

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Restored even when something above throws, since an early exit or exception would
            ' otherwise leave the parent grid without events.
            _ug.EventManager.AllEventsEnabled = True
            _ug.DisplayLayout.Override.AllowDelete = eAllowDelete
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs inside the task. Task.CurrentId has a value only there, and it is the key for this
    ''' task's progress arguments. Progress counts from 0 up to the number of selected rows. Each
    ''' selected row is copied into dt, and the first picture found for it is stored as bytes.
    ''' Cancellation is checked after every row; rows already added stay in dt.
    ''' </summary>
    Private Sub DataLoadAction(ByVal objMyTask As SolmeFen.MyTask, ByRef dt As DataTable)
        Dim nId As Integer = Task.CurrentId.Value
        Dim objGicProgressChangedEventArgs As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            objGicProgressChangedEventArgs = objMyTask.Item(nId)

            objGicProgressChangedEventArgs.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
            objGicProgressChangedEventArgs.ProgressText = ("DataLoad")
            objGicProgressChangedEventArgs.ProgressValue = 0
            objGicProgressChangedEventArgs.ProgressMax = _ug.Selected.Rows.Count
        End If

        ' Restored by DataLoad's Finally from the value captured there.
        _ug.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False

        ' Erzeuge Ergebnisspeicher mit allen Grid-Spalten, neue Zeilen addieren, ...
        _ug.Selected.Rows.Sort()
        ' Upper bound is Count - 1: 3 selected rows give dgra(2), an array of three elements.
        Dim dgra(_ug.Selected.Rows.Count - 1) As UltraGridRow

        ' Iterates over a copy rather than the live selection collection.
        _ug.Selected.Rows.CopyTo(dgra, 0)

        For Each ugraT As UltraGridRow In dgra      ' nur selektierte Zeilen
            ' A row no longer selected when it is reached is skipped.
            If ugraT.Selected Then
                If objGicProgressChangedEventArgs IsNot Nothing Then objGicProgressChangedEventArgs.ProgressValue += 1

                ' Add DatatableRow from Grid to Datatable
                Dim drwD As DataRow = DirectCast(ugraT.ListObject, DataRowView).Row
                ' ItemArray has one value fewer than dt, which also has "Image";
                ' DataRowCollection.Add gives that trailing column its default, so "Image" stays
                ' DBNull unless set below.
                Dim drwN As DataRow = dt.Rows.Add(drwD.ItemArray)

                Dim CamData As New CamData(clsGlobal.Country, drwD)
                Dim CamFiles As New CamFiles(CamData, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, objGicProgressChangedEventArgs)
                ' Four picture extensions separated by semicolons; only these file types are
                ' searched.
                Dim strFilterG As String = "*.jpg;*.bmp;*.wmf;*.tif"
                Dim dicCamFile As Dictionary(Of String, CamFile) = CamFiles.GetdicFileLikeSort(strFilterG, True)

                ' Only the first entry of the sorted dictionary is used; with no match, "Image"
                ' stays empty.
                If dicCamFile.Count > 0 Then
                    Try
                        ' The bitmap is disposed once converted. A file that cannot be opened
                        ' leaves "Image" empty and the loop goes on.
                        Using bmp As New System.Drawing.Bitmap(dicCamFile.First.Value.FullName)
                            drwN.Item("Image") = clsImage.BitmapToByteArray(bmp)
                        End Using
                    Catch
                    End Try
                End If

                If objMyTask IsNot Nothing Then
                    ' ThrowIfCancellationRequested raises OperationCanceledException, which ends
                    ' the task between rows.
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes only the named grid layouts; exceptions are shown and the wait cursor is reset either
    ''' way.
    ''' </summary>
    Private Sub DataSave()
        Try

            ' Speicher Grid-Layouts
            UltraGridLayoutsSave()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Makes an empty schema clone of the parent's "NcData" table with an added Byte() "Image"
    ''' column. If the parent is not bound to a DataSet containing that table, the cast or lookup
    ''' throws, _objDs stays Nothing and the grid setup that follows fails.
    ''' </summary>
    Private Sub DataTableInit()
        Try
            Dim dtT As DataTable
            dtT = CType(_ug.DataSource, DataSet).Tables("NcData").Clone
            dtT.Columns.Add("Image", GetType(System.Byte()))
            _objDs = dtT

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches by tool key; a tool with an empty key is ignored. Errors show only the exception
    ''' message.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If Not e.Tool.Key = "" Then

                If e.Tool.Key = "ToolCustomize" Then
                    UltraToolbarsManager1.Customize()

                ElseIf e.Tool.Key = "ToolTableView" Then

                    ' Checked means RowLayoutStyle.None (table view) and unchecked means
                    ' ColumnLayout (detail view). UltraGridInit and ResetLayoutUg set the checked
                    ' state to match this mapping.
                    If CType(e.Tool, StateButtonTool).Checked Then       ' *** BEGIN - View Style Single
                        UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.None
                    Else                                                                                    ' *** BEGIN - View Style Column
                        UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout
                    End If

                ElseIf e.Tool.Key = "ToolEdit" Then

                    ' LayoutEdit also sets ToolEdit's checked state to the same value.
                    If CType(e.Tool, StateButtonTool).Checked Then       ' *** BEGIN - Edit
                        LayoutEdit(True)
                    Else                                                                                    ' *** BEGIN - View
                        LayoutEdit(False)
                    End If

                ElseIf e.Tool.Key = "ToolLayoutLoad" Then
                    ' "ToolLayoutLoad" and "ToolResetLayoutUg" both call ResetLayoutUg, and
                    ' "ToolLayoutSave" and "ToolSaveLayoutUg" both call SaveLayoutUg.
                    ResetLayoutUg()

                ElseIf e.Tool.Key = "ToolLayoutSave" Then
                    SaveLayoutUg()

                ElseIf e.Tool.Key = "ToolPropertyColumns" Then          ' Show Property Columns

                    ' The property dialogs get Detail mode for ColumnLayout and Table mode
                    ' otherwise; the property grid also receives the settings store so it can
                    ' save.
                    If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                        UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Detail, 0)
                    Else
                        UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
                    End If

                ElseIf e.Tool.Key = "ToolPropertyGrid" Then        ' Show Property Grid

                    If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                        UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Detail, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                    Else
                        UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                    End If

                ElseIf e.Tool.Key = "ToolResetLayoutUg" Then                    ' Reset to Standard-Layout

                    ResetLayoutUg()

                ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then                     ' Save Progress-Layout

                    SaveLayoutUg()

                ElseIf e.Tool.Key = "ToolReportDocx" Then
                    ' Fixed file name in the temp folder, deleted first, so each export replaces
                    ' the last one.
                    Dim strFn As String = Path.Combine(Path.GetTempPath(), "CAMMAN10.docx")
                    If File.Exists(strFn) Then File.Delete(strFn)
                    Dim n As Integer = 0
                    ' Upper column limit for the Word table, filled into the message as {0}.
                    Dim nc As Integer = 63
                    ' Counts visible columns in visible bands only, for example 70, which is then
                    ' checked against the limit.
                    For Each uband As UltraGridBand In UltraGrid1.DisplayLayout.Bands
                        If Not uband.Hidden Then
                            For Each ucol As UltraGridColumn In uband.Columns
                                If Not ucol.Hidden Then n += 1
                            Next
                        End If
                    Next

                    ' With 0 or with 70 visible columns the message is shown and nothing is
                    ' exported; any count from 1 to 63 is exported.
                    If n < 1 OrElse n > nc Then
                        MsgBox(clsGlobal.Rm.GetString("err_UltraGridWordWriter_Maxcolumns", "A table cannot contain {1} columns; a table must have at least one column and no more than {0}.", nc, n), MsgBoxStyle.Critical)
                    Else
                        UltraGridWordWriter1.Export(UltraGrid1, strFn)
                        clsGlobal.Pro.ShellExecute(strFn)
                    End If
                ElseIf e.Tool.Key = "ToolReportXlsx" Then

                    Dim strFn As String = Path.Combine(Path.GetTempPath(), "CAMMAN10.xlsx")
                    If File.Exists(strFn) Then File.Delete(strFn)
                    ' Written in the strict Open XML workbook format.
                    UltraGridExcelExporter1.Export(UltraGrid1, strFn, Infragistics.Documents.Excel.WorkbookFormat.StrictOpenXml)
                    clsGlobal.Pro.ShellExecute(strFn)

                ElseIf e.Tool.Key = "ToolReportPdf" Then
                    Dim strFn As String = Path.Combine(Path.GetTempPath(), "CAMMAN10.pdf")
                    If File.Exists(strFn) Then File.Delete(strFn)
                    UltraGridDocumentExporter1.Export(UltraGrid1, strFn, GridExportFileFormat.PDF)
                    clsGlobal.Pro.ShellExecute(strFn)

                ElseIf e.Tool.Key = "ToolReportXps" Then
                    Dim strFn As String = Path.Combine(Path.GetTempPath(), "CAMMAN10.xps")
                    If File.Exists(strFn) Then File.Delete(strFn)
                    UltraGridDocumentExporter1.Export(UltraGrid1, strFn, GridExportFileFormat.XPS)
                    clsGlobal.Pro.ShellExecute(strFn)
                ElseIf e.Tool.Key = "ToolReportHtml" Then
                    Dim strFn As String = Path.Combine(Path.GetTempPath(), "CAMMAN10.html")
                    If File.Exists(strFn) Then File.Delete(strFn)
                    ' The HTML export follows the current view: the detail format for
                    ' ColumnLayout, the table format otherwise.
                    If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                        UGrid.exportToHtmlDetail("CAMMAN 7.0 Report", UltraGrid1, strFn)
                    Else
                        UGrid.exportToHtmlTable("CAMMAN 7.0 Report", UltraGrid1, strFn)
                    End If
                    clsGlobal.Pro.ShellExecute(strFn)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Loading runs after the form is shown, so the dialog is already visible while the task works.
    ''' </summary>
    Private Sub dlgReport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Aktualisiere infolge evtl. Änderungen im Vater DataLoad

            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each named layout in UltraGrid1.Layouts to
    ''' "&lt;form&gt;_&lt;grid&gt;_&lt;key&gt;.xml" and skips layouts without a key. After writing,
    ''' the path is removed from _lstFile when that list contains it, ignoring case.
    ''' </summary>
    Private Sub UltraGridLayoutsSave()
        Try
            Dim strFile As String
            For Each ulay As UltraGridLayout In UltraGrid1.Layouts
                If ulay.Key.Length > 0 Then
                    strFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", Me.Name, UltraGrid1.Name, ulay.Key))
                    ulay.SaveAsXml(strFile)
                    If _lstFile.Contains(strFile, StringComparer.CurrentCultureIgnoreCase) Then _lstFile.Remove(strFile)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' True allows moving and sizing columns, cell and label spans and sizes, with rows sized
    ''' together. False turns all of these off and fixes the row height. Column swapping is off in
    ''' both modes. Either way ToolEdit's checked state is set to match.
    ''' </summary>
    Private Sub LayoutEdit(ByVal bEditMode As Boolean)
        Try
            With UltraGrid1
                If bEditMode Then
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed

                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowSpanSizeIntoOtherSpans
                    .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.AllowSpanSizeIntoOtherSpans
                    .DisplayLayout.Override.AllowRowLayoutCellSizing = RowLayoutSizing.Both
                    .DisplayLayout.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.Both

                    .DisplayLayout.Override.RowSizing = RowSizing.Sychronized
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

                CType(UltraToolbarsManager1.Tools("ToolEdit"), StateButtonTool).InitializeChecked(bEditMode)

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a stored layout. Only when one is loaded is the view button synced and
    ''' the base setup and parent column settings reapplied on top of it; edit mode is switched off
    ''' in every case.
    ''' </summary>
    Private Sub ResetLayoutUg()

        Try
            If ResetLayoutUg2(True) Then
                ' Same mapping as ToolClick: ColumnLayout leaves ToolTableView unchecked.
                If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                    CType(UltraToolbarsManager1.Tools.Item("ToolTableView"), StateButtonTool).InitializeChecked(False)
                Else
                    CType(UltraToolbarsManager1.Tools.Item("ToolTableView"), StateButtonTool).InitializeChecked(True)
                End If

                ' Rebinds _objDs and restores the read-only settings and image renderer after the
                ' loaded layout, then copies the parent's column settings again.
                UltraGridInit2()
                UltraGridColInit()
            End If

            LayoutEdit(False)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the layout stored under _UgKeyT for table "NcData", with a dialog only when showDlg is
    ''' True. When nothing is loaded and the grid is in ColumnLayout, UGrid.ToggleLayout is applied
    ''' in Detail mode. The title is refreshed in both cases.
    ''' </summary>
    Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
        Dim lTableT As New List(Of String) From {"NcData"}

        Dim rv As Boolean = UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, lTableT, showDlg)

        If rv = False Then
            If UltraGrid1.DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then UGrid.ToggleLayout(UltraGrid1, 10, UGrid.enumGridLayoutMode.Detail)
        End If

        Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Bericht") & " - [" & _UgKeyT & "]"

        Return rv
    End Function

    ''' <summary>
    ''' Stores the current grid layout under _UgKeyT, refreshes the title with that key and returns
    ''' to view mode.
    ''' </summary>
    Private Sub SaveLayoutUg()

        Try
            Dim lTableT As New List(Of String) From {"NcData"}
            UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, lTableT)

            Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Bericht") & " - [" & _UgKeyT & "]"

            LayoutEdit(False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
