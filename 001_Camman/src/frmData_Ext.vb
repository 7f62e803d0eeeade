' Runs export, import and delete actions on the records selected in the data grid. Each export or
' delete entry point first checks that no record is being edited and that rows are selected. It
' then fills a ClsDataExchange with source and destination settings, taken from a dialog or from
' fixed values. The matching Action method then runs as a MyTask while grid events are off and the
' grid's binding is moved off its current row. The Action methods walk the sorted selected rows,
' hand each Filename to the exchange object, and then refresh or delete that row as the exchange
' reports; imports only show their dialog and reload the rows on OK.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Threading
Imports System.Threading.Tasks

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Imports BrariTro
Imports MelneNor
Imports MelneNorSerializable.ClsCollection

Imports SolmeFen

Imports JalleLia

Partial Public Class frmData
	Inherits System.Windows.Forms.Form
	Implements PluginIface.IFrmData

#Region "Declarations"

#End Region

#Region "Export"

#Region "ExportFilesToDirNc"

	''' <summary>
	''' Als Dateien exportieren
	''' </summary>
	''' <remarks></remarks>
	Private Sub ExportFilesToDirNcAction(objMyTask As MyTask, objDataExchange As ClsDataExchange)
		' Task body that exports each selected record as files; unlike the database and zip
		' actions it never deletes rows, so it can walk the live selection directly.
		Dim id As Integer
		Dim gceArg As LorvotroProgressChangedEventArgs = Nothing
		Dim strMm As String

		' The current task id is the key under which objMyTask keeps this task's progress
		' arguments; without a MyTask no progress is reported.
		id = System.Threading.Tasks.Task.CurrentId

		If (Not objMyTask Is Nothing) Then
			gceArg = objMyTask(id)
			gceArg.ProgressState = 27
			gceArg.ProgressText = "ExportFilesToDirNc"
			gceArg.ProgressValue = 0
			' ProgressMax is the selected count and ProgressValue grows by one per processed row,
			' so with 3 selected rows the progress ends at 3 of 3.
			gceArg.ProgressMax = UltraGrid1.Selected.Rows.Count
		End If

		' Sorting puts the selection into the grid's row order, so records are handled top to
		' bottom rather than in selection order.
		UltraGrid1.Selected.Rows.Sort()
		For Each ugRow As UltraGridRow In UltraGrid1.Selected.Rows
			If ugRow.Selected Then
				strMm = CStr(ugRow.Cells("Filename").Value)
				If Not gceArg Is Nothing Then
					gceArg.ProgressText = strMm
					gceArg.ProgressValue += 1
				End If
				' The exchange object handles one record per call and reports back through its
				' flags: bolDrSrcUpd asks for the grid row to be reloaded, CancelAll ends the
				' whole run.
				Call objDataExchange.ExportFilesToDirNc(strMm, objMyTask, gceArg)
				If objDataExchange.bolDrSrcUpd Then
					Call DataRowRefresh(strMm)
				End If
				' CancelAll ends the loop quietly, while a cancelled token throws
				' OperationCanceledException out of the task; this loop checks both only between
				' records.
				If objDataExchange.CancelAll Then
					Exit For
				End If
				If Not objMyTask Is Nothing Then
					If objMyTask.Po.CancellationToken.IsCancellationRequested Then
						objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
					End If
				End If

			End If
		Next
	End Sub

	''' <summary>
	''' Makes a row the active row of its grid, scrolling it into view first; called from another
	''' thread it re-runs itself through Invoke on the grid's thread, where the caller waits, and
	''' returns, so the grid is only touched on its own thread.
	''' </summary>
	Public Sub UgActivate(ugRow As UltraGridRow)
		Dim ug As UltraGrid = CType(ugRow.Band.Layout.Grid, UltraGrid)

		If ug.InvokeRequired Then
			ug.Invoke(New MethodInvoker(Sub() UgActivate(ugRow)))
			Exit Sub
		End If

		ug.ActiveRowScrollRegion.ScrollRowIntoView(ugRow)
		ugRow.Activate()
	End Sub

	''' <summary>
	''' Exportiert die selektiernten Daten als Dateien
	''' </summary>
	''' <remarks></remarks>
	Private Sub ExportSelFilesToDirNc(ByRef lstSelFiles As List(Of String))
		' Exports the active record, with the list lstSelFiles handed on to the exchange object,
		' synchronously on the UI thread rather than as a task; the selection of grid rows plays
		' no part.
		Dim strMm As String
		Dim tspb As ToolStripProgressBar
		Dim ugRow As UltraGridRow
		Dim objDataExchange As ClsDataExchange

		' An active edit, an empty filtered view, no active row or an empty list end the method,
		' with a message only for the edit case; since these exits sit inside Try, Finally still
		' resets grid events, cursor and _InAction.
		Try
			'Datenexport
			If _dataEditToggle Then
				MyMsgBox.Show(Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbCrLf & "Aktion Abbrechen!"), MsgBoxStyle.Information,
					Rm.GetString("Msg_Info", "Information"))
				Exit Sub
			End If

			If UltraGrid1.Rows.FilteredInRowCount = 0 Then
				Exit Sub
			End If

			If UltraGrid1.ActiveRow Is Nothing Then
				Exit Sub
			End If

			If lstSelFiles.Count = 0 Then
				Exit Sub
			End If

			Me.UseWaitCursor = True

			objDataExchange = New ClsDataExchange
			objDataExchange.DbDcSrc = New BrariTro.BrariTroCls(CStr(StA.Item("DcCnn")))

			With objDataExchange
				.DbDcSrcInit()
				.intDatStructurMode = enumCamDatStructurMode.DirDatNc
			End With

			_InAction = True
			_bolIsEscape = False

			' The status bar progress has just two steps, one before the export call and one
			' after, so it shows 1 of 2 while the record is exported.
			tspb = CType(StatusStrip1.Items.Item("Progress"), ToolStripProgressBar)

			' Grid events are switched back on both after the export and in Finally, so an
			' exception does not leave the grid without events.
			UltraGrid1.EventManager.AllEventsEnabled = False
			tspb.Value = 0
			tspb.Minimum = 0
			tspb.Maximum = 2
			tspb.Visible = True
			StatusStrip1.Refresh()

			ugRow = UltraGrid1.ActiveRow

			tspb.Value += 1
			strMm = CStr(ugRow.Cells("Filename").Value)

			objDataExchange.ExportSelFilesToDirNc(strMm, lstSelFiles)

			If objDataExchange.bolDrSrcUpd Then
				DataRowRefresh(strMm)
			End If

			If objDataExchange.CancelAll Then
			End If

			tspb.Value += 1

			tspb.Visible = False
			UltraGrid1.EventManager.AllEventsEnabled = True

			' When the exchange reports errors, its own dialog shows them before it is disposed.
			If objDataExchange.HasErros Then
				objDataExchange.ShowDialog()
			End If

			objDataExchange.Dispose()
			objDataExchange = Nothing

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		Finally
			UltraGrid1.EventManager.AllEventsEnabled = True
			Me.UseWaitCursor = False
			_InAction = False
		End Try
	End Sub

#End Region

#Region "ExportToDb"

	''' <summary>
	''' Exports the selected records into another database chosen in the dialog, running the
	''' per-record work in ExportToDbAction as a task.
	''' </summary>
	Private Sub ExportToDb()
		Dim objDataExchange As ClsDataExchange

		Try
			'Datenexport
			If _dataEditToggle Then
				MyMsgBox.Show(Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbCrLf & "Aktion Abbrechen!"), MsgBoxStyle.Information,
					Rm.GetString("Msg_Info", "Information"))
				Exit Sub
			End If

			If UltraGrid1.Rows.FilteredInRowCount = 0 Then
				Exit Sub
			End If

			' With no selection the active row is selected in its place; the second check catches
			' the case where there was no active row either.
			If UltraGrid1.Selected.Rows.Count = 0 Then
				UGrid.SelectActiveRow(UltraGrid1)
			End If

			If UltraGrid1.Selected.Rows.Count = 0 Then
				Exit Sub
			End If

			' The dialog gets the number of selected rows and returns its choices in ObjExpDb,
			' which are copied into the exchange object before the dialog is disposed.
			Dim dlgDbExp As New dlgDataExchangeExp(enumExpCallMode.ToDb, UltraGrid1.Selected.Rows.Count)

			If (dlgDbExp.ShowDialog(Me) = DialogResult.Cancel) Then
				dlgDbExp.Dispose()
				Exit Sub
			End If

			objDataExchange = New ClsDataExchange

			With objDataExchange
				.bolNstRelDel = True

				.DbDcSrc = New BrariTro.BrariTroCls(CStr(StA.Item("DcCnn")))
				.DbDcSrcInit()

				' The destination connection is built from the dialog's DcXml and DcKey; if
				' CheckCnnTables(True) fails, dialog and exchange object are disposed and nothing
				' is exported.
				.DbDcDst = BrariTro.BrariTroGlobal.GetDc(dlgDbExp.ObjExpDb.DcXml, CStr(dlgDbExp.ObjExpDb.DcKey))

				.DbDcDstInit()

				If Not .DbDcDst.CheckCnnTables(True) Then
					dlgDbExp.Dispose()
					.Dispose()
					Exit Sub
				End If

				.intExpMode = dlgDbExp.ObjExpDb.ExpMode

				.intExpRowModeD = dlgDbExp.ObjExpDb.ExpRowModeD
				.intExpRowModeM = dlgDbExp.ObjExpDb.ExpRowModeM

				.intFileRenameMode = enumCamFileRenameMode.RenameIgnore
				.intFileRenameModeDat = enumCamFileRenameMode.RenameIgnore
				.intDatStructurMode = dlgDbExp.ObjExpDb.DatStructurMode

				.strSrcDataComment = dlgDbExp.ObjExpDb.ExpComment

				.strExpDsNcDataSchema = dlgDbExp.ObjExpDb.ExpDsNcDataSchema

				.intPrimaryKeyMode = dlgDbExp.ObjExpDb.PrimaryKeyMode
				.intDirDefaultMode = dlgDbExp.ObjExpDb.ExpDirDefaultMode
				' For an Access destination with DirDefF or DirDefM the files go to the folder of
				' the database file, e.g. a DataSourceFile D:\Db\X.mdb gives D:\Db; any other mode
				' or provider passes the literal text $(Temp).
				If (.intDirDefaultMode = enumExpDirDefaultMode.DirDefF) And
					(.DbDcDst.DataProviderType = enumDcPfType.Access) Then

					.strDstDir = IO.Path.GetDirectoryName(.DbDcDst.DataSourceFile)
				ElseIf (.intDirDefaultMode = enumExpDirDefaultMode.DirDefM) And
					(.DbDcDst.DataProviderType = enumDcPfType.Access) Then

					.strDstDir = IO.Path.GetDirectoryName(.DbDcDst.DataSourceFile)
				Else
					.strDstDir = "$(Temp)"
				End If

				' Each dialog option sets a pair of flags, the direct one and its Iterate partner;
				' when an option is off neither flag is touched, so both keep the values of a new
				' ClsDataExchange.
				If dlgDbExp.ObjExpDb.ExpFileOverwrite Then
					.OverWrite = True
					.OverWriteIterate = True
				End If
				If dlgDbExp.ObjExpDb.ExpErrorIgnore Then
					.ErrIgnore = True
					.ErrIterate = True
				End If
			End With

			dlgDbExp.Dispose()

			' Source and destination are compared by connection key ignoring case, and an export
			' into the same database is refused.
			If objDataExchange.DbDcSrc.DataCnnKey.ToLower = objDataExchange.DbDcDst.DataCnnKey.ToLower Then
				MyMsgBox.Show(Rm.GetString("Msg_DataExchangeToDbSourceEqualDestination", "Quelle = Ziel!"), MsgBoxStyle.Information)
				objDataExchange.Dispose()
				Exit Sub
			End If

			InAction = True
			_bolIsEscape = False

			Using New WaitCursor
				UltraGrid1.EventManager.AllEventsEnabled = False
				' With no binding list the DataView gets the filter Filename Is Null, otherwise
				' the binding list index goes to -1, keeping the grid off a current record while
				' the task changes or deletes rows.
				If (_bl Is Nothing) Then
					_dv.RowFilter = "Filename Is Null"
				Else
					_bl.Index = -1
				End If

				' Everything after Run reads the exchange results and disposes the exchange
				' object, so this code depends on Run returning only after the task has ended;
				' task errors arrive as text in ErrMsg rather than as exceptions.
				_objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, "ExportToDb")
				_objTask.TaskAdd(New Task(Sub() Call ExportToDbAction(_objTask, objDataExchange)))
				Call _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
				If _objTask.ErrMsg.Length > 0 Then
					MsgBox(_objTask.ErrMsg)
				End If
				_objTask = Nothing

				UltraGrid1.EventManager.AllEventsEnabled = True
			End Using

			If objDataExchange.HasErros Then
				objDataExchange.ShowDialog()
			End If

			' The record count is re-read only when the records were moved.
			If objDataExchange.intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then
				_intRecords = CInt(_objDs.Tables("NcData").Rows.Count)
			End If

			objDataExchange.Dispose()
			objDataExchange = Nothing

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		Finally
			UltraGrid1.EventManager.AllEventsEnabled = True
			InAction = False
		End Try
	End Sub

	''' <summary>
	''' Task body for the database export; it follows ExportFilesToDirNcAction but may delete grid
	''' rows, which is why it loops over a copy of the selection.
	''' </summary>
	Private Sub ExportToDbAction(objMyTask As MyTask, objDataExchange As ClsDataExchange)
		Dim id As Integer
		Dim gceArg As LorvotroProgressChangedEventArgs = Nothing
		Dim strMm As String

		id = System.Threading.Tasks.Task.CurrentId

		If (Not objMyTask Is Nothing) Then
			gceArg = objMyTask(id)
			gceArg.ProgressState = 27
			gceArg.ProgressText = "ExportToDb"
			gceArg.ProgressValue = 0
			gceArg.ProgressMax = UltraGrid1.Selected.Rows.Count
		End If
		' Deleting rows by hand in the grid is switched off while the task runs.
		UltraGrid1.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False

		UltraGrid1.Selected.Rows.Sort()

		' The upper bound is Count - 1, so the array holds exactly the selected rows, and with
		' none selected it is empty and the loop does nothing; ugRow.Delete below changes the
		' selection, which For Each over the live collection would not tolerate.
		Dim ugRows(UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow

		UltraGrid1.Selected.Rows.CopyTo(ugRows, 0)

		For Each ugRow As UltraGridRow In ugRows
			If ugRow.Selected Then
				strMm = CStr(ugRow.Cells("Filename").Value)
				If Not gceArg Is Nothing Then
					gceArg.ProgressText = strMm
					gceArg.ProgressValue += 1
				End If

				Call objDataExchange.ExportToDb(strMm, objMyTask, gceArg)
				If objDataExchange.bolDrSrcUpd Then
					Call DataRowRefresh(strMm)
				End If

				If objDataExchange.CancelAll Then
					Exit For
				End If

				' When the exchange reports that the source record is gone, the grid row is
				' deleted without a prompt and DataUpdateToDb writes that deletion back; because
				' CancelAll is tested first, a record on which the run is cancelled keeps its grid
				' row even if bolDrSrcDel is set.
				If objDataExchange.bolDrSrcDel Then
					ugRow.Delete(False)
					DataUpdateToDb()
				End If

				If Not objMyTask Is Nothing Then
					If objMyTask.Po.CancellationToken.IsCancellationRequested Then
						objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
					End If
				End If
			End If
		Next

	End Sub

#End Region

#Region "ExportToZip"

	''' <summary>
	''' Datensätze in Zip Datei exportieren
	''' </summary>
	''' <remarks></remarks>
	Private Sub ExportToZip()
		' Exports the selected records into a zip archive in the dialog's directory, with the same
		' steps as ExportToDb and the per-record work in ExportToZipAction as a task.
		Dim objDataExchange As ClsDataExchange

		Try
			'Datenexport
			If _dataEditToggle Then
				MyMsgBox.Show(Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbCrLf & "Aktion Abbrechen!"), MsgBoxStyle.Information,
					Rm.GetString("Msg_Info", "Information"))
				Exit Sub
			End If

			If UltraGrid1.Rows.FilteredInRowCount = 0 Then
				Exit Sub
			End If

			If UltraGrid1.Selected.Rows.Count = 0 Then
				UGrid.SelectActiveRow(UltraGrid1)
			End If

			If UltraGrid1.Selected.Rows.Count = 0 Then
				Exit Sub
			End If

			Dim dlgZipExp As New dlgDataExchangeExp(enumExpCallMode.ToZip, UltraGrid1.Selected.Rows.Count)

			If (dlgZipExp.ShowDialog(Me) = DialogResult.Cancel) Then
				dlgZipExp.Dispose()
				Exit Sub
			End If

			objDataExchange = New ClsDataExchange

			With objDataExchange
				.bolNstRelDel = True

				.DbDcSrc = New BrariTro.BrariTroCls(CStr(StA.Item("DcCnn")))
				.DbDcSrcInit()

				.strDstDir = dlgZipExp.ObjExpZip.ExpDir

				' Move moves data and files into the archive; every other choice copies
				' them.
				If dlgZipExp.ObjExpZip.ExpModeZip = enumExpModeZip.Move Then
					.intExpMode = enumExpMode.DataMoveFilesMove
				Else
					.intExpMode = enumExpMode.DataCopyFilesCopy
				End If

				' Unlike ExportToDb, row modes, rename modes and data structure are fixed here;
				' only directory, move or copy, comment and error handling come from the dialog.
				.intExpRowModeD = enumExpRowModeD.AddUpdate
				.intExpRowModeM = enumExpRowModeD.Add

				.intFileRenameMode = enumCamFileRenameMode.RenameIgnore
				.intFileRenameModeDat = enumCamFileRenameMode.RenameIgnore
				.intDatStructurMode = enumCamDatStructurMode.Nc
				.strSrcDataComment = dlgZipExp.ObjExpZip.ExpComment

				If dlgZipExp.ObjExpZip.ExpErrorIgnore Then
					.ErrIgnore = True
					.ErrIterate = True
				End If
			End With

			dlgZipExp.Dispose()

			InAction = True
			_bolIsEscape = False

			Using New WaitCursor
				UltraGrid1.EventManager.AllEventsEnabled = False
				If (_bl Is Nothing) Then
					_dv.RowFilter = "Filename Is Null"
				Else
					_bl.Index = -1
				End If

				_objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, "ExportToZip")
				_objTask.TaskAdd(New Task(Sub() Call ExportToZipAction(_objTask, objDataExchange)))
				Call _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
				If _objTask.ErrMsg.Length > 0 Then
					MsgBox(_objTask.ErrMsg)
				End If
				_objTask = Nothing

				UltraGrid1.EventManager.AllEventsEnabled = True
			End Using

			If objDataExchange.HasErros Then
				objDataExchange.ShowDialog()
			End If

			If objDataExchange.intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then
				_intRecords = CInt(_objDs.Tables("NcData").Rows.Count)
			End If

			objDataExchange.Dispose()
			objDataExchange = Nothing

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		Finally
			UltraGrid1.EventManager.AllEventsEnabled = True
			Me.UseWaitCursor = False
			InAction = False
		End Try
	End Sub

	''' <summary>
	''' Task body for the zip export, the same loop as ExportToDbAction with the archive name added
	''' to each call.
	''' </summary>
	Private Sub ExportToZipAction(objMyTask As MyTask, objDataExchange As ClsDataExchange)
		Dim id As Integer
		Dim gceArg As LorvotroProgressChangedEventArgs = Nothing
		Dim strMm As String

		id = System.Threading.Tasks.Task.CurrentId

		If (Not objMyTask Is Nothing) Then
			gceArg = objMyTask(id)
			gceArg.ProgressState = 27
			gceArg.ProgressText = "ExportToZip"
			gceArg.ProgressValue = 0
			gceArg.ProgressMax = UltraGrid1.Selected.Rows.Count
		End If

		' The archive name is a 17-digit time stamp down to milliseconds, taken once before the
		' loop, so every record of one run goes under the same archive name and a later run gets a
		' later stamp.
		Dim strZipFilename As String = Now.ToString("yyyyMMddHHmmssfff")

		UltraGrid1.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False

		UltraGrid1.Selected.Rows.Sort()

		Dim ugRows(UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow

		UltraGrid1.Selected.Rows.CopyTo(ugRows, 0)

		For Each ugRow As UltraGridRow In ugRows
			If ugRow.Selected Then
				strMm = CStr(ugRow.Cells("Filename").Value)
				If Not gceArg Is Nothing Then
					gceArg.ProgressText = strMm
					gceArg.ProgressValue += 1
				End If

				Call objDataExchange.ExportToZip(strMm, strZipFilename, objMyTask, gceArg)
				If objDataExchange.bolDrSrcUpd Then
					Call DataRowRefresh(strMm)
				End If

				If objDataExchange.CancelAll Then
					Exit For
				End If

				If objDataExchange.bolDrSrcDel Then
					ugRow.Delete(False)
					DataUpdateToDb()
				End If

				If Not objMyTask Is Nothing Then
					If objMyTask.Po.CancellationToken.IsCancellationRequested Then
						objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
					End If
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Datensätze aus Zip Datei importieren
	''' </summary>
	''' <remarks></remarks>
	Private Sub ImportFromZip(ByVal bolRecyclebin As Boolean)
		' Shows the zip import dialog with bolRecyclebin passed in; the owner is set for the
		' dialog's lifetime and cleared before disposing, and on any result but OK nothing is
		' reloaded.
		Dim dlgImpZip As dlgDataExchangeImpZip
		Dim diaRes As DialogResult

		Try
			dlgImpZip = New dlgDataExchangeImpZip(bolRecyclebin)
			dlgImpZip.Owner = Me

			diaRes = dlgImpZip.ShowDialog()

			' After a zip, database or file import the cached machine data is cleared before the rows
			' are reloaded: the records may name machines that came into the database since it was read.
			If (diaRes = DialogResult.OK) Then
				DsNcDataMachine = Nothing
				DataRowsRefresh()
			End If
			dlgImpZip.Owner = Nothing
			dlgImpZip.Dispose()

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		End Try
	End Sub

	''' <summary>
	''' Same flow as ImportFromZip for importing files; the form is also passed into the dialog's
	''' constructor.
	''' </summary>
	Private Sub ImportFiles()
		Dim dlgImpFiles As dlgDataExchangeImpFiles
		Dim diaRes As DialogResult

		Try
			dlgImpFiles = New dlgDataExchangeImpFiles(Me)
			dlgImpFiles.Owner = Me

			diaRes = dlgImpFiles.ShowDialog()

			If (diaRes = DialogResult.OK) Then
				DsNcDataMachine = Nothing
				DataRowsRefresh()
			End If

			dlgImpFiles.Owner = Nothing
			dlgImpFiles.Dispose()

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		End Try
	End Sub

	''' <summary>
	''' Öffnet Datenbank
	''' </summary>
	''' <remarks></remarks>
	Private Sub ImportFromDb()
		' Same flow for importing from another database; any exception is shown with its full
		' text.
		Dim dlgImpDb As dlgDataExchangeImpDb
		Dim diaRes As DialogResult

		Try
			dlgImpDb = New dlgDataExchangeImpDb()
			dlgImpDb.Owner = Me

			diaRes = dlgImpDb.ShowDialog()

			If (diaRes = DialogResult.OK) Then
				DsNcDataMachine = Nothing
				DataRowsRefresh()
			End If

			dlgImpDb.Owner = Nothing
			dlgImpDb.Dispose()

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		End Try
	End Sub

#End Region

#Region "DeleteFromDb"

	''' <summary>
	''' Löscht Datensatz aus NcData
	''' </summary>
	''' <remarks></remarks>
	Private Sub DeleteFromDb()
		' Removes the selected records by moving data and files out of the database into the
		' configured recycle bin directory or, when none is set, into the system temp path, which
		' the user is told is a permanent delete.
		Dim objDataExchange As ClsDataExchange
		Dim strMsg As String
		Dim RecycleBinDir As String

		Try
			If _dataEditToggle Then
				MyMsgBox.Show(Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbCrLf & "Aktion Abbrechen!"), MsgBoxStyle.Information,
					Rm.GetString("Msg_Info", "Information"))
				Exit Sub
			End If

			' The RecycleBinDir setting, empty when missing, goes through RecycleBinDirInitialize;
			' an empty result selects the permanent-delete wording and the temp path below.
			RecycleBinDir = EvteVik.EvteVik.RecycleBinDirInitialize(CStr(StA.Item("RecycleBinDir", "")))

			If UltraGrid1.Rows.FilteredInRowCount = 0 Then
				Exit Sub
			End If

			If UltraGrid1.Selected.Rows.Count = 0 Then
				UGrid.SelectActiveRow(UltraGrid1)
			End If

			If UltraGrid1.Selected.Rows.Count = 0 Then
				Exit Sub
			End If

			' The wait cursor is set before the question; answering No exits inside Try, and
			' Finally resets it.
			Me.UseWaitCursor = True

			strMsg = Nothing

			' Four messages cover singular or plural and permanent or recycle bin; {0} gets the
			' selected row count and {1} the directory, e.g. 3 rows with a recycle bin give the
			' plural recycle bin text.
			If RecycleBinDir.Length = 0 Then
				If UltraGrid1.Selected.Rows.Count = 1 Then
					strMsg = Rm.GetString("Msg_DataRowDelete", "Wollen Sie {0} Datensatz mit den dazugehörigen Dateien unwiederruflich löschen?", UltraGrid1.Selected.Rows.Count)
				Else
					strMsg = Rm.GetString("Msg_DataRowsDelete", "Wollen Sie {0} Datensätze mit den dazugehörigen Dateien unwiederruflich löschen?", UltraGrid1.Selected.Rows.Count)
				End If
			Else
				If UltraGrid1.Selected.Rows.Count = 1 Then
					strMsg = Rm.GetString("Msg_DataRowDeleteZip", "Wollen Sie {0} Datensatz mit den dazugehörigen Dateien in das Papierkorbverzeichnis: '{1}' schieben?", UltraGrid1.Selected.Rows.Count, RecycleBinDir)
				Else
					strMsg = Rm.GetString("Msg_DataRowsDeleteZip", "Wollen Sie {0} Datensätze mit den dazugehörigen Dateien in das Papierkorbverzeichnis: '{1}' schieben?", UltraGrid1.Selected.Rows.Count, RecycleBinDir)
				End If
			End If
			If MyMsgBox.Show(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
							 Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then
				Exit Sub
			End If

			objDataExchange = New ClsDataExchange

			With objDataExchange
				.bolNstRelDel = True
				.DbDcSrc = New BrariTro.BrariTroCls(CStr(StA.Item("DcCnn")))
				.DbDcSrcInit()

				If RecycleBinDir.Length = 0 Then
					.strDstDir = IO.Path.GetTempPath
				Else
					.strDstDir = RecycleBinDir
				End If

				'Recyclebin
				.intExpMode = enumExpMode.DataMoveFilesMove
				' Apart from destination and comment, these are the fixed settings ExportToZip
				' uses when Move is chosen.
				.intExpRowModeD = enumExpRowModeD.AddUpdate
				.intExpRowModeM = enumExpRowModeD.Add
				.intFileRenameMode = enumCamFileRenameMode.RenameIgnore
				.intFileRenameModeDat = enumCamFileRenameMode.RenameIgnore

				.intDatStructurMode = enumCamDatStructurMode.Nc
				.strSrcDataComment = ""
			End With

			InAction = True
			_bolIsEscape = False

			Using New WaitCursor
				UltraGrid1.EventManager.AllEventsEnabled = False
				If (_bl Is Nothing) Then
					_dv.RowFilter = "Filename Is Null"
				Else
					_bl.Index = -1
				End If

				' The task runs the same way as the export tasks, so its errors come back as text
				' in ErrMsg.
				_objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, "DeleteFromDb")
				' DeleteFromDbAction reads the selected rows of the grid from inside the task.
				_objTask.TaskAdd(New Task(Sub() Call DeleteFromDbAction(_objTask, objDataExchange)))
				Call _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
				If _objTask.ErrMsg.Length > 0 Then
					MsgBox(_objTask.ErrMsg)
				End If
				_objTask = Nothing

				UltraGrid1.EventManager.AllEventsEnabled = True
			End Using

			If objDataExchange.HasErros Then
				objDataExchange.ShowDialog()
			End If

			' The mode is always DataMoveFilesMove here, so the count is always re-read.
			If objDataExchange.intExpMode = IClsDataExchange.enumExpMode.DataMoveFilesMove Then
				_intRecords = CInt(_objDs.Tables("NcData").Rows.Count)
			End If

			objDataExchange.Dispose()
			objDataExchange = Nothing

		Catch ex As Exception
			MsgBox(ex.ToString, vbCritical)
		Finally
			UltraGrid1.EventManager.AllEventsEnabled = True
			Me.UseWaitCursor = False
			InAction = False
		End Try
	End Sub

#End Region

#End Region

End Class
