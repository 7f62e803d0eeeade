' Provides find and replace for a separate target UltraGrid. A one-row conditions grid holds the
' search text, the replacement, the scope, the match mode and the case option, and toolbar tools
' start Find, Replace or Replace All, or cancel a search. A host calls Init with the target grid
' and folders and then LoadLayout, which builds resources, the toolbar and the conditions grid,
' reloads saved conditions and fills the scope list; SaveLayout writes them back. Committed edits
' in the conditions grid are copied into private fields by AfterDataUpdate, and
' GridDataFindReplace reads only those fields. The search walks the target grid cell by cell
' through GetNextCell and GetNextRow, which wrap around, and it stops when the current cell's key
' equals the starting cell's key.
Imports System.IO
Imports EvteVik.EvteVik
Imports Infragistics.Win.UltraWinGrid
Imports MelneNorResources
Imports MelneNor

Public Class QuadaVo

#Region "class variables for form"
    ''' <summary>
    ''' Holds the UTbsMngEvent object that UltraTbsMngInit creates for UltraToolbarsManager1;
    ''' nothing else in this class reads it.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    Private _rm As MelneNorResourceManager
    Private _frmName As String = ""
    ''' <summary>
    ''' Folder for every saved XML file (toolbar layout, grid layout and condition data). The file
    ''' names all follow "{_frmName}_{Me.Name}_...", so instances on different forms or with
    ''' different control names keep separate files.
    ''' </summary>
    Private _ComDocsAppDir As String = ""
    Private _ComDocsAppUserDir As String = ""

#End Region

#Region "class variables for UserControl"
    ''' <summary>
    ''' The grid that is searched, as set by Init. UltraGrid1 is only the conditions grid.
    ''' WithEvents lets column moves in this grid rebuild the FindIn list.
    ''' </summary>
    Private WithEvents _UltraGrid As UltraGrid
    Private _DataSet As DataSet
    ''' <summary>
    ''' These fields mirror the single condition row. AfterDataUpdate refreshes them, and the find
    ''' and replace code reads them instead of the grid cells.
    ''' </summary>
    Private _strFind As String = ""
    Private _strReplace As String = ""
    ''' <summary>
    ''' Decoded form of _strFindIn, which is "Table", "Band_{band}" or "Column_{band}_{column}". In
    ''' _intFindInBand and _intFindInCol, -1 means that level is not restricted.
    ''' </summary>
    Private _intFindIn As _enumFindIn = _enumFindIn.findInTable
    Private _strFindIn As String = "Table"
    Private _intFindInBand As Integer = -1
    Private _intFindInCol As Integer = -1
    Private _intCompare As _enumCompare = _enumCompare.comparePart
    Private _bolCaseSensitive As Boolean = False
    ''' <summary>
    ''' The ToolFindCancel click sets this, GridDataFindReplace clears it when a search starts, and
    ''' the search loop checks it after each cell.
    ''' </summary>
    Private _bolFindCancel As Boolean = False

#Region "language"
    ''' <summary>
    ''' Format strings whose {0} receives a band key when the FindIn list is built. LoadLayout
    ''' replaces them from resources.
    ''' </summary>
    Private _MsgTable As String = "Table: {0}"
    Private _MsgBand As String = "Band: {0}"
#End Region

#End Region

#Region "language"
    Private _MsgInformation As String = "Information"
    Private _MsgReady As String = "Ready!"
#End Region


