' Shows the programs of a nesting result, held by the owning frmNstCfg form, in a read-only
' multi-band grid and, when confirmed, registers each program in the database and copies its file
' into the job directory. Load builds the toolbar and applies a saved or coded grid layout bound
' to a clsDsNstPrg dataset. It then sets column captions and the status strip, and DataLoad fills
' that dataset from the owner's order-part, sheet and program collections plus extra XP, XO and XS
' columns taken from the owner's configuration dataset. Tool clicks, context menus and the OK
' button all lead to a few actions: export, clipboard copy, layout reset or save, and NstPrgAdd.
' The band under the last mouse-up is kept in _BandIndex for the property tools, and the dataset
' lives from Load until FormClosing disposes it.
Imports MelneNor
Imports EvteVik
Imports JalleLia
Imports BrariTro
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Infragistics.Win.UltraWinGrid

Public Class dlgNstCfgPrg

#Region "Declarations"
    ''' <summary>
    ''' Holds the event helper built around UltraToolbarsManager1 at the end of UltraTbsMngInit;
    ''' keeping it in a field keeps that object reachable for the life of the form.
    ''' </summary>
    Dim _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' Dataset bound to UltraGrid1 under the "Nst" data member. It is created in Load before
    ''' UltraGridInit binds to it, refilled by DataLoad, written out by the XML export and disposed
    ''' in FormClosing.
    ''' </summary>
    Dim _objDs As clsDsNstPrg = Nothing

    ''' <summary>
    ''' Upper-cased machine name set in Load; it is the first key part when DataLoad looks up rows
    ''' in the owner's NestCfgOrd and NestCfgSheet tables.
    ''' </summary>
    Dim _WsId As String = ""
    ''' <summary>
    ''' Upper-cased user name set in Load; it is the second key part in the same configuration
    ''' lookups as _WsId.
    ''' </summary>
    Dim _UserId As String = ""

    ''' <summary>
    ''' Filled in Load from the application setting NstSelFlagCfgSht, with 0 when the setting is
    ''' absent.
    ''' </summary>
    Private _NstSelFlagCfgSht As Integer = 0
    Private _intShtCount As Integer = 1
    Private _NstMaterial As String = ""
    Private _NstMaterialthickness As Double = 0
    ''' <summary>
    ''' Layout file name handed to DefaultLayoutLoad and DefaultLayoutSave by ResetLayoutUg2 and
    ''' SaveLayoutUg.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstCfgPrg"
    ''' <summary>
    ''' Layout key passed together with _UgFilenameT to the same two layout helpers.
    ''' </summary>
    Private _UgKeyT As String = "Standard"

    ''' <summary>
    ''' Index of the grid band under the last mouse-up. It is 0 when the click was not inside a
    ''' band, and ToolClick hands it to the column and grid property dialogs.
    ''' </summary>
    Private _BandIndex As Integer = 0

    ''' <summary>
    ''' While True, DataRefresh leaves TimerUpdate stopped instead of restarting it.
    ''' </summary>
    Private _InAction As Boolean = False

    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal value As Boolean)
            _InAction = value
        End Set
    End Property
#End Region

#Region "Form"

#Region "Closing"
    ''' <summary>
    ''' Runs as the dialog closes. It saves the form layout and, unless the global layout-removal
    ''' flag is set and only when layout saving is on, writes the toolbar and grid layouts to
    ''' per-user XML files. Those file names match the ones UltraTbsMngInit and UltraGridInit read
    ''' back on the next Load. The dataset is disposed last. An error is only shown as a message and
    ''' does not cancel the close.
    ''' </summary>
    Private Sub dlgNstCfgPrg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            'Save Form Layout
            Dim myForm As System.Windows.Forms.Form = Me
            ' Stores the form's own window layout through the shared helper, using the user
            ' settings store StU.
            MelneNor.MyForm.LayoutSave(myForm, StU, LayoutSave)

            If bolLayoutRemove = False Then
                If LayoutSave Then
                    Dim sFilename As String

                    'Save Ultratoolbar Layout
                    sFilename = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(sFilename, True)

                    'Save UltraGrid Layout
                    sFilename = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(sFilename)

                    ' The filter row height is kept in a separate user setting because
                    ' UltraGridInit applies it again after loading the XML, and only when the
                    ' stored value is greater than 0.
                    StU(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End If

            'Dispose of custom objects.
            If _objDs IsNot Nothing Then _objDs.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Load"
    ''' <summary>
    ''' Order matters here. The dataset must exist before UltraGridInit binds the grid to it, the
    ''' bands created by that binding must exist before UltraGridColInit walks them, and the status
    ''' strip items must be created before anything looks them up by name. DataLoad runs last, after
    ''' Me.Update has painted the form. Any exception stops the rest of the sequence and is shown as
    ''' a message.
    ''' </summary>
    Private Sub dlgNstCfgPrg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = Rm.GetIcon("ToolNstPrgAdd")
            Me.Text = Rm.GetString(Me.Name & "_Text", "Programme hinzufügen")

            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            ' Both ids are upper-cased before DataLoad combines them with the row values into the
            ' keys for Rows.Find and the Select filter on the owner's configuration tables.
            _WsId = Environment.MachineName.ToUpper
            _UserId = EvteVik.Username.ToUpper

            Dim myForm As System.Windows.Forms.Form = Me
            MelneNor.MyForm.LayoutLoad(myForm, StU)

            'Initialize custom objects.
            With TimerUpdate
                .Stop()
                ' The interval comes from the application setting DataTimerUpdateInterval, 500 ms
                ' by default. Zero or negative values are raised to 1 because a Windows Forms
                ' Timer rejects an Interval below 1.
                Dim intTimerInterval As Integer = CType(StA("DataTimerUpdateInterval", 500), Integer)
                If intTimerInterval <= 0 Then intTimerInterval = 1
                .Interval = intTimerInterval
            End With


            ' Created here rather than at the field declaration, so each time the dialog loads it
            ' starts with a fresh dataset.
            _objDs = New Camman.clsDsNstPrg
            _objDs.Localize()

            'Initialize ultratoolbarmanager
            UltraTbsMngInit()

            'Initialize UltraGrid
            If Not UltraGridInit() Then
                ' UltraGridInit returns False when no saved grid XML exists (it has then already
                ' applied the coded defaults) or when it failed. In that case the standard layout
                ' is loaded through ResetLayoutUg2 without showing its dialog.
                ResetLayoutUg2(False)
            End If

            'Initialize UltraGrid Columns
            UltraGridColInit()

            'Initialize Status Strip
            StatusStripInit()

            ' The setting is read with 0 as its default value.
            _NstSelFlagCfgSht = StA("NstSelFlagCfgSht", 0)

            Me.Update()
            ' Fills the dataset only after the grid is bound and the captions are set, so the grid
            ' shows the rows with the final column setup.
            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Init"

