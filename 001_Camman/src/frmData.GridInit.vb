' Sets up the form's main data grid, bound to the "NcData" table of _objDs, and keeps its status
' strip in step with the grid. UltraGridInit restores a saved grid layout from an XML file in the
' user's application directory when one exists; otherwise it calls UltraGridInit2, which builds a
' default single-band layout with a filter row. UltraGridColInit then applies per-column settings
' from the shared "LayCol" table: captions, activation, style, sort comparers, masks, percent
' drawing, filter operators and drop-down lists. It only finds columns once one of the init
' routines has bound the grid. StatusStripText rebuilds every status panel from the active row,
' the selection, the sorting and the form's filter flags.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Shared.Serialization
Imports JalleLia
Imports MelneNor
Imports QuadaVo
Imports MelneNorResources
Imports EvteVik
Imports Infragistics.Win.UltraWinGrid.WordWriter

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "Declarations"

    ' Filtermode
#End Region

#Region "StatusStripText"
    ''' <summary>
    ''' Rewrites the text and color of each status strip panel. Each text comes from Rm.GetString
    ''' with a key, a German default pattern and the format arguments that fill its {n}
    ''' placeholders. Any exception is shown in a message box instead of being passed on.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            'Datensatz: 1 von 11335 (9999 abgerufen von 999999)
            'Select 999 ausgewählt
            'Filter: ...
            'SchnellFilter: aus
            'sort:
            Dim intRow As Integer
            ' The record number shown is 1-based among the visible rows. It stays 0 when no row is
            ' active.
            intRow = 0
            If UltraGrid1.ActiveRow IsNot Nothing Then
                ' VisibleIndex is zero-based, so an active row at VisibleIndex 4 is shown as
                ' record 5.
                intRow = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            With StatusStrip1
                Dim intRowCount As Integer = _objDs.Tables("NcData").Rows.Count

                ' Fewer loaded rows than _intRecords means the fetch was capped, so the panel
                ' turns tomato. Here {1} is the filtered-in grid row count, not the table count:
                ' with active row 1, 9999 visible rows and _intRecords 11335, the text reads
                ' "Datensatz: 1 von 9999 abgerufenen von 11335!".
                If intRowCount < _intRecords Then
                    .Items("Status").ForeColor = Color.Tomato
                    ' Without a license the demo wording is used; otherwise the text asks the user
                    ' to enter a filter.
                    If LicenseCam = False Then
                        'DemoVersion 
                        .Items("Status").Text = Rm.GetString("Status_Status_FillMaxRecordsDemoVersion",
                                                             "Datensatz: {0} von {1} abgerufenen von {2}! DEMOVERSION!",
                                                             intRow,
                                                             UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                    Else
                        .Items("Status").Text = Rm.GetString("Status_Status_FillMaxRecords",
                                                             "Datensatz: {0} von {1} abgerufenen von {2}! Bitte Filter eingeben!",
                                                             intRow,
                                                             UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                    End If
                Else
                    ' In the uncapped case {1} is the full NcData row count, so rows hidden by
                    ' grid filters still count here.
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}",
                                                         intRow, intRowCount)
                End If

                Dim intSel As Integer = UltraGrid1.Selected.Rows.Count
                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", intSel)
                ' Zero selected rows are greyed to show that nothing is marked.
                If intSel = 0 Then
                    .Items("Select").ForeColor = SystemColors.GrayText
                Else
                    .Items("Select").ForeColor = SystemColors.ControlText
                End If

                ' The branch order decides the pre-filter text. Demo mode wins first and shows the
                ' first _DemoCount rows; its color is left as it was. Next comes the "deaktiviert"
                ' state. After that, an active fast filter or filter shows "Aus" before any
                ' configured mode is checked.
                If LicenseCam = False Then
                    'DemoVersion 
                    .Items("PreFilter").Text = Rm.GetString("Status_PreFilterMode", "Vorfilter: {0}",
                                                            Rm.GetString("Status_PreFilterMode_FirtsX",
                                                                         "Ersten {0}",
                                                                         _DemoCount))
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.Off Then
                    .Items("PreFilter").Text = Rm.GetString("Status_PreFilterMode", "Vorfilter: {0}",
                                                            Rm.GetString("Status_PreFilterMode_Off",
                                                                         "deaktiviert"))
                    .Items("PreFilter").ForeColor = SystemColors.GrayText
                ElseIf _bolFilterOnR = True Or _bolFilterOnF = True Then
                    .Items("PreFilter").Text = Rm.GetString("Status_PreFilterMode", "Vorfilter: {0}",
                                                            Rm.GetString("Status_PreFilterMode_Empty",
                                                                         "Aus"))
                    .Items("PreFilter").ForeColor = SystemColors.GrayText
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.XDaysAgo Then
                    ' XDaysAgo shows the number of days in _PreFilterXDaysAgo, for example
                    ' "letzten 30 Tage" when it holds 30.
                    .Items("PreFilter").Text = Rm.GetString("Status_PreFilterMode", "Vorfilter: {0}",
                                                            Rm.GetString("Status_PreFilterMode_XDaysAgo",
                                                                         "letzten {0} Tage",
                                                                         _PreFilterXDaysAgo))
                    .Items("PreFilter").ForeColor = SystemColors.ControlText
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.LastX Then
                    .Items("PreFilter").Text = Rm.GetString("Status_PreFilterMode", "Vorfilter: {0}",
                                                            Rm.GetString("Status_PreFilterMode_LastX",
                                                                         "Letzten {0}",
                                                                         _PreFilterLastX))
                    .Items("PreFilter").ForeColor = SystemColors.ControlText
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.FirtsX Then
                    .Items("PreFilter").Text = Rm.GetString("Status_PreFilterMode", "Vorfilter: {0}",
                                                            Rm.GetString("Status_PreFilterMode_FirtsX",
                                                                         "Ersten {0}",
                                                                         _PreFilterFirtsX))
                    .Items("PreFilter").ForeColor = SystemColors.ControlText
                End If

                ' The universal filter panel only reports on or off, based on _bolFilterOnC.
                If _bolFilterOnC = True Then
                    .Items("FilterOverColumns").Text = Rm.GetString("Status_FilterOverColumns", "Universalfilter: {0}", Rm.GetString("Status_FilterOn", "Ein"))
                    .Items("FilterOverColumns").ForeColor = SystemColors.ControlText
                Else
                    .Items("FilterOverColumns").Text = Rm.GetString("Status_FilterOverColumns", "Universalfilter: {0}", Rm.GetString("Status_FilterOff", "Aus"))
                    .Items("FilterOverColumns").ForeColor = SystemColors.GrayText
                End If

                ' The fast filter panel reflects _bolFilterOnR, the same flag that turns the
                ' pre-filter panel to "Aus" above.
                If _bolFilterOnR = True Then
                    .Items("FilterFast").Text = Rm.GetString("Status_FilterFast", "Schnellfilter: {0}", Rm.GetString("Status_FilterOn", "Ein"))
                    .Items("FilterFast").ForeColor = SystemColors.ControlText
                Else
                    .Items("FilterFast").Text = Rm.GetString("Status_FilterFast", "Schnellfilter: {0}", Rm.GetString("Status_FilterOff", "Aus"))
                    .Items("FilterFast").ForeColor = SystemColors.GrayText
                End If

                ' When the field filter is active, its key text _strFilterKeyF is shown verbatim
                ' in place of on/off.
                If _bolFilterOnF = True Then
                    .Items("Filter").Text = Rm.GetString("Status_Filter", "Filter: {0}", _strFilterKeyF)
                    .Items("Filter").ForeColor = SystemColors.ControlText
                Else
                    .Items("Filter").Text = Rm.GetString("Status_Filter", "Filter: {0}", Rm.GetString("Status_FilterOff", "Aus"))
                    .Items("Filter").ForeColor = SystemColors.GrayText
                End If

                ' Only band 0's sorted columns are counted. Two sorted columns from a multi-column
                ' header sort give "Sortiert: 2".
                Dim intSort As Integer = UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", intSort)
                If intSort = 0 Then
                    .Items("Sort").ForeColor = SystemColors.GrayText
                Else
                    .Items("Sort").ForeColor = SystemColors.ControlText
                End If

                ' Refresh makes the strip repaint at once with all the panel changes.
                .Refresh()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGridInit"
    ''' <summary>
    ''' Returns True only when the saved layout file existed and loaded without error. It returns
    ''' False after building the default layout through UltraGridInit2, and also after an exception.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            ' The layout file name joins the form and grid names, so a form named frmData gives
            ' frmData_UltraGrid1.xml in the user's application directory.
            Dim xml As String = PathCombine(ComDocsAppUserDir(), $"{Me.Name}_{UltraGrid1.Name}.xml")
            If (File.Exists(xml)) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The grid is bound to NcData before the saved layout is loaded onto it.
                    .SetDataBinding(_objDs, "NcData")
                    .DisplayLayout.LoadFromXml(xml)

                    'Filterrow Höhe laden
                    Dim FilterRowHeight As Integer = StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    ' The filter row height is stored separately under "<form
                    ' name>.UltraGrid1.RowHeight". The default 0 means none was saved, so the
                    ' height from the XML layout is kept.
                    If FilterRowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = FilterRowHeight

                    'Sache für den Add-Row Vorgang
                    .UpdateMode = UpdateMode.OnRowChange
                    ' With OnRowChange, edits reach the data source when the user leaves the row.
                    ' RetainDataAndActivation keeps the edited values and the active row when an
                    ' update is cancelled.
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    ' Deleting is switched off after the layout loads, so a saved layout cannot
                    ' turn it back on.
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False

                    'Settings
                    Call DefaultRowAppearanceGeneral(UltraGrid1, StA)
                    Call UseFixedHeaders(UltraGrid1)

                    Return True
                End With
            End If

            ' Without a saved file, the grid is configured and bound from scratch, and the
            ' function still returns False.
            Call UltraGridInit2()
            Return False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

#End Region

#Region "UltraGridInit2"
    ''' <summary>
    ''' Builds the default layout when no saved one exists. It sets a single vertical band with no
    ''' adding or deleting, multi-column sorting by header clicks, and a filter row that hides
    ''' non-matching rows. It then binds the grid to NcData. Exceptions are reported in a message
    ''' box.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                ' The multi-cell flags are combined, so block copy, paste and undo are all allowed
                ' at once.
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                ' SortMulti lets header clicks build a sort over several columns; StatusStripText
                ' counts these sorted columns.
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
                ' Rows that fail a filter are hidden, not just shown differently, so
                ' FilteredInRowCount in the status text counts only rows that stay visible.
                .DisplayLayout.Override.RowFilterAction = RowFilterAction.HideFilteredOutRows
                .DisplayLayout.Override.FilterClearButtonLocation = FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = FilterOperatorLocation.WithOperand
                ' A typed filter value takes effect only on Enter or on leaving the filter cell,
                ' not on each keystroke.
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnEnterKeyOrLeaveCell
                .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand

                Call DefaultRowAppearance(UltraGrid1, StA)

                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                ' Limiting both scroll region counts to 1 keeps the grid from being split into
                ' several scroll panes.
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .UpdateMode = UpdateMode.OnRowChange
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                ' The binding comes after all layout settings here; UseFixedHeaders(UltraGrid1) is
                ' called after binding, as in UltraGridInit.
                .SetDataBinding(_objDs, "NcData")
                Call UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGridColInit"
    ''' <summary>
    ''' Applies column settings from clsGlobal.DsLayCols to band 0 only, since BandNr never changes.
    ''' It returns silently when the layout dataset is Nothing. LayCol rows whose Key has no
    ''' matching grid column are skipped. Both drop-down collections are cleared first so each run
    ''' rebuilds them.
    ''' </summary>
    Private Sub UltraGridColInit()
        Dim BandNr As Integer = 0
        Try
            If clsGlobal.DsLayCols Is Nothing Then Exit Sub

            With UltraGrid1
                'DropDowns
                _objDsDropDown.Clear()
                _colUDropDown.Clear()

                'Spaltennamen in DataSet eintragen und Spalten formatieren
                For Each objRow As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows
                    ' Columns are matched by the Key value of each LayCol row, so layout entries
                    ' for columns absent from the loaded data are ignored.
                    If .DisplayLayout.Bands(BandNr).Columns.Exists(objRow.Item("Key")) Then
                        Dim objCol As UltraGridColumn = .DisplayLayout.Bands(BandNr).Columns(objRow.Item("Key"))

                        ' The caption goes onto the DataColumn of the dataset table at index
                        ' BandNr, matched by key, rather than onto the grid column header.
                        _objDs.Tables(BandNr).Columns(objCol.Key).Caption = objRow.Item("Caption")
                        objCol.CellActivation = objRow.Item("ActivationEdit")

                        objCol.Style = objRow.Item("StyleEdit")

                        ' Multi-line display and alphanumeric sorting apply to string columns
                        ' only. Any other type is reset to single-line with the default comparer,
                        ' so a stale setting from an earlier run does not remain.
                        If objCol.DataType = GetType(String) Then
                            objCol.CellMultiLine = objRow.Item("MultiLine")
                            If objRow.Item("SortAlphaNumeric") Then
                                objCol.SortComparer = New UGridSortComparerAlphaNumeric
                            Else
                                objCol.SortComparer = Nothing
                            End If
                        Else
                            objCol.CellMultiLine = DefaultableBoolean.False
                            objCol.SortComparer = Nothing
                        End If

                        ' Masken Einlesen
                        Call SetColMaskInput(objRow, objCol)

                        'Prozentwerte
                        If Not objRow("PercentCoreValue") Is System.DBNull.Value Then
                            ' Only Short, Integer or Double columns with a PercentCoreValue above
                            ' 0 are registered in the draw filter's PercentColumns. An existing
                            ' key is not overwritten: if "Rate" was added with 100, a later row
                            ' giving 50 leaves 100.
                            If objCol.DataType Is GetType(Short) OrElse objCol.DataType Is GetType(Integer) OrElse objCol.DataType Is GetType(Double) Then
                                If objRow("PercentCoreValue") > 0 Then
                                    If _UGridUIElementDrawFilter.PercentColumns.ContainsKey(objRow("Key")) = False Then
                                        _UGridUIElementDrawFilter.PercentColumns.Add(objRow("Key"), objRow("PercentCoreValue"))
                                    End If
                                End If
                            End If
                        End If

                        'Filteroptionen (siehe Demo Control Buch Dezember 2008: Filtering Options)
                        If objCol.Style = ColumnStyle.CheckBox Then
                            ' Check box columns filter on equality, with the column's own check
                            ' editor as the operand.
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Equals
                            objCol.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Equals
                            objCol.FilterOperandStyle = FilterOperandStyle.UseColumnEditor
                        ElseIf objCol.Style = ColumnStyle.DropDown Then
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Like
                            objCol.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Like
                            objCol.FilterOperandStyle = FilterOperandStyle.Combo
                        ElseIf objCol.Style = ColumnStyle.DropDownList Then
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Equals
                            objCol.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Equals
                            objCol.FilterOperandStyle = FilterOperandStyle.Combo
                        ElseIf objCol.Style = ColumnStyle.DropDownValidate Then
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Like
                            objCol.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Like
                            objCol.FilterOperandStyle = FilterOperandStyle.Combo
                        ElseIf objCol.DataType Is GetType(Date) Then
                            ' The range operators are separate flags, so adding them with + gives
                            ' the same set as Or. No default operator is set for date and numeric
                            ' columns.
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.GreaterThanOrEqualTo + FilterOperatorDropDownItems.LessThanOrEqualTo
                            objCol.FilterOperandStyle = FilterOperandStyle.Edit
                        ElseIf objCol.DataType Is GetType(Short) Then
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.GreaterThanOrEqualTo + FilterOperatorDropDownItems.LessThanOrEqualTo
                            objCol.FilterOperandStyle = FilterOperandStyle.Edit
                        ElseIf objCol.DataType Is GetType(Integer) Then
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.GreaterThanOrEqualTo + FilterOperatorDropDownItems.LessThanOrEqualTo
                            objCol.FilterOperandStyle = FilterOperandStyle.Edit
                        ElseIf objCol.DataType Is GetType(Double) Then
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.GreaterThanOrEqualTo + FilterOperatorDropDownItems.LessThanOrEqualTo
                            objCol.FilterOperandStyle = FilterOperandStyle.Edit
                        Else
                            ' Any other column, such as plain text, filters with Like and a combo
                            ' operand.
                            objCol.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Like
                            objCol.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Like
                            objCol.FilterOperandStyle = FilterOperandStyle.Combo
                        End If

                        ' Daten in DataDropDown setzen
                        If objCol.Style = ColumnStyle.DropDown Or objCol.Style = ColumnStyle.DropDownList Or objCol.Style = ColumnStyle.DropDownValidate Then
                            ' Each of the three drop-down styles is passed, with its layout row
                            ' and -1 cast to enumCamDataType, to UltraGridColInit2.
                            UltraGridColInit2(objCol, objRow, CType(-1, enumCamDataType))
                        Else
                            ' Other columns lose any value list, so a column whose style changed
                            ' away from a drop-down does not keep an old list.
                            objCol.ValueList = Nothing
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            ' An exception ends the whole loop, so the columns after the failing one get none of
            ' their settings.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
