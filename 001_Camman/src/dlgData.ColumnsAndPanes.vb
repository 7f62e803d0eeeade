' Sets up the data dialog's supporting UI: drop-down lists for grid columns, saving the grid
' layout, the status strip, and the docked panes that host the file view and plug-in controls.
' Drop-down data is cached in _objDsDropDown and the drop-down controls in _colUDropDown, both
' keyed by column key, so each column type is built once and then reused. StatusStripInit creates
' the named status items that StatusStripText later looks up by name, so it must run first. Panes
' are opened through CtrlShow and CtrlPaneLocalize, their controls are built by CtrlCreate and
' found by CtrlGet, and CtrlRemove and CtrlsRemove save each control's layout before disposing it.
Imports System.IO
Imports MelneNor.clsLorvotroLocalizedProperties
Imports MelneNor.frmLorvotro
Imports JalleLia.clsLorvotroCamManResources
Imports JalleLia.JalleLia
Imports JalleLia.Resources
Imports JalleLia.enumCamDataType
Imports EvteVik.EvteVik
Imports MelneNorSerializable.MelneNorSerializable
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinTree
Imports System.Data.SqlClient

Partial Public Class dlgData
	Inherits System.Windows.Forms.Form

#Region "Import Properties"
#End Region

	''' <summary>
	''' Gives a grid column a drop-down list in two cached steps. First it finds or builds the
	''' DataTable that feeds the list, then it finds or builds the UltraDropDown bound to it. A few
	''' keys get fixed rules; the partnumber, elecreffilename and elecfamily rules apply only for
	''' Elc data, and other keys fall through to the layout row drLayCol. Errors are shown in a
	''' message box and not rethrown.
	''' </summary>
	Public Sub UltraGridColInit2(ByRef ugCol As UltraGridColumn, ByRef drLayCol As DataRow, ByVal objNcDataFormType As JalleLia.enumCamDataType)
		Try
			Dim objDt As DataTable = Nothing
			Dim objDcRef As DataColumn = Nothing

			Dim strDataSource As String = ""
			Dim strValueMember As String = ""
			Dim strDisplayMember As String = ""
			Dim bolUpdatable As Boolean = False

			If ugCol.Key.ToLower = "machine" Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				bolUpdatable = False

				If _objDsDropDown.Tables.Contains(ugCol.Key) Then
					objDt = _objDsDropDown.Tables(ugCol.Key)
				Else
					' The new table is empty and has one column, typed like the Machine column in
					' _objDs. Its primary key means a value can appear only once in the list.
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDcRef = _objDs.Tables("Machine").Columns(ugCol.Key)
						.Columns.Add(ugCol.Key, objDcRef.DataType)
						' bolUpdatable is False here, so the list column rejects DBNull.
						.Columns(ugCol.Key).AllowDBNull = bolUpdatable
						.PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
					End With

					_objDsDropDown.Tables.Add(objDt)
				End If
			ElseIf ugCol.Key.ToLower = "datatype" Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key & "_Desc"
				bolUpdatable = False

				If _objDsDropDown.Tables.Contains(ugCol.Key) Then
					objDt = _objDsDropDown.Tables(ugCol.Key)
				Else
					' The data-type list comes ready-made from clsCamman, with a DataType value
					' and a DataType_Desc text, as set above.
					objDt = clsCamman.GetDtCamDataType(ugCol.Key)
					_objDsDropDown.Tables.Add(objDt)
				End If
			ElseIf ugCol.Key.ToLower = "partnumber" And objNcDataFormType = JalleLia.enumCamDataType.Elc Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				bolUpdatable = False

				If _objDsDropDown.Tables.Contains(ugCol.Key) Then
					objDt = _objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDcRef = _objDs.Tables("NcData").Columns(ugCol.Key)
						.Columns.Add(ugCol.Key, objDcRef.DataType)
						.Columns(ugCol.Key).AllowDBNull = bolUpdatable
						.PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
					End With

					_objDsDropDown.Tables.Add(objDt)
				End If
			ElseIf ugCol.Key.ToLower = "elecreffilename" And objNcDataFormType = JalleLia.enumCamDataType.Elc Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				bolUpdatable = True

				If _objDsDropDown.Tables.Contains(ugCol.Key) Then
					objDt = _objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDcRef = _objDs.Tables("NcData").Columns(ugCol.Key)
						.Columns.Add(ugCol.Key, objDcRef.DataType)
						.Columns(ugCol.Key).AllowDBNull = bolUpdatable
						.PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
					End With

					_objDsDropDown.Tables.Add(objDt)
				End If
			ElseIf ugCol.Key.ToLower = "elecfamily" And objNcDataFormType = JalleLia.enumCamDataType.Elc Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				bolUpdatable = True

				If _objDsDropDown.Tables.Contains(ugCol.Key) Then
					objDt = _objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDcRef = _objDs.Tables("NcData").Columns(ugCol.Key)
						.Columns.Add(ugCol.Key, objDcRef.DataType)
						.Columns(ugCol.Key).AllowDBNull = bolUpdatable
						.PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
					End With

					_objDsDropDown.Tables.Add(objDt)
				End If
			ElseIf ugCol.Key.ToLower = "nestmode" Then
				strValueMember = ugCol.Key
				strDisplayMember = ugCol.Key
				bolUpdatable = True

				If _objDsDropDown.Tables.Contains(ugCol.Key) Then
					objDt = _objDsDropDown.Tables(ugCol.Key)
				Else
					objDt = New DataTable(ugCol.Key)
					With objDt
						objDcRef = _objDs.Tables("NcData").Columns(ugCol.Key)
						.Columns.Add(ugCol.Key, objDcRef.DataType)
						.Columns(ugCol.Key).AllowDBNull = bolUpdatable
						.PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
					End With

					_objDsDropDown.Tables.Add(objDt)
				End If
			Else
				Dim intStyleEdit As Integer = CInt(drLayCol("StyleEdit"))
				strDataSource = drLayCol("DataSource").ToString
				strValueMember = drLayCol("ValueMember").ToString
				strDisplayMember = drLayCol("DisplayMember").ToString
				' A layout row with no DataSource gets the same one-column list as the fixed
				' cases, built from the matching NcData column and allowing nulls.
				bolUpdatable = True

				If strDataSource.Length = 0 Then
					strValueMember = ugCol.Key
					strDisplayMember = ugCol.Key
					If _objDsDropDown.Tables.Contains(ugCol.Key) Then
						objDt = _objDsDropDown.Tables(ugCol.Key)
					Else
						objDt = New DataTable(ugCol.Key)
						With objDt
							objDcRef = _objDs.Tables("NcData").Columns(ugCol.Key)
							.Columns.Add(ugCol.Key, objDcRef.DataType)
							.Columns(ugCol.Key).AllowDBNull = bolUpdatable
							.PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
						End With

						_objDsDropDown.Tables.Add(objDt)
					End If
				ElseIf Path.GetExtension(strDataSource).ToLower = ".xml" Then
					If _objDsDropDown.Tables.Contains(ugCol.Key) Then
						objDt = _objDsDropDown.Tables(ugCol.Key)
					Else
						strDataSource = PathReplacePlaceholder(strDataSource)

						objDt = New DataTable("Item")
						objDt.ReadXmlSchema(strDataSource)
						objDt.ReadXml(strDataSource)
						' The primary key is dropped and the first column allows nulls, so
						' duplicate or empty entries in the file do not stop the table from
						' loading.
						objDt.PrimaryKey = Nothing
						objDt.Columns(0).AllowDBNull = True
						objDt.TableName = ugCol.Key

						_objDsDropDown.Tables.Add(objDt)
					End If
				Else
					' A data source that is neither empty nor .xml gets no drop-down, and the
					' column is left as it is.
					Exit Sub
				End If
			End If

			Dim dd As UltraDropDown = Nothing
			If _colUDropDown.ContainsKey(ugCol.Key) Then
				dd = CType(_colUDropDown(ugCol.Key), UltraDropDown)
			Else
				dd = New UltraDropDown()
				dd.Name = ugCol.Key
				dd.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
				dd.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
				' The table is looked up by the lower-cased key. This works because DataSet
				' table-name lookup ignores case when no two tables differ only by case.
				dd.DataSource = _objDsDropDown.Tables(ugCol.Key.ToLower)

				_colUDropDown.Add(dd)
			End If

			With dd
				' When the layout row gives no value or display member, the first column of the
				' list table is used for both.
				If strValueMember.Length = 0 AndAlso _objDsDropDown.Tables(ugCol.Key.ToLower).Columns.Count >= 1 Then strValueMember = _objDsDropDown.Tables(ugCol.Key.ToLower).Columns(0).ColumnName
				If strDisplayMember.Length = 0 AndAlso _objDsDropDown.Tables(ugCol.Key.ToLower).Columns.Count >= 1 Then strDisplayMember = _objDsDropDown.Tables(ugCol.Key.ToLower).Columns(0).ColumnName

				.ValueMember = strValueMember
				.DisplayMember = strDisplayMember

				.DisplayLayout.Bands(0).ColHeadersVisible = False
				' The value column stays visible only when it is also the display column. For
				' datatype, the value is DataType and the display is DataType_Desc, so DataType is
				' hidden and only the description shows.
				If strValueMember.ToLower = strDisplayMember.ToLower Then
					.DisplayLayout.Bands(0).Columns(strValueMember).Hidden = False
				Else
					.DisplayLayout.Bands(0).Columns(strValueMember).Hidden = True
				End If

				.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn

				' A column that already has a ValueList keeps it. The drop-down is still
				' configured and cached.
				If ugCol.ValueList Is Nothing Then ugCol.ValueList = dd
			End With
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Saves the grid layout as XML in the user's application folder, but only when LayoutSave is
	''' on. Separate files keep the import modes apart. For a form named dlgData with bolImpXmlRead
	''' True, the file is dlgData_UltraGrid1_XmlRead.xml.
	''' </summary>
	Private Sub UltraGridLaySave(ByVal bolImpXmlRead As Boolean)
		Try
			Dim strImp As String = "XmlIgnore"
			If bolImpXmlRead Then strImp = "XmlRead"

			If LayoutSave Then
				Dim strLayoutFullName As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", Me.Name, UltraGrid1.Name, strImp))
				UltraGrid1.DisplayLayout.SaveAsXml(strLayoutFullName)

				' The filter-row height is saved separately in the StU settings under the form and
				' grid names.
				StU(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try

	End Sub

	''' <summary>
	''' Builds the empty schema for the zip list: a string key, a file name and a date.
	''' </summary>
	Private Function GetDataTable() As DataTable
		Try
			Dim objDt As New DataTable("zip")
			With objDt
				.Columns.Add(New DataColumn("zipKey", GetType(String)))
				.Columns.Add(New DataColumn("zipFilename", GetType(String)))
				.Columns.Add(New DataColumn("zipDate", GetType(DateTime)))

				' dcKeys(0) declares one element, so the loop makes zipKey the only primary-key
				' column.
				Dim dcKeys(0) As DataColumn
				For intIndex As Integer = 0 To dcKeys.Length - 1
					dcKeys(intIndex) = .Columns(intIndex)
				Next
				.PrimaryKey = dcKeys
			End With

			Return objDt
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Adds the status items in display order. StatusStripText looks them up by these Name values,
	''' so the names must match there.
	''' </summary>
	Private Sub StatusStripInit()
		Try
			System.Diagnostics.Debug.Assert(Not StatusStrip1 Is Nothing)

			Dim lbl As ToolStripStatusLabel = Nothing

			lbl = New ToolStripStatusLabel
			lbl.Name = "Status"
			' Spring lets the Status label take all the space left over. Space has a fixed width
			' of 155, and the progress bar starts hidden.
			lbl.Spring = True
			lbl.TextAlign = ContentAlignment.MiddleLeft
			lbl.Text = ""
			StatusStrip1.Items.Add(lbl)

			Dim pb As New ToolStripProgressBar
			pb.Name = "Progress"
			pb.Visible = False
			StatusStrip1.Items.Add(pb)

			lbl = New ToolStripStatusLabel
			lbl.Name = "Select"
			lbl.TextAlign = ContentAlignment.MiddleLeft
			lbl.Text = ""
			lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
			StatusStrip1.Items.Add(lbl)

			lbl = New ToolStripStatusLabel
			lbl.Name = "Filter"
			lbl.TextAlign = ContentAlignment.MiddleLeft
			lbl.Text = ""
			lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
			StatusStrip1.Items.Add(lbl)

			lbl = New ToolStripStatusLabel
			lbl.Name = "Sort"
			lbl.TextAlign = ContentAlignment.MiddleLeft
			lbl.Text = ""
			lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
			StatusStrip1.Items.Add(lbl)

			lbl = New ToolStripStatusLabel
			lbl.Name = "Space"
			lbl.TextAlign = ContentAlignment.MiddleLeft
			lbl.Text = ""
			lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
			lbl.AutoSize = False
			lbl.Width = 155
			StatusStrip1.Items.Add(lbl)

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Refreshes the status texts from the grid's current state, using localized format strings
	''' with German fallbacks.
	''' </summary>
	Private Sub StatusStripText()
		Try
			Dim intIndex As Integer = 0

			If UltraGrid1.ActiveRow IsNot Nothing Then
				' VisibleIndex is zero-based, so one is added; 0 means no active row.
				intIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
			End If

			With StatusStrip1
				' When fewer rows are shown than _intRecords, the record text turns red and adds
				' the total. For example, position 3 of 50 shown rows out of 200 records uses the
				' three-value message.
				If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
					.Items("Status").ForeColor = Color.Tomato
					.Items("Status").Text = Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", intIndex, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
				Else
					.Items("Status").ForeColor = SystemColors.ControlText
					.Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intIndex, UltraGrid1.Rows.FilteredInRowCount)
				End If

				.Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)

				' The filter item shows a Boolean. With 10 rows and 7 filtered in, it shows True.
				.Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)

				.Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
			End With
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub


	''' <summary>
	''' Shows the pane with the given key, creating it if it does not exist. Layout and updates are
	''' suspended for the whole change and resumed in Finally, so the dock manager is restored even
	''' when an error occurs.
	''' </summary>
	Private Sub CtrlShow(ByVal name As String)
		Try
			With UltraDockManager1
				.SuspendLayout()
				.BeginUpdate()

				If .ControlPanes.Exists(name) Then
					Dim pane As DockableControlPane = .ControlPanes(name)
					' An existing pane is localized again before it is shown, so its caption and
					' icon follow the current plug-in info.
					CtrlPaneLocalize(pane)

					With pane
						.Show()
						.Activate()
					End With
				Else
					' The bottom area splits its panes horizontally and the right area splits them
					' vertically. Each area is created only once and then found by its key.
					Dim dockAreaPaneBottom As DockAreaPane = Nothing
					If .DockAreas.Exists("DockAreaBottom") Then
						dockAreaPaneBottom = .DockAreas("DockAreaBottom")
					Else
						dockAreaPaneBottom = New DockAreaPane(DockedLocation.DockedBottom, "DockAreaBottom")
						dockAreaPaneBottom.ChildPaneStyle = ChildPaneStyle.HorizontalSplit

						.DockAreas.Add(dockAreaPaneBottom)
					End If

					Dim dockAreaPaneRight As DockAreaPane = Nothing
					If .DockAreas.Exists("DockAreaRight") Then
						dockAreaPaneRight = .DockAreas("DockAreaRight")
					Else
						dockAreaPaneRight = New DockAreaPane(DockedLocation.DockedRight, "DockAreaRight")
						dockAreaPaneRight.ChildPaneStyle = ChildPaneStyle.VerticalSplit

						.DockAreas.Add(dockAreaPaneRight)
					End If
					' The pane holds an empty panel named "Panel_" plus the key, with the form as
					' its parent. CtrlRemove uses the "Panel_PluginCtl" prefix to recognise
					' plug-in panes.
					Dim objPanel As New Panel
					objPanel.Name = "Panel_" + name
					objPanel.Parent = Me

					Dim pane As DockableControlPane = .ControlPanes.Add(name, objPanel)

					CtrlPaneLocalize(pane)

					' The files pane docks on the right, and every other key docks at the bottom.
					If pane.Key.ToLower = "CtlFiles".ToLower Then
						dockAreaPaneRight.Panes.Add(pane)
					ElseIf pane.Key.ToLower = "PluginCtlImageView".ToLower Then
						dockAreaPaneBottom.Panes.Add(pane)
					Else
						dockAreaPaneBottom.Panes.Add(pane)
					End If
				End If
			End With
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		Finally
			UltraDockManager1.EndUpdate()
			UltraDockManager1.ResumeLayout()
		End Try
	End Sub

	''' <summary>
	''' Sets a pane's icon and caption from its key. A files pane uses resources, and a PluginCtl
	''' pane uses the registered plug-in info or a not-found caption. Other keys keep their text.
	''' TextTab always copies Text.
	''' </summary>
	Private Sub CtrlPaneLocalize(ByVal pane As DockableControlPane)
		Try
			With pane
				If .Key.ToLower = "CtlFiles".ToLower Then
					.MdiChildIcon = Rm.GetIcon("ToolFiles")
					.Text = Rm.GetString("CtlFiles_Text", "Dateien")
				ElseIf .Key.StartsWith("PluginCtl") Then
					If _pluginCtlServices.PluginCtlInfos.ContainsKey(.Key) Then
						' GetHicon creates a native icon handle. The icon is cloned so the handle
						' can be released right after without affecting the pane's icon.
						Dim hIcon As IntPtr = _pluginCtlServices.PluginCtlInfos(.Key).Image.GetHicon()
						.MdiChildIcon = CType(System.Drawing.Icon.FromHandle(hIcon).Clone, System.Drawing.Icon)
						' Off Windows the handle is no user32 icon and there is no DestroyIcon.
						If Environment.OSVersion.Platform = PlatformID.Win32NT Then clsIcon.NativeMethods.DestroyIcon(hIcon)
						.Text = _pluginCtlServices.PluginCtlInfos(.Key).Caption
					Else
						.MdiChildIcon = Nothing
						.Text = Rm.GetString("PluginCtlNotExists", "Erweiterungsmodul '{0}' existiert nicht!", .Key)
					End If
				End If

				.TextTab = .Text
			End With
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Sets a pane caption for plug-ins. An empty bracket suffix is dropped, so "Image - []"
	''' becomes "Image".
	''' </summary>
	Public Sub CtrlCaption(ByVal ctrlName As String, ByVal value As String) Implements PluginIface.IFrmData.CtrlCaption
		Try
			If value.EndsWith(" - []") Then value = value.Replace(" - []", "")

			UltraDockManager1.PaneFromKey(ctrlName).Text = value
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	Private Function CtrlCreate(ByVal name As String) As Control
		Try
			''especial implementision für layout schemes
			Dim strName As String = ""
			' Only the part before the first underscore picks the control type. For example,
			' "PluginCtlImageView_2" becomes "PluginCtlImageView".
			If name.IndexOf("_", StringComparison.CurrentCultureIgnoreCase) = -1 Then
				strName = name
			Else
				strName = name.Split("_"c)(0)
			End If

			Dim ctrl As Control = Nothing

			If strName.ToLower = "CtlFiles".ToLower Then
				' The files control keeps the full name and is also held in _CtlFiles;
				' CtrlLayoutSave clears that reference.
				ctrl = New ctlFiles
				_CtlFiles = CType(ctrl, ctlFiles)
				With _CtlFiles
					.Name = name
					.ViewMode = ctlFiles.EnumViewMode.evmTreeView
				End With
			ElseIf strName.StartsWith("PluginCtl") AndAlso _pluginCtlServices.PluginCtlInfos.ContainsKey(strName) Then
				' A plug-in control is named with the base name. Init is a late-bound call, so the
				' plug-in's control must have a matching Init method at run time.
				ctrl = _pluginCtlServices.PluginCtlGet(strName).Instance.MainInterface

				With ctrl
					.Name = strName
					.Tag = ""
					CObj(ctrl).Init(Me.Name, ComDocsAppUserDir)
				End With
			End If

			' Returns Nothing for a name that matches neither a files control nor a registered
			' plug-in.
			Return ctrl
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Finds a control by name, ignoring case, among the direct children of the panel in a pane.
	''' Returns Nothing if the pane or the control is absent. The pane's control must be a Panel, or
	''' the cast throws.
	''' </summary>
	Private Function CtrlGet(ByVal name As String) As Control
		Try
			Dim ctrls As DockableControlPanesCollection = UltraDockManager1.ControlPanes

			If ctrls.Exists(name) Then
				Dim pane As Panel = CType(ctrls(name).Control, Panel)

				If Not pane Is Nothing Then
					For Each ctrl As Control In pane.Controls
						If ctrl.Name.ToLower = name.ToLower Then
							Return ctrl
						End If
					Next
				End If
			End If

			Return Nothing
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Empties a pane's panel without removing the pane. Each child is first asked to save its
	''' layout, then removed and disposed; plug-in children are also closed through the plug-in
	''' services by name.
	''' </summary>
	Private Sub CtrlRemove(ByVal pane As DockableControlPane)
		Try
			If pane.Control IsNot Nothing Then
				Dim objPanel As Panel = CType(pane.Control, Panel)
				If objPanel.Name.StartsWith("Panel_PluginCtl") Then
					' The children are copied to an ArrayList first, because removing items while
					' enumerating the live Controls collection would break the loop.
					For Each ctrl As Control In New System.Collections.ArrayList(objPanel.Controls)
						CtrlLayoutSave(ctrl)

						objPanel.Controls.Remove(ctrl)
						_pluginCtlServices.PluginCtlClose(ctrl.Name)
						ctrl.Dispose()
					Next
				Else
					For Each ctrl As Control In New System.Collections.ArrayList(objPanel.Controls)
						CtrlLayoutSave(ctrl)

						objPanel.Controls.Remove(ctrl)
						ctrl.Dispose()
					Next

				End If
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Clears the contents of every control pane. The panes themselves stay in the dock manager.
	''' </summary>
	Private Sub CtrlsRemove()
		Try
			Dim pane As DockableControlPane
			Dim ctrls As DockableControlPanesCollection = UltraDockManager1.ControlPanes
			Dim objPanel As Panel = Nothing

			For Each pane In UltraDockManager1.ControlPanes
				CtrlRemove(pane)
			Next
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try

	End Sub

	''' <summary>
	''' Calls the layout-save method of a files control or a PluginCtl control by late binding;
	''' other objects are ignored. Errors go back to CtrlRemove's caller.
	''' </summary>
	Private Sub CtrlLayoutSave(ByVal ctrl As Object)
		Try
			If ctrl IsNot Nothing Then
				If (TypeOf ctrl Is ctlFiles) Then
					Call ctrl.LayoutSave()

					_CtlFiles = Nothing

				ElseIf CBool(ctrl.Name.StartsWith("PluginCtl")) Then
					ctrl.SaveLayout()
				End If
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

End Class
