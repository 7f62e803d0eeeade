' Loads file names from the first column of an xlsx sheet, looks each one up in the NcData table
' of the host's database, and lets the user either narrow the host's data to the matching records
' or delete those records with their files. frmDelete_Load sets up the settings, toolbars, status
' strip and a two-band grid bound to _objDs, and frmDelete_Shown then runs the first load. Toolbar
' clicks go to XlsxLoad, Filter or DeleteFromDb. Each runs its matching Action function inside a
' MyTask; that function opens its own connection from the plugin's parent and writes its results
' into _objDs tables 0 and 1. Closing saves the layouts unless Ctrl+Alt+F4 asked for their
' removal.
Imports System.Threading
Imports System.Data.Common
Imports System.Reflection
Imports System.IO
Imports System.Text

Imports BrariTro
Imports MelneNorResources
Imports MelneNor
Imports EvteVik
Imports BrariTro.clsDbFun
Imports JalleLia

Imports PluginIface

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Shared

Imports SolmeFen

Public Class frmDelete

    Private myHost As PluginDllIface.IPluginHost = Nothing
    'Property to set and return the host structure
    Public Property PluginHost() As PluginDllIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal Value As PluginDllIface.IPluginHost)
            myHost = Value
        End Set
    End Property

    ''' <summary>
    ''' myPlugin.Parent supplies the provider factory, connection string, host grid and refresh
    ''' methods that the load, filter and delete actions use, so Plugin must be set before the form
    ''' is shown.
    ''' </summary>
    Private myPlugin As PluginDllIface.IPlugin = Nothing
    'Property to set and return the Plugin Interface
    Public Property Plugin() As PluginDllIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal Value As PluginDllIface.IPlugin)
            myPlugin = Value
        End Set
    End Property

    ''' <summary>
    ''' Held in a field so the event wrapper built on UltraToolbarsManager1 stays referenced as long
    ''' as the form exists.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
    ''' <summary>
    ''' StatusStripText compares this with the grid's filtered-in row count; when fewer rows pass
    ''' than this value, the status text turns Tomato and shows both counts.
    ''' </summary>
    Private _intRecords As Integer = 0

    ''' <summary>
    ''' Dataset behind the grid. Table 0 is bound as band TDel1, with one row per spreadsheet name.
    ''' Table 1 appears as the child band FK_TDel2_TDel1 and holds single file names. The load,
    ''' filter and delete actions all write into it from inside their task.
    ''' </summary>
    Private _objDs As clsDsDel

    ''' <summary>
    ''' Task runner of the operation in progress. Each operation assigns it before building its
    ''' lambda, which reads this field, and resets it to Nothing once the run is over.
    ''' </summary>
    Private _objTask As MyTask = Nothing

    ''' <summary>
    ''' Form freed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmDelete_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' Set by Ctrl+Alt+F4 in frmDelete_KeyDown. FormClosing skipped saving in that case,
            ' and removing the stored profiles here makes the next open fall back to the default
            ' grid and toolbar setup in the Init methods.
            If bolLayoutRemove Then
                ' alle Filter löschen
                Dim objSearch As List(Of String) = EvteVik.GetFileListSearchPatternLike(EvteVik.ComDocsAppUserDir, 0, enumFileSearchMode.equal, EvteVik.AsmName & "*.*", "*.xml;*.dat")
                ' Deletes the files returned by searching the user docs directory for names
                ' starting with the assembly name and ending in .xml or .dat, a pattern that
                ' matches the profile files written in frmDelete_FormClosing.
                EvteVik.FilesDelete(objSearch)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Form closed - > Save settings and layout
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmDelete_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' StA is saved even when layouts are being removed, so the chosen XlsxFile path
            ' survives a Ctrl+Alt+F4 close.
            StA.Save()
            MyForm.LayoutSaveSize(Me, StU, LayoutSave)

            ' Stores the filter row height as RowHeight. UltraGridInit reads it back, with 25 as
            ' the default, for both the filter row and the default data row height.
            StU("RowHeight") = DirectCast(UltraGrid1.DisplayLayout.Rows.FilterRow, UltraGridRow).Height

            ' When bolLayoutRemove is set, neither StU nor the layout XML files are written, so
            ' nothing recreates the files that frmDelete_Disposed deletes.
            If bolLayoutRemove = False Then

                Call StU.Save()

                If LayoutSave = True Then
                    Dim strProfileFile As String

                    ' These file names must match the ones read in UltraTbsMngInit and
                    ' UltraGridInit: assembly name, form name and control name joined by
                    ' underscores, with .xml appended.
                    strProfileFile = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.AsmName, Me.Name, NameOf(UltraToolbarsManager1)))
                    UltraToolbarsManager1.SaveAsXml(strProfileFile, True)

                    strProfileFile = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.AsmName, Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(strProfileFile)
                End If
            End If

            RmI.SaveMissingStrResources()
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmDelete_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Ctrl+Alt+F4 flags layout removal and closes the form, so FormClosing skips saving
            ' and Disposed deletes the saved profiles.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                bolLayoutRemove = True
                Close()
            ElseIf e.KeyCode = Keys.Escape Then
                With UltraGrid1
                    ' Escape pressed while a cell is in edit mode is left to the grid instead of
                    ' closing the form; outside edit mode it closes the form.
                    If Not IsNothing(.ActiveCell) Then
                        If .ActiveCell.IsInEditMode Then
                            Exit Sub
                        End If
                    End If

                    Call Me.Close()
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmDelete_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Three settings stores are opened: all-user, per-user and the Cam file.
            ' TaskTimeoutTask is read from the Cam file with 0 as default and passed to every
            ' MyTask.Run call in this form.
            StA = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile)
            SettingsDefault(StA)

            StU = New MelneNorSettings.MelneNorSettings(EvteVik.UserSettingsFile)

            StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam)
            TaskTimeoutTask = CInt(StACam("TaskTimeoutTask", 0))

            ' The title shows the current spreadsheet path; XlsxLoad rebuilds it the same way
            ' after a new file is picked.
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Datensätze löschen") & " - [" & clsGlobal.StA("XlsxFile", "") & "]"

            Me.Icon = My.Resources.icPluginDel

            ' The Ok and Cancel buttons stay hidden; ToolExit and Escape close the form instead.
            btn_Ok.Visible = False
            btn_Cancel.Visible = False

            Call MyForm.LayoutLoadSize(Me, StU)

            ' cursor position
            Call MyForm.CursorPosition(Me)

            ' _objDs must exist before UltraGridInit, which binds the grid to its TDel1 table and
            ' then configures both bands by column name.
            _objDs = New clsDsDel
            Call _objDs.Localize()

            ' ToolBars
            Call UltraTbsMngInit()

            ' StatusStrip
            Call StatusStripInit()

            ' Grid
            Call UltraGridInit()
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmDelete_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' Runs after the form is displayed. False reuses the stored XlsxFile path without
            ' opening a file dialog.
            Call XlsxLoad(False)
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Init Toolbars Manager
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UltraTbsMngInit()
        Try
            ' Tool keys defined here must match the keys tested in UltraToolbarsManager1_ToolClick
            ' and the keys placed on the toolbar and ribbon groups below. ToolCustomize also gets
            ' F4 as its shortcut.
            Dim dicUTsCustom As New Dictionary(Of String, cUT)
            dicUTsCustom.Add("ToolCustomize", New cUT(enumToolType.Custom, ToolDisplayStyle.ImageOnly, Shortcut.F4))
            dicUTsCustom.Add("ToolXlsxLoad", New cUT(enumToolType.Custom, ToolDisplayStyle.ImageOnly))
            dicUTsCustom.Add("ToolRowsRefresh", New cUT(enumToolType.Custom, ToolDisplayStyle.ImageOnly))
            dicUTsCustom.Add("ToolFilter", New cUT(enumToolType.Custom, ToolDisplayStyle.ImageOnly))
            dicUTsCustom.Add("ToolDeleteFromDb", New cUT(enumToolType.Custom, ToolDisplayStyle.ImageOnly))
            dicUTsCustom.Add("ToolExit", New cUT(enumToolType.Custom, ToolDisplayStyle.ImageOnly))

            ' Popup menu that UltraGrid1_MouseUp opens on a right click on a row selector; it
            ' holds ToolFilter alone.
            dicUTsCustom.Add("MenuPopupRows", New cUT(enumToolType.Popup, ToolDisplayStyle.ImageAndText, , False, New List(Of cUTP) From {New cUTP("ToolFilter", DefaultableBoolean.Default)}))

            Dim dicUTsInit As New Dictionary(Of String, cUB)
            dicUTsInit.Add("TbBar", New cUB(DockedPosition.Top, -1, -1, False, False, New List(Of cUTP) From
                               {
                                   New cUTP("ToolCustomize", DefaultableBoolean.Default),
                                   New cUTP("ToolXlsxLoad", DefaultableBoolean.Default),
                                   New cUTP("ToolRowsRefresh", DefaultableBoolean.Default),
                                   New cUTP("ToolFilter", DefaultableBoolean.Default),
                                   New cUTP("ToolDeleteFromDb", DefaultableBoolean.Default),
                                   New cUTP("ToolExit", DefaultableBoolean.Default)}))

            Dim dicRibbonTabInit As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' Same profile path that frmDelete_FormClosing writes when LayoutSave is on.
            ' UTbsMng.Init receives it together with the tool, toolbar and ribbon definitions.
            Dim strProfileFile As String = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.AsmName, Me.Name, NameOf(UltraToolbarsManager1)))
            UTbsMng.Init(UltraToolbarsManager1, dicUTsCustom, dicUTsInit, dicRibbonTabInit, strProfileFile, New List(Of String) From {"ToolXlsxLoad"})
            UTbsMng.Localize(UltraToolbarsManager1, RmI, "PluginDllEvvovo")
            ' Customization is switched on after localizing. ToolCustomize, or F4, then opens the
            ' customize dialog through ToolClick.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

            UltraToolbarsManager1.CreateRestorePoint() ' RestorePoint for BasePluginInterface

            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Groups the tools into three ribbon tabs: File (load and exit), Tool (refresh, delete and
    ''' filter, each in its own group) and Layout (customize). Every key used here must also be
    ''' defined in dicUTsCustom of UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim dicUTsRibbonTabInit As New Dictionary(Of String, cURT)

        Dim dicUTsRibbonTab_File As New Dictionary(Of String, cURTG)
        dicUTsRibbonTab_File.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP) From {
                                 New cUTP("ToolXlsxLoad", DefaultableBoolean.False),
                                 New cUTP("ToolExit", DefaultableBoolean.False)}))
        dicUTsRibbonTabInit.Add("RibbonTabFile", New cURT(False, dicUTsRibbonTab_File))

        Dim dicUTsRibbonTab_Tool As New Dictionary(Of String, cURTG)
        dicUTsRibbonTab_Tool.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP) From {
                                 New cUTP("ToolRowsRefresh", DefaultableBoolean.False)}))
        dicUTsRibbonTab_Tool.Add("RibbonTabTool_Export", New cURTG(False, New List(Of cUTP) From {
                                 New cUTP("ToolDeleteFromDb", DefaultableBoolean.False)}))
        dicUTsRibbonTab_Tool.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP) From {
                                 New cUTP("ToolFilter", DefaultableBoolean.False)}))
        dicUTsRibbonTabInit.Add("RibbonTabTool", New cURT(False, dicUTsRibbonTab_Tool))

        Dim dicUTsRibbonTab_Layout As New Dictionary(Of String, cURTG)
        dicUTsRibbonTab_Layout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP) From {
                                New cUTP("ToolCustomize", DefaultableBoolean.False)}))
        dicUTsRibbonTabInit.Add("RibbonTabLayout", New cURT(False, dicUTsRibbonTab_Layout))

        Return dicUTsRibbonTabInit
    End Function

    ''' <summary>
    ''' Init UltraGrid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UltraGridInit()
        Try
            Dim strProfileFile As String = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.AsmName, Me.Name, UltraGrid1.Name))

            ' With a saved profile, the grid is bound first and the XML is applied afterwards. The
            ' add, delete and update permissions are set after loading, so they keep these values
            ' whatever the file contains.
            If File.Exists(strProfileFile) Then

                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_objDs, "TDel1")

                    .DisplayLayout.LoadFromXml(strProfileFile)
                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StACam)
                    UGrid.UseFixedHeaders(UltraGrid1)

                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                End With
            Else
                ' Without a saved profile, every display option is set explicitly and binding is
                ' done last, once the layout is defined.
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""

                    ' MultiBand shows the rows of table 1 as children of their TDel1 row.
                    .DisplayLayout.ViewStyle = ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                    ' Set up the appearance to use when showing error information
                    .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red

                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or
                                                                       Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or
                                                                       Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black

                    ' Make row selectors visible.
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton

                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag

                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowMoveWithinGroup
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti

                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' A filter row using the Contains operator is evaluated on each cell change,
                    ' and Contains is the only operator offered in its drop-down.
                    .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow

                    .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo

                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains

                    .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains

                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange

                    .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand

                    UGrid.UseFixedHeaders(UltraGrid1)
                    UGrid.DefaultRowAppearance(UltraGrid1, StACam)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    ' Edits reach the data source when the row is updated; ToolClick and MouseUp
                    ' force this through CommitRow or UpdateData.
                    .UpdateMode = UpdateMode.OnUpdate
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                    .SetDataBinding(_objDs, "TDel1")
                End With
            End If

            With UltraGrid1
                ' The settings from here on apply to both branches, so they override whatever a
                ' loaded profile says about them.
                .DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand

                .Rows.FilterRow.FixedHeight = DefaultableBoolean.False
                ' RowHeight comes from StU with 25 as default. MinRowHeight below keeps rows at 25
                ' pixels or more, whatever value was stored.
                .DisplayLayout.Rows.FilterRow.Height = StU("RowHeight", 25)

                ' Default row height from the user settings
                .DisplayLayout.Override.DefaultRowHeight = StU("RowHeight", 25)

                ' Set the MinRowHeight so the row never goes below 25 pixels.
                .DisplayLayout.Override.MinRowHeight = 25

                ' Apply a special row height
                .DisplayLayout.Override.RowSizing = RowSizing.AutoFree

                ' ValueLists
                .DisplayLayout.ValueLists.Clear()
                ' Status value list shared by Status1 and Status2. In the action functions the
                ' codes mean: 0 no NcData match, 1 matched, 2 deleted, 3 error.
                .DisplayLayout.ValueLists.Add("Status")
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(0, Rm.GetString("Status_0", "0 - Excel"))
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(1, Rm.GetString("Status_1", "1 - CAMMAN"))
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(2, Rm.GetString("Status_2", "2 - Gelöscht"))
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(3, Rm.GetString("Status_3", "3 - Fehler"))

                ' DropDownList style together with the value list shows the status text in place
                ' of the raw number.
                .DisplayLayout.Bands(0).Columns("Status1").Style = ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("Status1").ValueList = .DisplayLayout.ValueLists("Status")

                ' Error Columns
                .DisplayLayout.Bands(0).Columns("Error1").CellMultiLine = DefaultableBoolean.True

                ' In the child band, Id1 holds the parent row's name, as DeleteFromDbAction fills
                ' it, so the column is hidden.
                .DisplayLayout.Bands(1).Columns("Id1").Hidden = True

                .DisplayLayout.Bands(1).Columns("Status2").Style = ColumnStyle.DropDownList
                .DisplayLayout.Bands(1).Columns("Status2").ValueList = .DisplayLayout.ValueLists("Status")

                ' Error Columns
                .DisplayLayout.Bands(1).Columns("Error2").CellMultiLine = DefaultableBoolean.True
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' Commits any pending grid edit before a tool runs, so the actions read current cell
            ' values.
            Call UltraGrid1.PerformAction(UltraGridAction.CommitRow)

            ' A key with no branch shows its own key name in a message box; ToolRecordSave,
            ' ToolRecordSelect and ToolRecordRemove match a branch that does nothing.
            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    Call UltraToolbarsManager1.Customize()
                ElseIf e.Tool.Key = "ToolXlsxLoad" Then
                    ' ToolXlsxLoad asks for a new file, while ToolRowsRefresh below reloads the
                    ' stored one.
                    Call XlsxLoad(True)
                ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                    Call XlsxLoad(False)
                ElseIf e.Tool.Key = "ToolFilter" Then
                    Call Filter()
                ElseIf e.Tool.Key = "ToolDeleteFromDb" Then
                    Call DeleteFromDb()
                ElseIf e.Tool.Key = "ToolRecordSave" Then

                ElseIf e.Tool.Key = "ToolRecordSelect" Then

                ElseIf e.Tool.Key = "ToolRecordRemove" Then

                ElseIf e.Tool.Key = "ToolExit" Then
                    Me.Close()
                Else
                    MsgBox(e.Tool.Key)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Initialize StatusStrip1
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StatusStripInit()
        Try
            ' The items are added under names that StatusStripText looks up, so those names must
            ' stay in step. Status springs to fill the free width, and Progress starts hidden.
            Dim MyStatusItem As System.Windows.Forms.ToolStripStatusLabel = Nothing

            MyStatusItem = New System.Windows.Forms.ToolStripStatusLabel()
            MyStatusItem.Name = "Status"   ' active DataSet
            MyStatusItem.Spring = True
            MyStatusItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            MyStatusItem.Text = ""
            StatusStrip1.Items.Add(MyStatusItem)

            Dim MyStatusProgressBar As New System.Windows.Forms.ToolStripProgressBar
            MyStatusProgressBar.Name = "Progress"
            MyStatusProgressBar.Visible = False
            StatusStrip1.Items.Add(MyStatusProgressBar)

            MyStatusItem = New System.Windows.Forms.ToolStripStatusLabel()
            MyStatusItem.Name = "Select"
            MyStatusItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            MyStatusItem.Text = ""
            MyStatusItem.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(MyStatusItem)

            MyStatusItem = New System.Windows.Forms.ToolStripStatusLabel()
            MyStatusItem.Name = "Filter"
            MyStatusItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            MyStatusItem.Text = ""
            MyStatusItem.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(MyStatusItem)

            MyStatusItem = New System.Windows.Forms.ToolStripStatusLabel()
            MyStatusItem.Name = "Sort"
            MyStatusItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            MyStatusItem.Text = ""
            MyStatusItem.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(MyStatusItem)

            MyStatusItem = New System.Windows.Forms.ToolStripStatusLabel()
            MyStatusItem.Name = "Space"
            MyStatusItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            MyStatusItem.Text = ""
            MyStatusItem.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left

            MyStatusItem.AutoSize = False
            ' Space has AutoSize off and a fixed width of 155, which reserves room at the right
            ' end of the strip.
            MyStatusItem.Width = 155
            StatusStrip1.Items.Add(MyStatusItem)
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fill StatusStrip1 with text
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StatusStripText()
        Try
            Dim intActPos As Integer = 0

            ' VisibleIndex is zero-based, so one is added; no active row shows 0.
            If Not UltraGrid1.ActiveRow Is Nothing Then
                intActPos = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If

            With StatusStrip1
                ' Tomato text when fewer rows pass the filter than _intRecords. For example,
                ' active row 5 with 40 rows shown out of 100 fills the three placeholders with 5,
                ' 40 and 100.
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = RmI.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", intActPos, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                Else
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = RmI.GetString("Status_Status", "Datensatz: {0} von {1}", intActPos, UltraGrid1.Rows.FilteredInRowCount)
                End If
                .Items("Select").Text = RmI.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                ' Filter shows a Boolean that is True when any row is hidden. For example, 10 rows
                ' with 7 passing gives 10 - 7 = 3, which is not 0, so it shows True.
                .Items("Filter").Text = RmI.GetString("Status_Filter", "Gefilter: {0}", (UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount) <> 0)
                ' Sort counts the sorted columns of band 0 alone; sorting in the child band is not
                ' counted.
                .Items("Sort").Text = RmI.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraGrid1_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        Try
            ' Cancelling suppresses the grid's own error message for data errors.
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            Call StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub                                         ' AfterRowActivate

    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
    End Sub
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            Call StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
    End Sub

    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A is passed to UGrid.SelectAll.
            If e.Control And e.KeyCode = Keys.A Then
                With UltraGrid1
                    UGrid.SelectAll(UltraGrid1)
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim objMyGrid As UltraGrid = DirectCast(sender, UltraGrid)

            Dim clickedElement As UIElement
            Dim _ColumnHeader As ColumnHeader
            Dim MygridCell As UltraGridCell
            Dim MygridRow As UltraGridRow

            ' LastElementEntered is the UI element under the mouse when the button is released;
            ' without one there is nothing to act on.
            clickedElement = objMyGrid.DisplayLayout.UIElement.LastElementEntered
            If clickedElement Is Nothing Then Exit Sub

            _ColumnHeader = CType(clickedElement.GetContext(GetType(ColumnHeader)), ColumnHeader)
            MygridCell = CType(clickedElement.GetContext(GetType(UltraGridCell)), UltraGridCell)

            ' A click outside any cell, for example on a row selector or an empty area, commits
            ' the pending row edit.
            If (MygridCell Is Nothing) Then
                objMyGrid.PerformAction(UltraGridAction.CommitRow)
            End If

            If TypeOf clickedElement Is RowSelectorHeaderUIElement Or TypeOf clickedElement Is RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                End If
            ElseIf TypeOf clickedElement Is RowSelectorUIElement Then
                ' A right click on a row selector opens MenuPopupRows for an active row in either
                ' band; with no active row, no popup appears.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    MygridRow = objMyGrid.ActiveRow
                    If MygridRow Is Nothing Then Return

                    If MygridRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    ElseIf MygridRow.Band.Index = 1 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                Else
                    ' A left click on a row selector pushes pending edits to the data source with
                    ' UpdateData.
                    Call UltraGrid1.UpdateData()
                End If
            ElseIf TypeOf clickedElement Is TextUIElement And _ColumnHeader IsNot Nothing Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                Else

                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowFilterChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterRowFilterChangedEventArgs) Handles UltraGrid1.AfterRowFilterChanged
        Try
            ' Filter changes alter the shown count and the Filter label, so the status strip is
            ' rebuilt.
            Call StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the grid from the spreadsheet path stored as XlsxFile, optionally letting the user
    ''' pick a new file first. The work runs in XlsxLoadAction under MyTask, and afterwards the grid
    ''' reloads and the status strip is refreshed. Cancelling the dialog leaves the current rows as
    ''' they are.
    ''' </summary>
    Public Sub XlsxLoad(ByVal bShowDialog As Boolean)
        Try
            Using New WaitCursor()
                Dim strFile As String
                strFile = StA("XlsxFile", "")
                If bShowDialog Then
                    Dim Dlg As New OpenFileDialog
                    With Dlg
                        .Title = clsGlobal.RmI.GetString(Me.Name & "_OFD_Title", "Datei(en) wählen")
                        .Filter = clsGlobal.RmI.GetString(Me.Name & "_OFD_Filter", "{0} Datei (*.{0})|*.{0}", "xlsx")
                        ' Starts the dialog in the folder of the last file; an empty stored path
                        ' leaves the dialog's default folder.
                        If strFile.Length > 0 Then .InitialDirectory = Path.GetDirectoryName(strFile)
                        .CheckFileExists = True
                        .Multiselect = False
                        ' Exit Sub here still runs the Finally block, and the dataset has not been
                        ' cleared yet.
                        If .ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
                        strFile = .FileName

                        ' The new path is stored before loading because XlsxLoadAction reads it
                        ' from StA, not from this local variable.
                        StA("XlsxFile") = strFile
                        Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Datensätze löschen") & " - [" & clsGlobal.StA("XlsxFile", "") & "]"
                    End With
                    Dlg.Dispose()
                End If

                ' Both tables are emptied before the task runs, so a missing spreadsheet leaves an
                ' empty grid.
                _objDs.Clear()

                ' Grid events and painting are suspended while the task fills table 0, and
                ' restored once Run has returned.
                UltraGrid1.EventManager.AllEventsEnabled = False
                UltraGrid1.BeginUpdate()

                Dim strMsg As String = RmI.GetString("msg_XlsxLoad", "XLSX laden")

                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, strMsg)

                _objTask.TaskAdd(New Task(Sub() XlsxLoadAction(_objTask, _objDs)))

                ' Run receives the form and the timeout from the Cam settings. Any error text the
                ' task collected is then shown in one message box.
                _objTask.Run(Me, TaskTimeoutTask)

                If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)

                _objTask = Nothing

                UltraGrid1.EndUpdate()
                UltraGrid1.EventManager.AllEventsEnabled = True
            End Using

            ' ReloadData makes the grid pick up the rows that were added while its events were
            ' disabled.
            UltraGrid1.Rows.Refresh(RefreshRow.ReloadData)
            Call Me.StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        Finally
            ' Finally restores painting and events even when an exception or the dialog's Cancel
            ' left the block early.
            UltraGrid1.EndUpdate()
            UltraGrid1.EventManager.AllEventsEnabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs inside the task. It reads the distinct names from the spreadsheet's first column,
    ''' counts the NcData rows for each name, and appends one TDel1 row per name with the count,
    ''' deleted set to 0, a status and an error text. It returns True even when the file does not
    ''' exist.
    ''' </summary>
    Private Function XlsxLoadAction(ByVal objMyTask As MyTask, ByVal ds As DataSet) As Boolean
        Dim intMyThreadId As Integer = Task.CurrentId

        Dim gpcea As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            ' Progress object of this task id. The text and value flags mark which of its fields
            ' are filled.
            gpcea = objMyTask(intMyThreadId)

            gpcea.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or
                                  LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue

            gpcea.ProgressText = clsGlobal.RmI.GetString("msg_XlsxLoad", "XLSX laden")
            gpcea.ProgressValue = 0
            gpcea.ProgressMax = UltraGrid1.Selected.Rows.Count
        End If

        Dim strFile As String = StA("XlsxFile", "")

        If File.Exists(strFile) = False Then Return True

        Dim myDcXlsx As New clsDtXlsx(strFile, objMyTask)
        ' ToTable(True, ...) keeps the first column alone and drops duplicates. For example, the
        ' names A1, A1 and B2 give two rows, A1 and B2.
        Dim dtXlsx As DataTable = myDcXlsx.DefaultView.ToTable(True, myDcXlsx.Columns(0).ColumnName)

        If gpcea IsNot Nothing Then
            gpcea.ProgressValue = 0
            ' The progress maximum becomes the number of distinct names.
            gpcea.ProgressMax = dtXlsx.Rows.Count
        End If

        ' A new connection is built from the parent's provider factory and connection string; the
        ' Finally block closes it.
        Dim dbDCCamDb As DbProviderFactory = myPlugin.Parent.DbPf
        Dim dbCnnCamDb As DbConnection = dbDCCamDb.CreateConnection
        dbCnnCamDb.ConnectionString = myPlugin.Parent.dbDc.CnnStr

        If dbCnnCamDb.State <> ConnectionState.Open Then dbCnnCamDb.Open()

        '--- COUNT via FILENAME
        Dim dbCmd As DbCommand = dbCnnCamDb.CreateCommand
        dbCmd.CommandType = CommandType.Text
        ' Two prepared commands, each with a 225-size string parameter and passed through
        ' CommandFix: an exact match for plain names and a LIKE match for names with a wildcard.
        dbCmd.CommandText = "SELECT COUNT(*) FROM NcData WHERE FILENAME = @FILENAME"
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225))
        clsDbPf.CommandFix(dbCmd)

        '--- COUNT via FILENAME like
        Dim dbCmdLike As DbCommand = dbCnnCamDb.CreateCommand
        dbCmdLike.CommandType = CommandType.Text
        dbCmdLike.CommandText = "SELECT COUNT(*) FROM NcData WHERE FILENAME like @FILENAME"
        dbCmdLike.Parameters.Add(clsDbPf.CreateParameter(dbCmdLike, "@FILENAME", DbType.String, 225))
        clsDbPf.CommandFix(dbCmdLike)

        Dim dtTDel1 As DataTable = ds.Tables(0)
        dtTDel1.BeginLoadData()

        Dim strDataRow1_File As String = ""
        Dim strDataRow1_File_like As String = ""
        Dim intDataRow1_Count As Integer = 0
        Dim intDataRow1_Delete As Integer = 0
        Dim shoDataRow1_Status As Short = 0
        Dim strDataRow1_Error As String = ""

        Try
            For Each rowXlsx As DataRow In dtXlsx.Rows
                strDataRow1_File = rowXlsx.Item(0)
                ' A * in the spreadsheet becomes the SQL wildcard %. For example, K100* turns into
                ' K100% and is counted with LIKE. Any name that contains % afterwards, including
                ' one that had % already, takes the LIKE command, and the rest use =.
                strDataRow1_File_like = strDataRow1_File.Replace("*", "%")

                intDataRow1_Count = 0
                intDataRow1_Delete = 0
                shoDataRow1_Status = 0
                strDataRow1_Error = ""

                Try
                    If strDataRow1_File_like.IndexOf("%") = -1 Then
                        '--- Equal sign
                        dbCmd.Parameters("@FILENAME").Value = strDataRow1_File_like
                        intDataRow1_Count = dbCmd.ExecuteScalar
                    Else
                        '--- Like sign
                        dbCmdLike.Parameters("@FILENAME").Value = strDataRow1_File_like
                        intDataRow1_Count = dbCmdLike.ExecuteScalar
                    End If

                    ' Status 0 means no match and 1 means at least one. A failing query gives 3
                    ' with its message, and the row is still added.
                    If intDataRow1_Count = 0 Then
                        shoDataRow1_Status = 0                  ' Kein Datensatz zugeordnet
                    Else
                        shoDataRow1_Status = 1                  ' Datensatz zugeordnet
                    End If
                Catch ex As Exception
                    shoDataRow1_Status = 3              ' Error
                    strDataRow1_Error = ex.Message
                End Try

                ' Values are passed in the column order of table 0: name, count, deleted (0 here),
                ' status, error.
                dtTDel1.Rows.Add(strDataRow1_File,
                                 intDataRow1_Count,
                                 intDataRow1_Delete,
                                 shoDataRow1_Status,
                                 strDataRow1_Error)

                If gpcea IsNot Nothing Then gpcea.ProgressValue += 1

                ' Cancellation is checked after each name. The exception leaves the loop, and the
                ' catch below throws it again as a cancellation, while other errors are rethrown
                ' unchanged.
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    objMyTask.Cts.Token.ThrowIfCancellationRequested()
                End If
            Next
        Catch ex As Exception
            If objMyTask.Cts.Token.IsCancellationRequested Then
                objMyTask.Cts.Token.ThrowIfCancellationRequested()
            Else
                Throw
            End If
        Finally
            ' AcceptChanges marks the new rows as unchanged, so they carry no pending-add state
            ' once the load is done.
            dtTDel1.EndLoadData()
            dtTDel1.AcceptChanges()

            If dbCnnCamDb.State Then dbCnnCamDb.Close()
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Picks the rows to filter by: the selected rows sorted into grid order, or else every
    ''' top-level row that passes the grid filter. No selection on an empty grid gives a zero-length
    ''' array, and nothing happens. The work runs in FilterAction while both this grid and the
    ''' parent grid are frozen; afterwards both reload and the parent's first visible row is
    ''' activated.
    ''' </summary>
    Private Sub Filter()
        Try
            Using New WaitCursor()
                Dim arrRows() As UltraGridRow
                With UltraGrid1
                    If .Selected.Rows.Count > 0 Then
                        ' Sorting puts the selected rows in display order, so they are processed
                        ' from top to bottom.
                        .Selected.Rows.Sort()
                        ReDim arrRows(.Selected.Rows.Count - 1)
                        .Selected.Rows.CopyTo(arrRows, 0)
                    Else
                        ReDim arrRows(.Rows.FilteredInRowCount - 1)
                        ' With nothing selected, the top-level rows that pass the grid filter are
                        ' used; ReDim with a count of 0 gives an empty array.
                        .Rows.GetFilteredInNonGroupByRows().CopyTo(arrRows, 0)
                    End If
                End With

                If arrRows.Count = 0 Then Exit Sub

                myPlugin.Parent.objUltraGrid.BeginUpdate()
                UltraGrid1.BeginUpdate()

                Dim strMsg As String = RmI.GetString("msg_Filter", "Datensätze filtern")

                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, strMsg)

                _objTask.TaskAdd(New Task(Sub() FilterAction(_objTask, arrRows, myPlugin.Parent, _objDs)))

                _objTask.Run(Me, TaskTimeoutTask)

                If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)

                _objTask = Nothing

                UltraGrid1.EndUpdate()
                myPlugin.Parent.objUltraGrid.EndUpdate()

                UltraGrid1.Rows.Refresh(RefreshRow.ReloadData)
                myPlugin.Parent.objUltraGrid.Rows.Refresh(RefreshRow.ReloadData)

                Call UGrid.FirstVisibleRowActivate(myPlugin.Parent.objUltraGrid)
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs inside the task. It empties the parent's NCDATA table, then for each given row queries
    ''' the matching file names and calls the parent's DataRowRefresh with each name found.
    ''' Top-level rows also get Count1 updated, while child rows are looked up by exact name.
    ''' </summary>
    Private Function FilterAction(ByVal objMyTask As MyTask, ByVal arrRows As UltraGridRow(), ByVal pluginParent As PluginIface.IFrmData, ByVal ds As DataSet) As Boolean
        Dim intMyThreadId As Integer = Task.CurrentId

        Dim gpcea As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            gpcea = objMyTask(intMyThreadId)

            gpcea.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or
                                  LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue

            gpcea.ProgressText = clsGlobal.RmI.GetString("msg_Filter", "Datensätze filtern")
            gpcea.ProgressValue = 0
            gpcea.ProgressMax = arrRows.Count
        End If

        '-- Clear NcData
        pluginParent.objUltraGrid.DataSource.Tables("NCDATA").Clear()

        Dim dbDCCamDb As DbProviderFactory = myPlugin.Parent.DbPf
        Dim dbCnnCamDb As DbConnection = dbDCCamDb.CreateConnection
        dbCnnCamDb.ConnectionString = myPlugin.Parent.dbDc.CnnStr

        If dbCnnCamDb.State <> ConnectionState.Open Then dbCnnCamDb.Open()

        '--- DataTable
        Dim dt As New DataTable("NcData")

        '--- SELECT FILENAME via FILENAME
        Dim dbCmd As DbCommand = dbCnnCamDb.CreateCommand
        dbCmd.CommandType = CommandType.Text
        dbCmd.CommandText = "SELECT FILENAME FROM NcData WHERE FILENAME = @FILENAME"
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225))
        clsDbPf.CommandFix(dbCmd)

        '--- SELECT FILENAME via FILENAME like
        Dim dbCmdLike As DbCommand = dbCnnCamDb.CreateCommand
        dbCmdLike.CommandType = CommandType.Text
        dbCmdLike.CommandText = "SELECT FILENAME FROM NcData WHERE FILENAME like @FILENAME"
        dbCmdLike.Parameters.Add(clsDbPf.CreateParameter(dbCmdLike, "@FILENAME", DbType.String, 225))
        clsDbPf.CommandFix(dbCmdLike)

        Dim strDataRow1_File As String = ""
        Dim strDataRow1_File_like As String = ""
        Dim strDataRow2_File As String = ""

        Dim intDataRow1_Count As Integer = 0
        Dim shoDataRow1_Status As Short = 0
        Dim strDataRow1_Error As String = ""

        Dim shoDataRow2_Status As Short = 0
        Dim strDataRow2_Error As String = ""

        Dim dtTDel1 As DataTable = ds.Tables(0)
        dtTDel1.BeginLoadData()

        Dim dtTDel2 As DataTable = ds.Tables(1)
        dtTDel2.BeginLoadData()

        Dim rowTDel1 As DataRow = Nothing
        Dim rowTDel2 As DataRow = Nothing

        Try
            For Each rowGrid As UltraGridRow In arrRows
                ' The band key decides the handling: TDel1 for spreadsheet names, FK_TDel2_TDel1
                ' for the single files listed under them after a delete run.
                If rowGrid.Band.Key = "TDel1" Then
                    rowTDel1 = DirectCast(rowGrid.ListObject, DataRowView).Row
                    strDataRow1_File = rowTDel1.Item("Id1")
                    strDataRow1_File_like = strDataRow1_File.Replace("*", "%")

                    dt.Clear()

                    intDataRow1_Count = 0
                    shoDataRow1_Status = 0
                    strDataRow1_Error = ""

                    Try
                        If strDataRow1_File_like.IndexOf("%") = -1 Then
                            '--- Equal sign
                            dbCmd.Parameters("@FILENAME").Value = strDataRow1_File_like
                            dt.Load(dbCmd.ExecuteReader)
                        Else
                            '--- Like sign
                            dbCmdLike.Parameters("@FILENAME").Value = strDataRow1_File_like
                            dt.Load(dbCmdLike.ExecuteReader)
                        End If

                        ' Count1 is refreshed from the rows the query actually returned, which can
                        ' differ from the count taken at load time.
                        intDataRow1_Count = dt.Rows.Count

                        If intDataRow1_Count = 0 Then
                            shoDataRow1_Status = 0                 ' Kein Datensatz zugeordnet
                        Else
                            shoDataRow1_Status = 1                  ' Datensatz zugeordnet
                        End If

                        rowTDel1.Item("Count1") = intDataRow1_Count
                    Catch ex As Exception
                        shoDataRow1_Status = 3              ' Error
                        strDataRow1_Error = ex.Message

                        rowTDel1.Item("Status1") = shoDataRow1_Status
                        rowTDel1.Item("Error1") = strDataRow1_Error
                    End Try

                    ' AcceptChanges after each edit leaves the row without pending changes.
                    rowTDel1.AcceptChanges()

                    For Each dRow As DataRow In dt.Rows
                        strDataRow2_File = dRow.Item(0).ToString

                        '--- DataRowRefresh
                        myPlugin.Parent.DataRowRefresh(strDataRow2_File)

                        If objMyTask.Cts.Token.IsCancellationRequested Then
                            objMyTask.Cts.Token.ThrowIfCancellationRequested()
                        End If
                    Next

                    If gpcea IsNot Nothing Then gpcea.ProgressValue += 1
                    ' A 500 ms pause follows each top-level row, so 20 rows add at least 10
                    ' seconds.
                    Threading.Thread.Sleep(500)

                    If objMyTask.Cts.Token.IsCancellationRequested Then
                        objMyTask.Cts.Token.ThrowIfCancellationRequested()
                    End If
                ElseIf rowGrid.Band.Key = "FK_TDel2_TDel1" Then
                    rowTDel2 = DirectCast(rowGrid.ListObject, DataRowView).Row
                    ' Child rows use the = command with their Id2 name as it stands, with no
                    ' wildcard replacement.
                    strDataRow2_File = rowTDel2.Item("Id2")
                    strDataRow1_File = strDataRow2_File

                    dt.Clear()
                    shoDataRow2_Status = 0
                    strDataRow2_Error = ""

                    '--- FILENAME
                    Try
                        dbCmd.Parameters("@FILENAME").Value = strDataRow1_File
                        dt.Load(dbCmd.ExecuteReader)

                        If dt.Rows.Count = 0 Then
                            shoDataRow2_Status = 0                 ' Kein Datensatz zugeordnet
                        Else
                            shoDataRow2_Status = 1                  ' Datensatz zugeordnet
                        End If
                    Catch ex As Exception
                        shoDataRow2_Status = 3              ' Error
                        strDataRow2_Error = ex.Message

                        rowTDel2.Item("Status2") = shoDataRow2_Status
                        rowTDel2.Item("Error2") = strDataRow2_Error
                    End Try

                    rowTDel2.AcceptChanges()

                    For Each dRow As DataRow In dt.Rows
                        strDataRow2_File = dRow.Item(0).ToString

                        '--- DataRowRefresh
                        myPlugin.Parent.DataRowRefresh(strDataRow2_File)

                        If objMyTask.Cts.Token.IsCancellationRequested Then
                            objMyTask.Cts.Token.ThrowIfCancellationRequested()
                        End If
                    Next

                    If gpcea IsNot Nothing Then gpcea.ProgressValue += 1

                    If objMyTask.Cts.Token.IsCancellationRequested Then
                        objMyTask.Cts.Token.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        Catch ex As Exception
            ' Cancellation is rethrown as a cancellation; any other error is rethrown unchanged.
            If objMyTask.Cts.Token.IsCancellationRequested Then
                objMyTask.Cts.Token.ThrowIfCancellationRequested()
            Else
                Throw
            End If
        Finally
            ' Just the connection and the load mode are finished here; AcceptChanges was already
            ' applied to each row inside the loop.
            If dbCnnCamDb.State Then dbCnnCamDb.Close()

            dtTDel1.EndLoadData()
            dtTDel2.EndLoadData()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Target of the Invoke in ParentDataRowRefresh; exceptions from the parent's refresh are
    ''' ignored.
    ''' </summary>
    Public Sub ParentDataRowRefresh2(strFileName As String)
        Try
            myPlugin.Parent.DataRowRefresh(strFileName)
        Catch ex As Exception

        End Try
    End Sub

    Public Delegate Sub ParentDataRowRefreshDelegate(strFileName As String)

    ''' <summary>
    ''' Runs DataRowRefresh on the form's UI thread through Invoke; errors from Invoke or from the
    ''' refresh are swallowed.
    ''' </summary>
    Public Sub ParentDataRowRefresh(strFileName As String)
        Try
            Me.Invoke(New ParentDataRowRefreshDelegate(AddressOf ParentDataRowRefresh2), strFileName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' DeleteFromDb
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteFromDb()
        ' bolRefreshParent turns True once the user confirms, and the Finally block refreshes the
        ' parent's rows in that case alone.
        Dim bolRefreshParent As Boolean = False
        Dim strMsg As String = ""

        Try
            Using New WaitCursor()
                ' An empty recycle bin directory leads DeleteFromDbAction to ExportToRecycleBin,
                ' while a set directory leads it to ExportToZip. The action repeats this call on
                ' its own.
                Dim strRecycleBinDir As String = EvteVik.RecycleBinDirInitialize(StACam("RecycleBinDir", ""))

                Dim arrRows() As UltraGridRow
                With UltraGrid1
                    ' Every top-level row that passes the grid filter is processed, whatever is
                    ' selected; an empty grid ends here.
                    ReDim arrRows(.Rows.FilteredInRowCount - 1)
                    .Rows.GetFilteredInNonGroupByRows().CopyTo(arrRows, 0)

                    If arrRows Is Nothing OrElse arrRows.Count = 0 Then Exit Sub
                End With

                Dim intRowCount As Integer = arrRows.Count

                ' intZipCount sums Count1 over those rows. For example, 2, 0 and 3 give 5. It is
                ' the record count in the confirmation, which uses the singular text for exactly
                ' 1.
                Dim intZipCount As Integer = 0
                For Each rowTDel1 As UltraGridRow In arrRows
                    intZipCount += CInt(rowTDel1.GetCellValue("Count1"))
                Next

                Dim strQuestion As String = Nothing

                ' The question depends on the recycle bin directory: when it is empty the message
                ' asks about deleting for good, otherwise about moving into that directory.
                If strRecycleBinDir.Length = 0 Then
                    If intZipCount = 1 Then
                        strQuestion = clsGlobal.Rm.GetString("Msg_DataRowDelete", "Wollen Sie {0} Datensatz mit den dazugehörigen Dateien unwiederruflich löschen?", intZipCount)
                    Else
                        strQuestion = clsGlobal.Rm.GetString("Msg_DataRowsDelete", "Wollen Sie {0} Datensätze mit den dazugehörigen Dateien unwiederruflich löschen?", intZipCount)
                    End If

                Else
                    If intZipCount = 1 Then
                        strQuestion = clsGlobal.Rm.GetString("Msg_DataRowDeleteZip", "Wollen Sie {0} Datensatz mit den dazugehörigen Dateien in das Papierkorbverzeichnis: '{1}' schieben?", intZipCount, strRecycleBinDir)
                    Else

                        strQuestion = clsGlobal.Rm.GetString("Msg_DataRowsDeleteZip", "Wollen Sie {0} Datensätze mit den dazugehörigen Dateien in das Papierkorbverzeichnis: '{1}' schieben?", intZipCount, strRecycleBinDir)
                    End If
                End If

                ' Answering No exits here. The Finally block still ends the grid update and
                ' reloads the rows, but skips the parent refresh.
                If MyMsgBox.Show(strQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, clsGlobal.Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then
                    bolRefreshParent = False
                    Exit Sub
                Else
                    bolRefreshParent = True
                End If

                ' Sets the parent's InAction property to True by reflection before the delete task
                ' starts.
                Call myPlugin.Parent.GetType.GetProperty("InAction").SetValue(myPlugin.Parent, True)

                '--- Damit dtTDel2 keine Einträge hat
                _objDs.Tables(1).Clear()
                _objDs.AcceptChanges()

                ' All rows are collapsed before the task adds new child rows under them.
                UltraGrid1.Rows.CollapseAll(True)

                UltraGrid1.BeginUpdate()

                strMsg = RmI.GetString("msg_Delete", "Datensätze löschen")

                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, strMsg)

                _objTask.TaskAdd(New Task(Sub() DeleteFromDbAction(_objTask, arrRows, myPlugin.Parent, _objDs)))

                _objTask.Run(Me, TaskTimeoutTask)

                If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)

                _objTask = Nothing
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, Microsoft.VisualBasic.MsgBoxStyle.Critical)
        Finally
            ' EndUpdate and ReloadData run on every exit, including No and exceptions.
            UltraGrid1.EndUpdate()
            UltraGrid1.Rows.Refresh(RefreshRow.ReloadData)

            If bolRefreshParent Then
                myPlugin.Parent.DataRowsRefresh()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs inside the task. For each top-level row it queries the matching file names and passes
    ''' each one to the parent's data exchange object, through ExportToRecycleBin or ExportToZip,
    ''' and deletes its record when the exchange asks for it. Results go back into the TDel1 row,
    ''' and for names with several matches also into child rows of table 1.
    ''' </summary>
    Private Function DeleteFromDbAction(ByVal objMyTask As MyTask, ByVal arrRows As UltraGridRow(), ByVal pluginParent As PluginIface.IFrmData, ByVal ds As DataSet) As Boolean
        Dim intMyThreadId As Integer = Task.CurrentId

        Dim gpcea As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            gpcea = objMyTask(intMyThreadId)

            gpcea.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or
                                  LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue

            gpcea.ProgressText = clsGlobal.RmI.GetString("msg_Delete", "Datensätze löschen")
            gpcea.ProgressValue = 0
            gpcea.ProgressMax = arrRows.Count
        End If

        Dim rComp As New Random
        Dim dtmNow As DateTime = Now
        ' One zip name per run, taken from the start time as 17 digits from year down to
        ' milliseconds, and passed to ExportToZip for every file in this run.
        Dim strZipFile As String = dtmNow.ToString("yyyyMMddHHmmssfff")

        '--- RecycleBinDir
        Dim strRecycleBinDir As String = EvteVik.RecycleBinDirInitialize(StACam("RecycleBinDir", ""))
        ' The data exchange object comes from the parent. The Finally block shows its error dialog
        ' if it collected errors, then disposes it.
        Dim objDectExp As JalleLia.IClsDataExchange = pluginParent.ObjDataExchange()

        With objDectExp
            .bolNstRelDel = True

            ' The exchange's source database is built from the DcCnn setting in the Cam file,
            ' separately from the parent connection used for the lookups below.
            .DbDcSrc = New BrariTro.BrariTroCls(StACam("DcCnn", Nothing))
            .DbDcSrcInit()

            ' The temp path is the destination when no recycle directory is set.
            If strRecycleBinDir.Length = 0 Then
                .strDstDir = Path.GetTempPath
            Else
                .strDstDir = strRecycleBinDir
            End If

            .intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove

            .intExpRowModeD = IClsDataExchange.enumExpRowModeD.AddUpdate

            .intExpRowModeM = IClsDataExchange.enumExpRowModeD.Add

            .intFileRenameMode = enumCamFileRenameMode.RenameIgnore
            .intFileRenameModeDat = enumCamFileRenameMode.RenameIgnore
            .intDatStructurMode = enumCamDatStructurMode.Nc

            .strSrcDataComment = ""
        End With

        Dim dbDCCamDb As DbProviderFactory = myPlugin.Parent.DbPf
        Dim dbCnnCamDb As DbConnection = dbDCCamDb.CreateConnection
        dbCnnCamDb.ConnectionString = myPlugin.Parent.dbDc.CnnStr

        If dbCnnCamDb.State <> ConnectionState.Open Then dbCnnCamDb.Open()

        '--- SELECT FILENAME via FILENAME
        Dim dbCmd As DbCommand = dbCnnCamDb.CreateCommand
        dbCmd.CommandType = CommandType.Text
        dbCmd.CommandText = "SELECT FILENAME FROM NcData WHERE FILENAME = @FILENAME"
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225))
        clsDbPf.CommandFix(dbCmd)

        '--- SELECT FILENAME via FILENAME like
        Dim dbCmdLike As DbCommand = dbCnnCamDb.CreateCommand
        dbCmdLike.CommandType = CommandType.Text
        dbCmdLike.CommandText = "SELECT FILENAME FROM NcData WHERE FILENAME like @FILENAME"
        dbCmdLike.Parameters.Add(clsDbPf.CreateParameter(dbCmdLike, "@FILENAME", DbType.String, 225))
        clsDbPf.CommandFix(dbCmdLike)

        Dim strDataRow1_File As String = ""
        Dim strDataRow1_File_like As String = ""

        '--- DataTable
        Dim dt As New DataTable("NcData")

        Dim intDataRow1_Count As Integer = 0
        Dim intDataRow1_Delete As Integer = 0
        Dim shoDataRow1_Status As Short = 0
        Dim sbDataRow1_Error As New StringBuilder

        Dim strDataRow2_File As String = ""
        Dim shoDataRow2_Status As Short = 0
        Dim strDataRow2_Error As String = ""

        Dim dtTDel1 As DataTable = ds.Tables(0)
        dtTDel1.BeginLoadData()

        Dim dtTDel2 As DataTable = ds.Tables(1)
        dtTDel2.BeginLoadData()

        Dim rowTDel1 As DataRow = Nothing
        Dim rowTDel2 As DataRow = Nothing

        Try
            For Each row As UltraGridRow In arrRows
                rowTDel1 = DirectCast(row.ListObject, DataRowView).Row

                ' Progress advances and the 500 ms pause happen before each row's work starts.
                If gpcea IsNot Nothing Then gpcea.ProgressValue += 1
                Threading.Thread.Sleep(500)

                ' Cancellation seen before a row starts leaves that row untouched.
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    objMyTask.Cts.Token.ThrowIfCancellationRequested()
                End If

                strDataRow1_File = rowTDel1.Item("Id1")
                strDataRow1_File_like = strDataRow1_File.Replace("*", "%")

                dt.Clear()

                intDataRow1_Count = 0
                intDataRow1_Delete = 0
                shoDataRow1_Status = 0
                ' Every per-row value is reset, so a previous row's status, counts or errors
                ' cannot carry over.
                sbDataRow1_Error.Clear()
                shoDataRow2_Status = 0
                strDataRow2_Error = ""

                Try
                    If strDataRow1_File_like.IndexOf("%") = -1 Then
                        '--- Equal sign
                        dbCmd.Parameters("@FILENAME").Value = strDataRow1_File_like
                        dt.Load(dbCmd.ExecuteReader)
                    Else
                        '--- Like sign
                        dbCmdLike.Parameters("@FILENAME").Value = strDataRow1_File_like
                        dt.Load(dbCmdLike.ExecuteReader)
                    End If

                    intDataRow1_Count = dt.Rows.Count

                    If intDataRow1_Count = 0 Then
                        shoDataRow1_Status = 0                 ' Kein Datensatz zugeordnet
                    Else
                        shoDataRow1_Status = 1                  ' Datensatz zugeordnet
                    End If
                Catch ex As Exception
                    shoDataRow1_Status = 3              ' Error
                    sbDataRow1_Error.AppendLine(ex.Message)
                End Try

                ' At this point the status is 0, 1 or 3, so the files are processed when at least
                ' one match was found and the query succeeded.
                If 0 < shoDataRow1_Status And shoDataRow1_Status < 3 Then

                    For Each dRow As DataRow In dt.Rows
                        strDataRow2_File = dRow(0).ToString

                        shoDataRow2_Status = 0
                        strDataRow2_Error = ""

                        Dim bolOk As Boolean = False

                        ' An empty recycle directory uses ExportToRecycleBin; otherwise
                        ' ExportToZip is called with the shared zip name and progress reporting.
                        If strRecycleBinDir.Length = 0 Then
                            bolOk = objDectExp.ExportToRecycleBin(strDataRow2_File)
                        Else
                            bolOk = objDectExp.ExportToZip(strDataRow2_File, strZipFile, objMyTask, gpcea)
                        End If

                        ' CancelAll on the exchange cancels the whole task and leaves the file
                        ' loop. The row results are then written below, and the check that follows
                        ' throws the cancellation.
                        If objDectExp.CancelAll Then
                            objMyTask.Cts.Cancel()
                            Exit For
                        Else
                            ' A success sets the parent row to 2 unless an error already set it to
                            ' 3, and a failure sets it to 3 for the rest of that row. For example,
                            ' files a ok, b failed and c ok end as 3, with b's log text in Error1.
                            If bolOk Then
                                shoDataRow2_Status = 2                  ' Gelöscht
                                strDataRow2_Error = ""

                                If shoDataRow1_Status <> 3 Then
                                    shoDataRow1_Status = 2              ' Gelöscht
                                End If

                            Else
                                shoDataRow2_Status = 3
                                strDataRow2_Error = objDectExp.LogToKey(strDataRow2_File)

                                shoDataRow1_Status = 3

                                sbDataRow1_Error.AppendLine(strDataRow2_Error)
                            End If
                        End If

                        ' With bolDrSrcDel set, each successfully exported file is also removed
                        ' through ImportFromDbDeleteDr. Delete1 counts these removals, and a
                        ' failed removal marks both the child and the parent as 3.
                        If objDectExp.bolDrSrcDel Then
                            If bolOk Then
                                If objDectExp.ImportFromDbDeleteDr(strDataRow2_File) Then
                                    intDataRow1_Delete += 1
                                Else
                                    shoDataRow2_Status = 3
                                    strDataRow2_Error = objDectExp.LogToKey(strDataRow2_File)

                                    shoDataRow1_Status = 3

                                    sbDataRow1_Error.AppendLine(strDataRow2_Error)
                                End If
                            End If
                        End If

                        ' Child rows are added when a name matched more than one file; a single
                        ' match is shown on the TDel1 row alone.
                        If intDataRow1_Count > 1 Then
                            rowTDel2 = dtTDel2.NewRow
                            rowTDel2("Id1") = strDataRow1_File
                            rowTDel2("Id2") = strDataRow2_File
                            rowTDel2("Status2") = shoDataRow2_Status
                            rowTDel2("Error2") = strDataRow2_Error

                            dtTDel2.Rows.Add(rowTDel2)
                        End If

                        ' On cancellation the row's current results are written before throwing,
                        ' so the files handled so far stay visible.
                        If objMyTask.Cts.Token.IsCancellationRequested Then
                            rowTDel1.Item("Status1") = shoDataRow1_Status
                            rowTDel1.Item("Count1") = intDataRow1_Count
                            rowTDel1.Item("Delete1") = intDataRow1_Delete
                            rowTDel1.Item("Error1") = sbDataRow1_Error.ToString

                            rowTDel1.AcceptChanges()

                            objMyTask.Cts.Token.ThrowIfCancellationRequested()
                        End If
                    Next
                End If

                ' Written for every processed row, including rows with no match (status 0, counts
                ' 0) and rows whose query failed (status 3).
                rowTDel1.Item("Status1") = shoDataRow1_Status
                rowTDel1.Item("Count1") = intDataRow1_Count
                rowTDel1.Item("Delete1") = intDataRow1_Delete
                rowTDel1.Item("Error1") = sbDataRow1_Error.ToString

                rowTDel1.AcceptChanges()

                If objMyTask.Cts.Token.IsCancellationRequested Then
                    objMyTask.Cts.Token.ThrowIfCancellationRequested()
                End If
            Next
        Catch ex As Exception
            If objMyTask.Cts.Token.IsCancellationRequested Then
                objMyTask.Cts.Token.ThrowIfCancellationRequested()
            Else
                Throw
            End If
        Finally
            If dbCnnCamDb.State Then dbCnnCamDb.Close()

            If objDectExp.HasErros Then
                Call objDectExp.ShowDialogTask()
            End If

            Call objDectExp.Dispose()
            objDectExp = Nothing

            dtTDel1.EndLoadData()
            dtTDel2.EndLoadData()
            ' ds.AcceptChanges clears the pending states of both tables, including the child rows
            ' added above.
            ds.AcceptChanges()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Colours the status cell by code: 1 PowderBlue, 2 LightGreen, 3 NavajoWhite, and any other
    ''' value resets to defaults. On TDel1 rows, Count1 and Delete1 turn Tomato when they differ.
    ''' Exceptions are swallowed.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try

            Dim clrBlack As New Color
            clrBlack = Color.Black

            Dim clrBlue As New Color
            clrBlue = Color.PowderBlue

            Dim clrGreen As New Color
            clrGreen = Color.LightGreen

            Dim clrOrange As New Color
            clrOrange = Color.NavajoWhite

            Dim clrRed As New Color
            clrRed = Color.Tomato

            Dim rowGrid As UltraGridRow = e.Row
            If rowGrid.Band.Key = "TDel1" Then
                Dim shoStatus As Integer = CInt(rowGrid.Cells("Status1").Value)

                If shoStatus = 1 Then
                    rowGrid.Cells("Status1").Appearance.BackColor = clrBlue
                    rowGrid.Cells("Status1").ActiveAppearance.BackColor = clrBlue
                    rowGrid.Cells("Status1").SelectedAppearance.BackColor = clrBlue
                    rowGrid.Cells("Status1").SelectedAppearance.ForeColor = clrBlack
                ElseIf shoStatus = 2 Then
                    rowGrid.Cells("Status1").Appearance.BackColor = clrGreen
                    rowGrid.Cells("Status1").ActiveAppearance.BackColor = clrGreen
                    rowGrid.Cells("Status1").SelectedAppearance.BackColor = clrGreen
                    rowGrid.Cells("Status1").SelectedAppearance.ForeColor = clrBlack
                ElseIf shoStatus = 3 Then
                    rowGrid.Cells("Status1").Appearance.BackColor = clrOrange
                    rowGrid.Cells("Status1").ActiveAppearance.BackColor = clrOrange
                    rowGrid.Cells("Status1").SelectedAppearance.BackColor = clrOrange
                    rowGrid.Cells("Status1").SelectedAppearance.ForeColor = clrBlack
                Else
                    ' The reset matters because InitializeRow is raised again for rows after a
                    ' reload, and colours from an earlier status would otherwise stay.
                    rowGrid.Cells("Status1").Appearance.BackColor = Nothing
                    rowGrid.Cells("Status1").ActiveAppearance.BackColor = Nothing
                    rowGrid.Cells("Status1").SelectedAppearance.BackColor = Nothing
                    rowGrid.Cells("Status1").SelectedAppearance.ForeColor = Nothing
                End If

                Dim intCount As Integer = CInt(rowGrid.Cells("Count1").Value)
                Dim intDelete As Integer = CInt(rowGrid.Cells("Delete1").Value)

                ' For example, a freshly loaded row with Count1 4 shows red because Delete1 starts
                ' at 0, and Count1 3 with Delete1 2 after one failed removal also stays red. Equal
                ' values, such as 0 and 0, keep the default colour.
                If intCount <> intDelete Then
                    rowGrid.Cells("Count1").Appearance.ForeColor = clrRed
                    rowGrid.Cells("Count1").ActiveAppearance.ForeColor = clrRed
                    rowGrid.Cells("Count1").SelectedAppearance.ForeColor = clrRed

                    rowGrid.Cells("Delete1").Appearance.ForeColor = clrRed
                    rowGrid.Cells("Delete1").ActiveAppearance.ForeColor = clrRed
                    rowGrid.Cells("Delete1").SelectedAppearance.ForeColor = clrRed
                Else
                    rowGrid.Cells("Count1").Appearance.ForeColor = Nothing
                    rowGrid.Cells("Count1").ActiveAppearance.ForeColor = Nothing
                    rowGrid.Cells("Count1").SelectedAppearance.ForeColor = Nothing

                    rowGrid.Cells("Delete1").Appearance.ForeColor = Nothing
                    rowGrid.Cells("Delete1").ActiveAppearance.ForeColor = Nothing
                    rowGrid.Cells("Delete1").SelectedAppearance.ForeColor = Nothing
                End If
            ElseIf rowGrid.Band.Key = "FK_TDel2_TDel1" Then
                Dim shoStatus As Integer = CInt(rowGrid.Cells("Status2").Value)

                If shoStatus = 1 Then
                    rowGrid.Cells("Status2").Appearance.BackColor = clrBlue
                    rowGrid.Cells("Status2").ActiveAppearance.BackColor = clrBlue
                    rowGrid.Cells("Status2").SelectedAppearance.BackColor = clrBlue
                    rowGrid.Cells("Status2").SelectedAppearance.ForeColor = clrBlack
                ElseIf shoStatus = 2 Then
                    rowGrid.Cells("Status2").Appearance.BackColor = clrGreen
                    rowGrid.Cells("Status2").ActiveAppearance.BackColor = clrGreen
                    rowGrid.Cells("Status2").SelectedAppearance.BackColor = clrGreen
                    rowGrid.Cells("Status2").SelectedAppearance.ForeColor = clrBlack
                ElseIf shoStatus = 3 Then
                    rowGrid.Cells("Status2").Appearance.BackColor = clrOrange
                    rowGrid.Cells("Status2").ActiveAppearance.BackColor = clrOrange
                    rowGrid.Cells("Status2").SelectedAppearance.BackColor = clrOrange
                    rowGrid.Cells("Status2").SelectedAppearance.ForeColor = clrBlack
                Else
                    rowGrid.Cells("Status2").Appearance.BackColor = Nothing
                    rowGrid.Cells("Status2").ActiveAppearance.BackColor = Nothing
                    rowGrid.Cells("Status2").SelectedAppearance.BackColor = Nothing
                    rowGrid.Cells("Status2").SelectedAppearance.ForeColor = Nothing
                End If
            End If
        Catch
        End Try
    End Sub

End Class
