' Colors grid cells according to configured comparison rules and exports the files of the selected
' grid rows, either with settings chosen in a dialog or with fixed settings. The InitializeRow
' handler reads rule lists from clsGlobal.DsLayCols.DicLay, keyed by column key, and gives each
' cell the appearance of the first rule it meets. Both export routines check the edit state and
' selection, configure a ClsDataExchange object, then run a per-row action through MyTask with
' grid events switched off. Setting _InAction for a one-row export makes the InitializeRow handler
' return early while that flag is set. Option Compare Text makes the string matches in Select
' Case, "=", "<" and Like case-insensitive.
Option Compare Text

Imports System.Resources
Imports System.Text
Imports System.Threading
Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports Infragistics.Documents.Excel
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports PluginIface
Imports SettingsIface
Imports WibuCmNET

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

#Region "Declarations"

#End Region

#Region "UltraGrid InitializeRow "
    ''' <summary>
    ''' UltraGrid Zeile Initialisieren
    ''' </summary>
    Private Sub UltraGrid_InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        Try
            ' While _InAction is set, no rules are evaluated; cells keep whatever appearance they
            ' already have.
            If _InAction Then Return
            ' Rows of hidden bands are skipped entirely.
            If e.Row.Band.Hidden Then Return
            ' With no rules configured, the method returns before touching any cell, so existing
            ' cell appearances are not cleared.
            If clsGlobal.DsLayCols.DicLay.Count = 0 Then Return

            Dim objGrid As UltraGrid = DirectCast(sender, UltraGrid)
            ' Rule matches resolve to named appearances of the layout, so an empty Appearances
            ' collection leaves nothing to apply.
            If objGrid.DisplayLayout.Appearances.Count = 0 Then Return

            ' Each dictionary key is used as a column key of the initialized row. Any exception
            ' from a lookup ends the loop in the Catch block below, and the remaining columns are
            ' left unprocessed.
            For Each objKeyValuePair As KeyValuePair(Of String, List(Of LayColCellAppearance)) In clsGlobal.DsLayCols.DicLay

                ' The cell is read once per column, and every rule for that column is evaluated
                ' against this one cell.
                Dim objCell As Infragistics.Win.UltraWinGrid.UltraGridCell = e.Row.Cells(objKeyValuePair.Key)
                ' Match state is reset for every column. A column with no matching rule therefore
                ' falls to the clearing branch at the end.
                Dim bolSetAppearance As Boolean = False
                Dim strAppearanceKey As String = ""


                'Appearancekey in sdfLayCellAppearance holen
                For Each objLayColCellAppearance As LayColCellAppearance In objKeyValuePair.Value
                    ' Rules run in list order, and the first one whose comparison holds wins
                    ' through Exit For. Operators match case-insensitively, so "LIKE" works the
                    ' same as "like". An unknown operator matches nothing.
                    Select Case objLayColCellAppearance.Compare
                        Case "="
                            ' For every comparison operator, a DBNull cell never matches,
                            ' including "<>". Only "isnull" selects empty cells.
                            If IsDBNull(objCell.Value) Then Continue For
                            ' The rule value is text, so it is parsed into the column's data type.
                            ' This makes the comparison typed rather than textual. The cell value
                            ' is an Object, so the operator is resolved by late binding.
                            If objCell.Column.DataType Is GetType(Date) Then
                                Dim dateValue As Date
                                ' Date.TryParse uses the current culture. A rule date that does
                                ' not parse is skipped, and the next rule is tried.
                                If Not Date.TryParse(objLayColCellAppearance.Value, dateValue) Then Continue For
                                If Not objCell.Value = dateValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Short) Then
                                Dim shortValue As Short = 0
                                ' A value outside the Short range, such as "70000", fails
                                ' TryParse, so the rule is silently skipped.
                                If Not Short.TryParse(objLayColCellAppearance.Value, shortValue) Then Continue For
                                If Not objCell.Value = shortValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Integer) Then
                                Dim integerValue As Integer = 0
                                If Not Integer.TryParse(objLayColCellAppearance.Value, integerValue) Then Continue For
                                If Not objCell.Value = integerValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Double) Then
                                Dim doubleValue As Double = 0
                                ' A comma is turned into a dot before the invariant-culture parse,
                                ' so "12,5" and "12.5" both yield 12.5 and a cell holding 12.5
                                ' matches. Text with both separators, such as "1,234.5", becomes
                                ' "1.234.5" and fails.
                                If Not Double.TryParse(objLayColCellAppearance.Value.Replace(",", "."),
                                                   Globalization.NumberStyles.Any,
                                                   System.Globalization.CultureInfo.InvariantCulture,
                                                   doubleValue) Then Continue For
                                ' The match is exact floating-point equality against the parsed
                                ' number.
                                If Not objCell.Value = doubleValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            Else
                                ' For any other column type, the cell value is compared with the
                                ' raw rule text by late binding. For string columns the test is
                                ' case-insensitive, so "abc" matches a rule value "ABC".
                                If Not objCell.Value = objLayColCellAppearance.Value Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            End If
                        ' Same dispatch as "=", but the rule holds when the cell value is strictly
                        ' less than the parsed rule value.
                        Case "<"
                            If IsDBNull(objCell.Value) Then Continue For
                            If objCell.Column.DataType Is GetType(Date) Then
                                Dim dateValue As Date
                                If Not Date.TryParse(objLayColCellAppearance.Value, dateValue) Then Continue For
                                If Not objCell.Value < dateValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Short) Then
                                Dim shortValue As Short = 0
                                If Not Short.TryParse(objLayColCellAppearance.Value, shortValue) Then Continue For
                                If Not objCell.Value < shortValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Integer) Then
                                Dim integerValue As Integer = 0
                                If Not Integer.TryParse(objLayColCellAppearance.Value, integerValue) Then Continue For
                                If Not objCell.Value < integerValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Double) Then
                                Dim doubleValue As Double = 0
                                If Not Double.TryParse(objLayColCellAppearance.Value.Replace(",", "."),
                                                       Globalization.NumberStyles.Any,
                                                       System.Globalization.CultureInfo.InvariantCulture,
                                                       doubleValue) Then Continue For
                                If Not objCell.Value < doubleValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            Else
                                ' For string columns, ordering is textual, not numeric. For
                                ' example, "10" < "9" holds because "1" sorts before "9".
                                If Not objCell.Value < objLayColCellAppearance.Value Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            End If
                        ' Same dispatch as "=", with the rule holding when the cell is less than
                        ' or equal to the rule value.
                        Case "<="
                            If IsDBNull(objCell.Value) Then Continue For
                            If objCell.Column.DataType Is GetType(Date) Then
                                Dim dateValue As Date
                                If Not Date.TryParse(objLayColCellAppearance.Value, dateValue) Then Continue For
                                If Not objCell.Value <= dateValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Short) Then
                                Dim shortValue As Short = 0
                                If Not Short.TryParse(objLayColCellAppearance.Value, shortValue) Then Continue For
                                If Not objCell.Value <= shortValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Integer) Then
                                Dim integerValue As Integer = 0
                                If Not Integer.TryParse(objLayColCellAppearance.Value, integerValue) Then Continue For
                                If Not objCell.Value <= integerValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Double) Then
                                Dim doubleValue As Double = 0
                                If Not Double.TryParse(objLayColCellAppearance.Value.Replace(",", "."),
                                                       Globalization.NumberStyles.Any,
                                                       System.Globalization.CultureInfo.InvariantCulture,
                                                       doubleValue) Then Continue For
                                If Not objCell.Value <= doubleValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            Else
                                If Not objCell.Value <= objLayColCellAppearance.Value Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            End If
                        ' Same dispatch as "=", with the rule holding when the cell is strictly
                        ' greater than the rule value.
                        Case ">"
                            If IsDBNull(objCell.Value) Then Continue For
                            If objCell.Column.DataType Is GetType(Date) Then
                                Dim dateValue As Date
                                If Not Date.TryParse(objLayColCellAppearance.Value, dateValue) Then Continue For
                                If Not objCell.Value > dateValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Short) Then
                                Dim shortValue As Short = 0
                                If Not Short.TryParse(objLayColCellAppearance.Value, shortValue) Then Continue For
                                If Not objCell.Value > shortValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Integer) Then
                                Dim integerValue As Integer = 0
                                If Not Integer.TryParse(objLayColCellAppearance.Value, integerValue) Then Continue For
                                If Not objCell.Value > integerValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Double) Then
                                Dim doubleValue As Double = 0
                                If Not Double.TryParse(objLayColCellAppearance.Value.Replace(",", "."),
                                                       Globalization.NumberStyles.Any,
                                                       System.Globalization.CultureInfo.InvariantCulture,
                                                       doubleValue) Then Continue For
                                If Not objCell.Value > doubleValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            Else
                                If Not objCell.Value > objLayColCellAppearance.Value Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            End If
                        ' Same dispatch as "=", with the rule holding when the cell is greater
                        ' than or equal to the rule value.
                        Case ">="
                            If IsDBNull(objCell.Value) Then Continue For
                            If objCell.Column.DataType Is GetType(Date) Then
                                Dim dateValue As Date
                                If Not Date.TryParse(objLayColCellAppearance.Value, dateValue) Then Continue For
                                If Not objCell.Value >= dateValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Short) Then
                                Dim shortValue As Short = 0
                                If Not Short.TryParse(objLayColCellAppearance.Value, shortValue) Then Continue For
                                If Not objCell.Value >= shortValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Integer) Then
                                Dim integerValue As Integer = 0
                                If Not Integer.TryParse(objLayColCellAppearance.Value, integerValue) Then Continue For
                                If Not objCell.Value >= integerValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Double) Then
                                Dim doubleValue As Double = 0
                                If Not Double.TryParse(objLayColCellAppearance.Value.Replace(",", "."),
                                                       Globalization.NumberStyles.Any,
                                                       System.Globalization.CultureInfo.InvariantCulture,
                                                       doubleValue) Then Continue For
                                If Not objCell.Value >= doubleValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            Else
                                If Not objCell.Value >= objLayColCellAppearance.Value Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            End If
                        ' The rule holds when the cell differs from the parsed rule value. Because
                        ' of the DBNull check, an empty cell is never treated as different.
                        Case "<>"
                            If IsDBNull(objCell.Value) Then Continue For
                            If objCell.Column.DataType Is GetType(Date) Then
                                Dim dateValue As Date
                                If Not Date.TryParse(objLayColCellAppearance.Value, dateValue) Then Continue For
                                If Not objCell.Value <> dateValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Short) Then
                                Dim shortValue As Short = 0
                                If Not Short.TryParse(objLayColCellAppearance.Value, shortValue) Then Continue For
                                If Not objCell.Value <> shortValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Integer) Then
                                Dim integerValue As Integer = 0
                                If Not Integer.TryParse(objLayColCellAppearance.Value, integerValue) Then Continue For
                                If Not objCell.Value <> integerValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            ElseIf objCell.Column.DataType Is GetType(Double) Then
                                Dim doubleValue As Double = 0
                                If Not Double.TryParse(objLayColCellAppearance.Value.Replace(",", "."),
                                                       Globalization.NumberStyles.Any,
                                                       System.Globalization.CultureInfo.InvariantCulture,
                                                       doubleValue) Then Continue For
                                If Not objCell.Value <> doubleValue Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            Else
                                If Not objCell.Value <> objLayColCellAppearance.Value Then Continue For
                                bolSetAppearance = True
                                strAppearanceKey = objLayColCellAppearance.AppearanceKey
                                Exit For
                            End If
                        Case "like"
                            ' The rule value is a VB Like pattern applied to the cell's text,
                            ' case-insensitively. For example, "A*" matches "abc". Empty cells
                            ' never match.
                            If IsDBNull(objCell.Value) OrElse Not objCell.Value.ToString Like objLayColCellAppearance.Value Then Continue For
                            bolSetAppearance = True
                            strAppearanceKey = objLayColCellAppearance.AppearanceKey
                            Exit For
                        Case "isnull"
                            'Auswertung wegen Nutzung von Ultra Combos auf nothing Prüfen
                            If Not IsDBNull(objCell.Value) Then Continue For
                            bolSetAppearance = True
                            strAppearanceKey = objLayColCellAppearance.AppearanceKey
                            Exit For
                        Case "notlike"
                            ' The inverse pattern test, but empty cells are still excluded, so
                            ' they match neither "like" nor "notlike".
                            If IsDBNull(objCell.Value) OrElse objCell.Value.ToString Like objLayColCellAppearance.Value Then Continue For
                            bolSetAppearance = True
                            strAppearanceKey = objLayColCellAppearance.AppearanceKey
                            Exit For
                        Case "notisnull"
                            ' Any non-DBNull value matches, whatever its type or content.
                            If IsDBNull(objCell.Value) Then Continue For
                            bolSetAppearance = True
                            strAppearanceKey = objLayColCellAppearance.AppearanceKey
                            Exit For
                    End Select
                Next

                ' The same appearance goes to the normal, active and selected states, so the rule
                ' color stays visible when the cell is activated or selected.
                If bolSetAppearance Then
                    objCell.Appearance = objGrid.DisplayLayout.Appearances(strAppearanceKey)
                    objCell.ActiveAppearance = objGrid.DisplayLayout.Appearances(strAppearanceKey)
                    objCell.SelectedAppearance = objGrid.DisplayLayout.Appearances(strAppearanceKey)
                Else
                    ' When no rule matches, all three appearances are cleared. InitializeRow also
                    ' runs again for existing rows, and without this a cell would keep the color
                    ' of a rule it no longer meets.
                    objCell.Appearance = Nothing
                    objCell.ActiveAppearance = Nothing
                    objCell.SelectedAppearance = Nothing
                End If
            Next

        Catch ex As Exception
            ' Any failure is shown to the user with the full exception text instead of being
            ' raised to the grid.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "TbMemo Textbox Events"
    ''' <summary>
    ''' On mouse-up in the memo text box, the row popup opens or editing is triggered, depending on
    ''' the button and the edit settings.
    ''' </summary>
    Private Sub _TbMemo_TbMouseUp(sender As Object, e As MouseEventArgs) Handles _TbMemo.TbMouseUp
        Try
            ' Only the grid's active row is considered; without one, nothing happens.
            Dim objUr As UltraGridRow = UltraGrid1.ActiveRow
            If objUr Is Nothing Then Exit Sub
            ' Band.Index is converted to Boolean here, so any nonzero index exits. Only rows of
            ' band 0 react.
            If objUr.Band.Index Then Exit Sub

            ' A right click always opens the row popup menu, whatever the edit mode.
            If e.Button = MouseButtons.Right Then
                UltraToolbarsManager1.ShowPopup("MenuPopupRows")
            ElseIf e.Button = MouseButtons.Left Then
                ' In free-edit mode, a left click goes straight to DataUpdate.
                If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                    DataUpdate()
                Else
                    ' Otherwise a left click toggles read-only mode when left-click editing is
                    ' enabled. An unchecked "ToolEdit" button turns read-only off, and a checked
                    ' one turns it on. When left-click editing is disabled, the popup opens
                    ' instead.
                    If _dataLeftMouseClickEdit Then
                        If Not DirectCast(UltraToolbarsManager1.Tools("ToolEdit"), StateButtonTool).Checked Then
                            DataReadOnlyOff()
                        Else
                            DataReadOnlyOn()
                        End If
                    Else
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                End If

            End If
        Catch ex As Exception
            ' Errors are shown in a message box and are not raised further.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Daten Exportieren"
    ''' <summary>
    ''' Exports the files of the selected rows to a directory chosen in dlgDataExchangeExp, then
    ''' runs ExportFilesToDirAction as a MyTask.
    ''' </summary>
    Private Sub ExportFilesToDir()
        ' The row count is kept outside the Try block so the Finally block can decide which busy
        ' flag to reset.
        Dim intRowCount As Integer = 0
        ' Declared outside the Try block so the Finally block can dispose it when an exception
        ' interrupts the normal path.
        Dim objDataExchange As ClsDataExchange = Nothing

        Try

            ' An export is refused while a row is being edited. The message text comes from the
            ' resource manager, with a German fallback.
            If _dataEditToggle Then
                MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbCrLf & "Aktion Abbrechen!"),
                              MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                Exit Sub
            End If
            ' Nothing happens when the filter leaves no rows visible.
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub
            ' Without an explicit selection, the active row is selected. If there is still no
            ' selection afterwards, the export ends.
            If UltraGrid1.Selected.Rows.Count = 0 Then UGrid.SelectActiveRow(UltraGrid1)
            If UltraGrid1.Selected.Rows.Count = 0 Then Exit Sub

            ' Captured once, this count decides both which busy flag is set below and which one
            ' the Finally block resets.
            intRowCount = UltraGrid1.Selected.Rows.Count

            ' The dialog is opened in directory mode and is told how many rows are selected.
            Dim objdlgDataExchangeExp As _
                    New dlgDataExchangeExp(IClsDataExchange.enumExpCallMode.ToDir,
                                           UltraGrid1.Selected.Rows.Count)
            ' On Cancel, the dialog is disposed and the method leaves. objDataExchange is still
            ' Nothing, so the Finally block has nothing to dispose.
            If objdlgDataExchangeExp.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                objdlgDataExchangeExp.Dispose()
                Exit Sub
            End If

            'Settings
            objDataExchange = New ClsDataExchange
            With objDataExchange
                ' The source is built from the "DcCnn" setting, and DbDcSrcInit runs only after it
                ' is assigned.
                .DbDcSrc = New BrariTroCls(clsGlobal.StA("DcCnn"))
                .DbDcSrcInit()

                ' Overwrite and error-ignore are set together with their Iterate counterparts, and
                ' only when the dialog option is checked.
                If objdlgDataExchangeExp.ObjExpDir.ExpFileOverwrite Then
                    .OverWrite = True
                    .OverWriteIterate = True
                End If
                If objdlgDataExchangeExp.ObjExpDir.ExpErrorIgnore Then
                    .ErrIgnore = True
                    .ErrIterate = True
                End If
                ' Target directory, file extension filter and data structure mode all come from
                ' the dialog's ObjExpDir.
                .intExpDirMode = IClsDataExchange.enumExpDirMode.SelDir
                .strDstDir = objdlgDataExchangeExp.ObjExpDir.ExpDir
                .strExpFileExts = objdlgDataExchangeExp.ObjExpDir.ExpFilter
                .intDatStructurMode = objdlgDataExchangeExp.ObjExpDir.DatStructurMode
            End With
            ' The dialog is disposed only after all of its values have been copied into
            ' objDataExchange.
            objdlgDataExchangeExp.Dispose()
            objdlgDataExchangeExp = Nothing

            ' A single row sets the field _InAction directly, and several rows go through the
            ' InAction property. The Finally block resets the same one, based on the same count.
            If intRowCount = 1 Then
                _InAction = True
            ElseIf intRowCount > 1 Then
                InAction = True
            End If
            ' The escape flag is cleared before the run starts.
            _bolIsEscape = False

            Using New WaitCursor
                ' Grid events are off while the task runs. They are switched on again here and
                ' also in the Finally block, so they come back even if Run throws.
                Me.UltraGrid1.EventManager.AllEventsEnabled = False
                ' The task is stored in the form field _objTask and cleared right after Run
                ' returns.
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, "ExportFilesToDir")
                ' The lambda reads the field _objTask when the action starts, not a copy. This is
                ' why the field is assigned before Run and cleared only afterwards.
                _objTask.TaskAdd(New Task(Sub() ExportFilesToDirAction(_objTask, objDataExchange)))
                ' Run receives the form and the global timeout clsGlobal.TaskTimeoutTask.
                _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
                ' Errors collected by the task are shown as one message after the run.
                If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)
                _objTask = Nothing

                Me.UltraGrid1.EventManager.AllEventsEnabled = True
            End Using

            ' When the export reports errors, the data exchange object's own dialog is shown
            ' before it is disposed.
            If objDataExchange.HasErros Then objDataExchange.ShowDialog()

            ' It is disposed and set to Nothing here, so the Finally block does not dispose it a
            ' second time.
            objDataExchange.Dispose()
            objDataExchange = Nothing

        Catch ex As Exception
            ' Unexpected errors are shown with the full exception text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Cleanup runs on every path: disposal if still pending, events re-enabled, wait
            ' cursor off, and the busy flag chosen by intRowCount reset.
            If objDataExchange IsNot Nothing Then objDataExchange.Dispose()
            Me.UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
            If intRowCount = 1 Then
                _InAction = False
            ElseIf intRowCount > 1 Then
                InAction = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs inside the Task created by the export routines and exports one file per selected row
    ''' through the shared objDataExchange.
    ''' </summary>
    Private Sub ExportFilesToDirAction(ByVal objMyTask As MyTask, ByVal objDataExchange As ClsDataExchange)
        ' Task.CurrentId has a value only inside a running task, and it is used to find this
        ' task's progress entry in objMyTask.
        Dim intTaskId As Integer = Task.CurrentId.Value
        Dim objParent As LorvotroProgressChangedEventArgs = Nothing

        If objMyTask IsNot Nothing Then
            objParent = objMyTask.Item(intTaskId)
            ' The progress entry reports text, value and maximum together.
            objParent.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
            objParent.ProgressText = "ExportFilesToDir"
            objParent.ProgressValue = 0
            ' The maximum is the number of selected rows. With three rows, the value goes 1, 2, 3
            ' against a maximum of 3.
            objParent.ProgressMax = UltraGrid1.Selected.Rows.Count
        End If

        ' The selection is sorted so files are processed in grid row order rather than in the
        ' order they were selected.
        UltraGrid1.Selected.Rows.Sort()
        For Each objUr As UltraGridRow In UltraGrid1.Selected.Rows
            ' Only rows that are still selected are exported.
            If objUr.Selected Then

                ' Each row must have a "Filename" column. Converting a DBNull value with CStr
                ' raises an exception, which ends the task.
                Dim strFileName As String = CStr(objUr.Cells("Filename").Value)
                If objParent IsNot Nothing Then
                    ' The progress value is advanced before the export call, so it counts files
                    ' started rather than files finished.
                    objParent.ProgressText = strFileName
                    objParent.ProgressValue += 1
                End If

                ' The task and progress entry are passed along so the exchange can report progress
                ' and observe cancellation.
                objDataExchange.ExportFilesToDir(strFileName, objMyTask, objParent)

                'RefreshRow
                If objDataExchange.bolDrSrcUpd Then DataRowRefresh(strFileName)

                'Abbruch
                If objDataExchange.CancelAll Then Exit For
                ' CancelAll stops the loop quietly. A cancellation requested through the task's
                ' token instead throws OperationCanceledException, which ends the task.
                If objMyTask IsNot Nothing Then
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Exports the selected rows' files without a dialog, using fixed settings: Nc data structure
    ''' mode, no overwriting and no error ignoring. It then runs ExportFilesToDirNcAction the same
    ''' way ExportFilesToDir runs its action.
    ''' </summary>
    Public Sub ExportFilesToDirNc()
        Dim intRowCount As Integer = 0
        Dim objDataExchange As ClsDataExchange = Nothing

        Try
            ' Same guards as ExportFilesToDir: refuse while editing, require visible rows, and
            ' fall back to the active row when nothing is selected.
            If _dataEditToggle Then
                MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbCrLf & "Aktion Abbrechen!"),
                              MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                Exit Sub
            End If
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub
            If UltraGrid1.Selected.Rows.Count = 0 Then UGrid.SelectActiveRow(UltraGrid1)
            If UltraGrid1.Selected.Rows.Count = 0 Then Exit Sub

            intRowCount = UltraGrid1.Selected.Rows.Count

            ' The form's wait cursor is set explicitly here, in addition to the WaitCursor block
            ' below, and the Finally block turns it off.
            Me.UseWaitCursor = True
            objDataExchange = New ClsDataExchange
            With objDataExchange

                .DbDcSrc = New BrariTroCls(clsGlobal.StA("DcCnn"))
                .DbDcSrcInit()

                ' Unlike the dialog export, every flag is fixed: Nc structure mode, with overwrite
                ' and error-ignore both off along with their Iterate variants.
                .intDatStructurMode = enumCamDatStructurMode.Nc
                .OverWriteIterate = False
                .OverWrite = False
                .ErrIterate = False
                .ErrIgnore = False
            End With

            ' The busy flag is chosen by row count exactly as in ExportFilesToDir, and the Finally
            ' block resets it the same way.
            If intRowCount = 1 Then
                _InAction = True
            ElseIf intRowCount > 1 Then
                InAction = True
            End If
            _bolIsEscape = False

            Using New WaitCursor
                ' Grid events are off during the run and restored both after the task and in the
                ' Finally block.
                Me.UltraGrid1.EventManager.AllEventsEnabled = False
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, "ExportFilesToDirNc")
                ' As with the dialog export, the lambda reads the field _objTask when the action
                ' starts, so the field stays assigned until Run returns.
                _objTask.TaskAdd(New Task(Sub() ExportFilesToDirNcAction(_objTask, objDataExchange)))
                _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
                If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)
                _objTask = Nothing

                Me.UltraGrid1.EventManager.AllEventsEnabled = True
            End Using

            ' Export errors are shown through the data exchange object's dialog before disposal.
            If objDataExchange.HasErros Then objDataExchange.ShowDialog()

            ' It is set to Nothing after disposal so the Finally block does not dispose it again.
            objDataExchange.Dispose()
            objDataExchange = Nothing

        Catch ex As Exception
            ' Unexpected errors are shown with the full exception text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Cleanup mirrors ExportFilesToDir: dispose if still pending, re-enable grid events,
            ' clear the wait cursor, and reset the busy flag chosen by intRowCount.
            If objDataExchange IsNot Nothing Then objDataExchange.Dispose()
            Me.UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
            If intRowCount = 1 Then
                _InAction = False
            ElseIf intRowCount > 1 Then
                InAction = False
            End If
        End Try
    End Sub

#End Region

End Class