#Region "Init UItraToolbar Manager"
    ''' <summary>
    ''' Declares every toolbar tool and popup menu in a dictionary keyed by tool key. It derives a
    ''' right-docked bar from the keys that start with "Tool" and adds the ribbon tabs from
    ''' UltraTbsMngInitRibbon. It then hands all of this to UTbsMng.Init together with the saved
    ''' toolbar XML path and the tools that are not shared. Localization, customization and the
    ''' restore point come after Init because they act on the tools Init created.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            '############################### A: BarTools ###############################

            '================================= Tool Types =================================
            'ButtonTool,
            'LabelTool,
            'ComboBoxTool,
            'PopupGalleryTool,
            'PopupMenuTool,
            'MenuTool,
            'ControlContainerTool,
            'ListTool,
            'StateButtonTool,
            'PopupColorPickerTool,
            'OptionSetTool,
            'TextBoxTool,
            'SystemMenuTool,
            'StaticTextTool,
            'ProgressBarTool,
            'MonthCalendarTool,
            'DateTimeEditorTool,
            'NumericEditorTool,
            'NumericUpDownEditorTool,
            'LabelEditorTool,
            'CurrencyEditorTool,
            'PercentEditorTool,
            'CheckEditorTool,
            'EditTextEditorTool,
            'DropDownListTool,
            'DropDownCalendarTool,
            'TimeZoneEditorTool,
            'HyperlinkEditorTool,
            'CustomTool,
            'SeparatorTool,
            'UltraRecentFileListTool,
            'UltraMdiWindowListTool

            '================================ Display Styles ==============================
            'DisplayStyle - Determines the DisplayStyle of the button based on the following enumeration:
            'TextOnlyAlways	Display button as text only.
            'TextOnlyOnToolbars	Display button as text only. As a button only appears ona toolbar (not a menu) this is effectively the same as TextOnlyAlways.
            'ImageOnlyOnMenus	Display button a image only. As a button never appears as an image only button on a menu, this setting is effectively the same as ImageOnlyNever.
            'ImageAndTextOnlyOnMenus	Display button as image and text. However, as a button only ever appears as text only on a menu this property is effectively the same as TextOnlyAlways.
            'ImageOnlyNever	Display button as text only, unless there is no text or the text property is blank, in which case the tool will display the image only.
            'ImageAndTextOnlyOnToolbars	Display button as image and text. However, as a button can only appear as text only on a menu this property is effectively the same as TextOnlyAlways

            '================================ Share Instance ==============================
            'SharedProps Property
            'Returns or sets the SharedProps that contains the shared properties of a tool.

            'SharedPropsInternal Property
            'Returns or sets the internal SharedProps contains shared properties of a tool, but cannot be accessed from outside the containing assembly. [Visual Basic Only]


            Dim toolDefs = New Dictionary(Of String, cUT)

            ' ToolCustomize also responds to F4; ToolClick opens the toolbar customizer for it.
            toolDefs.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.F4, False))
            toolDefs.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))
            toolDefs.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))

            toolDefs.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))
            toolDefs.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))

            toolDefs.Add("ToolNstPrgAdd", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))

            toolDefs.Add("ToolNstPrgExportCsv", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))
            toolDefs.Add("ToolNstPrgExportXml", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))
            toolDefs.Add("ToolNstPrgExportHtml", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))

            ' F5 reaches ToolClick as ToolRowsRefresh, which reruns DataLoad from the owner's
            ' collections.
            toolDefs.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.F5))

            toolDefs.Add("ToolClipboardCopy", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways))

            ' The export popup names its items by key, so each key listed here is one of the tools
            ' added above.
            toolDefs.Add("MenuPopupExport", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndTextOnlyOnToolbars, Shortcut.None, False, New List(Of cUTP)({
                              New cUTP("ToolNstPrgExportCsv", Infragistics.Win.DefaultableBoolean.Default),
                              New cUTP("ToolNstPrgExportXml", Infragistics.Win.DefaultableBoolean.Default),
                              New cUTP("ToolNstPrgExportHtml", Infragistics.Win.DefaultableBoolean.Default),
                              New cUTP("ToolClipboardCopy", Infragistics.Win.DefaultableBoolean.True)
                              })))

            ' MenuPopupRows is shown by UltraGrid1_MouseUp on a right-click on a row selector, and
            ' only when the active row is in the top band.
            toolDefs.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP)({
                              New cUTP("ToolNstPrgAdd", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("MenuPopupExport", Infragistics.Win.DefaultableBoolean.True)
                              })))

            ' MenuPopupColumn is shown by UltraGrid1_MouseUp on a right-click on a column header
            ' text.
            toolDefs.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP)({
                              New cUTP("ToolNstPrgAdd", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("MenuPopupExport", Infragistics.Win.DefaultableBoolean.True)
                              })))

            ' MenuPopupProperty is shown on a right-click on the row selector header or on the
            ' grid corner, and is the only menu that offers the layout and customize tools.
            toolDefs.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP)({
                              New cUTP("ToolNstPrgAdd", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("MenuPopupExport", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default),
                              New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default),
                              New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True),
                              New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True)
                              })))

            '###################################### B: BarDockings ####################################
            Dim dockDefs = New Dictionary(Of String, cUB)
            ' The docked bar gets one entry per key beginning with "Tool". For example,
            ' ToolCustomize and ToolClipboardCopy are included, while MenuPopupExport and the
            ' other Menu keys are left out.
            Dim lUtp = New List(Of cUTP)
            For Each kvp In toolDefs
                If kvp.Key.StartsWith("Tool") Then
                    lUtp.Add(New cUTP(kvp.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next
            ' The bar is docked on the right side and receives the filtered list built just above.
            dockDefs.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, lUtp))

            '############################# C: Ribbon ###################################
            Dim ribbonG = UltraTbsMngInitRibbon()
            ' ToolNstPrgAdd is the only key listed here; the list is passed to UTbsMng.Init as the
            ' tools that are not shared.
            Dim notShared As New List(Of String)({
                                                     "ToolNstPrgAdd"
                                                 })

            ' The same path FormClosing writes to, so toolbar changes the user saved are picked up
            ' here.
            Dim FileJobbarsXml As String = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            UTbsMng.Init(UltraToolbarsManager1, toolDefs, dockDefs, ribbonG, FileJobbarsXml, notShared)

            'Localize toolbars
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

            ' Customizing is switched on after Init and Localize, so the user customizes the final
            ' localized toolbar.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True

            ' The restore point is taken after localization and customization settings, so it
            ' records the fully configured toolbar state.
            UltraToolbarsManager1.CreateRestorePoint()

            '############################################## Toolbar instance #############################################
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Init UItraToolbar Manager Ribbon"
    ''' <summary>
    ''' Returns three ribbon tabs keyed by tab key. Each tab holds a dictionary of groups keyed by
    ''' group key, and each group lists tools by the same keys used in UltraTbsMngInit. Tool groups
    ''' edit and clipboard, layout groups properties, reset, save and customize, and extras groups
    ''' the three export formats.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)


        Dim ribbonDefs = New Dictionary(Of String, cURT)

        Dim ribbonDefsTab = New Dictionary(Of String, cURTG)
        ' The edit group holds the refresh and add tools, so both actions are reachable from the
        ' ribbon as well as from the context menus.
        ribbonDefsTab.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)({
                                                                 New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False),
                                                                 New cUTP("ToolNstPrgAdd", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))
        ribbonDefsTab.Add("RibbonTabTool_Clipboard", New cURTG(False, New List(Of cUTP)({
                                                                 New cUTP("ToolClipboardCopy", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))

        ' Tab key RibbonTabTool collects the edit and clipboard groups built above.
        ribbonDefs.Add("RibbonTabTool", New cURT(False, ribbonDefsTab))


        Dim ribbonDefsTab2 = New Dictionary(Of String, cURTG)
        ' Properties for columns and for the grid, both of which ToolClick applies to the band
        ' stored in _BandIndex.
        ribbonDefsTab2.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP)({
                                                                   New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False),
                                                                   New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))

        ribbonDefsTab2.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP)({
                                                                   New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))

        ribbonDefsTab2.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP)({
                                                                   New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))

        ribbonDefsTab2.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({
                                                                   New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))

        ' Tab key RibbonTabLayout collects the four layout groups.
        ribbonDefs.Add("RibbonTabLayout", New cURT(False, ribbonDefsTab2))



        Dim ribbonDefsTab4 = New Dictionary(Of String, cURTG)
        ' The report group holds the three export tools, which all run NstPrgExport with a
        ' different extension.
        ribbonDefsTab4.Add("RibbonTabExtras_Report", New cURTG(False, New List(Of cUTP)({
                                                                   New cUTP("ToolNstPrgExportCsv", Infragistics.Win.DefaultableBoolean.False),
                                                                   New cUTP("ToolNstPrgExportXml", Infragistics.Win.DefaultableBoolean.False),
                                                                   New cUTP("ToolNstPrgExportHtml", Infragistics.Win.DefaultableBoolean.False)
                                                                                })))

        ' Tab key RibbonTabExtras holds only the report group.
        ribbonDefs.Add("RibbonTabExtras", New cURT(False, ribbonDefsTab4))


        Return ribbonDefs
    End Function
#End Region

#Region "Init Ultragrid Layout"
#Region "Load"
    ''' <summary>
    ''' Returns True only when a saved grid XML exists and was applied. When none exists it applies
    ''' the coded layout through UltraGridInit2 and returns False. On an exception it shows the
    ''' message and also returns False, so Load then falls back to the standard layout.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            ' The file name matches the one FormClosing saves: "<form name>_UltraGrid1.xml" in the
            ' user's document folder.
            Dim FileGridXml As String = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))

            '################ Layout Load (.xml) ################
            If File.Exists(FileGridXml) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The grid is bound to the dataset before the saved layout is loaded, so the
                    ' layout is applied to the grid that already has its data source.
                    .SetDataBinding(_objDs, "Nst")
                    .DisplayLayout.LoadFromXml(FileGridXml)

                    Dim intRowHeight As Integer = StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    ' A stored height of 0 (the default when nothing was saved) leaves the height
                    ' from the XML unchanged.
                    If intRowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = intRowHeight

                    ' These settings come after LoadFromXml, so they override whatever the saved
                    ' file contains and the grid stays read-only (no add, delete or update),
                    ' whatever layout was saved.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                    DefaultRowAppearanceGeneral(UltraGrid1, StA)

                    UseFixedHeaders(UltraGrid1)

                    ' Multi-cell operations are limited to copying, in line with the read-only
                    ' settings above.
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy

                    .DisplayLayout.Override.SelectedAppearancesEnabled = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.ActiveAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False
                End With
                Return True

                '################ No Layout Load ################
            Else
                UltraGridInit2()
                Return False

            End If


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the coded default layout: a vertical multi-band view with the same read-only rules, a
    ''' colour per band and hidden key and path columns. The band keys are the relation names of
    ''' clsDsNstPrg, and every column named here must exist in the matching table. A missing band or
    ''' column throws, the catch shows the message, and the bands after it stay unstyled.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                ' Multi-band view is what lets the relation bands appear as nested children of the
                ' "Nst" row.
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.MultiBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy

                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Extended

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False

                ' Rows are created as they are needed rather than all at once when the grid is
                ' bound.
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                'Ultragrid Appearance
                DefaultRowAppearance(UltraGrid1, StA)

                ' Clears the alternate row appearance after DefaultRowAppearance, so rows in a
                ' band share one colour instead of alternating.
                .DisplayLayout.Override.ResetRowAlternateAppearance()

                'Selected Line Appearance
                .DisplayLayout.Override.SelectedAppearancesEnabled = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.ActiveAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False

                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None

                'Vertical Scroll Division
                .DisplayLayout.MaxColScrollRegions = 1
                ' One column and one row scroll region means the user cannot split the grid.
                .DisplayLayout.MaxRowScrollRegions = 1

                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                .DisplayLayout.UseFixedHeaders = True
                ' Binding happens after the overrides are set and before the band blocks below,
                ' because those blocks look up the bands that the binding creates.
                .SetDataBinding(_objDs, "Nst")


                UseFixedHeaders(UltraGrid1)

                ' The top band is the single nesting row DataLoad adds, shown in the system
                ' control colour.
                With .DisplayLayout.Bands("Nst")
                    .Override.HeaderAppearance.BackColor = System.Drawing.SystemColors.Control
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = System.Drawing.SystemColors.Control
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black
                End With

                'Band Auftragsteile
                With .DisplayLayout.Bands("FK_NstOrdPrt_Nst")
                    .HeaderVisible = True
                    .Header.Caption = Rm.GetString("Nst_" & .Key & "_Caption", "Auftragsteile")
                    .Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Header.Appearance.BackColor = ColorOrd

                    .Override.HeaderAppearance.BackColor = ColorOrd
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = ColorOrd
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black

                    ' Id and Path stay in the data, for example for the XML export, but are hidden
                    ' in the grid.
                    .Columns("Id").Hidden = True
                    .Columns("Path").Hidden = True
                    ' The set, actual and difference quantities are right-aligned like numbers.
                    ' ValDiff is the column coloured in UltraGrid1_InitializeRow.
                    .Columns("ValSet").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    .Columns("ValActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    .Columns("ValDiff").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                End With

                'Band Bleche
                With .DisplayLayout.Bands("FK_NstSht_Nst")
                    .HeaderVisible = True
                    .Header.Caption = Rm.GetString("Nst_" & .Key & "_Caption", "Bleche")
                    .Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Header.Appearance.BackColor = ColorSht

                    .Override.HeaderAppearance.BackColor = ColorSht
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = ColorSht
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black

                    .Columns("Id").Hidden = True
                    .Columns("Path").Hidden = True
                    .Columns("ValSet").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    .Columns("ValActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    .Columns("ValDiff").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                End With

                'Band Programme
                With .DisplayLayout.Bands("FK_NstPrg_Nst")
                    .HeaderVisible = True
                    .Header.Caption = Rm.GetString("Nst_" & .Key & "_Caption", "Programme")
                    .Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Header.Appearance.BackColor = ColorPrg

                    .Override.HeaderAppearance.BackColor = ColorPrg
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = ColorPrg
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black

                    .Columns("Id").Hidden = True
                    .Columns("Path").Hidden = True
                    .Columns("ValActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    .Columns("Utilisation").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    ' The percent style changes only how Utilisation is displayed; the value
                    ' written by DataLoad stays as it is.
                    .Columns("Utilisation").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Percent
                End With

                'Band PrgPrts
                With .DisplayLayout.Bands("FK_NstPrgPrts_NstPrg")
                    .Override.HeaderAppearance.BackColor = ColorPrt
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = ColorPrt
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black
                    .Columns("Prg").Hidden = True
                    .Columns("Path").Hidden = True
                    .Columns("ValActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                End With

                'Band Pr_Pa_Or
                With .DisplayLayout.Bands("FK_NstPrgOrdPrts_NstPrgPrts")
                    .Override.HeaderAppearance.BackColor = ColorOrd
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = ColorOrd
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black
                    .Columns("Prg").Hidden = True
                    .Columns("Prt").Hidden = True
                    .Columns("Path").Hidden = True
                    .Columns("ValActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                End With

                'Band Pr_Pa_Add
                With .DisplayLayout.Bands("FK_NstPrgAddPrts_NstPrgPrts")
                    .Override.HeaderAppearance.BackColor = ColorPrt
                    .Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                    .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                    .Override.RowAppearance.BackColor = ColorPrt
                    .Override.RowAppearance.ForeColor = System.Drawing.Color.Black
                    .Columns("Prg").Hidden = True
                    .Columns("Path").Hidden = True
                    .Columns("ValActual").CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                End With

            End With


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#End Region

#Region "DataLoad"
    ''' <summary>
    ''' Rebuilds the whole dataset from the owner form. It adds one "Nst" row for the owner's file
    ''' name, then one row per order part, sheet and program, with parts and matching order parts
    ''' nested under each program. Child rows carry their parent key as first value, which is what
    ''' ties them to their bands through the relations. Afterwards, matching rows of the owner's
    ''' configuration dataset fill the extra XP, XO and XS columns, and the first row is expanded.
    ''' </summary>
    Public Sub DataLoad()
        Try
            ' Clears all tables first, so a refresh through ToolRowsRefresh never adds duplicate
            ' rows.
            _objDs.Clear()

            ' If the owner is not a frmNstCfg the cast or the next line throws, and the catch only
            ' shows the message, leaving the dataset empty.
            Dim myOwner = CType(Me.Owner, Camman.frmNstCfg)
            Dim sFilename As String = myOwner.NstCfg.Filename

            'Nesting
            With _objDs.Tables("Nst")
                ' Values are added by position, so the order of the values in each array must
                ' match the column order of the table in clsDsNstPrg.
                .Rows.Add(New Object() {sFilename})
                .AcceptChanges()
            End With

            'Auftragsteile
            For Each kvp As KeyValuePair(Of String, clsNstPrt) In myOwner.CNstOrdPrt
                ' ValDiff is computed here as actual minus set. For example, set 10 and actual 12
                ' give 2, which InitializeRow paints light blue, while set 10 and actual 8 give
                ' -2, painted coral.
                _objDs.Tables("NstOrdPrt").Rows.Add(New Object() {sFilename, kvp.Value.Ord, kvp.Value.Prt, kvp.Value.Asm, kvp.Value.ValSet, kvp.Value.ValActual, kvp.Value.ValActual - kvp.Value.ValSet, kvp.Value.Path})
            Next
            ' Each AcceptChanges marks the new rows as unchanged, so the dataset holds no pending
            ' additions.
            _objDs.AcceptChanges()

            'Bleche
            For Each kvp As KeyValuePair(Of String, clsNstSht) In myOwner.CNstSht
                ' Sheet rows get the same actual-minus-set difference as the order parts.
                _objDs.Tables("NstSht").Rows.Add(New Object() {sFilename, kvp.Value.key, kvp.Value.ValSet, kvp.Value.ValActual, kvp.Value.ValActual - kvp.Value.ValSet, kvp.Value.Path})
            Next
            _objDs.AcceptChanges()

            'Programme
            For Each kvp As KeyValuePair(Of String, clsNstPrg) In myOwner.CNstPrg
                ' The program's Sheet value sits in this row, and the configuration lookup further
                ' down finds the sheet data through it.
                _objDs.Tables("NstPrg").Rows.Add(New Object() {sFilename, kvp.Value.key, kvp.Value.ValActual, kvp.Value.Sheet, kvp.Value.Utilisation, kvp.Value.Path})

                For Each kvpPart As KeyValuePair(Of String, clsNstPrt) In kvp.Value.PrgPrts
                    ' The third value is display text rather than a number. A program run 3 times
                    ' with a part count of 4 and a part ValSet of 12 gives "3 x 4 = 12", with 12
                    ' taken as stored and not recomputed.
                    _objDs.Tables("NstPrgPrts").Rows.Add(New Object() {kvp.Value.key, kvpPart.Value.Prt, kvp.Value.ValActual & " x " & kvpPart.Value.ValCount & " = " & kvpPart.Value.ValSet, kvpPart.Value.Path})

                    ' Every order part of the program is checked against every program part. Only
                    ' those whose part name matches, ignoring case, become rows, so an order part
                    ' with no matching program part does not appear.
                    For Each kvpOrd As KeyValuePair(Of String, clsNstPrt) In kvp.Value.OrdPrts
                        If kvpPart.Value.Prt.ToLower = kvpOrd.Value.Prt.ToLower Then
                            _objDs.Tables("NstPrgOrdPrts").Rows.Add(New Object() {kvp.Value.key, kvpOrd.Value.Ord, kvpOrd.Value.Prt, kvpOrd.Value.Asm, kvpOrd.Value.ValActual, kvpOrd.Value.Path})
                        End If
                    Next
                Next
            Next
            _objDs.AcceptChanges()

            'Zusatzspalten aus der Nesting-Konfiguration übernehmen
            Dim objDsCfg As clsDsNstCfg = myOwner.ObjDs
            Dim dr As DataRow = Nothing
            Dim dc As DataColumn = Nothing
            Dim drCfg As DataRow = Nothing
            Dim sColumn As String = Nothing

            ' Looks up the configuration row by workstation, user, order, part and assembly, so
            ' NestCfgOrd's primary key must have these five parts in this order. A column
            ' "XPWeight" receives the configuration column "Weight" (prefix removed), while "XO"
            ' columns are copied under their full name. A configuration table lacking one of those
            ' columns throws.
            For Each dr In _objDs.Tables("NstOrdPrt").Rows
                drCfg = objDsCfg.Tables("NestCfgOrd").Rows.Find(New Object() {_WsId, _UserId, dr("Ord"), dr("Prt"), dr("Asm")})
                If drCfg IsNot Nothing Then
                    For Each dc In dr.Table.Columns
                        If dc.ColumnName.StartsWith("XP") Then
                            sColumn = dc.ColumnName.Substring(2)
                            dr(dc) = drCfg(sColumn)
                        ElseIf dc.ColumnName.StartsWith("XO") Then
                            sColumn = dc.ColumnName
                            dr(dc) = drCfg(sColumn)
                        End If
                    Next
                End If
            Next

            ' Sheets are looked up by workstation, user and the row's Sht value. Only XS columns
            ' are filled, with the prefix removed from the name.
            For Each dr In _objDs.Tables("NstSht").Rows
                drCfg = objDsCfg.Tables("NestCfgSheet").Rows.Find(New Object() {_WsId, _UserId, dr("Sht")})
                If drCfg IsNot Nothing Then
                    For Each dc In dr.Table.Columns
                        If dc.ColumnName.StartsWith("XS") Then
                            sColumn = dc.ColumnName.Substring(2)
                            dr(dc) = drCfg(sColumn)
                        End If
                    Next
                End If
            Next

            ' Program rows use the same sheet lookup through their own Sht column, so each program
            ' shows the configuration data of its sheet.
            For Each dr In _objDs.Tables("NstPrg").Rows
                drCfg = objDsCfg.Tables("NestCfgSheet").Rows.Find(New Object() {_WsId, _UserId, dr("Sht")})
                If drCfg IsNot Nothing Then
                    For Each dc In dr.Table.Columns
                        If dc.ColumnName.StartsWith("XS") Then
                            sColumn = dc.ColumnName.Substring(2)
                            dr(dc) = drCfg(sColumn)
                        End If
                    Next
                End If
            Next

            ' Program parts carry no order or assembly, so instead of Rows.Find a filter on
            ' workstation, user and part file name is used. Single quotes are doubled so a name
            ' like O'Brien does not break the filter expression.
            For Each dr In _objDs.Tables("NstPrgPrts").Rows
                For Each drCfg In objDsCfg.Tables("NestCfgOrd").Select(String.Format("CfgOrdWsId='{0}' AND CfgOrdUserId='{1}' AND CfgOrdPrtFilename='{2}'", _WsId.Replace("'", "''"), _UserId.Replace("'", "''"), dr("Prt").ToString.Replace("'", "''")))
                    For Each dc In dr.Table.Columns
                        If dc.ColumnName.StartsWith("XP") Then
                            sColumn = dc.ColumnName.Substring(2)
                            dr(dc) = drCfg(sColumn)
                        End If
                    Next
                    ' Only the first matching configuration row is used; other orders for the same
                    ' part are ignored.
                    Exit For
                Next
            Next

            ' Same five-part lookup as for the order parts, applied to the order parts nested
            ' under program parts.
            For Each dr In _objDs.Tables("NstPrgOrdPrts").Rows
                drCfg = objDsCfg.Tables("NestCfgOrd").Rows.Find(New Object() {_WsId, _UserId, dr("Ord"), dr("Prt"), dr("Asm")})
                If drCfg IsNot Nothing Then
                    For Each dc In dr.Table.Columns
                        If dc.ColumnName.StartsWith("XP") Then
                            sColumn = dc.ColumnName.Substring(2)
                            dr(dc) = drCfg(sColumn)
                        ElseIf dc.ColumnName.StartsWith("XO") Then
                            sColumn = dc.ColumnName
                            dr(dc) = drCfg(sColumn)
                        End If
                    Next
                End If
            Next

            ' Marks the copied extra values as unchanged as well.
            _objDs.AcceptChanges()

            ' Expands the nesting row so its child bands are visible right away; the guard only
            ' matters if the grid has no rows.
            If UltraGrid1.Rows.Count > 0 Then UltraGrid1.Rows(0).Expanded = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Init Layout of Columns"
    ''' <summary>
    ''' Captions the extra columns. For each layout column definition in clsGlobal.DsLayCols and
    ''' each grid band, a column named prefix plus Key gets the caption "&lt;table
    ''' text&gt;.&lt;Caption&gt;", and SetColMaskInput always applies its input mask. For example,
    ''' Key "Weight" with caption "Gewicht" turns XPWeight into "Teil.Gewicht" with the default
    ''' resource texts.
    ''' </summary>
    Private Sub UltraGridColInit()
        Try
            ' The three caption prefixes are resource strings with German fallbacks, one for each
            ' source of extra columns.
            Dim sTextTbl_Prt = Rm.GetString("enumCamDataType_Prt", "Teil")
            Dim sTextTbl_Ord = Rm.GetString("enumCamDataType_Ord", "Auftrag")
            Dim sTextTbl_Sht = Rm.GetString("enumCamDataType_Sht", "Blech")

            With UltraGrid1

                'Set LayoutLine Settings
                For Each drLayoutCol As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows

                    For Each objBand As UltraGridBand In .DisplayLayout.Bands
                        'Initialisierung der Teiletabelle-----------------------------------------------------
                        If objBand.Columns.Exists("XP" & drLayoutCol("Key")) Then
                            Dim col As UltraGridColumn = objBand.Columns("XP" & drLayoutCol("Key"))
                            ' The caption is only replaced while it still begins with the raw
                            ' prefix, so a caption already set, for example by a loaded layout, is
                            ' kept. It is written to the DataColumn of the relation's child table
                            ' that the band is bound to.
                            If col.Header.Caption.StartsWith("XP") Then
                                _objDs.Relations(objBand.Key).ChildTable.Columns(col.Key).Caption = sTextTbl_Prt & "." & drLayoutCol("Caption")
                            End If
                            SetColMaskInput(drLayoutCol, col)
                        End If

                        'Initialisierung der Auftragstabelle--------------------------------------------------
                        If objBand.Columns.Exists("XO" & drLayoutCol("Key")) Then
                            ' Order columns use the order text as caption prefix.
                            Dim col As UltraGridColumn = objBand.Columns("XO" & drLayoutCol("Key"))
                            If col.Header.Caption.StartsWith("XO") Then
                                _objDs.Relations(objBand.Key).ChildTable.Columns(col.Key).Caption = sTextTbl_Ord & "." & drLayoutCol("Caption")
                            End If
                            SetColMaskInput(drLayoutCol, col)
                        End If

                        'Initialisierung der Blechtabelle-----------------------------------------------------
                        If objBand.Columns.Exists("XS" & drLayoutCol("Key")) Then
                            ' Sheet columns use the sheet text as caption prefix.
                            Dim col As UltraGridColumn = objBand.Columns("XS" & drLayoutCol("Key"))
                            If col.Header.Caption.StartsWith("XS") Then
                                _objDs.Relations(objBand.Key).ChildTable.Columns(col.Key).Caption = sTextTbl_Sht & "." & drLayoutCol("Caption")
                            End If
                            SetColMaskInput(drLayoutCol, col)
                        End If

                    Next
                Next

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Clear"
    Public Sub Clear()
    End Sub
#End Region

#Region "Save"
    Public Sub SaveLayout()
        Try
            If bolLayoutRemove = False Then
                If LayoutSave Then
                    Dim sFilename As String

                    'Save Ultradockmanger Layout
                    sFilename = EvteVik.PathCombine(EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid1"

#Region "AfterSelectChange"
    ''' <summary>
    ''' Lets the shared helper adjust the active row colours after every selection change, using the
    ''' application settings StA.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ChangeActiveRowAppearance(sender, StA)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "InitializeRow"
    ''' <summary>
    ''' Colours the ValDiff cell of rows in bands 1 and 2: light blue when above 0, coral when below
    ''' 0, and reset otherwise. Rows are initialized again when their data changes, so the reset
    ''' branch removes a colour left over from an earlier value. Normal, active and selected
    ''' appearances are all set, so the colour stays visible when the row is active or selected.
    ''' Both branches do the same thing; other bands are left alone.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal eventSender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            Dim ColorCol1 As Color = Color.LightSkyBlue
            Dim colorCol2 As Color = Color.Coral
            With e.Row

                ' Bands 1 and 2 are expected to carry a ValDiff column; a row in such a band
                ' without it would throw and show a message.
                If .Band.Index = 1 Then
                    If .Cells("ValDiff").Value > 0 Then
                        .Cells("ValDiff").Appearance.BackColor = ColorCol1
                        .Cells("ValDiff").ActiveAppearance.BackColor = ColorCol1
                        .Cells("ValDiff").SelectedAppearance.BackColor = ColorCol1
                    ElseIf .Cells("ValDiff").Value < 0 Then
                        .Cells("ValDiff").Appearance.BackColor = colorCol2
                        .Cells("ValDiff").ActiveAppearance.BackColor = colorCol2
                        .Cells("ValDiff").SelectedAppearance.BackColor = colorCol2
                    Else
                        .Cells("ValDiff").Appearance.ResetBackColor()
                        .Cells("ValDiff").ActiveAppearance.ResetBackColor()
                        .Cells("ValDiff").SelectedAppearance.ResetBackColor()
                    End If
                ElseIf .Band.Index = 2 Then
                    If .Cells("ValDiff").Value > 0 Then
                        .Cells("ValDiff").Appearance.BackColor = ColorCol1
                        .Cells("ValDiff").ActiveAppearance.BackColor = ColorCol1
                        .Cells("ValDiff").SelectedAppearance.BackColor = ColorCol1
                    ElseIf .Cells("ValDiff").Value < 0 Then
                        .Cells("ValDiff").Appearance.BackColor = colorCol2
                        .Cells("ValDiff").ActiveAppearance.BackColor = colorCol2
                        .Cells("ValDiff").SelectedAppearance.BackColor = colorCol2
                    Else
                        .Cells("ValDiff").Appearance.ResetBackColor()
                        .Cells("ValDiff").ActiveAppearance.ResetBackColor()
                        .Cells("ValDiff").SelectedAppearance.ResetBackColor()
                    End If
                End If


            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "KeyUp"
    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try

            ' Ctrl+A selects all through the shared SelectAll helper, and F3 toggles or focuses
            ' the filter row through FilterRowF3.
            If e.Control And e.KeyCode = Keys.A Then
                SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.F3 Then
                FilterRowF3(UltraGrid1)
            End If


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "MouseUp"
    ''' <summary>
    ''' Finds the UI element the mouse last entered and records the band under it in _BandIndex. It
    ''' leaves edit mode when the click was not on a cell. Then, on a right-click only, it opens the
    ''' context menu that matches the element type, and it opens none while a data cell is being
    ''' edited.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim objUg As UltraGrid = sender
            Dim objUEl As Infragistics.Win.UIElement = objUg.DisplayLayout.UIElement.LastElementEntered

            If objUEl Is Nothing Then Exit Sub

            ' Both band and column header come from the clicked element's context; either is
            ' Nothing when the click was outside such an element.
            Dim objUb As UltraGridBand = objUEl.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridBand))
            Dim objCh As Infragistics.Win.UltraWinGrid.ColumnHeader = objUEl.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))

            If objUb IsNot Nothing Then
                _BandIndex = objUb.Index
            Else
                _BandIndex = 0
            End If

            'Select row if not already selected
            Dim objUc As UltraGridCell = objUEl.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell))
            If objUc Is Nothing Then
                ' A click outside any cell leaves edit mode, so the next menu action does not work
                ' on a half-edited cell.
                objUg.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            If Not IsNothing(objUg.ActiveCell) AndAlso objUg.ActiveCell.IsDataCell AndAlso objUg.ActiveCell.IsInEditMode Then
                'Do nothing
            Else
                ' The row selector header and the grid corner both lead to the property menu.
                If TypeOf objUEl Is RowSelectorHeaderUIElement Or TypeOf objUEl Is RowColRegionIntersectionUIElement Then
                    'Clicked on Headerrow
                    '========================================== Contextmenu rechte Maustaste "Eigenschaften" (Zeile 0) ===========================================
                    If e.Button = Windows.Forms.MouseButtons.Right Then UltraToolbarsManager1.ShowPopup("MenuPopupProperty")

                ElseIf TypeOf objUEl Is RowSelectorUIElement Then
                    'Clicked row
                    '================================================ Contextmenu rechte Maustaste "Sitzung" (Zeile 0) ================================================
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        ' The menu is chosen by the active row rather than the clicked element,
                        ' and only a top-band row opens MenuPopupRows; child band rows get no
                        ' menu.
                        Dim arRow = objUg.ActiveRow
                        If arRow IsNot Nothing Then
                            If arRow.Band.Index = 0 Then
                                UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                            End If
                        End If
                    ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    End If
                ElseIf TypeOf objUEl Is Infragistics.Win.TextUIElement And objCh IsNot Nothing Then
                    'Clicked column
                    '========================================== Contextmenu rechte Maustaste "Eigenschaften" (Zeile 0) ===========================================
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                    End If
                Else
                    'Clicked "Free" Area
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#End Region

