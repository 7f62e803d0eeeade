' Maintains a list of external programs (addins) in an editable grid bound to a clsDsAddins
' dataset, which is read at load and written back as XML after the user confirms. Load builds the
' UI in a fixed order: dock manager, toolbars, status strip, grid binding, localization, then
' data. Every toolbar and menu click arrives in one handler keyed by tool key, which calls the
' data, import/export, check and addin routines further down. A find/replace side pane is created
' only when needed and is disposed when closed, saving its layout first. Closing the form offers
' to save pending changes and can be cancelled; it also persists the dock, toolbar and grid
' layouts as per-user XML files named after the form.
Imports System.Data.Common
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Imports QuadaVo
Imports MelneNor
Imports EvteVik.EvteVik

Public Class frmAddins
  ''' <summary>
  ''' Keeps the toolbar event helper for the form's lifetime; it is created last in UltraTbsMngInit,
  ''' after the restore point.
  ''' </summary>
  Private _UTbsMngEvent As UTbsMngEvent
  ''' <summary>
  ''' The single dataset behind the grid's "Addin" member; created in Load before UltraGridInit
  ''' binds to it and disposed in FormClosing.
  ''' </summary>
  Private _objDs As clsDsAddins
  ''' <summary>
  ''' Hand-off between BeforeRowsDeleted, which computes the visible index to activate, and
  ''' AfterRowsDeleted, which uses it and resets it to 0.
  ''' </summary>
  Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
  ''' <summary>
  ''' Grid text captured by the find/replace tool just before the pane is shown, then passed to the
  ''' pane control by CtrlUpdate.
  ''' </summary>
  Private _SelText As String = Nothing

  ''' <summary>
  ''' Set by CtrlCreate when the find/replace control is built and cleared by CtrlLayoutSave when it
  ''' is removed, so it refers only to a live control.
  ''' </summary>
  Private WithEvents _QuadaVo As QuadaVo.QuadaVo = Nothing
  ''' <summary>
  ''' File chosen in admin mode by DataLoad; DataSave writes there instead of the default addin file
  ''' only while it is non-empty.
  ''' </summary>
  Private _XmlFile As String = ""
  ''' <summary>
  ''' Gates the file prompt in DataLoad and the save-target override in DataSave.
  ''' </summary>
  Private _IsAdmin As Boolean = False

  Private Sub frmAddins_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      ' Saving must come first: with Cancel chosen in its prompt, DataSave leaves the changes
      ' pending, and the check below then keeps the form open.
      DataSave()
      ' Changes still pending after DataSave mean the prompt was cancelled, so the form stays open.
      If _objDs IsNot Nothing AndAlso _objDs.HasChanges Then
        e.Cancel = True
        Exit Sub
      End If
      ' FormClosing: ja; Designer: nein
      If clsGlobal.bolLayoutRemove = False AndAlso _
          clsGlobal.LayoutSave Then
        Dim strF As String = ""
        ' The file names built here must match those read back in UltraDockManagerInit,
        ' UltraTbsMngInit and UltraGridInit, or a saved layout is never restored.
        strF = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
        UltraDockManager1.SaveAsXML(strF)
        strF = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
        UltraToolbarsManager1.SaveAsXml(strF, True)
        strF = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
        UltraGrid1.DisplayLayout.SaveAsXml(strF)
        ' The filter row height is stored separately in user settings and reapplied by
        ' UltraGridInit only when greater than zero.
        clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
      End If
      ' Removes and disposes the pane controls, saving their layouts, before the dataset is
      ' disposed.
      CtrlsRemove()
      _objDs.Dispose()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub frmAddins_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Try
      Me.Icon = clsGlobal.Rm.GetIcon("ToolAddins")

      ' Must exist before UltraGridInit binds the grid and before FormLocalize calls its Localize.
      _objDs = New clsDsAddins()

      UltraDockManagerInit()      ' Muß nach Constructor aufgerufen werden; MDI-Form ist bereit
      UltraTbsMngInit()           ' Muß nach UltraDockManagerInit() aufgerufen werden
      StatusStripInit()
      UltraGridInit()
      FormLocalize()
      ' Data is loaded last, after the grid is bound and localized, so the rows appear in the
      ' configured layout.
      DataLoad()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    Try
      ' Each key compared here must match a key registered in UltraTbsMngInit; a key with no
      ' branch does nothing.
      If e.Tool.Key <> "" Then
        If e.Tool.Key = "ToolCustomize" Then
          UltraToolbarsManager1.Customize()
        ElseIf e.Tool.Key = "ToolTableView" Then
          ' The state button's Checked value picks table or detail layout.
          If CType(e.Tool, StateButtonTool).Checked Then
            UGrid.ToggleLayout(UltraGrid1, 5, UGrid.enumGridLayoutMode.Table)
          Else
            UGrid.ToggleLayout(UltraGrid1, 5, UGrid.enumGridLayoutMode.Detail)
          End If
        ElseIf e.Tool.Key = "ToolOpen" Then
          DataLoad()
        ElseIf e.Tool.Key = "ToolSave" Then
          DataSave()
        ElseIf e.Tool.Key = "ToolRowCopy" Then
          RowCopy()
        ElseIf e.Tool.Key = "ToolImport" Then
          DataImport()
        ElseIf e.Tool.Key = "ToolExport" Then
          DataExport()
        ElseIf e.Tool.Key = "ToolDataCheck" Then
          DataCheck()
        ElseIf e.Tool.Key = "ToolFilterOff" Then
          UGrid.ClearAllFilters(UltraGrid1)
          UGrid.AfterClearAllFilters(UltraGrid1)
          StatusStripText()
        ElseIf e.Tool.Key = "ToolSortOff" Then
          UGrid.ClearAllSortedColumns(UltraGrid1)
          StatusStripText()
        ElseIf e.Tool.Key = "ToolFindReplace" Then
          ' The selection is read before the pane is shown, because showing the pane may move
          ' focus away from the grid.
          _SelText = UGrid.SelText(UltraGrid1)
          CtrlShow("QuadaVo")
          ' If the pane's control has not been created yet, CtrlGet finds nothing and the find
          ' conditions are not set.
          CtrlUpdateByName("QuadaVo")
        ElseIf e.Tool.Key = "ToolClose" Then
          Me.Close()
        ElseIf e.Tool.Key = "ToolPropertyColumns" Then
          UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Detail, 0)
        ElseIf e.Tool.Key = "ToolPropertyGrid" Then
          UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Detail, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
        ElseIf e.Tool.Key = "ToolAddinImage" Then
          AddinImage()
        ElseIf e.Tool.Key = "ToolPluginProps" Then
          PluginProps()
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
    Try
      ' Alle Rows in Normal-Zeilen-Farben zurücksetzen
      Dim ugr As UltraWinGrid.UltraGrid = DirectCast(sender, UltraWinGrid.UltraGrid)
      UGrid.ChangeActiveRowAppearance(ugr, clsGlobal.StA)
      sender = ugr
      StatusStripText()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
    Try
      With UltraGrid1
        ' Reactivates the row just above the first deleted one, using the index computed in
        ' BeforeRowsDeleted.
        .ActiveRow = .Rows.GetRowAtVisibleIndex(_RowVisibleIndexAfterRowsDeleted)
        _RowVisibleIndexAfterRowsDeleted = 0
      End With
      StatusStripText()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
    Try
      ' Alle Rows in Normal-Zeilen-Farben zurücksetzen
      Dim ugr As UltraWinGrid.UltraGrid = DirectCast(sender, UltraWinGrid.UltraGrid)
      UGrid.ChangeActiveRowAppearance(ugr, clsGlobal.StA)
      sender = ugr
      StatusStripText()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
    Try
      ' Starting from the row count means any selected row gives a smaller index; with no selected
      ' rows the result becomes count minus one.
      Dim currentRowVisibleIndex As Integer = UltraGrid1.Rows.Count
      For Each gr As UltraWinGrid.UltraGridRow In UltraGrid1.Selected.Rows
        If gr.VisibleIndex < currentRowVisibleIndex Then
          currentRowVisibleIndex = gr.VisibleIndex
        End If
      Next
      ' Steps back one row from the lowest selected index. Example: selected rows at visible
      ' indices 4 and 6 give 4, then 3, so the row above the block becomes active; deleting from
      ' index 0 gives -1, which is clamped to 0.
      currentRowVisibleIndex -= 1
      If currentRowVisibleIndex < 0 Then
        currentRowVisibleIndex = 0
      End If
      ' Wird in UltraGrid1.AfterRowsDeleted() zum Setzen von ActiveRow verwendet
      _RowVisibleIndexAfterRowsDeleted = currentRowVisibleIndex
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
    Try
      ' Each cell button column opens its own editor; the value is written back only when the
      ' dialog returns OK, so Cancel leaves the cell unchanged.
      If e.Cell.Column.Key = "Extensions" Then
        ' The list editor splits and joins the text on ";" for extensions, while the Parameter
        ' branch uses a space.
        Dim f As New GalbeVex.dlgStrArray(e.Cell.Column.Header.Caption, e.Cell.Text, ";")
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
          e.Cell.Value = f.EditText
        End If
        f.Dispose()
        f = Nothing
      ElseIf e.Cell.Column.Key = "Path" Then
        Dim f = New OpenFileDialog
        ' Turning off the existence check lets a path be typed that does not exist yet, for
        ' example one that still holds placeholders.
        f.CheckFileExists = False
        f.Filter = clsGlobal.Rm.GetString("OFD_Filter_frmAddins_Path", "Dateien|*.exe;*.ppt|Alle Dateien|*.*")
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
          e.Cell.Value = f.FileName
        End If
        f.Dispose()
        f = Nothing
      ElseIf e.Cell.Column.Key = "Parameter" Then
        Dim f = New GalbeVex.dlgStrArray(e.Cell.Column.Header.Caption, e.Cell.Text, " ")
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
          e.Cell.Value = f.EditText
        End If
        f.Dispose()
        f = Nothing
      ElseIf e.Cell.Column.Key = "Image" Then
        Dim img As System.Drawing.Image = Nothing
        ' An empty cell gets a blank 24 by 24 bitmap so the image editor always has an image to
        ' work on; otherwise the stored bytes are converted back into an Image.
        If e.Cell.Value Is DBNull.Value Then
          Dim width As Integer = 24
          Dim height As Integer = 24
          img = New Bitmap(width, height)
        Else
          Dim converter As New ImageConverter
          img = DirectCast(converter.ConvertFrom(e.Cell.Value), System.Drawing.Image)
        End If
        Dim dlg As New Infragistics.Win.UltraWinToolbars.CustomizeDialogImageEditor(img)
        dlg.Owner = Me
        dlg.ShowDialog()
        ' The edited image is stored back as a byte array only when the editor reports a change
        ' and the user answers Yes.
        If dlg.IsModified Then
          If MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Save", "Änderungen speichern?"), _
                        MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
                        clsGlobal.Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Yes Then
            Dim converter As New ImageConverter
            e.Cell.Value = converter.ConvertTo(dlg.Image, GetType(Byte()))
          End If
        End If
        dlg.Dispose()
      ElseIf e.Cell.Column.Key = "Template" Then
        Dim f = New OpenFileDialog
        f.CheckFileExists = False
        f.Filter = clsGlobal.Rm.GetString("OFD_Filter_frmAddins_Template", "All Files|*.*")
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then
          e.Cell.Value = f.FileName.ToString
        End If
        f.Dispose()
        f = Nothing
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
    Try
      ' http://msdn.microsoft.com/en-us/library/cc470878.aspx
      Dim ugr As UltraWinGrid.UltraGrid = DirectCast(sender, UltraWinGrid.UltraGrid)
      Dim uie As UIElement
      ' The element under the mouse when the button was released decides which popup, if any,
      ' appears.
      uie = ugr.DisplayLayout.UIElement.LastElementEntered
      If uie Is Nothing Then
        Exit Sub
      End If

      ' Test, ob der Spaltenname angeklickt wurde 
      Dim col As UltraWinGrid.ColumnHeader = CType(uie.GetContext(GetType(UltraWinGrid.ColumnHeader)), UltraWinGrid.ColumnHeader)
      Dim cell As UltraWinGrid.UltraGridCell
      cell = CType(uie.GetContext(GetType(UltraWinGrid.UltraGridCell)), UltraWinGrid.UltraGridCell)
      ' A click outside any cell ends edit mode, so a pending edit is committed or rejected before
      ' any menu action.
      If cell Is Nothing Then
        ugr.PerformAction(UltraWinGrid.UltraGridAction.ExitEditMode)
      End If

      ' Testen, ob daneben geklickt wurde
      If TypeOf uie Is UltraWinGrid.RowSelectorHeaderUIElement Or _
          TypeOf uie Is UltraWinGrid.RowColRegionIntersectionUIElement Then
        If e.Button = Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
        End If
      ElseIf TypeOf uie Is UltraWinGrid.RowSelectorUIElement Then
        If e.Button = Windows.Forms.MouseButtons.Right Then
          Dim r As UltraWinGrid.UltraGridRow = ugr.ActiveRow
          If r Is Nothing Then
            Exit Sub
          End If

          ' The row menu is offered only for top-band rows, the band the addin tools act on.
          If r.Band.Index = 0 Then
            UltraToolbarsManager1.ShowPopup("MenuPopupRows")
          End If
        Else
          ' LeaveEditMode und Beenden des EditModus, damit Eingabe getestet wird
          UltraGrid1.UpdateData()
        End If
      ElseIf TypeOf uie Is Infragistics.Win.TextUIElement And Not col Is Nothing Then
        If e.Button = Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
    Try
      ' A cancelled or committed cell edit clears the error marking that the Error handler may
      ' have set.
      UGrid.SetUgError(e.Cell, Nothing)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
    Try
      UGrid.SetUgError(e.Cell, Nothing)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
    Try
      UGrid.SetUgError(e.Row, Nothing)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
    Try
      ' Hier sind Eintragungen möglich, die das Update verhindern, s. Msg-Demo-Folie
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_CellChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
    Try
      If Not e.Cell.IsDataCell Then
        Exit Sub
      End If

      ' When an edited cell is typed back to its original value, its error marking is cleared with
      ' an empty text; exceptions in this handler are swallowed on purpose.
      If e.Cell.DataChanged AndAlso e.Cell.Value.Equals(e.Cell.OriginalValue) Then
        UGrid.SetUgError(e.Cell, "")
      End If
    Catch ex As Exception
      ' Bei Error gibt es kein Feedback
    End Try
  End Sub

  Private Sub UltraGrid1_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
    Try
      ' The data error text goes to the cell when one is known, otherwise to the row, so the user
      ' sees it inline.
      If e.DataErrorInfo IsNot Nothing Then
        If e.DataErrorInfo.Cell IsNot Nothing Then
          UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
        ElseIf e.DataErrorInfo.Row IsNot Nothing Then
          UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
        End If
      End If
      e.Cancel = True ' Fehlerdialog unterdrücken
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region "Event Functions"

#Region "Ultra Dock Manager"
  Private Sub UltraDockManagerInit()
    Try
      ' Runs before any layout load so that the dock manager's thread warning is suppressed first.
      UDockMng.SuspendSTAThreadWarning(UltraDockManager1)
      Dim strFile As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
      ' A saved per-user dock layout wins; the drag style is set only when there is none.
      If IO.File.Exists(strFile) Then
        UltraDockManager1.LoadFromXML(strFile)
      Else
        UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Ultra Toolbars Manager"
  Private Sub UltraTbsMngInit()
    Try
      ' Tool definitions keyed by tool key: tool type, display style, shortcut and, for popup
      ' menus, the list of contained tool keys.
      Dim dicT As New Dictionary(Of String, cUT)
      dicT.Add("ToolCustomize", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.F4, False, Nothing))
      dicT.Add("ToolTableView", New cUT(enumToolType.StateButton, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolOpen", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolSave", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolRowCopy", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolImport", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolExport", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolDataCheck", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolFilterOff", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolSortOff", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolFindReplace", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolClose", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolPropertyColumns", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolPropertyGrid", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolAddinImage", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
      dicT.Add("ToolPluginProps", New cUT(enumToolType.Button, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))

      ' Popup menus reference tools by key only, so every key listed in them must also be defined
      ' above.
      dicT.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, _
              New List(Of cUTP)(New cUTP() _
          {New cUTP("ToolSortOff", DefaultableBoolean.Default) _
          })))

      dicT.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, _
              New List(Of cUTP)(New cUTP() _
          {New cUTP("ToolSortOff", DefaultableBoolean.Default) _
          , New cUTP("ToolPropertyColumns", DefaultableBoolean.True) _
          , New cUTP("ToolPropertyGrid", DefaultableBoolean.Default) _
          })))

      dicT.Add("MenuPopupRows", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, _
              New List(Of cUTP)(New cUTP() _
          {New cUTP("ToolAddinImage", DefaultableBoolean.Default) _
          , New cUTP("ToolPluginProps", DefaultableBoolean.True) _
          })))

      Dim dicB As New Dictionary(Of String, cUB)
      ' The single docked toolbar on the right; the order of its list sets the order of its tools.
      dicB.Add("TbBar", New cUB(DockedPosition.Right, -1, -1, False, False, _
              New List(Of cUTP)(New cUTP() _
          {New cUTP("ToolTableView", DefaultableBoolean.True) _
          , New cUTP("ToolOpen", DefaultableBoolean.True) _
          , New cUTP("ToolSave", DefaultableBoolean.Default) _
          , New cUTP("ToolPluginProps", DefaultableBoolean.True) _
          , New cUTP("ToolRowCopy", DefaultableBoolean.True) _
          , New cUTP("ToolImport", DefaultableBoolean.True) _
          , New cUTP("ToolExport", DefaultableBoolean.Default) _
          , New cUTP("ToolDataCheck", DefaultableBoolean.True) _
          , New cUTP("ToolFilterOff", DefaultableBoolean.True) _
          , New cUTP("ToolFindReplace", DefaultableBoolean.True) _
          , New cUTP("ToolCustomize", DefaultableBoolean.True) _
          , New cUTP("ToolClose", DefaultableBoolean.True) _
          })))

      Dim dicR As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

      Dim l As New List(Of String)(New String() {"ToolPluginProps", "ToolSave"})

      ' The layout file passed here is the same one FormClosing writes, so a customised toolbar
      ' persists per user.
      UTbsMng.Init(UltraToolbarsManager1, dicT, dicB, dicR, _
          PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1")), l)
      UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
      UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

      ' The restore point is taken after setup and localization, so it reflects the configured
      ' toolbars.
      UltraToolbarsManager1.CreateRestorePoint()
      _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds three ribbon tabs (File, Tool, Layout), each a dictionary of named groups listing the
  ''' tool keys they show; tools reuse the definitions from UltraTbsMngInit.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
    Dim dicRT As New Dictionary(Of String, cURT)

    Dim dicGFile As New Dictionary(Of String, cURTG)
    dicGFile.Add("RibbonTabFile_Common", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolOpen", DefaultableBoolean.False) _
        , New cUTP("ToolClose", DefaultableBoolean.False) _
        })))
    dicGFile.Add("RibbonTabFile_Export", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolExport", DefaultableBoolean.False) _
        })))
    dicGFile.Add("RibbonTabFile_Import", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolImport", DefaultableBoolean.False) _
        , New cUTP("ToolAddinImage", DefaultableBoolean.False) _
        })))
    dicRT.Add("RibbonTabFile", New cURT(False, dicGFile))

    Dim dicGTool As New Dictionary(Of String, cURTG)
    dicGTool.Add("RibbonTabTool_Edit", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolRowCopy", DefaultableBoolean.False) _
        , New cUTP("ToolSave", DefaultableBoolean.False) _
        , New cUTP("ToolDataCheck", DefaultableBoolean.False) _
        , New cUTP("ToolPluginProps", DefaultableBoolean.False) _
        })))
    dicGTool.Add("RibbonTabTool_Filter", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolSortOff", DefaultableBoolean.False) _
        , New cUTP("ToolFilterOff", DefaultableBoolean.False) _
        })))
    dicGTool.Add("RibbonTabTool_Find", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolFindReplace", DefaultableBoolean.False) _
        })))
    dicRT.Add("RibbonTabTool", New cURT(False, dicGTool))

    Dim dicGLayout As New Dictionary(Of String, cURTG)
    dicGLayout.Add("RibbonTabLayout_Common", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolPropertyColumns", DefaultableBoolean.False) _
        , New cUTP("ToolPropertyGrid", DefaultableBoolean.False) _
        })))
    dicGLayout.Add("RibbonTabLayout_Table", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolTableView", DefaultableBoolean.False) _
        })))
    dicGLayout.Add("RibbonTabLayout_Menu", New cURTG(False, _
            New List(Of cUTP)(New cUTP() _
        {New cUTP("ToolCustomize", DefaultableBoolean.False) _
        })))
    dicRT.Add("RibbonTabLayout", New cURT(False, dicGLayout))

    Return dicRT
  End Function
