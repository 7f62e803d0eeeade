' Drives the data side of a read-only form that lists NCDATA rows in an UltraGrid. Mouse clicks on
' the grid open context popups or clear the custom filter editors. A refresh narrows the detail
' view to the active row's filename and builds a CamData object from that row. Drop-down filter
' lists are filled inside a MyTask with the distinct values of one column, under the grid's other
' filters and the stored filter in _strFilterSqlC, with display text looked up from an XML file or
' a query where one is configured. Single rows are reloaded from the database by filename and
' merged into the NCDATA table, and a chooser dialog can switch the connection and reload
' everything.
Option Explicit On
Option Strict On

Imports Infragistics
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Text
Imports BrariTro.clsDbPf
Imports MelneNor
Imports MelneNor.UGrid
Imports JalleLia
Imports SolmeFen
Imports PluginIface
Imports EvteVik
Imports MelneNorSerializable

Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

    '___________________________________________________________
    ' Formularweite Variable

    '___________________________________________________________
    ' Klassenweite Variable

#Region "Events"

    '_______________________________________________________________________________________
    '
    Private Sub UltraGrid1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        ' The handler works on the element the pointer last entered, not on the click point, and
        ' sorts it into one of three kinds: row areas, header text, or the text element of a
        ' filter-row button.
        Try
            ' ClearFilter at null
            _intFilterClear = 0

            ' Get UI
            Dim g As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

            ' Last Mouse Clicked Element
            Dim uiElem As Infragistics.Win.UIElement = g.DisplayLayout.UIElement.LastElementEntered
            ' With no entered element, nothing happens, and the active cell is not deactivated
            ' either.
            If uiElem Is Nothing Then Return

            ' Select if header clicked
            Dim h As Infragistics.Win.UltraWinGrid.ColumnHeader = DirectCast(uiElem.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            ' GetContext returns Nothing when the element does not belong to a header or a cell.
            ' So h is set only inside a column header and decides the column popup, and c decides
            ' whether the active cell stays active.
            Dim c As Infragistics.Win.UltraWinGrid.UltraGridCell = DirectCast(uiElem.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

            ' If the click was not on a cell, deactivate the active cell
            If c Is Nothing Then
                ' Leaving the active cell ends its edit mode, so a click on a header, a row
                ' selector or an empty area does not leave an editor open.
                g.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.DeactivateCell)
            End If

            ' Or is used rather than OrElse, so all three TypeOf tests run. The row popup appears
            ' only for a right click on the row selector header, on the row and column
            ' intersection, or on a row's cell area.
            If TypeOf uiElem Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or TypeOf uiElem Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Or TypeOf uiElem Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf uiElem Is Infragistics.Win.TextUIElement And h IsNot Nothing Then
                ' The column popup needs both a text element and a header context, so a right
                ' click on the text inside a data cell does not open it.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            ElseIf TypeOf uiElem Is Infragistics.Win.ImageAndTextUIElement.ImageAndTextDependentTextUIElement Then
                'Hier wird der Button im Filter gehandelt!
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' This branch acts only on a left click while the active row is the filter
                    ' row; a click on data rows falls through.
                    If Not IsNothing(g.ActiveRow) Then
                        If g.ActiveRow.IsFilterRow Then
                            If IsNothing(g.ActiveCell) Then
                                ' With no active cell, Stop followed by Start restarts
                                ' RowFilterTimer's countdown from the beginning. Repeated clicks
                                ' therefore push the timer's action back until the clicks pause.
                                RowFilterTimer.Stop()
                                RowFilterTimer.Start()
                            Else
                                ' With a cell active, the button clears the filter control hosted
                                ' in that cell. DateTime columns host ctlUgFilterDatetime, while
                                ' Short, Integer and Double columns host ctlUgFilterNumeric. Other
                                ' data types, and editors that are not an
                                ' UltraControlContainerEditor, are left untouched.
                                If g.ActiveCell.Column.DataType Is GetType(DateTime) Then
                                    If TypeOf g.ActiveCell.EditorComponent Is Infragistics.Win.UltraWinEditors.UltraControlContainerEditor Then
                                        Dim ucce As Infragistics.Win.UltraWinEditors.UltraControlContainerEditor = DirectCast(g.ActiveCell.EditorComponent, Infragistics.Win.UltraWinEditors.UltraControlContainerEditor)
                                        ' TryCast gives Nothing when the hosted control is of
                                        ' another type, so Clear is called only on the expected
                                        ' control.
                                        Dim ctlFr As ctlUgFilterDatetime = TryCast(ucce.EditingControl, ctlUgFilterDatetime)
                                        If ctlFr IsNot Nothing Then
                                            ctlFr.Clear()
                                        End If
                                    End If
                                ElseIf g.ActiveCell.Column.DataType Is GetType(Short) Or g.ActiveCell.Column.DataType Is GetType(Integer) Or g.ActiveCell.Column.DataType Is GetType(Double) Then
                                    If TypeOf g.ActiveCell.EditorComponent Is Infragistics.Win.UltraWinEditors.UltraControlContainerEditor Then
                                        Dim ucce As Infragistics.Win.UltraWinEditors.UltraControlContainerEditor = DirectCast(g.ActiveCell.EditorComponent, Infragistics.Win.UltraWinEditors.UltraControlContainerEditor)
                                        Dim ctlFr As ctlUgFilterNumeric = TryCast(ucce.EditingControl, ctlUgFilterNumeric)
                                        If ctlFr IsNot Nothing Then
                                            ctlFr.Clear()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ' Errors are not rethrown; the full exception text is shown in a critical message box,
            ' the same as in the other handlers here.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '_______________________________________________________________________________________
    '
    Private Sub DataRefresh() Implements IFrmData.DataRefresh
        Try
            ' The status text is refreshed before the detail is loaded, and the timer is handled
            ' last.
            StatusStripText()
            DataLoadDetail()

            ' TimerUpdate is always stopped, and it is started again only while _InAction is
            ' False. A refresh during an action therefore leaves the timer off until a later
            ' refresh.
            With TimerUpdate
                .Stop()
                If Not _InAction Then .Start()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '_______________________________________________________________________________________
    '
    Private Sub DataLoadDetail()
        Try
            Dim strFilename As String = FilenameGet()

            ' There are two ways to select the detail. Without _bl, the view _dv is narrowed by a
            ' RowFilter expression. With _bl, its Index is set to the grid's list position.
            If _bl Is Nothing Then
                If strFilename.Length = 0 Then
                    ' FilenameGet returns an empty string for no active row or a group-by row, and
                    ' that case selects the rows whose Filename is null.
                    _dv.RowFilter = "Filename Is Null"
                Else
                    ' Single quotes are doubled to keep the literal intact. For example, a'b.nc
                    ' becomes 'a''b.nc' in the filter expression.
                    _dv.RowFilter = "Filename = '" & strFilename.Replace("'", "''") & "'"
                End If
            Else
                ' IndexGet gives -1 when there is no data row active.
                _bl.Index = IndexGet()
            End If

            ' Plugin control events are off while the data is replaced. The Finally turns them
            ' back on after every early Return and after every exception.
            If _pluginCtlServices IsNot Nothing Then _pluginCtlServices.PluginCtlsEventsEnabled = False

            ' Dispose Data
            _objCamData = Nothing
            ' Both objects are cleared before the row checks. A missing, grouped or filtered-out
            ' active row therefore leaves no CamData behind.
            _objCamFiles = Nothing


            Dim r As Infragistics.Win.UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
            If r Is Nothing Then Return
            ' Ist es eine Datenzeile?
            If r.IsDataRow = False Then Return
            ' A row hidden by the grid's filters gets no CamData, even though it is still the
            ' active row.
            If r.IsFilteredOut = True Then
                Return
            End If

            ' Data Create
            _objCamData = New CamData(clsGlobal.Country, DirectCast(r.ListObject, System.Data.DataRowView).Row)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If _pluginCtlServices IsNot Nothing Then _pluginCtlServices.PluginCtlsEventsEnabled = True
        End Try
    End Sub

    '_______________________________________________________________________________________
    '
    Private Sub DataLoadUgFilterComboValueList(ByVal ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn, ByVal ugValueList As Infragistics.Win.ValueList)
        Try
            ' The wait cursor covers the whole run; Using restores it even when Run throws.
            Using New WaitCursor
                ' The MyTask is bound to this form and shows the localized "load filter" text,
                ' with a German fallback.
                Dim l As New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_FilterLoad", "Filter laden"))
                ' The lambda captures l, so the worker can find its own progress entry by its task
                ' id. ugValueList is filled in place by the worker.
                l.TaskAdd(New Task(Sub() DataLoadUgFilterComboValueList2(l, ugCol, ugValueList)))
                ' Run gets the form and the drop-down timeout clsGlobal.TaskTimeoutDropDown.
                l.Run(Me, clsGlobal.TaskTimeoutDropDown)
                l = Nothing
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '_______________________________________________________________________________________
    '
    Private Function DataLoadUgFilterComboValueList2(objMyTask As MyTask, ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn, ByRef ugValueList As Infragistics.Win.ValueList) As Boolean
        DataLoadUgFilterComboValueList2 = False
        ' The connection and the progress timer are declared outside the Try, so the Finally can
        ' dispose of them on every path.
        Dim cnn As System.Data.Common.DbConnection = Nothing
        Dim timerProgress As Threading.Timer = Nothing

        Try
            ' Task.CurrentId is Nothing outside a running Task, and .Value then throws. This
            ' method must therefore run inside the Task that MyTask starts. The exception is
            ' caught below.
            Dim myTaskId As Integer = Task.CurrentId.Value
            Dim p As LorvotroProgressChangedEventArgs = Nothing
            If objMyTask IsNot Nothing Then
                ' p is this task's progress entry in objMyTask. The timer below reports it from
                ' time to time, while this method only updates its fields.
                p = objMyTask(myTaskId)
                p.ProgressState = 3
                p.ProgressText = "Filter: " & ugCol.Key
                p.ProgressValue = 0
            End If

            ' The connection comes from the provider factory of _dbDc. It is opened only just
            ' before each query and closed again after each one.
            cnn = _dbDc.Pf.CreateConnection
            cnn.ConnectionString = _dbDc.CnnStr

            Dim strSqlSelect As String = ""
            Dim dbCommand As System.Data.Common.DbCommand = Nothing
            Dim intCountSelect As Integer = 0

            Dim dt As System.Data.DataTable = Nothing
            Dim strCamDataTypeSource As String = ""

            Dim strCamDataTypeKey As String = ""
            Dim bolDistinct As Boolean = False

            Dim dt2 As DataTable = Nothing
            Dim strKey As String = ""
            Dim strDisplay As String = ""

            ' There are three ways to get display text. The datatype column (any case) uses the
            ' clsCamman table, with display column key & "_Desc", for example DataType_Desc. A
            ' LayCol column with a DataSource whose ValueMember differs from its DisplayMember
            ' gets a lookup table from XML or from a query. Otherwise dt2 stays Nothing and the
            ' raw values are shown.
            If ugCol.Key.ToLower = "datatype" Then
                dt2 = clsCamman.GetDtCamDataType(ugCol.Key)
                strKey = ugCol.Key
                strDisplay = ugCol.Key & "_Desc"

            ElseIf clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) Then
                ' LayoutColumn laden
                Dim drLayoutColumn As System.Data.DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugCol.Key)

                Dim stylee As Integer = CInt(drLayoutColumn("StyleEdit"))
                strCamDataTypeSource = drLayoutColumn("DataSource").ToString
                strKey = drLayoutColumn("ValueMember").ToString
                strDisplay = drLayoutColumn("DisplayMember").ToString

                ' When ValueMember equals DisplayMember, no lookup table is built, since the value
                ' already is the text.
                If strCamDataTypeSource.Length > 0 And strKey <> strDisplay Then
                    ' ToLower lets ".XML" match as well.
                    If Path.GetExtension(strCamDataTypeSource).ToLower = ".xml" Then
                        ' 2020.03.24: Pfad-Platzhalter ersetzen
                        strCamDataTypeSource = EvteVik.EvteVik.PathReplacePlaceholder(strCamDataTypeSource)
                        dt2 = New DataTable("Item")
                        ' The schema is read before the data, so the columns are typed. The first
                        ' column becomes the primary key, so Rows.Find below can look up a value
                        ' directly.
                        dt2.ReadXmlSchema(strCamDataTypeSource)
                        dt2.ReadXml(strCamDataTypeSource)
                        dt2.PrimaryKey = New DataColumn() {dt2.Columns(0)}
                    Else
                        If cnn.State = System.Data.ConnectionState.Closed Then cnn.Open()

                        dt2 = New DataTable
                        dbCommand = cnn.CreateCommand

                        ' A source that begins with "Select " (any case, at position 0) runs as
                        ' SQL text; anything else is passed as a table name with TableDirect. For
                        ' example, "select Id, Name from Units" runs as Text and "Units" as
                        ' TableDirect.
                        If strCamDataTypeSource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                            dbCommand.CommandType = CommandType.Text
                        Else
                            dbCommand.CommandType = CommandType.TableDirect
                        End If

                        dbCommand.CommandText = strCamDataTypeSource
                        BrariTro.clsDbPf.CommandFix(dbCommand)

                        If objMyTask IsNot Nothing Then p.ProgressMax = intCountSelect
                        MyTask.DataTableLoad(objMyTask, dbCommand, dt2)
                        If cnn.State = ConnectionState.Open Then cnn.Close()
                    End If
                End If
            End If

            ' SelectCommand
            dbCommand = cnn.CreateCommand

            ' The column key is used as the SQL column name in the query and as the column name
            ' when reading the result rows.
            Dim strCountSourceSql As String = ugCol.Key
            Dim strCountSourceSqlTable As String = ugCol.Key

            Dim strFilterRowC As String = Nothing
            Dim strFilterSqlC As String = Nothing

            Dim htPaList As New SerializableDictionary(Of String, Object)
            Dim bolFilterOnC As Boolean = False

            Dim liFilterRowC As New List(Of String)
            Dim liFilterSqlC As New List(Of String)

            ' FilterWhere um Where vom BI-grid erweitern. Nur für ColumnSet.C
            Dim ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid = UltraGrid1
            Dim longParCounter As Long = 0
            ' Every column filter of band 0 except the one on this column is applied, so the list
            ' shows only the values still reachable under the other filters. Each condition is
            ' built twice: once with a parameter placeholder and once with a literal value.
            For Each ugFilter As Infragistics.Win.UltraWinGrid.ColumnFilter In ugGrid.DisplayLayout.Bands(0).ColumnFilters
                Dim strFilterOperator As String = GetColumnFilterLogicalOperatorStr(ugFilter)
                If ugFilter.Column.Key.ToLower <> strCountSourceSql.ToLower Then
                    ' Filter
                    Dim lliFilterSql As New List(Of String)
                    Dim lliFilterRow As New List(Of String)
                    For Each fc As Infragistics.Win.UltraWinGrid.FilterCondition In ugFilter.FilterConditions
                        longParCounter += 1
                        ' The counter runs across all columns, so the names are unique. Two
                        ' conditions on column A and one on column B give @R1, @R2 and @R3.
                        Dim strParName As String = String.Format("@R{0}", longParCounter)
                        ' The string that comes back is used as a format, with the column key as
                        ' {0} and the value or placeholder as {1}.
                        Dim strFilterOperator2 As String = GetFilterConditionStr(fc)

                        lliFilterRow.Add(String.Format(strFilterOperator2, fc.Column.Key, strParName))
                        ' A missing compare value is passed as DBNull.Value. Because the parameter
                        ' names are unique, Add does not meet a duplicate key.
                        htPaList.Add(strParName, If(fc.CompareValue, DBNull.Value))

                        Dim bolNoValue As Boolean = fc.CompareValue Is Nothing OrElse TypeOf fc.CompareValue Is DBNull
                        Dim strCnn As String = If(bolNoValue, "NULL", CStr(fc.CompareValue))
                        If bolNoValue Then
                            ' A blank compare value is written as NULL.
                        ElseIf fc.CompareValue.GetType Is GetType(DateTime) Then
                            ' Dates become #MM/dd/yyyy# literals. The escaped slashes keep "/"
                            ' whatever date separator the current culture uses.
                            strCnn = "#" & CDate(fc.CompareValue).ToString("MM\/dd\/yyyy") & "#"
                        ElseIf fc.CompareValue.GetType Is GetType(Double) Then
                            ' A culture decimal comma becomes a point, e.g. "2,5" becomes "2.5".
                            strCnn = strCnn.Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, ".")
                        ElseIf fc.CompareValue.GetType Is GetType(String) Then
                            ' Strings are quoted with their single quotes doubled, as in the row
                            ' filter above.
                            strCnn = "'" & strCnn.Replace("'", "''") & "'"
                        End If

                        lliFilterSql.Add(String.Format(strFilterOperator2, fc.Column.Key, strCnn))
                    Next

                    ' The conditions of one column are joined with that column's own AND/OR
                    ' operator and put in parentheses. The literal form goes to liFilterRowC and
                    ' the placeholder form to liFilterSqlC.
                    If lliFilterSql.Count > 0 Then
                        liFilterRowC.Add("(" & Join(lliFilterSql.ToArray, " " & strFilterOperator & " ") & ")")
                    End If
                    If lliFilterRow.Count > 0 Then
                        liFilterSqlC.Add("(" & Join(lliFilterRow.ToArray, " " & strFilterOperator & " ") & ")")
                    End If

                End If
            Next

            ' Columns are combined with AND, for example (A = @R1 OR A = @R2) AND (B > @R3).
            If liFilterRowC.Count > 0 Then
                strFilterRowC = Join(liFilterRowC.ToArray, " AND ")
            End If

            If liFilterSqlC.Count > 0 Then
                strFilterSqlC = Join(liFilterSqlC.ToArray, " AND ")
                ' Only the placeholder list decides whether the grid filter is used in the query.
                bolFilterOnC = True
            Else
                bolFilterOnC = False
            End If

            Dim liFilterRow As New List(Of String)
            Dim liFilterSql As New List(Of String)

            ' The stored filter _strFilterSqlC comes first, with its values from _dicFilterParC.
            ' The grid filter follows, and both share one command and its parameter collection.
            If _bolFilterOnC Then
                liFilterRow.Add(String.Format("({0})", _strFilterRowC))
                liFilterSql.Add(String.Format("({0})", _strFilterSqlC))

                For Each p1 In _dicFilterParC
                    Dim param As System.Data.Common.DbParameter = dbCommand.CreateParameter
                    param.ParameterName = p1.Key
                    param.Value = p1.Value
                    dbCommand.Parameters.Add(param)
                Next
            End If

            If bolFilterOnC Then
                liFilterRow.Add(String.Format("({0})", strFilterRowC))
                liFilterSql.Add(String.Format("({0})", strFilterSqlC))

                For Each p1 In htPaList
                    Dim param As System.Data.Common.DbParameter = dbCommand.CreateParameter
                    param.ParameterName = p1.Key
                    param.Value = p1.Value
                    dbCommand.Parameters.Add(param)
                Next
            End If

            'Notwendige Filterbedingungen
            liFilterRow.Add(String.Format("NOT({0} IS NULL)", strCountSourceSql))
            ' The null exclusion is always added, so the WHERE clause is never empty and the query
            ' never returns a null value.
            liFilterSql.Add(String.Format("NOT({0} IS NULL)", strCountSourceSql))

            ' strSqlSelect
            If ugCol.MaxLength <= 255 Then
                ' Columns up to 255 characters are read whole. Longer ones are cut to their first
                ' 255 characters for DISTINCT and ORDER BY, so values that differ only after that
                ' point merge into one. The alias keeps the result column named after the key, so
                ' r.Item(strCountSourceSql) still finds it.
                strSqlSelect = String.Format("SELECT DISTINCT {0} FROM NCDATA WHERE {1} ORDER BY {0}", strCountSourceSql, Join(liFilterSql.ToArray, " AND "))
            Else
                strSqlSelect = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NCDATA WHERE {1} ORDER BY SUBSTRING({0}, 1, 255)", strCountSourceSql, Join(liFilterSql.ToArray, " AND "))
            End If

            If cnn.State = System.Data.ConnectionState.Closed Then cnn.Open()

            dbCommand.CommandText = strSqlSelect
            BrariTro.clsDbPf.CommandFix(dbCommand)

            If objMyTask IsNot Nothing Then
                p.ProgressValue = 0
                p.ProgressMax = intCountSelect
            End If

            dt = New DataTable
            MyTask.DataTableLoad(objMyTask, dbCommand, dt)
            If cnn.State = ConnectionState.Open Then cnn.Close()

            ' bolDistinct is True from here on, so the test below depends only on the column
            ' style.
            bolDistinct = True

            ' Drop-down list and drop-down validate columns get one empty entry, added only when
            ' the result has no null row. AllowDBNull is relaxed first so the empty row is
            ' accepted. IsSqlOrderByDesc on the built statement decides where the row goes: at the
            ' end if it reports a descending order, otherwise at index 0.
            If bolDistinct And (ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList Or ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate) Then
                Dim drCount() As DataRow = dt.Select(String.Format("{0} IS NULL", strCountSourceSql))
                If drCount.Length = 0 Then
                    For Each dc As DataColumn In dt.Columns
                        If dc.AllowDBNull = False Then dc.AllowDBNull = bolDistinct
                    Next
                    If BrariTro.clsDbPf.IsSqlOrderByDesc(strSqlSelect) Then
                        dt.Rows.Add(dt.NewRow)
                    Else
                        dt.Rows.InsertAt(dt.NewRow, 0)
                    End If
                End If
            End If

            ' Value Lader
            Dim lngProgress As Integer = 0
            timerProgress = Nothing
            If Not objMyTask Is Nothing Then
                ' The Threading.Timer reports p on a pool thread, using the DueTime and Periode of
                ' objMyTask. The loop only changes p's fields.
                timerProgress = New Threading.Timer(Sub(state As Object) objMyTask.Prog.Report(p), Nothing, objMyTask.DueTime, objMyTask.Periode)
            End If

            ' Value Lader
            For Each r As DataRow In dt.Rows
                ' Without a lookup table, the value itself is the item. With one, Rows.Find
                ' matches the value against the primary key, and a value with no match shows its
                ' own text.
                If dt2 Is Nothing Then
                    ' ValueListItem ohne Lookup laden.
                    ugValueList.ValueListItems.Add(r.Item(strCountSourceSql))
                Else
                    ' ValueListItem mit Lookup laden.
                    Dim drCamDataType2 As DataRow = dt2.Rows.Find(r.Item(strCountSourceSql))
                    If drCamDataType2 Is Nothing Then
                        ugValueList.ValueListItems.Add(r.Item(strCountSourceSql), r.Item(strCountSourceSql).ToString)
                    Else
                        ugValueList.ValueListItems.Add(r.Item(strCountSourceSql), drCamDataType2.Item(strDisplay).ToString)
                    End If
                End If

                ' Progress counts the rows added so far, and cancellation is checked once per row.
                ' ThrowIfCancellationRequested raises an OperationCanceledException, which the
                ' Catch below shows like any other error.
                lngProgress += 1
                If objMyTask IsNot Nothing Then
                    p.ProgressValue = lngProgress
                    If objMyTask IsNot Nothing Then
                        If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                            objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                End If
            Next

            If Not objMyTask Is Nothing Then
                ' The timer is disposed before the final report, so no periodic report follows it.
                ' Value and maximum are both set to the row count; for example, 42 rows give 42 of
                ' 42.
                timerProgress.Dispose()
                p.ProgressValue = dt.Rows.Count
                p.ProgressMax = p.ProgressValue
                objMyTask.Prog.Report(p)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' The timer is disposed here a second time when the loop finished normally, and here
            ' only when the loop ended early. The connection is disposed on every path.
            If timerProgress IsNot Nothing Then timerProgress.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    '_______________________________________________________________________________________
    '
    Private Sub DataRowRefresh2()
        Try
            Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
            If ugRow Is Nothing Then Return
            ' Ist es eine Datenzeile?
            If ugRow.IsDataRow = False Then Return

            ' CStr throws on a DBNull filename. The Catch below shows that error, because
            ' DataRowRefresh itself does not catch.
            Dim strFilename As String = CStr(ugRow.Cells("Filename").Value)
            DataRowRefresh(strFilename)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '_______________________________________________________________________________________
    Private Sub DataRowRefresh(strFilename As String) Implements IFrmData.DataRowRefresh
        ' There is no Catch here, so errors reach the caller. DataRowRefresh2 catches and shows
        ' them.
        Dim dbProviderFactory As System.Data.Common.DbProviderFactory = _dbDc.Pf
        Dim cnn As System.Data.Common.DbConnection = dbProviderFactory.CreateConnection
        cnn.ConnectionString = _dbDc.CnnStr

        Dim cmmSelect As System.Data.Common.DbCommand = cnn.CreateCommand
        ' LoadDataRow maps values by position. The column list from GetStrDataColumns must
        ' therefore follow the column order of the NCDATA table.
        cmmSelect.CommandText = "SELECT " + _objDs.GetStrDataColumns("NCDATA", "") + " FROM NCDATA WHERE FILENAME=@FILENAME"
        cmmSelect.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbProviderFactory, "@FILENAME", DbType.String, 225, strFilename))

        Dim values() As Object = Nothing
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            BrariTro.clsDbPf.CommandFix(cmmSelect)
            Using dtReader As System.Data.Common.DbDataReader = cmmSelect.ExecuteReader
                ' If several database rows share the filename, only the last one is kept. With no
                ' matching row, values stays Nothing and the local table is left unchanged.
                While dtReader.Read
                    ReDim values(dtReader.FieldCount - 1)
                    dtReader.GetValues(values)
                End While
                dtReader.Close()
            End Using
            If cnn.State = ConnectionState.Open Then cnn.Close()
        Finally
            ' The connection is disposed even when the reader or the open call throws, and the
            ' exception then goes on to the caller.
            cnn.Dispose()
        End Try

        If values IsNot Nothing Then
            ' LoadDataRow with True updates the row that has the same primary key, or adds a new
            ' one, and accepts the change so the row ends Unchanged. BeginLoadData and EndLoadData
            ' suspend notifications and constraint checks while it runs.
            _objDs.Tables("NCDATA").BeginLoadData()
            _objDs.Tables("NCDATA").LoadDataRow(values, True)
            _objDs.Tables("NCDATA").EndLoadData()
        End If
    End Sub
    '_______________________________________________________________________________________
    '
    Public Sub DataRowsRefresh() Implements IFrmData.DataRowsRefresh
        Try
            Me.UseWaitCursor = True
            ' This reloads all rows through DataLoad; the Finally always resets the wait cursor.
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    '_______________________________________________________________________________________
    Public Function FilenameGet() As String Implements IFrmData.FilenameGet
        ' No row and group-by rows both give an empty string, which DataLoadDetail maps to a null
        ' Filename. A DBNull filename cell throws here, and that exception goes to the caller.
        Dim strFilename As String

        Dim r As Infragistics.Win.UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
        If r Is Nothing Then
            strFilename = "" ' Key "" ist leer.
        ElseIf r.IsDataRow = False Then  ' Wenn GroupByRow = True
            strFilename = "" ' Key "" ist leer.
        Else
            strFilename = CStr(r.Cells("Filename").Value)
        End If

        Return strFilename
    End Function

    '_______________________________________________________________________________________
    Public Function IndexGet() As Integer
        ' ListIndex is the row's position in the bound list. -1 stands for no data row and is
        ' passed on to _bl.Index.
        Dim intIndex As Integer

        Dim r As Infragistics.Win.UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
        If r Is Nothing Then
            intIndex = -1
        ElseIf r.IsDataRow = False Then  ' Wenn GroupByRow = True
            intIndex = -1
        Else
            intIndex = r.ListIndex
        End If

        Return intIndex
    End Function

    '_______________________________________________________________________________________
    Public Function FilenameSet(ByVal strFilename As String) As Boolean Implements IFrmData.FilenameSet
        ' The grid is refreshed before its rows are counted or activated.
        UltraGrid1.Refresh()

        If strFilename.Length = 0 Then
            ' When the grid has no rows, the refresh runs at once. Otherwise the first visible row
            ' is activated, and the refresh runs only if FirstVisibleRowActivate reports success.
            ' An empty name always returns False.
            If Not UltraGrid1.Rows.Count > 0 OrElse FirstVisibleRowActivate(UltraGrid1) Then DataRefresh()
            Return False
        End If

        Dim dt As DataTable = _objDs.Tables("NCDATA")
        ' Rows.Find needs a primary key on the NCDATA table, and the filename is the value
        ' searched for.
        Dim dr As DataRow = dt.Rows.Find(strFilename)
        If dr Is Nothing Then
            If Not UltraGrid1.Rows.Count > 0 OrElse FirstVisibleRowActivate(UltraGrid1) Then DataRefresh()
            Return False
        Else
            ' The row's index in the DataTable is passed to RowIndexActivate. True is returned
            ' whether or not the activation succeeds.
            If RowIndexActivate(UltraGrid1, dt.Rows.IndexOf(dr)) Then DataRefresh()
            Return True
        End If
    End Function

    '_______________________________________________________________________________________
    Public ReadOnly Property DataReadOnly() As Boolean Implements IFrmData.DataReadOnly
        Get
            ' The form is always read-only. The read-only toggles below do nothing, and the two
            ' update functions return the Integer default, 0.
            Return True
        End Get
    End Property

    '_______________________________________________________________________________________
    ' Setzt das DataSet immer in den Status ReadOnly
    Public Sub DataReadOnlyOff() Implements IFrmData.DataReadOnlyOff
        ' Nichts ToDo.
    End Sub

    '_______________________________________________________________________________________
    ' Setzt das DataSet immer in den Status ReadOnly
    Public Sub DataReadOnlyOn() Implements IFrmData.DataReadOnlyOn
        ' Nichts ToDo.
    End Sub

    '_______________________________________________________________________________________
    Public Function DataUpdate() As Integer Implements IFrmData.DataUpdate
        ' Nichts ToDo.
    End Function

    '_______________________________________________________________________________________
    ' in Db speichern.
    Public Function DataUpdateToDb() As Integer Implements IFrmData.DataUpdateToDb
        ' Nichts ToDo.
    End Function

    '_______________________________________________________________________________________
    ' Db auswählen
    Private Sub ToolDbOpen()
        Try
            Dim strDcKey As String = ""
            Dim dbDc As New BrariTro.dlgDc
            ' The dialog opens with the current key and with the dialog size last stored in the
            ' settings. The size is saved back whatever the result.
            With dbDc
                .DcKeyDefault = _DcKey
                .DcXml = EvteVik.EvteVik.DcXml
                .DbDemo = EvteVik.EvteVik.DbDemo
                .DbStd = EvteVik.EvteVik.DbStd
                .frmSize = CType(clsGlobal.StU("dlgDc_Size", New Size(0, 0)), Size)
                If .ShowDialog(Me) = DialogResult.OK Then strDcKey = .DcKey
                clsGlobal.StU("dlgDc_Size") = .frmSize
                dbDc.Dispose()
            End With

            ' Cancel leaves strDcKey empty, and nothing changes.
            If strDcKey.Length = 0 Then Return

            ' neue DB
            _DcKey = strDcKey

            Dim dc As BrariTro.BrariTroCls = BrariTro.BrariTroGlobal.GetDc(EvteVik.EvteVik.DcXml, _DcKey)
            ' The new connection replaces _dbDc only when it is initialised and
            ' CheckCnnTables(True) succeeds. Its connection data is then stored under the form's
            ' name & "_DcCnn", and all data is reloaded.
            If dc.IsInit Then
                If dc.CheckCnnTables(True) Then
                    clsGlobal.StU(Me.Name & "_DcCnn") = dc.DataCnn

                    _dbDc = dc
                    _dbDcCheckCnnTables = True
                    DataLoad()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

    Private Sub _CtlFiles_ToolClick(sender As Object, e As ctlFilesEventArgs) Handles _CtlFiles.ToolClick
        Try
            ' "Tool" is removed case-insensitively wherever it occurs, so "ToolFigInsert" gives
            ' "FigInsert", while keys starting with "PluginCtl" normally keep their text.
            Dim strKey As String = Replace(e.Key, "Tool", "", 1, -1, CompareMethod.Text)
            ' _IsToolClick stays True while the handler runs, and the Finally resets it after
            ' every return and every error.
            _IsToolClick = True
            ' An empty key does nothing. The other keys are compared exactly and case-sensitively,
            ' and a key that matches no branch is ignored.
            If e.Key = "" Then
            ElseIf e.Key = "ToolFigInsert" Then
                clsPeps.FigInsert(_objCamData, e.File)
            ElseIf e.Key = "ToolFileImport" Then
                clsPeps.FileImport(_objCamData, e.File)
            ElseIf e.Key.StartsWith("PluginCtl") Then
                ' CtrlShow gets the full key while CtrlGet gets the stripped one. If no control is
                ' found, no plugin is given the file.
                CtrlShow(e.Key)
                Dim c As Control = CtrlGet(strKey)
                If c Is Nothing Then Return

                With _pluginCtlServices.PluginCtlGet(c.Name)
                    ' The parameter string is set before Filename, and it passes the license code
                    ' type, the country and the open switch, in that order.
                    .Instance.Parameter = "/firmcodetype " & clsGlobal.LicenseFirmCodeType & " /country " & clsGlobal.Country & " /open"
                    .Instance.Filename = e.File
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            _IsToolClick = False
        End Try
    End Sub

End Class
