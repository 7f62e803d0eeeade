' Loads the destination and source data sets, shows one of their tables in a read-only grid and
' writes the destination data back to the database on request. DataLoadDs runs a MyTask that fills
' _objDsDst and then _objDsSrc table by table, and DataLoad then binds a row-state filtered view
' of the chosen table. ImportFromDs builds a per-table summary of rows to delete, add and edit and
' asks for confirmation. It can write an XML backup, and then runs ImportFromDsDoIt for each table
' inside one transaction on a task. _objTask is shared by both flows: each sets it before Run and
' clears it afterwards.
Imports System.Data.Common
Imports System.Threading.Tasks
Imports MelneNor
Imports JalleLia
Imports JalleLia.DsNcData
Imports BrariTro


Partial Public Class dlgDataExchangeImpDs
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Holds the running MyTask only while a load or import runs; ImportFromDs starts an import only
  ''' when this is Nothing, while DataLoadDs overwrites it unconditionally.
  ''' </summary>
  Private _objTask As SolmeFen.MyTask
  Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager

  ''' <summary>
  ''' Counts the rows first so the progress bar gets its maximum before the fill starts. Runs inside
  ''' the loading task that _objTask.Run starts: progress is looked up by its id, and with no MyTask
  ''' nothing is reported.
  ''' </summary>
  Private Function DataLoadDsDstDt(objMyTask As SolmeFen.MyTask, ByRef objPf As DbProviderFactory, ByRef objCnn As DbConnection, ByRef objDt As DataTable, strSqlCount As String, strSql As String) As Boolean
    ' The id of the running task is the key under which objMyTask keeps this task's progress
    ' arguments.
    Dim iId As Integer = Task.CurrentId
    Dim objPrgArg As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
    If objMyTask IsNot Nothing Then
      objPrgArg = objMyTask(iId)
    End If

    Dim cmd As DbCommand = Nothing
    Dim iAnz As Integer = 0

    cmd = objCnn.CreateCommand()
    cmd.CommandText = strSqlCount
    cmd.Connection = objCnn
    clsDbPf.CommandFix(cmd)
    ' Val parses the leading number of the scalar's text, so a count of 1500 sets ProgressMax to
    ' 1500 before any row is read.
    iAnz = CInt(Val(cmd.ExecuteScalar))
    If objPrgArg IsNot Nothing Then
      ' DataTable.ToString yields the table name, giving texts such as "DataLoadDsDst_Machine".
      objPrgArg.ProgressText = "DataLoadDsDst_" & objDt.ToString
      objPrgArg.ProgressMax = iAnz
    End If

    ' The adapter comes from objPf while the commands come from objCnn, so both must belong to the
    ' same provider.
    Dim da As DbDataAdapter = objPf.CreateDataAdapter
    cmd = objCnn.CreateCommand()
    cmd.CommandText = strSql
    cmd.Connection = objCnn
    clsDbPf.CommandFix(cmd)
    da.SelectCommand = cmd
    ' objMyTask, which may be Nothing, is passed on to the fill, and a False result is returned to
    ' the caller unchanged.
    If Not SolmeFen.MyTask.DataAdapterFill(objMyTask, da, objDt) Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Finds "Count=" ignoring case and returns the number after it; for "Rows Count= 42" the match
  ''' is at 6, the text starts at 12, and " 42" trims to 42. A missing marker returns False, which
  ''' converts to 0, and trailing text is dropped by Val, so "Count=7 rows" gives 7.
  ''' </summary>
  Private Function GetPrgCount(ByVal sStr As String) As Long
    Dim lP As Long
    lP = InStr(1, sStr, "Count=", CompareMethod.Text)
    If lP = 0 Then
      Return False
    Else
      lP = lP + Len("Count=")
      If lP > 0 Then
        Return Val(Trim$(Mid$(sStr, lP)))
      End If
    End If
  End Function

#Region "ToolStrip"
  ''' <summary>
  ''' Dispatches on the tool key, and an empty key does nothing; any exception is shown in a message
  ''' box instead of propagating.
  ''' </summary>
  Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
    Try
      If e.Tool.Key = "" Then
        Exit Sub
      End If
      If e.Tool.Key = "ToolCustomize" Then
        UltraToolbarsManager1.Customize()

      ElseIf e.Tool.Key = "ToolPropertyColumns" Then
        MelneNor.UGrid.ShowPropertyColumns(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, 0)

      ElseIf e.Tool.Key = "ToolPropertyGrid" Then
        MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)

      ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
        ResetLayoutUg()

      ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
        SaveLayoutUg()

      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region 'ToolStrip

