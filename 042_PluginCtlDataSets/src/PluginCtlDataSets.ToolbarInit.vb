' Defines the toolbar, popup menus and ribbon tabs for this control's UltraToolbarsManager, sets
' tool enabled states from application settings, and sets up UltraGrid1 over the "NcData" member
' of _objDs. Tools are declared once by key in a dictionary, and the popup menus, the docked bar
' and the ribbon groups refer to them by those keys. The three dictionaries go first to the plugin
' parent and then to UTbsMng.Init, together with a per-user XML path. Localization, the customize
' flag, the restore point and the event wrapper follow. The grid either loads a saved XML layout
' or builds a default one; only the default path then copies column visibility, order and width
' from the parent's grid.
Imports System.IO
Imports MelneNorResources
Imports EvteVik
Imports BrariTro
Imports MelneNor
Imports PluginIface
Imports Infragistics.Win

#Disable Warning CA1416 ' Validate platform compatibility
Partial Public Class PluginCtlDataSets
    Inherits System.Windows.Forms.UserControl

#Region "UltraToolbarsManager"
    '==========================================================================
    ' UltraToolbarsManager
    '==========================================================================

    Private Sub UltraTbsMngInit()
        ' Any exception is only shown in a message box with its stack trace and is not rethrown,
        ' so a failure part way leaves later steps undone, including the creation of
        ' _UTbsMngEvent.
        Try
            ' Tool definitions are keyed by name, and the menus, bar and ribbon below refer to
            ' these keys. Dictionary.Add throws on a duplicate key, which would end the whole
            ' setup in the Catch block.
            Dim objCUT As New Dictionary(Of String, cUT)
            ' These three constants are shared by every plain action tool below. Only the popup
            ' menus swap in enumToolType.PopupMenu, and every entry passes ToolIsVisible as False.
            Const ToolType = enumToolType.Action
            Const DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
            Const ToolIsVisible = False

            ' Only ToolCustomize (F4) and ToolRefresh (F5) get keyboard shortcuts; every other
            ' tool passes Shortcut.None.
            objCUT.Add("ToolCustomize", New cUT(ToolType, DisplayStyle, Shortcut.F4, ToolIsVisible))

            objCUT.Add("ToolRefresh", New cUT(ToolType, DisplayStyle, Shortcut.F5, ToolIsVisible))

            objCUT.Add("ToolReportXlsx", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))

            objCUT.Add("ToolSortOff", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolPropertyColumns", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolPropertyGrid", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolFilter", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolFiles", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolDeleteFromDb", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolZip", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolExplorer", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolClipboardCopy", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolFileRemove", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolWebBrowser", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolRowsEdit", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolDuplicateLink", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))
            objCUT.Add("ToolDuplicateRemove", New cUT(ToolType, DisplayStyle, Shortcut.None, ToolIsVisible))

            ' MenuPopupColumn1 and MenuPopupColumn2 hold the same single tool and differ only in
            ' its flag, True here and Default in the second version.
            objCUT.Add("MenuPopupColumn1", New cUT(enumToolType.PopupMenu, DisplayStyle, Shortcut.None, ToolIsVisible, New List(Of cUTP) From {
                    New cUTP("ToolSortOff", DefaultableBoolean.True)
                }))
            ' Matches MenuPopupProperty2 except for the flag on ToolSortOff, True here and Default
            ' there.
            objCUT.Add("MenuPopupProperty1", New cUT(enumToolType.PopupMenu, DisplayStyle, Shortcut.None, ToolIsVisible, New List(Of cUTP) From {
                    New cUTP("ToolSortOff", DefaultableBoolean.True),
                    New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                    New cUTP("ToolPropertyGrid", DefaultableBoolean.Default)
                }))
            ' Holds only ToolDeleteFromDb.
            objCUT.Add("MenuPopupRows1", New cUT(enumToolType.PopupMenu, DisplayStyle, Shortcut.None, ToolIsVisible, New List(Of cUTP) From {
                    New cUTP("ToolDeleteFromDb", DefaultableBoolean.True)
                }))

            objCUT.Add("MenuPopupColumn2", New cUT(enumToolType.PopupMenu, DisplayStyle, Shortcut.None, ToolIsVisible, New List(Of cUTP) From {
                    New cUTP("ToolSortOff", DefaultableBoolean.Default)
                }))
            objCUT.Add("MenuPopupProperty2", New cUT(enumToolType.PopupMenu, DisplayStyle, Shortcut.None, ToolIsVisible, New List(Of cUTP) From {
                    New cUTP("ToolSortOff", DefaultableBoolean.Default),
                    New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                    New cUTP("ToolPropertyGrid", DefaultableBoolean.Default)
                }))
            ' Five tools, each flagged True.
            objCUT.Add("MenuPopupCalls", New cUT(enumToolType.PopupMenu, DisplayStyle, Shortcut.None, ToolIsVisible, New List(Of cUTP) From {
                    New cUTP("ToolZip", DefaultableBoolean.True),
                    New cUTP("ToolExplorer", DefaultableBoolean.True),
                    New cUTP("ToolClipboardCopy", DefaultableBoolean.True),
                    New cUTP("ToolFileRemove", DefaultableBoolean.True),
                    New cUTP("ToolWebBrowser", DefaultableBoolean.True)
                }))

            ' A single bar, "TbBar", docked at the top. All of its tools are flagged True except
            ' the last one, ToolDuplicateRemove, which is flagged Default.
            Dim objCUB As New Dictionary(Of String, cUB)
            objCUB.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Top, 0, 0, False, False, New List(Of cUTP) From {
                    New cUTP("ToolFilter", DefaultableBoolean.True),
                    New cUTP("ToolFiles", DefaultableBoolean.True),
                    New cUTP("ToolRefresh", DefaultableBoolean.True),
                    New cUTP("ToolReportXlsx", DefaultableBoolean.True),
                    New cUTP("ToolRowsEdit", DefaultableBoolean.True),
                    New cUTP("ToolDuplicateLink", DefaultableBoolean.True),
                    New cUTP("ToolDuplicateRemove", DefaultableBoolean.Default)
                }))

            ' The ribbon tabs are built in a separate function so that this method stays focused
            ' on tools and bars.
            Dim objCURT As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' The same dictionary objects are passed here first and to UTbsMng.Init afterwards, so
            ' this call must stay ahead of Init.
            _pluginParent.PluginInit(objCUT, objCUB, objCURT,
                            _pluginParent.pluginCtlServices, Nothing, Nothing, 2, Nothing, Nothing, Nothing)

            ' The file name joins form name, control name and manager name. For example, _frmName
            ' "FrmMain" gives "FrmMain_PluginCtlDataSets_UltraToolbarsManager1.xml" under
            ' _ComDocsAppUserDir.
            Dim strUserAppDirUTbsMng As String = Path.Combine(_ComDocsAppUserDir,
                       String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, NameOf(UltraToolbarsManager1)))

            UTbsMng.Init(UltraToolbarsManager1, objCUT, objCUB, objCURT,
                                    strUserAppDirUTbsMng, New List(Of String))

            ' The control's own resources are applied under the name "PluginCtlDataSets" first,
            ' then the parent's localization runs over the same manager.
            UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.AssemblyResourceManager, "PluginCtlDataSets")
            _pluginParent.PluginLocalize(UltraToolbarsManager1, _pluginParent.pluginCtlServices, Nothing, Nothing)

            ' This is set after Init and both localization passes, so it is the value in force
            ' when the restore point below is taken.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

            ' The restore point records the manager's state after all of the setup above. The
            ' event wrapper is created only after that.
            UltraToolbarsManager1.CreateRestorePoint()
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch exc As Exception
            MsgBox(exc.Message & vbCrLf & exc.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds four ribbon tabs, each a cURT holding named groups of tool keys. Every cURT, cURTG
    ''' and cUTP here passes False. Each of the 17 action tools from objCUT appears in exactly one
    ''' group.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim objCURT As New Dictionary(Of String, cURT)

        Dim objGroupsTool As New Dictionary(Of String, cURTG)
        objGroupsTool.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP) From {
                    New cUTP("ToolZip", DefaultableBoolean.False),
                    New cUTP("ToolFileRemove", DefaultableBoolean.False),
                    New cUTP("ToolExplorer", DefaultableBoolean.False),
                    New cUTP("ToolRowsEdit", DefaultableBoolean.False),
                    New cUTP("ToolDuplicateLink", DefaultableBoolean.False),
                    New cUTP("ToolDuplicateRemove", DefaultableBoolean.False),
                    New cUTP("ToolRefresh", DefaultableBoolean.False)
                }))
        objGroupsTool.Add("RibbonTabTool_Clipboard", New cURTG(False, New List(Of cUTP) From {
                    New cUTP("ToolClipboardCopy", DefaultableBoolean.False)
                }))
        objGroupsTool.Add("RibbonTabTool_Export", New cURTG(False, New List(Of cUTP) From {
                    New cUTP("ToolDeleteFromDb", DefaultableBoolean.False)
                }))
        objGroupsTool.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP) From {
                    New cUTP("ToolFilter", DefaultableBoolean.False),
                    New cUTP("ToolSortOff", DefaultableBoolean.False)
                }))

        objCURT.Add("RibbonTabTool", New cURT(False, objGroupsTool))

        Dim objGroupsView As New Dictionary(Of String, cURTG)
        objGroupsView.Add("RibbonTabView_Ctl", New cURTG(False, New List(Of cUTP) From {
                                           New cUTP("ToolFiles", DefaultableBoolean.False),
                                           New cUTP("ToolWebBrowser", DefaultableBoolean.False)
                                                }))

        objCURT.Add("RibbonTabView", New cURT(False, objGroupsView))

        Dim objGroupsLayout As New Dictionary(Of String, cURTG)
        objGroupsLayout.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP) From {
                    New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                    New cUTP("ToolPropertyGrid", DefaultableBoolean.False)
                }))
        objGroupsLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP) From {
                    New cUTP("ToolCustomize", DefaultableBoolean.False)
                }))

        objCURT.Add("RibbonTabLayout", New cURT(False, objGroupsLayout))

        Dim objGroupsExtras As New Dictionary(Of String, cURTG)
        objGroupsExtras.Add("RibbonTabExtras_Report", New cURTG(False, New List(Of cUTP) From {
            New cUTP("ToolReportXlsx", DefaultableBoolean.False)
        }))

        objCURT.Add("RibbonTabExtras", New cURT(False, objGroupsExtras))

        Return objCURT
    End Function

    ''' <summary>
    ''' Enables or disables five tools from application settings, passing False as the fallback
    ''' value. Tools not present in the manager are skipped through Tools.Exists.
    ''' </summary>
    Public Sub UltraTbsMngToolsEnabled()
        Try

            Dim objUTbsMng = UltraToolbarsManager1

            Dim arrNamesTool() As String = {"ToolRowsEdit", "ToolDeleteFromDb", "ToolFileRemove"}
            ' Declared outside the loop because the For Each reuses this variable, and it is
            ' assigned again below for the two duplicate tools.
            Dim nameTool As String = String.Empty

            Dim boolEnabled As Boolean

            For Each nameTool In arrNamesTool
                If objUTbsMng.Tools.Exists(nameTool) Then
                    objUTbsMng.Tools(nameTool).SharedProps.Enabled = CBool(clsGlobal.AppSettings(nameTool, False))
                End If
            Next

            ' ToolDuplicateLink and ToolDuplicateRemove have no setting of their own and follow
            ' "ToolFileRemove". If that setting is True, all three tools end up enabled.
            boolEnabled = CBool(clsGlobal.AppSettings("ToolFileRemove", False))

            nameTool = "ToolDuplicateLink"
            If objUTbsMng.Tools.Exists(nameTool) Then
                objUTbsMng.Tools(nameTool).SharedProps.Enabled = boolEnabled
            End If

            nameTool = "ToolDuplicateRemove"
            If objUTbsMng.Tools.Exists(nameTool) Then
                objUTbsMng.Tools(nameTool).SharedProps.Enabled = boolEnabled
            End If

        Catch exc As Exception
            MsgBox(exc.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid1"
    '==========================================================================
    ' UltraGrid1
    '==========================================================================

    Private Sub UltraGrid1Init()
        ' Takes one of two paths. A saved layout file is loaded and the method returns early;
        ' otherwise a default layout is built, followed by the column copy from the parent grid.
        Try
            Dim strXmlPath As String
            ' Uses the same naming scheme as the toolbar file, ending in "_UltraGrid1.xml" here.
            strXmlPath = PathCombine(ComDocsAppUserDir,
                String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, UltraGrid1.Name))
            If File.Exists(strXmlPath) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""

                    ' On this path binding comes before LoadFromXml, while the default path sets
                    ' its Override values first and binds afterwards.
                    .SetDataBinding(_objDs, "NcData")

                    .DisplayLayout.LoadFromXml(strXmlPath)

                    Dim intRowHeight As Integer
                    ' The key is "<control name>.UltraGrid1.RowHeight", with 0 as the fallback.
                    ' Only a positive value is applied, and it changes the filter row height.
                    intRowHeight = CInt(clsGlobal.UserSettings(Me.Name & ".UltraGrid1.RowHeight", 0%))
                    If intRowHeight > 0% Then
                        .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    End If

                    ' The saved-layout path uses DefaultRowAppearanceGeneral, whereas the default
                    ' path uses DefaultRowAppearance.
                    DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.CamSettings)
                    UseFixedHeaders(UltraGrid1)

                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True
                End With
                ' Leaving here skips the column-copy loop at the end, so a saved layout keeps its
                ' own column visibility, positions and widths.
                Exit Sub
            Else

                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""

                    ' Vertical is set only before binding and is replaced by OutlookGroupBy
                    ' further down.
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                    ' The grid is read-only for rows: no adding, deleting or editing. Multi-cell
                    ' operations stay fully allowed.
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All

                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' Filter row cells are edited as text, default to "starts with", and refilter
                    ' on every cell value change.
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow

                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.StartsWith
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.StartsWith
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange

                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True
                    .DisplayLayout.Override.ExpansionIndicator = Infragistics.Win.UltraWinGrid.ShowExpansionIndicator.CheckOnExpand

                    DefaultRowAppearance(UltraGrid1, clsGlobal.CamSettings)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    ' The band and column lookups below assume that "NcData" gives band 0 a "Key"
                    ' column and band 1 an "Extension" column. If either lookup fails, the Catch
                    ' block reports it.
                    .SetDataBinding(_objDs, "NcData")

                    UseFixedHeaders(UltraGrid1)

                    ' Group rows show the mask, so a group with value "abc" and three rows reads
                    ' "abc: 3".
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
                    .DisplayLayout.GroupByBox.Style = Infragistics.Win.UltraWinGrid.GroupByBoxStyle.Compact
                    .DisplayLayout.Override.GroupByRowDescriptionMask = "[value]: [count]"
                    .DisplayLayout.GroupByBox.Hidden = False
                    .DisplayLayout.Bands(0%).GroupHeadersVisible = True

                    ' The arguments are descending False and groupBy True. Band 0 is therefore
                    ' grouped by Key in ascending order, which fills the group-by box.
                    .DisplayLayout.Bands(0%).SortedColumns.Add(.DisplayLayout.Bands(0).Columns("Key"), False, True)
                    ' The Extension column offers both StartsWith and EndsWith and defaults to
                    ' EndsWith, so typing "xml" matches values that end in "xml".
                    .DisplayLayout.Bands(1%).Columns("Extension").FilterOperatorDropDownItems =
                     Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.StartsWith _
                     Or Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.EndsWith
                    .DisplayLayout.Bands(1%).Columns("Extension").FilterOperatorDefaultValue =
                     Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.EndsWith

                End With
            End If

            ' For each band-0 column other than Key whose key also exists in the parent grid's
            ' band 0, this copies Hidden, VisiblePosition and Width. Columns the parent lacks keep
            ' the defaults set above.
            For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                If col.Key = "Key" Then Continue For
                If _pluginParent.objUltraGrid.DisplayLayout.Bands(0).Columns.Exists(col.Key) Then
                    Dim colSource = _pluginParent.objUltraGrid.DisplayLayout.Bands(0).Columns(col.Key)
                    col.Hidden = colSource.Hidden
                    col.Header.VisiblePosition = colSource.Header.VisiblePosition
                    col.Width = colSource.Width
                End If
            Next

        Catch exc As Exception
            MsgBox(exc.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
#Enable Warning CA1416 ' Validate platform compatibility
