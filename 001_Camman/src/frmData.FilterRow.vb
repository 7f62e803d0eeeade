' Turns the grid's filter-row conditions and the filter events of the PrilaTix control into filter
' state, then reloads data through DataLoad. FilterRowApply turns each column's conditions into
' three strings: a parameterized SQL filter with values in _dicFilterParR, a filter with literal
' values, and a readable description. New filters are also saved in the _DsRowFilter history. The
' FilterApply and FilterRemove handlers set or clear the separate "F" filter fields.
' FilterFillDropDown fills a column's filter list with distinct database values, narrowed by the
' other columns' conditions. CtrlShow shows or creates dockable panes and places them in tab
' groups by key.
Option Compare Text

Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports MelneNor
Imports EvteVik
Imports BrariTro
Imports MelneNorSettings
Imports System.Data.Common
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock

Partial Public Class frmData
    Inherits System.Windows.Forms.Form

#Region "Felder"

    ' ----- Daten -----

    ' ----- Filter -----

#End Region

#Region "Publics"

    ''' <summary>
    ''' Rebuilds the "R" filter state from the grid's filter row, optionally records it in the
    ''' filter history when bolAdd is True, reloads the data and then puts focus back on the filter
    ''' cell the user was editing. It returns at once while _InAction is set.
    ''' </summary>
    Public Sub FilterRowApply(bolAdd As Boolean)
        Try
            If _InAction Then Return
            Me.UseWaitCursor = True

            ' ----- Set RowFilter -----
            _strFilterRowR = Nothing
            ' All three strings and the parameter dictionary are reset on every call, so a filter
            ' row with no conditions leaves them Nothing or empty and switches the filter off.
            _strFilterSqlR = Nothing
            ' The dictionary is created on first use and cleared afterwards, so parameter names
            ' restart at @R1 on each call without clashing with old keys.
            If _dicFilterParR Is Nothing Then _dicFilterParR = New MelneNorSerializable.SerializableDictionary(Of String, Object)
            _dicFilterParR.Clear()
            _strFilterDesR = Nothing
            ' A single RowFilter row is staged with a new Guid and the current time. Its three
            ' text columns stay DBNull until the strings are known, and they are filled only if
            ' the filter is added to the history.
            Dim rowID As Guid = Guid.NewGuid
            Dim rowDate As DateTime = Now()

            Dim DsRowFilter As New clsDsRowFilter
            DsRowFilter.Tables("RowFilter").Rows.Add(rowID, DBNull.Value, DBNull.Value, DBNull.Value, rowDate)

            Dim lstObject As New List(Of String)
            Dim lstObjectR As New List(Of String)
            Dim lstObjectDes As New List(Of String)

            ' The counter runs across all columns, not per column, so parameter names stay unique:
            ' two conditions on one column and one on another give @R1, @R2 and @R3.
            Dim intParIndex As Int64 = 0

            ' The active cell is kept only if it belongs to the filter row, together with its edit
            ' state, so focus can be restored after DataLoad and DataRefresh rebuild the grid.
            Dim ultraActiveCell As UltraGridCell = UltraGrid1.ActiveCell
            Dim bolInFilterflStringCell As Boolean = False
            Dim bolInEditMode As Boolean = False

            With UltraGrid1
                If ultraActiveCell Is Nothing = False Then
                    If ultraActiveCell.IsFilterRowCell = True Then
                        bolInFilterflStringCell = True
                        bolInEditMode = ultraActiveCell.IsInEditMode
                    Else
                        ultraActiveCell = Nothing
                    End If
                End If

                For Each cfiCol As ColumnFilter In .DisplayLayout.Bands(0).ColumnFilters
                    ' Conditions within one column are joined with the column's own logical
                    ' operator. Whole columns are always joined with AND further down.
                    Dim strColOperator As String = UGrid.GetColumnFilterLogicalOperatorStr(cfiCol)
                    Dim strFilters As New List(Of String)
                    Dim strFiltersR As New List(Of String)
                    Dim strFiltersDes As New List(Of String)

                    ' Only columns that actually have conditions get a ColumnFilter history row.
                    If cfiCol.FilterConditions.Count > 0 Then
                        DsRowFilter.Tables("ColumnFilter").Rows.Add(rowID, cfiCol.Column.Key, CInt(cfiCol.LogicalOperator))
                    End If

                    For Each cfoCon As FilterCondition In cfiCol.FilterConditions
                        intParIndex += 1
                        Dim strPar As String = String.Format("@R{0}", intParIndex)
                        Dim strFilter As String = UGrid.GetFilterConditionStr(cfoCon)
                        ' The value text used in the literal and descriptive filters starts as the
                        ' raw compare value. The branches below quote or normalize it by column
                        ' type.
                        Dim strFilterColumnCompareValueDes As String = CStr(cfoCon.CompareValue)
                        If cfoCon.Column.DataType Is GetType(Date) Then
                            ' The slashes are escaped so the culture's date separator is not used,
                            ' giving a fixed #MM/dd/yyyy# literal.
                            strFilterColumnCompareValueDes = "#" & CDate(cfoCon.CompareValue).ToString("MM\/dd\/yyyy") & "#"
                        ElseIf cfoCon.Column.DataType Is GetType(Double) Then
                            ' Under a culture with a comma as decimal separator, "1,5" becomes
                            ' "1.5".
                            strFilterColumnCompareValueDes = strFilterColumnCompareValueDes.Replace(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, ".")
                        ElseIf cfoCon.Column.DataType Is GetType(String) Then
                            ' Embedded quotes are doubled, so a'b becomes 'a''b'.
                            strFilterColumnCompareValueDes = "'" & strFilterColumnCompareValueDes.Replace("'", "''") & "'"
                        ElseIf cfoCon.ComparisionOperator = FilterComparisionOperator.Equals Or
                    cfoCon.ComparisionOperator = FilterComparisionOperator.NotEquals Or
                    cfoCon.ComparisionOperator = FilterComparisionOperator.GreaterThan Or
                    cfoCon.ComparisionOperator = FilterComparisionOperator.GreaterThanOrEqualTo Or
                    cfoCon.ComparisionOperator = FilterComparisionOperator.LessThan Or
                    cfoCon.ComparisionOperator = FilterComparisionOperator.LessThanOrEqualTo Then
                            ' For integer columns under a plain comparison operator, the value is
                            ' reduced to a whole number. Val reads the leading number and Fix
                            ' truncates it, so "12.7abc" gives "12" and "abc" gives "0". Values
                            ' too large for Int64 also fall back to 0.
                            If cfoCon.Column.DataType Is GetType(Short) Or cfoCon.Column.DataType Is GetType(Integer) Or cfoCon.Column.DataType Is GetType(Long) Then
                                Dim strText As String = cfoCon.CompareValue.ToString

                                Dim lngValue As Int64 = 0
                                If Not Int64.TryParse(Fix(Val(strText)).ToString("F0", Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, lngValue) Then lngValue = 0
                                Dim strModified As String = lngValue.ToString()

                                ' A second range check is done against the column's own type, so
                                ' 40000 in a Short column becomes "0".
                                If cfoCon.Column.DataType Is GetType(Short) Then
                                    Dim shtValue As Short
                                    If Not Short.TryParse(strModified, shtValue) Then strModified = "0"
                                ElseIf cfoCon.Column.DataType Is GetType(Integer) Then
                                    Dim intValue As Integer
                                    If Not Integer.TryParse(strModified, intValue) Then strModified = "0"
                                Else
                                    Dim lngValue2 As Long
                                    If Not Long.TryParse(strModified, lngValue2) Then strModified = "0"
                                End If
                                ' The normalized value is written back to the grid condition. The
                                ' filter cell then shows what is really filtered, and the SQL
                                ' parameter below receives the same value.
                                If strText <> strModified Then
                                    cfoCon.CompareValue = strModified
                                End If
                                strFilterColumnCompareValueDes = strModified
                            End If
                        End If

                        ' The condition string is used as a format, with the column in {0} and the
                        ' value in {1}. The SQL version gets the parameter name, the literal
                        ' version the column key and value, and the description the header caption
                        ' and value.
                        strFilters.Add(String.Format(strFilter, cfoCon.Column.Key, strPar))
                        ' Add throws on a duplicate key. The running counter and the Clear above
                        ' keep the keys unique.
                        _dicFilterParR.Add(strPar, cfoCon.CompareValue)

                        strFiltersR.Add(String.Format(strFilter, cfoCon.Column.Key, strFilterColumnCompareValueDes))
                        strFiltersDes.Add(String.Format(strFilter, cfoCon.Column.Header.Caption, strFilterColumnCompareValueDes))
                        If cfiCol.FilterConditions.Count > 0 Then
                            DsRowFilter.Tables("FilterCondition").Rows.Add(rowID, cfiCol.Column.Key, strPar, CInt(cfoCon.ComparisionOperator), cfoCon.CompareValue)
                        End If
                    Next
                    If strFiltersR.Count > 0 Then
                        ' Each column's conditions are parenthesized so its own operator binds
                        ' first, for example "(A = @R1 OR A = @R2)" before the AND between
                        ' columns.
                        lstObjectR.Add("(" & Join(strFiltersR.ToArray, " " & strColOperator & " ") & ")")
                    End If
                    If strFilters.Count > 0 Then
                        lstObject.Add("(" & Join(strFilters.ToArray, " " & strColOperator & " ") & ")")
                    End If
                    If strFiltersDes.Count > 0 Then
                        lstObjectDes.Add("(" & Join(strFiltersDes.ToArray, " " & strColOperator & " ") & ")")
                    End If
                Next

            End With

            If lstObjectR.Count > 0 Then
                _strFilterRowR = Join(lstObjectR.ToArray, " AND ")
            End If
            ' The filter is on only when at least one column produced a SQL part.
            If lstObject.Count > 0 Then
                _strFilterSqlR = Join(lstObject.ToArray, " AND ")
                _bolFilterOnR = True
            Else
                _bolFilterOnR = False
            End If
            If lstObjectDes.Count > 0 Then
                _strFilterDesR = Join(lstObjectDes.ToArray, " AND ")
                ' The English operator words in the description are replaced by localized texts,
                ' with "und", "oder", "like" and "Not" as fallbacks. Every occurrence is replaced
                ' without regard to case.
                If _strFilterDesR.IndexOf(" AND ", StringComparison.CurrentCultureIgnoreCase) > 1 Then
                    _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, " AND ", " " & clsGlobal.Rm.GetString("FilterLogicalOperator_And", "und") & " ", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                End If
                If _strFilterDesR.IndexOf(" OR ", StringComparison.CurrentCultureIgnoreCase) > 1 Then
                    _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, " OR ", " " & clsGlobal.Rm.GetString("FilterLogicalOperator_Or", "oder") & " ", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                End If
                If _strFilterDesR.IndexOf(" LIKE ", StringComparison.CurrentCultureIgnoreCase) > 1 Then
                    _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, " LIKE ", " " & clsGlobal.Rm.GetString("FilterComparisionOperator_Like", "like") & " ", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                End If
                If _strFilterDesR.IndexOf("NOT(", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, "NOT(", clsGlobal.Rm.GetString("FilterComparisionOperator_Not", "Not") & "(", 1, -1, StringComparison.CurrentCultureIgnoreCase)
                End If
            End If

            ' Only an active filter applied with bolAdd is stored in the history, using the
            ' strings just built.
            If _bolFilterOnR And bolAdd Then
                With DsRowFilter.Tables("RowFilter").Rows(0)
                    .Item("FilterRowR") = _strFilterRowR
                    .Item("FilterSqlR") = _strFilterSqlR
                    .Item("FilterDesR") = _strFilterDesR
                End With
                ' Quotes are doubled for the Select expression. A match means the same filter is
                ' already stored.
                Dim DrIns As DataRow() = _DsRowFilter.Tables("RowFilter").Select(String.Format("FilterRowR='{0}' AND FilterSqlR='{1}' AND FilterDesR='{2}'", _strFilterRowR.Replace("'", "''"), _strFilterSqlR.Replace("'", "''"), _strFilterDesR.Replace("'", "''")))
                ' A new filter brings in its RowFilter, ColumnFilter and FilterCondition rows, all
                ' linked by rowID. For a known filter only the Date of the existing rows is
                ' refreshed, so no duplicate entry is made.
                If DrIns.Count = 0 Then
                    _DsRowFilter.Merge(DsRowFilter)
                Else
                    For Each drAkt As DataRow In DrIns
                        drAkt("Date") = rowDate
                    Next
                End If
                ' Changes are accepted right away, so the history holds no pending row states. The
                ' history control is then re-sorted when one is present.
                _DsRowFilter.AcceptChanges()
                If _CtlRowFilter IsNot Nothing Then
                    _CtlRowFilter.Sort()
                End If
            End If

            ' ----- Data Load -----
            DataLoad()
            ' The data is reloaded only after all filter fields and flags are set, since the load
            ' reads them.
            DataRefresh()

            ' ----- Activate Filter Edit -----
            If bolInFilterflStringCell Then
                Me.ActiveControl = UltraGrid1
                UltraGrid1.ActiveRow = ultraActiveCell.Row
                UltraGrid1.ActiveCell = ultraActiveCell
                If bolInEditMode Then
                    UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
                End If
            End If

        Catch ex As Exception
            ' Any failure is shown in a message box. The Finally block resets the wait cursor in
            ' every case, including the early Return.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

#End Region

    ' ---------------------- Filter Events -----------------------------
#Region "Filter Specific Events"
    ''' <summary>
    ''' Applies a preset filter from the PrilaTix control. A pending row edit is saved first, and if
    ''' DataUpdate returns zero or less the method stops with the old filter unchanged.
    ''' </summary>
    Private Sub _PrilaTix_FilterApply(sender As Object, e As PrilaTix.FilterApplyEventArgs) Handles _PrilaTix.FilterApply
        Try
            Me.UseWaitCursor = True

            ' ----- Update Data -----
            UpdateDataRow()
            ' The Return still runs the Finally block, so the wait cursor is reset.
            If GetDataRowIsEdit() Then
                Dim intResult As Int16 = DataUpdate()
                If intResult <= 0 Then Return
            End If

            ' ----- Fast Filter Clear -----
            If e.RowFilterClear Then FastFilterClear()

            ' ----- Preset Filter -----
            _strFilterRowF = e.FilterRow
            ' The event's filter strings, parameters and key replace the "F" state completely. The
            ' "R" filter-row state is only touched through FastFilterClear when RowFilterClear is
            ' set.
            _strFilterSqlF = e.FilterSql
            _dicFilterParF = e.dicFilterPar
            ' A Nothing FilterSql makes the Length check throw. The error then appears in the
            ' message box after the fields above have already been assigned.
            _strFilterKeyF = e.FilterKey

            ' ----- Set Filter Flag -----
            If _strFilterSqlF.Length > 0 Then _bolFilterOnF = True Else _bolFilterOnF = False

            ' ----- Load Data -----
            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the filter dropdown of e.Column with the distinct non-null values of that column in
    ''' NCDATA. The list is narrowed by the other columns' filter-row conditions. When a lookup
    ''' table exists, each item's display text comes from it.
    ''' </summary>
    Private Sub _PrilaTix_FilterFillDropDown(sender As Object, e As PrilaTix.FilterFillDropDownEventArgs) Handles _PrilaTix.FilterFillDropDown
        Dim cnn As System.Data.Common.DbConnection = Nothing
        Try
            Me.UseWaitCursor = True

            cnn = _pf.CreateConnection
            cnn.ConnectionString = _cnnStr
            Dim cmdLoad As System.Data.Common.DbCommand = _pf.CreateCommand

            Dim strSelect As String = ""
            Dim dataTable As DataTable = Nothing
            Dim strSelectFrom As String = ""
            Dim strSelectMember As String = ""
            Dim strDisplayMember As String = ""
            Dim dtValues As DataTable = Nothing

            Dim ultraColumn As UltraGridColumn = UltraGrid1.DisplayLayout.Bands(0).Columns(e.Column)
            ' The datatype column gets its lookup table from clsCamman, shown through the
            ' "<key>_Desc" column.
            If ultraColumn.Key.ToLower = "datatype" Then
                dtValues = clsCamman.GetDtCamDataType(ultraColumn.Key)
                strSelectMember = ultraColumn.Key
                strDisplayMember = ultraColumn.Key & "_Desc"
            Else
                ' For other columns the layout definition decides the lookup. A lookup is loaded
                ' only when DataSource is set and the value and display members differ.
                If clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ultraColumn.Key) Then
                    Dim dataRow As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ultraColumn.Key)
                    Dim intStyleEdit As Integer = CInt(dataRow("StyleEdit"))
                    strSelectFrom = dataRow("DataSource").ToString 'DataSource=Select From or Path to Xml-File
                    strSelectMember = dataRow("ValueMember").ToString
                    strDisplayMember = dataRow("DisplayMember").ToString
                    If strSelectFrom.Length > 0 And strSelectMember <> strDisplayMember Then
                        ' An XML source is read with its schema into a table named "Item", after
                        ' placeholders in the path are replaced.
                        If System.IO.Path.GetExtension(strSelectFrom).ToLower = ".xml" Then
                            strSelectFrom = EvteVik.EvteVik.PathReplacePlaceholder(strSelectFrom)
                            dtValues = New DataTable
                            dtValues.TableName = "Item"
                            dtValues.ReadXmlSchema(strSelectFrom)
                            dtValues.ReadXml(strSelectFrom)
                            ' The first column becomes the primary key so Rows.Find can look up a
                            ' display text by value.
                            dtValues.PrimaryKey = New DataColumn() {dtValues.Columns(0)}
                        Else
                            dtValues = New DataTable
                            cmdLoad = cnn.CreateCommand
                            ' A source that starts with "Select " is run as a query. Anything else
                            ' is treated as a table name through TableDirect.
                            If strSelectFrom.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                                cmdLoad.CommandType = CommandType.Text
                            Else
                                cmdLoad.CommandType = CommandType.TableDirect
                            End If
                            cmdLoad.CommandText = strSelectFrom
                            cmdLoad.Connection = cnn
                            If cnn.State = ConnectionState.Closed Then cnn.Open()
                            Dim dataReaderValues As System.Data.Common.DbDataReader = cmdLoad.ExecuteReader()
                            dtValues.Load(dataReaderValues)
                            dataReaderValues.Close()
                            dtValues.PrimaryKey = New DataColumn() {dtValues.Columns(0)}
                        End If
                    End If
                End If
            End If

            ' The distinct query always reads the grid column's key, whatever ValueMember the
            ' layout names.
            strSelectMember = ultraColumn.Key
            dataTable = New DataTable

            ' ----- Get Select Command -----
            If ultraColumn.MaxLength <= 255 Then
                strSelect = String.Format("SELECT DISTINCT {0} FROM NCDATA WHERE NOT({0} IS NULL) ORDER BY {0}", strSelectMember)
            Else
                strSelect = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NCDATA WHERE NOT({0} IS NULL) ORDER BY SUBSTRING({0}, 1, 255)", strSelectMember)
            End If

            ' ----- Build Command -----
            cmdLoad = cnn.CreateCommand
            cmdLoad.CommandType = CommandType.Text
            cmdLoad.CommandText = strSelect

            ' ----- Get FilterRow -----
            Dim lstRowFilter As New List(Of String)
            With UltraGrid1
                Dim intParIndex As Int64 = 0
                For Each cfiCol As ColumnFilter In .DisplayLayout.Bands(0).ColumnFilters
                    Dim strColOperator As String = UGrid.GetColumnFilterLogicalOperatorStr(cfiCol)
                    ' The column's own conditions are skipped, so its dropdown lists every value
                    ' still possible under the other filters. Parameter names are numbered here on
                    ' their own from @R1.
                    If cfiCol.Column.Key.ToLower <> strSelectMember.ToLower Then
                        Dim lstRowFilterCol As New List(Of String)
                        For Each cfoCon As FilterCondition In cfiCol.FilterConditions
                            intParIndex += 1
                            Dim strPar As String = String.Format("@R{0}", intParIndex)
                            Dim strFilterCon As String = UGrid.GetFilterConditionStr(cfoCon)
                            lstRowFilterCol.Add(String.Format(strFilterCon, cfoCon.Column.Key, strPar))

                            ' Each compare value is passed as a command parameter, never as text
                            ' in the SQL.
                            Dim camPar As System.Data.Common.DbParameter = cmdLoad.CreateParameter
                            camPar.ParameterName = strPar
                            camPar.Value = cfoCon.CompareValue
                            cmdLoad.Parameters.Add(camPar)
                        Next
                        If lstRowFilterCol.Count > 0 Then
                            lstRowFilter.Add("(" & Join(lstRowFilterCol.ToArray, " " & strColOperator & " ") & ")")
                        End If
                    End If
                Next
            End With
            Dim strRowFilter As String = Nothing
            If lstRowFilter.Count > 0 Then
                strRowFilter = Join(lstRowFilter.ToArray, " AND ")
            End If
            ' With other filters present, the statement is rebuilt with the same parameters, for
            ' example "... WHERE (NOT(X IS NULL)) AND ((A = @R1)) ORDER BY X".
            If strRowFilter IsNot Nothing Then
                If ultraColumn.MaxLength <= 255 Then
                    strSelect = String.Format("SELECT DISTINCT {0} FROM NCDATA WHERE (NOT({0} IS NULL)) AND ({1}) ORDER BY {0}", strSelectMember, strRowFilter)
                Else
                    strSelect = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NCDATA WHERE (NOT({0} IS NULL)) AND ({1}) ORDER BY SUBSTRING({0}, 1, 255)", strSelectMember, strRowFilter)
                End If
                cmdLoad.CommandText = strSelect
            End If

            ' ----- Data Load -----
            cmdLoad.Connection = cnn
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            clsDbPf.CommandFix(cmdLoad)

            Dim dataReader As System.Data.Common.DbDataReader = cmdLoad.ExecuteReader()
            dataTable.Load(dataReader)
            dataReader.Close()
            ' The connection is closed once the values are read. The Finally block still disposes
            ' it on every path.
            If cnn.State = ConnectionState.Open Then cnn.Close()

            ' ----- Add Bounds ItemValueList -----
            If e.ugValueList.ValueListItems.Count > 0 Then
                e.ugValueList.ValueListItems.Clear()
            End If
            For Each dataRow As DataRow In dataTable.Rows
                Dim ultraValueLitem As Infragistics.Win.ValueListItem = Nothing

                ' Without a lookup the raw value is used as the item. With a lookup, a value
                ' missing from it falls back to its own text, and a found value shows the lookup's
                ' display column.
                If dtValues Is Nothing Then
                    ultraValueLitem = New Infragistics.Win.ValueListItem(dataRow(strSelectMember))
                Else
                    Dim dataRowValue As DataRow = dtValues.Rows.Find(dataRow(strSelectMember))
                    If dataRowValue Is Nothing Then
                        ultraValueLitem = New Infragistics.Win.ValueListItem(dataRow(strSelectMember), dataRow(strSelectMember).ToString)
                    Else
                        ultraValueLitem = New Infragistics.Win.ValueListItem(dataRow(strSelectMember), dataRowValue.Item(strDisplayMember).ToString)
                    End If
                End If
                e.ugValueList.ValueListItems.Add(ultraValueLitem)
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If cnn IsNot Nothing Then cnn.Dispose()
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Turns off the preset "F" filter and reloads the data. The fast filter is cleared only when
    ''' requested. The "F" strings are kept, and only the flag changes.
    ''' </summary>
    Private Sub _PrilaTix_FilterRemove(sender As Object, e As PrilaTix.FilterRemoveEventArgs) Handles _PrilaTix.FilterRemove
        Try
            Me.UseWaitCursor = True
            If e.RowFilterClear Then FastFilterClear()
            _bolFilterOnF = False
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shows the dockable pane with key name. An existing pane is localized, shown and activated.
    ''' Otherwise a new Panel becomes the pane's control and is put into a tab group chosen by the
    ''' key.
    ''' </summary>
    Private Sub CtrlShow(name As String)
        Try
            With UltraDockManager1
                ' BeginUpdate is matched by EndUpdate in the Finally block, so the dock manager
                ' resumes layout even when an error occurs.
                .BeginUpdate()
                If .ControlPanes.Exists(name) Then
                    Dim ctrlPane As DockableControlPane = .ControlPanes(name)
                    CtrlPaneLocalize(ctrlPane)
                    With ctrlPane
                        .Show()
                        .Activate()
                    End With

                Else
                    Dim panCtrl As New Panel
                    panCtrl.Name = "Panel_" & name
                    panCtrl.Parent = Me
                    ' The new pane holds an empty Panel named "Panel_" plus the key. Keys are
                    ' compared in lower case for the choices below.
                    Dim dcpCtrl As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Add(name, panCtrl)
                    CtrlPaneLocalize(dcpCtrl)
                    ' Each key family has its own target tab group. When that group does not
                    ' exist, the pane is docked on the right side instead.
                    If dcpCtrl.Key.ToLower = "CtlFiles".ToLower Then
                        If .PaneFromKey("TabGroupRightTop") Is Nothing Then
                            dcpCtrl.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                        Else
                            DirectCast(.PaneFromKey("TabGroupRightTop"), Infragistics.Win.UltraWinDock.DockableGroupPane).Panes.Add(dcpCtrl)
                            dcpCtrl.Show()
                            dcpCtrl.Activate()
                        End If
                    ElseIf dcpCtrl.Key.ToLower = "QuadaVo".ToLower Or dcpCtrl.Key.ToLower = "PrilaTix".ToLower Then
                        If .PaneFromKey("TabGroupRightBottom") Is Nothing Then
                            dcpCtrl.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                        Else
                            DirectCast(.PaneFromKey("TabGroupRightBottom"), Infragistics.Win.UltraWinDock.DockableGroupPane).Panes.Add(dcpCtrl)
                            dcpCtrl.Show()
                            dcpCtrl.Activate()
                        End If
                    ElseIf dcpCtrl.Key.ToLower = "CtlData".ToLower Then
                        If .PaneFromKey("TabGroupBottomLeft") Is Nothing Then
                            dcpCtrl.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                        Else
                            DirectCast(.PaneFromKey("TabGroupBottomLeft"), Infragistics.Win.UltraWinDock.DockableGroupPane).Panes.Add(dcpCtrl)
                            dcpCtrl.Show()
                            dcpCtrl.Activate()
                        End If
                    ElseIf dcpCtrl.Key.ToLower = "TbMemo".ToLower Or dcpCtrl.Key.ToLower = "WebBrowser".ToLower Or dcpCtrl.Key.ToLower = "PluginCtlWebView2".ToLower Then
                        If .PaneFromKey("TabGroupBottomRight1") Is Nothing Then
                            dcpCtrl.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                        Else
                            DirectCast(.PaneFromKey("TabGroupBottomRight1"), Infragistics.Win.UltraWinDock.DockableGroupPane).Panes.Add(dcpCtrl)
                            dcpCtrl.Show()
                            dcpCtrl.Activate()
                        End If
                    ElseIf dcpCtrl.Key.ToLower = "PluginCtlImageView".ToLower Then
                        If .PaneFromKey("TabGroupBottomRight2") Is Nothing Then
                            dcpCtrl.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                        Else
                            DirectCast(.PaneFromKey("TabGroupBottomRight2"), Infragistics.Win.UltraWinDock.DockableGroupPane).Panes.Add(dcpCtrl)
                            dcpCtrl.Show()
                            dcpCtrl.Activate()
                            ' Image view panes are reset in size and their control is matched to
                            ' the pane. Errors from this resize are ignored so the pane is still
                            ' shown.
                            Try
                                dcpCtrl.ResetSize()
                                dcpCtrl.Control.Size = dcpCtrl.Size
                            Catch ex As Exception

                            End Try
                        End If
                    Else
                        ' Keys not named above go to TabGroupBottomRight3.
                        If .PaneFromKey("TabGroupBottomRight3") Is Nothing Then
                            dcpCtrl.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                        Else
                            DirectCast(.PaneFromKey("TabGroupBottomRight3"), Infragistics.Win.UltraWinDock.DockableGroupPane).Panes.Add(dcpCtrl)
                            dcpCtrl.Show()
                            dcpCtrl.Activate()
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try
    End Sub

End Class