#Region "UltraToolbarsManager1"

#Region "ToolClick"
    ''' <summary>
    ''' Dispatches on the tool key. An empty key does nothing, and an unknown key shows the key in a
    ''' message box. Exceptions from the called actions, including those rethrown by ResetLayoutUg,
    ''' are shown here.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "" Then
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                ShowPropertyColumns(UltraGrid1, enumGridLayoutMode.Table, _BandIndex)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                ' Band 0 is passed to ShowPropertyGrid as -1, and any other band by its index.
                If _BandIndex = 0 Then
                    ShowPropertyGrid(UltraGrid1, enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
                Else
                    ShowPropertyGrid(UltraGrid1, enumGridLayoutMode.Table, False, _BandIndex, StU, LayoutSave)
                End If

            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                ResetLayoutUg()

            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                SaveLayoutUg()

            ElseIf e.Tool.Key = "ToolNstPrgExportCsv" Then
                NstPrgExport("csv")

            ElseIf e.Tool.Key = "ToolNstPrgExportXml" Then
                NstPrgExport("xml")

            ElseIf e.Tool.Key = "ToolNstPrgExportHtml" Then
                NstPrgExport("html")

            ElseIf e.Tool.Key = "ToolNstPrgAdd" Then
                ' The dialog closes with OK only when NstPrgAdd returns True; after a failure or
                ' with no programs it stays open.
                If NstPrgAdd() Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If

            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                ' Refresh reloads the dataset from the owner's in-memory collections, not from the
                ' database.
                DataLoad()

            ElseIf e.Tool.Key = "ToolClipboardCopy" Then
                ClipboardCopy()

            Else
                MsgBox(e.Tool.Key)

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#End Region

#End Region

#Region "Local"

#Region "StatusStrip"
    ''' <summary>
    ''' Creates the status strip items and gives each a name, because StatusStripText and NstPrgAdd
    ''' find them by name. "Status" springs to fill the free width and "Progress" starts hidden.
    ''' "Select", "Filter" and "Sort" are separated by a left border, and "Space" keeps a fixed
    ''' width of 155 pixels. Load runs this before any of those lookups.
    ''' </summary>
    Private Sub StatusStripInit()
        Try


            Dim myToolStripStatus As System.Windows.Forms.ToolStripStatusLabel = Nothing
            myToolStripStatus = New System.Windows.Forms.ToolStripStatusLabel
            myToolStripStatus.Name = "Status"
            myToolStripStatus.Spring = True
            myToolStripStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myToolStripStatus.Text = ""
            StatusStrip1.Items.Add(myToolStripStatus)

            Dim myToolStripProgress As New System.Windows.Forms.ToolStripProgressBar
            myToolStripProgress.Name = "Progress"
            myToolStripProgress.Visible = False
            StatusStrip1.Items.Add(myToolStripProgress)

            myToolStripStatus = New System.Windows.Forms.ToolStripStatusLabel
            myToolStripStatus.Name = "Select"
            myToolStripStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myToolStripStatus.Text = ""
            myToolStripStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(myToolStripStatus)

            myToolStripStatus = New System.Windows.Forms.ToolStripStatusLabel
            myToolStripStatus.Name = "Filter"
            myToolStripStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myToolStripStatus.Text = ""
            myToolStripStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(myToolStripStatus)

            myToolStripStatus = New System.Windows.Forms.ToolStripStatusLabel
            myToolStripStatus.Name = "Sort"
            myToolStripStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myToolStripStatus.Text = ""
            myToolStripStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(myToolStripStatus)

            myToolStripStatus = New System.Windows.Forms.ToolStripStatusLabel
            myToolStripStatus.Name = "Space"
            myToolStripStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myToolStripStatus.Text = ""
            myToolStripStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            myToolStripStatus.AutoSize = False
            myToolStripStatus.Width = 155
            StatusStrip1.Items.Add(myToolStripStatus)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the row position, selection count, filter state and sort count into the named items.
    ''' The position is 1-based and 0 without an active row. For example, an active row with visible
    ''' index 4 out of 10 filtered-in rows gives "Datensatz: 5 von 10". The filter item shows True
    ''' or False depending on whether any top-level rows are filtered out, and the sort count covers
    ''' the top band only.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim intRowIndex As Integer = 0
            If UltraGrid1.ActiveRow IsNot Nothing Then intRowIndex = UltraGrid1.ActiveRow.VisibleIndex + 1

            With StatusStrip1
                .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intRowIndex, UltraGrid1.Rows.FilteredInRowCount)
                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "DataRefresh"
    ''' <summary>
    ''' Updates the status strip, then stops and restarts TimerUpdate. Restarting makes the timer
    ''' count its full interval again after each row activation, and it stays stopped while
    ''' _InAction is True.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            StatusStripText()

            With TimerUpdate
                .Stop()
                If _InAction = False Then .Start()

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "AfterRowActivate"
    ''' <summary>
    ''' Each row activation refreshes the active row appearance and then the status strip and timer.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            ChangeActiveRowAppearance(sender, StA)

            'Daten-Refreshen
            DataRefresh()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#End Region