#Region "GalsaRen1_PropertyValueChanged"
  ''' <summary>
  ''' Both sides are lower-cased, so property names match regardless of case. Changing the
  ''' connection key or an import option reloads both data sets, while ImpTable and ImpDbRowStatus
  ''' only rebind the grid to the already loaded data.
  ''' </summary>
  Private Sub GalsaRen1_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs)
    Try
      If (e.ChangedItem.PropertyDescriptor.Name.ToLower = "DcKey".ToLower) Then
        DataLoadDs(enumTable.Machine)
      ElseIf (e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpDbClear".ToLower) Then
        DataLoadDs()
      ElseIf (e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpDbOnlyMachines".ToLower) Then
        DataLoadDs()
      ElseIf (e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpDbMergePreserveChanges".ToLower) Then
        DataLoadDs()
      ElseIf (e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpTable".ToLower) Then
        DataLoad(_objImpDs.ImpTable.ToString)
      ElseIf (e.ChangedItem.PropertyDescriptor.Name.ToLower = "ImpDbRowStatus".ToLower) Then
        DataLoad(_objImpDs.ImpTable.ToString)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region 'GalsaRen1_PropertyValueChanged

#Region "UltraGrid"
  Private Function UltraGridInit() As Boolean
    Try
      Dim strXmlFn As String
      ' The layout file is named after the form and the grid, for example
      ' dlgDataExchangeImpDs_UltraGrid1.xml in the user's document folder.
      strXmlFn = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
      If (IO.File.Exists(strXmlFn)) Then
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""
          'Columns
          .DataSource = _objDsDst.Tables(enumTable.NcData.ToString)

          .DisplayLayout.LoadFromXml(strXmlFn)
          ' A stored row height of 0 or less leaves the filter row height as the layout set it.
          Dim iRowHeight As Integer = StU(Me.Name & ".UltraGrid1.RowHeight", 0)
          If (iRowHeight > 0) Then .DisplayLayout.Rows.FilterRow.Height = iRowHeight
          ' Set after LoadFromXml, so the grid stays read-only even if the saved layout allowed
          ' editing.
          .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
          MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StA)

          MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
        End With
        ' True means a saved layout was applied; False means the defaults from UltraGridInit2 are
        ' in use or an error occurred.
        UltraGridInit = True
      Else
        UltraGridInit2()
        UltraGridInit = False
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      UltraGridInit = False
    End Try
  End Function

  Private Sub UltraGridInit2()
    Try
      ' Default layout used when no saved layout file exists.
      With UltraGrid1
        .Dock = DockStyle.Fill
        .Text = ""
        .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
        .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
        .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
        .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
        .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Extended
        .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
        .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
        .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
        .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowMoveWithinRowsAndBetweenRows
        .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
        .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsVista
        .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.FilterUIProvider
        ' The filter row matches by "contains" by default and applies a filter on Enter or when
        ' the cell is left.
        .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
        .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.All
        .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnEnterKeyOrLeaveCell
        MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, StA)
        .DisplayLayout.MaxColScrollRegions = 1
        .DisplayLayout.MaxRowScrollRegions = 1
        'Columns
        .DataSource = _objDsDst.Tables(enumTable.NcData.ToString)
        MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Only columns that exist in band 0 are adjusted. Captions go to the first table of _objDsDst, and
  ''' the stored numeric codes are cast directly to the grid enums.
  ''' </summary>
  Private Sub UltraGridColInit(ByRef ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid)
    Try
      For Each datar As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows
        ' LayCol rows whose key has no matching grid column are skipped.
        If (ugGrid.DisplayLayout.Bands(0).Columns.Exists(CStr(datar("Key")))) Then
          Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn
          ugCol = ugGrid.DisplayLayout.Bands(0).Columns(datar("Key"))
          _objDsDst.Tables(0).Columns(ugCol.Key).Caption = CStr(datar("Caption"))
          ugCol.CellActivation = CType(CShort(datar("ActivationEdit")), Infragistics.Win.UltraWinGrid.Activation)
          ugCol.Style = CType(CShort(datar("StyleEdit")), Infragistics.Win.UltraWinGrid.ColumnStyle)
          ' MultiLine and alphanumeric sorting are applied only to string columns; all other types
          ' are forced to single-line cells and the default sort.
          If ugCol.DataType Is GetType(System.String) Then
            ugCol.CellMultiLine = CType(CShort(datar("MultiLine")), Infragistics.Win.DefaultableBoolean)
            If CBool(datar("SortAlphaNumeric")) Then
              ugCol.SortComparer = New UGridSortComparerAlphaNumeric()
            Else
              ugCol.SortComparer = Nothing
            End If
          Else
            ugCol.CellMultiLine = Infragistics.Win.DefaultableBoolean.False
            ugCol.SortComparer = Nothing
          End If
          ' The input mask is taken from the same LayCol row.
          MelneNor.UGrid.SetColMaskInput(datar, ugCol)
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region 'UltraGrid

#Region "ImportFromDs"
  Private Function ImportFromDs() As Boolean
    Try
      Dim strSavePath As String = ""

      ' The enum names are the table names, and they index _objDsSrc, _dicDtAdded and
      ' _dicDtModified alike.
      Dim strImpTables() As String = [Enum].GetNames(GetType(enumTable))
      Dim dtMsg As clsDsDataExchangeImpDsMsg = New clsDsDataExchangeImpDsMsg
      dtMsg.Localize()
      Dim dtmsgdt As DataTable = dtMsg.Tables(0)
      Dim dtr As DataRow
      For Each strTab As String In strImpTables
        dtr = dtmsgdt.NewRow
        dtr("NAME") = strTab
        ' With ImpDbOnlyMachines, only the Machine table reports rows to add or edit; other tables
        ' show at most a delete count.
        If (_objImpDs.ImpDbOnlyMachines) Then
          If (strTab.ToLower = "Machine".ToLower()) Then
            ' The delete count is the number of rows in the source data set, since clearing
            ' removes every row of the table.
            If (_objImpDs.ImpDbClear) Then dtr("DEL") = _objDsSrc.Tables(strTab).Rows.Count Else dtr("DEL") = 0
            dtr("ADD") = _dicDtAdded(strTab)
            ' When merging preserves changes, no edits are reported.
            If (_objImpDs.ImpDbMergePreserveChanges) Then dtr("EDIT") = 0 Else dtr("EDIT") = _dicDtModified(strTab)
          Else
            If (_objImpDs.ImpDbClear) Then dtr("DEL") = _objDsSrc.Tables(strTab).Rows.Count Else dtr("DEL") = 0
            dtr("ADD") = 0
            dtr("EDIT") = 0
          End If
        Else
          If (_objImpDs.ImpDbClear) Then dtr("DEL") = _objDsSrc.Tables(strTab).Rows.Count Else dtr("DEL") = 0
          dtr("ADD") = _dicDtAdded(strTab)
          If (_objImpDs.ImpDbMergePreserveChanges) Then dtr("EDIT") = 0 Else dtr("EDIT") = _dicDtModified(strTab)
        End If
        dtmsgdt.Rows.Add(dtr)
      Next
      ' Accepted so the summary rows carry no pending changes into the message dialog.
      dtmsgdt.AcceptChanges()
      ' The backup name joins a millisecond timestamp and the connection key with invalid
      ' file-name characters replaced, so repeated imports do not overwrite earlier backups.
      strSavePath = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppBackUp(), "DS_IMP_BAK_" & Now.ToString("yyyyMMdd_HHmmssfff") & "_" & EvteVik.EvteVik.ReplaceFileNameInvalidChars2(_dbDc.DataCnnKey) & ".xml")
      Dim dlg As New dlgDataExchangeImpDsMsg
      dlg._DsImp = dtMsg
      dlg._ImpDbClear = _objImpDs.ImpDbClear
      dlg._ImpDbMergePreserveChanges = _objImpDs.ImpDbMergePreserveChanges
      dlg._ImpDbOnlyMachines = _objImpDs.ImpDbOnlyMachines
      dlg._ImpDbSaveXml = strSavePath
      ' Any result other than OK cancels the import and changes nothing.
      If (dlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK) Then
        Return False
      End If
      Dim bImpDbSaveToXml As Boolean = dlg._ImpDbSaveToXml

      Using objWait As MelneNor.WaitCursor = New MelneNor.WaitCursor

        ' If a task is already running, the import is skipped and the method still returns True.
        If (_objTask Is Nothing) Then
          _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, rm.GetString("msg_ImportFromDs", "ImportFromDs"))

          ' Runs on the task thread; the backup of _objDsDst is written before the database is
          ' touched.
          Dim objActImpDs As Action = Sub()
                                        If (bImpDbSaveToXml) Then
                                          _objDsDst.WriteXml(strSavePath)
                                        End If

                                        Dim dbCnnDst As DbConnection = Nothing
                                        Dim tr As DbTransaction = Nothing

                                        Try

                                          clsDbPf.Connection_Open(dbCnnDst, _dbDc.DataCnnSetting, True)
                                          ' Every table is written in this one transaction, so a
                                          ' failure in any table leaves the database as it was.
                                          tr = dbCnnDst.BeginTransaction

                                          Dim strImpTablesTask() As String = [Enum].GetNames(GetType(enumTable))
                                          For Each strTab As String In strImpTablesTask


                                            If (_objImpDs.ImpDbOnlyMachines) Then
                                              If (strTab.ToLower = "Machine".ToLower()) Then
                                                ImportFromDsDoIt(tr, strTab, _dicDtAdded(strTab), _dicDtModified(strTab))
                                              End If
                                            Else
                                              ImportFromDsDoIt(tr, strTab, _dicDtAdded(strTab), _dicDtModified(strTab))
                                            End If


                                          Next

                                          ' Setting tr to Nothing after Commit stops the Finally
                                          ' block from rolling back; any exception before this
                                          ' point leaves tr set, and the work is rolled back.
                                          tr.Commit()
                                          tr = Nothing

                                        Catch
                                          ' Rethrown after cleanup so the error reaches the task
                                          ' instead of being swallowed here.
                                          Throw
                                        Finally
                                          If (tr IsNot Nothing) Then
                                            tr.Rollback()
                                          End If

                                          BrariTro.clsDbPf.Connection_Close(dbCnnDst)
                                          dbCnnDst = Nothing
                                        End Try

                                      End Sub

          _objTask.TaskAdd(New Task(objActImpDs))

          _objTask.Run(Me, TaskTimeoutTask)
          ' An empty ErrMsg after Run means the import finished without error.
          If _objTask.ErrMsg.Length = 0 Then
            Dim sT As String
            sT = rm.GetString("Msg_Ready", "Fertig")
            MyMsgBox.Show(sT, MsgBoxStyle.Information, Nothing)
          Else
            MyMsgBox.Show(_objTask.ErrMsg, MsgBoxStyle.Critical, Nothing)
          End If
          _objTask = Nothing

        End If
      End Using

      Return True
    Catch ex As Exception
      ' Cleared on error as well, so a later import is not blocked by the check on _objTask.
      _objTask = Nothing
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    Finally
      ' Grid events are enabled again on every exit, including the cancel return.
      UltraGrid1.EventManager.AllEventsEnabled = True
    End Try

  End Function


#End Region 'ImportFromDs

#Region "DataLoad"
  ''' <summary>
  ''' Reads the source database into _objDsDst as a task, then shows the import table.
  ''' </summary>
  Private Sub DataLoadDs(Optional ByVal impTable As enumTable = enumTable.NcData)
    Using objWait As MelneNor.WaitCursor = New MelneNor.WaitCursor
      ' A new task replaces any previous one without checking it.
      _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, Text)
      Try
        ' The source data set is loaded only if filling the destination succeeds.
        _objTask.TaskAdd(New Task(Sub() If DataLoadDsDst(_objTask) Then DataLoadDsSrc(_objTask)))
        _objTask.Run(Me, TaskTimeoutTask)
        ' Errors are shown, but the counts and the grid are still refreshed afterwards.
        If _objTask.ErrMsg.Length > 0 Then MsgBox(_objTask.ErrMsg)
      Finally
        _objTask = Nothing
      End Try
    End Using
    DataCount()
    DataLoad(_objImpDs.ImpTable.ToString)
  End Sub

  ''' <summary>
  ''' Shows one table of _objDsDst in the grid.
  ''' </summary>
  Private Sub DataLoad(ByVal strTable As String)
    ' ImpDbRowStatus values are DataViewRowState flags (Added 4, Modified 16); All shows every row.
    Dim dv As DataView = _objDsDst.Tables(strTable).DefaultView
    ' For example, ImpDbRowStatus Modified (16) shows only changed rows, and All maps to
    ' CurrentRows, which covers added, modified and unchanged rows but not deleted ones.
    dv.RowStateFilter = If(_objImpDs.ImpDbRowStatus = enumImpDsRowState.All, DataViewRowState.CurrentRows, CType(_objImpDs.ImpDbRowStatus, DataViewRowState))
    ' The grid is bound to the table's DefaultView, so the row-state filter stays on the table
    ' itself.
    UltraGrid1.DataSource = dv
    StatusStripText()
  End Sub

  ''' <summary>
  ''' Writes the added and changed rows of one table of _objDsDst inside the transaction tr.
  ''' </summary>
  Private Sub ImportFromDsDoIt(ByVal tr As DbTransaction, ByVal strTab As String, ByVal lngAdded As Long, ByVal lngModified As Long)
    ' With ImpDbClear, every row of the table is deleted inside tr before the new data is written.
    If _objImpDs.ImpDbClear Then
      Dim cmd As DbCommand = tr.Connection.CreateCommand
      cmd.Transaction = tr
      cmd.CommandText = "DELETE FROM " & strTab
      cmd.ExecuteNonQuery()
    End If
    ' Nothing to write; with ImpDbClear the table is simply left empty.
    If lngAdded + lngModified = 0 Then Exit Sub
    Dim da As DbDataAdapter = _dbDc.Pf.CreateDataAdapter
    ' The command builder derives INSERT, UPDATE and DELETE commands from the SELECT * command on
    ' this connection.
    Dim cb As DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
    da.SelectCommand = tr.Connection.CreateCommand
    ' The select command is bound to tr so that the commands derived from it run inside the same
    ' transaction.
    da.SelectCommand.Transaction = tr
    da.SelectCommand.CommandText = "SELECT * FROM " & strTab
    cb.DataAdapter = da
    cb.ConflictOption = clsGlobal.CbConflictOption
    ' Update sends each row by its RowState, so with 3 added and 2 modified rows it runs 3 INSERTs
    ' and 2 UPDATEs.
    da.Update(_objDsDst.Tables(strTab))
  End Sub

  ''' <summary>
  ''' Reads the tables of the current database into _objDsSrc (backup and comparison).
  ''' </summary>
  Private Sub DataLoadDsSrc(ByVal objMyTask As SolmeFen.MyTask)
    ' Opens a separate connection to the current database using _dbDc's provider and connection
    ' string.
    Dim cnn As DbConnection = _dbDc.Pf.CreateConnection
    cnn.ConnectionString = _dbDc.CnnStr
    cnn.Open()
    Try
      ' Constraints are off so tables can be filled one after another without key errors between
      ' tables.
      _objDsSrc = New DsNcData With {.EnforceConstraints = False}
      For Each strTab As String In [Enum].GetNames(GetType(enumTable))
        ' Each table is counted first for the progress bar and then filled with the column list
        ' that the data set reports for it.
        DataLoadDsDstDt(objMyTask, _dbDc.Pf, cnn, _objDsSrc.Tables(strTab), "SELECT COUNT(*) FROM " & strTab, "SELECT " & _objDsSrc.GetStrDataColumns(strTab, "") & " FROM " & strTab)
      Next
    Finally
      ' The connection is closed even if a fill throws.
      cnn.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Sets the title from the task thread.
  ''' </summary>
  Private Sub MyText(ByVal value As String)
    ' Invoke runs the assignment on the UI thread and waits for it when called from the task
    ' thread.
    If InvokeRequired Then Invoke(Sub() Text = value) Else Text = value
  End Sub

  ''' <summary>
  ''' The data set the column lists are taken from.
  ''' </summary>
  Private ReadOnly Property objDs As JalleLia.DsNcData
    Get
      ' Reads the field on each access, so it returns whatever data set _objDsDst holds at that
      ' moment.
      Return _objDsDst
    End Get
  End Property
#End Region 'DataLoad

End Class
