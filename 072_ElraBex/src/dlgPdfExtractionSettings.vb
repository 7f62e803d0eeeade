' Provides a dialog for editing a PDF extraction settings XML file alongside a sample PDF, so the
' settings can be checked against real output. The settings dataset is edited in the multi-band
' UltraGrid1 and written back on ToolSave. A PDF picked with ToolOpen is extracted into _DtPdf
' (UltraGrid2), its first page image goes onto UctrlPanel1, and name/value results computed from
' the current settings fill _DtPdfResult (UltraGrid3). Dragging on the image panel draws a
' rectangle, and double-clicking a child row copies that rectangle into the row's x, y, w and h
' cells. Load must create the dataset and both tables before the grid init methods bind to them.
' Dock, toolbar and grid layouts are saved per user on closing to XML files that the init methods
' read back on the next open.
Imports EvteVik.EvteVik
''' <summary>
''' The fields below are shared by the load, toolbar and panel handlers; the image panel's rectangle
''' state (mRec, mAnchor) is the only link between drawing on the picture and the settings grid.
''' </summary>
Public Class dlgPdfExtractionSettings

    ''' <summary>
    ''' Only stores the settings path; the file need not exist yet, because DataLoad checks for it
    ''' and DataSave creates it on the first confirmed save.
    ''' </summary>
    Public Sub New(strPdfExtractionFile As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _PdfExtractionFile = strPdfExtractionFile
    End Sub

    ''' <summary>
    ''' Created once at the end of UltraTbsMngInit around UltraToolbarsManager1 and held for the
    ''' life of the form.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent
    ''' <summary>
    ''' Bound to UltraGrid1 through its first table, read from and written to _PdfExtractionFile,
    ''' and passed to GetPdfParameterDictionary, so results reflect the dataset as it stands,
    ''' including unsaved rows.
    ''' </summary>
    Private _DsPdfExtraction As clsDsPdfExtraction = Nothing
    ''' <summary>
    ''' Path of the settings XML; it appears in the window title and is the only target DataSave
    ''' writes to.
    ''' </summary>
    Private _PdfExtractionFile As String = String.Empty
    ''' <summary>
    ''' Bound to UltraGrid2. DataLoadPdf refills this same instance with Clear and Merge instead of
    ''' replacing it, so the grid binding stays valid.
    ''' </summary>
    Private _DtPdf As DataTable = Nothing
    ''' <summary>
    ''' Empty until the first successful ToolOpen. It supplies the dialog's start folder and is the
    ''' input to both extraction calls.
    ''' </summary>
    Private _PdfFile As String = String.Empty
    ''' <summary>
    ''' Two string columns, Name and Value, with Name as primary key, bound to UltraGrid3; it is
    ''' cleared before every refill.
    ''' </summary>
    Private _DtPdfResult As DataTable = Nothing

#Region "Form Methods"

    ''' <summary>
    ''' Runs the setup in a fixed order: settings, title and icon, data objects, dock manager,
    ''' toolbars, the three grids, data load, then pane captions. Any exception shows a message and
    ''' skips every later step, so a failure early on leaves the grids unbound.
    ''' </summary>
    Private Sub dlgPdfExtractionSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam())
            StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile())
            StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile())

            Me.Text = RmI.GetString(Me.Name + "_Text", "PDF-Extraktionseinstellunge") + " - [" + _PdfExtractionFile + "]"
            Me.Icon = Rm.GetIcon("ToolSettings")
            MelneNor.MyForm.LayoutLoad(Me, StU)

            ' Must exist before UltraGrid1Init, which binds to it and reads Tables(0).TableName.
            ' Localize runs before binding so the grid picks up the localized captions.
            _DsPdfExtraction = New clsDsPdfExtraction()
            _DsPdfExtraction.Localize()

            ' The table's structure comes from LorvotroPdfExtraction; UltraGrid2Init later hides
            ' its Image column, so that column has to be present.
            _DtPdf = LorvotroPdfExtraction.GetDataTablePdf()

            ' Built before UltraGrid3Init, which binds it as the data source.
            _DtPdfResult = GetDtPdfResult()

            ' The dock manager is set up, possibly from a saved XML layout, before the pane
            ' captions are assigned further down, so the localized captions replace any text
            ' stored in that file.
            UltraDockManagerInit()
            UltraTbsMngInit()

            UltraGrid1Init()

            UltraGrid2Init()

            UltraGrid3Init()

            ' Called after the grids are bound so the rows read from the XML show up at once.
            Call DataLoad()

            ' PaneFromControl must return a pane for each of the three controls; if one is
            ' missing, the cast target is Nothing and setting Text throws, which ends up in the
            ' Catch.
            DirectCast(UltraDockManager1.PaneFromControl(UctrlPanel1), Infragistics.Win.UltraWinDock.DockablePaneBase).Text = RmI.GetString(Me.Name + "_UctrlPanel1_Text", "PDF - Bild")
            DirectCast(UltraDockManager1.PaneFromControl(UltraGrid2), Infragistics.Win.UltraWinDock.DockablePaneBase).Text = RmI.GetString(Me.Name + "_UltraGrid2_Text", "PDF - Daten")
            DirectCast(UltraDockManager1.PaneFromControl(UltraGrid3), Infragistics.Win.UltraWinDock.DockablePaneBase).Text = RmI.GetString(Me.Name + "_UltraGrid3_Text", "PDF - Parameter")

            ' mToolTip has to exist before the panel mouse handlers run, since StatusText uses it.
            ' Passing Nothing leaves the panel without tip text until the first press.
            mToolTip = New ToolTip()
            mToolTip.SetToolTip(UctrlPanel1, Nothing)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Persists window and control layouts. It does not touch the settings dataset, so only
    ''' ToolSave writes edits to the XML file.
    ''' </summary>
    Private Sub dlgPdfExtractionSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        Try

            MelneNor.MyForm.LayoutSave(Me, StU, LayoutSave)

            ' The XML files are written only when layout saving is on and bolLayoutRemove is
            ' False. Their names follow the pattern AsmName_FormName_ControlName.xml, the same one
            ' the init methods read. For example, grid 1 of this form ends in
            ' "_dlgPdfExtractionSettings_UltraGrid1.xml".
            If ((Not bolLayoutRemove) AndAlso (LayoutSave)) Then

                Dim Ss As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, "UltraDockManager1"))
                UltraDockManager1.SaveAsXML(Ss)

                Ss = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(Ss, True)

                Ss = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(Ss)
                ' The filter row height is stored under
                ' "dlgPdfExtractionSettings.UltraGrid1.RowHeight"; UltraGrid1Init restores it only
                ' when the stored value is above zero.
                StU(Me.Name + ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height

                Ss = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid2.Name))
                UltraGrid2.DisplayLayout.SaveAsXml(Ss)
                StU(Me.Name + ".UltraGrid2.RowHeight") = UltraGrid2.DisplayLayout.Rows.FilterRow.Height

                Ss = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid3.Name))
                UltraGrid3.DisplayLayout.SaveAsXml(Ss)
                StU(Me.Name + ".UltraGrid3.RowHeight") = UltraGrid3.DisplayLayout.Rows.FilterRow.Height

            End If

            ' Saved on every close, whether or not the layout files were written above.
            StU.Save()

            RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' If a saved dock layout exists, it is loaded and the method leaves early, so DragWindowStyle
    ''' is set only when there is no saved file.
    ''' </summary>
    Private Sub UltraDockManagerInit()

        Try

            MelneNor.UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

            UltraDockManager1.BeginUpdate()

            Dim sspath As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, "UltraDockManager1"))
            If System.IO.File.Exists(sspath) Then
                UltraDockManager1.LoadFromXML(sspath)
                ' Exit Sub inside Try still runs the Finally block, so EndUpdate always balances
                ' the BeginUpdate above.
                Exit Sub
            End If

            UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the tool definitions, the right-docked toolbar and the ribbon, then hands them to
    ''' MelneNor.UTbsMng.Init along with the path of the saved toolbar layout. The keys used here
    ''' are the strings ToolClick compares against and the ribbon groups refer to, so renaming one
    ''' means changing all three places.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try

            Dim _uts As New Dictionary(Of String, MelneNor.cUT)

            ' ToolCustomize has F4 and ToolRowsRefresh has F5; the other tools have no shortcut.
            _uts.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.F4, False, Nothing))

            _uts.Add("ToolPdfImageView", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            _uts.Add("ToolPdfDataView", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            _uts.Add("ToolPdfResultView", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))

            _uts.Add("ToolRowsRefresh", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.F5, False, Nothing))

            _uts.Add("ToolOpen", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            _uts.Add("ToolSave", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))

            _uts.Add("ToolFilterOff", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            _uts.Add("ToolSortOff", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))

            _uts.Add("ToolClose", New MelneNor.cUT(MelneNor.enumToolType.State, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))

            ' Popup menu shown by right-clicks in UltraGrid1; its only item is ToolCustomize.
            _uts.Add("MenuPopupProperty", New MelneNor.cUT(MelneNor.enumToolType.PopupMenu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False,
                                                         New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)})))

            Dim _ubhs As New Dictionary(Of String, MelneNor.cUB)

            Dim _tps As New List(Of MelneNor.cUTP)

            ' Of the eleven entries, only the ten whose key starts with "Tool" go onto the TbBar
            ' toolbar, which keeps MenuPopupProperty off it.
            For Each kvp As KeyValuePair(Of String, MelneNor.cUT) In _uts
                If (kvp.Key.StartsWith("Tool")) Then
                    _tps.Add(New MelneNor.cUTP(kvp.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next
            _ubhs.Add("TbBar", New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, _tps))

            Dim _urts As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()

            Dim _tpss As New List(Of String)({"ToolSave"})

            ' Same file name that FormClosing writes with SaveAsXml.
            Dim _tbsMngPath As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, _uts, _ubhs, _urts, _tbsMngPath, _tpss)
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, RmI, "ElraBex")

            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True

            ' The restore point is taken after localization and after customizing is allowed, so
            ' it captures that state.
            UltraToolbarsManager1.CreateRestorePoint()

            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Returns four ribbon tabs (File, Tool, View, Layout), each holding a dictionary of named
    ''' groups that list tool keys defined in UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)

        Dim _urts As New Dictionary(Of String, MelneNor.cURT)

        Dim _urtgs As New Dictionary(Of String, MelneNor.cURTG)
        _urtgs.Add("RibbonTabFile_Common", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.False),
                                                                    New MelneNor.cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.False)})))
        _urts.Add("RibbonTabFile", New MelneNor.cURT(False, _urtgs))

        ' A new dictionary is created for each tab because the previous one is already held by the
        ' cURT added just before; reusing it would put one tab's groups into another.
        _urtgs = New Dictionary(Of String, MelneNor.cURTG)
        _urtgs.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.False),
                                                                  New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)})))
        _urtgs.Add("RibbonTabTool_Filter", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False),
                                                                    New MelneNor.cUTP("ToolFilterOff", Infragistics.Win.DefaultableBoolean.False)})))

        _urts.Add("RibbonTabTool", New MelneNor.cURT(False, _urtgs))

        _urtgs = New Dictionary(Of String, MelneNor.cURTG)
        _urtgs.Add("RibbonTabView_Ctl", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolPdfImageView", Infragistics.Win.DefaultableBoolean.False),
                                                                 New MelneNor.cUTP("ToolPdfDataView", Infragistics.Win.DefaultableBoolean.False),
                                                                 New MelneNor.cUTP("ToolPdfResultView", Infragistics.Win.DefaultableBoolean.False)})))
        _urts.Add("RibbonTabView", New MelneNor.cURT(False, _urtgs))

        _urtgs = New Dictionary(Of String, MelneNor.cURTG)
        _urtgs.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
        _urts.Add("RibbonTabLayout", New MelneNor.cURT(False, _urtgs))

        Return _urts

    End Function

#End Region

#Region "UltraGrid1 Methods"

    ''' <summary>
    ''' Has two branches. When a saved layout exists, the grid is bound first and the XML is applied
    ''' on top of the bands; otherwise the full default look is set and the grid is bound last. Both
    ''' branches then hide the Id column of bands 1 and 2, which requires the first table to have at
    ''' least two nested child levels that each carry an Id column; if not, the exception is shown
    ''' and False is returned. Load ignores the return value.
    ''' </summary>
    Private Function UltraGrid1Init() As Boolean

        Try

            Dim sspath As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid1.Name))
            If System.IO.File.Exists(sspath) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DataSource = _DsPdfExtraction
                    ' Binding to the first table makes it band 0; its relations appear as bands 1
                    ' and 2.
                    .DataMember = _DsPdfExtraction.Tables(0).TableName
                    .DisplayLayout.LoadFromXml(sspath)
                    ' Falls back to 0 when the key is missing, and only a positive value overrides
                    ' the filter row height from the XML.
                    Dim ir As Integer = StU(Me.Name + ".UltraGrid1.RowHeight", 0)
                    If (ir > 0) Then
                        .DisplayLayout.Rows.FilterRow.Height = ir
                    End If
                    ' These settings are set again after LoadFromXml, so editing, add-row and
                    ' filter behaviour stay the same whatever the saved file holds.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.None
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StACam)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                End With
            Else
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' MultiBand is what shows the child bands, whose rows receive rectangle values
                    ' on double-click.
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinBand
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                    .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                    .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
                    .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                    .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.None
                    .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, StACam)
                    .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.UseFixedHeaders = True
                    ' Binding happens last here, after all Override settings, so the bands are
                    ' created with these defaults in place.
                    .DataSource = _DsPdfExtraction
                    .DataMember = _DsPdfExtraction.Tables(0).TableName
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                End With
            End If

            With UltraGrid1
                ' Runs in both branches, so value lists restored from a saved layout are dropped
                ' as well.
                .DisplayLayout.ValueLists.Clear()
                .DisplayLayout.Bands(1).Columns("Id").Hidden = True
                .DisplayLayout.Bands(2).Columns("Id").Hidden = True
            End With

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

