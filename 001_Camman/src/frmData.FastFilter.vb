' Routes toolbar clicks from the files control and feedback from control and DLL plugins to the
' matching action, and implements the fast filter that turns the active grid cell into a column
' filter on UltraGrid1. Before the fast filter builds conditions, it commits pending edits in each
' shown grid and the memo box through UpdateDataRow and saves a changed current row through
' DataUpdate; it then calls FilterRowApply. FastFilterDoubleClickCell_Before records the in-edit
' selection of the active cell in _UgCellIsInEditMode, _UgCellSelStart and _UgCellSelText.
' FastFilterDoubleClickCell reads them to build a partial-match pattern, and
' FastFilterDoubleClickCell_After resets them. Option Compare Text makes the = comparisons on keys
' and feedback strings case-insensitive.
Option Compare Text

Imports Infragistics.Win.UltraWinGrid
Imports MelneNorSerializable
Imports GalbeVex

Partial Public Class frmData
    Inherits System.Windows.Forms.Form

#Region "Declarations"

#Region "Variables"

#End Region '#Region "Variables"

#Region "Controls"

#End Region '#Region "Controls"

#Region "ObjectVariables"

#End Region '#Region "ObjectVariables"

#Region "DbVariables"

#End Region '#Region "DbVariables"

#Region "Ado/BindingSource"

#End Region '#Region "Ado/BindingSource"

