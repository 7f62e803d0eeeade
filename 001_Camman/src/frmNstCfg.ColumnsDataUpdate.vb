' Sets up the nesting-configuration grid and saves its edits back to the database.
' UltraGridColInit sets band headers, column captions, multiline, sorting and input masks from the
' LayCol layout table, then decides which columns of bands 0, 1 and 2 are hidden, editable or only
' selectable. DataLoadUgDropDownCellMachine gives the CfgMachine column its list of machines from
' the Machine table. DataSave pushes pending grid edits into _objDs and calls DataUpdate, which
' writes the NestCfg, NestCfgOrd and NestCfgSheet tables in that order through their data
' adapters. Each of the three tables gets its own connection and transaction.
Imports System.ComponentModel
Imports System.Data.Common

Imports HwndSrcLib = MelneNor.HwndSrcLib

Partial Public Class frmNstCfg
	Inherits System.Windows.Forms.Form
	Implements PluginIface.IFrmData 'Um mit NC und Vorschau am Ende allgemein umgehen zu können

#Region "Declarations lokal"

#End Region 'Declarations lokal

#Region "UltraGrid"
#End Region 'UltraGrid

#Region "UltraGrid Col"
	''' <summary>
	''' Needs at least three bands in the grid, because the activation loops address Bands(0) to
	''' Bands(2) directly; with fewer bands, the exception is shown in a message box and the
	''' remaining columns stay unconfigured.
	''' </summary>
	Private Sub UltraGridColInit()
		Try
			'Hauptauftrag Caption
			Dim strBase As String = clsGlobal.Rm.GetString("enumCamDataType_Ord", "Auftrag")
			' Captions are written into the DataColumn of the band's child table in _objDs, not
			' just into the grid column.
			With UltraGrid1
				'Caption für alle Dataed
				For Each oBnd As Infragistics.Win.UltraWinGrid.UltraGridBand _
					In .DisplayLayout.Bands
					' Band 0 keeps its default header; each child band gets a visible,
					' left-aligned header from the resource key "Camman_" & band key & "_Caption",
					' with the band key as fallback text.
					If oBnd.Index > 0 Then
						'nicht für tbl Cfg selbst
						If oBnd.Key.ToLower = "NestCfg" Then Continue For
						oBnd.HeaderVisible = True
						oBnd.Header.Caption = clsGlobal.Rm.GetString("Camman_" & oBnd.Key & "_Caption", oBnd.Key)
						oBnd.Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
					End If
				Next 'oBnd As Infragistics.Win.UltraWinGrid.UltraGridBand 
				'Datatfields from Resource
				For Each row As DataRow _
				In clsGlobal.DsLayCols.Tables("LayCol").Rows
					' Each LayCol row is matched against every band, so one layout entry
					' configures a column of that key in any band where it exists.
					For Each oBnd As Infragistics.Win.UltraWinGrid.UltraGridBand _
					In .DisplayLayout.Bands
						If oBnd.Columns.Exists(row.Item("Key")) Then
							Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn = oBnd.Columns.Item(row.Item("Key"))
							With col
								'Ds Caption
								_objDs.Relations.Item(oBnd.Key).ChildTable.Columns(.Key).Caption = row.Item("Caption")
								' Non-string columns are forced to a single line with the default
								' sort, whatever MultiLine and SortAlphaNumeric say.
								If Not .DataType Is GetType(String) Then
									.CellMultiLine = Infragistics.Win.DefaultableBoolean.False
									.SortComparer = Nothing
								Else
									' MultiLine is stored as a number and cast through Short to
									' DefaultableBoolean.
									.CellMultiLine = CType(CShort(row.Item("MultiLine")), Infragistics.Win.DefaultableBoolean)
									'Sortierung
									If CBool(row.Item("SortAlphaNumeric")) Then
										.SortComparer = New MelneNor.UGridSortComparerAlphaNumeric
									Else
										.SortComparer = Nothing
									End If
								End If
								' Applies the input mask for this layout row after multiline and
								' sorting are set.
								MelneNor.UGrid.SetColMaskInput(row, col)
							End With
						End If

						'XO - Caption
						If oBnd.Key = "FK_NestCfgOrd_NestCfg" Then
							' The order band also carries copies of layout columns with an "XO"
							' prefix. Their caption gets the order label as a prefix: a layout
							' caption "Material" becomes e.g. "Auftrag.Material".
							If oBnd.Columns.Exists("XO" & row.Item("Key")) Then
								Dim colXo As Infragistics.Win.UltraWinGrid.UltraGridColumn = oBnd.Columns.Item("XO" & row.Item("Key"))
								With colXo
									'Ds Caption
									_objDs.Relations.Item(oBnd.Key).ChildTable.Columns(.Key).Caption = strBase & "." & row.Item("Caption")
									If Not .DataType Is GetType(String) Then
										.CellMultiLine = Infragistics.Win.DefaultableBoolean.False
										.SortComparer = Nothing
									Else
										.CellMultiLine = CType(CShort(row.Item("MultiLine")), Infragistics.Win.DefaultableBoolean)
										'Sortierung
										If CBool(row.Item("SortAlphaNumeric")) Then
											.SortComparer = New MelneNor.UGridSortComparerAlphaNumeric
										Else
											.SortComparer = Nothing
										End If
									End If
									MelneNor.UGrid.SetColMaskInput(row, colXo)
								End With
							End If
						End If
					Next 'oBnd As Infragistics.Win.UltraWinGrid.UltraGridBand 
				Next 'row As DataRow

				'activation gem dataset
				'Cfg
				For Each oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In _
						.DisplayLayout.Bands(0).Columns
					Select oCol.Key
						' Workstation and user id columns are hidden and disabled in every band;
						' the grid only shows them internally.
						Case "CfgWsId", "CfgUserId"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
							oCol.Hidden = True
						Case "CfgFilename"
							' Only filename, machine, offset and part distance may be edited on
							' the config band; everything else can be selected but not changed.
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit

						Case "CfgMachine"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
							' DropDownValidate limits input to the entries of the ValueList filled
							' by DataLoadUgDropDownCellMachine.
							oCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate

						Case "CfgMaterial", "CfgMaterialThickness"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly

						Case "CfgOffset", "CfgPartdistance"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
							oCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Edit

						Case Else
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
					End Select
				Next 'oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn 

				'Ord
				For Each oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In _
						.DisplayLayout.Bands(1).Columns
					Select oCol.Key
						Case "CfgOrdWsId", "CfgOrdUserId"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
							oCol.Hidden = True
						' On the order band only priority and program count are editable; file,
						' type, material and count values can be selected but not changed.
						Case "CfgOrdFilename", "CfgOrdPrtFilename", "CfgOrdAsmFilename", "CfgOrdDataType", "CfgOrdPrtMaterial",
								"CfgOrdPrtCount"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly

						Case "CfgOrdPrtPriority", "CfgOrdPrtPrgCount"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
							oCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Edit

						Case Else
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
					End Select
				Next 'oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn 

				'Sheet
				For Each oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In _
						.DisplayLayout.Bands(2).Columns
					Select oCol.Key
						Case "CfgSheetWsId", "CfgSheetUserId"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
							oCol.Hidden = True
						Case "CfgSheetFilename", "CfgSheetMaterial", "CfgSheetMaterialThickness", "CfgSheetWidth",
								"CfgSheetHeight"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
						' On the sheet band only the sheet count is editable.
						Case "CfgSheetCount"
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
							oCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Edit
						Case Else
							oCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
					End Select
				Next 'oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn 

			End With 'UltraGrid1
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub
#End Region 'UltraGrid Col

#Region "UltraGrid DropDowns"
	'Dropdowns machine
	Private Sub DataLoadUgDropDownCellMachine()
		Try
			' Builds a working table with a single Machine column as primary key, so rows with
			' equal machine values merge into one entry.
			Dim dt As New DataTable("Machine")  'Work 
			With dt
				.Columns.Add("Machine")
				Dim pk(0) As DataColumn
				For i As Integer = 0 To pk.Length - 1
					pk(i) = .Columns(i)
				Next
				.PrimaryKey = pk
			End With 'dt
			' MissingSchemaAction.Ignore drops every other column of the Machine table, so only
			' the machine names reach the dropdown.
			dt.Merge(_objDs.Tables("Machine"), False, MissingSchemaAction.Ignore)
			' Marks the merged rows unchanged, so the dropdown source has no pending changes.
			dt.AcceptChanges()

			Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn = _
					UltraGrid1.DisplayLayout.Bands(0).Columns("CfgMachine")
			Dim dd As Infragistics.Win.UltraWinGrid.UltraDropDown = Nothing
			' An existing ValueList on the column is reused and re-bound, which assumes it is an
			' UltraDropDown; otherwise a new borderless dropdown is created.
			If IsNothing(col.ValueList) Then
				dd = New Infragistics.Win.UltraWinGrid.UltraDropDown
				dd.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
				dd.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
			Else
				dd = CType(col.ValueList, Infragistics.Win.UltraWinGrid.UltraDropDown)
			End If
			dd.Name = col.Key
			dd.DataSource = dt
			dd.ValueMember = "Machine"
			' Value and display are the same column, so the cell stores the machine name it shows.
			dd.DisplayMember = "Machine"

			dd.DisplayLayout.Bands(0).ColHeadersVisible = False
			dd.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
			col.ValueList = dd

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub
#End Region 'UltraGrid DropDowns

#Region "Update"
	Private Sub DataSave()
		Try
			' Commits the cell being edited into _objDs first; without this, HasChanges would miss
			' the last edit.
			UltraGrid1.UpdateData()
			If _objDs Is Nothing Then Exit Sub
			If Not _objDs.HasChanges Then Return
			UseWaitCursor = True
			DataUpdate()
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		Finally
			' Runs on every path, including the early exits, so the wait cursor never stays on.
			UseWaitCursor = False
		End Try
	End Sub

	''' <summary>
	''' Returns 0 when nothing changed (or NestCfg is missing), 1 after at least one table was
	''' saved, and -1 when any save failed. The inner handlers rethrow, so the outer handler turns
	''' every failure into -1.
	''' </summary>
	Public Function DataUpdate() As Integer Implements PluginIface.IFrmData.DataUpdate, PluginIface.IFrmData.DataUpdateToDb
		Try
			DataUpdate = 0
			If Not _objDs.HasChanges Then Return DataUpdate
			If _objDs.Tables("NestCfg") Is Nothing Then Return DataUpdate
			' The GoTo labels skip a table without changes; tables are always written in the order
			' NestCfg, NestCfgOrd, NestCfgSheet.
			If _objDs.Tables("NestCfg").GetChanges Is Nothing Then GoTo OrdUpdate

			Dim cnn As DbConnection = _dbDc.Pf.CreateConnection
			cnn.ConnectionString = _dbDc.CnnStr

			If cnn.State = ConnectionState.Closed Then cnn.Open()
			With _objDaNstCfg
				.InsertCommand.Connection = cnn
				.UpdateCommand.Connection = cnn
				.DeleteCommand.Connection = cnn
			End With 'objda
			Dim trn As DbTransaction
			trn = cnn.BeginTransaction
			Try
				With _objDaNstCfg
					.DeleteCommand.Transaction = trn
					.InsertCommand.Transaction = trn
					.UpdateCommand.Transaction = trn
				End With 'objda
				'Je nach DB und Files 
				_objDaNstCfg.Update(_objDs.Tables("NestCfg").GetChanges)
				trn.Commit()
				'nach erfolg muss geaccepted werden!
				_objDs.Tables("NestCfg").AcceptChanges()
				DataUpdate = 1
			Catch ex As Exception
				' A failure rolls back this table only and discards the user's unsaved edits on
				' it; tables committed before stay in the database.
				trn.Rollback()
				_objDs.Tables("NestCfg").RejectChanges()
				DataUpdate = 2
				' Closes the connection before rethrowing, because the Close after the block is
				' then skipped.
				cnn.Close()
				Throw
			End Try
			If cnn.State = ConnectionState.Open Then cnn.Close()