#Region "OK-/Cancel-Button"
    Private Sub dlgNstCfgPrg_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub

    ''' <summary>
    ''' Closes without adding anything, returning Cancel to the caller.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same path as the ToolNstPrgAdd tool: the dialog closes with OK only after a successful add.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            If NstPrgAdd() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#End Region

#Region "Actions"

#Region "Export"
    ''' <summary>
    ''' Exports to a fixed file in the temp folder (CamPrg.html, .csv or .xml) and opens it with
    ''' Pro.ShellExecute when the export reports success. HTML and CSV go through the grid export
    ''' helpers. XML writes the whole dataset, so hidden columns and filtered-out rows are included
    ''' and the result is always True unless it throws. An extension other than these three does
    ''' nothing and returns True.
    ''' </summary>
    Private Function NstPrgExport(ByVal sExt As String) As Boolean
        Try
            Dim bolReturn = True

            If sExt.ToLower = "html" Then
                Dim Filename = EvteVik.PathCombine(EvteVik.TmpDir, "CamPrg.html")

                ' The old file is deleted first; if it is still open in another program, Delete
                ' throws, the catch shows the message and the function returns False.
                If File.Exists(Filename) Then File.Delete(Filename)
                bolReturn = ExportHtml(UltraGrid1, Filename)

                If bolReturn Then Pro.ShellExecute(Filename)

            ElseIf sExt.ToLower = "csv" Then
                Dim Filename = EvteVik.PathCombine(EvteVik.TmpDir, "CamPrg.csv")
                If File.Exists(Filename) Then File.Delete(Filename)
                bolReturn = ExportCsv(UltraGrid1, Filename)

                If bolReturn Then Pro.ShellExecute(Filename)

            ElseIf sExt.ToLower = "xml" Then
                Dim Filename = EvteVik.PathCombine(EvteVik.TmpDir, "CamPrg.xml")

                If File.Exists(Filename) Then File.Delete(Filename)
                ' WriteXml writes the data of every table in the dataset, independent of the grid
                ' layout.
                _objDs.WriteXml(Filename)

                If bolReturn Then Pro.ShellExecute(Filename)

            End If

            Return bolReturn

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            ' Grid events are switched back on and the wait cursor reset whether the export
            ' succeeded or not.
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Function
#End Region

#Region "Add"
    ''' <summary>
    ''' Registers every program of the owner. Each gets a new name made of the owner's base name
    ''' plus a two-digit number, and its master rows are inserted into DATA, ELECTRODE, EXTRA and
    ''' NEST inside a transaction, or as one NCDATA row when the probe finds no usable DATA table.
    ''' Then its file is copied into its job directory, the part and order-part rows are written,
    ''' and the sheet count is reduced. After the connection closes, comments, the data load list
    ''' and each order are updated, and the owner's order configuration is removed. Returns False
    ''' with nothing written when there are no programs.
    ''' </summary>
    Private Function NstPrgAdd() As Boolean
        ' Declared outside the Try so the Finally block can dispose it after either outcome.
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            Dim myOwner = CType(Me.Owner, Camman.frmNstCfg)

            'Programme
            If myOwner.CNstPrg.Count = 0 Then Return False

            ' The progress bar created by StatusStripInit, found by its item name.
            Dim myToolStripProgress As System.Windows.Forms.ToolStripProgressBar = StatusStrip1.Items("Progress")

            ' Grid events are off while rows and files are written; they are switched back on at
            ' the end and again in Finally.
            UltraGrid1.EventManager.AllEventsEnabled = False

            Dim sFilenameBase = myOwner.NstCfg.Filename
            ' Numbering continues after the highest existing number. For base "N123" with "N12307"
            ' already stored this returns 7, and the first new program becomes "N12308".
            Dim iFilenameMax = GetMaxFilenameNo(sFilenameBase)
            Dim sFilename As String = ""
            Dim sMaterialFormat As String = ""
            Dim sMachine As String = myOwner.NstCfg.Machine
            Dim sAuthor As String = clsGlobal.GetStrCharacterCasing("Author", EvteVik.Username)
            Dim sProgrammer As String = clsGlobal.GetStrCharacterCasing("Programmer", EvteVik.Username)
            Dim sMaterial As String = myOwner.NstCfg.Material
            Dim iMaterialthickness As Double = myOwner.NstCfg.Materialthickness
            Dim myCamData As CamData = Nothing
            ' An empty row with the NCDATA schema, reused for every program. Only the four fields
            ' set further down are filled before GetCamDataFromDataRow.
            Dim drDtl = New DsNcData().Tables("NCDATA").Clone().NewRow()

            'Update StatusStrip Text
            myToolStripProgress.Value = 0
            myToolStripProgress.Minimum = 0
            ' One step per program plus one final step after the order updates, so the bar reaches
            ' its maximum only when the whole run is done.
            myToolStripProgress.Maximum = myOwner.CNstPrg.Count + 1
            myToolStripProgress.Visible = True
            StatusStrip1.Refresh()

            Dim dbPf = myOwner.dbDc.Pf
            Dim dbPt = myOwner.dbDc.DataProviderType
            Dim cnnStr = myOwner.dbDc.CnnStr

            Dim dbTrans As System.Data.Common.DbTransaction
            Dim dbCmd As System.Data.Common.DbCommand
            dbCnn = dbPf.CreateConnection
            dbCnn.ConnectionString = cnnStr

            'Open Connection
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            dbCmd = dbCnn.CreateCommand

            '#############################################################################################################


            Dim sSql As String = ""

            ' The count result is discarded; only whether the query throws matters. Any failure,
            ' such as a missing DATA table, switches every program in this run to the single
            ' NCDATA insert.
            Dim bolUseAlternativeSql As Boolean = False
            Try
                dbCmd = dbPf.CreateCommand
                dbCmd.CommandText = "SELECT COUNT(*) FROM DATA WHERE FILENAME IS NULL"
                dbCmd.Connection = dbCnn
                CommandFix(dbCmd)

                Dim iCount As Integer = dbCmd.ExecuteScalar
            Catch ex As Exception
                bolUseAlternativeSql = True
            End Try

            '############################################## A: NST-Master Einträge dem Cache hinzufügen ###########
            Dim dicNstFilename As New Dictionary(Of String, String)
            For Each kvp As KeyValuePair(Of String, clsNstPrg) In myOwner.CNstPrg
                myToolStripProgress.Value += 1
                ' The counter is raised before use, so numbers follow on directly from the
                ' existing maximum.
                iFilenameMax += 1
                ' The number is padded to two digits, e.g. 8 becomes "08".
                sFilename = sFilenameBase & iFilenameMax.ToString("00")
                ' Maps each program key to its new name; the later loop reads it back with the
                ' program's key to update comments and the load list.
                dicNstFilename.Add(kvp.Key, sFilename)

                sMaterialFormat = kvp.Value.Width & " x " & kvp.Value.Height
                ' The comma is replaced so the format is stored with a dot whatever the culture. A
                ' width of 1500,5 and a height of 3000 become "1500.5 x 3000".
                sMaterialFormat = sMaterialFormat.Replace(",", ".")

                'Insert Table DATA ('Alternatvie SQL für SQL-CE ohne Tabelle DATA'
                If bolUseAlternativeSql Then
                    ' This single row carries the columns that the other branch spreads over DATA,
                    ' EXTRA and NEST; it runs without a transaction.
                    sSql = "INSERT INTO NCDATA (Filename, Programnumber, Machine, DataType, Author, Programmer, Createdate, LastEditDate, DataArchive, Released, Material, MaterialThickness, MaterialFormat, Quantity, Name, ElecId, Text01, Double01, NestPrgCount, NestPrgProCount) VALUES (@Filename, @Programnumber, @Machine, @DataType, @Author, @Programmer, @Createdate, @LastEditDate, @DataArchive, @Released, @Material, @MaterialThickness, @MaterialFormat, @Quantity, @Name, @ElecId, @Text01, @Double01, @NestPrgCount, @NestPrgProCount)"

                    dbCmd = dbPf.CreateCommand
                    dbCmd.CommandText = sSql
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 255, sFilename))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Programnumber", DbType.String, 255, sFilename))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Machine", DbType.String, 100, sMachine))
                    ' The data type is the program value of enumCamDataType, sent as a 16-bit
                    ' integer.
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@DataType", DbType.Int16, enumCamDataType.Prg))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Author", DbType.String, 50, sAuthor))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Programmer", DbType.String, 50, sProgrammer))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Createdate", DbType.DateTime, clsNst.GetDateTime(Now)))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@LastEditDate", DbType.DateTime, clsNst.GetDateTime(Now)))

                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@DataArchive", DbType.Int16, 0))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Released", DbType.Int16, 0))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Material", DbType.String, 50, sMaterial))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@MaterialThickness", DbType.Double, iMaterialthickness))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@MaterialFormat", DbType.String, 50, sMaterialFormat))
                    ' The program's actual run count is stored both as the text Quantity and,
                    ' further down, as the integer NestPrgCount.
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Quantity", DbType.String, 10, kvp.Value.ValActual))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Name", DbType.String, 100, sFilenameBase))
                    ' The electrode id is written as a database null.
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@ElecId", DbType.String, 50, DBNull.Value))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Text01", DbType.String, 50, kvp.Value.Sheet))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@Double01", DbType.Double, kvp.Value.Utilisation))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@NestPrgCount", DbType.Int32, kvp.Value.ValActual))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@NestPrgProCount", DbType.Int32, 0))
                    dbCmd.Connection = dbCnn

                    ' Every command in this method goes through CommandFix right before it runs.
                    CommandFix(dbCmd)
                    dbCmd.ExecuteNonQuery()

                Else
                    'Insert Table DATA, Electrode, Extra, Nest
                    dbTrans = dbCnn.BeginTransaction

                    Try
                        'Insert Table DATA
                        sSql = "INSERT INTO DATA (Filename, Programnumber, Machine, DataType, Author, Programmer, Createdate, LastEditDate, DataArchive, Released, Material, MaterialThickness, MaterialFormat, Quantity, Name) VALUES (@Filename, @Programnumber, @Machine, @DataType, @Author, @Programmer, @Createdate, @LastEditDate, @DataArchive, @Released, @Material, @MaterialThickness, @MaterialFormat, @Quantity, @Name)"
                        dbCmd = dbPf.CreateCommand
                        dbCmd.CommandText = sSql
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 255, sFilename))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Programnumber", DbType.String, 255, sFilename))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Machine", DbType.String, 100, sMachine))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@DataType", DbType.Int16, enumCamDataType.Prg))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Author", DbType.String, 50, sAuthor))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Programmer", DbType.String, 50, sProgrammer))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Createdate", DbType.DateTime, clsNst.GetDateTime(Now)))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@LastEditDate", DbType.DateTime, clsNst.GetDateTime(Now)))

                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@DataArchive", DbType.Int16, 0))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Released", DbType.Int16, 0))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Material", DbType.String, 50, sMaterial))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@MaterialThickness", DbType.Double, iMaterialthickness))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@MaterialFormat", DbType.String, 50, sMaterialFormat))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Quantity", DbType.String, 10, kvp.Value.ValActual))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Name", DbType.String, 100, sFilenameBase))
                        dbCmd.Connection = dbCnn
                        CommandFix(dbCmd)
                        ' ADO.NET providers commonly reject a command on a connection with a
                        ' pending transaction unless Transaction is set, so each of the four
                        ' commands is enlisted.
                        dbCmd.Transaction = dbTrans
                        dbCmd.ExecuteNonQuery()

                        'Insert Table Electrode
                        sSql = "INSERT INTO ELECTRODE (Filename) VALUES (@Filename)"
                        dbCmd = dbPf.CreateCommand
                        dbCmd.CommandText = sSql
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 255, sFilename))
                        dbCmd.Connection = dbCnn
                        CommandFix(dbCmd)
                        dbCmd.Transaction = dbTrans
                        dbCmd.ExecuteNonQuery()

                        'Insert Table Extra
                        sSql = "INSERT INTO EXTRA (Filename, Text01, Double01) VALUES (@Filename, @Text01, @Double01)"
                        dbCmd = dbPf.CreateCommand
                        dbCmd.CommandText = sSql
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 255, sFilename))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Text01", DbType.String, 50, kvp.Value.Sheet))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Double01", DbType.Double, kvp.Value.Utilisation))
                        dbCmd.Connection = dbCnn
                        CommandFix(dbCmd)
                        dbCmd.Transaction = dbTrans
                        dbCmd.ExecuteNonQuery()

                        'Insert Table Nest
                        sSql = "INSERT INTO NEST (Filename, NestPrgCount, NestPrgProCount) VALUES (@Filename, @NestPrgCount, @NestPrgProCount)"
                        dbCmd = dbPf.CreateCommand
                        dbCmd.CommandText = sSql
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 255, sFilename))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@NestPrgCount", DbType.Int32, kvp.Value.ValActual))
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@NestPrgProCount", DbType.Int32, 0))
                        dbCmd.Connection = dbCnn
                        CommandFix(dbCmd)
                        dbCmd.Transaction = dbTrans
                        dbCmd.ExecuteNonQuery()

                        dbTrans.Commit()

                    Catch ex As Exception
                        ' Rolls back the four inserts of this program and rethrows. The outer
                        ' catch then shows the message and returns False, while programs committed
                        ' earlier in the loop stay in the database.
                        dbTrans.Rollback()
                        Throw
                    End Try

                End If

                '- Update Dataset
                drDtl("Filename") = sFilename
                ' Filename and ProgramNumber both get the new name, matching the values inserted
                ' above.
                drDtl("ProgramNumber") = sFilename
                drDtl("Machine") = sMachine
                drDtl("DataType") = JalleLia.enumCamDataType.Prg

                ' The CamData built from this row supplies the job directory, which is created if
                ' it is missing. The program file at the path in the program's Path value is then
                ' copied to the job file name of that CamData.
                myCamData = myOwner.GetCamDataFromDataRow(drDtl)

                '- Create directory if not exist
                If Not Directory.Exists(myCamData.DirJob) Then Directory.CreateDirectory(myCamData.DirJob)

                '- Copy programm to camasset directory
                EvteVik.FileCopy(New List(Of String)({kvp.Value.Path, myCamData.GetFile("FullFileJob")}), True, True)

                '############################################## B1: NST-Assoziationstabellen NstPrg ##############
                '************************************** Assoziationstabelle Auftragsteil (NstPrg + NstPrgOrd) *********
                For Each kvpPart As KeyValuePair(Of String, clsNstPrt) In kvp.Value.PrgPrts

                    '****************************** Programmdetail (NstPrg) ***************************************
                    sSql = "INSERT INTO NestPrg (PrgFilename, PrgPrtFilename, PrgShtFilename, PrgCount, PrgPrtCount, PrgPrtSum) VALUES(@PrgFilename, @PrgPrtFilename, @PrgShtFilename, @PrgCount, @PrgPrtCount, @PrgPrtSum)"
                    ' One NestPrg row per part of the program, holding the program name, the part,
                    ' the sheet, the program's run count and the part's count and sum.
                    dbCmd = dbPf.CreateCommand
                    dbCmd.CommandText = sSql
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgFilename", DbType.String, 255, sFilename))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgPrtFilename", DbType.String, 255, kvpPart.Value.Prt))
                    ' When the program's sheet is a key in the owner's sheet collection, its
                    ' SheetRel value is stored; otherwise the raw Sheet value is written.
                    If myOwner.CNstSht.ContainsKey(kvp.Value.Sheet) Then
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgShtFilename", DbType.String, 255, myOwner.CNstSht(kvp.Value.Sheet).SheetRel))
                    Else
                        dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgShtFilename", DbType.String, 255, kvp.Value.Sheet))
                    End If
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgCount", DbType.Int32, kvp.Value.ValActual))
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgPrtCount", DbType.Int32, kvpPart.Value.ValCount))
                    ' The stored sum is the part's ValSet, the same figure DataLoad shows after
                    ' the "=" in the program-part text.
                    dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgPrtSum", DbType.Int32, kvpPart.Value.ValSet))
                    dbCmd.Connection = dbCnn
                    CommandFix(dbCmd)
                    dbCmd.ExecuteNonQuery()

                    '****************************** Programmdetail Auftragsteile (NstPrgOrdPrt) *******************
                    For Each kvpOrd As KeyValuePair(Of String, clsNstPrt) In kvp.Value.OrdPrts
                        ' Order parts are matched to the program part ignoring case, as in
                        ' DataLoad. Only those with an actual quantity above 0 are stored; one
                        ' with 0 gets no NestPrgPrt row.
                        If kvpPart.Value.Prt.ToLower = kvpOrd.Value.Prt.ToLower Then
                            If kvpOrd.Value.ValActual > 0 Then
                                sSql = "INSERT INTO NestPrgPrt (PrgFilename, PrgOrdFilename, PrgPrtFilename, PrgAsmFilename, PrgPrtSum) VALUES(@PrgFilename, @PrgOrdFilename, @PrgPrtFilename, @PrgAsmFilename, @PrgPrtSum)"
                                dbCmd = dbPf.CreateCommand
                                dbCmd.CommandText = sSql
                                dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgFilename", DbType.String, 255, sFilename))
                                dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgOrdFilename", DbType.String, 255, kvpOrd.Value.Ord))
                                dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgPrtFilename", DbType.String, 255, kvpOrd.Value.Prt))
                                dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgAsmFilename", DbType.String, 255, kvpOrd.Value.Asm))
                                dbCmd.Parameters.Add(CreateParameter(dbPf, "@PrgPrtSum", DbType.Int32, kvpOrd.Value.ValActual))
                                dbCmd.Connection = dbCnn
                                CommandFix(dbCmd)
                                dbCmd.ExecuteNonQuery()
                            End If
                        End If
                    Next
                Next

                '- Ändern in der Tabelle NCDATA, zugehörige Blechanzahl verringeren
                sSql = "UPDATE NCDATA Set NestShtCount = (NestShtCount - @NestShtCount) WHERE Filename = @Filename AND NestShtType = 1"
                ' Reduces the stock count of the sheet row in NCDATA with NestShtType 1 by the
                ' program's run count. For example, 10 sheets and a program run 3 times leave 7.
                ' If no row has that file name, nothing changes and no error is raised.
                dbCmd = dbPf.CreateCommand
                dbCmd.CommandText = sSql
                dbCmd.Parameters.Add(CreateParameter(dbPf, "@NestShtCount", DbType.Int32, kvp.Value.ValActual))
                dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 255, kvp.Value.Sheet))
                dbCmd.Connection = dbCnn
                CommandFix(dbCmd)
                dbCmd.ExecuteNonQuery()
            Next

            '############################################## C: Dbase close ##########
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

            ' This second pass runs after the connection is closed and uses the names assigned in
            ' the first loop.
            For Each kvp As KeyValuePair(Of String, clsNstPrg) In myOwner.CNstPrg
                sFilename = dicNstFilename(kvp.Value.key)

                '####################################### D: NstPrgComment update ######
                clsNst.NstPrgCommentUpdate(dbCnn, sFilename)

                '####################################### E: Updaten des Datenladungsverzeichnisses ########
                clsGlobal.LoadDataRowsAdd(sFilename)
            Next

            '####################################### F: Updaten des Datenladungsverzeichnisses ########
            Dim listOrdered As New List(Of String)
            ' Each order number is updated and added to the load list only once, even when several
            ' of its parts were nested. For example, three parts of order A give one NstOrdUpdate
            ' call for A. The check compares with ordinary case-sensitive string equality.
            For Each kvp As KeyValuePair(Of String, clsNstPrt) In myOwner.CNstOrdPrt
                If listOrdered.Contains(kvp.Value.Ord) = False Then
                    listOrdered.Add(kvp.Value.Ord)
                    ' The update is given the provider factory and connection string rather than
                    ' the closed connection.
                    clsNst.NstOrdUpdate(dbPf, cnnStr, kvp.Value.Ord, enumCamDataType.Ord)
                    clsGlobal.LoadDataRowsAdd(kvp.Value.Ord)
                End If
            Next

            '####################################### G: Delete NCDATAORD = Datensätze
            myOwner.NstCfgOrdDel()
            ' Repaints the owner's grid after its order configuration rows were removed.
            myOwner.UltraGrid1.Refresh()

            ' The final step brings the bar to its maximum before it is hidden.
            myToolStripProgress.Value += 1
            myToolStripProgress.Visible = False
            UltraGrid1.EventManager.AllEventsEnabled = True

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
            ' The connection is disposed on every path, whether it was closed on success or left
            ' open by an exception.
            If dbCnn IsNot Nothing Then dbCnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest two-digit number following the base name among all Filename and
    ''' ProgramNumber values in NCDATA, or 0 when none exists or an error occurs. Oracle receives
    ''' the pattern through regexp_like; other databases receive it through LIKE, where "[0-9]" is a
    ''' character class. The MAX compares strings, which gives the numeric maximum here because
    ''' every number has exactly two digits. For example, base "N123" with "N12303" and "N12311"
    ''' returns 11.
    ''' </summary>
    Private Function GetMaxFilenameNo(ByVal sBaseFilename As String) As Integer
        Try
            ' The pattern is the base name followed by two digit classes.
            Dim sFilename = sBaseFilename & "[0-9][0-9]"

            Dim myOwner = CType(Me.Owner, Camman.frmNstCfg)
            Dim dbPf = myOwner.dbDc.Pf
            Dim dbPt = myOwner.dbDc.DataProviderType

            Dim dbCmd As System.Data.Common.DbCommand
            Dim dbCnn As System.Data.Common.DbConnection
            dbCnn = dbPf.CreateConnection()
            dbCnn.ConnectionString = myOwner.dbDc.CnnStr
            'Open Connection
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            dbCmd = dbCnn.CreateCommand()

            'Hole die Daten
            dbCmd = dbPf.CreateCommand

            ' Only the Oracle provider gets the regular-expression form; every other provider type
            ' uses LIKE.
            If myOwner.dbDc.DataProviderType = BrariTro.enumDcPfType.Oracle Then
                dbCmd.CommandText = "SELECT MAX(T.V) FROM (SELECT Filename as V FROM NCDATA UNION SELECT ProgramNumber as V FROM NCDATA) T WHERE regexp_like (T.V, @Filename)"
            Else
                dbCmd.CommandText = "SELECT MAX(T.V) FROM (SELECT Filename as V FROM NCDATA UNION SELECT ProgramNumber as V FROM NCDATA) T WHERE T.V like @Filename"
            End If
            dbCmd.Parameters.Add(CreateParameter(dbPf, "@Filename", DbType.String, 250, sFilename))
            Dim sMax As String = ""
            dbCmd.Connection = dbCnn
            CommandFix(dbCmd)

            Dim drHlp As System.Data.Common.DbDataReader = Nothing
            drHlp = dbCmd.ExecuteReader()

            ' The aggregate yields at most one row, so only its first value is read.
            If drHlp.HasRows Then
                While drHlp.Read()
                    ' When nothing matches, MAX returns a database null, whose ToString is empty,
                    ' so the result stays 0.
                    sMax = drHlp.GetValue(0).ToString
                    Exit While
                End While
            Else
                sMax = ""
            End If

            drHlp.Close()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

            Dim iMax As Integer = 0
            If sMax.Length > 0 Then
                ' The digits after the base name are read with Val: "N12311" with base "N123"
                ' leaves "11", which gives 11.
                iMax = Val(sMax.Substring(sBaseFilename.Length))
            End If
            Return iMax


        Catch ex As Exception
            ' After an error the function ends without a Return, so the caller receives the
            ' Integer default 0.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