#End Region '#Region "Declarations"


    ''' <summary>
    ''' Dispatches a tool key from the files control to one action. _IsToolClick is True for the
    ''' whole dispatch, and the Finally clears it even when an action throws or a branch returns
    ''' early.
    ''' </summary>
    Private Sub _CtlFiles_ToolClick(ByVal sender As Object, ByVal e As ctlFilesEventArgs) Handles _CtlFiles.ToolClick
        Try
            ' Toolbar: PlugIns, WebBrowser, ...
            If (e.Key = "ToolProgramCall" _
                Or e.Key = "ToolFigInsert" _
                Or e.Key = "ToolFileImport" _
                Or e.Key.StartsWith("Plugin")) AndAlso DemoLocked() Then

                ' Program calls and plugin keys end here while DemoLocked() returns True. This
                ' exit comes before _IsToolClick is set.
                Return
            End If
            ' Removes every "Tool" in the key, ignoring case, so "ToolWebBrowser" gives
            ' "WebBrowser"; a plugin key such as "PluginCtlX" contains no "Tool" and stays as it
            ' is.
            Dim sKeyName As String = Replace(e.Key, "Tool", "", 1, , CompareMethod.Text)
            _IsToolClick = True

            ' Without a machine, the call passes an empty machine and False, ignoring
            ' e.IsMultiProgramCallFilename.
            If e.Key = "ToolProgramCall" Then
                If e.Machine.Length = 0 Then
                    PrgCall(e.File, "", False, Nothing)
                Else
                    PrgCall(e.File, e.Machine, e.IsMultiProgramCallFilename, Nothing)
                End If

            ElseIf e.Key = "ToolFigInsert" Then
                clsPeps.FigInsert(_objCamData, e.File)

            ElseIf e.Key = "ToolFileImport" Then
                clsPeps.FileImport(_objCamData, e.File)

            ElseIf e.Key = "ToolExportFile" Then
                ExportSelFilesToDirNc(e.SelFilesWithZip)

            ElseIf e.Key = "ToolWebBrowser" Then
                ' The control is shown first and then looked up by the same stripped key; if the
                ' lookup gives Nothing, the handler returns and the Finally still resets
                ' _IsToolClick.
                CtrlShow(sKeyName)
                Dim ctl As Control = CtrlGet(sKeyName)
                If ctl Is Nothing Then
                    Return
                End If
                clsWebBrowser.WebBrowserClear(CType(ctl, WebBrowser))
                ' Navigates to the path that GetWebBrowserFile returns for e.File under
                ' _WebBrowserFileCopyTimeout, not to e.File itself.
                CType(ctl, WebBrowser).Navigate(MelneNor.MyWebBrowser.GetWebBrowserFile(e.File, _WebBrowserFileCopyTimeout, False))

                ' The caption is the resource text for the web browser followed by the file, e.g.
                ' "WebBrowser - [part.nc]".
                CtrlCaption(ctl.Name,
                    clsGlobal.Rm.GetString("WebBrowser_Text", "WebBrowser") &
                    String.Format(" - [{0}]", e.File))

            ElseIf e.Key = "ToolCamCadLog" Then
                ' The log is shown before it is updated with the file, machine and multi-program
                ' flag.
                CamCadLogShow()
                CamCadLogUpdate(e.File, e.Machine, e.IsMultiProgramCallFilename)

            ElseIf e.Key.StartsWith("PluginCtl") Then
                ' CtrlShow gets the full key while CtrlGet gets sKeyName; for plugin keys without
                ' "Tool" both are the same string.
                CtrlShow(e.Key)
                Dim ctl As Control = CtrlGet(sKeyName)
                If ctl Is Nothing Then
                    Return
                End If
                ' The plugin instance and its configured caption are both looked up by the
                ' control's name, so that name must be registered with _pluginCtlServices.
                Dim ipc As PluginIface.IPluginCtl = _pluginCtlServices.PluginCtlGet(ctl.Name)
                Dim sCaption As String = _pluginCtlServices.PluginCtlInfos(ctl.Name).Caption

                ' Ctrl-Caption
                If sCaption.Length = 0 Then
                    ' An empty configured caption falls back to the caption the plugin instance
                    ' reports.
                    sCaption = ipc.Instance.Caption
                End If
                CtrlCaption(ctl.Name, sCaption & String.Format(" - [{0}]", e.File))

                ' frmData: Parameter setzen -> /CtrlOptions
                ipc.Instance.Parameter = "/firmcodetype " & clsGlobal.LicenseFirmCodeType & " " &
                    "/country " & clsGlobal.Country & " " &
                    "/open"
                ' The file is assigned after the parameter string, which carries the license firm
                ' code type, the country and "/open"; e.File is the same file that the caption
                ' shows.
                ipc.Instance.Filename = e.File
                ipc = Nothing

            ElseIf e.Key.StartsWith("PluginDll") Then
                ' DLL plugins get only the key and the caller name "CtlFiles", while EXE plugins
                ' also get e.CalledBy and e.File.
                PluginDllRun(e.Key, "CtlFiles")

            ElseIf e.Key.StartsWith("PluginExe") Then
                PluginExeRun(e.Key, e.CalledBy, e.File)

            End If
        Catch ex As Exception
            ' Any failure is shown as the full exception text in a critical message box instead of
            ' being passed on to the caller.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            _IsToolClick = False
        End Try
    End Sub


#Region "Fast-Filter"


    ''' <summary>
    ''' Brings pending cell edits into the bound rows before a row state is checked or saved, for
    ''' UltraGrid1 and for the grids of _CtlData, _CtlNstAsm, _CtlNstOrd and _CtlNstPrt when those
    ''' are not Nothing. A cell in edit mode with a valid editor value is committed with
    ''' ExitEditMode(True); an invalid value is discarded by CancelUpdate, so the row never takes a
    ''' value its editor rejects.
    ''' </summary>
    Public Sub UpdateDataRow()

        Dim ug As UltraGrid = UltraGrid1
        If Not IsNothing(ug.ActiveCell) AndAlso _
        ug.ActiveCell.IsDataCell AndAlso _
        ug.ActiveCell.IsInEditMode Then

            If ug.ActiveCell.EditorResolved.IsValid Then
                ug.ActiveCell.EditorResolved.ExitEditMode(True)
            Else    '-- 15.04.2008, 10.0.0.8
                ug.ActiveCell.CancelUpdate()
            End If


        End If
        ug = Nothing

        If Not _CtlData Is Nothing Then
            ug = _CtlData.UltraGrid1
            If Not IsNothing(ug.ActiveCell) AndAlso _
                ug.ActiveCell.IsDataCell AndAlso _
                ug.ActiveCell.IsInEditMode Then

                If ug.ActiveCell.EditorResolved.IsValid Then
                    ug.ActiveCell.EditorResolved.ExitEditMode(True)
                Else    '-- 15.04.2008, 10.0.0.8
                    ug.ActiveCell.CancelUpdate()
                End If
            End If
            ug = Nothing
        End If

        If Not _TbMemo Is Nothing Then
            With _TbMemo.TextBox1
                If .Modified Then
                    ' The memo commits through the BindingManagerBase of its first data binding,
                    ' and only when Modified is set; this needs at least one binding on TextBox1.
                    .DataBindings(0).BindingManagerBase.EndCurrentEdit()
                End If
            End With
        End If


        If Not _CtlNstAsm Is Nothing Then
            ug = _CtlNstAsm.UltraGrid1
            If Not IsNothing(ug.ActiveCell) AndAlso _
                ug.ActiveCell.IsDataCell AndAlso _
                ug.ActiveCell.IsInEditMode Then

                If ug.ActiveCell.EditorResolved.IsValid Then
                    ug.ActiveCell.EditorResolved.ExitEditMode(True)
                Else    '-- 15.04.2008, 10.0.0.8
                    ug.ActiveCell.CancelUpdate()
                End If

            End If
            ug = Nothing
        End If

        If Not _CtlNstOrd Is Nothing Then
            ug = _CtlNstOrd.UltraGrid1
            If Not IsNothing(ug.ActiveCell) AndAlso _
                ug.ActiveCell.IsDataCell AndAlso _
                ug.ActiveCell.IsInEditMode Then

                If ug.ActiveCell.EditorResolved.IsValid Then
                    ug.ActiveCell.EditorResolved.ExitEditMode(True)
                Else    '-- 15.04.2008, 10.0.0.8
                    ug.ActiveCell.CancelUpdate()
                End If

            End If
            ug = Nothing
        End If

        If Not _CtlNstPrt Is Nothing Then
            ug = _CtlNstPrt.UltraGrid1
            If Not IsNothing(ug.ActiveCell) AndAlso _
                ug.ActiveCell.IsDataCell AndAlso _
                ug.ActiveCell.IsInEditMode Then

                If ug.ActiveCell.EditorResolved.IsValid Then
                    ug.ActiveCell.EditorResolved.ExitEditMode(True)
                Else    '-- 15.04.2008, 10.0.0.8
                    ug.ActiveCell.CancelUpdate()
                End If

            End If
            ug = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Returns True when the current row of _bm has any RowState other than Unchanged, so added,
    ''' modified or deleted rows all count as edited. A Position of -1 means there is no current row
    ''' and gives False. Both calls in this file run UpdateDataRow first, so grid edits have reached
    ''' the row.
    ''' </summary>
    Public Function GetDataRowIsEdit() As Boolean
        If _bm.Position > -1 Then
            Return (CType(CType(_bm.Current, DataRowView).Row, DataRow).RowState <> DataRowState.Unchanged)
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Records the active cell's selected text before a double click or tool call changes it. It
    ''' resets the saved state first, so a cell that does not qualify leaves nothing stale. It uses
    ''' the _CtlData grid only when the form's active control is named "CtlData". It saves SelStart
    ''' and SelText only for a cell that is not a drop-down list, is in edit mode and has selected
    ''' text. Any exception resets the state again.
    ''' </summary>
    Public Sub FastFilterDoubleClickCell_Before()
        Try
            FastFilterDoubleClickCell_After()
            Dim ug As UltraGrid = UltraGrid1

            If Not _CtlData Is Nothing Then
                If (Not Me.ActiveControl Is Nothing) Then
                    If Me.ActiveControl.Name = "CtlData" Then
                        ug = _CtlData.UltraGrid1
                    End If
                End If
            End If
            Dim uc As UltraGridCell = ug.ActiveCell
            If uc Is Nothing Then
                Return
            End If
            If uc.StyleResolved <> ColumnStyle.DropDownList AndAlso uc.IsInEditMode AndAlso uc.SelText.Length > 0 Then
                _UgCellIsInEditMode = True
                _UgCellSelStart = uc.SelStart
                _UgCellSelText = uc.SelText
            End If
        Catch ex As Exception
            FastFilterDoubleClickCell_After()
        End Try
    End Sub


    Public Sub FastFilterDoubleClickCell_After()
        _UgCellIsInEditMode = False
        _UgCellSelStart = 0
        _UgCellSelText = String.Empty
    End Sub


    ''' <summary>
    ''' Uses the same grid choice as the Before method and calls the fast filter with bIsDoubleClick
    ''' False, so a saved in-edit selection can become the pattern. A True bFilterRowDlg opens the
    ''' filter dialog whatever _FrmNcDataFilterRowDlg says.
    ''' </summary>
    Public Sub FastFilterDoubleClickCellTool(ByVal bFilterRowDlg As Boolean)

        Dim ug As UltraGrid = UltraGrid1
        If Not _CtlData Is Nothing Then
            If (Not Me.ActiveControl Is Nothing) Then
                If Me.ActiveControl.Name = "CtlData" Then
                    ug = _CtlData.UltraGrid1
                End If
            End If
        End If
        If bFilterRowDlg Then
            FastFilterDoubleClickCell(ug, False, True)
        Else
            FastFilterDoubleClickCell(ug, False, False)
        End If

    End Sub


    Public Sub FastFilterDoubleClickCell(ByVal ugSender As UltraGrid, _
                                         ByVal bIsDoubleClick As Boolean, _
                                         ByVal bFilterRowDlg As Boolean)

        Dim ug As UltraGrid
        Try

            ' ------------------------------------------------------------------
            ' Init
            ' ------------------------------------------------------------------
            ug = UltraGrid1
            ' The cell comes from ugSender, but ug stays UltraGrid1 throughout. A cell from the
            ' _CtlData grid therefore filters UltraGrid1 by the same column key.
            Dim uc As UltraGridCell = ugSender.ActiveCell

            If uc Is Nothing Then
                Return
            End If

            Dim uColumn As UltraGridColumn = uc.Column
            Dim strDataString As String = uc.Text
            Dim objDataFrom As Object = uc.Value
            Dim objDataTo As Object = Nothing
            ' Set only from the dialog's checkbox; when True, all filters of UltraGrid1 are
            ' cleared before this column's conditions are added.
            Dim chkSpecialDel As Boolean = False


            ' ------------------------------------------------------------------
            ' Filter-Row Dialog
            ' ------------------------------------------------------------------
            If (bIsDoubleClick AndAlso _FrmNcDataFilterRowDlg) _
            Or bFilterRowDlg Then

                ' In the dialog path, an edit in UltraGrid1's filter row is ended first. Pending
                ' data edits are then committed and a changed row saved. A DataUpdate result of 0
                ' or less abandons the filter.
                If Not IsNothing(ug.ActiveCell) AndAlso _
                    ug.ActiveCell.IsFilterRowCell AndAlso _
                    ug.ActiveCell.IsInEditMode Then

                    ug.ActiveCell.EditorResolved.ExitEditMode(True)
                End If

                UpdateDataRow()
                If GetDataRowIsEdit() Then
                    If DataUpdate() <= 0 Then
                        Return
                    End If
                End If

                ' The dialog gets the column's caption, key, data type and maximum length, with
                ' the cell text as its first value.
                Dim dlg As New dlgFilterRow
                dlg.dbDc = dbDc
                dlg.Caption = uc.Column.Header.Caption
                dlg.DataField = uc.Column.Key
                dlg.DataType = uc.Column.DataType
                dlg.MaxLength = uc.Column.MaxLength
                dlg.Value1 = strDataString

                Dim DialogResult As DialogResult = dlg.ShowDialog(Me)
                If DialogResult = Windows.Forms.DialogResult.OK Then
                    objDataFrom = dlg.Value1
                    objDataTo = dlg.Value2
                    chkSpecialDel = dlg.CheckBox1.Checked
                End If
                ' The values are copied out before the dialog is disposed; any result other than
                ' OK returns without filtering.
                dlg.Dispose()
                If DialogResult <> Windows.Forms.DialogResult.OK Then
                    Return
                End If

                ' The text pattern takes Value1, or Value2 when Value1 is Nothing. Range
                ' conditions further down use objDataFrom and objDataTo directly.
                If objDataFrom IsNot Nothing Then
                    strDataString = objDataFrom.ToString
                ElseIf objDataTo IsNot Nothing Then
                    strDataString = objDataTo.ToString
                End If


            Else

                ' ------------------------------------------------------------------
                ' Doppelklick --> Filterzeile 
                ' ------------------------------------------------------------------
                If uc.IsFilterRowCell Then
                    ' A double click in the filter row itself never builds a fast filter.
                    Return
                End If

                ' ------------------------------------------------------------------
                ' Doppelklick auf leere Zelle
                ' ------------------------------------------------------------------
                If Not uc.IsDataCell Then
                    Return
                End If

                ' A DBNull cell gives no filter at all, so empty cells cannot be fast-filtered by
                ' double click.
                If IsDBNull(uc.Value) Then
                    Return
                End If

                ' ------------------------------------------------------------------
                ' Datums-Bereich ermitteln (von/bis)
                ' ------------------------------------------------------------------
                If uColumn.DataType Is GetType(Date) Then
                    ' A date becomes a whole-day range: a value at 14:30 gives from midnight of
                    ' that day to the last tick before midnight of the next day.
                    objDataFrom = Date.Parse(objDataFrom).Date
                    objDataTo = Date.Parse(objDataFrom).AddDays(1).AddTicks(-1)

                    ' ------------------------------------------------------------------
                    ' Zahlen-Bereich ermitteln (von/bis)
                    ' ------------------------------------------------------------------
                ElseIf uColumn.DataType Is GetType(Short) Then
                    ' Number cells give a one-value range, e.g. 42 yields >= 42 and <= 42. Columns
                    ' of other types keep objDataTo as Nothing.
                    objDataFrom = Short.Parse(objDataFrom)
                    objDataTo = objDataFrom
                ElseIf uColumn.DataType Is GetType(Integer) Then
                    objDataFrom = Integer.Parse(objDataFrom)
                    objDataTo = objDataFrom
                ElseIf uColumn.DataType Is GetType(Double) Then
                    objDataFrom = Double.Parse(objDataFrom)
                    objDataTo = objDataFrom
                End If

            End If

            ' ------------------------------------------------------------------
            ' Keine Checkbox-Zelle
            ' ------------------------------------------------------------------
            If uc.StyleResolved <> ColumnStyle.CheckBox Then

                ' Doppelklick nicht im Editmodus
                If Not bIsDoubleClick _
                    AndAlso uc.StyleResolved <> ColumnStyle.DropDownList _
                    AndAlso _UgCellIsInEditMode _
                    AndAlso _UgCellSelText.Length > 0 Then

                    ' A saved selection replaces the whole cell text: a selection at position 0
                    ' gives a prefix match, e.g. "AB" becomes "AB%"; any other position gives
                    ' "%AB%". A double click never uses the saved selection.
                    If _UgCellSelStart = 0 Then
                        strDataString = _UgCellSelText & "%"
                    Else
                        strDataString = "%" & _UgCellSelText & "%"
                    End If

                Else

                    ' frwBoth wraps the text on both sides, frwEnd only appends, and any other
                    ' mode leaves it unchanged; an existing "%" is not doubled, e.g. "123" becomes
                    ' "%123%" under frwBoth.
                    If _FrmNcDataFilterRowWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth Then
                        If Not strDataString.StartsWith("%") Then
                            strDataString = "%" & strDataString
                        End If
                        If Not strDataString.EndsWith("%") Then
                            strDataString = strDataString & "%"
                        End If
                    ElseIf _FrmNcDataFilterRowWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwEnd Then
                        If Not strDataString.EndsWith("%") Then
                            strDataString = strDataString & "%"
                        End If
                    End If

                End If

            End If

            ' When _FrmNcDataFilterRowDlg is False, pending edits are committed and saved here. A
            ' DataUpdate result of 0 or less stops the filter before any condition changes.
            If Not _FrmNcDataFilterRowDlg Then
                UpdateDataRow()
                If GetDataRowIsEdit() Then
                    If DataUpdate() <= 0 Then
                        Return
                    End If
                End If
            End If

            ' Clears every filter of UltraGrid1, not only this column's, before this column's
            ' conditions are set.
            If chkSpecialDel Then
                MelneNor.UGrid.ClearAllFilters(ug)
            End If

            ' Conditions go into band 0's filter for the column key, so the key must exist in
            ' UltraGrid1's first band.
            Dim cfTest As ColumnFilter = ug.DisplayLayout.Bands(0).ColumnFilters(uColumn.Key)
            Dim ufc As UltraGridFilterCell = CType(ug.Rows.FilterRow, UltraGridRow).Cells(uColumn.Key)

            ' Spezial
            Dim lDistinct As List(Of String) = Nothing
            ' For a column listed in _FrmNcDataFilterSpecialCharFields, lDistinct receives the
            ' values that FilterSpecialCharFields returns for the key and text, capped by
            ' _FrmNcDataFilterSpecialCharMaxResultCount. The text is then passed through
            ' InsertPercents.
            If MelneNor.Text.StrContainsVal(uColumn.Key, _FrmNcDataFilterSpecialCharFields) Then
                lDistinct = JalleLia.NcDataFilter.FilterSpecialCharFields(_dbDc, uColumn.Key, strDataString, _FrmNcDataFilterSpecialCharMaxResultCount)
                strDataString = MelneNor.Text.InsertPercents(strDataString)
            End If


            ' Clearing first makes each fast filter replace the previous one on this column, while
            ' other columns keep theirs. The first matching branch wins, in this order: distinct
            ' list, then column style, then data type, and finally a Like on the text. The style
            ' tests read uColumn.Style, while the wildcard step above read the cell's resolved
            ' style.
            If cfTest IsNot Nothing Then
                cfTest.FilterConditions.Clear()

                ' Spezial
                If lDistinct IsNot Nothing Then
                    Dim sValue As String
                    For Each sValue In lDistinct
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.Equals, sValue)
                        cfTest.FilterConditions.Add(condtion)
                    Next
                    ' Each distinct value becomes an Equals condition, and they are joined with Or
                    ' so a row matches any of them; an empty list adds no condition.
                    cfTest.LogicalOperator = FilterLogicalOperator.Or

                ElseIf uColumn.Style = ColumnStyle.CheckBox Then
                    ' CheckBox and DropDownList columns compare the raw value or the dialog's
                    ' Value1 with Equals. DropDown and DropDownValidate columns match the wildcard
                    ' pattern with Like.
                    Dim condtion As New FilterCondition(uColumn,
                        FilterComparisionOperator.Equals, objDataFrom)
                    cfTest.FilterConditions.Add(condtion)

                ElseIf uColumn.Style = ColumnStyle.DropDown Then
                    Dim condtion As New FilterCondition(uColumn,
                        FilterComparisionOperator.Like, strDataString)
                    cfTest.FilterConditions.Add(condtion)

                ElseIf uColumn.Style = ColumnStyle.DropDownList Then
                    Dim condtion As New FilterCondition(uColumn,
                        FilterComparisionOperator.Equals, objDataFrom)
                    cfTest.FilterConditions.Add(condtion)

                ElseIf uColumn.Style = ColumnStyle.DropDownValidate Then
                    Dim condtion As New FilterCondition(uColumn,
                        FilterComparisionOperator.Like, strDataString)
                    cfTest.FilterConditions.Add(condtion)

                    ' Datum/Zahl von/bis
                ElseIf uColumn.DataType Is GetType(Date) Then
                    ' Dates and numbers get >= From and <= To, and a bound that is Nothing is
                    ' skipped. A dialog that returns only one value therefore gives an open-ended
                    ' range.
                    If objDataFrom IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.GreaterThanOrEqualTo, objDataFrom)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                    If objDataTo IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.LessThanOrEqualTo, objDataTo)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                ElseIf uColumn.DataType Is GetType(Short) Then
                    If objDataFrom IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.GreaterThanOrEqualTo, objDataFrom)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                    If objDataTo IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.LessThanOrEqualTo, objDataTo)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                ElseIf uColumn.DataType Is GetType(Integer) Then
                    If objDataFrom IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.GreaterThanOrEqualTo, objDataFrom)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                    If objDataTo IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.LessThanOrEqualTo, objDataTo)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                ElseIf uColumn.DataType Is GetType(Double) Then

                    If objDataFrom IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.GreaterThanOrEqualTo, objDataFrom)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                    If objDataTo IsNot Nothing Then
                        Dim condtion As New FilterCondition(uColumn,
                            FilterComparisionOperator.LessThanOrEqualTo, objDataTo)
                        cfTest.FilterConditions.Add(condtion)
                    End If
                Else
                    ' Any other type, such as text, is matched with Like against the pattern built
                    ' above.
                    Dim condtion As New FilterCondition(uColumn,
                        FilterComparisionOperator.Like, strDataString)
                    cfTest.FilterConditions.Add(condtion)
                End If
            End If
            ' The filter row is refreshed so it shows the new conditions, then
            ' FilterRowApply(True) applies them.
            CType(ug.Rows.FilterRow, UltraGridRow).Refresh()

            FilterRowApply(True)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' The saved selection is reset on every exit, including early returns and errors, so
            ' the next call never sees stale values.
            FastFilterDoubleClickCell_After()
        End Try


    End Sub


    ''' <summary>
    ''' Removes every filter from UltraGrid1 and resets the remembered filter fields. The parameter
    ''' dictionary is created when it is Nothing and then emptied, so it is left as an empty
    ''' dictionary rather than Nothing.
    ''' </summary>
    Private Sub FastFilterClear()

        Dim ug As UltraGrid = UltraGrid1
        MelneNor.UGrid.ClearAllFilters(ug)
        UltraGrid1 = ug

        ' Remember Filter
        _bolFilterOnR = Nothing
        _strFilterRowR = Nothing
        _strFilterSqlR = Nothing
        If _dicFilterParR Is Nothing Then
            _dicFilterParR = New SerializableDictionary(Of String, Object)
        End If
        _dicFilterParR.Clear()
        _strFilterDesR = Nothing
    End Sub


#End Region '#Region "Fast-Filter"


    ''' <summary>
    ''' Handles feedback strings from control plugins. "WebFocus" returns focus to this form and its
    ''' grid. The "ToolWebBrowser;file" and "PluginCtl...;file" forms load a file into the named
    ''' control. Anything else is shown as a message.
    ''' </summary>
    Private Sub _pluginCtlServices_OnFeedback(ByVal sender As Object, ByVal e As PluginIface.PluginCtlIface.IPluginEventArgs) Handles _pluginCtlServices.OnFeedback
        Try
            If e.Feedback = "WebFocus" Then
                Me.Focus()
                UltraGrid1.Focus()

                ' TimerWebBrowser starts only when its interval is positive and this form is the
                ' active tab of the parent frmMdi. Any failure during that check returns without
                ' starting the timer.
                If _TimerWebBrowserInterval > 0 Then
                    Try
                        If CType(Me.ParentForm, frmMdi).UltraTabbedMdiManager1.ActiveTab.Form.Name <> Me.Name Then
                            Return
                        End If
                    Catch ex As Exception
                        Return
                    End Try
                    TimerWebBrowser.Start()
                End If

            ElseIf e.Feedback.StartsWith("ToolWebBrowser") Then

                ' Splits on every ";", so "ToolWebBrowser;a.htm" gives the key "WebBrowser" and
                ' the file "a.htm". Feedback without ";" fails at a(1), and the Catch reports the
                ' error.
                Dim a As String() = e.Feedback.Split(";")
                Dim sKeyName As String = Replace(a(0), "Tool", "", 1, , CompareMethod.Text)

                CtrlShow(sKeyName)
                Dim ctl As Control = CtrlGet(sKeyName)
                If ctl Is Nothing Then
                    Return
                End If
                clsWebBrowser.WebBrowserClear(CType(ctl, WebBrowser))
                CType(ctl, WebBrowser).Navigate(MelneNor.MyWebBrowser.GetWebBrowserFile(a(1), _WebBrowserFileCopyTimeout, False))

                CtrlCaption(ctl.Name,
                    e.Plugin.Caption & "/" & clsGlobal.Rm.GetString("WebBrowser_Text", "WebBrowser") &
                    String.Format(" - [{0}]", a(1)))

                TimerWebBrowser.Start()

            ElseIf e.Feedback.StartsWith("PluginCtl") Then

                ' Splits into at most two parts, so a(1) keeps any further ";" and can hold HTML
                ' text as well as a file name.
                Dim a As String() = e.Feedback.Split(New Char() {CChar(";")}, 2)
                Dim sKeyName As String = Replace(a(0), "Tool", "", 1, , CompareMethod.Text)

                CtrlShow(sKeyName)
                Dim ctl As Control = CtrlGet(sKeyName)
                If ctl Is Nothing Then
                    Return
                End If
                ' Feedback whose target key equals the sending plugin's own name is dropped after
                ' the control is shown.
                If e.Plugin.Name = a(0) Then
                    Return
                End If

                Dim ipc As PluginIface.IPluginCtl = _pluginCtlServices.PluginCtlGet(ctl.Name)
                ' Ctrl-Caption
                If MelneNor.Text.IsHtmlString(a(1)) Then
                    ' For HTML content, the caption shows its title instead of the raw text.
                    Dim sTitle As String = MelneNor.Text.GetHtmlStringTitle(a(1))
                    CtrlCaption(ctl.Name, e.Plugin.Caption & "/" & ipc.Instance.Caption &
                    String.Format(" - [{0}]", sTitle))
                Else
                    CtrlCaption(ctl.Name, e.Plugin.Caption & "/" & ipc.Instance.Caption &
                    String.Format(" - [{0}]", a(1)))
                End If

                ' frmData: Parameter setzen -> /CtrlOptions
                ipc.Instance.Parameter = "/firmcodetype " & clsGlobal.LicenseFirmCodeType & " " &
                    "/country " & clsGlobal.Country & " " &
                    "/open"
                ' The plugin control gets a(1) as its file, which may be HTML text rather than a
                ' path.
                ipc.Instance.Filename = a(1)
                ipc = Nothing

            Else
                ' Unrecognized feedback is shown as an information box titled with the plugin's
                ' name.
                MsgBox(e.Feedback, MsgBoxStyle.Information, e.Plugin.Name)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Feedback from DLL plugins is only ever shown as an information box titled with the plugin's
    ''' name.
    ''' </summary>
    Private Sub _pluginDllServices_OnFeedback(ByVal sender As Object, ByVal e As PluginIface.PluginDllIface.IPluginEventArgs) Handles _pluginDllServices.OnFeedback
        Try
            MsgBox(e.Feedback, MsgBoxStyle.Information, e.Plugin.Name)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


End Class