#Region "ResourceManagerInit"
    ''' <summary>
    ''' Creates the resource manager from EvteVik.AsmName plus ".Resources" in EvteVik.ResDir(). If
    ''' this fails, _rm stays Nothing, the first GetString in LoadLayout raises, and LoadLayout ends
    ''' in its handler.
    ''' </summary>
    Private Sub ResourceManagerInit()
        Try
            Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
            Dim strAsmName As String = asm.GetName.Name '"QuadaVo"
            _rm = New MelneNorResourceManager(EvteVik.AsmName & ".Resources",
                                            EvteVik.ResDir(), False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region 'ResourceManagerInit

#Region "UltraTbsMngInit()"
    Private Sub UltraTbsMngInit()
        Try
            ' Tool definitions keyed by tool key. The keys must match the Select Case in
            ' UltraToolbarsManager1_ToolClick and the names used in the toolbar and ribbon lists.
            ' ToolCustomize is the only tool with a shortcut (F4), which ShortcutKeyProcessed also
            ' resolves.
            Dim root As New Dictionary(Of String, cUT) From {
                {"ToolCustomize", New cUT(enumToolType.ToolTypeButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.F4, False, Nothing)},
                {"ToolFindOn", New cUT(enumToolType.ToolTypeStateButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing)},
                {"ToolFind", New cUT(enumToolType.ToolTypeButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing)},
                {"ToolReplace", New cUT(enumToolType.ToolTypeButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing)},
                {"ToolReplaceAll", New cUT(enumToolType.ToolTypeButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing)},
                {"ToolFindCancel", New cUT(enumToolType.ToolTypeButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing)}
            }

#Region "UtbsMngUbsDic"
            ' One toolbar, "TbBar", docked at the top, listing all six tools by key.
            Dim UbsDic As New Dictionary(Of String, cUB) From {
                {"TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Top, -1, -1, False, False,
                    New List(Of cUTP)({New cUTP("ToolFindOn", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolFind", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolReplace", Infragistics.Win.DefaultableBoolean.Default),
                    New cUTP("ToolReplaceAll", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolFindCancel", Infragistics.Win.DefaultableBoolean.True),
                    New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)}))}
            }
#End Region

            Dim RibbonTabDic As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            Dim ToolOrderList As New List(Of String)
            ' Per-form, per-control file for the toolbar layout. SaveLayout writes the same name
            ' when clsGlobal.LayoutSave is set.
            Dim XmlFileName As String = PathCombine(_ComDocsAppUserDir, $"{_frmName}_{Me.Name}_UltraToolbarsManager1.xml")
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, root, UbsDic, RibbonTabDic, XmlFileName, ToolOrderList)
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, _rm, "ToolFind")

            ' Customizing is allowed after setup, and CreateRestorePoint records the state built
            ' here, after Init and Localize.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            UltraToolbarsManager1.CreateRestorePoint()

            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region 'UtbsMngInit()

#Region "UltraTbsMngInitRibbon"
    ''' <summary>
    ''' Builds two ribbon tabs. "RibbonTabTool" has a Find group (FindOn, Find, FindCancel) and a
    ''' Replace group (Replace, ReplaceAll), and "RibbonTabLayout" has a menu group holding only
    ''' ToolCustomize.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim RibbonTabDic As New Dictionary(Of String, cURT)

        Dim RibbonGroupDic As New Dictionary(Of String, cURTG)
        RibbonGroupDic.Add("RibbonTabTool_Find", New cURTG(False, New List(Of cUTP)({New cUTP("ToolFindOn", Infragistics.Win.DefaultableBoolean.False),
            New cUTP("ToolFind", Infragistics.Win.DefaultableBoolean.False), New cUTP("ToolFindCancel", Infragistics.Win.DefaultableBoolean.False)})))
        RibbonGroupDic.Add("RibbonTabTool_Replace", New cURTG(False, New List(Of cUTP)({New cUTP("ToolReplace", Infragistics.Win.DefaultableBoolean.False),
            New cUTP("ToolReplaceAll", Infragistics.Win.DefaultableBoolean.False)})))
        RibbonTabDic.Add("RibbonTabTool", New cURT(False, RibbonGroupDic))

        Dim RibbonGroupLayout As New Dictionary(Of String, cURTG)
        RibbonGroupLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
        RibbonTabDic.Add("RibbonTabLayout", New cURT(False, RibbonGroupLayout))

        Return RibbonTabDic
    End Function
#End Region

#Region "UltraToolbarsManager1_ToolClick"
    ''' <summary>
    ''' UpdateData runs first so a value still being typed in the conditions grid is committed. That
    ''' fires AfterRowUpdate, and AfterDataUpdate refreshes the search fields before any search
    ''' starts. ShortcutKeyProcessed also calls this handler directly.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            'Force row update
            UltraGrid1.UpdateData()

            If e.Tool.Key = "" Then Exit Sub
            Select Case e.Tool.Key
                Case "ToolCustomize"
                    UltraToolbarsManager1.Customize()
                Case "ToolFindOn"
                    Call FindOnToggle()
                Case "ToolFind"
                    Call GridDataFindReplace(_enumFindMode.modeFind)
                Case "ToolReplace"
                    Call GridDataFindReplace(_enumFindMode.modeReplace)
                Case "ToolReplaceAll"
                    Call GridDataFindReplace(_enumFindMode.modeReplaceAll)
                Case "ToolFindCancel"
                    _bolFindCancel = True
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'UltraToolbarsManager1_ToolClick

#Region "UltraGridInit"
    ''' <summary>
    ''' Builds the one-table "Condition" DataSet and binds it to UltraGrid1. If a saved layout file
    ''' exists it is loaded; otherwise a vertical single-band form layout is set. The value lists
    ''' and column editors are then applied in either case.
    ''' </summary>
    Private Sub UltraGridInit()
        Try
            _DataSet = New DataSet("FindReplace")
            Dim conditionTable As DataTable = _DataSet.Tables.Add("Condition")
            With conditionTable.Columns
                .Add("Find", GetType(String)).Caption = "Suchen nach"
                .Add("Replace", GetType(String)).Caption = "Ersetzen durch"
                .Add("FindIn", GetType(String)).Caption = "Suchen in"
                .Add("Compare", GetType(Integer)).Caption = "Vergleichen"
                .Add("CaseSensitive", GetType(Boolean)).Caption = "Groß-/Kleinschreibung beachten"
            End With

            ' The table is still empty here, so InitRow adds the default condition row from the
            ' field defaults.
            Call InitRow()

            Dim XmlFileName As String = PathCombine(_ComDocsAppUserDir, $"{_frmName}_{Me.Name}_UltraGrid1.xml")
            ' The binding must happen before LoadFromXml so the saved layout can be applied to the
            ' bound band and columns.
            If File.Exists(XmlFileName) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_DataSet, "Condition")
                    .DisplayLayout.LoadFromXml(XmlFileName)
                End With
            Else
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn                 'ResizeAllColumns'ExtendLastColumn
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes                       'TemplateOnBottom'FixedAddRowOnBottom'FixedAddRowOnTop'TemplateOnTop
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False              'True          'False
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.CopyWithHeaders Or
                       AllowMultiCellOperation.Undo Or AllowMultiCellOperation.Redo
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True              'False           'True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.NotAllowed          'WithinGroup'WithinBand'NotAllowed
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free                'Free'None
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select        'None
                    .DisplayLayout.Override.ActiveCellAppearance = Nothing
                    .DisplayLayout.Override.ActiveRowAppearance = Nothing
                    .DisplayLayout.Override.ActiveRowCellAppearance = Nothing
                    .DisplayLayout.Override.SelectedAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False

                    'RowLayout controls the appearance of cells, within a row.  
                    'By default, when a row is in RowLayout mode, cells from multiple 
                    'columns are placed in a freeform manner within the row.

                    'RowLayout Spacing
                    .DisplayLayout.Bands(0).Override.RowSpacingBefore = 10
                    .DisplayLayout.Bands(0).Override.RowSpacingAfter = 10
                    .DisplayLayout.Bands(0).Override.CellSpacing = 3
                    'RowLayout Positioning
                    .DisplayLayout.Bands(0).RowLayoutStyle = RowLayoutStyle.ColumnLayout
                    .DisplayLayout.Bands(0).RowLayoutLabelPosition = LabelPosition.Top
                    .DisplayLayout.Bands(0).RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData
                    .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                End With
            End If
            ' The value lists are cleared and rebuilt after any loaded layout, so the four lists
            ' named below always exist with these keys before the columns refer to them.
            UltraGrid1.DisplayLayout.ValueLists.Clear()
            UltraGrid1.DisplayLayout.ValueLists.Add("Find")
            UltraGrid1.DisplayLayout.ValueLists.Add("Replace")
            UltraGrid1.DisplayLayout.ValueLists.Add("FindIn")
            ' The Compare list maps the _enumCompare values 0, 1 and 2, which are stored as
            ' Integer in the Compare column, to display texts.
            Dim ValueListCompare As Infragistics.Win.ValueList = UltraGrid1.DisplayLayout.ValueLists.Add("Compare")
            With ValueListCompare.ValueListItems
                .Add(_enumCompare.comparePart, "Teil des Feldinhaltes")
                .Add(_enumCompare.compareWhole, "Ganzes Feld")
                .Add(_enumCompare.compareStart, "Anfang des Feldinhaltes")
            End With

            ' The grid is bound again, which also covers the branch with no saved layout, where it
            ' was not bound yet.
            UltraGrid1.SetDataBinding(_DataSet, "Condition")

            ' Find and Replace use editable DropDown cells, so free text is allowed and
            ' AfterDataUpdate adds each new term to the list as a history. FindIn and Compare use
            ' DropDownList, which allows picking only.
            With UltraGrid1.DisplayLayout.Bands(0).Columns("Find")
                .ValueList = UltraGrid1.DisplayLayout.ValueLists("Find")
                .Style = ColumnStyle.DropDown
            End With

            With UltraGrid1.DisplayLayout.Bands(0).Columns("Replace")
                .ValueList = UltraGrid1.DisplayLayout.ValueLists("Replace")
                .Style = ColumnStyle.DropDown
            End With
            With UltraGrid1.DisplayLayout.Bands(0).Columns("FindIn")
                .ValueList = UltraGrid1.DisplayLayout.ValueLists("FindIn")
                .Style = ColumnStyle.DropDownList
            End With
            With UltraGrid1.DisplayLayout.Bands(0).Columns("Compare")
                .ValueList = UltraGrid1.DisplayLayout.ValueLists("Compare")
                .Style = ColumnStyle.DropDownList
            End With
            With UltraGrid1.DisplayLayout.Bands(0).Columns("CaseSensitive")
                .Editor = New Infragistics.Win.CheckEditor With {.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft}
            End With

            With UltraGrid1.DisplayLayout.Bands(0)
                For I As Integer = 0 To .Columns.Count - 1 Step 1
                    ' Set to [SpanX = 2] - the label & the cell
                    .Columns(I).RowLayoutColumnInfo.LabelSpan = 1
                    With .Columns(I).RowLayoutColumnInfo
                        .OriginX = 0
                        .OriginY = I * 1
                        .SpanX = 2
                        .SpanY = 1
                    End With
                Next
            End With

            ' FindOnToggle reads ToolFindOn, so the toolbar must already exist, as LoadLayout
            ' ensures. The cancel tool starts disabled because no search is running.
            UseFixedHeaders(UltraGrid1)
            FindOnToggle()
            FindCancelToggle(False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid1_AfterRowUpdate"
    ''' <summary>
    ''' A committed edit in the conditions row copies the new values into the search fields.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        Try
            AfterDataUpdate()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid1_MouseDown"
    ''' <summary>
    ''' A click on a row selector commits the condition row, so pending edits reach AfterDataUpdate.
    ''' </summary>
    Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim element As Object = UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            If TypeOf element Is RowSelectorUIElement Then
                UltraGrid1.UpdateData()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UseFixedHeaders"
    ''' <summary>
    ''' Turns on fixed headers, with a pin button, for every band of the given grid.
    ''' </summary>
    Public Sub UseFixedHeaders(ByRef grid As UltraGrid)
        With grid
            .DisplayLayout.UseFixedHeaders = True
            For Each band As UltraGridBand In .DisplayLayout.Bands
                band.Override.FixedHeaderIndicator = FixedHeaderIndicator.Button
            Next
        End With
    End Sub
#End Region

#Region "ValueListFindInFill"
    ''' <summary>
    ''' Rebuilds the FindIn choices from the target grid: one "Table" entry, then for each visible
    ''' band a "Band_{index}" entry followed by that band's visible columns as
    ''' "Column_{band}_{column}". The condition row's FindIn is then reset to the first entry.
    ''' </summary>
    Private Sub ValueListFindInFill()
        Try
            With UltraGrid1.DisplayLayout.ValueLists("FindIn")
                .ValueListItems.Clear()
                ' The Table entry's caption uses the key of band 0. This assumes _UltraGrid was
                ' set by Init and has at least one band.
                .ValueListItems.Add("Table", String.Format(_MsgTable, _UltraGrid.DisplayLayout.Bands(0).Key))
                For Each band In _UltraGrid.DisplayLayout.Bands
                    If Not band.Hidden Then
                        .ValueListItems.Add($"Band_{band.Index}", String.Format(_MsgBand, band.Key))
                        Dim vlBand As New Infragistics.Win.ValueList
                        For Each col In band.Columns
                            If Not col.Hidden Then
                                vlBand.ValueListItems.Add($"Column_{band.Index}_{col.Index}", col.Header.Caption)
                            End If
                        Next
                        ' A temporary list sorts one band's columns by caption, so they are added
                        ' in alphabetical order under their band entry and not in column index
                        ' order.
                        vlBand.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
                        For Each item In vlBand.ValueListItems
                            .ValueListItems.Add(item.DataValue, item.DisplayText)
                        Next
                    End If
                Next
                ' Selecting item 0 and writing its value into the active condition row resets the
                ' scope to the whole table after each rebuild. UpdateData then commits it, so
                ' AfterDataUpdate decodes the new scope.
                If .ValueListItems.Count > 0 Then
                    .SelectedIndex = 0
                    If Not UltraGrid1.ActiveRow Is Nothing Then
                        UltraGrid1.ActiveRow.Cells("FindIn").Value = .ValueListItems(0).DataValue
                        UltraGrid1.UpdateData()
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "FindOnToggle"
    ''' <summary>
    ''' The replace tools and the Replace column are shown only while the ToolFindOn state button is
    ''' checked. This runs at grid setup and on every click of that button.
    ''' </summary>
    Private Sub FindOnToggle()
        Try
            Dim bolFindOn As Boolean = False
            With UltraToolbarsManager1.Tools
                bolFindOn = DirectCast(.Item("ToolFindOn"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked
                .Item("ToolReplace").SharedProps.Visible = bolFindOn
                .Item("ToolReplaceAll").SharedProps.Visible = bolFindOn
            End With
            UltraGrid1.DisplayLayout.Bands(0).Columns("Replace").Hidden = Not bolFindOn
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "FindCancelToggle"
    ''' <summary>
    ''' Enabled only while GridDataFindReplace runs. Its Finally block always turns the tool off
    ''' again.
    ''' </summary>
    Private Sub FindCancelToggle(ByVal bolEnabled As Boolean)
        Try
            UltraToolbarsManager1.Tools("ToolFindCancel").SharedProps.Enabled = bolEnabled
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "InitRow"
    ''' <summary>
    ''' Keeps at least one condition row, adding one only when the table is empty. The row is filled
    ''' from the current field values, which on first use are the defaults: "Table" scope, part
    ''' match and no case sensitivity.
    ''' </summary>
    Private Sub InitRow()
        Try
            With _DataSet.Tables(0)
                If .Rows.Count() = 0 Then
                    Dim rowCondition As DataRow = .NewRow
                    rowCondition.Item("Find") = _strFind
                    rowCondition.Item("Replace") = _strReplace
                    rowCondition.Item("FindIn") = _strFindIn ' "Table"
                    rowCondition.Item("Compare") = _intCompare
                    rowCondition.Item("CaseSensitive") = _bolCaseSensitive
                    .Rows.Add(rowCondition)
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "AfterDataUpdate"
    ''' <summary>
    ''' Copies the first row of UltraGrid1 into the search fields and decodes the FindIn scope. Only
    ''' row 0 is read, so any further rows have no effect on searching.
    ''' </summary>
    Private Sub AfterDataUpdate()
        Try
            Dim UG1 As UltraGridLayout = UltraGrid1.DisplayLayout
            If UG1.Rows.Count = 0 Then Return
            ' ToString is used for Find and Replace, while FindIn, Compare and CaseSensitive are
            ' cast directly to their types.
            _strFind = UG1.Rows(0).Cells("Find").Value.ToString
            _strReplace = UG1.Rows(0).Cells("Replace").Value.ToString
            _strFindIn = CType(UG1.Rows(0).Cells("FindIn").Value, String)
            _intCompare = CType(UG1.Rows(0).Cells("Compare").Value, _enumCompare)
            _bolCaseSensitive = CType(UG1.Rows(0).Cells("CaseSensitive").Value, Boolean)

            ' The band and column indexes are reset, then filled from the parts after the "_". For
            ' example, "Band_2" gives band 2, and "Column_1_4" gives band 1 and column 4. Any
            ' value not starting with "Table" or "Band" is parsed as a column key.
            _intFindInBand = -1
            _intFindInCol = -1
            'Suchen in Variablen ermitteln
            If _strFindIn.IndexOf("Table") = 0 Then
                _intFindIn = _enumFindIn.findInTable
            ElseIf _strFindIn.IndexOf("Band") = 0 Then
                _intFindIn = _enumFindIn.findInBand
                _intFindInBand = CType(_strFindIn.Split("_"c)(1), Integer)
            Else
                _intFindIn = _enumFindIn.findInColumn
                _intFindInBand = CType(_strFindIn.Split("_"c)(1), Integer)
                _intFindInCol = CType(_strFindIn.Split("_"c)(2), Integer)
            End If

            'Eintrag ins Valuelist wenn nicht vorhanden
            If _strFind.Length > 0 AndAlso UG1.ValueLists("Find").FindStringExact(_strFind) = -1 Then
                ' A new, non-empty term is added to the drop-down history once. FindStringExact
                ' prevents duplicate entries.
                UG1.ValueLists("Find").ValueListItems.Add(_strFind)
            End If
            If _strReplace.Length > 0 AndAlso UG1.ValueLists("Replace").FindStringExact(_strReplace) = -1 Then
                UG1.ValueLists("Replace").ValueListItems.Add(_strReplace)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "ReadXml"
    ''' <summary>
    ''' Replaces the condition data with the saved file when it exists. InitRow then ensures a row,
    ''' and AfterDataUpdate loads the fields from it. UltraGrid1 must already be bound to _DataSet,
    ''' as UltraGridInit does, because AfterDataUpdate reads the grid rows.
    ''' </summary>
    Private Sub ReadXml(fileName As String)
        Try
            If File.Exists(fileName) Then
                _DataSet.Clear()
                _DataSet.ReadXml(fileName)
            End If
            Call InitRow()
            Call AfterDataUpdate()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "WriteXml"
    ''' <summary>
    ''' Writes the whole condition DataSet, and ReadXml reads the same file back on the next
    ''' LoadLayout.
    ''' </summary>
    Private Sub WriteXml(fileName As String)
        Try
            _DataSet.WriteXml(fileName)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Init"
    ''' <summary>
    ''' Must run before LoadLayout. It supplies the target grid used by ValueListFindInFill and the
    ''' names used in every XML file path. bolLayoutSave is stored in clsGlobal.LayoutSave, which
    ''' SaveLayout checks.
    ''' </summary>
    Public Sub Init(strFrmName As String, strComDocsAppDir As String, strComDocsAppUserDir As String,
                    ByRef objUg As UltraGrid, bolLayoutSave As Boolean)
        Try
            _frmName = strFrmName
            _UltraGrid = objUg
            _ComDocsAppDir = strComDocsAppDir
            _ComDocsAppUserDir = strComDocsAppUserDir
            clsGlobal.LayoutSave = bolLayoutSave
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "LoadLayout"
    Public Sub LoadLayout()
        Try
            ' The order matters. Resources come first because the strings and toolbar localization
            ' use _rm. The toolbar comes before the grid because UltraGridInit calls FindOnToggle.
            ' The grid must be bound before ReadXml, and ValueListFindInFill runs last so it can
            ' reset FindIn in the loaded row.
            Call ResourceManagerInit()

            'Language
            _MsgTable = _rm.GetString("MsgTable", "Tabelle: {0}")
            _MsgBand = _rm.GetString("MsgBand", "Band: {0}")
            _MsgInformation = _rm.GetString("MsgInformation", "Information")
            _MsgReady = _rm.GetString("MsgReady", "Ready!")

            'Component QuadaVo
            Call UltraTbsMngInit()

            Call UltraGridInit()

            ' Same data file name that SaveLayout writes.
            Dim dataFileName As String = PathCombine(_ComDocsAppUserDir, $"{_frmName}_{Me.Name}_Data.xml")
            ReadXml(dataFileName)
            ValueListFindInFill()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "SaveLayout"
    ''' <summary>
    ''' Condition data is always saved. The toolbar and grid layouts, which UltraTbsMngInit and
    ''' UltraGridInit look for under the same names, are saved only when LayoutSave is set.
    ''' </summary>
    Public Sub SaveLayout()
        Try
            Dim dataFileName As String = PathCombine(_ComDocsAppUserDir, $"{_frmName}_{Me.Name}_Data.xml")
            WriteXml(dataFileName)

            If clsGlobal.LayoutSave Then
                Dim XmlFileName As String = ""
                XmlFileName = PathCombine(_ComDocsAppUserDir, $"{_frmName}_{Me.Name}_UltraToolbarsManager1.xml")
                UltraToolbarsManager1.SaveAsXml(XmlFileName, True)
                XmlFileName = PathCombine(_ComDocsAppUserDir, $"{_frmName}_{Me.Name}_UltraGrid1.xml")
                UltraGrid1.DisplayLayout.SaveAsXml(XmlFileName)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "GridDataFindReplace"

#Region "GetChildBands"
    ''' <summary>
    ''' Returns the visible child bands of a row that actually have child rows, in ChildBands order.
    ''' The list is empty when the row has no children.
    ''' </summary>
    Private Function GetChildBands(row As UltraGridRow) As List(Of UltraGridBand)
        Dim list As New List(Of UltraGridBand)
        If row.HasChild AndAlso row.ChildBands.Count > 0 Then
            For Each childBand As UltraGridChildBand In row.ChildBands
                If Not childBand.Band.Hidden And row.HasChild(childBand.Band) Then
                    list.Add(childBand.Band)
                End If
            Next
        End If
        Return list
    End Function
#End Region

#Region "GetNextRow"
    ''' <summary>
    ''' Returns the row that follows in a depth-first walk: the first child row, then the next
    ''' sibling, then the next child band or sibling higher up. From the last row it wraps to the
    ''' first root row, so the walk is circular and callers must stop it themselves.
    ''' </summary>
    Private Function GetNextRow(row As UltraGridRow) As UltraGridRow
        Dim lstChildBands As List(Of UltraGridBand) = Nothing
        ' Children of a filtered-out row are skipped by treating the row as having no child bands.
        If row.IsFilteredOut Then
            lstChildBands = New List(Of UltraGridBand)
        Else
            lstChildBands = GetChildBands(row)
        End If
        If lstChildBands.Count > 0 Then
            row = row.GetChild(ChildRow.First, lstChildBands(0))
        ElseIf row.HasNextSibling() Then
            row = row.GetSibling(SiblingRow.Next, False, False, False)
        ElseIf row.Band.Index = 0 Then
            ' At the end of the root band, the walk wraps to its first row.
            row = row.GetSibling(SiblingRow.First, False, False, False)
        Else
            ' Climbs level by level. After the last row of a child band it continues in the
            ' parent's next child band or the parent's siblings, else one level further up.
            Dim parentRow As UltraGridRow = row.ParentRow
            Do
                Dim lstChildBands2 As List(Of UltraGridBand) = Nothing
                If parentRow.IsFilteredOut Then
                    lstChildBands2 = New List(Of UltraGridBand)
                Else
                    lstChildBands2 = GetChildBands(parentRow)
                End If
                ' Finds the band just finished among the parent's child bands. If a later band has
                ' rows, the walk moves to that band's first row; for example, after the last row
                ' of the first of two child bands, it moves to the second.
                Dim index As Integer = lstChildBands2.IndexOf(row.Band)
                If index < lstChildBands2.Count - 1 Then
                    row = parentRow.GetChild(ChildRow.First, lstChildBands2(index + 1))
                    Exit Do
                ElseIf parentRow.HasNextSibling Then
                    row = parentRow.GetSibling(SiblingRow.Next, False, False, False)
                    Exit Do
                ElseIf parentRow.Band.Index = 0 OrElse parentRow.ParentRow Is Nothing Then
                    ' Reaching the root level with no next sibling wraps to the first root row.
                    row = parentRow.GetSibling(SiblingRow.First, False, False, False)
                    Exit Do
                End If
                ' Nothing more under this parent, so the walk moves up one level and tests again.
                row = parentRow
                parentRow = row.ParentRow
            Loop
        End If
        Return row
    End Function
#End Region

#Region "GetFirstCell"
    ''' <summary>
    ''' Picks where a search begins. With no cell, it takes the first visible column of the active
    ''' row, or else of the first filtered-in non-group-by row. A cell in a usable data row is
    ''' replaced by the grid's ActiveCell. Otherwise the walk moves forward to the next usable row
    ''' and keeps the same column index.
    ''' </summary>
    Private Function GetFirstCell(cell As UltraGridCell) As UltraGridCell
        With _UltraGrid
            If cell Is Nothing Then
                Dim row As UltraGridRow = .ActiveRow
                If row Is Nothing Then
                    row = .Rows.GetFilteredInNonGroupByRows()(0)
                End If
                cell = row.Cells(row.Band.GetFirstVisibleCol(.ActiveColScrollRegion, True, True).Index)
            Else
                ' A usable row is a data row that is not filtered out, not an add row and not a
                ' filter row. GetNextCell uses the same test.
                If cell.Row.IsDataRow And Not cell.Row.IsFilteredOut And Not cell.Row.IsAddRow And Not cell.Row.IsFilterRow Then
                    cell = .ActiveCell
                Else
                    Dim row2 As UltraGridRow = cell.Row
                    Do
                        row2 = GetNextRow(row2)
                    Loop Until (row2.IsDataRow And Not row2.IsFilteredOut And Not row2.IsAddRow And Not row2.IsFilterRow)
                    cell = row2.Cells(cell.Column.Index)
                End If
            End If
        End With
        Return cell
    End Function
#End Region

#Region "GetNextCell"
    ''' <summary>
    ''' Moves to the next visible column in the row. After the last column it moves to the first
    ''' visible column of the next usable row. If the current row is not usable, it moves to the
    ''' next usable row and keeps the column index.
    ''' </summary>
    Private Function GetNextCell(cell As UltraGridCell) As UltraGridCell
        With _UltraGrid
            If cell.Row.IsDataRow And Not cell.Row.IsFilteredOut And Not cell.Row.IsAddRow And Not cell.Row.IsFilterRow Then
                ' Relation Next follows the visible column order, so moved columns are visited in
                ' their displayed order.
                Dim column As UltraGridColumn = cell.Column.GetRelatedVisibleColumn(VisibleRelation.Next)
                If column Is Nothing Then
                    Dim row As UltraGridRow = cell.Row
                    Do
                        row = GetNextRow(row)
                    Loop Until (row.IsDataRow And Not row.IsFilteredOut And Not row.IsAddRow And Not row.IsFilterRow)
                    cell = row.Cells(row.Band.GetFirstVisibleCol(.ActiveColScrollRegion, True, True).Index)
                Else
                    cell = cell.Row.Cells(column.Index)
                End If
            Else
                Dim row2 As UltraGridRow = cell.Row
                Do
                    row2 = GetNextRow(row2)
                Loop Until (row2.IsDataRow And Not row2.IsFilteredOut And Not row2.IsAddRow And Not row2.IsFilterRow)
                cell = row2.Cells(cell.Column.Index)
            End If
        End With
        Return cell
    End Function
#End Region

#Region "GridDataFindReplace"
    ''' <summary>
    ''' Runs one Find, Replace or Replace All. Each cell passes the scope test (any cell, a cell of
    ''' band _intFindInBand, or exactly column _intFindInCol of that band; VB's And binds before
    ''' Or). Find and Replace stop at the first match, which FindTextInCell leaves selected. Replace
    ''' All continues until the walk returns to the starting cell.
    ''' </summary>
    Private Sub GridDataFindReplace(intFindMode As _enumFindMode)
        Dim strBeginCel As String
        Dim strNextCel As String
        Try
            'Leere Tabelle
            If _UltraGrid.Rows.GetFilteredInNonGroupByRows().Length = 0 Then Exit Sub

            ' Resets cancel, enables the cancel tool and shows the wait cursor. DoEvents lets the
            ' UI repaint before the search loop starts.
            _bolFindCancel = False
            Call FindCancelToggle(True)
            Me.UseWaitCursor = True
            Application.DoEvents()

            With _UltraGrid
                'Suchen & Ersetzen
                If intFindMode = _enumFindMode.modeReplace Then
                    ' Replace first swaps the current selection, if it is the match from the
                    ' previous Find, and then searches on for the next match like Find does.
                    If Not .ActiveCell Is Nothing Then
                        If .ActiveCell.IsDataCell And .ActiveCell.Row.IsDataRow And Not .ActiveCell.Row.IsAddRow Then
                            ReplaceTextInCell(.ActiveCell)
                        End If
                    End If
                End If

                'Init beginn Cel und next Cel 
                Dim cell As UltraGridCell = GetFirstCell(.ActiveCell)
                ' The starting cell's key is the stop marker for the loop below.
                strBeginCel = GetKeyFromCell(cell)
                Dim nextCell As UltraGridCell = cell
                strNextCel = ""

                'Next Cel wenn Suchen 
                If Not intFindMode = _enumFindMode.modeReplaceAll Then
                    ' For Find and Replace, the search must not stop on the match already
                    ' selected. An edit-mode cell is kept only when Part matching could find a
                    ' further match after the selection. A Start or Whole match already selected
                    ' at position 0 moves on, as do check boxes and drop-down lists. A cell that
                    ' is not in edit mode always moves on to the next cell.
                    If nextCell.CanEnterEditMode And nextCell.IsInEditMode Then
                        If nextCell.Column.Style = ColumnStyle.CheckBox Or nextCell.Column.Style = ColumnStyle.DropDownList Then
                            nextCell = GetNextCell(nextCell)
                        ElseIf intFindMode = _enumFindMode.modeFind Then
                            If _intCompare = _enumCompare.compareStart Then
                                If nextCell.SelStart = 0 And nextCell.SelText.ToLower = _strFind.ToLower Then
                                    nextCell = GetNextCell(nextCell)
                                End If
                            ElseIf _intCompare = _enumCompare.compareWhole Then
                                If nextCell.SelStart = 0 And nextCell.SelText.ToLower = _strFind.ToLower And
                                    nextCell.Text.Length = _strFind.Length Then
                                    nextCell = GetNextCell(nextCell)
                                End If
                            End If
                        End If
                    Else
                        nextCell = GetNextCell(nextCell)
                    End If
                End If

                'Suchen & Ersetzen in Table/Band/Column
                Do
                    'Suchen
                    If _intFindIn = _enumFindIn.findInTable Or
                       _intFindIn = _enumFindIn.findInBand And nextCell.Row.Band.Index = _intFindInBand Or
                       _intFindIn = _enumFindIn.findInColumn And nextCell.Row.Band.Index = _intFindInBand And nextCell.Column.Index = _intFindInCol Then
                        'Cel nach Text durchsuchen und in wechselnde Cels schon ersetzen wenn "Ersetzen Alle"
                        If intFindMode = _enumFindMode.modeReplaceAll Then
                            ' FindTextInCell selects each match in edit mode and ReplaceTextInCell
                            ' swaps that selection. Only Part matching in a text cell in edit mode
                            ' moves past each match, so other cases stop after one pass.
                            Do While FindTextInCell(nextCell) > -1
                                ReplaceTextInCell(nextCell)
                                If _intCompare <> _enumCompare.comparePart OrElse Not nextCell.IsInEditMode OrElse
                                    nextCell.Column.Style = ColumnStyle.CheckBox OrElse nextCell.Column.Style = ColumnStyle.DropDownList Then Exit Do
                            Loop
                        Else
                            If FindTextInCell(nextCell) > -1 Then
                                Exit Sub
                            End If
                        End If
                    End If
                    ' Each step computes the next cell's key. DoEvents lets a click on the cancel
                    ' tool set _bolFindCancel before the loop condition is tested.
                    nextCell = GetNextCell(nextCell)
                    strNextCel = GetKeyFromCell(nextCell)
                    Application.DoEvents()
                Loop While Not (_bolFindCancel = True Or strBeginCel = strNextCel)

                'Update Cell wenn Ersetzen Alle
                If intFindMode = _enumFindMode.modeReplaceAll Then
                    ' Commits the values written by Replace All to the grid's data source.
                    _UltraGrid.UpdateData()
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Runs on every exit, including the early Exit Sub on a match, so the cursor and the
            ' cancel tool are always restored.
            Me.UseWaitCursor = False
            Call FindCancelToggle(False)
        End Try
    End Sub
#End Region

#End Region

#Region "GetParentKey"
    ''' <summary>
    ''' Builds the ancestor chain of a row as "rowIndex_bandIndex" parts, nearest parent first and
    ''' joined by "|", then reverses the whole string character by character. Root rows give an
    ''' empty string. Only distinctness matters for the keys compared in GridDataFindReplace, and
    ''' reversing keeps distinct strings distinct.
    ''' </summary>
    Private Function GetParentKey(ByRef row As UltraGridRow)
        Dim strParentKey As String = ""
        If row.HasParent = True Then
            Dim RowParent As UltraGridRow = row.ParentRow
            Do While Not RowParent Is Nothing
                If strParentKey.Length = 0 Then
                    strParentKey = $"{RowParent.Index}_{RowParent.Band.Index}"
                Else
                    strParentKey = $"{strParentKey}|{RowParent.Index}_{RowParent.Band.Index}"
                End If
                RowParent = RowParent.ParentRow
            Loop
        End If
        strParentKey = StrReverse(strParentKey)
        Return strParentKey
    End Function
#End Region

#Region "GetKeyFromCell"
    ''' <summary>
    ''' Key of a cell as "band_row_column", prefixed by the parent key when one exists. For example,
    ''' column 3 of row 1 in band 1 under root row 2 gives parent "2_0", reversed to "0_2", and the
    ''' key "0_2|1_1_3".
    ''' </summary>
    Private Function GetKeyFromCell(ByRef Cell As Infragistics.Win.UltraWinGrid.UltraGridCell)
        Dim strKey As String = ""
        Dim row As UltraGridRow = Cell.Row
        Dim strParentKey As String = GetParentKey(row)
        If strParentKey.Length = 0 Then
            strKey = $"{Cell.Band.Index}_{Cell.Row.Index}_{Cell.Column.Index}"
        Else
            strKey = $"{strParentKey}|{Cell.Band.Index}_{Cell.Row.Index}_{Cell.Column.Index}"
        End If
        Return strKey
    End Function
#End Region

#Region "FindTextInCell"
    ''' <summary>
    ''' Returns the match position, or -1. A match also focuses and activates the cell, and for
    ''' editable text cells enters edit mode and selects the matched text.
    ''' </summary>
    Private Function FindTextInCell(ByRef Cell As Infragistics.Win.UltraWinGrid.UltraGridCell) As Integer
        Dim intStart As Integer = 0 'entspricht InStr start=1 
        With Cell
            ' Check box and drop-down-list cells match only when their whole value text equals the
            ' search text. For example, "True" matches "true" when case is ignored, because
            ' IndexOf returns 0 and both lengths are 4.
            If .Column.Style = ColumnStyle.CheckBox Or .Column.Style = ColumnStyle.DropDownList Then
                If _bolCaseSensitive Then
                    intStart = .Value.ToString.IndexOf(_strFind, intStart)
                Else
                    intStart = .Value.ToString.IndexOf(_strFind, intStart, StringComparison.CurrentCultureIgnoreCase)
                End If
                If intStart > 0 Or .Value.ToString.Length <> _strFind.Length Then
                    intStart = -1
                End If
            Else 'Editable Cell
                If _intCompare = _enumCompare.comparePart Then
                    If .IsInEditMode Then
                        ' Part matching in edit mode starts after the current selection. For
                        ' example, in "abcabc" with "bc" selected at position 1, the search starts
                        ' at 3 and finds 4, so repeated calls step through every match.
                        intStart = .SelStart + .SelLength
                    End If
                    If _bolCaseSensitive Then
                        intStart = .Text.IndexOf(_strFind, intStart)
                    Else
                        intStart = .Text.IndexOf(_strFind, intStart, StringComparison.CurrentCultureIgnoreCase)
                    End If
                ElseIf _intCompare = _enumCompare.compareWhole Then
                    If _bolCaseSensitive Then
                        intStart = .Text.IndexOf(_strFind, intStart)
                    Else
                        intStart = .Text.IndexOf(_strFind, intStart, StringComparison.CurrentCultureIgnoreCase)
                    End If
                    ' Whole matching needs the first occurrence at 0 and an equal length, so "abc"
                    ' matches "abc" but not "abcd".
                    If intStart > 0 Or .Text.Length <> _strFind.Length Then
                        intStart = -1
                    End If
                ElseIf _intCompare = _enumCompare.compareStart Then
                    If _bolCaseSensitive Then
                        intStart = .Text.IndexOf(_strFind, intStart)
                    Else
                        intStart = .Text.IndexOf(_strFind, intStart, StringComparison.CurrentCultureIgnoreCase)
                    End If
                    ' Start matching accepts only an occurrence at position 0.
                    If intStart > 0 Then
                        intStart = -1
                    End If
                End If
            End If

            If intStart > -1 Then
                ' Focusing the target grid's parent before activating moves keyboard focus away
                ' from this control toward the found cell.
                Dim Panel As Control = _UltraGrid.Parent
                Panel.Focus()
                If .CanEnterEditMode Then
                    If .Column.Style = ColumnStyle.DropDownList Then
                        If Not .IsActiveCell Then .Activate()
                    ElseIf .Column.Style = ColumnStyle.CheckBox Then
                        If Not .IsActiveCell Then .Activate()
                    Else 'Edit
                        If Not .IsActiveCell Then .Activate()

                        ' Entering edit mode is needed before SelStart and SelLength can select
                        ' the match.
                        If Not .IsInEditMode Then _UltraGrid.PerformAction(UltraGridAction.EnterEditMode)

                        .SelStart = intStart
                        .SelLength = _strFind.Length
                    End If
                Else
                    If Not .IsActiveCell Then .Activate()
                End If
            End If
        End With
        Return intStart
    End Function
#End Region

#Region "ReplaceTextInCell"
    ''' <summary>
    ''' Changes a cell only if grid-wide AllowUpdate is True, the column allows editing, and the
    ''' cell can enter edit mode. Check box and list cells must be active with a value equal to the
    ''' search text, ignoring case. Text cells must have their selected text equal to the search
    ''' text, which FindTextInCell prepares.
    ''' </summary>
    Private Sub ReplaceTextInCell(ByRef Cell As Infragistics.Win.UltraWinGrid.UltraGridCell)
        If Not Cell Is Nothing Then
            With Cell
                If _UltraGrid.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True AndAlso
                    Cell.Column.CellActivation = Activation.AllowEdit AndAlso
                    .CanEnterEditMode = True Then
                    If .Column.Style = ColumnStyle.CheckBox Then
                        If .IsActiveCell AndAlso .Value.ToString.ToLower = _strFind.ToLower Then
                            .SetValue(_strReplace, True)
                        End If
                    ElseIf .Column.Style = ColumnStyle.DropDownList Then
                        If .IsActiveCell AndAlso .Value.ToString.ToLower = _strFind.ToLower Then
                            Dim useVL As Infragistics.Win.ValueList = CType(.Column.ValueList, Infragistics.Win.ValueList)
                            ' The replacement text is looked up in the column's value list, and
                            ' the found item's data value is stored. If no item is found, the cell
                            ' is left unchanged.
                            Dim intIndex As Integer = useVL.FindString(_strReplace)
                            If intIndex > -1 Then
                                .SetValue(useVL.ValueListItems(intIndex).DataValue, True)
                            End If
                        End If
                    ' Only the selected part is replaced, so other text in the cell stays as it
                    ' was.
                    ElseIf .IsActiveCell AndAlso .IsInEditMode AndAlso .SelText.ToLower = _strFind.ToLower Then
                        .SelText = _strReplace
                    End If

                End If
            End With
        End If
    End Sub
#End Region

#Region "_UltraGrid_AfterColPosChanged"
    ''' <summary>
    ''' Column moves in the target grid change visible order, so the FindIn list is rebuilt. This
    ''' also resets the scope to Table.
    ''' </summary>
    Private Sub _UltraGrid_AfterColPosChanged(sender As Object, e As AfterColPosChangedEventArgs) Handles _UltraGrid.AfterColPosChanged
        Call ValueListFindInFill()
    End Sub
#End Region

#Region "SetFindConditions"
    ''' <summary>
    ''' Pre-fills the conditions from the target grid's active cell. The scope becomes that cell's
    ''' column, and the text is Find when given, else the selected text in edit mode, else the cell
    ''' value. The caret is left in the Find cell.
    ''' </summary>
    Public Sub SetFindConditions(Find As String)
        Try
            If _UltraGrid Is Nothing Then Return
            If _UltraGrid.ActiveCell Is Nothing Then Return

            Dim strFindIn As String = ""
            Dim strFind As String = ""
            With _UltraGrid.ActiveCell
                ' Uses the same "Column_{band}_{column}" form that ValueListFindInFill and
                ' AfterDataUpdate use.
                strFindIn = $"Column_{.Row.Band.Index}_{.Column.Index}"
                If Find Is Nothing Then
                    If .IsInEditMode Then
                        strFind = .SelText
                    Else
                        strFind = .Value
                    End If
                Else
                    strFind = Find
                End If
            End With
            With UltraGrid1
                'UltraGrid Init if no row available              
                If .Rows.Count = 0 Then InitRow()
                'ActiveRow
                If .ActiveRow Is Nothing Then .ActiveRow = .Rows(0)
                ' Assumes UltraGrid1 has a row by now; InitRow adds one to the bound table when it
                ' is empty.
                With .ActiveRow
                    .Cells("FindIn").Value = strFindIn
                    .Cells("Find").Value = strFind
                End With
                ' The commit fires AfterRowUpdate, so the search fields and the Find history take
                ' the new values at once.
                .UpdateData()
                .ActiveCell = .ActiveRow.Cells("Find")
                .PerformAction(UltraGridAction.EnterEditMode)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "ShortcutKeyProcessed"
    ''' <summary>
    ''' Lets a host form pass key presses on. The first tool whose resolved shortcut equals the key
    ''' code runs through the normal click handler, and the function returns True; otherwise it
    ''' returns False so the host can handle the key.
    ''' </summary>
    Public Function ShortcutKeyProcessed(ByVal e As KeyEventArgs) As Boolean
        Try
            Dim tool As Infragistics.Win.UltraWinToolbars.ToolBase
            For Each tool In UltraToolbarsManager1.Tools
                If tool.ShortcutResolved = e.KeyCode Then
                    UltraToolbarsManager1_ToolClick(UltraToolbarsManager1, New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(tool, Nothing))
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Match modes for FindTextInCell. Their integer values, 0 to 2, are what the Compare column
    ''' and its value list store.
    ''' </summary>
    Private Enum _enumCompare
        comparePart
        compareWhole
        compareStart
    End Enum

    ''' <summary>
    ''' Search scope, decoded from the FindIn text in AfterDataUpdate.
    ''' </summary>
    Private Enum _enumFindIn
        findInTable
        findInBand
        findInColumn
    End Enum

    ''' <summary>
    ''' Chosen by the toolbar tool in UltraToolbarsManager1_ToolClick and passed to
    ''' GridDataFindReplace.
    ''' </summary>
    Private Enum _enumFindMode
        modeFind
        modeReplace
        modeReplaceAll
    End Enum

End Class