#End Region

#Region "Layout Ultragrid"
    ''' <summary>
    ''' Reloads the coded defaults through UltraGridInit2 only when ResetLayoutUg2, shown with its
    ''' dialog, returns True. Exceptions are passed up to ToolClick, which shows them.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If ResetLayoutUg2(True) Then UltraGridInit2()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Lists every band key of the grid, the same seven that UltraGridInit2 styles, and passes them
    ''' with the layout file name and key to DefaultLayoutLoad. Load calls it without the dialog,
    ''' the reset tool with it.
    ''' </summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        Dim myUg As New List(Of String)({"Nst",
                                         "FK_NstOrdPrt_Nst",
                                         "FK_NstSht_Nst",
                                         "FK_NstPrg_Nst",
                                         "FK_NstPrgPrts_NstPrg",
                                         "FK_NstPrgOrdPrts_NstPrgPrts",
                                         "FK_NstPrgAddPrts_NstPrgPrts"
                                        })

        ' Returns whatever DefaultLayoutLoad returns, which ResetLayoutUg uses to decide whether
        ' to reapply the coded layout.
        Return DefaultLayoutLoad(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, myUg, showDlg)
    End Function

    ''' <summary>
    ''' Saves the standard grid layout through DefaultLayoutSave with the same file name, key and
    ''' band list as ResetLayoutUg2. A band added to the grid has to be added to both lists.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            Dim myUg As New List(Of String)({"Nst",
                                         "FK_NstOrdPrt_Nst",
                                         "FK_NstSht_Nst",
                                         "FK_NstPrg_Nst",
                                         "FK_NstPrgPrts_NstPrg",
                                         "FK_NstPrgOrdPrts_NstPrgPrts",
                                         "FK_NstPrgAddPrts_NstPrgPrts"
                                        })

            DefaultLayoutSave(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, myUg)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns the DataRow behind the active grid row by way of its DataRowView. Returns Nothing
    ''' when there is no active row or the active row is not a data row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        With UltraGrid1
            'Datenzeile
            If .ActiveRow IsNot Nothing AndAlso .ActiveRow.IsDataRow Then
                Return CType(.ActiveRow.ListObject, DataRowView).Row
            Else
                Return Nothing
            End If
        End With
    End Function
