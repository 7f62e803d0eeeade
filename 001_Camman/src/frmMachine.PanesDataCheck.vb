' Manages the docked tool panes, copies directory rows between machines, opens machine plugin
' settings, and validates machine rows with their child rows. CtrlShow adds a pane holding an
' empty Panel, CtrlCreate builds the control for a pane name, and CtrlGet finds that control
' inside the pane's panel by name. CtrlRemove saves each control's layout before disposing it.
' DataCheck walks the Machine table and marks bad values as column and row errors in the DataSet,
' so the grid can show them. The methods share _objDs, UltraGrid1, UltraDockManager1, _QuadaVo and
' _SelText.
Imports System.Text
Imports MelneNor
Imports EvteVik
Imports MelneNorSettings
Imports JalleLia
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class frmMachine
	Inherits System.Windows.Forms.Form
	' Struktur: Maschine mit abhängigen Tabellen per 1:n

#Region "Private Fnctions/Helpers Form"
	''' <summary>
	''' The selected row at index 0 is the template. For each other selected machine, its rows in
	''' MachineDirJob, MachineDirNc and MachineDirOpt are deleted and replaced by copies of the
	''' template's rows. For example, selecting A, B and C where A owns dirs x and y leaves B and C
	''' with exactly x and y in each table. Any exception is shown in a message box.
	''' </summary>
	Private Sub RowsCopy()
		Try
			Dim grid = UltraGrid1
			Dim strMachineJob As String = ""
			Dim strMachineCopy As String = ""
			Dim dt As Data.DataTable
			Dim selRows() As Data.DataRow = Nothing
			Dim pos As Integer

			' With one selected row the loops only read the template and change nothing.
			If grid.Selected.Rows.Count < 1 Then Return

			' MachineDirJob
			For i As Integer = 0 To grid.Selected.Rows.Count - 1
				dt = _objDs.Tables("MachineDirJob")
				If i = 0 Then
					strMachineJob = grid.Selected.Rows(i).Cells("Machine").Text
					' Single quotes are doubled so the name stays a valid literal in the Select
					' filter expression; for example O'Neil becomes 'O''Neil'.
					selRows = dt.Select("Machine = '" & Replace(strMachineJob, "'", "''") & "'")
				Else
					strMachineCopy = grid.Selected.Rows(i).Cells("Machine").Text
					' loeschen
					Dim selRowsDel() As Data.DataRow = dt.Select("Machine = '" & Replace(strMachineCopy, "'", "''") & "'")
					For pos = 0 To selRowsDel.Length - 1
						' Select with no row state argument returns only current rows, so rows
						' deleted here are not picked up again by a later Select.
						selRowsDel(pos).Delete()
					Next
					' kopieren
					For Each row As Data.DataRow In selRows
						' The values fill columns by position: the target machine goes in the
						' first column and the template row's second column goes in the second.
						dt.Rows.Add(strMachineCopy, row(1))
					Next
				End If
			Next
			' MachineDirNc
			For i As Integer = 0 To grid.Selected.Rows.Count - 1
				' selRows is reloaded from this table at i = 0, so rows from the previous table
				' are never copied here.
				dt = _objDs.Tables("MachineDirNc")
				If i = 0 Then
					strMachineJob = grid.Selected.Rows(i).Cells("Machine").Text
					selRows = dt.Select("Machine = '" & Replace(strMachineJob, "'", "''") & "'")
				Else
					strMachineCopy = grid.Selected.Rows(i).Cells("Machine").Text
					' loeschen
					Dim selRowsDel() As Data.DataRow = dt.Select("Machine = '" & Replace(strMachineCopy, "'", "''") & "'")
					For pos = 0 To selRowsDel.Length - 1
						selRowsDel(pos).Delete()
					Next
					' kopieren
					For Each row As Data.DataRow In selRows
						dt.Rows.Add(strMachineCopy, row(1))
					Next
				End If
			Next
			' MachineDirOpt
			For i As Integer = 0 To grid.Selected.Rows.Count - 1
				dt = _objDs.Tables("MachineDirOpt")
				If i = 0 Then
					strMachineJob = grid.Selected.Rows(i).Cells("Machine").Text
					selRows = dt.Select("Machine = '" & Replace(strMachineJob, "'", "''") & "'")
				Else
					strMachineCopy = grid.Selected.Rows(i).Cells("Machine").Text
					' loeschen
					Dim selRowsDel() As Data.DataRow = dt.Select("Machine = '" & Replace(strMachineCopy, "'", "''") & "'")
					For pos = 0 To selRowsDel.Length - 1
						selRowsDel(pos).Delete()
					Next
					' kopieren
					For Each row As Data.DataRow In selRows
						dt.Rows.Add(strMachineCopy, row(1))
					Next
				End If
			Next
			' Runs once, after all three tables have been rewritten.
			DataUpdate()

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' If a pane with this key exists, it is localized again, shown and activated. Otherwise a new
	''' pane wrapping an empty Panel named "Panel_" plus the key is docked at the bottom. The child
	''' control itself is not created here.
	''' </summary>
	Private Sub CtrlShow(ByVal name As String)
		Dim objDock As UltraDockManager

		Try
			objDock = UltraDockManager1
			objDock.BeginUpdate()
			If objDock.ControlPanes.Exists(name) Then
				Dim objPane As DockableControlPane = objDock.ControlPanes(name)
				CtrlPaneLocalize(objPane)	' Sprach Update
				With objPane
					.Show()
					.Activate()
				End With
			Else
				Dim objPanel As New Panel
				objPanel.Name = "Panel_" & name
				objPanel.Parent = Me
				Dim objPane As DockableControlPane = objDock.ControlPanes.Add(name, objPanel)
				CtrlPaneLocalize(objPane)	' Sprach Update
				objPane.Dock(DockedSide.Bottom)
			End If
			objDock = Nothing
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		Finally
			' Ends the update in Finally so the dock manager is resumed after an error too. It
			' uses the field because objDock was already cleared.
			UltraDockManager1.EndUpdate()
		End Try
	End Sub

	' localize CTRL props
	Private Sub CtrlPaneLocalize(ByVal pane As DockableControlPane)
		Try
			With pane
				' The key is compared by lowercasing both sides. Only the QuadaVo pane gets an
				' icon and a resource text.
				Select Case .Key.ToLower
					Case "QuadaVo".ToLower
						.MdiChildIcon = clsGlobal.Rm.GetIcon("ToolFindReplace")
						.Text = clsGlobal.Rm.GetString("QuadaVo_Text", "Suchen und Ersetzen")
				End Select
				' The tab text follows Text for every key, so panes with other keys keep their
				' current Text on the tab as well.
				.TextTab = .Text
			End With
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Returns Nothing for an unknown key. For QuadaVo it also stores the control in _QuadaVo and
	''' initializes it with the form name, the two application directories, UltraGrid1 and the
	''' layout-save setting. Name gets the full pane name so CtrlGet can find the control later.
	''' </summary>
	Private Function CtrlCreate(ByVal name As String) As Control
		Try
			Dim strKey As String = "" ' Key
			Dim ctrlResult As Control = Nothing

			' Key ermitteln
			If name.IndexOf("_", StringComparison.CurrentCultureIgnoreCase) = -1 Then
				strKey = name
			Else
				' Only the part before the first underscore selects the control type, for example
				' "QuadaVo_2" creates a QuadaVo. An unknown key returns
				' Nothing.
				strKey = name.Split("_"c)(0)
			End If
			' CreateControl
			Select Case strKey.ToLower
				Case "QuadaVo".ToLower
					ctrlResult = New QuadaVo.QuadaVo
					_QuadaVo = CType(ctrlResult, QuadaVo.QuadaVo)
					With _QuadaVo
						.Name = name
						.Init(Me.Name, EvteVik.EvteVik.ComDocsAppDir, EvteVik.EvteVik.ComDocsAppUserDir, UltraGrid1, clsGlobal.LayoutSave)
					End With
			End Select
			Return ctrlResult
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Searches the panel of the pane with this key for a child whose name matches ignoring case.
	''' Returns Nothing when the pane is missing, has no control, or holds no match. The pane
	''' control is assigned to a Panel variable, so a pane holding another control type raises an
	''' exception that is rethrown.
	''' </summary>
	Private Function CtrlGet(ByVal name As String) As Control
		Dim objDock As DockableControlPanesCollection
		Dim objPanel As Panel

		Try
			objDock = UltraDockManager1.ControlPanes
			If objDock.Exists(name) Then
				If objDock(name).Control IsNot Nothing Then
					objPanel = objDock(name).Control
					For Each ctrl As Control In objPanel.Controls
						If ctrl.Name.ToLower = name.ToLower Then
							Return ctrl
						End If
					Next
				End If
			End If
			objDock = Nothing
			Return Nothing
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Iterates over an ArrayList copy because removing items from Controls while enumerating it
	''' would change the collection under the loop. Each control's layout is saved before it is
	''' removed and disposed. The pane stays registered.
	''' </summary>
	Private Sub CtrlRemove(ByVal pane As DockableControlPane)
		Dim objPanel As Panel

		Try
			If pane.Control IsNot Nothing Then
				objPanel = pane.Control
				For Each ctrl As Control In New System.Collections.ArrayList(objPanel.Controls)
					CtrlLayoutSave(ctrl)
					objPanel.Controls.Remove(ctrl)
					ctrl.Dispose()
				Next
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Empties every pane but keeps the panes themselves; errors are shown, not rethrown.
	''' </summary>
	Private Sub CtrlsRemove()
		Try
			For Each pane As DockableControlPane In UltraDockManager1.ControlPanes
				CtrlRemove(pane)
			Next
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' The Object parameter makes SaveLayout a late-bound call, resolved only at run time. Clearing
	''' _QuadaVo stops the form from keeping a reference to a control that CtrlRemove disposes next.
	''' </summary>
	Private Sub CtrlLayoutSave(ByVal ctrl As Object)
		Try
			If ctrl IsNot Nothing Then
				If TypeOf ctrl Is QuadaVo.QuadaVo Then
					ctrl.SaveLayout()
					_QuadaVo = Nothing
				End If
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Fills the parent with the control through a late-bound Dock assignment, then loads the saved
	''' layout for QuadaVo controls.
	''' </summary>
	Private Sub CtrlLayoutLoad(ByVal ctrl As Object)
		Try
			ctrl.Dock = DockStyle.Fill
			If ctrl IsNot Nothing Then
				If TypeOf ctrl Is QuadaVo.QuadaVo Then
					ctrl.LoadLayout()
				End If
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Does nothing when no control with this name is found in its pane.
	''' </summary>
	Private Sub CtrlUpdateByName(ByVal name As String)
		Try
			Dim ctrl As Control = CtrlGet(name)
			If ctrl Is Nothing Then Return
			CtrlUpdate(ctrl)
		Catch ex As Exception
			Throw
		End Try
	End Sub


	''' <summary>
	''' Passes the current _SelText to QuadaVo as its find conditions; other control types are
	''' ignored.
	''' </summary>
	Private Sub CtrlUpdate(ByVal ctrl As Control)
		Try
			If TypeOf ctrl Is QuadaVo.QuadaVo Then
				CType(ctrl, QuadaVo.QuadaVo).SetFindConditions(_SelText)
			End If
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Works only on an active row of band 0, the machine rows. It resolves the program from the
	''' row's PepsCall and picks one of three paths. A solidcuta.exe program gets a read-only grid
	''' over MelneNorPeps.DtPeps. A PluginExe program is started with a settings command and waited
	''' on. Any other program must be recognized by clsPluginM, or an info message is shown.
	''' </summary>
	Private Sub PluginProps()
		Try
			Dim row As UltraGridRow = UltraGrid1.ActiveRow

			If row Is Nothing Then Return
			If row.Band.Index <> 0 Then Return
			' A null PepsCall becomes an empty string before trimming. The "filename" entry of the
			' parsed call gives the program path.
			Dim strPrg As String = clsPeps.GetPrgCallDic(clsGlobal.NZ(row.Cells("PepsCall").Value, "").ToString.Trim)("filename")
			' This is a case-insensitive substring test, so any path containing solidcuta.exe
			' matches.
			If strPrg.IndexOf("solidcuta.exe", StringComparison.CurrentCultureIgnoreCase) > -1 Then
				Dim form As New dlgInfo With {.Name = "dlgInfoPeps", .Text = "PEPS", .Icon = clsGlobal.Rm.GetIcon("ToolPluginProps")}
				form.OK_Button.Visible = False
				Dim grid As New UltraGrid
				form.Panel1.Controls.Add(grid)
				grid.Dock = DockStyle.Fill
				grid.DataSource = MelneNorPeps.DtPeps
				grid.DisplayLayout.ViewStyle = ViewStyle.SingleBand
				grid.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
				grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.No
				grid.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
				grid.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
				' The dialog is modal, so Dispose runs only after it closes.
				form.ShowDialog(Me)
				form.Dispose()
			ElseIf strPrg.IndexOf("PluginExe", StringComparison.CurrentCultureIgnoreCase) > -1 Then
				Dim strPar As String = "/hwnd $(hwnd) /cmd settings"
				Dim ptr As IntPtr = ParentForm.Handle
				' Replaces every occurrence, compared as text. For a handle of 1234 the arguments
				' become "/hwnd 1234 /cmd settings".
				strPar = Replace(strPar, "$(hwnd)", ptr.ToString, 1, -1, CompareMethod.Text)
				strPrg = EvteVik.EvteVik.PathReplacePlaceholder(strPrg)
				clsGlobal.Pro.ShellWait(strPrg, strPar, ProcessWindowStyle.Normal)
				' Runs after ShellWait returns and enables the window whose handle was passed to
				' the program.
				If ptr <> IntPtr.Zero Then MelneNor.WinApi.EnableWindow(ptr)
			Else
				' PluginM ?
				If Not clsPluginM.IsPluginM(strPrg) Then
					MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_NoPluginM", "Einstellungen können nicht aufgerufen werden, da das Programm:'{0}' keine CAMMAN-Maschinen-Eweiterungsmodul ist!", strPrg), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
					Return
				End If
				Dim ds As New DataSet("CAMMAN")
				' Clone copies only the schema, so the plugin receives empty MACHINE and NCDATA
				' tables with the same columns. AcceptChanges leaves the DataSet with no pending
				' changes.
				ds.Tables.Add(_objDs.Tables.Item("MACHINE").Clone)
				ds.Tables.Add(_objDs.Tables.Item("NCDATA").Clone)
				ds.AcceptChanges()
				Dim plug As PluginMIface.IPlugin = clsPluginM.GetPluginM(strPrg)
				plug.Initialize(clsGlobal.LayoutSave)
				plug.AllUserSettingsShowDialog(Me, ds)
				' Sets LocalizedGlobal.RmE to the application's resource manager once the plugin
				' dialog has closed.
				GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

#End Region

#Region "Data functions"

	''' <summary>
	''' For each machine row, old errors are cleared, then each checked column is tested by a
	''' clsGlobal helper or CheckMachineExtra04. A non-empty message becomes that column's error,
	''' and the column caption is added to the row's summary. Child rows of five relations are
	''' checked the same way, and each child's lines are copied into the parent summary. An
	''' exception stops the loop, so later rows keep their earlier errors.
	''' </summary>
	Private Sub DataCheck()

		Try
			For Each drMachine As DataRow In _objDs.Tables("Machine").Rows
				' Clearing first means a value fixed since the last check loses its old error.
				drMachine.ClearErrors()
				Dim strError As New StringBuilder
				Dim strErrorSub As New StringBuilder
				Dim strMsg As String = String.Empty
				Dim cole As String = String.Empty
				Dim lev2 As String = String.Empty

				' PepsCall
				cole = "PepsCall" : strMsg = clsGlobal.CheckPrg(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' PepsDirectory
				cole = "PepsDirectory" : strMsg = clsGlobal.CheckDir(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' NcDirectory
				cole = "NcDirectory" : strMsg = clsGlobal.CheckDir(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' OptNcDirectory
				cole = "OptNcDirectory" : strMsg = clsGlobal.CheckDirSub(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' DncCall
				cole = "DncCall" : strMsg = clsGlobal.CheckPrg(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' NcExportDirectory
				cole = "NcExportDirectory" : strMsg = clsGlobal.CheckDir(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' ExportDirectory
				cole = "ExportDirectory" : strMsg = clsGlobal.CheckDir(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If

				' DataExtensions
				' PepsFileExtension
				cole = "PepsFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' PepsBakFileExtension
				cole = "PepsBakFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' PepsRefFileExtension
				cole = "PepsRefFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' PepsRefBakFileExtension
				cole = "PepsRefBakFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' NcFileExtension
				cole = "NcFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' SetFileExtension
				cole = "SetFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' DatFileExtension
				cole = "DatFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' NestFileExtension
				cole = "NestFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If
				' OptNcFileExtension
				cole = "OptNcFileExtension" : strMsg = clsGlobal.CheckExtention(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If

				' CheckOtherParameters
				' MachineExtra04
				cole = "MachineExtra04" : strMsg = CheckMachineExtra04(drMachine(cole).ToString)
				If strMsg.Length > 0 Then
					' Fehler
					drMachine.SetColumnError(cole, strMsg) : strError.AppendLine(drMachine.Table.Columns(cole).Caption)
				End If

				' MachineLocal
				lev2 = UltraGrid1.DisplayLayout.Bands("FK_MachineLocal_Machine").Header.Caption

				' ChildRowLoop
				For Each drMachineLocal As DataRow In drMachine.GetChildRows("FK_MachineLocal_Machine")
					drMachineLocal.ClearErrors()
					' Reset for each child row so its RowError lists only its own faults.
					strErrorSub.Clear()
					' PepsCall
					cole = "PepsCall" : strMsg = clsGlobal.CheckPrg(drMachineLocal(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineLocal.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineLocal.Table.Columns(cole).Caption)
					End If
					' NcDirectory
					cole = "NcDirectory" : strMsg = clsGlobal.CheckDir(drMachineLocal(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineLocal.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineLocal.Table.Columns(cole).Caption)
					End If
					' NcExportDirectory
					cole = "NcExportDirectory" : strMsg = clsGlobal.CheckDir(drMachineLocal(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineLocal.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineLocal.Table.Columns(cole).Caption)
					End If

					' A child with bad PepsCall and NcDirectory gets two lines, "band
					' caption.PepsCall caption" and "band caption.NcDirectory caption". The same
					' lines are added to the parent's summary.
					If strErrorSub.Length > 0 Then
						drMachineLocal.RowError = strErrorSub.ToString
						' The child text already ends in a line break, so AppendLine leaves a
						' blank line after each child block.
						strError.AppendLine(strErrorSub.ToString)
					End If
				Next

				' MachineLocalDnc
				lev2 = UltraGrid1.DisplayLayout.Bands("FK_MachineLocalDnc_Machine").Header.Caption

				' ChildRowLoop
				For Each drMachineLocalDnc As DataRow In drMachine.GetChildRows("FK_MachineLocalDnc_Machine")
					drMachineLocalDnc.ClearErrors()
					strErrorSub.Clear()
					' DncCall
					cole = "DncCall" : strMsg = clsGlobal.CheckPrg(drMachineLocalDnc(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineLocalDnc.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineLocalDnc.Table.Columns(cole).Caption)
					End If
					If strErrorSub.Length > 0 Then
						drMachineLocalDnc.RowError = strErrorSub.ToString
						strError.AppendLine(strErrorSub.ToString)
					End If
				Next

				' MachineDirJob
				lev2 = UltraGrid1.DisplayLayout.Bands("FK_MachineDirJob_Machine").Header.Caption

				' ChildRowLoop
				For Each drMachineDirJob As DataRow In drMachine.GetChildRows("FK_MachineDirJob_Machine")
					drMachineDirJob.ClearErrors()
					strErrorSub.Clear()
					' Dir
					cole = "Dir" : strMsg = clsGlobal.CheckDirSub(drMachineDirJob(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineDirJob.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineDirJob.Table.Columns(cole).Caption)
					End If
					If strErrorSub.Length > 0 Then
						drMachineDirJob.RowError = strErrorSub.ToString
						strError.AppendLine(strErrorSub.ToString)
					End If
				Next

				' MachineDirNc
				lev2 = UltraGrid1.DisplayLayout.Bands("FK_MachineDirNc_Machine").Header.Caption

				' ChildRowLoop
				For Each drMachineDirNc As DataRow In drMachine.GetChildRows("FK_MachineDirNc_Machine")
					drMachineDirNc.ClearErrors()
					strErrorSub.Clear()
					' Dir
					cole = "Dir" : strMsg = clsGlobal.CheckDirSub(drMachineDirNc(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineDirNc.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineDirNc.Table.Columns(cole).Caption)
					End If
					If strErrorSub.Length > 0 Then
						drMachineDirNc.RowError = strErrorSub.ToString
						strError.AppendLine(strErrorSub.ToString)
					End If
				Next

				' MachineDirOpt
				lev2 = UltraGrid1.DisplayLayout.Bands("FK_MachineDirOpt_Machine").Header.Caption

				' ChildRowLoop
				For Each drMachineDirOpt As DataRow In drMachine.GetChildRows("FK_MachineDirOpt_Machine")
					drMachineDirOpt.ClearErrors()
					strErrorSub.Clear()
					' Dir
					cole = "Dir" : strMsg = clsGlobal.CheckDirSub(drMachineDirOpt(cole).ToString)
					If strMsg.Length > 0 Then
						' Fehler
						drMachineDirOpt.SetColumnError(cole, strMsg) : strErrorSub.AppendLine(lev2 & "." & drMachineDirOpt.Table.Columns(cole).Caption)
					End If
					If strErrorSub.Length > 0 Then
						drMachineDirOpt.RowError = strErrorSub.ToString
						strError.AppendLine(strErrorSub.ToString)
					End If
				Next

				' RowError is set only when something failed; a clean row keeps the empty state
				' left by ClearErrors.
				If strError.Length > 0 Then
					drMachine.RowError = strError.ToString
				End If
			Next
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try

	End Sub

#End Region

#Region "Check DataValues"
	' checks
#Region "MachineExtra"
	''' <summary>
	''' An empty value passes. Any other value must be a primary key value in the Machine table,
	''' since Rows.Find looks rows up by primary key. The message has two lines: the quoted value,
	''' then the character with code point 8836 followed by the quoted caption of the Machine
	''' column.
	''' </summary>
	Private Function CheckMachineExtra04(ByVal sMachineExtra04 As String) As String
		Dim oErr As New StringBuilder

		If sMachineExtra04.Length > 0 AndAlso _objDs.Tables("Machine").Rows.Find(sMachineExtra04) Is Nothing Then
			oErr.AppendLine("! """ & sMachineExtra04 & """")
			oErr.AppendLine(Char.ConvertFromUtf32(8836) & " """ & _objDs.Tables("Machine").Columns("Machine").Caption & """")
		End If

		' Trims the trailing line feed and carriage return left by AppendLine. A valid value
		' returns an empty string, which DataCheck treats as no error.
		Return oErr.ToString.TrimEnd(vbLf).TrimEnd(vbCr)
	End Function
#End Region
#End Region

#Region "myProperties"
#End Region

End Class