OrdUpdate:
			If _objDs.Tables("NestCfgOrd").GetChanges Is Nothing Then GoTo SheetUpdate
			cnn = _dbDc.Pf.CreateConnection
			cnn.ConnectionString = _dbDc.CnnStr

			If cnn.State = ConnectionState.Closed Then cnn.Open()
			With _objDaNstCfgOrd
				.InsertCommand.Connection = cnn
				.UpdateCommand.Connection = cnn
				.DeleteCommand.Connection = cnn
			End With 'objda
			trn = cnn.BeginTransaction
			Try
				With _objDaNstCfgOrd
					.DeleteCommand.Transaction = trn
					.InsertCommand.Transaction = trn
					.UpdateCommand.Transaction = trn
				End With 'objda
				'Je nach DB und Files 
				_objDaNstCfgOrd.Update(_objDs.Tables("NestCfgOrd").GetChanges)
				trn.Commit()
				'nach erfolg muss geaccepted werden!
				_objDs.Tables("NestCfgOrd").AcceptChanges()
				DataUpdate = 1
			Catch ex As Exception
				trn.Rollback()
				_objDs.Tables("NestCfgOrd").RejectChanges()
				DataUpdate = 2
				cnn.Close()
				Throw
			End Try
			If cnn.State = ConnectionState.Open Then cnn.Close()