#End Region

    ''' <summary>
    ''' The handler only stops the timer, so each start from DataRefresh gives at most one tick.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        Try
            TimerUpdate.Stop()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the clipboard from a text template in the setting NstCfgPrgClipboardCopy, upper-cased.
    ''' Each "$(...)" placeholder found by the non-greedy regex becomes an NstCol. Every row of the
    ''' first placeholder's table produces one line with all placeholders replaced by that row's
    ''' values, and nulls become empty text. For example, "$(NSTSHT.SHT): $(NSTSHT.VALACTUAL)" gives
    ''' one line per sheet such as "S1: 3". The upper-cased names still resolve because DataSet
    ''' table and column lookups by name ignore case when no names clash.
    ''' </summary>
    Private Sub ClipboardCopy()
        Try
            Dim sClipString As String = StA("NstCfgPrgClipboardCopy", "").ToString.ToUpper
            Dim listPlace As New HashSet(Of NstCol)

            'Auflistung der in Text (sClipString) enthaltenen Platzhalter
            'Der Platzahlter wird über die Spalte aufgelöst und die Value mit dem Wert ersetzt
            Dim rgx As Regex = New Regex("\$\(.*?\)")
            For Each mtch As Match In rgx.Matches(sClipString)
                ' The set holds NstCol objects, which have no equality override, so a placeholder
                ' that appears twice gets two entries. The second Replace then finds nothing left
                ' to replace.
                listPlace.Add(New NstCol(mtch.Value))
            Next

            Dim sb As New StringBuilder

            If listPlace.Count > 0 Then
                ' All placeholders are read from the rows of this one table, so a placeholder
                ' naming a column of another table throws and only the error message appears.
                Dim sTable As String = listPlace(0).Table

                For Each dr As DataRow In _objDs.Tables(sTable).Rows
                    Dim sText = sClipString
                    For Each np In listPlace
                        sText = sText.Replace(np.Key, clsGlobal.NZ(dr(np.Column), ""))
                    Next

                    sb.AppendLine(sText)
                Next
            End If

            ' The text is trimmed, removing the final line break. With no placeholders the text
            ' stays empty, Clipboard.SetText rejects an empty string, and the catch shows the
            ' message.
            Clipboard.SetText(sb.ToString.Trim, TextDataFormat.Text)


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Parses one clipboard placeholder into table and column. "$(T.C)" yields table T and column
    ''' C. "$(T.NCDATAPRT.C)" yields column "XPC", and likewise NCDATAORD gives "XO" and NCDATASHT
    ''' gives "XS", the prefixes DataLoad uses for the extra columns. Any other shape leaves Table
    ''' and Column as Nothing. The original text is kept in Key so the caller can replace it.
    ''' </summary>
    Friend Class NstCol
        Private _Key As String
        Private _Table As String
        Private _Column As String

        Public Sub New(ByVal sKey As String)
            _Key = sKey
            ' Substring drops the leading "$(" and the closing ")". For example,
            ' "$(NSTPRG.NCDATAPRT.WEIGHT)" becomes the three parts NSTPRG, NCDATAPRT and WEIGHT.
            Dim ar() As String = sKey.Substring(2, sKey.Length - 3).Trim.Split(".")

            If ar.Count = 2 Then
                _Table = ar(0)
                _Column = ar(1)

            ElseIf ar.Count = 3 Then
                _Table = ar(0)
                ' The comparisons are case-sensitive; they match because ClipboardCopy upper-cases
                ' the whole template before parsing.
                If ar(1) = "NCDATAPRT" Then
                    _Column = "XP" & ar(2)
                ElseIf ar(1) = "NCDATAORD" Then
                    _Column = "XO" & ar(2)
                ElseIf ar(1) = "NCDATASHT" Then
                    _Column = "XS" & ar(2)
                End If
            End If

        End Sub

        ''' <summary>
        ''' The exact placeholder text, used as the search string in String.Replace.
        ''' </summary>
        Public ReadOnly Property Key
            Get
                Return _Key
            End Get
        End Property

        ''' <summary>
        ''' Name of the dataset table whose rows ClipboardCopy walks.
        ''' </summary>
        Public ReadOnly Property Table
            Get
                Return _Table
            End Get
        End Property

        ''' <summary>
        ''' Dataset column, with the XP, XO or XS prefix already added for the three-part form.
        ''' </summary>
        Public ReadOnly Property Column
            Get
                Return _Column
            End Get
        End Property

    End Class

End Class
