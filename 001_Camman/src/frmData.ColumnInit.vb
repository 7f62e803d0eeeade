' Builds the drop-down lookup lists and column settings for the grid, and runs the form's data
' load. DataLoad brackets the work: DataLoad_Before stops the timer, suspends the grid and clears
' both data sets. DataLoad_Task queues a load action plus one UltraGridColInit2 call per drop-down
' column and runs them. DataLoad_After resumes the grid and restores the edit mode and active
' file. UltraGridColInit2 keeps one lookup table per column key in _objDsDropDown and one
' UltraDropDown per key in _colUDropDown, so later loads reuse both. With Option Compare Text, =
' on strings in this file ignores case.
Option Compare Text

Imports LorvotroCommon

Partial Public Class frmData
	Inherits System.Windows.Forms.Form
	Implements PluginIface.IFrmData



	''' <summary>
	''' Chooses the lookup source from the column key. Fixed keys get a one-column table typed like
	''' the matching DsNcData column, or the table from clsCamman.GetDtCamDataType. Any other key
	''' follows its LayCol row: an empty DataSource gives the same one-column table, a .xml path is
	''' read from file, and anything else is read from the database. Errors are shown in a message
	''' box and not rethrown, so that column gets no list.
	''' </summary>
	Public Sub UltraGridColInit2(ByRef ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn, ByRef drLayCol As DataRow, ByVal objNcDataFormType As JalleLia.enumCamDataType)
		Try
			Dim objCnn As Data.Common.DbConnection
			Dim objCmd As Data.Common.DbCommand
			Dim objDt As DataTable
			Dim objDc As DataColumn
			Dim strDataSource As String = ""
			Dim strValueMember As String = ""
			Dim strDisplayMember As String = ""
			Dim blAllowDBNull As Boolean = False

			Dim ugDropDown As Infragistics.Win.UltraWinGrid.UltraDropDown

			Dim intStyleEdit As Integer

			'Set Datasource
			If ugCol.Key.ToLower = "machine" Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				blAllowDBNull = False

				' The table is named after the column key, so its presence in _objDsDropDown marks
				' it as already built and the schema is created only once.
				If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
					objDt = Me._objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						' Only the schema is made here: the key column copies the Machine column's
						' type, and the primary key keeps values unique once rows are added.
						objDc = CType(Me._objDs, JalleLia.DsNcData).Tables("Machine").Columns.Item(ugCol.Key)
						.Columns.Add(ugCol.Key, objDc.DataType)
						.Columns.Item(ugCol.Key).AllowDBNull = blAllowDBNull
						.PrimaryKey = New DataColumn() {.Columns.Item(ugCol.Key)}
					End With
					Me._objDsDropDown.Tables.Add(objDt)
				End If

			ElseIf ugCol.Key.ToLower = "datatype" Then
				strValueMember = ugCol.Key
				' The table from GetDtCamDataType must hold a column named key & "_Desc"; because
				' the two member names differ, the value column is hidden further down.
				strDisplayMember = ugCol.Key & "_Desc"
				blAllowDBNull = False

				If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
					objDt = Me._objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = clsCamman.GetDtCamDataType(ugCol.Key)
					Me._objDsDropDown.Tables.Add(objDt)
				End If


			ElseIf ugCol.Key.ToLower = "partnumber" And objNcDataFormType = JalleLia.enumCamDataType.Elc Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				blAllowDBNull = False

				If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
					objDt = Me._objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDc = CType(Me._objDs, JalleLia.DsNcData).Tables("NcData").Columns.Item(ugCol.Key)
						.Columns.Add(ugCol.Key, objDc.DataType)
						.Columns.Item(ugCol.Key).AllowDBNull = blAllowDBNull
						.PrimaryKey = New DataColumn() {.Columns.Item(ugCol.Key)}
					End With
					Me._objDsDropDown.Tables.Add(objDt)
				End If

			ElseIf ugCol.Key.ToLower = "elecreffilename" And objNcDataFormType = JalleLia.enumCamDataType.Elc Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				' Unlike machine, datatype and partnumber, this key and the two after it allow
				' null in their list column.
				blAllowDBNull = True

				If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
					objDt = Me._objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDc = CType(Me._objDs, JalleLia.DsNcData).Tables("NcData").Columns.Item(ugCol.Key)
						.Columns.Add(ugCol.Key, objDc.DataType)
						.Columns.Item(ugCol.Key).AllowDBNull = blAllowDBNull
						.PrimaryKey = New DataColumn() {.Columns.Item(ugCol.Key)}
					End With
					Me._objDsDropDown.Tables.Add(objDt)
				End If

			ElseIf ugCol.Key.ToLower = "elecfamily" And objNcDataFormType = JalleLia.enumCamDataType.Elc Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				blAllowDBNull = True

				If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
					objDt = Me._objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDc = CType(Me._objDs, JalleLia.DsNcData).Tables("NcData").Columns.Item(ugCol.Key)
						.Columns.Add(ugCol.Key, objDc.DataType)
						.Columns.Item(ugCol.Key).AllowDBNull = blAllowDBNull
						.PrimaryKey = New DataColumn() {.Columns.Item(ugCol.Key)}
					End With
					Me._objDsDropDown.Tables.Add(objDt)
				End If
			ElseIf ugCol.Key.ToLower = "nestmode" Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				blAllowDBNull = True

				If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
					objDt = Me._objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDc = CType(Me._objDs, JalleLia.DsNcData).Tables("NcData").Columns.Item(ugCol.Key)
						.Columns.Add(ugCol.Key, objDc.DataType)
						.Columns.Item(ugCol.Key).AllowDBNull = blAllowDBNull
						.PrimaryKey = New DataColumn() {.Columns.Item(ugCol.Key)}
					End With
					Me._objDsDropDown.Tables.Add(objDt)
				End If

			Else


				intStyleEdit = CType(drLayCol("StyleEdit"), Integer)

				' ToString turns a DBNull field into an empty string, so a missing DataSource
				' means no external source.
				strDataSource = drLayCol("DataSource").ToString
				strValueMember = drLayCol("ValueMember").ToString
				strDisplayMember = drLayCol("DisplayMember").ToString
				blAllowDBNull = True

				' With no data source, both members are forced to the key, overriding whatever
				' LayCol gave.
				If strDataSource.Length = 0 Then
					strValueMember = ugCol.Key
					strDisplayMember = ugCol.Key
					If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
						objDt = Me._objDsDropDown.Tables(ugCol.Key)
					Else
						objDt = New DataTable(ugCol.Key)
						With objDt
							objDc = CType(Me._objDs, JalleLia.DsNcData).Tables("NcData").Columns.Item(ugCol.Key)
							.Columns.Add(ugCol.Key, objDc.DataType)
							.Columns.Item(ugCol.Key).AllowDBNull = blAllowDBNull
							.PrimaryKey = New DataColumn() {.Columns.Item(ugCol.Key)}
						End With
						Me._objDsDropDown.Tables.Add(objDt)
					End If
				ElseIf IO.Path.GetExtension(strDataSource).ToLower = ".xml" Then
					If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
						objDt = Me._objDsDropDown.Tables(ugCol.Key)
					Else
						' Placeholders are expanded only when the table is first built; later
						' loads reuse the cached table.
						strDataSource = EvteVik.EvteVik.PathReplacePlaceholder(strDataSource)
						' The table is named "Item" while the schema and data are read, then
						' renamed to the column key so the cache lookup finds it.
						objDt = New DataTable("Item")
						objDt.ReadXmlSchema(strDataSource)
						objDt.ReadXml(strDataSource)
						' Drops any key the schema declared and allows null in the first column.
						objDt.PrimaryKey = Nothing
						objDt.Columns(0).AllowDBNull = True
						objDt.TableName = ugCol.Key
						Me._objDsDropDown.Tables.Add(objDt)
					End If

				Else
					If Me._objDsDropDown.Tables.Contains(ugCol.Key) = True Then
						objDt = Me._objDsDropDown.Tables(ugCol.Key)
					Else
						objCnn = Me._pf.CreateConnection
						objCnn.ConnectionString = Me._cnnStr
						objCmd = Me._pf.CreateCommand
						objDt = New DataTable

						objCmd = objCnn.CreateCommand
						' A source starting with "Select " in any case runs as SQL text, e.g.
						' "select Id from Units"; anything else, e.g. "Units", is sent as a table
						' name.
						If strDataSource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
							objCmd.CommandType = CommandType.Text
						Else
							objCmd.CommandType = CommandType.TableDirect
						End If
						objCmd.CommandText = strDataSource
						objCmd.Connection = objCnn

						Try
							If objCnn.State = ConnectionState.Closed Then
								objCnn.Open()
							End If
							' SchemaOnly makes the reader return columns without rows, so the
							' table gets only its structure.
							Using RdDataPack As Data.Common.DbDataReader = objCmd.ExecuteReader(CommandBehavior.SchemaOnly)
								objDt.Load(RdDataPack)
								RdDataPack.Close()
							End Using
						Finally
							' Closing in Finally releases the connection even when Open or the
							' read throws.
							If objCnn.State = ConnectionState.Open Then
								objCnn.Close()
							End If
						End Try

						objDt.TableName = ugCol.Key
						Me._objDsDropDown.Tables.Add(objDt)
					End If
				End If
			End If


			'Create / add ugDropDown to ControlCollection
			ugDropDown = Nothing

			' One drop-down per key is created and bound once; on reload the existing control
			' keeps its binding to the same table.
			If Me._colUDropDown.ContainsKey(ugCol.Key) Then
				ugDropDown = CType(Me._colUDropDown.Item(ugCol.Key), Infragistics.Win.UltraWinGrid.UltraDropDown)
			Else
				ugDropDown = New Infragistics.Win.UltraWinGrid.UltraDropDown
				ugDropDown.Name = ugCol.Key
				ugDropDown.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
				ugDropDown.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None

				' The lower-cased key still finds the table because DataTableCollection falls back
				' to a case-insensitive name match.
				ugDropDown.DataSource = Me._objDsDropDown.Tables(ugCol.Key.ToLower)

				Me._colUDropDown.Add(ugDropDown)
			End If

			' When LayCol left a member empty, the first column of the lookup table is used; with
			' no columns the member stays empty.
			If strValueMember.Length = 0 Then
				If Me._objDsDropDown.Tables(ugCol.Key.ToLower).Columns.Count >= 1 Then
					strValueMember = Me._objDsDropDown.Tables(ugCol.Key.ToLower).Columns(0).ColumnName
				End If
			End If
			If strDisplayMember.Length = 0 Then
				If Me._objDsDropDown.Tables(ugCol.Key.ToLower).Columns.Count >= 1 Then
					strDisplayMember = Me._objDsDropDown.Tables(ugCol.Key.ToLower).Columns(0).ColumnName
				End If
			End If


			ugDropDown.ValueMember = strValueMember
			ugDropDown.DisplayMember = strDisplayMember
			ugDropDown.DisplayLayout.Bands(0).ColHeadersVisible = False
			'Hide ValueMemberColumn
			If strValueMember.ToLower = strDisplayMember.ToLower Then
				ugDropDown.DisplayLayout.Bands(0).Columns(strValueMember).Hidden = False
			Else
				ugDropDown.DisplayLayout.Bands(0).Columns(strValueMember).Hidden = True
			End If
			'Workaround for ugDropDown is wider than ugGrid
			ugDropDown.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn

			' An existing value list is never replaced, so one set earlier takes precedence.
			If ugCol.ValueList Is Nothing Then
				ugCol.ValueList = ugDropDown
			End If

		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Applies each LayCol row whose Key matches a band-0 column; rows without a matching column
	''' are skipped. The caption goes onto the DataTable column, and activation and style are read
	''' as shorts and cast to the grid enums.
	''' </summary>
	Public Sub UltraGridColInitCtl(ByRef ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef dt As DataTable)

		Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn

		Try
			If clsGlobal.DsLayCols Is Nothing Then Exit Sub

			For Each drLayCol As DataRow In CType(clsGlobal.DsLayCols, DataSet).Tables("LayCol").Rows

				If ugGrid.DisplayLayout.Bands(0).Columns.Exists(CStr(drLayCol("Key"))) Then
					ugCol = ugGrid.DisplayLayout.Bands(0).Columns.Item(drLayCol("Key"))
					dt.Columns.Item(ugCol.Key).Caption = CStr(drLayCol("Caption"))

					ugCol.CellActivation = CType(CShort(drLayCol("ActivationEdit")), Infragistics.Win.UltraWinGrid.Activation)
					ugCol.Style = CType(CShort(drLayCol("StyleEdit")), Infragistics.Win.UltraWinGrid.ColumnStyle)
					' Only string columns take the multi-line setting; other types get it switched
					' off and lose any custom sort comparer.
					If ugCol.DataType Is GetType(String) Then
						ugCol.CellMultiLine = CType(CShort(drLayCol("MultiLine")), Infragistics.Win.DefaultableBoolean)
					Else
						ugCol.CellMultiLine = Infragistics.Win.DefaultableBoolean.[False]
						ugCol.SortComparer = Nothing
					End If
					Call MelneNor.UGrid.SetColMaskInput(drLayCol, ugCol)
				End If
			Next

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' A failing task clears _objTask but DataLoad_After still runs. Whatever fails, Finally
	''' re-enables grid events and restarts the timer.
	''' </summary>
	Public Sub DataLoad() Implements PluginIface.IFrmData.DataLoad
		Try

			Using New MelneNor.WaitCursor
				Call DataLoad_Before()

				Try
					Call DataLoad_Task()
				Catch ex As Exception
					_objTask = Nothing
					MsgBox(ex.ToString, MsgBoxStyle.Critical)
				End Try

				Call DataLoad_After()
			End Using

		Catch ex As Exception
			InAction = False
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		Finally
			UltraGrid1.EventManager.AllEventsEnabled = True
			If _SapTimerInterval > 0 Then
				TimerSap.Start()
			End If
		End Try
	End Sub

	Public Sub DataLoad_Before()

		' Cancels the token of the other running task before the data it uses is cleared.
		If Me._objTaskDvrr IsNot Nothing Then
			Me._objTaskDvrr.Cts.Cancel()
		End If
		' A task still set here only raises a message; the load goes on.
		If Me._objTask IsNot Nothing Then
			MsgBox("DataLoad", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")
		End If

		If _SapTimerInterval > 0 Then
			TimerSap.Stop()
		End If

		Me._InAction = True

		' Each load starts with a new clsDataEdit and resets its lock state for this user and
		' process.
		_objDataEdit = New clsDataEdit
		If _objDataEdit IsNot Nothing Then
			_objDataEdit.FileLockClearUser()
			_objDataEdit.FileLockProcessIdClearUser()
			_objDataEdit.FileLockProcessIdCamLicSet()
		End If


		' Events and updates stay off until DataLoad_After resumes them in reverse order.
		UltraGrid1.EventManager.AllEventsEnabled = False
		UltraGrid1.BeginUpdate()
		UltraGrid1.SuspendRowSynchronization()
		' The detail pane's grid shows the same table, which the load's task fills.
		If _CtlData IsNot Nothing Then _CtlData.UltraGrid1.SuspendRowSynchronization()
		UltraGrid1.SuspendLayout()


		' Without a binding list the view is limited to rows whose Filename is null; otherwise the
		' position is reset to -1.
		If Me._bl Is Nothing Then
			Me._dv.RowFilter = "Filename Is Null"
		Else
			Me._bl.Index = -1
		End If

		' Clear removes rows but keeps the tables, so the drop-down tables and their schema
		' survive and UltraGridColInit2 finds them by name.
		Me._objDs.Clear()
		Me._objDsDropDown.Clear()

	End Sub

	Public Sub DataLoad_Task()

		' One task object holds the load action first, then one column init per drop-down column.
		Me._objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.rm.GetString("msg_DataLoad", "Daten laden"))

		Me._objTask.TaskAdd(New Task(Sub() Call DataLoadAction(Me._objTask)))

		' Only DropDownList and DropDownValidate columns get a lookup list.
		For Each ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In Me.UltraGrid1.DisplayLayout.Bands(0).Columns
			If ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList Or
					ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then
				' Requires a LayCol row for the key, otherwise (0) throws. The key is passed
				' quoted as a string before it goes into the filter. Each task gets its
				' own ugCol because a For Each variable is new in every iteration.
				Me._objTask.TaskAdd(New Task(Sub() Call UltraGridColInit2(ugCol, clsGlobal.DsLayCols.Tables("LayCol").Select("[Key]=" & "'" & ugCol.Key.Replace("'", "''") & "'")(0), Me.objNcDataFormType)))
			End If
		Next

		'Parameter: Time-out in milliseconds (optional)
		Me._objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
		' Resetting _objTask lets the next DataLoad_Before see that no task is pending.
		Me._objTask = Nothing
	End Sub

	Public Sub DataLoad_After()
		Me.UltraGrid1.ResumeLayout()
		Me.UltraGrid1.ResumeRowSynchronization()
		If _CtlData IsNot Nothing Then _CtlData.UltraGrid1.ResumeRowSynchronization()
		Me.UltraGrid1.EndUpdate()
		Me.UltraGrid1.EventManager.AllEventsEnabled = True

		' Data is editable only in FreeEdit mode; every other mode makes it read-only.
		If Me._dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
			Me.DataReadOnly = False
		Else
			Me.DataReadOnly = True
		End If

		Me._InAction = False

		' Restores the active file saved in user settings under this form's name, then blanks the
		' entry so it is applied once.
		Me.FilenameSet(CStr(clsGlobal.StU(Me.Name & ".ActiveFilename", "")))
		clsGlobal.StU(Me.Name & ".ActiveFilename", Nothing) = ""

		Call MelneNor.UGrid.CaptionAppearance(Me.UltraGrid1, clsGlobal.StA, Me._dbDc.DataCnnKey)
		' Refreshing with FireInitializeRow runs row initialization again on the newly loaded
		' rows.
		Me.UltraGrid1.Rows.Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.FireInitializeRow)


		If _SapTimerInterval > 0 Then
			TimerSap.Start()
		End If
	End Sub

End Class
