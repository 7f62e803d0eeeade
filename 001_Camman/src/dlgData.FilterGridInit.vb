' Turns the grid's filter-row conditions into three filter strings, a parameter dictionary and a
' filter record, then reloads and refreshes the data. It also sets up the grid either from a saved
' XML layout or from built-in defaults, and sets each column's editing, sorting and filter
' operators from the layout table in clsGlobal.DsLayCols. FilterRowApply shares its results with
' the rest of the form through the fields _strFilterRowR, _strFilterSqlR, _dicFilterParR,
' _strFilterDesR and _bolFilterOnR. UltraGridInit falls back to UltraGridInit2 when no saved
' layout file exists. UltraGridColInit only touches columns that already exist in band 0, so it
' has an effect only once the grid is bound.
Imports MelneNor.UGrid
Imports Infragistics.Win.UltraWinGrid
Imports JalleLia
Imports MelneNorSerializable

Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "RowFilter ..."
#End Region

    Public Sub FilterRowApply(ByVal bolAdd As Boolean)

        ' Condition counter for the whole call, across all columns, so parameter names run @R1,
        ' @R2, … and never repeat within one dictionary.
        Dim I As Long
        Dim strFeld As String
        Dim strFeldValue As String
        Dim guidFilterT As Guid
        Dim cFilter As clsDsRowFilter
        Dim strFilterSql As String
        Dim strList1 As List(Of String)
        Dim strList2 As List(Of String)
        Dim strList3 As List(Of String)
        Dim uGrid1 As UltraGrid
        Dim uCell1 As UltraGridCell
        Dim bolActiveCell As Boolean
        Dim bolInEditMode As Boolean
        Dim cFilter2 As ColumnFilter
        Dim strLogicalOperator As String
        Dim strList4 As List(Of String)
        Dim strList5 As List(Of String)
        Dim strList6 As List(Of String)
        Dim cFilterCon As Infragistics.Win.UltraWinGrid.FilterCondition

        Try
            ' Re-entry guard: while _InAction is set, the call returns before the wait cursor or
            ' any result field is touched.
            If _InAction Then Exit Sub
            Me.UseWaitCursor = True

            ' The previous results are reset first, so a grid with no conditions leaves all three
            ' strings Nothing, an empty dictionary and _bolFilterOnR False.
            _strFilterRowR = Nothing
            _strFilterSqlR = Nothing
            If _dicFilterParR Is Nothing Then _dicFilterParR = New SerializableDictionary(Of String, Object)
            _dicFilterParR.Clear()
            _strFilterDesR = Nothing

            guidFilterT = Guid.NewGuid
            cFilter = New clsDsRowFilter
            ' Creates one header row for this filter, with a new Guid and the current time. Its
            ' three text fields stay DBNull unless they are filled at the end.
            cFilter.Tables("RowFilter").Rows.Add(New Object() {guidFilterT, DBNull.Value, DBNull.Value, DBNull.Value, Now})

            strList1 = New List(Of String)
            strList2 = New List(Of String)
            strList3 = New List(Of String)

            uGrid1 = Me.UltraGrid1
            ' Remembers whether a filter-row cell was active, and whether it was being edited.
            ' DataLoad and DataRefresh run later, and afterwards the same cell is re-activated so
            ' the user can go on working in the filter row.
            uCell1 = uGrid1.ActiveCell
            bolActiveCell = False
            bolInEditMode = False
            If uCell1 IsNot Nothing Then
                If uCell1.IsFilterRowCell Then
                    bolActiveCell = True
                    bolInEditMode = uCell1.IsInEditMode
                Else
                    uCell1 = Nothing
                End If
            End If

            With uGrid1
                For Each cFilter2 In .DisplayLayout.Bands(0).ColumnFilters
                    ' The column's logical operator as text. It joins this column's conditions in
                    ' all three strings.
                    strLogicalOperator = MelneNor.UGrid.GetColumnFilterLogicalOperatorStr(cFilter2)
                    strList4 = New List(Of String)
                    strList5 = New List(Of String)
                    strList6 = New List(Of String)

                    If cFilter2.FilterConditions.Count > 0 Then
                        ' Adds a ColumnFilter record only for columns that actually have
                        ' conditions, storing the key and the operator as an integer.
                        cFilter.Tables("ColumnFilter").Rows.Add(New Object() {guidFilterT, cFilter2.Column.Key, CInt(cFilter2.LogicalOperator)})
                    End If

                    For Each cFilterCon In cFilter2.FilterConditions

                        I = I + 1
                        strFeld = String.Format("@R{0}", I)
                        ' Template with {0} for the column and {1} for the value. For example, a
                        ' template "{0} = {1}" gives "Name = @R1" here and "Name = 'x'" in the
                        ' literal form.
                        strFilterSql = MelneNor.UGrid.GetFilterConditionStr(cFilterCon)

                        strFeldValue = cFilterCon.CompareValue
                        If cFilterCon.Column.DataType Is GetType(Date) Then
                            ' The escaped slashes force a literal "/" whatever the culture's date
                            ' separator is, and the value is wrapped in # as a date literal.
                            strFeldValue = "#" & CDate(cFilterCon.CompareValue).ToString("MM\/dd\/yyyy") & "#"
                        ElseIf cFilterCon.Column.DataType Is GetType(Double) Then
                            ' A comma decimal becomes a point, so "1,5" becomes "1.5".
                            strFeldValue = strFeldValue.Replace(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, ".")
                        ElseIf cFilterCon.Column.DataType Is GetType(String) Then
                            ' Embedded quotes are doubled before quoting, so it's becomes 'it''s'.
                            strFeldValue = "'" & strFeldValue.Replace("'", "''") & "'"
                        ElseIf (cFilterCon.ComparisionOperator = FilterComparisionOperator.Equals Or cFilterCon.ComparisionOperator = FilterComparisionOperator.NotEquals Or
                                cFilterCon.ComparisionOperator = FilterComparisionOperator.GreaterThan Or cFilterCon.ComparisionOperator = FilterComparisionOperator.GreaterThanOrEqualTo Or
                                cFilterCon.ComparisionOperator = FilterComparisionOperator.LessThan Or cFilterCon.ComparisionOperator = FilterComparisionOperator.LessThanOrEqualTo) AndAlso
                                (cFilterCon.Column.DataType Is GetType(Int16) Or cFilterCon.Column.DataType Is GetType(Int32) Or cFilterCon.Column.DataType Is GetType(Int64)) Then
                            Dim strDataTypeVal As String
                            Dim strDataType As String
                            Dim numDataTypeVal As Int64
                            strDataTypeVal = cFilterCon.CompareValue.ToString
                            ' Val reads the leading number and Fix cuts off the fraction. For
                            ' example, "12.7" gives 12 and "12abc" gives 12.
                            numDataTypeVal = CLng(Fix(Val(strDataTypeVal)))
                            strDataType = numDataTypeVal.ToString
                            If cFilterCon.Column.DataType Is GetType(Int16) Then
                                Dim shiDataType As Int16
                                ' A value outside the column type's range becomes "0". For
                                ' example, 40000 on an Int16 column fails TryParse and is
                                ' replaced.
                                If Int16.TryParse(strDataType, shiDataType) = False Then strDataType = "0"
                            ElseIf cFilterCon.Column.DataType Is GetType(Int32) Then
                                Dim intDataType As Int32
                                If Int32.TryParse(strDataType, intDataType) = False Then strDataType = "0"
                            Else
                                Dim lngDataType As Int64
                                If Int64.TryParse(strDataType, lngDataType) = False Then strDataType = "0"
                            End If
                            ' Writes the normalized text back into the grid's condition, so the
                            ' filter row shows the value that was actually applied.
                            If strDataTypeVal <> strDataType Then cFilterCon.CompareValue = strDataType
                            strFeldValue = strDataType
                        End If

                        ' Parameterized form: the column key plus the @R name. The matching value
                        ' goes into the dictionary on the next line, under the same name.
                        strList5.Add(String.Format(strFilterSql, cFilterCon.Column.Key, strFeld))      'SQL-FilterRow
                        ' Stores CompareValue without quotes or # delimiters. For integer columns
                        ' it is already normalized, since the write-back above runs first.
                        _dicFilterParR.Add(strFeld, cFilterCon.CompareValue)                           'Param-FilterRow

                        ' Literal form with the formatted value inlined. It feeds _strFilterRowR.
                        strList4.Add(String.Format(strFilterSql, cFilterCon.Column.Key, strFeldValue))                                  'SQL
                        ' Description form uses the header caption instead of the key, for
                        ' display.
                        strList6.Add(String.Format(strFilterSql, cFilterCon.Column.Header.Caption, strFeldValue))          'Description

                        If cFilter2.FilterConditions.Count > 0 Then
                            ' One FilterCondition record per condition, keyed by the filter Guid
                            ' and column key. It stores the parameter name, the operator as an
                            ' integer and the compare value.
                            cFilter.Tables("FilterCondition").Rows.Add(New Object() {guidFilterT, cFilter2.Column.Key, strFeld, CInt(cFilterCon.ComparisionOperator), cFilterCon.CompareValue})
                        End If

                    Next

                    ' For example, two conditions on A joined by OR and one on B give "(A > 1 OR A
                    ' < 5)" here, and "(A > 1 OR A < 5) AND (B = 2)" after the join below.
                    If strList4.Count > 0 Then strList1.Add("(" & Join(strList4.ToArray, String.Format(" {0} ", strLogicalOperator)) & ")")
                    If strList5.Count > 0 Then strList2.Add("(" & Join(strList5.ToArray, String.Format(" {0} ", strLogicalOperator)) & ")")
                    If strList6.Count > 0 Then strList3.Add("(" & Join(strList6.ToArray, String.Format(" {0} ", strLogicalOperator)) & ")")

                Next cFilter2
            End With

            If strList1.Count > 0 Then
                _strFilterRowR = Join(strList1.ToArray, " AND ")
            End If

            If strList2.Count > 0 Then
                _strFilterSqlR = Join(strList2.ToArray, " AND ")
                ' The filter counts as on only when at least one condition produced a
                ' parameterized term.
                _bolFilterOnR = True
            Else
                _bolFilterOnR = False
            End If

            If strList3.Count > 0 Then
                _strFilterDesR = Join(strList3.ToArray, " AND ")
                ' The description is made readable by swapping the English operator words for
                ' resource strings. The matching ignores case and covers every occurrence, with
                ' one pass each for AND, OR, LIKE and NOT(.
                If _strFilterDesR.IndexOf(" AND ", StringComparison.CurrentCultureIgnoreCase) > 1 Then _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, " AND ", String.Format(" {0} ", clsGlobal.Rm.GetString("FilterLogicalOperator_And", "und")), 1, -1, StringComparison.CurrentCultureIgnoreCase)
                If _strFilterDesR.IndexOf(" OR ", StringComparison.CurrentCultureIgnoreCase) > 1 Then _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, " OR ", String.Format(" {0} ", clsGlobal.Rm.GetString("FilterLogicalOperator_Or", "oder")), 1, -1, StringComparison.CurrentCultureIgnoreCase)
                If _strFilterDesR.IndexOf(" LIKE ", StringComparison.CurrentCultureIgnoreCase) > 1 Then _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, " LIKE ", String.Format(" {0} ", clsGlobal.Rm.GetString("FilterComparisionOperator_Like", "like")), 1, -1, StringComparison.CurrentCultureIgnoreCase)
                If _strFilterDesR.IndexOf("NOT(", StringComparison.CurrentCultureIgnoreCase) > -1 Then _strFilterDesR = MelneNor.Text.Vb6Replace(_strFilterDesR, "NOT(", String.Format("{0}(", clsGlobal.Rm.GetString("FilterComparisionOperator_Not", "Not")), 1, -1, StringComparison.CurrentCultureIgnoreCase)
            End If

            ' Without bolAdd, or with no conditions, the record's text fields stay DBNull.
            If _bolFilterOnR And bolAdd Then
                With cFilter.Tables("RowFilter").Rows(0)
                    .Item("FilterRowR") = _strFilterRowR
                    .Item("FilterSqlR") = _strFilterSqlR
                    .Item("FilterDesR") = _strFilterDesR
                End With
            End If

            ' Reload first and then refresh, so the new filter fields are in place before the data
            ' is fetched.
            DataLoad()
            DataRefresh()

            'Activate Cell
            If bolActiveCell Then
                ' The row is made active before the cell, then edit mode is restored if it was
                ' active before.
                uGrid1.ActiveRow = uCell1.Row
                uGrid1.ActiveCell = uCell1
                If bolInEditMode Then uGrid1.PerformAction(UltraGridAction.EnterEditMode)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Runs on both success and error, so the wait cursor is always cleared.
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a saved layout was loaded. It returns False when the default setup in
    ''' UltraGridInit2 was used instead, or when an error occurred.
    ''' </summary>
    Private Function UltraGridInit() As Boolean

        Dim strFilterLayout As String

        Try

            ' The layout file is per form and per grid, named "<form>_<grid>.xml" in the user's
            ' application documents folder.
            strFilterLayout = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
            If System.IO.File.Exists(strFilterLayout) = True Then
                With Me.UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_objDs, "NcData")
                    .DisplayLayout.LoadFromXml(strFilterLayout)
                    ' A stored row height of 0, which is also the default when nothing is stored,
                    ' keeps the filter-row height from the loaded layout.
                    Dim numRowHeight As Integer = clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If numRowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = numRowHeight
                    End If
                    ' These are set after LoadFromXml, so the grid stays read-only with these
                    ' update settings whatever the saved file contains.
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, clsGlobal.StA)
                    MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)
                End With                ' Me.UltraGrid1
                Return True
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
    ''' Full default setup for the case where no saved layout exists: one vertical band, read-only
    ''' rows, and a filter row whose operator sits with the operand. Filters are applied when the
    ''' user leaves a filter cell, and filtered-out rows are hidden.
    ''' </summary>
    Private Sub UltraGridInit2()

        Try
            With Me.UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                ' Multi-cell operations are limited to copying with headers and undo/redo, which
                ' fits the grid's read-only settings.
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.CopyWithHeaders Or AllowMultiCellOperation.Undo Or AllowMultiCellOperation.Redo
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.DropDownList
                .DisplayLayout.Override.RowFilterAction = RowFilterAction.HideFilteredOutRows
                .DisplayLayout.Override.FilterClearButtonLocation = FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnLeaveCell
                .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                MelneNor.UGrid.DefaultRowAppearance(Me.UltraGrid1, clsGlobal.StA)
                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                ' Binding happens after the layout settings are made, and fixed headers are
                ' applied to the bound columns afterwards.
                .SetDataBinding(_objDs, "NcData")
                MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)
            End With            ' Me.UltraGrid1

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Applies each LayCol row to the grid column with the same Key. Rows whose key is not a band-0
    ''' column are skipped. A missing layout table ends the call with no changes.
    ''' </summary>
    Private Sub UltraGridColInit()
        Dim objUGridUColX As UltraGridColumn                'Column
        Dim drLay As DataRow
        Dim u As UltraGrid

        Try
            If clsGlobal.DsLayCols Is Nothing Then Exit Sub

            u = Me.UltraGrid1
            ' Both drop-down stores are emptied before the loop, so each run rebuilds them from
            ' the columns' own UltraGridColInit2 calls.
            _objDsDropDown.Clear()
            _colUDropDown.Clear()

            For Each drLay In clsGlobal.DsLayCols.Tables("LayCol").Rows

                If u.DisplayLayout.Bands(0).Columns.Exists(drLay("Key")) Then
                    objUGridUColX = u.DisplayLayout.Bands(0).Columns.Item(drLay("Key"))

                    'Column
                    _objDs.Tables(0).Columns(objUGridUColX.Key).Caption = drLay("Caption")
                    ' The stored numbers are converted with CShort and assigned directly as the
                    ' column's activation and style settings.
                    objUGridUColX.CellActivation = CShort(drLay("ActivationEdit"))
                    objUGridUColX.Style = CShort(drLay("StyleEdit"))

                    'Column Edit
                    If objUGridUColX.DataType Is GetType(String) Then
                        objUGridUColX.CellMultiLine = CShort(drLay("MultiLine"))
                        ' Alphanumeric sorting applies only to string columns. Every other column
                        ' gets its comparer cleared.
                        If drLay("SortAlphaNumeric") Then
                            objUGridUColX.SortComparer = New MelneNor.UGridSortComparerAlphaNumeric
                        Else
                            objUGridUColX.SortComparer = Nothing
                        End If
                    Else
                        objUGridUColX.CellMultiLine = Infragistics.Win.DefaultableBoolean.False
                        objUGridUColX.SortComparer = Nothing
                    End If
                    MelneNor.UGrid.SetColMaskInput(drLay, objUGridUColX)

                    'PercentCoreValue
                    If drLay("PercentCoreValue") IsNot DBNull.Value Then
                        ' Percent display is registered only for Int16, Int32 and Double columns
                        ' with a positive core value. The ContainsKey check keeps a repeated run
                        ' from adding the same key twice.
                        If objUGridUColX.DataType Is GetType(Int16) OrElse objUGridUColX.DataType Is GetType(Int32) OrElse objUGridUColX.DataType Is GetType(Double) Then
                            If drLay("PercentCoreValue") > 0 Then
                                If _UGridUIElementDrawFilter.PercentColumns.ContainsKey(drLay("Key")) = False Then
                                    _UGridUIElementDrawFilter.PercentColumns.Add(drLay("Key"), drLay("PercentCoreValue"))
                                End If
                            End If
                        End If
                    End If

                    ' Style is checked before data type. A drop-down column of any type therefore
                    ' gets Like or Equals with a combo operand, and the type branches apply only
                    ' to the other styles.
                    If objUGridUColX.Style = ColumnStyle.CheckBox Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Equals
                        objUGridUColX.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Equals
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.UseColumnEditor                    'Sonst wird Filter als String verwendet
                    ElseIf objUGridUColX.Style = ColumnStyle.DropDown Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Like
                        objUGridUColX.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Like
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.Combo
                    ElseIf objUGridUColX.Style = ColumnStyle.DropDownList Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Equals
                        objUGridUColX.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Equals
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.Combo
                    ElseIf objUGridUColX.Style = ColumnStyle.DropDownValidate Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Like
                        objUGridUColX.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Like
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.Combo
                    ElseIf objUGridUColX.DataType Is GetType(Date) Then
                        ' Date and numeric columns offer only <= and >= and set no default
                        ' operator. These match the operators that FilterRowApply turns into date
                        ' or normalized numeric values.
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.LessThanOrEqualTo Or FilterOperatorDropDownItems.GreaterThanOrEqualTo
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.DropDownList
                    ElseIf objUGridUColX.DataType Is GetType(Int16) Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.LessThanOrEqualTo Or FilterOperatorDropDownItems.GreaterThanOrEqualTo
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.DropDownList
                    ElseIf objUGridUColX.DataType Is GetType(Int32) Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.LessThanOrEqualTo Or FilterOperatorDropDownItems.GreaterThanOrEqualTo
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.DropDownList
                    ElseIf objUGridUColX.DataType Is GetType(Double) Then
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.LessThanOrEqualTo Or FilterOperatorDropDownItems.GreaterThanOrEqualTo
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.DropDownList
                    Else
                        objUGridUColX.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Like
                        objUGridUColX.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Like
                        objUGridUColX.FilterOperandStyle = FilterOperandStyle.Combo
                    End If

                    ' Drop-down styles get their value list from UltraGridColInit2. All other
                    ' columns have any earlier value list removed.
                    If objUGridUColX.Style = ColumnStyle.DropDown Or objUGridUColX.Style = ColumnStyle.DropDownList Or objUGridUColX.Style = ColumnStyle.DropDownValidate Then
                        UltraGridColInit2(objUGridUColX, drLay, -1)
                    Else
                        objUGridUColX.ValueList = Nothing
                    End If

                End If

            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
