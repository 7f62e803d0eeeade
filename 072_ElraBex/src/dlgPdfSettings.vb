' A dialog that shows the form fields of a PDF template in an editable grid, lets the user link
' them to keys from a camera parameter table, and writes the result back into the template or into
' an XML file beside it. On load it creates the three settings stores, restores the dock, toolbar
' and grid layouts from per-user XML files, creates both tables if the caller supplied none, binds
' the grid to DtPdf and fills it through DataLoad. Closing writes the same layout files back.
' Editing a key or parameter cell recomputes the row's PdfValue from DtCam via
' ElraBex.GetPdfValue, and the parameter cell's button inserts a key picked in dlgPdfSettingsCam
' as a "$(key)" token. Toolbar clicks are routed to DataOpen, DataLoad, DataSave and PdfView,
' which all work on the shared PdfTemplate path and the DtPdf table.
Imports System.IO
Imports MelneNor
Imports EvteVik.EvteVik
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Public Class dlgPdfSettings

    ''' <summary>
    ''' Created at the end of UltraTbsMngInit and kept in a field so the helper stays referenced for
    ''' as long as the dialog exists.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' Grid data source. A caller may set it before showing the dialog; otherwise Load creates it.
    ''' UltraGrid1Init and AfterCellUpdate address the columns PdfKey, PdfFieldType,
    ''' PdfAppearanceStates, PdfParameter, PdfValue and PdfTooltip by name, so the table must
    ''' contain them.
    ''' </summary>
    Public DtPdf As System.Data.DataTable = Nothing 'Tabelle mit Pdf-Parametern
    ''' <summary>
    ''' Passed to TplPdfLoad, to GetPdfValue for every value recomputation, and to dlgPdfSettingsCam
    ''' as its key list. Created by GetDataTableCam when the caller left it Nothing.
    ''' </summary>
    Public DtCam As System.Data.DataTable = Nothing 'Tabelle mit Kameraspezifischen Parametern
    ''' <summary>
    ''' Only used as the fallback start folder in DataOpen when PdfTemplate does not point to an
    ''' existing file.
    ''' </summary>
    Public PdfDir As String = String.Empty
    ''' <summary>
    ''' Full path of the template; empty means none chosen. It appears in the window and browser
    ''' pane titles and is handed to TplPdfLoad, TplPdfSave and PdfSave. DataSave derives the
    ''' companion XML path from it, and DataOpen replaces it.
    ''' </summary>
    Public PdfTemplate As String = String.Empty