#End Region

#Region "UltraGrid2 Methods"

    ''' <summary>
    ''' Follows the same saved-or-default pattern as UltraGrid1Init, but the grid is read-only (no
    ''' add, delete or update) and binds _DtPdf directly without a DataMember. Afterwards the Image
    ''' column of band 0 is hidden, so _DtPdf has to contain that column or the method returns
    ''' False.
    ''' </summary>
    Private Function UltraGrid2Init() As Boolean

        Try

            Dim sspath As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid2.Name))
            If System.IO.File.Exists(sspath) Then
                With UltraGrid2
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DataSource = _DtPdf
                    .DisplayLayout.LoadFromXml(sspath)
                    Dim ir As Integer = StU(Me.Name + ".UltraGrid2.RowHeight", 0)
                    If (ir > 0) Then
                        .DisplayLayout.Rows.FilterRow.Height = ir
                    End If
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.None
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid2, StACam)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid2)
                End With
            Else
                With UltraGrid2
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinBand
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                    .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                    .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
                    .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                    .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.None
                    .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid2, StACam)
                    .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.UseFixedHeaders = True
                    .DataSource = _DtPdf

                    MelneNor.UGrid.UseFixedHeaders(UltraGrid2)

                End With
            End If

            With UltraGrid2
                .DisplayLayout.ValueLists.Clear()
                .DisplayLayout.Bands(0).Columns("Image").Hidden = True
            End With

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Follows the same saved-or-default pattern for the read-only result grid bound to
    ''' _DtPdfResult; unlike the other two, it clears no value lists and hides no columns
    ''' afterwards.
    ''' </summary>
    Private Function UltraGrid3Init() As Boolean

        Try

            Dim sspath As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid3.Name))
            If System.IO.File.Exists(sspath) Then
                With UltraGrid3
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DataSource = _DtPdfResult
                    .DisplayLayout.LoadFromXml(sspath)
                    Dim ir As Integer = StU(Me.Name + ".UltraGrid3.RowHeight", 0)
                    If (ir > 0) Then
                        .DisplayLayout.Rows.FilterRow.Height = ir
                    End If
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.None
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid3, StACam)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid3)
                End With
            Else
                With UltraGrid3
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinBand
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                    .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                    .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
                    .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                    .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.None
                    .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid3, StACam)
                    .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.UseFixedHeaders = True
                    .DataSource = _DtPdfResult

                    MelneNor.UGrid.UseFixedHeaders(UltraGrid3)
                End With
            End If

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

#End Region

#Region "Toolbar & Menu Handler"

    ''' <summary>
    ''' Acts on the UI element the pointer last entered. A right-click on the row-selector header,
    ''' the region intersection, the cell area or a column header's text opens MenuPopupProperty. On
    ''' a row selector, a right-click opens it only for top-band rows, and any other button commits
    ''' pending edits with UpdateData.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp

        Try

            Dim _UGrid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim _UiEle As Infragistics.Win.UIElement = _UGrid.DisplayLayout.UIElement.LastElementEntered
            If (_UiEle Is Nothing) Then Exit Sub

            Dim _DrgColHdr As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(_UiEle.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            If ((CType(_UiEle.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell) Is Nothing)) Then _UGrid.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode) 'Wert wird nach editieren nicht aktualisiert

            If ((TypeOf _UiEle Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement) Or (TypeOf _UiEle Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement) Or (TypeOf _UiEle Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement)) Then
                If (e.Button = Windows.Forms.MouseButtons.Right) Then UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
            ElseIf (TypeOf _UiEle Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement) Then
                If (e.Button = Windows.Forms.MouseButtons.Right) Then
                    Dim _ActRow As Infragistics.Win.UltraWinGrid.UltraGridRow = _UGrid.ActiveRow
                    ' With no active row there is nothing to decide about, so the click is
                    ' ignored.
                    If (_ActRow Is Nothing) Then Exit Sub
                    If (_ActRow.Band.Index = 0) Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                    End If
                Else
                    UltraGrid1.UpdateData()
                End If
            ElseIf ((TypeOf _UiEle Is Infragistics.Win.TextUIElement) And _DrgColHdr IsNot Nothing) Then
                If (e.Button = Windows.Forms.MouseButtons.Right) Then UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Ctrl+A selects every row through the shared helper instead of the grid's default key
    ''' handling.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(sender As Object, e As KeyEventArgs) Handles UltraGrid1.KeyDown

        Try

            If (e.Control And e.KeyCode = Keys.A) Then MelneNor.UGrid.SelectAll(UltraGrid1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on the tool key; any key not listed does nothing. The filter and sort tools act
    ''' on UltraGrid1 only, not on the two read-only grids.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick

        Try

            If (e.Tool.Key <> "") Then
                If (e.Tool.Key = "ToolCustomize") Then
                    UltraToolbarsManager1.Customize()
                ElseIf (e.Tool.Key = "ToolRowsRefresh") Then
                    ' DataLoad clears the dataset and reads the file again, so unsaved grid edits
                    ' are dropped without asking.
                    DataLoad()
                ElseIf (e.Tool.Key = "ToolOpen") Then
                    DataOpen()
                ElseIf (e.Tool.Key = "ToolSave") Then
                    DataSave()
                ElseIf (e.Tool.Key = "ToolPdfImageView") Then
                    PdfImageView()
                ElseIf (e.Tool.Key = "ToolPdfDataView") Then
                    PdfDataView()
                ElseIf (e.Tool.Key = "ToolPdfResultView") Then
                    PdfResultView()
                ElseIf (e.Tool.Key = "ToolFilterOff") Then
                    MelneNor.UGrid.ClearAllFilters(UltraGrid1)
                    MelneNor.UGrid.AfterClearAllFilters(UltraGrid1)
                ElseIf (e.Tool.Key = "ToolSortOff") Then
                    MelneNor.UGrid.ClearAllSortedColumns(UltraGrid1)
                ElseIf (e.Tool.Key = "ToolClose") Then
                    Me.Close()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for a PDF. On OK it stores the path and refreshes both the data grid and the result
    ''' grid, in that order. Cancelling leaves the previous PDF and tables untouched. The start
    ''' folder is set only when the previous PDF still exists.
    ''' </summary>
    Private Sub DataOpen()
        Try

            Dim ofdialog As New OpenFileDialog
            ofdialog.CheckFileExists = True
            ofdialog.Filter = RmI.GetString("OFD_Pdf", "PDF|*.pdf")
            If ((_PdfFile.Length > 0) AndAlso IO.File.Exists(_PdfFile)) Then ofdialog.InitialDirectory = IO.Path.GetDirectoryName(_PdfFile)
            If (ofdialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
                _PdfFile = ofdialog.FileName
                DataLoadPdf()
                DataLoadPdfResult()
            End If

            ofdialog.Dispose()
            ofdialog = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Extracts the PDF into a new table and an image dictionary, copies the rows into the bound
    ''' _DtPdf, and shows the image stored under key 1 on the panel. The wait cursor is reset in
    ''' Finally on every path.
    ''' </summary>
    Private Sub DataLoadPdf()

        Try

            Me.UseWaitCursor = True

            Dim DictImage As New Dictionary(Of Integer, Bitmap)
            ' DictImage is expected to come back filled by this call; it is read right after.
            Dim dtPdfRead As DataTable = LorvotroPdfExtraction.PdfToTable(_PdfFile, 1, 3, DictImage)

            Me._DtPdf.Clear()
            Me._DtPdf.Merge(dtPdfRead)
            ' AcceptChanges marks the merged rows as unchanged, so they do not count as pending
            ' edits.
            Me._DtPdf.AcceptChanges()

            If ((Not DictImage Is Nothing) AndAlso (DictImage.Count > 0)) Then
                UctrlPanel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
                ' Whenever the dictionary is not empty, key 1 must be present; otherwise the
                ' lookup throws, the message is shown, and the previous image stays on the panel.
                SetPanelImage(DictImage(1))
                For Each kvp As KeyValuePair(Of Integer, Bitmap) In DictImage
                    ' Only the key 1 bitmap is kept, because the panel now holds it and
                    ' SetPanelImage disposes it on the next swap. The other bitmaps are disposed
                    ' here since nothing else references them.
                    If kvp.Key <> 1 Then kvp.Value.Dispose()
                Next
                UctrlPanel1.Invalidate()
            Else
                UctrlPanel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
                ' With no image returned, a blank 16x16 bitmap replaces the old page so a previous
                ' PDF is not left on screen.
                SetPanelImage(New Bitmap(16, 16))
                UctrlPanel1.Invalidate()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Refills the result grid with the name/value pairs GetPdfParameterDictionary returns for
    ''' _PdfFile under the current settings dataset. PdfResultView also calls it, so it can run
    ''' while _PdfFile is still empty; what happens then depends on that call.
    ''' </summary>
    Private Sub DataLoadPdfResult()

        Try

            Me.UseWaitCursor = True

            ' The table is cleared before the call, so if extraction throws, the grid is left
            ' empty rather than showing stale values.
            Me._DtPdfResult.Clear()
            Dim dict As Dictionary(Of String, String) = LorvotroPdfExtraction.GetPdfParameterDictionary(_PdfFile, 1, _DsPdfExtraction)

            For Each kvp As KeyValuePair(Of String, String) In dict
                ' Values are added in column order (Name, Value). Dictionary keys are unique, so
                ' the Name primary key is not violated within one fill.
                Me._DtPdfResult.Rows.Add(kvp.Key, kvp.Value)
            Next

            Me._DtPdfResult.AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the title, empties the dataset and reads the XML only if the file exists. A missing
    ''' file gives an empty dataset that the first confirmed save will create.
    ''' </summary>
    Private Sub DataLoad()

        Try

            Me.Text = RmI.GetString(Me.Name + "_Text", "PDF-Extraktionseinstellunge") + " - [" + _PdfExtractionFile + "]"

            _DsPdfExtraction.Clear()

            If System.IO.File.Exists(_PdfExtractionFile) Then
                _DsPdfExtraction.ReadXml(_PdfExtractionFile)
                _PdfExtractionFile = _PdfExtractionFile
            End If

            ' AcceptChanges marks the loaded rows as unchanged, so DataSave's GetChanges sees only
            ' edits made afterwards.
            _DsPdfExtraction.AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Commits grid edits, returns silently when nothing changed, then asks Yes/No/Cancel. Yes
    ''' writes the file and accepts the changes; No rejects them, which reverts the grid to the last
    ''' loaded or saved state; Cancel keeps them pending for a later save. Finally resets the wait
    ''' cursor on every path, including the Return.
    ''' </summary>
    Private Sub DataSave()
        Try

            ' With UpdateMode OnUpdate, the grid holds the current row's edits until they are
            ' committed; without UpdateData, GetChanges could miss the last edit.
            UltraGrid1.UpdateData()
            If _DsPdfExtraction Is Nothing Then Exit Sub

            If _DsPdfExtraction.GetChanges Is Nothing Then Exit Sub

            Me.UseWaitCursor = True

            Select Case MsgBox(RmI.GetString("Msg_Save_Xml_Pdf_Extraction", "Änderungen in XML-Datei für PDF-Extraktionseinstellungen speichern?"), MsgBoxStyle.YesNoCancel, Rm.GetString("Msg_Question", "Frage"))
                Case MsgBoxResult.Yes
                    ' IgnoreSchema writes only data, so reading the file back depends on the
                    ' schema clsDsPdfExtraction already defines.
                    _DsPdfExtraction.WriteXml(_PdfExtractionFile, System.Data.XmlWriteMode.IgnoreSchema)
                    _DsPdfExtraction.AcceptChanges()
                Case MsgBoxResult.No
                    _DsPdfExtraction.RejectChanges()
                Case MsgBoxResult.Cancel
                    Return
            End Select

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Shows the image pane if hidden and brings it to front; it does not reload the image.
    ''' </summary>
    Private Sub PdfImageView()

        Try

            Dim _Dcp As Infragistics.Win.UltraWinDock.DockableControlPane = UltraDockManager1.PaneFromControl(UctrlPanel1)
            If (Not _Dcp.IsVisible) Then _Dcp.Show()
            _Dcp.Activate()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Shows and activates the extracted-data pane.
    ''' </summary>
    Private Sub PdfDataView()

        Try

            Dim _Dcp As Infragistics.Win.UltraWinDock.DockableControlPane = UltraDockManager1.PaneFromControl(UltraGrid2)
            If (Not _Dcp.IsVisible) Then _Dcp.Show()
            _Dcp.Activate()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Besides showing the result pane, it recomputes the results from the settings dataset as it
    ''' stands each time it is clicked.
    ''' </summary>
    Private Sub PdfResultView()
        Try

            Dim _Dcp As Infragistics.Win.UltraWinDock.DockableControlPane = UltraDockManager1.PaneFromControl(UltraGrid3)
            If (Not _Dcp.IsVisible) Then _Dcp.Show()
            _Dcp.Activate()

            Call DataLoadPdfResult()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "IsHidden Handler"

    ''' <summary>
    ''' Hiding the image pane swaps in a blank bitmap, which makes SetPanelImage dispose the page
    ''' image. Showing the pane again through PdfImageView does not bring the page back; that takes
    ''' another ToolOpen.
    ''' </summary>
    Private Sub UltraDockManager1_PaneHidden(sender As Object, e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden

        Try

            ' The pane's Key has to equal this string for the image to be released.
            If (e.Pane.Key = "UctrlPanel1") Then
                UctrlPanel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
                SetPanelImage(New Bitmap(16, 16))
                UctrlPanel1.Invalidate()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

#Region "uctrlPanel Paint"

    ''' <summary>
    ''' Shows the pointer coordinates while the image panel is pressed or dragged.
    ''' </summary>
    Private mToolTip As System.Windows.Forms.ToolTip = Nothing
    ''' <summary>
    ''' Selection rectangle in panel client coordinates. It is painted over the image and copied
    ''' into child rows on double-click; it starts with zero size.
    ''' </summary>
    Private mRec As Rectangle = New Rectangle(0, 0, 0, 0)
    ''' <summary>
    ''' Point where the current press started; MouseMove measures the rectangle from it.
    ''' </summary>
    Private mAnchor As Point = Point.Empty

    ''' <summary>
    ''' Every image change on the panel goes through here, so the replaced image is disposed unless
    ''' the same instance is set again.
    ''' </summary>
    Private Sub SetPanelImage(img As Image)
        Dim old As Image = UctrlPanel1.BackgroundImage
        UctrlPanel1.BackgroundImage = img
        If ((old IsNot Nothing) AndAlso (old IsNot img)) Then old.Dispose()
    End Sub

    ''' <summary>
    ''' Spaces become line breaks; the "x,y" texts passed in contain no spaces, so they show on one
    ''' line.
    ''' </summary>
    Private Sub StatusText(value As String)

        mToolTip.SetToolTip(UctrlPanel1, value.Replace(" ", vbCrLf))

    End Sub

    ''' <summary>
    ''' Any button press starts a new zero-size rectangle at the pointer and sets the anchor.
    ''' Exceptions are ignored here.
    ''' </summary>
    Private Sub UctrlPanel1_MouseDown(sender As Object, e As MouseEventArgs) Handles UctrlPanel1.MouseDown

        Try

            ' The tip stays visible while the button is down; MouseUp turns this off again.
            mToolTip.ShowAlways = True
            mRec.X = e.X
            mRec.Y = e.Y
            mAnchor = e.Location
            mRec.Width = 0
            mRec.Height = 0
            StatusText(String.Format("{0},{1}", e.X, e.Y))

        Catch ex As Exception

        End Try

    End Sub

    Private Sub UctrlPanel1_MouseUp(sender As Object, e As MouseEventArgs) Handles UctrlPanel1.MouseUp

        mToolTip.ShowAlways = False

    End Sub

    Private Sub UctrlPanel1_MouseMove(sender As Object, e As MouseEventArgs) Handles UctrlPanel1.MouseMove

        ' Only a left-button drag resizes the rectangle; a press with another button still resets
        ' it in MouseDown.
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            StatusText(String.Format("{0},{1}", e.X, e.Y))
            ' Left of the press point, X moves to the pointer; Width is always the distance
            ' from the press point. Example: press at (100,50) and drag to (160,90) gives X 100,
            ' Width 60, Height 40, while dragging from that press point to x 80 gives X 80, Width
            ' 20. Y and Height follow the same rule below.
            mRec.X = Math.Min(e.X, mAnchor.X)
            mRec.Width = Math.Abs(e.X - mAnchor.X)

            mRec.Y = Math.Min(e.Y, mAnchor.Y)
            mRec.Height = Math.Abs(e.Y - mAnchor.Y)

            ' Invalidate triggers Paint so the rectangle follows the pointer.
            UctrlPanel1.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Redraws the selection rectangle over the background image on each repaint, with a thin pen.
    ''' Exceptions are ignored, so a failing draw shows nothing instead of a message on every
    ''' repaint.
    ''' </summary>
    Private Sub UctrlPanel1_Paint(sender As Object, e As PaintEventArgs) Handles UctrlPanel1.Paint

        Try

            Using pen As New Pen(Color.Tomato, 0.2F)
                With e.Graphics
                    .DrawRectangle(pen, mRec)
                    .Flush()
                End With
            End Using

        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Copies the current rectangle into rows of child bands only; top-band rows and the add row
    ''' are skipped. The band must have x, y, w and h columns. For example, after dragging from
    ''' (100,50) to (160,90), the row receives 100, 50, 60 and 40. The values stay pending until
    ''' ToolSave writes them.
    ''' </summary>
    Private Sub UltraGrid1_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow

        Try

            If (e.Row.IsDataRow AndAlso (e.Row.Band.Index > 0)) Then
                e.Row.Cells("x").Value = mRec.X
                e.Row.Cells("y").Value = mRec.Y
                e.Row.Cells("w").Value = mRec.Width
                e.Row.Cells("h").Value = mRec.Height
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the empty result table. Columns added by name only are of type String, and Name is
    ''' the primary key, so each parameter name can appear once.
    ''' </summary>
    Private Function GetDtPdfResult() As DataTable

        Dim dtPdfResult As New DataTable("PdfResult")
        With dtPdfResult
            .Columns.Add("Name")
            .Columns.Add("Value")
            .PrimaryKey = {.Columns("Name")}
        End With

        MyLocationTextExtractionStrategy.Localize(dtPdfResult)

        Return dtPdfResult

    End Function

End Class
