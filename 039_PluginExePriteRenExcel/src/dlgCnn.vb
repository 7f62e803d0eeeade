' Shows one SQL Server table in an Infragistics UltraGrid, choosing the source by the mode passed
' to the constructor, and for the emb5 mode also writes grid edits back to the database. The
' constructor stores the connection values; Load sets the title, icon, button images and the saved
' window size; Shown fills _dt and binds it with a grid layout restored from a per-catalog XML
' file; FormClosing saves size and layout again. For emb5, DataLoadEmb5 keeps its data adapter in
' _da, and the OK and Save buttons go through DataSaveEmb5 and DataUpdateToDb, which reuse that
' adapter inside a transaction. The other modes are read-only and get their tables from clsGlobal
' helpers.
Imports System.ComponentModel
Imports MelneNor
Imports BrariTro
Imports EvteVik
Imports MelneNorResources
Imports MelneNorSettings
Imports Infragistics.Win.UltraWinGrid
Imports SettingsIface

''' <summary>
''' Daten Grid
''' </summary>
Public Class dlgCnn
	''' <summary>
	''' SQL-Server Datenquelle
	''' </summary>
	Public Enum enumDataSource As Integer
		''' <summary>
		''' Only emb5 reads T_LIEFERER itself, makes the grid editable and shows the Save button;
		''' the other members only pick a clsGlobal loader, a title and an icon.
		''' </summary>
		emb5
		''' <summary>
		''' SQL Server: Caq
		''' </summary>
		caq
		''' <summary>
		''' SQL Server: DAS
		''' </summary>
		das
		''' <summary>
		''' SQL Server: ORD
		''' </summary>
		ord
	End Enum

	''' <summary>
	''' Connection values set once by the constructor; Load, Shown and both database methods all
	''' read them, and the catalog also names the layout file.
	''' </summary>
	Private _CnnDataSourceMode As enumDataSource
	Private _CnnDataSource As String
	Private _CnnInitialCatalog As String
	Private _CnnUserId As String
	Private _CnnPassword As String
	Private _CnnColumnsAppend As String

	''' <summary>
	''' _dt is the table bound to the grid; _da is set only by DataLoadEmb5 and is reused by
	''' DataUpdateToDb, so a save needs a successful emb5 load first.
	''' </summary>
	Private _dt As DataTable
	Private _da As SqlClient.SqlDataAdapter = Nothing

	''' <summary>
	''' Konstruktor.
	''' </summary>
	''' <param name="cnnDataSourceMode"></param>
	''' <param name="cnnDataSource"></param>
	''' <param name="cnnInitialCatalog"></param>
	''' <param name="cnnUserId"></param>
	''' <param name="cnnPassword"></param>
	''' <param name="cnnColumnsAppend"></param>
	Public Sub New(ByVal cnnDataSourceMode As enumDataSource, ByVal cnnDataSource As String, ByVal cnnInitialCatalog As String,
				   ByVal cnnUserId As String, ByVal cnnPassword As String, ByVal cnnColumnsAppend As String)

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		_CnnDataSourceMode = cnnDataSourceMode
		_CnnDataSource = cnnDataSource
		_CnnInitialCatalog = cnnInitialCatalog
		_CnnUserId = cnnUserId
		_CnnPassword = cnnPassword
		_CnnColumnsAppend = cnnColumnsAppend
	End Sub

	''' <summary>
	''' Click OK
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
		' Only emb5 checks for unsaved edits; any other mode closes with OK at once.
		Try
			If _CnnDataSourceMode = enumDataSource.emb5 Then
				Dim ret As Integer = DataSaveEmb5()
				' DataSaveEmb5 returns 0 both when nothing changed and when the user cancels, and
				' -1 on error, so in these cases the dialog stays open; 1 (saved) and 2 (edits
				' discarded) let it close.
				If ret < 1 Then
					Return
				End If
			End If
			Me.DialogResult = DialogResult.OK
			Me.Close()
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
		End Try
	End Sub

	''' <summary>
	''' Click Abbrechen
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
		Try
			Me.DialogResult = DialogResult.Cancel
			Me.Close()
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
		End Try
	End Sub

	''' <summary>
	''' Close
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub dlgCnn_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		' Runs on every close path, including Cancel, so size and grid layout are stored even when
		' nothing is saved.
		Try
			'
			MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
			'
			' UltraGrid1: Layout
			' ==================
			'
			Dim layoutFileName As String = String.Empty
			' Built the same way as in dlgCnn_Shown, giving one layout file per catalog, for
			' example {assembly}_{form}_{grid}_{catalog}.xml; both expressions must stay identical
			' or the saved layout is never found again.
			layoutFileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{EvteVik.EvteVik.AsmName()}_{Me.Name}_{UltraGrid1.Name}_{_CnnInitialCatalog}.xml")
			clsGlobal.UltraGridLayoutSave(UltraGrid1, layoutFileName)
			'
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical)
		End Try
	End Sub

	''' <summary>
	''' Load
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub dlgCnn_Load(sender As Object, e As EventArgs) Handles Me.Load
		' The Save button is hidden first and shown again only in the emb5 branch; an unknown mode
		' gets only the fallback icon and keeps the designer title.
		Try
			'
			Button_Save.Visible = False
			'
			If _CnnDataSourceMode = enumDataSource.emb5 Then
				Me.Text = $"SQL-Server: {_CnnDataSource} | Datenbank: {_CnnInitialCatalog} | Tabelle: {"T_LIEFERER"}"
				Me.Icon = clsGlobal.Rm.GetIcon("Image_Cnn")
				Button_Save.Visible = True
			ElseIf _CnnDataSourceMode = enumDataSource.caq Then
				Me.Text = $"SQL-Server: {_CnnDataSource} | Datenbank: {_CnnInitialCatalog} | Tabelle: {"MACHINE, DATA"}"
				Me.Icon = clsGlobal.Rm.GetIcon("Image_Caq")
			ElseIf _CnnDataSourceMode = enumDataSource.das Then
				Me.Text = $"SQL-Server: {_CnnDataSource} | Datenbank: {_CnnInitialCatalog} | Tabelle: {"T_SapGarage"}"
				Me.Icon = clsGlobal.Rm.GetIcon("Image_Das")
			ElseIf _CnnDataSourceMode = enumDataSource.ord Then
				Me.Text = $"SQL-Server: {_CnnDataSource} | Datenbank: {_CnnInitialCatalog} | Tabelle: {"NcData"}"
				Me.Icon = clsGlobal.Rm.GetIcon("Image_Ord")
			Else
				Me.Icon = clsGlobal.Rm.GetIcon("CamExcel")
			End If
			'
			OK_Button.Text = String.Empty
			Cancel_Button.Text = String.Empty
			OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
			Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
			'
			Button_Save.Text = String.Empty
			Button_Save.Image = clsGlobal.Rm.GetImage("Button_Save", clsGlobal.Size16)
			'
			MyForm.LayoutLoadSize(Me, clsGlobal.StU)
			MyForm.CursorPosition(Me)
			'
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
		End Try
	End Sub

	''' <summary>
	''' Shown
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub dlgCnn_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		Try
			'
			' - DataTable füllen
			'
			If _CnnDataSourceMode = enumDataSource.emb5 Then
				' Unlike the other modes, the emb5 load also creates _da, which the save path
				' later needs.
				DataLoadEmb5()
			ElseIf _CnnDataSourceMode = enumDataSource.caq Then
				_dt = clsGlobal.GetDataTableCaq(_CnnDataSource, _CnnInitialCatalog, _CnnUserId, _CnnPassword,
												_CnnColumnsAppend, Nothing)
			ElseIf _CnnDataSourceMode = enumDataSource.das Then
				_dt = clsGlobal.GetDataTableDas(_CnnDataSource, _CnnInitialCatalog, _CnnUserId, _CnnPassword)
			ElseIf _CnnDataSourceMode = enumDataSource.ord Then
				_dt = clsGlobal.GetDataTableOrd(_CnnDataSource, _CnnInitialCatalog, _CnnUserId, _CnnPassword)
			End If
			'
			' UltraGrid1: DataTable und Layout
			' ================================
			'
			Dim layoutFileName As String = String.Empty
			layoutFileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{EvteVik.EvteVik.AsmName()}_{Me.Name}_{UltraGrid1.Name}_{_CnnInitialCatalog}.xml")
			' The layout is applied after _dt is filled, so it binds whatever table the chosen
			' mode produced.
			clsGlobal.UltraGridLayoutLoad(UltraGrid1, _dt, layoutFileName)
			'
			If _CnnDataSourceMode = enumDataSource.emb5 Then
				'
				With UltraGrid1
					.DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
					.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
					.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
					' Primary key columns are locked so edited rows still match their database
					' rows on update; if the filled table has no primary key, the loop does
					' nothing.
					For Each column As DataColumn In _dt.PrimaryKey
						.DisplayLayout.Bands(0).Columns(column.ColumnName).CellActivation = Activation.NoEdit
					Next
				End With
				'
			End If
			'
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical Or vbSystemModal, My.Application.Info.AssemblyName)
		End Try
	End Sub

	Private Sub DataLoadEmb5()
		Dim conn As Data.Common.DbConnection = Nothing
		' _dt is replaced before connecting, so after a failure the grid binds an empty table and
		' the error is shown without being rethrown.
		Try
			'
			_dt = New DataTable
			'
			' SqlConnection und SqlCommand
			' ============================
			'
			conn = clsGlobal.GetDbConnection(_CnnDataSource, _CnnInitialCatalog, _CnnUserId, _CnnPassword)
			If conn.State = ConnectionState.Closed Then conn.Open()
			Dim sql As String = Nothing
			Dim dbcmd As System.Data.Common.DbCommand = Nothing
			sql = "select * from T_LIEFERER"
			dbcmd = conn.CreateCommand
			dbcmd.CommandText = sql
			' The cast requires the connection from GetDbConnection to be a SqlConnection;
			' otherwise an exception is shown and _da stays unset.
			_da = clsGlobal.GetDbDataAdapter(CType(dbcmd, SqlClient.SqlCommand))
			'
			' SqlDataAdapter: DataTable füllen
			' ================================
			'
			_da.Fill(_dt)
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical)
		Finally
			' The connection is closed right after the fill; DataUpdateToDb opens its own.
			If conn IsNot Nothing AndAlso conn.State = ConnectionState.Open Then conn.Close()
		End Try
	End Sub

	''' <summary>
	''' Returns 1 for non-emb5 modes, 0 when there are no pending changes or the user cancels, the
	''' DataUpdateToDb result on Yes, 2 after discarding edits on No, and -1 on error.
	''' </summary>
	Private Function DataSaveEmb5() As Integer
		Try
			'
			If _CnnDataSourceMode <> enumDataSource.emb5 Then
				'
				Return 1
				'
			Else
				'
				With UltraGrid1
					' Commits the row being edited and pushes pending cell edits into _dt, so
					' GetChanges sees them.
					.PerformAction(UltraGridAction.CommitRow)
					.UpdateData()
				End With
				If _dt.GetChanges() Is Nothing Then Return 0
				'
				Dim result As MsgBoxResult = MsgBox("Änderungen speichern?", vbOKCancel Or vbQuestion Or vbAbortRetryIgnore)
				If result = vbYes Then
					Return DataUpdateToDb()
				ElseIf result = vbNo Then
					_dt.RejectChanges()
					Return 2
				Else
					Return 0
				End If
				'
			End If
			'
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical)
			Return -1
		End Try
	End Function

	Private Function DataUpdateToDb() As Integer
		Dim conn As Data.Common.DbConnection = Nothing
		Try
			'
			' -1=ex
			'  0=do nothing
			'  1=commit
			'  2=rollback
			'
			Dim ret As Integer = 0
			'
			' SqlDataAdapter: Alle ausstehenden Änderungen übergeben
			' ======================================================
			'
			Dim dt As DataTable = Nothing
			' GetChanges returns only the added, modified and deleted rows, or Nothing when there
			' are none.
			dt = _dt.GetChanges()
			If dt Is Nothing Then
				Return 1
			ElseIf dt.HasErrors Then
				Return -1
			End If
			'
			' SqlConnection und SqlTransaction
			' ================================
			'
			conn = clsGlobal.GetDbConnection(_CnnDataSource, _CnnInitialCatalog, _CnnUserId, _CnnPassword)
			If conn.State = ConnectionState.Closed Then conn.Open()
			With _da
				' The adapter's commands still point at the connection closed after loading, so
				' all three are pointed at the new connection.
				.InsertCommand.Connection = conn
				.UpdateCommand.Connection = conn
				.DeleteCommand.Connection = conn
			End With
			Dim tran As SqlClient.SqlTransaction = conn.BeginTransaction
			Try
				With _da
					.InsertCommand.Transaction = tran
					.UpdateCommand.Transaction = tran
					.DeleteCommand.Transaction = tran
				End With
				' Update works on the change copy, so it does not clear the pending state of _dt
				' itself.
				_da.Update(dt)
				tran.Commit()
				' Without this, the next GetChanges would return the same rows again and a later
				' save would send them a second time.
				_dt.AcceptChanges()
				ret = 1
			Catch ex As Exception
				' A failed save rolls back and keeps all edits in _dt so the save can be retried. The rethrow lets the
				' outer handler show the error and return -1, so the 2 set here is never returned.
				tran.Rollback()
				ret = 2
				Throw 'Throw ohne Parameter zum Erhalt der kompletten Fehlerdetails!
			Finally
				tran.Dispose()
			End Try
			'
			Return ret
			'
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical)
			Return -1
		Finally
			If conn IsNot Nothing AndAlso conn.State = ConnectionState.Open Then conn.Close()
		End Try
	End Function

	''' <summary>
	''' Click Save
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub Button_Save_Click(sender As Object, e As EventArgs) Handles Button_Save.Click
		Try
			' The result is ignored here, so the dialog stays open after saving, after discarding
			' on No, or after an error.
			If _CnnDataSourceMode = enumDataSource.emb5 Then
				DataSaveEmb5()
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, vbOKOnly Or vbCritical)
		End Try
	End Sub

End Class