#Region "Form Events"
  '-----------------------------------------------------------------------
  '- Form Events
  '-----------------------------------------------------------------------
  Private Sub dlgPdfSettings_Load(sender As Object, e As EventArgs) _
      Handles MyBase.Load

    Try
      ' The stores are created anew on every load, replacing the global instances. StU must exist
      ' before LayoutLoad and is the store FormClosing saves; StACam feeds the row appearance
      ' helpers in UltraGrid1Init.
      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam())
      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile())
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile())
      'Resources
      Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "PDF-Einstellungen - [{0}]", New Object() {PdfTemplate})
      Me.Icon = clsGlobal.Rm.GetIcon("ToolSettings")
      'Layout
      MyForm.LayoutLoad(Me, clsGlobal.StU)
      UltraDockManagerInit()
      UltraTbsMngInit()
      ' Both tables must exist before UltraGrid1Init binds DtPdf and before DataLoad fills them. A
      ' table supplied by the caller is kept unchanged.
      If Me.DtPdf Is Nothing Then Me.DtPdf = ElraBex.GetDataTablePdf()
      If Me.DtCam Is Nothing Then Me.DtCam = ElraBex.GetDataTableCam()
      ' UltraGrid1Init looks up columns by key. If one is missing, it reports the exception and
      ' returns False. That result is ignored here, so DataLoad still runs.
      UltraGrid1Init()
      DataLoad()
      ' Set after the dock layout may have been restored from XML, so this localized caption takes
      ' effect last. PdfView later appends the template path to it.
      Me.UltraDockManager1.PaneFromControl(Me.WebBrowser1).Text = clsGlobal.Rm.GetString("WebBrowser_Text", "WebBrowser")
    Catch ex As Exception
      ' A failure at any step is shown with the full exception text. The dialog still opens with
      ' whatever was initialized before that step.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
    End Try

  End Sub
  '  
  Private Sub dlgPdfSettings_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) _
      Handles MyBase.FormClosing

    Try
      ' The layout XML files below are written only when the global save flag is set and layout
      ' removal is not flagged. When removal is flagged, existing files are left untouched.
      MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)
      If Not clsGlobal.bolLayoutRemove AndAlso clsGlobal.LayoutSave Then
        '
        Dim xmlLayout As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, "UltraDockManager1"))
        Me.UltraDockManager1.SaveAsXML(xmlLayout)
        '
        xmlLayout = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, "UltraToolbarsManager1"))
        Me.UltraToolbarsManager1.SaveAsXml(xmlLayout, True)
        '
        xmlLayout = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, Me.UltraGrid1.Name))
        Me.UltraGrid1.DisplayLayout.SaveAsXml(xmlLayout)
        ' The filter row height is stored separately under "<form name>.UltraGrid1.RowHeight".
        ' UltraGrid1Init reapplies it after loading the grid XML.
        clsGlobal.StU.Item(Me.Name & ".UltraGrid1.RowHeight", Nothing) = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height
      End If
      ' Runs whether or not layouts were written, so StU changes made by LayoutSave are always
      ' persisted.
      clsGlobal.StU.Save()
      clsGlobal.RmI.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
    End Try

  End Sub

  Private Sub UltraDockManagerInit()

    Try
      ' EndUpdate sits in Finally, so the dock manager leaves update mode even when LoadFromXML
      ' throws on a damaged file.
      UDockMng.SuspendSTAThreadWarning(Me.UltraDockManager1)
      Me.UltraDockManager1.BeginUpdate()
      Dim xmlLayout As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, "UltraDockManager1"))
      ' Without a saved file, only the drag window style is set and the designer layout stays in
      ' effect.
      If File.Exists(xmlLayout) Then
        Me.UltraDockManager1.LoadFromXML(xmlLayout)
      Else
        Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UltraDockManager1.EndUpdate()
    End Try

  End Sub

  Private Sub UltraTbsMngInit()

    Try

      ' Keys here must match the strings compared in ToolClick and the keys listed in
      ' UltraTbsMngInitRibbon. The popup "MenuPopupProperty" holds only ToolCustomize and is the
      ' menu MouseUp opens on right clicks.
      Dim aUT As New Dictionary(Of String, cUT) 'Key, UT
      'Toolbar
      aUT.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
      aUT.Add("ToolWebBrowser", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      aUT.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F5, False, Nothing))
      aUT.Add("ToolOpen", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      aUT.Add("ToolSave", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      aUT.Add("ToolFilterOff", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      aUT.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      aUT.Add("ToolClose", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
      aUT.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP)({
                                                                      New cUTP("ToolCustomize", DefaultableBoolean.True)
                                                                    })))
      'Aufteilung der Tools zu den Toolbars
      Dim metaTbB_Key_Prefix As String = "Tool" 'Tool-Keys beginnen mit diesem Schlüssel
      Dim aUB As New Dictionary(Of String, cUB) 'Key, _UB
      Dim _aUTP As New List(Of cUTP)
      ' The eight entries whose keys start with "Tool" qualify. MenuPopupProperty does not, so the
      ' popup never lands on the toolbar.
      For Each kvp As KeyValuePair(Of String, cUT) In aUT
        If kvp.Key.StartsWith(metaTbB_Key_Prefix) Then _aUTP.Add(New cUTP(kvp.Key, DefaultableBoolean.False))
      Next
      ' A single toolbar, docked on the right, carries every Tool entry collected above.
      aUB.Add("TbBar", New cUB(DockedPosition.Right, 0, 0, False, False, _aUTP))
      '
      'Aufteilung der Tools zu den Ribbongroups
      Dim aURT As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon() 'Ribbontabs
      Dim metaInitTool As New List(Of String)({"ToolSave"}) 'Alle initiell anzuzeigenden Tools
      'Grid-Update
      Dim layoutpath As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, "UltraToolbarsManager1"))
      ' The layout path is the same file FormClosing writes with SaveAsXml, so the toolbar state
      ' round-trips between sessions.
      UTbsMng.Init(Me.UltraToolbarsManager1, aUT, aUB, aURT, layoutpath, metaInitTool)
      '
      UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.RmI, "ElraBex") 'Resources nach Strings durchsuchen, die mit diesem String beginnen
      'Toolbars einzeln konfigurierbar machen. Context-Menü für die einzelnenToolbars ist dann verfügbar.
      Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
      ' Taken after all tools are created, localized and made customizable, so the restore point
      ' captures that finished state.
      Me.UltraToolbarsManager1.CreateRestorePoint() 'Hierdurch wird den zuletzt gespeicherten Status gesetzt
      '
      _UTbsMngEvent = New UTbsMngEvent(Me.UltraToolbarsManager1)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
    End Try

  End Sub

  ''' <summary>
  ''' Builds four ribbon tabs (file, tool, view, layout), each holding groups of tool keys. Every
  ''' key used here must also be defined in the aUT dictionary of UltraTbsMngInit.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)

    ' The function name serves as the return variable. Each Add below fills it, and End Function
    ' returns it.
    UltraTbsMngInitRibbon = New Dictionary(Of String, cURT) 'Hier als RetVal

    'Hier alle RibbonGroupTools festlegen, die angezeigt werden sollen
    'entsprechend ihrere Sichtbarkeit in den OptionSets

    'Fileaktions-RibbonTab
    Dim URTGa As New Dictionary(Of String, cURTG)
    URTGa.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP)({
                                                                      New cUTP("ToolOpen", DefaultableBoolean.False),
                                                                      New cUTP("ToolClose", DefaultableBoolean.False)
                                                                    })))
    UltraTbsMngInitRibbon.Add("RibbonTabFile", New cURT(False, URTGa))
    'Toolaktions-RibbonTab
    Dim URTGb As New Dictionary(Of String, cURTG)
    URTGb.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)({
                                                                        New cUTP("ToolSave", DefaultableBoolean.False),
                                                                        New cUTP("ToolRowsRefresh", DefaultableBoolean.False)
                                                                      })))
    URTGb.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)({
                                                                        New cUTP("ToolSortOff", DefaultableBoolean.False),
                                                                        New cUTP("ToolFilterOff", DefaultableBoolean.False)
                                                                      })))
    UltraTbsMngInitRibbon.Add("RibbonTabTool", New cURT(False, URTGb))
    'TopView-RibbonTab
    Dim URTGc As New Dictionary(Of String, cURTG)
    URTGc.Add("RibbonTabView_Ctl", New cURTG(False, New List(Of cUTP)({
                                                                      New cUTP("ToolWebBrowser", DefaultableBoolean.False)
                                                                    })))
    UltraTbsMngInitRibbon.Add("RibbonTabView", New cURT(False, URTGc))
    'Layoutaktions-RibbonTab
    Dim URTGd As New Dictionary(Of String, cURTG)
    URTGd.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({
                                                                      New cUTP("ToolCustomize", DefaultableBoolean.False)
                                                                    })))
    UltraTbsMngInitRibbon.Add("RibbonTabLayout", New cURT(False, URTGd))

  End Function
#End Region

#Region "Form UltraGrid1"
    '-----------------------------------------------------------------------
    '- UltraGrid1
    '-----------------------------------------------------------------------
    Private Function UltraGrid1Init() As Boolean

        Try

            Dim xmlLayout As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, Me.UltraGrid1.Name))

            ' With a saved layout, the grid is bound first and the layout loaded onto it.
            ' Afterwards the edit rules (no adding, no deleting, updates allowed, filter trigger
            ' and operator) are set again, so these values win over whatever the XML contains.
            ' Without a file, every display default is set explicitly.
            If File.Exists(xmlLayout) Then
                'Layout wiederherstellen
                With Me.UltraGrid1
                    .Dock = System.Windows.Forms.DockStyle.Fill
                    .Text = ""
                    'Grid-Update
                    .DataSource = Me.DtPdf
                    .DisplayLayout.LoadFromXml(xmlLayout)
                    ' The default 0 means nothing was stored. Only a positive height is applied,
                    ' so 0 or a negative value keeps the height from the XML.
                    Dim _RowHeight As Integer = CInt(clsGlobal.StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0))
                    If _RowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = _RowHeight
                    End If
                    ' OnCellChange pushes each edited cell value into the DataRow right away.
                    ' AfterCellUpdate then recomputes PdfValue per edit instead of per row.
                    .UpdateMode = UpdateMode.OnCellChange
                    ' If a row update is cancelled, the edited values and the active row are kept
                    ' rather than reset.
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    ' This branch uses the general appearance helper, the other branch uses
                    ' DefaultRowAppearance; both read the camera settings store.
                    UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, clsGlobal.StACam)
                    UGrid.UseFixedHeaders(Me.UltraGrid1)
                End With
            Else
                'Den Spaltenkopf sichtbar machen
                'Die Datensätze nicht sortieren
                'RowSelectors sichtbar
                With Me.UltraGrid1
                    .Dock = System.Windows.Forms.DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                    .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                    .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
                    .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.Cell
                    .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    ' LoadOnDemand creates grid rows only as they are scrolled into view.
                    .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                    UGrid.DefaultRowAppearance(Me.UltraGrid1, clsGlobal.StACam)
                    .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None 'Alle Spalten horizontal scrollbar
                    .DisplayLayout.MaxColScrollRegions = 1 'Keine Trennung des Grids in Regionen
                    .DisplayLayout.MaxRowScrollRegions = 1 'Keine Trennung des Grids in Regionen
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.UseFixedHeaders = True
                    'Grid-Update
                    .DataSource = Me.DtPdf
                    UGrid.UseFixedHeaders(Me.UltraGrid1)
                End With
            End If

            With Me.UltraGrid1
                'Anzeige eines DropDowns für die Spaltenselektion. Hier nur eine Liste (Stil=DropDownList). Für eine Editierung in der Zelle müßte noch StyleSet hinzugefügt werden.
                .DisplayLayout.ValueLists.Clear()
                .DisplayLayout.ValueLists.Add("PdfFieldType")
                ' Stored values 0 to 7 map to localized display texts. A value outside that range
                ' gets no text from this list.
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(0, clsGlobal.RmI.GetString("PdfFieldType_0", "0 - NONE"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(1, clsGlobal.RmI.GetString("PdfFieldType_1", "1 - PUSHBUTTON"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(2, clsGlobal.RmI.GetString("PdfFieldType_2", "2 - CHECKBOX"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(3, clsGlobal.RmI.GetString("PdfFieldType_3", "3 - RADIOBUTTON"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(4, clsGlobal.RmI.GetString("PdfFieldType_4", "4 - TEXT"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(5, clsGlobal.RmI.GetString("PdfFieldType_5", "5 - LIST"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(6, clsGlobal.RmI.GetString("PdfFieldType_6", "6 - COMBO"))
                .DisplayLayout.ValueLists("PdfFieldType").ValueListItems.Add(7, clsGlobal.RmI.GetString("PdfFieldType_7", "7 - SIGNATURE"))
                ' As DropDownList, the column can only take listed items. Because the column is
                ' disabled below, the list mainly turns the stored integer into readable text.
                .DisplayLayout.Bands(0).Columns("PdfFieldType").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("PdfFieldType").ValueList = .DisplayLayout.ValueLists("PdfFieldType")
                .DisplayLayout.Bands(0).Columns("PdfParameter").CellMultiLine = Infragistics.Win.DefaultableBoolean.True
                ' EditButton shows a button in each parameter cell. Its click raises
                ' ClickCellButton, which inserts a camera key; CellMultiLine lets the parameter
                ' text span lines.
                .DisplayLayout.Bands(0).Columns("PdfParameter").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                ' PdfKey, PdfParameter and PdfTooltip are editable. PdfFieldType,
                ' PdfAppearanceStates and PdfValue are disabled because their values come from
                ' loading or from AfterCellUpdate.
                .DisplayLayout.Bands(0).Columns("PdfKey").CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                .DisplayLayout.Bands(0).Columns("PdfFieldType").CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
                .DisplayLayout.Bands(0).Columns("PdfAppearanceStates").CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
                .DisplayLayout.Bands(0).Columns("PdfParameter").CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                .DisplayLayout.Bands(0).Columns("PdfValue").CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
                .DisplayLayout.Bands(0).Columns("PdfTooltip").CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
            End With
            ' Reached only when every column lookup above succeeded. A missing column throws and
            ' leads to False.
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
        End Try

    End Function
    '
    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As CellEventArgs) _
        Handles UltraGrid1.ClickCellButton 'Für DropDownEdit-Spalten
        Try
            If Me.UltraGrid1.ActiveCell Is Nothing Then Exit Try
            ' The cast needs a text-based editor on the active cell, as the EditButton column has.
            ' The selection is read from this text box after the modal dialog closes.
            Dim txtBx As EmbeddableTextBox = CType(Me.UltraGrid1.ActiveCell.EditorResolved, EditorWithText).TextBox

            Dim dlg As New dlgPdfSettingsCam()
            dlg.Dt = Me.DtCam
            ' Only OK inserts anything; Cancel or closing the picker leaves the text unchanged.
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim sValue As String = dlg.Key
                Dim iIndex As Integer = txtBx.SelectionStart
                Dim iLen As Integer = txtBx.SelectionLength
                ' Selected text is replaced by the token. Example: text "abcdef", SelectionStart
                ' 2, SelectionLength 2, key K. Removing gives "abef"; inserting "$(K)" at 2 gives
                ' "ab$(K)ef"; the caret moves to 2 + 4 = 6, just after the token.
                If iLen > 0 Then
                    txtBx.Text = txtBx.Text.Remove(iIndex, iLen)
                    txtBx.SelectionStart = iIndex
                End If
                Dim iStart As Integer = txtBx.SelectionStart
                Dim sInsertText As String = String.Format("$({0})", sValue)
                txtBx.Text = txtBx.Text.Insert(iStart, sInsertText)
                txtBx.SelectionStart = iStart + sInsertText.Length
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    '
    Private Sub UltraGrid1_AfterExitEditMode(sender As Object, e As EventArgs) _
      Handles UltraGrid1.AfterExitEditMode
        Try
            Dim aug As UltraGrid = CType(sender, UltraGrid)
            ' Nothing happens without an active row, on non-data rows such as the filter row, or
            ' without an active cell.
            If aug.ActiveRow Is Nothing Then Exit Try
            If Not aug.ActiveRow.IsDataRow Then Exit Try
            If aug.ActiveCell Is Nothing Then Exit Try
            ' For the parameter cell's editor, word wrap is turned off and multiline on, so
            ' parameter lines stay intact instead of wrapping at the cell width.
            If aug.ActiveCell.Column.Key = "PdfParameter" Then
                Dim txtBx As EmbeddableTextBox = CType(Me.UltraGrid1.ActiveCell.EditorResolved, EditorWithText).TextBox
                txtBx.WordWrap = False
                Dim sKey As String = aug.ActiveRow.Cells("PdfKey").Value.ToString
                txtBx.Multiline = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    '
    Private Sub UltraGrid1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
        Handles UltraGrid1.MouseUp
        Try
            Dim aug As UltraGrid = DirectCast(sender, UltraGrid)
            ' The element under the mouse at release. GetContext returns Nothing when that element
            ' is not inside a column header or a cell.
            Dim element As UIElement = aug.DisplayLayout.UIElement.LastElementEntered
            If element Is Nothing Then Exit Try
            Dim hitColumnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(element.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim cell As UltraGridCell = CType(element.GetContext(GetType(UltraGridCell)), UltraGridCell)
            ' A click outside any cell ends edit mode, which commits the pending cell value.
            If cell Is Nothing Then aug.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode) 'Verlassen aus dem Edit-Status beim Klick au suserhalb des Edit-Bereichs

            ' A right click on the row selector header, a region intersection or the row area
            ' opens the property popup.
            If (TypeOf element Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement) _
              Or (TypeOf element Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement) _
              Or (TypeOf element Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement) Then
                If e.Button = MouseButtons.Right Then
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf element Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                'Rechte Maustaste: Sofort anzeigen. Bei einfachem Linksklick Datensatz updaten.
                If e.Button = MouseButtons.Right Then
                    ' The popup shown on a row selector depends on the grid's active row and is
                    ' limited to top-band rows.
                    Dim selectedRow As UltraGridRow = aug.ActiveRow
                    If selectedRow Is Nothing Then Exit Try
                    If selectedRow.Band.Index = 0 Then Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                Else
                    ' Any other button on a row selector commits pending edits to DtPdf.
                    Me.UltraGrid1.UpdateData()
                End If
            ElseIf TypeOf element Is TextUIElement And hitColumnHeader IsNot Nothing Then
                If e.Button = MouseButtons.Right Then
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    '
    Private Sub UltraGrid1_CellChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) _
      Handles UltraGrid1.CellChange
    End Sub
    '
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As CellEventArgs) _
      Handles UltraGrid1.AfterCellUpdate
        Try
            Dim strOld As String = String.Empty
            Dim fieldtype As Integer = 0
            Dim StateFilter As String = String.Empty
            Dim key As String = String.Empty
            Dim parameter As String = String.Empty
            Dim Value As String = String.Empty

            ' Filter row and other non-data cells also raise this event. They are skipped so no
            ' lookups run against them.
            If e.Cell.IsDataCell Then

                ' A changed key recomputes the parameter and value from DtCam. Without a value
                ' list the cell value is the key; with one but no selected item, both are cleared.
                If e.Cell.Column.Key = "PdfKey" Then
                    Dim vl As IValueList = e.Cell.ValueListResolved
                    ' Minus one stands both for "no value list" and "no selected item". The vl
                    ' check on the next line tells the two apart.
                    Dim iVL As Integer = If(vl Is Nothing, -1, vl.SelectedItemIndex)
                    If iVL = -1 AndAlso vl IsNot Nothing Then
                        parameter = String.Empty
                        Value = String.Empty
                    Else
                        key = If(vl Is Nothing, e.Cell.Value.ToString, CStr(vl.GetValue(iVL))) 'Aktuell hinzugefügter Schlüssel, der dazugehörige Wert kann ggf. gesucht werden
                        ' CInt fails on a DBNull field type. The exception goes to the handler
                        ' below, and PdfParameter and PdfValue stay unchanged.
                        fieldtype = CInt(e.Cell.Row.Cells("PdfFieldType").Value)
                        StateFilter = e.Cell.Row.Cells("PdfAppearanceStates").Value.ToString
                        parameter = e.Cell.Row.Cells("PdfParameter").Value.ToString
                        ' The row's current parameter is passed along and written back unchanged.
                        ' Only PdfValue actually changes in this path.
                        Value = ElraBex.GetPdfValue(key, fieldtype, StateFilter, parameter, DtCam)
                    End If
                    e.Cell.Row.Cells("PdfParameter").Value = parameter
                    e.Cell.Row.Cells("PdfValue").Value = Value
                ElseIf e.Cell.Column.Key = "PdfParameter" Then
                    ' Here the parameter is read from the cell's Text, its displayed content,
                    ' while key, field type and state filter come from the stored values.
                    key = e.Cell.Row.Cells("PdfKey").Value.ToString
                    fieldtype = CInt(e.Cell.Row.Cells("PdfFieldType").Value)
                    StateFilter = e.Cell.Row.Cells("PdfAppearanceStates").Value.ToString
                    parameter = e.Cell.Row.Cells("PdfParameter").Text
                    Value = ElraBex.GetPdfValue(key, fieldtype, StateFilter, parameter, DtCam)
                    e.Cell.Row.Cells("PdfValue").Value = Value
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try

    End Sub
    '
    Private Sub UltraGrid1_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A selects all through the shared helper rather than the grid's own key
            ' handling.
            If e.Control And e.KeyCode = Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            End If
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    '
#End Region

#Region "Grid DataBound"
    '-----------------------------------------------------------------------
    '- Grid DataBound Dock
    '-----------------------------------------------------------------------
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' An empty key leaves early. Keys not listed below, such as the popup menu's, fall
            ' through without action.
            If e.Tool.Key = "" Then Exit Try
            If e.Tool.Key = "ToolCustomize" Then
                Me.UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                ' Reloads from the current PdfTemplate directly, without the save prompt used by
                ' DataSave.
                DataLoad()
            ElseIf e.Tool.Key = "ToolOpen" Then
                DataOpen()
            ElseIf e.Tool.Key = "ToolSave" Then
                DataSave()
            ElseIf e.Tool.Key = "ToolWebBrowser" Then
                PdfView()
            ElseIf e.Tool.Key = "ToolFilterOff" Then
                UGrid.ClearAllFilters(Me.UltraGrid1)
                ' A follow-up helper runs right after the filters are cleared.
                UGrid.AfterClearAllFilters(Me.UltraGrid1)
            ElseIf e.Tool.Key = "ToolSortOff" Then
                UGrid.ClearAllSortedColumns(Me.UltraGrid1)
            ElseIf e.Tool.Key = "ToolClose" Then
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    '
    Private Sub DataOpen()
        Try
            ' Start folder: the template's folder if that file exists, otherwise PdfDir if that
            ' folder exists, otherwise the dialog's default.
            Dim OpenFileDialog1 As New OpenFileDialog
            OpenFileDialog1.CheckFileExists = True
            OpenFileDialog1.Filter = clsGlobal.RmI.GetString("OFD_Pdf", "PDF|*.pdf")
            If PdfTemplate.Length > 0 AndAlso File.Exists(PdfTemplate) Then
                OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(PdfTemplate)
            ElseIf PdfDir.Length > 0 AndAlso Directory.Exists(PdfDir) Then
                OpenFileDialog1.InitialDirectory = PdfDir
            End If
            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The path changes only on OK. DataLoad then refreshes the title and the tables
                ' from the new file.
                PdfTemplate = OpenFileDialog1.FileName
                DataLoad()
            End If
            OpenFileDialog1.Dispose()
            OpenFileDialog1 = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '
    Private Sub DataLoad()
        Try
            ' Rebuilds the title with the current template, so it stays correct after DataOpen.
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "PDF-Einstellungen - [{0}]", New Object() {PdfTemplate})
            ' Both bound tables are handed over with the template path, so the grid shows whatever
            ' this call puts into DtPdf.
            ElraBex.TplPdfLoad(PdfTemplate, Me.DtPdf, Me.DtCam)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '
    Private Sub DataSave()
        Try
            ' Commits an unfinished cell edit into DtPdf first. Without it, GetChanges would miss
            ' the edit and the save could be skipped.
            Me.UltraGrid1.UpdateData()
            If Me.DtPdf Is Nothing Then Exit Try
            ' No pending changes means no prompt and no write.
            If Me.DtPdf.GetChanges Is Nothing Then Exit Try
            Me.UseWaitCursor = True

            Dim dicPdfKey As New Dictionary(Of String, String)
            Dim dicPdfTu As New Dictionary(Of String, String)
            ' Fills the maps of renamed keys and changed tooltips from DtPdf. The result decides the
            ' target: True writes into the PDF template itself, False writes the companion XML only.
            Dim binupdate As Boolean = ElraBex.GetDicPdfChanges(Me.DtPdf, dicPdfKey, dicPdfTu)

            Dim strmsg As String = clsGlobal.Rm.GetString("Msg_Save_Xml", "Änderungen in XML-Datei zu PDF-Vorlagedatei speichern?")
            If binupdate Then strmsg = clsGlobal.Rm.GetString("Msg_Save_Pdf", "Änderungen in PDF-Vorlagedatei speichern?")
            ' Yes writes, then AcceptChanges so the next save sees no pending changes. No calls
            ' RejectChanges, which reverts every edit in DtPdf and in the bound grid. Cancel
            ' leaves the changes pending for a later save.
            Select Case MsgBox(strmsg, MsgBoxStyle.YesNoCancel, clsGlobal.Rm.GetString("Msg_Question", "Frage"))
                Case MsgBoxResult.Yes
                    If binupdate Then
                        ElraBex.TplPdfSave(PdfTemplate, dicPdfKey, dicPdfTu)
                    Else
                        ' The XML sits next to the template under the same base name, for example
                        ' "form.pdf" becomes "form.xml".
                        Dim strXml As String = Path.ChangeExtension(PdfTemplate, ".xml")
                        ' IgnoreSchema writes only the row data, without an inline schema.
                        Me.DtPdf.WriteXml(strXml, XmlWriteMode.IgnoreSchema)
                    End If
                    Me.DtPdf.AcceptChanges()
                Case MsgBoxResult.No
                    Me.DtPdf.RejectChanges()
                Case MsgBoxResult.Cancel
            End Select

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Runs on the early Exit Try paths as well, so the wait cursor never stays on.
            Me.UseWaitCursor = False
        End Try
    End Sub
    '
    Private Sub PdfView()
        Try
            ' Commits the active edit, so the preview reflects the values currently in the grid.
            Me.UltraGrid1.UpdateData()
            Me.UseWaitCursor = True
            If Me.UltraDockManager1.PaneFromControl(Me.WebBrowser1).IsVisible = False Then
                Me.UltraDockManager1.PaneFromControl(Me.WebBrowser1).Show()
            End If
            Me.UltraDockManager1.PaneFromControl(Me.WebBrowser1).Text = clsGlobal.Rm.GetString("WebBrowser_Text", "WebBrowser") & String.Format(" - [{0}]", PdfTemplate)
            ' The browser is cleared before the preview file is deleted and rewritten.
            clsWebBrowser.WebBrowserClear(Me.WebBrowser1)

            ' The preview copy goes to the internet cache folder under the template's file name.
            ' An older copy is deleted first, so PdfSave writes a fresh file.
            Dim pdf As String = PathCombine(InternetCache(), Path.GetFileName(PdfTemplate))
            If File.Exists(pdf) Then FileDelete(pdf, False)

            ' The browser navigates only when PdfSave reports success; otherwise the pane stays
            ' empty after the clear above.
            If ElraBex.PdfSave(PdfTemplate, pdf, Me.DtPdf, ElraBex.EnumPdfSettingsCam.Non) Then
                Me.WebBrowser1.Navigate(clsWebBrowser.GetWebBrowserFile(pdf))
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub
    '
    Private Sub UltraDockManager1_PaneHidden(sender As Object, e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
        Try
            ' Hiding the browser pane clears its content. The comparison depends on the pane key
            ' being exactly "WebBrowser1".
            If e.Pane.Key = "WebBrowser1" Then clsWebBrowser.WebBrowserClear(Me.WebBrowser1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
        End Try
    End Sub
    '
#End Region

End Class
