' Keeps the settings of the filter-over-columns control in form fields, pushes them back into the
' control, and reloads the data whenever the control applies or removes a filter. It also reloads
' the selected grid rows from the NCDATA database table into the form's dataset and runs a
' background refresh of the visible rows. The _C fields are shared state: the control's events
' write them, CtlFilterOverColumnsInit reads them, and DataLoad runs after they are updated.
' Option Compare Text makes string comparisons with = and <> in this file case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Data.Common
Imports System.Threading.Tasks
Imports SolmeFen
Imports JalleLia
Imports BrariTro
Imports System.Collections.Generic
Imports System.Text

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    'interface
    Implements PluginIface.IFrmData

#Region "Members"

    'f_ (saves the filter settings in JobForm)

    Private Enum EnumDataElcMode As Integer
        All = 0
        Prt = 1
        Fam = 2
    End Enum

#End Region

#Region "Events"

    ''' <summary>
    ''' Re-reads from the database the NCDATA rows for the selected grid rows and the current file,
    ''' and merges them into _objDs. It then re-initializes the grid rows. Any error is shown in a
    ''' message box instead of being raised.
    ''' </summary>
    Private Sub DataRowsRefreshSelected()
        Try
            Dim objGrid As Infragistics.Win.UltraWinGrid.UltraGrid = Me.UltraGrid1
            Dim objRows As Infragistics.Win.UltraWinGrid.UltraGridRow() = {}

            ' The selection is sorted so that the copied array follows grid order. With nothing
            ' selected, objRows stays an empty array and only the current file is queried.
            If objGrid.Selected.Rows.Count > 0 Then
                objGrid.Selected.Rows.Sort()
                ReDim objRows(objGrid.Selected.Rows.Count - 1)
                objGrid.Selected.Rows.CopyTo(objRows, 0)
            End If

            'FileNames zusammensuchen
            Dim file As String = String.Empty
            Dim listOfFiles As New List(Of String)
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In objRows
                file = row.Cells("Filename").Value.ToString
                listOfFiles.Add(file)
            Next
            'Aktuelle filename ggf. update
            file = FilenameGet()
            ' The current filename is added only if it is not already selected, so it is queried
            ' once.
            If Not listOfFiles.Contains(file) Then
                listOfFiles.Add(file)
            End If
            If listOfFiles.Count = 0 Then Exit Sub

            'Nach ausgewählten Filenames suchen
            Using cnn As DbConnection = _pf.CreateConnection
                cnn.ConnectionString = _cnnStr
                ' The command comes from DbCnn, but it runs on the new connection cnn that is
                ' assigned below.
                Dim cmd As DbCommand = DbCnn.CreateCommand
                cmd.CommandText = "SELECT " &
                                  objDs.GetStrDataColumns("NCDATA", "") &
                                  " FROM NCDATA"
                ' Each filename gets its own parameter, numbered from 1. For example, three files
                ' give " WHERE FILENAME IN(@P1, @P2, @P3)", with each value bound as a string of
                ' size 225.
                Dim paramIndex As Integer = 0
                Dim listOfParameters As New List(Of String)
                For Each file In listOfFiles
                    paramIndex += 1
                    listOfParameters.Add("@P" & paramIndex.ToString)
                    cmd.Parameters.Add(clsDbPf.CreateParameter(dbDc.Pf, listOfParameters(listOfParameters.Count - 1), DbType.String, 225, file))
                Next
                Dim cmdText As String = " WHERE FILENAME IN(" & String.Join(", ", listOfParameters.ToArray()) & ")"
                cmd.CommandText &= cmdText
                cmd.Connection = cnn
                If cnn.State = ConnectionState.Closed Then
                    cnn.Open()
                End If
                ' Called only after the full command text and all parameters are in place.
                clsDbPf.CommandFix(cmd)

                Dim tblDataSql As New DataTable
                ' The reader is consumed completely by Load, so the connection can be closed right
                ' after.
                tblDataSql.Load(cmd.ExecuteReader())
                If (cnn.State = ConnectionState.Open) Then
                    cnn.Close()
                End If
                For Each dr As DataRow In tblDataSql.Rows
                    file = CStr(dr.Item("Filename"))
                    ' Rows.Find needs a primary key on NCDATA and looks the row up by its
                    ' filename.
                    Dim row As DataRow = _objDs.Tables("NCDATA").Rows.Find(file)
                    If row Is Nothing Then
                        'Neuen Datensatz erzeugen
                        _objDs.Tables("NCDATA").BeginLoadData()
                        ' LoadDataRow with True adds the row already accepted.
                        ' BeginLoadData/EndLoadData suspend notifications and constraints while it
                        ' is loaded.
                        row = _objDs.Tables("NCDATA").LoadDataRow(dr.ItemArray, True)
                        _objDs.Tables("NCDATA").EndLoadData()
                        ' Only the loaded row is committed, so pending changes in other NCDATA rows
                        ' stay.
                        row.AcceptChanges()
                    Else
                        ' Compares the column values only. Rows whose values already match are
                        ' left as they are, so their state is not touched.
                        If Not DataRowComparer.Default.Equals(row, dr) Then
                            'Datensatz aktualisieren
                            row.ItemArray = dr.ItemArray
                            ' Accepting marks the refreshed row Unchanged, so the new values do
                            ' not count as a user edit.
                            row.AcceptChanges()
                        End If
                    End If
                Next
            End Using

            If objGrid.Rows IsNot Nothing Then
                ' FireInitializeRow runs the grid's InitializeRow again for every row, so row
                ' formatting reflects the merged values.
                objGrid.Rows.Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.FireInitializeRow)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeExitEditMode(sender As Object, e As System.EventArgs) Handles UltraGrid1.BeforeExitEditMode
    End Sub

    Private Sub UltraToolbarsManager1_AfterCustomizeDialogClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraToolbarsManager1.AfterCustomizeDialogClosed
        Try
            ' Re-applies the F1 help setup after the toolbar customize dialog closes. Any error
            ' here is ignored without a message.
            UltraTbsMngToolsSetShowHelpF1()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the stored _C settings into the control. FilterOn is set last, after the text,
    ''' columns, SQL and parameters are assigned.
    ''' </summary>
    Private Sub CtlFilterOverColumnsInit()

        Try
            With Me._CtlFilterOverColumns
                .Visible = _bolFilterVisibleC

                .FilterWildcardMode = _intFilterWildcardModeC
                .FilterMode = _intFilterModeC
                .FilterText = _strFilterTextC
                .FilterColumns = _lstFilterColumnsC
                .FilterRow = _strFilterRowC
                .FilterSql = _strFilterSqlC
                .FilterDicPar = _dicFilterParC
                .FilterOn = _bolFilterOnC
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Only ever makes the control visible and records that in _bolFilterVisibleC; it never hides
    ''' it.
    ''' </summary>
    Private Sub CtlFilterOverColumnsShow()

        Try
            If Not Me._CtlFilterOverColumns.Visible Then
                _bolFilterVisibleC = True
                Me._CtlFilterOverColumns.Visible = _bolFilterVisibleC
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Pending grid edits are written to the dataset and saved first. If saving returns zero or
    ''' less, the handler stops, keeps the old filter settings and does not reload. The Finally
    ''' block still resets the cursor.
    ''' </summary>
    Private Sub _CtlFilterOverColumns_FilterApply(ByVal sender As Object, ByVal e As clsFilterOverColumnsEventArgs) Handles _CtlFilterOverColumns.FilterApply
        Try
            Me.UseWaitCursor = True

            'Data in grid to dataset
            UpdateDataRow()
            'Aktualisiere Tabelle
            If GetDataRowIsEdit() Then
                If DataUpdate() <= 0 Then
                    Exit Sub
                End If
            End If

            'f_ (saves the filter settings in JobForm)
            _bolFilterVisibleC = e.FilterVisible
            _intFilterWildcardModeC = e.FilterWildcardMode
            _intFilterModeC = e.FilterMode
            _strFilterTextC = e.FilterText
            _strFilterRowC = e.FilterRow
            _strFilterSqlC = e.FilterSql
            _dicFilterParC = e.dicFilterPar
            _bolFilterOnC = e.FilterOn

            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Stores the settings and reloads like FilterApply, but without saving pending grid edits
    ''' first.
    ''' </summary>
    Private Sub _CtlFilterOverColumns_FilterRemove(ByVal sender As Object, ByVal e As clsFilterOverColumnsEventArgs) Handles _CtlFilterOverColumns.FilterRemove
        Try
            Me.UseWaitCursor = True

            'f_ (saves the filter settings in JobForm)
            _bolFilterVisibleC = e.FilterVisible
            _intFilterWildcardModeC = e.FilterWildcardMode
            _intFilterModeC = e.FilterMode
            _strFilterTextC = e.FilterText
            _strFilterRowC = e.FilterRow
            _strFilterSqlC = e.FilterSql
            _dicFilterParC = e.dicFilterPar
            _bolFilterOnC = e.FilterOn

            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Skips the refresh while an action is running, while a popup is open under hwndMdi, or while
    ''' another task exists. _objTaskDvrr blocks overlapping runs and is cleared after completion or
    ''' an error. The Finally block runs even on an early exit and restarts the timer only when its
    ''' Tag is 1, which keeps the refresh cycle going.
    ''' </summary>
    Private Async Sub DvrrBgw_DoWork(hwndMdi As IntPtr)

        Try
            'Visible Rows refresh
            If _InAction Or MelneNor.WinApi.PopupOpen(hwndMdi) Then Exit Sub
            If Not _objTask Is Nothing Then Exit Sub
            If Not _objTaskDvrr Is Nothing Then Exit Sub
            _objTaskDvrr = New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_VisibleRowsLoad", "Daten aktualisieren"))
            ' The task is created unstarted and handed to MyTask, which runs it with the timeout
            ' from clsGlobal.TaskTimeoutDvrr.
            _objTaskDvrr.TaskAdd(New Task(Function() DvrrBgw_DoWork2(_objTaskDvrr)))
            Await _objTaskDvrr.RunAsync(clsGlobal.TaskTimeoutDvrr)
            _objTaskDvrr = Nothing

        Catch ex As Exception
            _objTaskDvrr = Nothing

        Finally
            If Not _dvrrTimer Is Nothing Then
                If _dvrrTimer.Tag = 1 Then
                    _dvrrTimer.Start()
                End If
            End If
        End Try

    End Sub

#End Region

End Class
