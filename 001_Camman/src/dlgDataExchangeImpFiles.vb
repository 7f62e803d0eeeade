' Lists files found under a configured directory in one grid (UltraGrid1) and keeps a single
' template data row in a second grid (CtlData1), then imports each selected file through
' ClsDataExchange using that template. The import options live in a clsDataExchangeImpFiles object
' shown in the property grid GalsaRen1, and changing any of its directory, mode, filter or
' search-option properties rebuilds the file list. Load prepares settings, docking, toolbars and
' the status strip. Shown creates the template row and fills the file grid. OK validates the
' template row and runs the import as a MyTask background task. Docking, toolbar and both grid
' layouts are written to XML files on closing and read back by the init methods under the same
' file names.
Imports System.Data.Common
Imports MelneNor
Imports SolmeFen
Imports GalsaRen
Imports MelneNorSettings
Imports JalleLia
Imports BrariTro
Imports EvteVik
Imports MelneNorSerializable
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock

Public Class dlgDataExchangeImpFiles
  ''' <summary>
  ''' Holds the UTbsMngEvent created at the end of UltraTbsMngInit for the toolbars manager, so the
  ''' wrapper stays referenced for the form's lifetime.
  ''' </summary>
  Private _UTbsMngEvent As UTbsMngEvent
  ''' <summary>
  ''' Non-Nothing only while a file load or an import task runs. OK_Button_Click uses it as a busy
  ''' guard, and DataLoadFiles starts a load only when it is Nothing. Both task paths reset it to
  ''' Nothing afterwards, including in their exception handlers.
  ''' </summary>
  Private _objTask As MyTask = Nothing
  ''' <summary>
  ''' File list bound to UltraGrid1. It is rebuilt by GetDataTable on every DataLoadFiles, and its
  ''' Key column (the full path) is the primary key.
  ''' </summary>
  Private _objDtFiles As DataTable
  ''' <summary>
  ''' Schema clone of the NcData table holding exactly one row: the template edited in CtlData1.
  ''' ImportFilesAction temporarily writes each file's base name into it before handing it to the
  ''' import.
  ''' </summary>
  Private _objDt As DataTable
  Private _frmData As frmData
  Private _pf As DbProviderFactory = Nothing
  ''' <summary>
  ''' Only its connection string is used. DataLoadUgDropDownCell opens a fresh connection from _pf
  ''' for each drop-down load instead of using this connection object.
  ''' </summary>
  Private _dbCnn As DbConnection
  ''' <summary>
  ''' Set to True by Escape in UltraGrid1 and reset to False just before each import run.
  ''' </summary>
  Private _bolIsEscape As Boolean = False
  ''' <summary>
  ''' File name and key passed to UGrid.DefaultLayoutLoad and UGrid.DefaultLayoutSave for the detail
  ''' grid's stored default layout.
  ''' </summary>
  Private _UgFilenameD As String = "Ug_frmData_Detail"
  Private _UgKeyD As String = "Standard_ImpFiles"
  ''' <summary>
  ''' Created in Load with the key "ImpFiles" and the StA and StU stores, and written back in
  ''' FormClosing through SaveSettings.
  ''' </summary>
  Private _objImpFiles As clsDataExchangeImpFiles

  ''' <summary>
  ''' Lets the caller read the import options the user chose after the dialog has closed.
  ''' </summary>
  Public ReadOnly Property ObjImpFiles() As clsDataExchangeImpFiles
    Get
      Return _objImpFiles
    End Get
  End Property

  ''' <summary>
  ''' InitializeComponent must run first so the designer controls exist. The connection and provider
  ''' factory are then taken from the given frmData, and the drop-down queries depend on both.
  ''' </summary>
  Sub New(ByVal frm As frmData)
    InitializeComponent()
    _frmData = frm
    _dbCnn = _frmData.DbCnn
    _pf = _frmData.DbPf
  End Sub

  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Try
      ' Clicks are ignored while a background task is still running, so a second import cannot
      ' start on top of the first.
      If _objTask Is Nothing = False Then
        If _objTask.IsBusy Then Exit Sub
      End If
      ' The dialog closes with OK whenever ImportFiles returns True. That also happens when
      ' nothing is imported, for example when the filter hides every row or no row can be
      ' selected.
      If ImportFiles() Then
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Try
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Saves the general form layout, then the property-grid label width, then the import settings.
  ''' The dock, toolbar and both grid layouts are written only when layout removal is not pending
  ''' and LayoutSave is on. Each file name follows the pattern FormName_ControlName.xml, the same
  ''' pattern the init methods read.
  ''' </summary>
  Private Sub dlgDataExchangeImpFiles_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      MyForm.LayoutSave(Me, StU, LayoutSave)
      With StU
        ' Read back in the Shown handler under the same key.
        If clsGlobal.LayoutSave Then .Item(Me.Name & ".LabelWidth") = GalsaRen1.LabelWidth
      End With
      _objImpFiles.SaveSettings()
      If bolLayoutRemove = False Then
        If LayoutSave Then
          Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{NameOf(UltraDockManager1)}.xml")
          UltraDockManager1.SaveAsXML(strFilename)
          strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{NameOf(UltraToolbarsManager1)}.xml")
          UltraToolbarsManager1.SaveAsXml(strFilename, True)
          strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{UltraGrid1.Name}.xml")
          UltraGrid1.DisplayLayout.SaveAsXml(strFilename)
          ' The stored value is the filter-row height. UltraGridInitFiles restores it only when it
          ' is greater than zero.
          StU.Item($"{Me.Name}.UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
          strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{CtlData1.Name}.xml")
          CtlData1.UltraGrid1.DisplayLayout.SaveAsXml(strFilename)
        End If
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Text is assigned twice, so the ToolImportFiles_Caption string is the title that remains. The
  ''' settings object must exist before it is handed to the property grid, and the dock manager,
  ''' toolbars and status strip are then built in that order.
  ''' </summary>
  Private Sub dlgDataExchangeImpFiles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    Try
      Text = Rm.GetString(Name & "_Text", "Frage")
      OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
      Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
      ' Importing writes data, so OK stays disabled when IsDbReadOnly is set.
      OK_Button.Enabled = Not IsDbReadOnly

      ' Details
      Icon = Rm.GetIcon("ToolImportFiles")
      Text = Rm.GetString("ToolImportFiles_Caption")
      GalsaRen1.PropertySort = PropertySort.Categorized
      _objImpFiles = New clsDataExchangeImpFiles("ImpFiles", StA, StU)
      GalsaRen1.SelectedObject = _objImpFiles
      ' Selects the first property so the grid opens with a focused entry.
      GalsaRen1.SelectFirst()

      MyForm.LayoutLoad(Me, StU)
      UltraDockManagerInit()
      UltraTbsMngInit()
      StatusStripInit()
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Grid and data work runs here rather than in Load, after the form is visible.
  ''' </summary>
  Private Sub dlgDataExchangeImpFiles_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    Try
      With StU
        Refresh()

        'Standard-Layout
        GalsaRen1.Visible = False
        ' When no width is stored, the label width defaults to 40 % of the property grid's width;
        ' a grid 300 pixels wide gets labels 120 pixels wide. The grid is hidden during the change
        ' to avoid a visible relayout.
        GalsaRen1.LabelWidth = CInt(.Item(Me.Name & ".LabelWidth", CInt(Me.GalsaRen1.Width * 0.4)))
        GalsaRen1.Visible = True

        Refresh()

      End With

      ' Clone copies only the schema, so the table starts empty and DataLoad adds the single
      ' template row.
      _objDt = New DsNcData().Tables("NcData").Clone
      CtlData1.UltraGrid1.DataSource = _objDt
      DataLoad()
      UltraGridInit()
      ' Rows(0) exists only because DataLoad has added the template row. If that failed, this line
      ' throws, the catch below reports it, and the file list is not loaded.
      CtlData1.UltraGrid1.ActiveRow = CtlData1.UltraGrid1.Rows(0)
      CtlData1.UgRegionSize()

      ' Loaded last, after the template grid is ready, so the background task does not overlap the
      ' detail grid setup.
      DataLoadFiles()

    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraDockManagerInit()
    Try
      ' BeginUpdate is paired with EndUpdate in the Finally block, so the dock manager leaves
      ' update mode even when loading the saved XML fails.
      UDockMng.SuspendSTAThreadWarning(UltraDockManager1)
      UltraDockManager1.BeginUpdate()
      Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{NameOf(UltraDockManager1)}.xml")
      ' A saved dock layout takes precedence. Only without one is the default drag style set.
      If IO.File.Exists(strFilename) Then
        UltraDockManager1.LoadFromXML(strFilename)
      Else
        UltraDockManager1.DragWindowStyle = DragWindowStyle.LayeredWindowWithIndicators
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    Finally
      UltraDockManager1.EndUpdate()
    End Try
  End Sub

  Private Sub UltraTbsMngInit()
    Try
      Dim dicTT As New Dictionary(Of String, cUT)
      ' Each key is a tool key, and UltraToolbarsManager1_ToolClick dispatches on the same
      ' strings, so renaming a key here needs the same change there and in UltraTbsMngInitRibbon.
      dicTT.Add("ToolCustomize", New cUT(enumToolType.ToolTool, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.F4, False, Nothing))
      dicTT.Add("ToolPropertyColumnsDetail", New cUT(enumToolType.ToolTool, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
      dicTT.Add("ToolPropertyGridDetail", New cUT(enumToolType.ToolTool, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
      dicTT.Add("ToolResetLayoutUgDetail", New cUT(enumToolType.ToolTool, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
      dicTT.Add("ToolSaveLayoutUgDetail", New cUT(enumToolType.ToolTool, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
      ' Popup menu shown by a right-click on the detail grid's row-selector header. It lists the
      ' five tools, passing DefaultableBoolean.True for the reset and customize entries.
      dicTT.Add("MenuPopupPropertyDetail", New cUT(enumToolType.MenuPopup, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, New List(Of cUTP) From {
        New cUTP("ToolPropertyColumnsDetail", DefaultableBoolean.Default),
        New cUTP("ToolPropertyGridDetail", DefaultableBoolean.Default),
        New cUTP("ToolResetLayoutUgDetail", DefaultableBoolean.True),
        New cUTP("ToolSaveLayoutUgDetail", DefaultableBoolean.Default),
        New cUTP("ToolCustomize", DefaultableBoolean.True)}))

      Dim dicTB As New Dictionary(Of String, cUB)
      Dim lstTP As New List(Of cUTP)
      ' Every dictionary key that starts with "Tool" goes onto the right-docked TbBar, so the five
      ' tools land there and MenuPopupPropertyDetail does not.
      For Each kvpTT As KeyValuePair(Of String, cUT) In dicTT
        If kvpTT.Key.StartsWith("Tool") Then lstTP.Add(New cUTP(kvpTT.Key, DefaultableBoolean.False))
      Next
      dicTB.Add("TbBar", New cUB(DockedPosition.Right, 0, 0, False, False, lstTP))

      Dim dicUTRG As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

      Dim lstInstance As New List(Of String)
      Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{NameOf(UltraToolbarsManager1)}.xml")
      ' Receives the file name that FormClosing writes, so a saved toolbar layout can be applied.
      ' lstInstance is passed empty.
      UTbsMng.Init(UltraToolbarsManager1, dicTT, dicTB, dicUTRG, strFilename, lstInstance)
      UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

      UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
      ' The restore point is taken after all tools are created and customizing is allowed, so a
      ' reset returns to this state.
      UltraToolbarsManager1.CreateRestorePoint()
      _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds one ribbon tab, RibbonTabLayout, with four groups (common, reset, save, menu) that
  ''' reference tools already defined in UltraTbsMngInit. Every cUTP key here must exist in that
  ''' method's dictionary.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
    Dim uTRG As New Dictionary(Of String, cURT)
    Dim uTGD As New Dictionary(Of String, cURTG)
    uTGD.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP) From {
                 New cUTP("ToolPropertyColumnsDetail", DefaultableBoolean.False),
                 New cUTP("ToolPropertyGridDetail", DefaultableBoolean.False)}))
    uTGD.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP) From {
                         New cUTP("ToolResetLayoutUgDetail", DefaultableBoolean.False)}))
    uTGD.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP) From {
                         New cUTP("ToolSaveLayoutUgDetail", DefaultableBoolean.False)}))
    uTGD.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP) From {
                         New cUTP("ToolCustomize", DefaultableBoolean.False)}))
    uTRG.Add("RibbonTabLayout", New cURT(False, uTGD))

    Return uTRG
  End Function

  ''' <summary>
  ''' Fills the template row with defaults: empty file name, program number and machine, data type
  ''' Prg, and the current user and time for author, programmer and both dates.
  ''' </summary>
  Private Sub DataLoad()
    Try
      Dim drU As DataRow = _objDt.NewRow()
      drU.Item("Filename") = ""
      drU.Item("ProgramNumber") = ""
      drU.Item("Machine") = ""
      drU.Item("DataType") = enumCamDataType.Prg
      drU.Item("Author") = EvteVik.EvteVik.Username
      drU.Item("CreateDate") = Now()
      drU.Item("Programmer") = EvteVik.EvteVik.Username
      drU.Item("LastEditDate") = Now()

      ' When the row already exists, only its ItemArray is overwritten, so the bound row object
      ' stays the same. Otherwise the table is cleared and the new row added, which guarantees
      ' exactly one row.
      If _objDt.Rows.Count = 1 Then
        _objDt.Rows(0).ItemArray = drU.ItemArray
      Else
        _objDt.Rows.Clear()
        _objDt.Rows.Add(drU)
      End If
      ' Accepting changes marks the defaults as the row's unchanged starting values.
      _objDt.AcceptChanges()

      ' Column setup and drop-down loading for this table are passed to the owning frmData.
      CType(Owner, frmData).UltraGridColInitCtl(UltraGrid1, _objDt)
      CType(Owner, frmData).DataLoadUgDropDown(UltraGrid1)
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Each drop-down is widened to its column. DropDown-style columns reload their list on every
  ''' open. ElecRefFilename reloads only when it is DropDownValidate and the row's DataType is
  ''' Elc.
  ''' </summary>
  Private Sub CtlData1_UgBeforeCellListDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles CtlData1.UgBeforeCellListDropDown
    Try
      ' Filter rows, group rows and other non-data rows get no list reload.
      If e.Cell.Row.IsDataRow = False Then Exit Sub
      If TypeOf e.Cell.Column.ValueList Is UltraDropDown Then
        ' ValueListResolved can be Nothing, so the width is set only when a drop-down is actually
        ' resolved.
        Dim ud As UltraDropDown = CType(e.Cell.ValueListResolved, UltraDropDown)
        If ud Is Nothing = False Then
          ud.DropDownWidth = e.Cell.Column.CellSizeResolved.Width
        End If
        If e.Cell.Column.Style = ColumnStyle.DropDown Then
          DataLoadUgDropDownCell(e.Cell.Column)
        ElseIf e.Cell.Column.Key.ToLower = "elecreffilename" Then
          If e.Cell.Column.Style = ColumnStyle.DropDownValidate Then
            ' DBNull is tested first, because comparing DBNull against the enum value would throw.
            If IsDBNull(e.Cell.Row.Cells("datatype").Value) = False Then
              If e.Cell.Row.Cells("datatype").Value = enumCamDataType.Elc Then
                DataLoadUgDropDownCell(e.Cell.Column)
              End If
            End If
          End If
        Else
          ' The other lists (Machine, DataType) are loaded by DataLoadUgDropDownCell's own branches.
          DataLoadUgDropDownCell(e.Cell.Column)
        End If
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub CtlData1_UgClickCellButton(ByVal sender As Object, ByVal e As UltraWinGrid.CellEventArgs) Handles CtlData1.UgClickCellButton
    Try
      If e.Cell.Column.Key.ToLower = "Filename".ToLower Then
      ElseIf e.Cell.Column.Key.ToLower = "ProgramNumber".ToLower Then
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub CtlData1_UgMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CtlData1.UgMouseDown
    Try
      Dim ug As UltraGrid = CType(sender, UltraGrid)
      Dim uie As Infragistics.Win.UIElement

      ' LastElementEntered is the UI element under the mouse at the time of the click.
      uie = ug.DisplayLayout.UIElement.LastElementEntered
      If uie Is Nothing Then Exit Sub
      ' A click outside any cell ends cell editing, so a click on a row selector does not leave an
      ' editor open.
      If CType(uie.GetContext(GetType(UltraGridCell)), UltraGridCell) Is Nothing Then ug.PerformAction(UltraGridAction.ExitEditMode)
      ' If a cell is still in edit mode, the click belongs to the editor and nothing else is done.
      If DataCellIsInEditMode() Then Exit Sub

      ' A right-click on the row-selector header or on the corner intersection opens the
      ' MenuPopupPropertyDetail popup defined in UltraTbsMngInit.
      If TypeOf uie Is RowSelectorHeaderUIElement Or TypeOf uie Is RowColRegionIntersectionUIElement Then
        If e.Button = Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupPropertyDetail")
        End If
      ElseIf TypeOf uie Is RowSelectorUIElement Then
        If e.Button <> Windows.Forms.MouseButtons.Right Then
          ' Any button except the right one on a row selector commits pending cell edits to the
          ' template table.
          CtlData1.UltraGrid1.UpdateData()
        End If
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when CtlData1's grid has an active cell that is in edit mode. It returns
  ''' False when there is no active cell or when an exception is reported.
  ''' </summary>
  Private Function DataCellIsInEditMode() As Boolean
    Dim bolRet As Boolean
    Try
      With CtlData1.UltraGrid1
        If Not .ActiveCell Is Nothing Then
          If .ActiveCell.IsInEditMode Then
            bolRet = True
            Return bolRet
          End If
        End If
      End With
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
    Return bolRet
  End Function

  ''' <summary>
  ''' After an edit is cancelled, casing is reapplied and the cell's error mark is cleared.
  ''' </summary>
  Private Sub _CtlData_UgAfterCellCancelUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles CtlData1.UgAfterCellCancelUpdate
    Try
      Try
        ' The inner Try swallows any casing failure, so SetUgError below still runs and the error
        ' mark is always cleared.
        If clsGlobal.CharacterCasingCount = 0 Then Exit Try
        ' LayCol rows are found by primary key equal to the column key. Columns without a LayCol
        ' row keep their value unchanged.
        Dim drL As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(e.Cell.Column.Key)
        If IsNothing(drL) = False Then
          ' The stored integer is converted to the CharacterCasing enumeration before it is
          ' applied.
          Dim enumCasing As CharacterCasing = CInt(drL.Item("CharacterCasing"))
          UGrid.CellValueCharacterCasing(e.Cell, enumCasing)
        End If
      Catch
      End Try
      UGrid.SetUgError(e.Cell, Nothing)
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Clears the error first, then applies the casing configured for the column. Unlike the other
  ''' handlers, this catch shows no message and silently discards any exception.
  ''' </summary>
  Private Sub _CtlData_UgAfterCellUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles CtlData1.UgAfterCellUpdate
    Try
      UGrid.SetUgError(e.Cell, Nothing)
      ' A CharacterCasingCount of zero skips the LayCol lookup entirely.
      If clsGlobal.CharacterCasingCount = 0 Then Exit Sub
      Dim drL As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(e.Cell.Column.Key)
      If IsNothing(drL) = False Then
        Dim enumCasing As CharacterCasing = CInt(drL.Item("CharacterCasing"))
        UGrid.CellValueCharacterCasing(e.Cell, enumCasing)
      End If
    Catch exART As Exception
    End Try
  End Sub

  Private Sub _CtlData_UgAfterRowCancelUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles CtlData1.UgAfterRowCancelUpdate
    Try
      UGrid.SetUgError(e.Row, Nothing)
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub _CtlData_UgAfterRowUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles CtlData1.UgAfterRowUpdate
  End Sub

  Private Sub _CtlData_UgBeforeRowUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles CtlData1.UgBeforeRowUpdate
  End Sub

  Private Sub _CtlData_UgCellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles CtlData1.UgCellChange
    Try
      If e.Cell.DataChanged Then
        ' An error mark is cleared as soon as the edited value matches the cell's original value
        ' again.
        If CObj(e.Cell.Value).Equals(e.Cell.OriginalValue) Then
          UGrid.SetUgError(e.Cell, "")
        End If
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Shows a data error as a mark on the cell, or on the row when no cell is given.
  ''' </summary>
  Private Sub _CtlData_UgError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles CtlData1.UgError
    Try
      If e.DataErrorInfo.Cell Is Nothing = False Then
        UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
      ElseIf e.DataErrorInfo.Row Is Nothing = False Then
        UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
      End If
      ' Cancelling stops the grid's own error handling, so the error appears only as the mark set
      ' above.
      e.Cancel = True
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub


  ''' <summary>
  ''' Rebuilds the file list: the grid is unbound, a fresh table is created, and UltraGridInitFiles
  ''' binds it and applies the layout. The rows are added afterwards by the background task while
  ''' grid events and row synchronization are paused.
  ''' </summary>
  Private Sub DataLoadFiles()
    Try
      ' Unbinding first keeps the grid from referencing the old table while a new one is created.
      UltraGrid1.DataSource = Nothing
      _objDtFiles = GetDataTable()
      UltraGridInitFiles()
      UltraGridColInitFiles(UltraGrid1)

      UltraGrid1.Refresh()

      'GridInit
      Using New WaitCursor
        UltraGrid1.EventManager.AllEventsEnabled = False
        UltraGrid1.BeginUpdate()
        UltraGrid1.SuspendRowSynchronization()
        Dim strSelect As String = String.Empty

        ' A new load starts only when no task is running. Otherwise the freshly bound table stays
        ' empty.
        If _objTask Is Nothing Then
          _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm,
                                Rm.GetString("msg_DataLoadZipFiles", "DataLoadZipFiles"))
          ' The lambda receives _objTask so DataLoadFilesAction can find its progress entry and
          ' cancellation token.
          _objTask.TaskAdd(New Task(Sub() DataLoadFilesAction(_objTask)))
          _objTask.Run(Me, TaskTimeoutTask)
          If _objTask.ErrMsg.Length = 0 Then
            Dim strMsg As String = Rm.GetString("Msg_Ready", "Fertig")
          Else
            Dim strMsg As String = _objTask.ErrMsg
          End If
          ' Clearing the field makes the next DataLoadFiles call or OK click possible again.
          _objTask = Nothing
        End If

        UltraGrid1.ResumeRowSynchronization()
        UltraGrid1.EndUpdate()
        UltraGrid1.EventManager.AllEventsEnabled = True
      End Using
    Catch exART As Exception
      _objTask = Nothing
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    Finally
      ' Re-enabled here as well, so grid events come back on even when the load throws.
      UltraGrid1.EventManager.AllEventsEnabled = True
      Me.UseWaitCursor = False
    End Try
  End Sub

  ''' <summary>
  ''' Runs inside the MyTask task and fills _objDtFiles with one row per file found. Its progress
  ''' entry is looked up by the current task id, so it must run as a task registered through
  ''' TaskAdd.
  ''' </summary>
  Private Sub DataLoadFilesAction(ByVal objMyTask As MyTask)
    Try
      Dim intTaskId As Integer = Task.CurrentId
      Dim objMyTaskProgress As LorvotroProgressChangedEventArgs = Nothing
      If objMyTask Is Nothing = False Then
        objMyTaskProgress = objMyTask.Item(intTaskId)
        objMyTaskProgress.ProgressState = 27
        objMyTaskProgress.ProgressText = "DataLoadFiles"
        objMyTaskProgress.ProgressValue = 0
      End If

      ' Searches ImpDirJob unless ImpModeFiles is DirNc, in which case ImpDirNc is searched.
      Dim strFileDirNc As String = _objImpFiles.ImpDirJob
      If _objImpFiles.ImpModeFiles = JalleLia.IClsDataExchange.enumImpModeFiles.DirNc Then
        strFileDirNc = _objImpFiles.ImpDirNc
      End If
      Dim strFilterNc As String = _objImpFiles.ImpFilter.Trim()

      ' Nothing is added when the directory does not exist or the trimmed filter is empty, so the
      ' grid shows an empty list.
      If IO.Directory.Exists(strFileDirNc) And strFilterNc.Length > 0 Then
        Dim strFileFilterNc As String = String.Empty
        Dim bolFileSearchMode As Boolean = False
        Dim objIoFile As New EvteVik.EvteVikFile
        Dim intSearchOption As Integer = -1
        ' GetFiles receives 0 for TopDirectoryOnly and -1 for any other search option.
        If _objImpFiles.ImpSearchOption = IO.SearchOption.TopDirectoryOnly Then intSearchOption = 0
        objIoFile.GetFiles(objMyTask, strFileDirNc, intSearchOption, strFilterNc,
                           FileSearchMode, bolFileSearchMode, strFileFilterNc)

        ' The progress maximum is the number of files found, and the value below counts up by one
        ' per file.
        If objMyTaskProgress Is Nothing = False Then objMyTaskProgress.ProgressMax = objIoFile.Files.Count
        Dim intIdx As Integer = 0
        For Each strF As String In objIoFile.Files
          If objMyTaskProgress Is Nothing = False Then
            intIdx += 1
            objMyTaskProgress.ProgressValue = intIdx
          End If
          ' Columns are written by position and must match the order in GetDataTable: full path
          ' (the key), name, directory, creation time, last-access time, size in bytes. For
          ' C:\Jobs\A1\A1.nc this gives the name A1.nc and the directory C:\Jobs\A1.
          Dim drNC As DataRow = _objDtFiles.NewRow()
          drNC.Item(0) = strF
          Dim fi As IO.FileInfo = New IO.FileInfo(strF)
          drNC.Item(1) = fi.Name
          drNC.Item(2) = fi.DirectoryName
          drNC.Item(3) = fi.CreationTime
          drNC.Item(4) = fi.LastAccessTime
          drNC.Item(5) = fi.Length
          ' Key is the primary key, so a duplicate path makes Rows.Add throw, and that exception
          ' reaches the task.
          _objDtFiles.Rows.Add(drNC)
          If objMyTask Is Nothing = False Then
            ' Cancellation is checked after each file. ThrowIfCancellationRequested raises
            ' OperationCanceledException, which the catch below rethrows to MyTask.
            If objMyTask.Po.CancellationToken.IsCancellationRequested = True Then
              objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
            End If
          End If
        Next
        ' Accepting changes marks all loaded rows as unchanged.
        _objDtFiles.AcceptChanges()
      End If

    Catch exCR As Exception
      ' Rethrown so MyTask receives the error, presumably reported through ErrMsg.
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Tool keys match those registered in UltraTbsMngInit. The property, reset and save tools act on
  ''' CtlData1's grid in Detail layout mode.
  ''' </summary>
  Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    Try
      If e.Tool.Key <> "" Then
        If e.Tool.Key = "ToolCustomize" Then
          UltraToolbarsManager1.Customize()
        ElseIf e.Tool.Key = "ToolPropertyColumnsDetail" Then
          If CtlData1 Is Nothing = False Then UGrid.ShowPropertyColumns(CtlData1.UltraGrid1, UGrid.enumGridLayoutMode.Detail, 0)
        ElseIf e.Tool.Key = "ToolPropertyGridDetail" Then
          If CtlData1 Is Nothing = False Then UGrid.ShowPropertyGrid(CtlData1.UltraGrid1, UGrid.enumGridLayoutMode.Detail, False, -1, StU, LayoutSave)
        ElseIf e.Tool.Key = "ToolResetLayoutUgDetail" Then
          If CtlData1 Is Nothing = False Then ResetLayoutUgDetail()
        ElseIf e.Tool.Key = "ToolSaveLayoutUgDetail" Then
          If CtlData1 Is Nothing = False Then SaveLayoutUgDetail()
        End If
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub GalsaRen1_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles GalsaRen1.PropertyValueChanged
    Try
      ' Only these five properties change which files are found, so only they trigger a full
      ' reload. Other options, such as overwrite or error handling, take effect only at import
      ' time. Names are compared case-insensitively.
      If e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpModeFiles".ToLower Then
        DataLoadFiles()
      ElseIf e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpSearchOption".ToLower Then
        DataLoadFiles()
      ElseIf e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpFilter".ToLower Then
        DataLoadFiles()
      ElseIf e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpDirJob".ToLower Then
        DataLoadFiles()
      ElseIf e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpDirNc".ToLower Then
        DataLoadFiles()
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' With a saved layout, the data is bound before LoadFromXml so the layout applies to existing
  ''' columns, and the stored filter-row height is restored. Without one, a default layout is built:
  ''' read-only, single band, row selectors, multi-column sort, and a filter row that uses Contains
  ''' and filters on every keystroke. Binding comes last in that case.
  ''' </summary>
  Private Sub UltraGridInitFiles()
    Try
      Dim strPathFilenameL As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{UltraGrid1.Name}.xml")
      If IO.File.Exists(strPathFilenameL) Then
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""
          .SetDataBinding(_objDtFiles, Nothing)
          .DisplayLayout.LoadFromXml(strPathFilenameL)
          Dim intH As Integer = StU.Item($"{Me.Name}.UltraGrid1.RowHeight", 0)
          If intH > 0 Then .DisplayLayout.Rows.FilterRow.Height = intH
          .UpdateMode = UpdateMode.OnCellChange
        End With
      Else
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""
          .DisplayLayout.ViewStyle = ViewStyle.SingleBand
          .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
          .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
          .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
          .DisplayLayout.Override.AllowMultiCellOperations =
            AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
          .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
          .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
          .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
          .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
          .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
          .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
          .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
          .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
          .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
          .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
          .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
          .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
          .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
          .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo
          .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
          .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
          .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
          UGrid.DefaultRowAppearance(UltraGrid1, StA)
          .DisplayLayout.MaxColScrollRegions = 1
          .DisplayLayout.MaxRowScrollRegions = 1
          .SetDataBinding(_objDtFiles, Nothing)
        End With
      End If

    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Passes every band-0 column to UGrid.SetColDateTimeMaskInput. These are the six columns created
  ''' by GetDataTable.
  ''' </summary>
  Private Sub UltraGridColInitFiles(ByRef ugGrid As UltraGrid)
    Try
      For Each ugCol As UltraGridColumn In ugGrid.DisplayLayout.Bands(0).Columns
        UGrid.SetColDateTimeMaskInput(ugCol)
      Next
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' A saved detail layout is loaded when its XML exists. Otherwise CtlData1's own default init
  ''' runs and the stored default layout is applied without a dialog. The column setup after the If
  ''' runs in both cases.
  ''' </summary>
  Private Sub UltraGridInit()
    Try
      Dim strPathFilenameL As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{CtlData1.Name}.xml")
      With CtlData1
        If IO.File.Exists(strPathFilenameL) Then
          .UltraGrid1.DisplayLayout.LoadFromXml(strPathFilenameL)
          UGrid.UseFixedHeaders(.UltraGrid1)
        Else
          .UltraGridInit2()
          ResetLayoutUgDetail2(False)
        End If
        .UltraGrid1.Text = ""
        .UltraGrid1.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
        ' Captions, activation, style and masks come from LayCol, and the drop-down lists are
        ' attached by the owning form.
        UltraGridColInit(.UltraGrid1)
        _frmData.DataLoadUgDropDown(.UltraGrid1)
        UGrid.DefaultRowAppearance(.UltraGrid1, StA)

        .UltraGrid1.DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False
        .UltraGrid1.DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False

        ' Filename and ProgramNumber are disabled because ImportFiles overwrites them with
        ' "$(Filename)" and ImportFilesAction sets them per file. Anything a user typed there
        ' would be lost.
        .UltraGrid1.DisplayLayout.Bands(0).Columns("filename").Style = ColumnStyle.Edit
        .UltraGrid1.DisplayLayout.Bands(0).Columns("filename").CellActivation = Activation.Disabled

        .UltraGrid1.DisplayLayout.Bands(0).Columns("programnumber").Style = ColumnStyle.Edit
        .UltraGrid1.DisplayLayout.Bands(0).Columns("programnumber").CellActivation = Activation.Disabled
      End With
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Applies the LayCol settings to every grid column whose key has a row there, and skips all
  ''' others. The whole method returns early when DsLayCols is Nothing.
  ''' </summary>
  Private Sub UltraGridColInit(ByRef ugGrid As UltraGrid)
    Try
      If clsGlobal.DsLayCols Is Nothing Then Exit Sub
      For Each drL As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows
        If ugGrid.DisplayLayout.Bands(0).Columns.Exists(CStr(drL.Item("Key"))) Then
          Dim ugCol As UltraGridColumn = ugGrid.DisplayLayout.Bands(0).Columns(CStr(drL.Item("Key")))
          With ugCol
            ' The caption is written to the DataColumn of _objDt rather than to the grid column,
            ' so this method assumes the grid is bound to _objDt.
            _objDt.Columns(.Key).Caption = CStr(drL.Item("Caption"))
            ' The activation and style come from the ActivationImp and StyleImp columns, which are
            ' the import-specific values in LayCol.
            .CellActivation = CShort(drL.Item("ActivationImp"))
            .Style = CShort(drL.Item("StyleImp"))
            ' Only string columns take the multi-line setting from LayCol. Every other type is
            ' forced to single line and given the default sort comparer.
            If .DataType = GetType(String) Then
              .CellMultiLine = CShort(drL.Item("MultiLine"))
            Else
              .CellMultiLine = DefaultableBoolean.False
              .SortComparer = Nothing
            End If
            UGrid.SetColMaskInput(drL, ugCol)
          End With
        End If
      Next
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds the empty file-list schema that DataLoadFilesAction fills by column position, so the
  ''' column order here must not change without changing that method.
  ''' </summary>
  Private Function GetDataTable() As DataTable
    Try
      Dim objDt As DataTable = New DataTable("file")
      With objDt
        .Columns.Add(New DataColumn("Key", GetType(String)))
        .Columns.Add(New DataColumn("Filename", GetType(String)))
        .Columns.Add(New DataColumn("Directory", GetType(String)))
        .Columns.Add(New DataColumn("CreationTime", GetType(DateTime)))
        .Columns.Add(New DataColumn("LastAccessTime", GetType(DateTime)))
        .Columns.Add(New DataColumn("Length", GetType(Long)))
        For Each colDt As DataColumn In objDt.Columns
          ' Resource key example: the Length column looks up
          ' "DataSet_ImpFiles_Table_file_Column_Length_Caption" and falls back to "Length" when no
          ' text exists.
          colDt.Caption = Rm.GetString($"DataSet_{"ImpFiles"}_Table_{objDt.TableName}_Column_{colDt.ColumnName}_Caption",
            colDt.ColumnName)
        Next
        ' pk(0) declares a one-element array, so the loop runs once and only Key (the full path)
        ' becomes the primary key.
        Dim pk(0) As DataColumn
        For i As Integer = 0 To pk.Length - 1
          pk(i) = .Columns(i)
        Next
        .PrimaryKey = pk
      End With
      Return objDt
    Catch exART As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Validates and completes the template row, configures a ClsDataExchange, and imports every
  ''' selected file in a background task. It returns True to close the dialog and False to keep it
  ''' open, after a validation error, a refused error dialog or an exception.
  ''' </summary>
  Private Function ImportFiles() As Boolean
    Dim li As ClsDataExchange = Nothing
    Try
      ' With no visible rows, or no row that can be selected even after selecting the active one,
      ' it returns True without importing anything.
      If UltraGrid1.Rows.FilteredInRowCount = 0 Then Return True
      If UltraGrid1.Selected.Rows.Count = 0 Then UGrid.SelectActiveRow(UltraGrid1)
      If UltraGrid1.Selected.Rows.Count = 0 Then Return True

      With CtlData1.UltraGrid1
        Dim drL As DataRow = CType(.Rows(0).ListObject, DataRowView).Row
        ' Old errors are cleared so that only the required-field check below can block the import.
        drL.ClearErrors()

        ' Pending cell edits are committed to the DataRow before its values are read and changed.
        .UpdateData()

        With .Rows(0)
          ' An empty DataType defaults to Prg. The required-field check below depends on it
          ' through the column name.
          If .Cells("DataType").Value Is DBNull.Value Then
            .Cells("DataType").Value = enumCamDataType.Prg
          End If
          Dim enumDT As enumCamDataType = .Cells("DataType").Value
          ' "$(Filename)" placeholders mark the per-file fields. ImportFilesAction replaces them
          ' with each file's base name and restores them after every file.
          .Cells("Filename").Value = "$(Filename)"
          .Cells("ProgramNumber").Value = "$(Filename)"
          .Cells("Author").Value = EvteVik.EvteVik.Username
          .Cells("CreateDate").Value = Now()

          ' Casing is applied to every cell that has a LayCol row, and only when any casing rule
          ' exists.
          If clsGlobal.CharacterCasingCount > 0 Then
            For Each ugc As UltraGridCell In .Cells
              Dim drLay As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugc.Column.Key)
              If IsNothing(drLay) = False Then
                Dim enumCasing As CharacterCasing = CInt(drLay.Item("CharacterCasing"))
                UGrid.CellValueCharacterCasing(ugc, enumCasing)
              End If
            Next
          End If
          ' Both key fields get the PrimaryKeyCharacterCasing setting, Normal when unset, on top
          ' of any column rule above.
          UGrid.CellValueCharacterCasing(.Cells("filename"), clsGlobal.StU.Item("PrimaryKeyCharacterCasing", CharacterCasing.Normal))
          UGrid.CellValueCharacterCasing(.Cells("programnumber"), clsGlobal.StU.Item("PrimaryKeyCharacterCasing", CharacterCasing.Normal))

          'Pflichtfeld Pruefung:
          .Update()
          ' The required flag is read from the LayCol column named "Required" plus the data-type
          ' name; for DataType Prg that is "RequiredPrg". A cell is missing when its text,
          ' trimmed, is empty. DBNull gives an empty string, so null values count as missing as
          ' well.
          For Each ugc As UltraGridCell In .Cells
            Dim dr As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugc.Column.Key)
            If dr Is Nothing = False Then
              Dim strKey As String = $"Required{enumDT.ToString}"
              If clsGlobal.DsLayCols.Tables("LayCol").Columns.Contains(strKey) Then
                If CBool(dr.Item(strKey)) Then
                  If ugc.Value.ToString.Trim.Length = 0 Then
                    UGrid.SetUgError(ugc, "VarValMissing")
                  End If
                End If
              End If
            End If
          Next
        End With

        ' If the DataRow reports errors, the first column in error is unhidden, activated and put
        ' into edit mode. Exit For limits this to one column, and the dialog stays open.
        If drL.HasErrors Then
          For Each cError As DataColumn In drL.GetColumnsInError()
            If .Rows(0).Cells(cError.ColumnName).Column.Hidden Then
              .Rows(0).Cells(cError.ColumnName).Column.Hidden = False
            End If
            .Rows(0).Cells(cError.ColumnName).Activate()
            CtlData1.UltraGrid1.PerformAction(UltraGridAction.EnterEditMode)
            Exit For
          Next
          Return False
        End If
      End With

      li = New ClsDataExchange
      With li
        .bolNstRelDel = True

        ' Source and destination both use the connection string stored under "DcCnn", so the data
        ' is copied within the same database.
        .DbDcSrc = New BrariTro.BrariTroCls(StA.Item("DcCnn"))
        .DbDcSrcInit()

        .DbDcDst = New BrariTro.BrariTroCls(StA.Item("DcCnn"))
        .DbDcDstInit()

        ' The destination directory is the "$(Temp)" placeholder, and both rename modes ignore
        ' name clashes.
        .strDstDir = "$(Temp)"
        .intExpMode = JalleLia.IClsDataExchange.enumExpMode.DataCopyFilesCopy
        ' The mode for D rows comes from the user's settings, while the mode for M rows is always
        ' Add.
        .intExpRowModeD = _objImpFiles.ImpRowModeD
        .intExpRowModeM = JalleLia.IClsDataExchange.enumExpRowModeD.Add
        .intFileRenameMode = JalleLia.enumCamFileRenameMode.RenameIgnore
        .intFileRenameModeDat = JalleLia.enumCamFileRenameMode.RenameIgnore
        .intDatStructurMode = _objImpFiles.DatStructurMode
        .strSrcDataComment = Nothing
        ' Overwrite and error-ignore flags are set only when enabled. Otherwise ClsDataExchange
        ' keeps its own defaults.
        If _objImpFiles.ImpFileOverwrite Then
          .OverWrite = True
          .OverWriteIterate = True
        End If
        If _objImpFiles.ImpErrorIgnore Then
          .ErrIgnore = True
          .ErrIterate = True
        End If
      End With

      _bolIsEscape = False
      Using New WaitCursor
        ' File-grid events are paused during the import, because ImportFilesAction reads the
        ' selection and changes a grid setting from inside the task.
        UltraGrid1.EventManager.AllEventsEnabled = False
        _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm,
                              "ImportFiles")
        ' The lambda captures li, so the task works on this configured ClsDataExchange instance.
        _objTask.TaskAdd(New Task(Sub() ImportFilesAction(_objTask, li)))
        _objTask.Run(Me, TaskTimeoutTask)
        If _objTask.ErrMsg.Length > 0 Then
          MsgBox(_objTask.ErrMsg)
        End If
        _objTask = Nothing
        UltraGrid1.EventManager.AllEventsEnabled = True
      End Using

      Dim bolRet As Boolean = True
      ' After errors, the import object's dialog decides: OK still closes this dialog, and any
      ' other result keeps it open.
      If li.HasErros() Then
        If li.ShowDialog() = Windows.Forms.DialogResult.OK Then
          bolRet = True
        Else
          bolRet = False
        End If
      End If
      li.Dispose()
      ' Setting li to Nothing keeps the Finally block from disposing it a second time, so the
      ' Finally dispose only runs when an exception skipped these lines.
      li = Nothing
      Return bolRet
    Catch exART As Exception
      _objTask = Nothing
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
      Return False
    Finally
      UltraGrid1.EventManager.AllEventsEnabled = True
      If li IsNot Nothing Then li.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Imports each selected file in turn, using the template row with Filename and ProgramNumber set
  ''' to the file's base name. It runs inside the MyTask task and finds its progress entry by task
  ''' id.
  ''' </summary>
  Private Sub ImportFilesAction(ByVal objMyTask As MyTask, ByVal objDataExchange As ClsDataExchange)
    Try
      Dim intTaskId As Integer = Task.CurrentId
      Dim objMyTaskProgress As LorvotroProgressChangedEventArgs = Nothing
      If objMyTask Is Nothing = False Then
        objMyTaskProgress = objMyTask.Item(intTaskId)
        objMyTaskProgress.ProgressState = 27
        objMyTaskProgress.ProgressText = "ImportFiles"
        objMyTaskProgress.ProgressValue = 0
        ' The progress maximum is the number of selected rows, and the value counts up once per
        ' imported row.
        objMyTaskProgress.ProgressMax = UltraGrid1.Selected.Rows.Count
      End If

      Dim dr As DataRow = _objDt.Rows(0)
      UltraGrid1.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
      ' The selection is sorted and copied into an array first, so the loop runs over a fixed
      ' snapshot instead of the live selected-rows collection.
      UltraGrid1.Selected.Rows.Sort()
      Dim ugrColl(UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow
      UltraGrid1.Selected.Rows.CopyTo(ugrColl, 0)
      For Each ugr As UltraGridRow In ugrColl
        ' Rows are re-checked for selection, because rows deselected after the snapshot are
        ' skipped.
        If ugr.Selected Then
          Dim strF As String = ugr.Cells("Key").Value
          If objMyTaskProgress Is Nothing = False Then
            objMyTaskProgress.ProgressText = strF
            objMyTaskProgress.ProgressValue += 1
          End If
          Dim strFilenameWoE As String = IO.Path.GetFileNameWithoutExtension(strF)
          Dim strJobDir As String = _objImpFiles.ImpDirJob
          Dim strNcDir As String = _objImpFiles.ImpDirNc
          Dim strOptDir As String = _objImpFiles.ImpDirOpt
          Dim strFilename As String = IO.Path.GetFileName(strF)
          Dim intDirTypeSrc As EnumCamDirType = EnumCamDirType.dirJob
          ' The source counts as dirNc when the file lies in a folder named after its base name
          ' under ImpDirJob or ImpDirNc, directly or deeper; the comparison ignores case. With
          ' ImpDirJob D:\Job, the path D:\Job\P100\P100.nc gives dirNc, while D:\Job\P100.nc stays
          ' dirJob.
          If strF.ToLower = (strJobDir & "\" & strFilenameWoE & "\" & strFilename).ToLower OrElse
            strF.ToLower Like (strJobDir & "\" & strFilenameWoE & "\" & "*\" & strFilename).ToLower OrElse
            strF.ToLower = (strNcDir & "\" & strFilenameWoE & "\" & strFilename).ToLower OrElse
            strF.ToLower Like (strNcDir & "\" & strFilenameWoE & "\" & "*\" & strFilename).ToLower Then
            intDirTypeSrc = EnumCamDirType.dirNc
          End If

          dr.Item("Filename") = strFilenameWoE
          dr.Item("ProgramNumber") = strFilenameWoE
          ' Accepting changes makes the base name the row's current unchanged value before the
          ' template is handed to the import.
          dr.AcceptChanges()

          objDataExchange.ImportFiles(strFilenameWoE, _objDt, strJobDir, strNcDir, strOptDir, intDirTypeSrc,
                                      objMyTask, objMyTaskProgress)

          ' The placeholders are restored after every file, so each file starts from the same
          ' template.
          dr.Item("Filename") = "$(Filename)"
          dr.Item("ProgramNumber") = "$(Filename)"
          dr.AcceptChanges()
          ' CancelAll ends the loop after the current file, and a task cancellation also stops it
          ' through the exception thrown below.
          If objDataExchange.CancelAll Then Exit For

          If objMyTask Is Nothing = False Then
            If objMyTask.Po.CancellationToken.IsCancellationRequested = True Then
              objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
            End If
          End If
        End If
      Next

    Catch exCR As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Creates the status items and gives each a Name, because StatusStripText looks them up by these
  ''' names. Status springs to fill the free width, the progress bar starts hidden, and Space is
  ''' fixed at 155 pixels.
  ''' </summary>
  Private Sub StatusStripInit()
    Try
      Dim tsl As ToolStripStatusLabel = Nothing
      tsl = New ToolStripStatusLabel()
      tsl.Name = "Status"
      tsl.Spring = True
      tsl.TextAlign = ContentAlignment.MiddleLeft
      tsl.Text = ""
      StatusStrip1.Items.Add(tsl)

      Dim tspbStatus As New ToolStripProgressBar()
      tspbStatus.Name = "Progress"
      tspbStatus.Visible = False
      StatusStrip1.Items.Add(tspbStatus)

      tsl = New ToolStripStatusLabel()
      tsl.Name = "Select"
      tsl.TextAlign = ContentAlignment.MiddleLeft
      tsl.Text = ""
      tsl.BorderSides = (ToolStripStatusLabelBorderSides.Left)
      StatusStrip1.Items.Add(tsl)

      tsl = New ToolStripStatusLabel()
      tsl.Name = "Filter"
      tsl.TextAlign = ContentAlignment.MiddleLeft
      tsl.Text = ""
      tsl.BorderSides = (ToolStripStatusLabelBorderSides.Left)
      StatusStrip1.Items.Add(tsl)

      tsl = New ToolStripStatusLabel()
      tsl.Name = "Sort"
      tsl.TextAlign = ContentAlignment.MiddleLeft
      tsl.Text = ""
      tsl.BorderSides = (ToolStripStatusLabelBorderSides.Left)
      StatusStrip1.Items.Add(tsl)

      tsl = New ToolStripStatusLabel()
      tsl.Name = "Space"
      tsl.TextAlign = ContentAlignment.MiddleLeft
      tsl.Text = ""
      tsl.BorderSides = (ToolStripStatusLabelBorderSides.Left)
      tsl.AutoSize = False
      tsl.Width = 155
      StatusStrip1.Items.Add(tsl)
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Refreshes the status labels from UltraGrid1. In this form it is called only after Ctrl+A.
  ''' </summary>
  Private Sub StatusStripText()
    Try
      Dim intIndex As Integer = 0
      If UltraGrid1.ActiveRow Is Nothing = False Then
        ' VisibleIndex is zero-based, so the third visible row shows as 3, and 0 is shown when
        ' there is no active row. With 10 rows passing the filter that reads "3 of 10".
        intIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
      End If
      With StatusStrip1
        .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intIndex, UltraGrid1.Rows.FilteredInRowCount)
        .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
        ' Shows True when the filter hides at least one row: 12 rows with 10 filtered in give
        ' True.
        .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", ((UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount) <> 0))
        .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
      End With
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Re-applies the detail grid's column setup, drop-downs and appearance without loading any saved
  ''' layout. It also clears the selection overlay colour, which UltraGridInit does not do.
  ''' </summary>
  Private Sub ResetLayoutUgDetail()
    Try
      If CtlData1 Is Nothing Then Exit Sub
      With CtlData1
        .UltraGrid1.Text = ""
        .UltraGrid1.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
        UltraGridColInit(.UltraGrid1)
        _frmData.DataLoadUgDropDown(.UltraGrid1)
        UGrid.DefaultRowAppearance(.UltraGrid1, StA)

        .UltraGrid1.DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False
        .UltraGrid1.DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False
        .UltraGrid1.DisplayLayout.SelectionOverlayColor = Nothing

        .UltraGrid1.DisplayLayout.Bands(0).Columns("filename").Style = ColumnStyle.Edit
        .UltraGrid1.DisplayLayout.Bands(0).Columns("filename").CellActivation = Activation.Disabled

        .UltraGrid1.DisplayLayout.Bands(0).Columns("programnumber").Style = ColumnStyle.Edit
        .UltraGrid1.DisplayLayout.Bands(0).Columns("programnumber").CellActivation = Activation.Disabled
      End With
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Loads the stored default layout for the detail grid. When no dialog is shown and the load
  ''' returns False, UGrid.ToggleLayout is called instead.
  ''' </summary>
  Private Function ResetLayoutUgDetail2(ByVal showDlg As Boolean) As Boolean
    Dim lstDataSources As New List(Of String) From {"NcData"}
    Dim bolRet As Boolean = UGrid.DefaultLayoutLoad(_UgFilenameD, StU, LayoutSave, StL,
      CtlData1.UltraGrid1, _UgKeyD, lstDataSources, showDlg)
    If showDlg = False And bolRet = False Then
      UGrid.ToggleLayout(CtlData1.UltraGrid1, 10, UGrid.enumGridLayoutMode.Detail)
    End If
    Return bolRet
  End Function

  ''' <summary>
  ''' Saves the detail grid's current layout as the default under _UgFilenameD and _UgKeyD.
  ''' </summary>
  Private Sub SaveLayoutUgDetail()
    Try
      If CtlData1 Is Nothing Then Exit Sub
      Dim lstDataSources As New List(Of String) From {"NcData"}
      UGrid.DefaultLayoutSave(_UgFilenameD, StU, LayoutSave, StL,
                              CtlData1.UltraGrid1, _UgKeyD, lstDataSources)

    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub PanelsClear()
    ' The loop runs backwards because Controls.Remove shifts the indexes of the later controls. It
    ' removes the placeholder panels named "Panel_" that InitializePane creates.
    For intIdx As Integer = Controls.Count - 1 To 0 Step -1
      Dim oof As Control = Controls(intIdx)
      If TypeOf oof Is Panel AndAlso oof.Name.StartsWith("Panel_") Then
        Controls.Remove(oof)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Only for panes created by a layout load, not by the dock manager itself. A pane without a
  ''' control gets a placeholder panel named "Panel_" plus its key. A pane with a control but no key
  ''' becomes the non-closable options pane.
  ''' </summary>
  Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
    Try
      If e.CreatedAutomatically = False Then
        If TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then
          Dim cpCreated As DockableControlPane = e.Pane
          If cpCreated.Control Is Nothing Then
            Dim oof As New System.Windows.Forms.Panel
            oof.Name = "Panel_" + cpCreated.Key
            oof.Parent = Me
            cpCreated.Control = oof
          ElseIf cpCreated.Key.Length = 0 Then
            cpCreated.Settings.AllowClose = DefaultableBoolean.False
            cpCreated.Text = Rm.GetString("DockableControlPane_Options", "Optionen")
          End If
        End If
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#Region " DropDowns "

  ''' <summary>
  ''' Builds or refreshes the drop-down list for one column. It only does so when the column has a
  ''' LayCol row and a drop-down style; for any other column the value list is removed.
  ''' </summary>
  Private Sub DataLoadUgDropDownCell(ByVal ugCol As UltraGridColumn)
    Dim dbCnn As DbConnection = Nothing
    Try
      Me.UseWaitCursor = True

      If clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) AndAlso
        (ugCol.Style = ColumnStyle.DropDown Or ugCol.Style = ColumnStyle.DropDownList Or
         ugCol.Style = ColumnStyle.DropDownValidate) Then
        ' Stays All unless the column is one of the listed Elc-related keys and the active data
        ' row has a DataType. ElecRefFilename and ElecFamily use their special queries only when
        ' that type is Elc; otherwise they fall through to the generic LayCol branch below.
        Dim enumDT As enumCamDataType = enumCamDataType.All
        'Elc
        Select Case ugCol.Key.ToLower
          Case "partnumber", "elecreffilename", "elecfamily", "elecprioritypart", "elecpriority"
            Dim ugr As UltraGridRow = ugCol.Layout.ActiveRow
            If ugr Is Nothing = False Then
              If ugr.IsDataRow Then
                If Not IsDBNull(ugr.Cells("DataType").Value) Then
                  enumDT = ugr.Cells("DataType").Value
                End If
              End If
            End If
        End Select

        ' Each load uses its own connection built from the provider factory and the form's
        ' connection string. It is closed after reading and disposed in Finally.
        dbCnn = _pf.CreateConnection
        dbCnn.ConnectionString = _dbCnn.ConnectionString
        Dim dbCmd As DbCommand = _pf.CreateCommand

        'Build where clause
        Dim strSQL As String = ""
        Dim dt As DataTable = Nothing
        Dim strValueMember As String = ""
        Dim strDisplayMember As String = ""
        Dim strMemberDatasource As String = ""
        Dim bolUseNullableRow As Boolean = False

        If ugCol.Key.ToLower = "machine" Then
          strValueMember = ugCol.Key
          strDisplayMember = ugCol.Key
          bolUseNullableRow = False
          dt = New DataTable
          ' Distinct non-null machine values taken from the MACHINE table. The column key is
          ' placed directly into the SQL text.
          strSQL = String.Format("SELECT DISTINCT {0} FROM MACHINE WHERE NOT({0} IS NULL) ORDER BY {0}", strValueMember)
          dbCmd = dbCnn.CreateCommand
          dbCmd.CommandType = CommandType.Text
          dbCmd.CommandText = strSQL
          dbCmd.Connection = dbCnn

          If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
          Dim dbRead As DbDataReader = dbCmd.ExecuteReader
          dt.Load(dbRead)
          dbRead.Close()
          If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        ElseIf ugCol.Key.ToLower = "datatype" Then
          ' The DataType list shows the "_Desc" column and stores the DataType column, so the
          ' value column is hidden further down.
          dt = clsCamman.GetDtCamDataType(ugCol.Key)
          strValueMember = ugCol.Key
          strDisplayMember = ugCol.Key & "_Desc"
          bolUseNullableRow = False
        ElseIf ugCol.Key.ToLower = "elecreffilename" And enumDT = enumCamDataType.Elc Then
          'DsLayColUser
          strValueMember = ugCol.Key
          strDisplayMember = ugCol.Key
          bolUseNullableRow = True
          dbCmd = dbCnn.CreateCommand
          dbCmd.CommandType = CommandType.Text
          dt = New DataTable
          Dim ugr As UltraGridRow = ugCol.Layout.ActiveRow
          ' Without an active row, every unreferenced Elc file name is offered. With one, the list
          ' is limited to rows with the same PartNumber, passed as a 50-character string
          ' parameter.
          If ugr Is Nothing Then
            strSQL = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData WHERE ElecRefFilename IS NULL AND DataType = @DataType ORDER BY FileName ASC"
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
          Else
            strSQL = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData WHERE ElecRefFilename IS NULL AND DataType = @DataType AND PartNumber = @PartNumber ORDER BY FileName ASC"
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_pf, "@PartNumber", DbType.String, 50, ugr.Cells("PartNumber").Value.ToString))
          End If
          dbCmd.CommandText = strSQL
          dbCmd.Connection = dbCnn
          If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
          clsDbPf.CommandFix(dbCmd)
          Dim dbRead As DbDataReader = dbCmd.ExecuteReader
          dt.Load(dbRead)
          dbRead.Close()
          If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        ElseIf ugCol.Key.ToLower = "elecfamily" And enumDT = enumCamDataType.Elc Then
          'DsLayColUser
          strValueMember = ugCol.Key
          strDisplayMember = ugCol.Key
          bolUseNullableRow = True
          dbCmd = dbCnn.CreateCommand
          dbCmd.CommandType = CommandType.Text
          dt = New DataTable
          Dim ugr As UltraGridRow = ugCol.Layout.ActiveRow
          ' Same pattern as ElecRefFilename: all Elc families, or only those of the active row's
          ' PartNumber.
          If ugr Is Nothing Then
            strSQL = "SELECT DISTINCT ElecFamily FROM NcData WHERE NOT(ElecFamily IS NULL) AND DataType = @DataType ORDER BY ElecFamily ASC"
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
          Else
            strSQL = "SELECT DISTINCT ElecFamily FROM NcData WHERE NOT(ElecFamily IS NULL) AND DataType = @DataType AND PartNumber = @PartNumber ORDER BY ElecFamily ASC"
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_pf, "@PartNumber", DbType.String, 50, ugr.Cells("PartNumber").Value.ToString))
          End If
          dbCmd.CommandText = strSQL
          dbCmd.Connection = dbCnn
          If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
          clsDbPf.CommandFix(dbCmd)
          Dim dbRead As DbDataReader = dbCmd.ExecuteReader
          dt.Load(dbRead)
          dbRead.Close()
          If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        ElseIf clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) Then
          'DsLayColUser
          Dim drLay As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugCol.Key)

          ' For the generic branch, LayCol's DataSource value decides the source: empty means
          ' distinct values of the column in NcData, an ".xml" file means a local list, and
          ' anything else is a query or a table name.
          Dim intStyleEdit As Integer = drLay.Item("StyleEdit")
          strMemberDatasource = drLay.Item("DataSource").ToString
          strValueMember = drLay.Item("ValueMember").ToString
          strDisplayMember = drLay.Item("DisplayMember").ToString
          bolUseNullableRow = True

          'User oder Fix => Text= "...User..", Value = "...User.."
          If strMemberDatasource.Length = 0 Then
            strValueMember = ugCol.Key
            strDisplayMember = ugCol.Key
            dt = New DataTable

            'Reduce sql to max 255 characters. Otherwise ms sql returns error
            If ugCol.MaxLength <= 255 Then
              strSQL = String.Format("SELECT DISTINCT {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", strValueMember)
            Else
              strSQL = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY SUBSTRING({0}, 1, 255)", strValueMember)
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.CommandText = strSQL
            dbCmd.Connection = dbCnn

            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            clsDbPf.CommandFix(dbCmd)
            Dim dbRead As DbDataReader = dbCmd.ExecuteReader
            dt.Load(dbRead)
            dbRead.Close()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
          ElseIf IO.Path.GetExtension(strMemberDatasource).ToLower = ".xml" Then
            'User
            strMemberDatasource = EvteVik.EvteVik.PathReplacePlaceholder(strMemberDatasource)
            dt = New DataTable
            dt.TableName = "Item"
            dt.ReadXmlSchema(strMemberDatasource)
            dt.ReadXml(strMemberDatasource)
            dt.PrimaryKey = Nothing
            ' read only to avoid empty rows by the xml file
            dt.Columns(0).AllowDBNull = True
          Else
            'Fix
            dt = New DataTable
            dbCmd = dbCnn.CreateCommand
            ' Text that starts with "Select " (any casing) is run as a query. Any other text is
            ' used as a table name with CommandType.TableDirect.
            If strMemberDatasource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
              dbCmd.CommandType = CommandType.Text
            Else
              dbCmd.CommandType = CommandType.TableDirect
            End If
            dbCmd.CommandText = strMemberDatasource
            dbCmd.Connection = dbCnn

            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            Dim dbRead As DbDataReader = dbCmd.ExecuteReader
            dt.Load(dbRead)
            dbRead.Close()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
          End If
        End If
        ' For DropDownList and DropDownValidate columns with nullable sources, a blank row is
        ' added when no null value exists, so the user can clear the cell. The blank row goes last
        ' when the query is sorted descending and first otherwise. Machine and DataType never get
        ' one.
        If bolUseNullableRow And (ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then
          Dim dv As DataView = dt.DefaultView
          dv.RowFilter = String.Format("{0} IS NULL", strValueMember)
          If dv.Count = 0 Then
            For Each column As DataColumn In dt.Columns
              ' Non-nullable columns are opened to DBNull first, because otherwise adding the
              ' empty row would fail.
              If column.AllowDBNull = False Then column.AllowDBNull = bolUseNullableRow
            Next
            If clsDbPf.IsSqlOrderByDesc(strSQL) Then
              dt.Rows.Add(dt.NewRow)
            Else
              dt.Rows.InsertAt(dt.NewRow, 0)
            End If
          End If
          ' The temporary null filter is removed so the drop-down shows all rows.
          dv.RowFilter = Nothing
        End If

        Dim udd As UltraDropDown = Nothing
        ' An existing UltraDropDown is reused. A new one is created only when the column has no
        ' value list yet.
        If IsNothing(ugCol.ValueList) Then
          udd = New UltraDropDown
          udd.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.None
          udd.DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.None
        Else
          udd = CType(ugCol.ValueList, UltraDropDown)
        End If
        udd.Name = ugCol.Key
        udd.DataSource = dt
        udd.ValueMember = strValueMember
        udd.DisplayMember = strDisplayMember
        udd.DisplayLayout.Bands(0).ColHeadersVisible = False
        ' The value column is shown only when it is also the display column. DataType, for
        ' example, shows DataType_Desc and hides DataType.
        If strValueMember.ToLower = strDisplayMember.ToLower Then
          udd.DisplayLayout.Bands(0).Columns(strValueMember).Hidden = False
        Else
          udd.DisplayLayout.Bands(0).Columns(strValueMember).Hidden = True
        End If
        udd.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
        ugCol.ValueList = udd
      Else
        ugCol.ValueList = Nothing
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
      If dbCnn IsNot Nothing Then dbCnn.Dispose()
    End Try
  End Sub

#End Region

  Private Sub UltraGrid1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
    Try
      ' Ctrl+A selects every row and refreshes the status counts. Escape only sets the flag.
      If e.Control And e.KeyCode = Windows.Forms.Keys.A Then
        UGrid.SelectAll(UltraGrid1)
        StatusStripText()
      ElseIf e.KeyCode = Windows.Forms.Keys.Escape Then
        _bolIsEscape = True
      End If
    Catch exART As Exception
      MsgBox(exART.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