SheetUpdate:
			If _objDs.Tables("NestCfgSheet").GetChanges Is Nothing Then GoTo Ready
			cnn = _dbDc.Pf.CreateConnection
			cnn.ConnectionString = _dbDc.CnnStr

			If cnn.State = ConnectionState.Closed Then cnn.Open()
			With _objDaNstCfgSht
				.InsertCommand.Connection = cnn
				.UpdateCommand.Connection = cnn
				.DeleteCommand.Connection = cnn
			End With 'objda
			trn = cnn.BeginTransaction
			Try
				With _objDaNstCfgSht
					.DeleteCommand.Transaction = trn
					.InsertCommand.Transaction = trn
					.UpdateCommand.Transaction = trn
				End With 'objda
				'Je nach DB und Files 
				_objDaNstCfgSht.Update(_objDs.Tables("NestCfgSheet").GetChanges)
				trn.Commit()
				'nach erfolg muss geaccepted werden!
				_objDs.Tables("NestCfgSheet").AcceptChanges()
				DataUpdate = 1
			Catch ex As Exception
				trn.Rollback()
				_objDs.Tables("NestCfgSheet").RejectChanges()
				DataUpdate = 2
				cnn.Close()
				Throw
			End Try
			If cnn.State = ConnectionState.Open Then cnn.Close()
Ready:
			' Marks every remaining change in _objDs as accepted, including tables this method
			' never writes.
			_objDs.AcceptChanges()

		Catch ex As Exception
			Dim typMth As Type = System.Reflection.MethodBase.GetCurrentMethod.DeclaringType
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
			Return -1
		End Try
	End Function

#End Region 'Update

#Region "Properties"
	''' <summary>
	''' Always reports read-only, independent of DataReadOnlyOn and DataReadOnlyOff, which change no
	''' state.
	''' </summary>
	Public ReadOnly Property DataReadOnly() As Boolean Implements PluginIface.IFrmData.DataReadOnly
		Get
			Return True
		End Get
	End Property

	Public Sub DataReadOnlyOff() Implements PluginIface.IFrmData.DataReadOnlyOff
	End Sub

	Public Sub DataReadOnlyOn() Implements PluginIface.IFrmData.DataReadOnlyOn
	End Sub
#End Region 'Properties


End Class
