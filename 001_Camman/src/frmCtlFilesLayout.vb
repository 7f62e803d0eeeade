' Edits a dataset of clsDsCtlFilesLayout, whose table "DtNodeAppearance" is bound to UltraGrid1,
' and loads it from and writes it to the file that GetFileCtlFilesLayout returns. The Load handler
' creates the dataset, then builds the dock manager, toolbars, status strip and grid, localizes
' them, and finally loads the data. Toolbar clicks are dispatched by tool key to private helpers.
' Grid events keep the status strip and the error markers current. Closing first runs DataSave and
' stops the close while unsaved changes remain; otherwise it writes the dock, toolbar and grid
' layouts as XML files in the per-user directory and disposes the docked controls. Two fields
' carry state between handlers: a row index passed from BeforeRowsDeleted to AfterRowsDeleted, and
' a selected text passed from the find tool to the QuadaVo control that lives in a docked pane.
Imports System.IO
Imports System.ComponentModel
Imports System.Data
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock
Imports MelneNor
Imports MelneNor.UTbsMng

Public Class frmCtlFilesLayout
#Region "Declarations"
  ''' <summary>
  ''' Created in the Load handler before the grid is bound to it. It is the only data source for
  ''' DataLoad, DataSave, DataImport and DataExport, and it is disposed when the form closes.
  ''' </summary>
  Private _objDs As clsDsCtlFilesLayout = Nothing
  ''' <summary>
  ''' Written by BeforeRowsDeleted and read by AfterRowsDeleted, then reset to 0, so the value is
  ''' only valid between those two events of one delete.
  ''' </summary>
  Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
  ''' <summary>
  ''' Captured when ToolFindReplace is clicked and handed to the QuadaVo control through CtrlUpdate.
  ''' </summary>
  Private _SelText As String = Nothing
  ''' <summary>
  ''' Set in CtrlCreate when the QuadaVo control is built and set back to Nothing in CtrlLayoutSave
  ''' just before that control is disposed.
  ''' </summary>
  Private WithEvents _QuadaVo As QuadaVo.QuadaVo = Nothing
#End Region

#Region "Constructor and Destructor"
#End Region

#Region "Form events"
  ' Form closing
  Private Sub frmCtlFilesLayout_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    ' The order matters: data is settled first, then layouts are written, then docked controls are
    ' removed, and the dataset is disposed last.
    Try
      ' DataSave asks Yes/No/Cancel. Only Cancel, or an aborted prompt, leaves changes in the
      ' dataset.
      DataSave()
      ' Remaining changes mean the user cancelled the save prompt. The close is then stopped
      ' before any layout is saved or anything is disposed, so the form stays fully usable.
      If _objDs IsNot Nothing AndAlso _objDs.HasChanges Then
        e.Cancel = True
        Exit Sub
      End If

      ' Layouts are written only when bolLayoutRemove is False and LayoutSave is True. Each file
      ' is named "<form name>_<control name>.xml" in the per-user directory, for example
      ' frmCtlFilesLayout_UltraGrid1.xml. These are the same names that UltraDockManagerInit,
      ' UltraTbsMngInit and UltraGridInit look for at load.
      If bolLayoutRemove = False Then
        If LayoutSave Then
          Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, NameOf(UltraDockManager1)))
          UltraDockManager1.SaveAsXML(FileName)
          FileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))
          UltraToolbarsManager1.SaveAsXml(FileName, True)
          FileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
          UltraGrid1.DisplayLayout.SaveAsXml(FileName)
          ' The filter row height is kept apart from the grid XML under the key "<form
          ' name>.UltraGrid1.RowHeight". UltraGridInit reads it back and applies it only when it
          ' is above 0.
          StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
        End If
      End If

      ' Each pane's controls get their own layout saved (QuadaVo.SaveLayout) before they are
      ' disposed.
      CtrlsRemove()

      ' Datasets
      _objDs.Dispose()

    Catch ex As Exception
      ' An exception here does not set e.Cancel, so the form still closes unless the
      ' unsaved-changes check had already cancelled it.
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' Form load
  Private Sub frmCtlFilesLayout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' The dataset must exist before UltraGridInit binds the grid to it and before FormLocalize
    ' calls its Localize. DataLoad runs last so rows go into an already configured, bound grid.
    Try
      Me.Icon = Rm.GetIcon("ToolCtlFilesLayout")

      ' Dataset
      _objDs = New clsDsCtlFilesLayout

      ' UltraDockManagerInit
      UltraDockManagerInit()

      ' UltraTbsMngInit
      UltraTbsMngInit()

      ' StatusStrip
      StatusStripInit()

      ' Make Grid
      UltraGridInit()

      ' Localize
      FormLocalize()

      ' Load data
      DataLoad()

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Toolbar events"
  ' Toolbar click
  Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    ' The keys tested here must match those registered in UltraTbsMngInit. An empty key and any
    ' key not listed do nothing.
    Try
      If e.Tool.Key = "" Then
      ElseIf e.Tool.Key = "ToolCustomize" Then
        UltraToolbarsManager1.Customize()

      ElseIf e.Tool.Key = "ToolTableView" Then
        ' ToolTableView is registered as a state tool, which is why this cast holds. Checked
        ' switches the grid to the Table layout and unchecked switches it to Detail.
        If DirectCast(e.Tool, Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked Then
          Call MelneNor.UGrid.ToggleLayout(Me.UltraGrid1, 5, MelneNor.UGrid.enumGridLayoutMode.Table)
        Else
          Call MelneNor.UGrid.ToggleLayout(Me.UltraGrid1, 5, MelneNor.UGrid.enumGridLayoutMode.Detail)
        End If

      ElseIf e.Tool.Key = "ToolOpen" Then
        Call DataLoad()

      ElseIf e.Tool.Key = "ToolSave" Then
        Call DataSave()

      ElseIf e.Tool.Key = "ToolRowCopy" Then
        Call RowCopy()

      ElseIf e.Tool.Key = "ToolImport" Then
        Call DataImport()

      ElseIf e.Tool.Key = "ToolExport" Then
        Call DataExport()

      ElseIf e.Tool.Key = "ToolFilterOff" Then
        ' The status strip is refreshed afterwards because its Filter label reports whether any
        ' row is filtered out.
        Call MelneNor.UGrid.ClearAllFilters(Me.UltraGrid1)
        Call MelneNor.UGrid.AfterClearAllFilters(Me.UltraGrid1)
        Call StatusStripText()

      ElseIf e.Tool.Key = "ToolSortOff" Then
        ' The Sort label counts the sorted columns of band 0, so it must be refreshed after
        ' clearing them.
        Call MelneNor.UGrid.ClearAllSortedColumns(Me.UltraGrid1)
        Call StatusStripText()

      ElseIf e.Tool.Key = "ToolFindReplace" Then
        ' The selection is read before the pane opens, so the text is taken from the grid and not
        ' from the newly focused pane.
        Me._SelText = MelneNor.UGrid.SelText(Me.UltraGrid1)
        ' A pane that does not exist yet is created and docked right. Its control is built later
        ' in UltraDockManager1_PaneDisplayed, so CtrlUpdateByName then finds no control and does
        ' nothing.
        Call CtrlShow("QuadaVo")
        Call CtrlUpdateByName("QuadaVo")

      ElseIf e.Tool.Key = "ToolClose" Then
        Me.Close()

      ElseIf e.Tool.Key = "ToolPropertyColumns" Then
        MelneNor.UGrid.ShowPropertyColumns(Me.UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Detail, 0)

      ElseIf e.Tool.Key = "ToolPropertyGrid" Then
        ' StU and LayoutSave are handed through so the property dialog can use the same settings
        ' store and the same flag as the rest of the form.
        MelneNor.UGrid.ShowPropertyGrid(Me.UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Detail, False, -1, _
                                    StU, LayoutSave)

      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Grid events"
  ' AfterRowActivate
  Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
    Try
      ' AfterRowActivate and AfterSelectChange both refresh the active-row appearance and the
      ' status strip, whose row number and selection count depend on them.
      MelneNor.UGrid.ChangeActiveRowAppearance(sender, StA)
      Call StatusStripText()

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' AfterRowsDeleted
  Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
    Try
      With Me.UltraGrid1
        ' Reactivates the row recorded in BeforeRowsDeleted, which is the row just above the first
        ' deleted row. For example, deleting rows at visible indices 4 and 7 records 3, and row 3
        ' is active afterwards.
        .ActiveRow = .Rows.GetRowAtVisibleIndex(Me._RowVisibleIndexAfterRowsDeleted)
        Me._RowVisibleIndexAfterRowsDeleted = 0
      End With
      Call StatusStripText()

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' AfterSelectChange
  Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
    Try
      MelneNor.UGrid.ChangeActiveRowAppearance(sender, StA)
      Call StatusStripText()

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' BeforeRowsDeleted
  Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
    Try
      ' Rows.Count is the starting upper bound, so any selected row lowers it. With no selected
      ' rows the result is Count - 1.
      Dim RowVisibleIndex As Integer = UltraGrid1.Rows.Count

      For Each Row As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Selected.Rows
        If Row.VisibleIndex < RowVisibleIndex Then RowVisibleIndex = Row.VisibleIndex
      Next
      ' Steps one row up from the topmost deleted row and clamps at 0. Deleting the first visible
      ' row gives -1, which becomes 0.
      RowVisibleIndex -= 1
      If RowVisibleIndex < 0 Then RowVisibleIndex = 0
      Me._RowVisibleIndexAfterRowsDeleted = RowVisibleIndex

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' ClickButton
  Private Sub UltraGrid1_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
    Try
      Select Case e.Cell.Column.Key
        Case ("xxx")

      End Select

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' MouseUp
  Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
    Try
      Dim grid As UltraGrid = DirectCast(sender, UltraGrid)
      ' LastElementEntered is the UI element under the mouse when the button is released. All of
      ' the branches below decide by its type.
      Dim UIElement As UIElement = grid.DisplayLayout.UIElement.LastElementEntered

      If UIElement Is Nothing Then
        Exit Sub
      End If

      ' GetContext returns Nothing when the element is not part of a header or a cell, so both
      ' values can be Nothing.
      Dim ColumnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = DirectCast(UIElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
      Dim Cell As Infragistics.Win.UltraWinGrid.UltraGridCell = TryCast(UIElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

      ' Any click outside a cell ends editing, so a value still being typed is applied to the
      ' cell.
      If Cell Is Nothing Then
        grid.PerformAction(UltraGridAction.ExitEditMode)
      End If

      ' The row-selector header and the corner where scroll regions meet both open
      ' MenuPopupProperty on a right-click.
      If TypeOf UIElement Is RowSelectorHeaderUIElement Or TypeOf UIElement Is RowColRegionIntersectionUIElement Then
        If e.Button = Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
        End If

      ElseIf TypeOf UIElement Is RowSelectorUIElement Then
        ' A right-click on a row selector opens MenuPopupRows only for an active row in band 0. A
        ' left-click commits pending row changes to the dataset.
        If e.Button = Windows.Forms.MouseButtons.Right Then
          Dim Row As UltraGridRow = grid.ActiveRow
          If Row Is Nothing Then Exit Sub
          If Row.Band.Index = 0 Then
            UltraToolbarsManager1.ShowPopup("MenuPopupRows")
          End If
        Else
          UltraGrid1.UpdateData()
        End If

      ElseIf TypeOf UIElement Is Infragistics.Win.TextUIElement And ColumnHeader IsNot Nothing Then
        If e.Button = Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
        End If

      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' AfterCellCancelUpdate
  Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
    Try
      ' Cancelling an edit restores the old value, so any error marker on the cell is cleared.
      MelneNor.UGrid.SetUgError(e.Cell, Nothing)

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ' AfterCellUpdate
  Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
    Try
      ' A value the grid accepted clears any earlier error marker on the cell.
      MelneNor.UGrid.SetUgError(e.Cell, Nothing)

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  'AfterRowCancelUpdate
  Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
    Try
      ' Cancelling a row's edit clears the row-level error marker.
      MelneNor.UGrid.SetUgError(e.Row, Nothing)

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  'BeforeRowUpdate
  Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
  End Sub

  ' CellChange
  Private Sub UltraGrid1_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
    Try
      ' Runs for each edit keystroke. Only data cells are handled, and any exception is dropped
      ' without a message.
      If Not e.Cell.IsDataCell Then Exit Sub

      If e.Cell.DataChanged Then
        ' When the edited value equals the original again, SetUgError is called with an empty
        ' string for that cell.
        If e.Cell.Value.Equals(e.Cell.OriginalValue) Then
          MelneNor.UGrid.SetUgError(e.Cell, "")
        End If
      End If

    Catch ex As Exception
    End Try
  End Sub

  ' Error
  Private Sub UltraGrid1_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
    Try
      ' The error goes to the cell when the grid names one, otherwise to the row. Cancelling the
      ' event keeps the grid's own error message from appearing, so SetUgError is the only
      ' feedback.
      If e.DataErrorInfo.Cell IsNot Nothing Then
        MelneNor.UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
      ElseIf e.DataErrorInfo.Row IsNot Nothing Then
        MelneNor.UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
      End If
      e.Cancel = True

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Private"
  Private Sub UltraDockManagerInit()
    Try
      ' Init UltraDockManager, avoid Infragistics warning "SetStateDeserialization"
      MelneNor.UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

      ' Load from XML
      Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, NameOf(UltraDockManager1)))
      ' A saved dock layout restores the panes. Without one, only the drag style is set, and panes
      ' appear only when CtrlShow creates them.
      If File.Exists(FileName) Then
        UltraDockManager1.LoadFromXML(FileName)

      Else
        UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraTbsMngInit()
    Try
      ' Tools
      Dim UT As New Dictionary(Of String, cUT)
      UT.Add("ToolCustomize", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.F4, False, Nothing))
      UT.Add("ToolTableView", New cUT(enumToolType.SharedProToolState, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolOpen", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolSave", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolRowCopy", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolImport", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolExport", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolFilterOff", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolSortOff", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolFindReplace", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))

      UT.Add("ToolClose", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))
      UT.Add("ToolPropertyColumns", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))

      UT.Add("ToolPropertyGrid", New cUT(enumToolType.Tool, ToolDisplayStyle.ImageAndText, _
                                  System.Windows.Forms.Shortcut.None, False, Nothing))


      ' MenuButtons
      UT.Add("MenuPopupColumn", New cUT(enumToolType.MenuPropertySet, ToolDisplayStyle.ImageAndText, _
                                        System.Windows.Forms.Shortcut.None, False, New System.Collections.Generic.List(Of cUTP)(New cUTP() _
                                                                                                       {
                                                                                                        New cUTP("ToolSortOff", DefaultableBoolean.Default)
                                                                                                       })))
      UT.Add("MenuPopupProperty", New cUT(enumToolType.MenuPropertySet, ToolDisplayStyle.ImageAndText, _
                                          System.Windows.Forms.Shortcut.None, False, New System.Collections.Generic.List(Of cUTP)(New cUTP() _
                                                                                                       {
                                                                                                        New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                                                                        New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                                                                        New cUTP("ToolPropertyGrid", DefaultableBoolean.Default)
                                                                                                       })))
      UT.Add("MenuPopupRows", New cUT(enumToolType.MenuPropertySet, ToolDisplayStyle.ImageAndText, _
                                      System.Windows.Forms.Shortcut.None, False, Nothing))

      ' ToolBars
      Dim UB As New Dictionary(Of String, cUB)
      ' The toolbar docks on the right. ToolSortOff, ToolPropertyColumns and ToolPropertyGrid are
      ' not on it; they are reached through MenuPopupProperty, MenuPopupColumn and the ribbon.
      UB.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, -1, -1, False, False, New System.Collections.Generic.List(Of cUTP)(New cUTP() _
                             {
                             New cUTP("ToolTableView", DefaultableBoolean.True),
                             New cUTP("ToolOpen", DefaultableBoolean.True),
                             New cUTP("ToolSave", DefaultableBoolean.Default),
                             New cUTP("ToolRowCopy", DefaultableBoolean.True),
                             New cUTP("ToolImport", DefaultableBoolean.True),
                             New cUTP("ToolExport", DefaultableBoolean.Default),
                             New cUTP("ToolFilterOff", DefaultableBoolean.True),
                             New cUTP("ToolFindReplace", DefaultableBoolean.True),
                             New cUTP("ToolCustomize", DefaultableBoolean.True),
                             New cUTP("ToolClose", DefaultableBoolean.True)
                             })))

      ' Ribbons
      Dim URT As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

      ' Only ToolSave is listed here, and the list is passed unchanged to Init.
      Dim BackupToolKeysAllowed As New List(Of String)(New String() {"ToolSave"})

      ' This is the same file name FormClosing writes with SaveAsXml.
      Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))

      Init(UltraToolbarsManager1, UT, UB, URT, FileName, BackupToolKeysAllowed)

      ' Localize runs here and again in FormLocalize, which executes after the grid is built.
      Localize(UltraToolbarsManager1, Rm, "Camman")

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds three tabs (File, Tool, Layout), each holding groups keyed "&lt;tab&gt;_&lt;group&gt;".
  ''' Every tool key in a group must already be in the UT dictionary built by the caller. There is
  ''' no Try here, so an exception reaches UltraTbsMngInit's handler.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
    '##############################
    ' Tabs - Make RibbonTabs
    Dim RibbonTabs As New Dictionary(Of String, cURT)

    ' RibbonTabFile
    Dim RibbonTabFile As New Dictionary(Of String, cURTG)

    RibbonTabFile.Add("RibbonTabFile_Common", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolOpen", DefaultableBoolean.False), _
                        New cUTP("ToolClose", DefaultableBoolean.False)
                        })))

    RibbonTabFile.Add("RibbonTabFile_Export", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolExport", DefaultableBoolean.False)
                        })))

    RibbonTabFile.Add("RibbonTabFile_Import", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolImport", DefaultableBoolean.False)
                        })))

    RibbonTabs.Add("RibbonTabFile", New cURT(False, RibbonTabFile))

    ' RibbonTabTool
    Dim RibbonTabTool As New Dictionary(Of String, cURTG)

    RibbonTabTool.Add("RibbonTabTool_Edit", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolRowCopy", DefaultableBoolean.False), _
                        New cUTP("ToolSave", DefaultableBoolean.False)
                        })))

    RibbonTabTool.Add("RibbonTabTool_Filter", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolSortOff", DefaultableBoolean.False), _
                        New cUTP("ToolFilterOff", DefaultableBoolean.False)
                        })))

    RibbonTabTool.Add("RibbonTabTool_Find", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolFindReplace", DefaultableBoolean.False)
                        })))

    RibbonTabs.Add("RibbonTabTool", New cURT(False, RibbonTabTool))

    ' RibbonTabLayout
    Dim RibbonTabLayout As New Dictionary(Of String, cURTG)

    RibbonTabLayout.Add("RibbonTabLayout_Common", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolPropertyColumns", DefaultableBoolean.False), _
                        New cUTP("ToolPropertyGrid", DefaultableBoolean.False)
                        })))

    RibbonTabLayout.Add("RibbonTabLayout_Table", New cURTG(False, _
                      New List(Of cUTP)(New cUTP() _
                      {
                      New cUTP("ToolTableView", DefaultableBoolean.False)
                      })))

    RibbonTabLayout.Add("RibbonTabLayout_Menu", New cURTG(False, _
                        New List(Of cUTP)(New cUTP() _
                        {
                        New cUTP("ToolCustomize", DefaultableBoolean.False)
                        })))

    RibbonTabs.Add("RibbonTabLayout", New cURT(False, RibbonTabLayout))

    Return RibbonTabs

  End Function

  ''' <summary>
  ''' Adds four labels named Status, Select, Filter and Sort. StatusStripText looks them up by these
  ''' names, so the names must stay the same. Only Status springs, so it takes the width the other
  ''' three leave.
  ''' </summary>
  Private Sub StatusStripInit()
    Try
      Dim ctl As ToolStripStatusLabel = Nothing
      ctl = New ToolStripStatusLabel
      ctl.Name = "Status"
      ctl.Spring = True
      ctl.TextAlign = ContentAlignment.MiddleLeft
      ctl.Text = ""
      StatusStrip1.Items.Add(ctl)
      ctl = New ToolStripStatusLabel
      ctl.Name = "Select"
      ctl.TextAlign = ContentAlignment.MiddleLeft
      ctl.Text = ""
      ctl.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(ctl)
      ctl = New ToolStripStatusLabel
      ctl.Name = "Filter"
      ctl.TextAlign = ContentAlignment.MiddleLeft
      ctl.Text = ""
      ctl.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(ctl)
      ctl = New ToolStripStatusLabel
      ctl.Name = "Sort"
      ctl.TextAlign = ContentAlignment.MiddleLeft
      ctl.Text = ""
      ctl.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(ctl)
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub StatusStripText()
    Try
      Dim RowVisInd As Integer = 0
      ' VisibleIndex is zero-based, so one is added and the first row shows as 1. With no active
      ' row the value is 0.
      If UltraGrid1.ActiveRow IsNot Nothing Then RowVisInd = UltraGrid1.ActiveRow.VisibleIndex + 1

      With Me.StatusStrip1
        ' FilteredInRowCount counts only rows that pass the filter. With the third visible row
        ' active and 10 of 12 rows filtered in, the values passed are 3 and 10.
        .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", RowVisInd, UltraGrid1.Rows.FilteredInRowCount)
        .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
        ' This value is a Boolean. With 12 rows and 10 filtered in, 12 - 10 = 2, which is not 0,
        ' so it is True. With no filter it is False.
        .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)
        ' Counts sorted columns of band 0 only, which is the only band in SingleBand view.
        .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
      End With
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGridInit()
    Try
      ' With a saved layout, the grid is bound before LoadFromXml so the loaded column settings
      ' apply to the bound band. Without one, every default is set first and the binding comes
      ' last.
      Dim FileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
      If File.Exists(FileName) Then
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""
          .SetDataBinding(Me._objDs, "DtNodeAppearance")
          .DisplayLayout.LoadFromXml(FileName)
          ' A missing setting yields 0, which keeps the height from the XML.
          Dim Height As Integer = CInt(StU(Me.Name & ".UltraGrid1.RowHeight", 0))
          If Height > 0 Then .DisplayLayout.Rows.FilterRow.Height = Height
          MelneNor.UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, StA)
          MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)
          .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.False
        End With

      Else
        With Me.UltraGrid1
          ' Appearance
          .Dock = DockStyle.Fill
          .Text = ""

          ' Override
          .DisplayLayout.ViewStyle = ViewStyle.SingleBand
          .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
          ' New rows are entered in a fixed add row at the top. Deleting and editing are allowed.
          .DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop

          .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
          .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True

          ' Multi-cell copy, paste and undo are enabled. Cut and delete are not in this set.
          .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or _
                                                              Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or _
                                                              Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
          .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
          .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
          .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
          .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
          .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
          .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

          .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
          .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
          .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll

          ' Clicking headers builds multi-column sorts. The filter row defaults to Contains and is
          ' re-evaluated on each cell value change.
          .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
          .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
          .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
          .DisplayLayout.Override.FilterOperandStyle = CType(3, Infragistics.Win.UltraWinGrid.FilterOperandStyle)
          .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
          .DisplayLayout.Override.FilterOperatorDropDownItems = CType(32768, Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems)
          .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
          .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.False
          MelneNor.UGrid.DefaultRowAppearance(Me.UltraGrid1, StA)
          ' One column and one row scroll region only, so the grid cannot be split.
          .DisplayLayout.MaxColScrollRegions = 1
          .DisplayLayout.MaxRowScrollRegions = 1
          .SetDataBinding(Me._objDs, "DtNodeAppearance")
          MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)
        End With
      End If

      ' Runs in both branches, so the BackColor column always gets a color picker, even when a
      ' saved layout was loaded.
      With Me.UltraGrid1
        Dim ce As New Infragistics.Win.ColorPickerEditor
        ce.DataFilter = New ColorDataFilter
        .DisplayLayout.Bands(0).Columns.Item("BackColor").Editor = ce
      End With

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub FormLocalize()
    Try
      ' Form
      Me.Text = Rm.GetString("frmCtlFilesLayout_Text", "Einstellung Dateien - [{0}]", GetFileCtlFilesLayout())

      ' Ultratoolbars
      Localize(UltraToolbarsManager1, Rm, "Camman")

      ' Datasets
      _objDs.Localize()

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub DataLoad()
    Try
      Me.UseWaitCursor = True
      ' Reads the same file DataSave writes. The wait cursor is reset in Finally even when loading
      ' fails.
      _objDs.DataLoad(GetFileCtlFilesLayout())

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub

  Private Sub DataSave()
    Try
      ' Ending edit mode and calling UpdateData first pushes any half-finished cell or row into
      ' the dataset, so HasChanges also sees those edits.
      UltraGrid1.PerformAction(UltraGridAction.ExitEditMode)
      UltraGrid1.UpdateData()

      If _objDs Is Nothing Then Exit Sub
      If Not _objDs.HasChanges Then Exit Sub

      Me.UseWaitCursor = True

      ' Runs before the prompt, so the whitespace cleanup is part of what Yes saves and No
      ' rejects.
      Call MelneNor.UGrid.RemoveWhitespaceModifiedDs(_objDs, True, False)

      ' Yes writes the file and accepts the changes, No rejects them, and both leave HasChanges
      ' False. Cancel keeps the changes, which makes FormClosing stop the close.
      Select Case MyMsgBox.Show(Rm.GetString("Msg_Save", "Änderungen speichern?"), _
                                MsgBoxStyle.YesNoCancel, Rm.GetString("Msg_Question", "Frage"))
        Case MsgBoxResult.Yes
          Dim FileName As String = GetFileCtlFilesLayout()
          ' The schema is written with the data so the file can be read back with its column
          ' types.
          Me._objDs.WriteXml(FileName, XmlWriteMode.WriteSchema)
          Me._objDs.AcceptChanges()

        Case MsgBoxResult.No
          Me._objDs.RejectChanges()

        Case MsgBoxResult.Cancel
          Exit Sub

      End Select


    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub

  Private Sub DataImport()
    Try
      If _objDs Is Nothing Then Exit Sub

      ' Commits pending grid edits so they are in _objDs before the merge.
      UltraGrid1.UpdateData()

      Dim sTitle As String = Rm.GetString(Me.Name & "_OFD_Text", "{0} - Datei wählen", "XML")
      Dim sFilter As String = Rm.GetString(Me.Name & "_OFD_Filter", "Datei (*.{0})|*.{0}", "xml")

      Dim sFileName As String = ""
      Dim ofd As OpenFileDialog = New OpenFileDialog
      With ofd
        .Title = sTitle
        .Filter = sFilter
        If .ShowDialog = DialogResult.OK Then
          sFileName = .FileName
        Else
          ' The dialog is disposed both when cancelled and after a file is chosen.
          .Dispose()
          Exit Sub
        End If
      End With
      ofd.Dispose()
      Me.UseWaitCursor = True

      ' Daten holen und mergen
      Dim DsCtlFilesLayout As New clsDsCtlFilesLayout
      ' The file is read into a separate dataset of the same type and then merged. Merge matches
      ' rows by primary key where the table defines one; rows without a match are added. Nothing
      ' is written to disk here, because only DataSave writes the data file.
      DsCtlFilesLayout.ReadXml(sFileName)
      _objDs.Merge(DsCtlFilesLayout)
      DsCtlFilesLayout = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub

  Private Sub DataExport()
    Try
      If _objDs Is Nothing Then Exit Sub

      UltraGrid1.UpdateData()
      ' With no row passing the filter, there is nothing to export and no dialog is shown.
      If UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub

      Dim sTitle As String = Rm.GetString("SFD_Text", "{0}- Datei wählen", "XML")
      Dim sFilter As String = Rm.GetString("SFD_Filter", "Datei (*.{0})|*.{0}", "xml")

      Dim sFileName As String = ""
      Dim sfd As SaveFileDialog = New SaveFileDialog
      With sfd
        .Title = sTitle
        .Filter = sFilter
        If .ShowDialog = DialogResult.OK Then
          sFileName = .FileName
        Else
          .Dispose()
          Exit Sub
        End If
      End With
      sfd.Dispose()
      Me.UseWaitCursor = True

      ' Daten eintragen
      Dim DsCtlFilesLayout As New clsDsCtlFilesLayout
      With UltraGrid1
        ' With no selection, every filtered-in data row is exported. With a selection, only the
        ' selected filtered-in data rows are exported, without the add row.
        If .Selected.Rows.Count = 0 Then
          For Each Row As Infragistics.Win.UltraWinGrid.UltraGridRow In .Rows.GetFilteredInNonGroupByRows
            If Row.IsDataRow And Row.IsFilteredOut = False Then
              Dim dr As DataRow = DsCtlFilesLayout.Tables(0).NewRow
              ' The values are taken from the DataRow behind the grid row.
              dr.ItemArray = DirectCast(Row.ListObject, DataRowView).Row.ItemArray
              DsCtlFilesLayout.Tables(0).Rows.Add(dr)
            End If
          Next

        Else
          For Each Row As Infragistics.Win.UltraWinGrid.UltraGridRow In .Selected.Rows
            ' The add row and rows hidden by the filter are skipped even when they are selected.
            If Row.IsDataRow AndAlso Not Row.IsAddRow AndAlso Not Row.IsFilteredOut Then
              Dim dr As DataRow = DsCtlFilesLayout.Tables(0).NewRow
              dr.ItemArray = DirectCast(Row.ListObject, DataRowView).Row.ItemArray
              DsCtlFilesLayout.Tables(0).Rows.Add(dr)
            End If
          Next
        End If
      End With

      ' Daten speichern
      DsCtlFilesLayout.WriteXml(sFileName)
      DsCtlFilesLayout = Nothing

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub

  Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
    Try
      ' Panes restored from the saved dock XML arrive without a control. They get the same empty
      ' "Panel_<key>" host that CtrlShow creates, so PaneDisplayed can fill it later.
      If e.CreatedAutomatically = False AndAlso TypeOf e.Pane Is DockableControlPane Then
        Dim pane As DockableControlPane = CType(e.Pane, DockableControlPane)

        If pane.Control Is Nothing Then
          Dim ctl As System.Windows.Forms.Panel = New System.Windows.Forms.Panel()
          ctl.Name = "Panel_" & pane.Key
          ctl.Parent = Me
          pane.Control = ctl
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraDockManager1_PaneDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
    Try
      If e.Pane.Control IsNot Nothing Then
        ' The control is built only while the host panel is empty, so showing a pane again reuses
        ' its control. A key that CtrlCreate does not know closes the pane.
        If DirectCast(e.Pane.Control, System.Windows.Forms.Panel).Controls.Count = 0 Then

          Dim ctrl As System.Windows.Forms.Control = CtrlCreate(e.Pane.Key)
          If ctrl IsNot Nothing Then
            DirectCast(e.Pane.Control, System.Windows.Forms.Panel).Controls.Add(ctrl)
            ' The control is added to the panel before its layout is loaded, and CtrlLayoutLoad
            ' also docks it to fill the panel.
            CtrlLayoutLoad(ctrl)
          Else
            e.Pane.Close()
          End If
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraDockManager1_PaneHidden(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
    Try
      ' A pane that is only hidden keeps its control. Layout saving and disposal happen only when
      ' the pane is closed.
      If e.Pane.Closed Then
        CtrlRemove(e.Pane)
      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
    Try
      ' "=" binds tighter than "And", so this tests Control together with KeyCode = A, which is
      ' Ctrl+A. Return saves only when KeyDownReturn reports the ReturnSave mode.
      If e.Control And e.KeyCode = Keys.A Then
        MelneNor.UGrid.SelectAll(Me.UltraGrid1)
      ElseIf e.KeyCode = Keys.Return Then
        If MelneNor.UGrid.KeyDownReturn(sender, e) = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then DataSave()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Duplicates the active band-0 data row, not the add row, into a new add row. Every band-0
  ''' column is copied, including Key, so copying a row whose Key is "A" gives a second row with Key
  ''' "A" and that text selected for overtyping.
  ''' </summary>
  Private Sub RowCopy()
    Try
      Dim Row As UltraGridRow = Me.UltraGrid1.ActiveRow
      If Row Is Nothing Then Exit Sub
      If Row.Band.Index <> 0 Then Exit Sub
      If Row.IsDataRow = 0 Then Exit Sub
      If Row.IsAddRow Then Exit Sub

      ' AddNew creates the row in band 0 and makes it active before its cells are filled.
      Dim NewRow As UltraGridRow = Me.UltraGrid1.DisplayLayout.Bands(0).AddNew()

      Dim ce As ColumnEnumerator = Me.UltraGrid1.DisplayLayout.Bands(0).Columns.GetEnumerator()
      Do While ce.MoveNext()
        NewRow.Cells(ce.Current.Key).Value = Row.Cells(ce.Current.Key).Value
      Loop

      NewRow.Cells("Key").SelectAll()

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub CtrlShow(ByVal name As String)
    Try
      With Me.UltraDockManager1
        ' BeginUpdate is matched by EndUpdate in Finally, so the dock manager resumes drawing even
        ' after an exception.
        .BeginUpdate()
        ' An existing pane is only relabelled, shown and activated. A new pane gets an empty host
        ' panel, and its control is created in PaneDisplayed.
        If .ControlPanes.Exists(name) Then
          Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Item(name)
          Call CtrlPaneLocalize(pane)
          With pane
            .Show()
            .Activate()
          End With

        Else
          Dim ctl As System.Windows.Forms.Panel = New System.Windows.Forms.Panel()
          ctl.Name = "Panel_" & name
          ctl.Parent = Me
          Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Add(name, ctl)
          Call CtrlPaneLocalize(pane)
          pane.Dock(DockedSide.Right)
        End If
      End With

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    Finally
      Me.UltraDockManager1.EndUpdate()
    End Try
  End Sub

  Private Sub CtrlPaneLocalize(ByVal pane As DockableControlPane)
    Try
      With pane
        ' The key is compared without case. Panes with other keys keep their Text, which is still
        ' copied to the tab caption.
        If .Key.ToLower = "QuadaVo".ToLower Then
          .MdiChildIcon = Rm.GetIcon("ToolFindReplace")
          .Text = Rm.GetString("QuadaVo_Text", "Suchen und Ersetzen")
        End If
        .TextTab = .Text
      End With

    Catch ex As Exception
      ' The exception is rethrown, so the caller's handler shows it.
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Builds the control for a pane key and returns Nothing for any type other than QuadaVo, which
  ''' makes PaneDisplayed close the pane.
  ''' </summary>
  Private Function CtrlCreate(ByVal name As String) As System.Windows.Forms.Control
    Try
      Dim Type As String = ""
      ' The type is the part of the name before the first underscore, for example
      ' "QuadaVo_2" gives "QuadaVo". The control's Name keeps the full key.
      If Not name.IndexOf("_") = -1 Then
        Type = name.Split(CChar("_"))(0)
      Else
        Type = name
      End If

      Dim ctrl As System.Windows.Forms.Control = Nothing
      If Type.ToLower = "QuadaVo".ToLower Then
        ctrl = New QuadaVo.QuadaVo

        ' Only the most recently created QuadaVo control is held in this field. It is given the
        ' form name, both document directories, the grid and the LayoutSave flag.
        Me._QuadaVo = DirectCast(ctrl, QuadaVo.QuadaVo)
        With Me._QuadaVo
          .Name = name
          .Init(Me.Name, EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.ComDocsAppUserDir(), Me.UltraGrid1, LayoutSave)
        End With
      End If

      Return ctrl

    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Finds the pane's host panel and returns its child whose Name equals the key, ignoring case.
  ''' CtrlCreate names the control with the full key, so the lookup finds it. Returns Nothing when
  ''' the pane or its control does not exist yet.
  ''' </summary>
  Private Function CtrlGet(ByVal name As String) As System.Windows.Forms.Control
    Try
      With Me.UltraDockManager1.ControlPanes
        If .Exists(name) AndAlso .Item(name).Control IsNot Nothing Then
          Dim ctl As System.Windows.Forms.Panel = .Item(name).Control
          For Each ctrl As System.Windows.Forms.Control In ctl.Controls
            If ctrl.Name.ToLower = name.ToLower Then
              Return ctrl
            End If
          Next
        End If
      End With
      Return Nothing

    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Sub CtrlRemove(ByVal pane As DockableControlPane)
    Try
      If pane.Control IsNot Nothing Then
        Dim ctl As System.Windows.Forms.Panel = pane.Control
        ' The children are copied into an ArrayList first, because removing them from the live
        ' Controls collection while iterating it would alter that collection.
        For Each ctrl As System.Windows.Forms.Control In New System.Collections.ArrayList(ctl.Controls)
          ' Each control's layout is saved before it is removed and disposed.
          CtrlLayoutSave(ctrl)
          ctl.Controls.Remove(ctrl)
          ctrl.Dispose()
        Next
      End If

    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlsRemove()
    Try
      With Me.UltraDockManager1.ControlPanes
        ' Walks every control pane, including hidden ones, so each docked control is saved and
        ' disposed when the form closes.
        Dim pe As DockableControlPaneEnumerator = .GetEnumerator()
        Do While pe.MoveNext()
          CtrlRemove(pe.Current)
        Loop
      End With

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub CtrlLayoutSave(ByVal ctrl As Object)
    Try
      ' The parameter is typed Object, so SaveLayout is a late-bound call. The field is cleared so
      ' it no longer points at a control about to be disposed.
      If ctrl IsNot Nothing AndAlso (TypeOf ctrl Is QuadaVo.QuadaVo) Then
        ctrl.SaveLayout()
        Me._QuadaVo = Nothing
      End If

    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlLayoutLoad(ByVal ctrl As Object)
    Try
      ctrl.Dock = DockStyle.Fill
      If ctrl IsNot Nothing AndAlso (TypeOf ctrl Is QuadaVo.QuadaVo) Then
        ' LoadLayout is called late-bound, mirroring SaveLayout in CtrlLayoutSave.
        ctrl.LoadLayout()
      End If

    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlUpdateByName(ByVal name As String)
    Try
      Dim ctrl As System.Windows.Forms.Control = CtrlGet(name)
      ' When the pane's control has not been created yet, nothing is updated.
      If ctrl Is Nothing Then Exit Sub
      CtrlUpdate(ctrl)

    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Sub CtrlUpdate(ByVal ctrl As System.Windows.Forms.Control)
    Try
      If TypeOf ctrl Is QuadaVo.QuadaVo Then
        ' Passes the grid text captured at the ToolFindReplace click into the QuadaVo control.
        DirectCast(ctrl, QuadaVo.QuadaVo).SetFindConditions(Me._SelText)
      End If

    Catch ex As Exception
      Throw
    End Try
  End Sub

#End Region
End Class