#End Region

#Region "Ultra Status Strip"
  ''' <summary>
  ''' Adds four status panels; StatusStripText looks them up by these Name values, so renaming one
  ''' here breaks the text update.
  ''' </summary>
  Private Sub StatusStripInit()
    Try
      Dim statusPanel As System.Windows.Forms.ToolStripStatusLabel = Nothing
      statusPanel = New System.Windows.Forms.ToolStripStatusLabel
      With statusPanel
        .Name = "Status"
        ' Spring lets the first panel take all remaining width, pushing the other three to the
        ' right.
        .Spring = True
        .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        .Text = ""
      End With
      Me.StatusStrip1.Items.Add(statusPanel)
      statusPanel = New System.Windows.Forms.ToolStripStatusLabel
      With statusPanel
        .Name = "Select"
        .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        .Text = ""
        .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
      End With
      Me.StatusStrip1.Items.Add(statusPanel)
      statusPanel = New System.Windows.Forms.ToolStripStatusLabel
      With statusPanel
        .Name = "Filter"
        .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        .Text = ""
        .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
      End With
      Me.StatusStrip1.Items.Add(statusPanel)
      statusPanel = New System.Windows.Forms.ToolStripStatusLabel
      With statusPanel
        .Name = "Sort"
        .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        .Text = ""
        .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
      End With
      Me.StatusStrip1.Items.Add(statusPanel)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub StatusStripText()
    Try
      ' VisibleIndex is zero-based, so one is added and the first row shows as 1. With no active
      ' row the value is 0.
      Dim a As Integer = 0
      If UltraGrid1.ActiveRow IsNot Nothing Then
        a = UltraGrid1.ActiveRow.VisibleIndex + 1
      End If
      With StatusStrip1
        ' Shows the current position against the rows left after filtering. Example: the third
        ' visible row of 7 filtered-in rows gives 3 and 7.
        .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", _
            New Object() {a, UltraGrid1.Rows.FilteredInRowCount})
        .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", _
            New Object() {UltraGrid1.Selected.Rows.Count})
        .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", _
            New Object() {UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0})
        .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", _
            New Object() {UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count})
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Ultra Grid"
  Private Sub UltraGridInit()
    Try
      Dim strF As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
      ' With a saved layout the grid is bound first and the XML layout applied afterwards; without
      ' one, every grid setting is configured here.
      If IO.File.Exists(strF) Then
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""
          ' Binding must come before loading the layout, which refers to the bound band's columns.
          .SetDataBinding(_objDs, "Addin")
          .DisplayLayout.LoadFromXml(strF)
          Dim rowheight As Integer = CInt(clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", 0))
          If rowheight > 0 Then
            .DisplayLayout.Rows.FilterRow.Height = rowheight
          End If
          ' UltraGridLocalize
          .DisplayLayout.Bands(0).Columns("Image").Editor = New Infragistics.Win.EmbeddableImageRenderer
          ' UltraGridInit
          UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StA)
          UGrid.UseFixedHeaders(UltraGrid1)
          .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
        End With
      Else
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""
          ' UltraGridInit
          .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
          .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
          ' New addins are entered through the template row at the bottom of the grid.
          .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.TemplateOnBottom
          .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
          .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
          .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
          .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
          .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
          .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
          .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
          .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
          .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
          .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
          .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinGroup
          .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
          .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
          .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
          .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
          .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.ComboBoxPlusCustomOption
          .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
          .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
          ' Filters take effect while the filter cell value changes, not only when leaving the
          ' cell.
          .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
          .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
          UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
          .DisplayLayout.MaxColScrollRegions = 1
          .DisplayLayout.MaxRowScrollRegions = 1
          '
          .DisplayLayout.ValueLists.Clear()
          .DisplayLayout.ValueLists.Add("AddinShow")
          ' The eight captions are every sum of the values 1, 2 and 4, each standing for one item
          ' in the caption. Example: 5 = 1 + 4, shown as "CAMMAN; Nesten"; 0 shows as disabled.
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(0, clsGlobal.Rm.GetString("AddinShow_0", "0 - Deaktiviert"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(1, clsGlobal.Rm.GetString("AddinShow_1", "1 - CAMMAN"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(2, clsGlobal.Rm.GetString("AddinShow_2", "2 - Dateien"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(3, clsGlobal.Rm.GetString("AddinShow_3", "3 - CAMMAN; Dateien"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(4, clsGlobal.Rm.GetString("AddinShow_4", "4 - Nesten"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(5, clsGlobal.Rm.GetString("AddinShow_5", "5 - CAMMAN; Nesten"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(6, clsGlobal.Rm.GetString("AddinShow_6", "6 - Dateien; Nesten"))
          .DisplayLayout.ValueLists("AddinShow").ValueListItems.Add(7, clsGlobal.Rm.GetString("AddinShow_7", "7 - CAMMAN; Dateien; Nesten"))
          .DisplayLayout.ValueLists.Add("AddinWinStyle")
          .DisplayLayout.ValueLists("AddinWinStyle").ValueListItems.Add(0, clsGlobal.Rm.GetString("AddinWinStyle_0", "0 - Normal"))
          .DisplayLayout.ValueLists("AddinWinStyle").ValueListItems.Add(1, clsGlobal.Rm.GetString("AddinWinStyle_1", "1 - Verdeckt"))
          .DisplayLayout.ValueLists("AddinWinStyle").ValueListItems.Add(2, clsGlobal.Rm.GetString("AddinWinStyle_2", "2 - Minimiert"))
          .DisplayLayout.ValueLists("AddinWinStyle").ValueListItems.Add(3, clsGlobal.Rm.GetString("AddinWinStyle_3", "3 - Maximiert"))
          .DisplayLayout.ValueLists.Add("AddinCallMode")
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(0, clsGlobal.Rm.GetString("AddinCallMode_0", "0 - Neuer Prozess"))
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(1, clsGlobal.Rm.GetString("AddinCallMode_1", "1 - Prozess öffnen"))
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(2, clsGlobal.Rm.GetString("AddinCallMode_2", "2 - Prozessende abwarten und Daten aktualisieren"))
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(3, clsGlobal.Rm.GetString("AddinCallMode_3", "3 - Prozessende abwarten und Datensatz aktualisieren"))
          '
          .SetDataBinding(_objDs, "Addin")
          .DisplayLayout.Bands(0).Columns("Path").Style = UltraWinGrid.ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("Show").Style = UltraWinGrid.ColumnStyle.DropDownList
          .DisplayLayout.Bands(0).Columns("Show").ValueList = .DisplayLayout.ValueLists("AddinShow")
          .DisplayLayout.Bands(0).Columns("Extensions").Style = UltraWinGrid.ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("Parameter").Style = UltraWinGrid.ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("Image").Style = UltraWinGrid.ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("Image").Editor = New Infragistics.Win.EmbeddableImageRenderer
          .DisplayLayout.Bands(0).Columns("Template").Style = UltraWinGrid.ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("WinStyle").Style = UltraWinGrid.ColumnStyle.DropDownList
          .DisplayLayout.Bands(0).Columns("WinStyle").ValueList = .DisplayLayout.ValueLists("AddinWinStyle")
          .DisplayLayout.Bands(0).Columns("CallMode").Style = UltraWinGrid.ColumnStyle.DropDownList
          .DisplayLayout.Bands(0).Columns("CallMode").ValueList = .DisplayLayout.ValueLists("AddinCallMode")
          UGrid.UseFixedHeaders(UltraGrid1)
        End With
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Form Localization"
  Private Sub FormLocalize()
    Try
      Me.Text = clsGlobal.Rm.GetString("frmAddins_Text", "Externe Programme")
      UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
      ' The dataset localizes its own captions; DataCheck's row errors later use these captions.
      _objDs.Localize()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Data File"
  Private Sub DataLoad()
    Try
      Me.UseWaitCursor = True
      ' The dataset's own load runs first; admin mode can then replace its contents from a chosen
      ' file.
      _objDs.DataLoad()

      If _IsAdmin Then
        Dim ofd As New OpenFileDialog
        ofd.Filter = "XML Files (*.xml)|*.xml"
        ofd.FilterIndex = 0
        ofd.DefaultExt = "xml"
        If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
          _XmlFile = ofd.FileName
          ' The old rows are cleared and AcceptChanges follows, so freshly loaded rows count as
          ' unchanged and no save prompt appears for them.
          _objDs.Clear()
          If IO.File.Exists(_XmlFile) Then
            _objDs.ReadXml(_XmlFile)
          End If
          _objDs.AcceptChanges()
        Else
          ' Cancelling the dialog clears the chosen file, so DataSave writes to the default addin
          ' file.
          _XmlFile = ""
        End If
        ofd.Dispose()
        ofd = Nothing
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub

  Private Sub DataSave()
    Try
      ' Ending edit mode and updating the data pushes an edit still open in the grid into the
      ' dataset; without it HasChanges would miss the edit.
      UltraGrid1.PerformAction(UltraWinGrid.UltraGridAction.ExitEditMode)
      UltraGrid1.UpdateData()
      If _objDs Is Nothing Then
        Exit Sub
      End If
      If _objDs.HasChanges = False Then
        Exit Sub
      End If
      Me.UseWaitCursor = True

      ' Whitespace in changed values is trimmed before the prompt, so the saved data is the
      ' trimmed version.
      UGrid.RemoveWhitespaceModifiedDs(_objDs, True, False)
      Select Case MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Save", "Änderungen speichern?"), _
              MsgBoxStyle.YesNoCancel, _
              clsGlobal.Rm.GetString("Msg_Question", "Frage"))
        Case MsgBoxResult.Yes
          Dim strF As String = clsGlobal.GetFileAddins()
          If _IsAdmin And _XmlFile.Length > 0 Then
            strF = _XmlFile
          End If
          ' The schema is written along with the data, so the file can be read back with its
          ' column types.
          _objDs.WriteXml(strF, XmlWriteMode.WriteSchema)
          _objDs.AcceptChanges()
        Case MsgBoxResult.No
          ' Answering No discards all pending edits; Cancel keeps them, which FormClosing reads as
          ' a reason to stay open.
          _objDs.RejectChanges()
        Case MsgBoxResult.Cancel
      End Select
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub
#End Region

#Region "Data Import/Export"
  Private Sub DataImport()
    Try
      If _objDs Is Nothing Then
        Exit Sub
      End If

      ' Commits an open grid edit before merging, so the edit is not overwritten by the merge.
      UltraGrid1.UpdateData()

      Dim strTitle As String = clsGlobal.Rm.GetString("OFD_Text", "{0}- Datei wählen", New Object() {"XML"})
      Dim strFilter As String = clsGlobal.Rm.GetString("OFD_Filter", "Datei (*.{0})|*.{0}", New Object() {"xml"})
      Dim strF As String = ""
      Dim ofd As New OpenFileDialog
      Dim ds As clsDsAddins
      With ofd
        .Title = strTitle
        .Filter = strFilter
        If .ShowDialog() = Windows.Forms.DialogResult.OK Then
          strF = .FileName
        Else
          ofd.Dispose()
          Exit Sub
        End If
      End With
      ofd.Dispose()

      Me.UseWaitCursor = True
      ds = New clsDsAddins
      ds.ReadXml(strF)

      ' The file is read into a separate dataset and merged, so the current rows stay and the
      ' imported rows are added into the same table.
      _objDs.Merge(ds)
      ds = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub

  Private Sub DataExport()
    Try
      If _objDs Is Nothing Then Exit Sub
      UltraGrid1.UpdateData()

      ' Keine Zeilen sichtbar
      If UltraGrid1.Rows.FilteredInRowCount = 0 Then
        Exit Sub
      End If

      Dim strTitle As String = clsGlobal.Rm.GetString("SFD_Text", "{0}- Datei wählen", New Object() {"XML"})
      Dim strFilter As String = clsGlobal.Rm.GetString("SFD_Filter", "Datei (*.{0})|*.{0}", New Object() {"xml"})
      Dim strF As String = ""
      Dim sfd As New SaveFileDialog
      Dim ds As clsDsAddins
      With sfd
        .Title = strTitle
        .Filter = strFilter
        If .ShowDialog() = Windows.Forms.DialogResult.OK Then
          strF = .FileName
        Else
          sfd.Dispose()
          Exit Sub
        End If
      End With
      sfd.Dispose()

      Me.UseWaitCursor = True
      ds = New clsDsAddins
      With UltraGrid1
        ' With no selection every filtered-in data row is exported; with a selection only the
        ' selected rows are exported, whatever the filter.
        If .Selected.Rows.Count = 0 Then
          For Each r As UltraWinGrid.UltraGridRow In .Rows.GetFilteredInNonGroupByRows
            ' Group-by rows and filtered-out rows are skipped, so only visible data rows are
            ' written.
            If r.IsDataRow And Not r.IsFilteredOut Then
              Dim dr As DataRow = ds.Tables(0).NewRow
              ' ListObject is the bound DataRowView, whose Row is the table row shown in the
              ' grid. ItemArray copies the values, not the row.
              dr.ItemArray = DirectCast(r.ListObject, DataRowView).Row.ItemArray
              ds.Tables(0).Rows.Add(dr)
            End If
          Next
        Else
          For Each r As UltraWinGrid.UltraGridRow In .Selected.Rows
            Dim dr As DataRow = ds.Tables(0).NewRow
            dr.ItemArray = DirectCast(r.ListObject, DataRowView).Row.ItemArray
            ds.Tables(0).Rows.Add(dr)
          Next
        End If
      End With
      ' Unlike DataSave, the export is written without a schema.
      ds.WriteXml(strF)
      ds = Nothing
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub
#End Region

#Region "Pane"
  Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
    Try
      ' A pane restored from the saved dock layout has no control yet, so an empty Panel is
      ' attached to give PaneDisplayed a place for the real control.
      If e.CreatedAutomatically = False AndAlso _
          TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then
        Dim d = DirectCast(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane)
        If d.Control Is Nothing Then
          Dim p As New Panel
          p.Name = "Panel_" & d.Key
          p.Parent = Me
          d.Control = p
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraDockManager1_PaneDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
    Try
      If e.Pane.Control IsNot Nothing Then
        ' The control is created lazily the first time an empty panel is displayed; a key
        ' CtrlCreate does not know closes the pane again.
        If CType(e.Pane.Control, Panel).Controls.Count = 0 Then
          Dim newCtrl As Control = CtrlCreate(e.Pane.Key)
          If newCtrl IsNot Nothing Then
            CType(e.Pane.Control, Panel).Controls.Add(newCtrl)
            CtrlLayoutLoad(newCtrl)
          Else
            e.Pane.Close()
          End If
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraDockManager1_PaneHidden(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
    Try
      ' Only a closed pane has its control disposed; a merely hidden pane keeps its control and
      ' state.
      If e.Pane.Closed Then
        CtrlRemove(e.Pane)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Grid KeyDown"
  Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles UltraGrid1.KeyDown
    Try
      ' Ctrl+A selects all rows through the shared helper.
      If e.Control And e.KeyCode = Keys.A Then
        UGrid.SelectAll(UltraGrid1)
      ElseIf e.KeyCode = Keys.Return Then
        ' Return saves only when the shared key handler reports the save mode.
        If UGrid.KeyDownReturn(sender, e) = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then
          DataSave()
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "RowCopy"
  Private Sub RowCopy()
    Try
      Dim sourceRow As Infragistics.Win.UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
      ' Exits unless the active row is an existing top-band data row; negating the Boolean turns
      ' True into 1 and False into 0, so the test is true only for a non-data row. The add-row
      ' template is excluded too.
      If sourceRow Is Nothing OrElse sourceRow.Band.Index <> 0 OrElse _
          -(sourceRow.IsDataRow()) = False OrElse sourceRow.IsAddRow() Then
        Exit Sub
      End If

      Dim targetRow As Infragistics.Win.UltraWinGrid.UltraGridRow = _
              UltraGrid1.DisplayLayout.Bands(0).AddNew()
      Dim cols As Infragistics.Win.UltraWinGrid.ColumnEnumerator = UltraGrid1.DisplayLayout.Bands(0).Columns.GetEnumerator()
      While cols.MoveNext
        targetRow.Cells(cols.Current.Key).Value = sourceRow.Cells(cols.Current.Key).Value
      End While

      ' Neue Zeile aktivieren
      targetRow.Cells("Key").SelectAll()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Controls"
  Private Sub CtrlShow(ByVal name As String)
    Try
      With UltraDockManager1
        ' BeginUpdate is matched by EndUpdate in Finally, so the dock manager resumes drawing even
        ' when showing the pane fails.
        .BeginUpdate()
        ' An existing pane is relocalized and brought forward; otherwise a Panel and a new pane
        ' docked on the right are created, and PaneDisplayed fills the panel.
        If (.ControlPanes.Exists(name)) Then
          Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes(name)
          CtrlPaneLocalize(pane)
          With pane
            .Show()
            .Activate()
          End With
        Else
          Dim p As New Panel
          p.Name = "Panel_" & name
          p.Parent = Me
          Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Add(name, p)
          CtrlPaneLocalize(pane)
          pane.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
        End If
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      UltraDockManager1.EndUpdate()
    End Try
  End Sub

  Private Sub CtrlPaneLocalize(ByVal pane As Infragistics.Win.UltraWinDock.DockableControlPane)
    Try
      With pane
        ' Keys are compared without regard to case; only the find/replace pane gets its own icon
        ' and text.
        If .Key.ToLower = "QuadaVo".ToLower Then
          .MdiChildIcon = clsGlobal.Rm.GetIcon("ToolFindReplace")
          .Text = clsGlobal.Rm.GetString("QuadaVo_Text", "Suchen und Ersetzen")
        End If
        ' The tab text always mirrors the pane text, including for panes with no special text.
        .TextTab = .Text
      End With
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Function CtrlCreate(ByVal name As String) As Control
    Try
      Dim realname As String = ""
      ' The part before the first "_" picks the control type, while the full pane key stays the
      ' control's Name. Example: "QuadaVo_2" creates a QuadaVo named
      ' "QuadaVo_2". Comparison ignores case.
      If name.IndexOf("_") = -1 Then
        realname = name
      Else
        realname = name.Split("_"c)(0)
      End If
      Dim ctrl As Control = Nothing
      If realname.ToLower = "QuadaVo".ToLower Then
        ctrl = New QuadaVo.QuadaVo
        _QuadaVo = CType(ctrl, QuadaVo.QuadaVo)
        With _QuadaVo
          .Name = name
          ' The control is given the form name, the application and user folders, the grid it
          ' works on and the layout-save flag.
          .Init(Me.Name, ComDocsAppDir, ComDocsAppUserDir, UltraGrid1, clsGlobal.LayoutSave)
        End With
      End If
      ' An unknown type name returns Nothing, which makes PaneDisplayed close the pane.
      CtrlCreate = ctrl
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Function CtrlGet(ByVal name As String) As Control
    Try
      With UltraDockManager1.ControlPanes
        ' Looks in the pane's panel for a control named like the pane key, ignoring case; this
        ' works because CtrlCreate names the control with the full key.
        If .Exists(name) AndAlso .Item(name).Control IsNot Nothing Then
          Dim p As Panel = CType(.Item(name).Control, Panel)
          For Each ctrl As Control In p.Controls
            If ctrl.Name.ToLower = name.ToLower Then
              CtrlGet = ctrl
              Exit Function
            End If
          Next
        End If
      End With
      CtrlGet = Nothing
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Sub CtrlRemove(ByVal pane As Infragistics.Win.UltraWinDock.DockableControlPane)
    Try
      If pane.Control IsNot Nothing Then
        Dim p As Panel = CType(pane.Control, Panel)
        ' The controls are copied into an ArrayList first, because removing them from the
        ' collection being iterated would break the loop.
        For Each ctrl As Control In New System.Collections.ArrayList(p.Controls)
          ' Each layout is saved before the control is removed and disposed, since the control
          ' cannot save it afterwards.
          CtrlLayoutSave(ctrl)
          p.Controls.Remove(ctrl)
          ctrl.Dispose()
        Next
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlsRemove()
    Try
      ' Runs on form close for every pane, whether shown or not; panes without a control are
      ' skipped inside CtrlRemove.
      For Each pane As Infragistics.Win.UltraWinDock.DockableControlPane In UltraDockManager1.ControlPanes
        CtrlRemove(pane)
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub CtrlLayoutSave(ByVal ctrl As Object)
    Try
      If ctrl Is Nothing Then
        Exit Sub
      End If
      ' FormClosing: ja; Designer: nein
      If TypeOf ctrl Is QuadaVo.QuadaVo Then
        ' The call on the Object is late-bound; the find/replace field is cleared so it no longer
        ' refers to the disposed control.
        ctrl.SaveLayout()
        _QuadaVo = Nothing
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlLayoutLoad(ByVal ctrl As Object)
    Try
      ' Every new control fills its panel; only the find/replace control also restores a saved
      ' layout.
      ctrl.Dock = DockStyle.Fill
      If ctrl Is Nothing Then
        Exit Sub
      End If
      ' FrmLoad: nein, aber FrmPropertiesGridInit und FrmFormLocalize vorhanden
      If TypeOf ctrl Is QuadaVo.QuadaVo Then
        ctrl.LoadLayout()
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlUpdateByName(ByVal name As String)
    Try
      Dim ctrl As Control = CtrlGet(name)
      If ctrl Is Nothing Then
        Exit Sub
      End If
      ' Finding nothing by name is not an error; the update is then skipped.
      CtrlUpdate(ctrl)
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlUpdate(ByVal ctrl As Control)
    Try
      If TypeOf ctrl Is QuadaVo.QuadaVo Then
        ' Hands over the text captured when the find/replace tool was clicked.
        CType(ctrl, QuadaVo.QuadaVo).SetFindConditions(_SelText)
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region

#Region "Add-In-tools"
  Private Sub AddinImage()
    Try
      Dim ugr As UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
      If ugr Is Nothing Then
        Exit Sub
      End If
      ' Only top-band data rows are processed, with the same Boolean negation test as in RowCopy.
      If ugr.Band.Index <> 0 OrElse _
          -(ugr.IsDataRow) = False Then
        Exit Sub
      End If
      Dim path As String = Convert.ToString(ugr.Cells("Path").Value)
      ' Placeholders in the stored path are resolved before the file check; if the file is missing
      ' the image stays unchanged.
      path = PathReplacePlaceholder(path)
      If IO.File.Exists(path) Then
        Dim i As Bitmap = MyIcon.GetLargeIcon(path).ToBitmap
        ' The file's large icon is stored as bytes, the same form the Image column editor reads
        ' back.
        ugr.Cells("Image").Value = clsImage.BitmapToByteArray(i)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub PluginProps()
    Try
      Dim ugr As UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
      If ugr Is Nothing Then
        Exit Sub
      End If
      If ugr.Band.Index <> 0 OrElse _
          -(ugr.IsDataRow) = False Then
        Exit Sub
      End If
      Dim path As String = ugr.Cells("Path").Value.ToString
      ' Example: a parent window handle of 1234 turns this into "/hwnd 1234 /cmd settings"; the
      ' replacement starts at the first character and replaces every match, ignoring case.
      Dim ProcParameter As String = "/hwnd $(hwnd) /cmd settings"
      Dim hwnd As IntPtr = Me.ParentForm.Handle
      ProcParameter = Replace(ProcParameter, "$(hwnd)", hwnd.ToString, 1, -1, CompareMethod.Text)

      ' The file name is taken from the stored path before placeholders are resolved and must
      ' start with "PluginExe", ignoring case.
      Dim filename As String = IO.Path.GetFileName(path)
      If Not filename.StartsWith("PluginExe", StringComparison.CurrentCultureIgnoreCase) Then
        MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_NoPluginExe", "Einstellungen können nicht aufgerufen werden, da das Programm:'{0}' keine CAMMAN-Externes-Programm ist!", _
              New Object() {filename}), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
        Exit Sub
      End If

      path = PathReplacePlaceholder(path)
      ' Waits for the program to finish, then the parent window is enabled again through its
      ' handle when that handle is not zero.
      clsGlobal.Pro.ShellWait(path, ProcParameter, ProcessWindowStyle.Normal)
      If Not hwnd = IntPtr.Zero Then
        WinApi.EnableWindow(hwnd)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Check Daten"
  Private Sub DataCheck()
    Try
      ' Every row is checked again from scratch: its old errors are cleared first, so errors fixed
      ' since the last run disappear.
      For Each dr As System.Data.DataRow In _objDs.Tables("AddIn").Rows
        dr.ClearErrors()
        Dim rowError As New StringBuilder
        Dim columnError As New StringBuilder
        Dim ergwert As String = String.Empty
        Dim column As String = String.Empty
        Dim value As String = String.Empty

        column = "Path"
        value = dr.Item(column).ToString()
        ' The check returns an error text, or an empty text when the file is acceptable; a
        ' non-empty result marks that column.
        ergwert = clsGlobal.CheckFile(value)
        If ergwert.Length > 0 Then
          dr.SetColumnError(column, ergwert)
          ' The row error lists the captions of the failing columns, one per line. Example: Path
          ' and Template both failing gives their two captions on two lines.
          rowError.AppendLine(dr.Table.Columns(column).Caption)
        End If

        column = "Template"
        value = dr.Item(column).ToString()
        ergwert = clsGlobal.CheckFile(value)
        If ergwert.Length > 0 Then
          dr.SetColumnError(column, ergwert)
          rowError.AppendLine(dr.Table.Columns(column).Caption)
        End If

        If rowError.Length > 0 Then
          dr.RowError = rowError.ToString
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#End Region

End Class
