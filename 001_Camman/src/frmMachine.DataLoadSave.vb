' Binds the machine grid to the Machine table of _objDs, sets the form's captions, loads machine
' rows through a provider factory and saves edits back to the database and to local files.
' DataLoad builds the provider, fills MACHINE from a generated SELECT and creates the adapter's
' insert, update and delete commands, then fills the local tables by the connection's DataCnnKey.
' DataUpdate depends on those commands, so DataLoad must have run before any save. DataSave pushes
' grid edits into the dataset and calls DataUpdate. DataRefresh reloads and reselects the active
' machine, and DataImportReg saves, then merges rows picked from clsPeps.DtCamMachine in a dialog.
Imports System.Data.Common
Imports System.IO

Imports LorvotroCmd
Imports LorvotroTools

Imports MelneNor
Imports MelneNor.MyMsgBox
Imports MelneNor.TypeHelper
Imports MelneNor.UserTool

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid

Imports EvteVik
Imports BrariTro
Imports EvteVik.XmlRead
Imports MelneNorSerializable
Imports JalleLia
Imports SolmeFen

Imports clsIo = EvteVik.EvteVik

''' <summary>
'''   Data Machine 
''' </summary>
''' <remarks></remarks>
Partial Public Class frmMachine
  Inherits System.Windows.Forms.Form

#Region "Declarations"

#End Region

#Region "Form / Control Events"

  ''' <summary>
  ''' Initialisierung Ultra Grid 
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub UltraGridInit()

    ' Errors in either branch are shown in a message box and not raised, so the form still opens,
    ' possibly with a partly set up grid.
    Try

      ' The layout file is per user and is named from the form's Name and the grid's Name joined
      ' by an underscore; DataImportReg saves the import grid's layout under the same pattern.
      Dim strXmlLayout As String = clsIo.PathCombine(clsIo.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
      'Grid Layout aus aktuellem Benutzer
      If (System.IO.File.Exists(strXmlLayout)) Then

        'Unbound Work Item 
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""                                              'Remove Existing Text when binding is set 
          ' Binding comes before LoadFromXml so the saved layout can apply to the bands and
          ' columns the data source creates.
          .SetDataBinding(_objDs, "Machine")
          .DisplayLayout.LoadFromXml(strXmlLayout)

          ' The row height is read from user settings; the default 0 means nothing was stored, so
          ' the filter row keeps the height from the layout file.
          Dim intRowHeight As Integer = CInt(StU(Name & ".UltraGrid1.RowHeight", 0))
          If (intRowHeight > 0) Then
            .DisplayLayout.Rows.FilterRow.Height = intRowHeight
          End If

          'Set Default Settings for Rows
          UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StA)

          'Use System Font for Column Header
          UGrid.UseFixedHeaders(UltraGrid1)

          ' Set after loading the layout so multi-line cells apply whatever the saved file
          ' contained.
          .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True

        End With

        'Grid Layout
      Else
        ' With no saved layout, the grid is set up from scratch, and the value lists and column
        ' styles below exist only in this branch.
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""                                              'Remove Existing Text when binding is set 

          ' MultiBand shows the child bands of the dataset's relations under each machine row; the
          ' loop at the end decides which of them stay visible.
          .DisplayLayout.ViewStyle = ViewStyle.MultiBand
          .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
          .DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
          .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
          .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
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
          ' The filter row uses Contains as its default operator and filters as each cell value
          ' changes.
          .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
          .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
          .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
          .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.All
          .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
          .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True

          'Set Default Settings for Rows
          UGrid.DefaultRowAppearance(UltraGrid1, StA)

          .DisplayLayout.MaxColScrollRegions = 1
          .DisplayLayout.MaxRowScrollRegions = 1

          'Set ValueList dor Directory Types

          .DisplayLayout.ValueLists.Clear()
          ' Because the collection was cleared just before, calling this init again does not fail
          ' on a key that already exists.
          .DisplayLayout.ValueLists.Add("DirectoryType")

          ' Keys 6, 10, 12 and 14 are sums of 2, 4 and 8 (6 = 2 + 4, 14 = 2 + 4 + 8), so each
          ' combination of those values gets its own entry next to 0 and 1.
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(0, Rm.GetString("DirectoryType_0", "0 - Dateibezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(1, Rm.GetString("DirectoryType_1", "1 - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(2, Rm.GetString("DirectoryType_2", "2 - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(4, Rm.GetString("DirectoryType_4", "4 - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(6, Rm.GetString("DirectoryType_6", "2 & 4 - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(8, Rm.GetString("DirectoryType_8", "8 - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(10, Rm.GetString("DirectoryType_10", "2 & 8  - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(12, Rm.GetString("DirectoryType_12", "4 & 8  - Verzeichnisbezogen"))
          .DisplayLayout.ValueLists("DirectoryType").ValueListItems.Add(14, Rm.GetString("DirectoryType_14", "2 & 4 & 8  - Verzeichnisbezogen"))

          ' This list is attached to the MachineExtra02 column after binding.
          .DisplayLayout.ValueLists.Add("AddinCallMode")
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(0, Rm.GetString("AddinCallMode_0", "0 - Neuer Prozess"))
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(1, Rm.GetString("AddinCallMode_1", "1 - Prozess öffnen"))
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(2, Rm.GetString("AddinCallMode_2", "2 - Prozessende abwarten und Daten aktualisieren"))
          .DisplayLayout.ValueLists("AddinCallMode").ValueListItems.Add(3, Rm.GetString("AddinCallMode_3", "3 - Prozessende abwarten und Datensatz aktualisieren"))


          'Unbound Work Item 

          .SetDataBinding(_objDs, "Machine")

          ' Columns of band 0 exist only after SetDataBinding, so styles are set here;
          ' DropDownList limits DirectoryType to the list's values.
          .DisplayLayout.Bands(0).Columns("DirectoryType").Style = ColumnStyle.DropDownList
          .DisplayLayout.Bands(0).Columns("DirectoryType").ValueList = .DisplayLayout.ValueLists("DirectoryType")
          ' EditButton puts a button in each of these cells, which raises the grid's
          ' ClickCellButton event when clicked.
          .DisplayLayout.Bands(0).Columns("PepsCall").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("PepsDirectory").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("NcDirectory").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("OptNcDirectory").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("DncCall").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("TemplateFile").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("NcExportDirectory").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("NcExportFileExtensions").Style = ColumnStyle.EditButton
          .DisplayLayout.Bands(0).Columns("ExportDirectory").Style = ColumnStyle.EditButton

          ' DropDown, unlike DropDownList, also lets the user type a value that is not in
          ' AddinCallMode.
          .DisplayLayout.Bands(0).Columns("MachineExtra02").Style = ColumnStyle.DropDown
          .DisplayLayout.Bands(0).Columns("MachineExtra02").ValueList = .DisplayLayout.ValueLists("AddinCallMode")

          ' Child bands get no filter row. Only those whose key contains MachineLocal or
          ' MachineDir, ignoring case, stay visible with a localized left-aligned header; all
          ' other child bands are hidden.
          For Each oBand As UltraGridBand In .DisplayLayout.Bands
            If oBand.Index > 0 Then
              oBand.Override.AllowRowFiltering = DefaultableBoolean.False
              If oBand.Key.IndexOf("MachineLocal", StringComparison.CurrentCultureIgnoreCase) = -1 And oBand.Key.IndexOf("MachineDir", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                oBand.Hidden = True
              Else
                oBand.HeaderVisible = True
                oBand.Header.Caption = _objDs.LocalizeRelationName(oBand.Key)
                oBand.Header.Appearance.TextHAlign = HAlign.Left
              End If
            End If
          Next

          'Use System Font for Column Header
          UGrid.UseFixedHeaders(UltraGrid1)

        End With
      End If

    Catch ex As Exception
      ' The exception text, stack trace included, is shown to the user and nothing is raised.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

#End Region

#Region "Localization"

  ''' <summary>
  ''' Sets the form text, toolbar and dataset captions, then copies captions from the LayCol rows
  ''' onto the matching columns of NcData.
  ''' </summary>
  Private Sub FormLocalize()

    Try
      Text = Rm.GetString("frmMachine_Text", "Maschinen")

      ' ToolBar
      UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

      _objDs.Localize()

      ' A new DsLayCols is loaded on each call, so caption data is read fresh every time the form
      ' is localized.
      Dim objDsLayCols As New DsLayCols
      objDsLayCols.DataLoadLocalize()

      For Each row As DataRow In objDsLayCols.Tables("LayCol").Rows

        Dim strColKey As String = CStr(row("Key"))
        Dim cNcData As DataTable = _objDs.Tables("NcData")
        ' Keys with no matching column in NcData are skipped instead of throwing.
        Dim bls As Boolean = cNcData.Columns.Contains(strColKey)
        If bls Then
          cNcData.Columns(strColKey).Caption = CStr(row("Caption"))
        End If
        cNcData = Nothing
      Next row
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub


#End Region

#Region "Data Handling"

  ''' <summary>
  '''   Create Provider Factory and Instance 
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ProviderFactoryInit()

    ' The exception is rethrown unchanged, so DataLoad's handler shows it to the user.
    Try
      ' Make provider factory out of connection string
      _dbDc = New BrariTroCls(CStr(StA("DcCnn", Nothing)))
      ' DataLoad uses Pf, CnnStr and DataCnnKey from _dbDc right after this call.
      _dbDc.Init()

    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Load Data 
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub DataLoad()


    Try
      ' All tables are emptied first, so the refill does not append rows to old ones.
      _objDs.Clear()

      ' A new provider object is built on each load from the DcCnn setting, so a changed
      ' connection string takes effect on the next load.
      ProviderFactoryInit()

      ' Create connection
      Dim oCnn1 As DbConnection
      oCnn1 = _dbDc.Pf.CreateConnection
      'Set the connection String 
      oCnn1.ConnectionString = _dbDc.CnnStr

      Dim oCmd1 As DbCommand
      oCmd1 = _dbDc.Pf.CreateCommand()
      oCmd1 = _dbDc.Pf.CreateCommand()

      'Build SQL 
      Dim strCols As String = _objDs.GetStrDataColumns("MACHINE", "")

      ' The column list comes from the dataset's own MACHINE schema, so only columns the dataset
      ' defines are queried.
      Dim strSqlSelect As String = "SELECT " & strCols & " FROM MACHINE"
      oCmd1.CommandText = strSqlSelect
      oCmd1.Connection = oCnn1

      'Fill Data Adapter with Select Command 
      _objDa = _dbDc.Pf.CreateDataAdapter()
      ' AddWithKey brings in the primary key, which the command builder needs for update and
      ' delete commands and DataRefresh needs for Rows.Find.
      _objDa.MissingSchemaAction = MissingSchemaAction.AddWithKey
      _objDa.SelectCommand = oCmd1
      _objDa.Fill(_objDs, "MACHINE")

      Dim oCmdBuilder As DbCommandBuilder
      oCmdBuilder = _dbDc.Pf.CreateCommandBuilder()
      ' CbConflictOption decides how much of each row the generated update and delete commands
      ' check in their WHERE clause.
      oCmdBuilder.ConflictOption = CbConflictOption
      oCmdBuilder.DataAdapter = _objDa
      With _objDa
        ' These commands are built once per load; DataUpdate only gives them a new connection and
        ' transaction on each save.
        .InsertCommand = oCmdBuilder.GetInsertCommand()
        .UpdateCommand = oCmdBuilder.GetUpdateCommand()
        .DeleteCommand = oCmdBuilder.GetDeleteCommand()
      End With

      ' Each local table is filled for the current connection key, the same key DataUpdate uses
      ' for the files it writes.
      _objDs.FillMachineLocal(_dbDc.DataCnnKey)
      _objDs.FillMachineLocalDnc(_dbDc.DataCnnKey)
      _objDs.FillMachineDirJob(_dbDc.DataCnnKey)
      _objDs.FillMachineDirNc(_dbDc.DataCnnKey)
      _objDs.FillMachineDirOpt(_dbDc.DataCnnKey)
      ' Accepting here keeps the freshly loaded rows from counting as changes in the HasChanges
      ' checks of DataSave and DataUpdate.
      _objDs.AcceptChanges()

    Catch ex As Exception
      ' Load errors are shown and not raised, so DataRefresh goes on with whatever was loaded.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Refresh Data Tables and Change Datbase connection string 
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub DataRefresh()

    Try

      ' An empty value means there was no active row, and the reselect step is skipped.
      Dim strMachine As String = ""

      'Get current Machine 
      If (Not IsNothing(UltraGrid1.ActiveRow)) Then
        strMachine = UltraGrid1.ActiveRow.Cells("Machine").Value.ToString
      End If

      'Get new data from db 
      Dim oCnn2 As DbConnection
      oCnn2 = _dbDc.Pf.CreateConnection
      'Set the connection String
      oCnn2.ConnectionString = _dbDc.CnnStr
      ' Reloading clears the tables, so the machine key is read before this call.
      DataLoad()

      'Activate old machine
      If (strMachine.Length > 0) Then

        Dim dt As DataTable = _objDs.Tables("Machine")
        If (dt.Rows.Count > 0) Then
          ' Find looks the row up by primary key; its position in the table's Rows is then used as
          ' the grid's list index to activate it.
          Dim oRow As DataRow = dt.Rows.Find(strMachine)
          If (Not IsNothing(oRow)) Then
            Dim oUr = UltraGrid1.Rows.GetRowWithListIndex(dt.Rows.IndexOf(oRow))
            oUr.Activate()
          End If
        End If
        dt = Nothing
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  '''   Save Data 
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub DataSave()

    Try

      ' CommitRow and UpdateData push the cell being edited and the active row into the dataset,
      ' otherwise HasChanges would miss the last edit.
      Me.UltraGrid1.PerformAction(UltraGridAction.CommitRow)
      UltraGrid1.UpdateData()

      If (_objDs Is Nothing) Then
        Exit Sub
      End If

      If Not _objDs.HasChanges() Then
        Exit Sub
      End If

      'Document was modified.

      Me.UseWaitCursor = True

      'Update Data 
      DataUpdate()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      ' Runs on the early Exit Sub paths too, so the wait cursor is always reset.
      Me.UseWaitCursor = False
    End Try

  End Sub

  ''' <summary>
  ''' Function used to Update Data and TempData 
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function DataUpdate() As Boolean

    Try
      ' Returns True only after the changes were written; with no changes, or after an error shown
      ' in the handler, the function returns the default False.
      If (_objDs.HasChanges) Then

        ' Whitespace in the modified values is trimmed before anything is written.
        UGrid.RemoveWhitespaceModifiedDs(_objDs, True, False)

        If (Not (_objDs.Tables("Machine") Is Nothing)) Then
          ' Only the Machine table goes to the database; the five local tables are written as XML
          ' files further down.
          If (Not (_objDs.Tables("Machine").GetChanges()) Is Nothing) Then

            ' Get database connection 
            Dim oCnn1 As DbConnection
            oCnn1 = _dbDc.Pf.CreateConnection
            'Set the connection String
            oCnn1.ConnectionString = _dbDc.CnnStr
            If (oCnn1.State = ConnectionState.Closed) Then
              oCnn1.Open()
            End If

            With _objDa
              .InsertCommand.Connection = oCnn1
              .UpdateCommand.Connection = oCnn1
              .DeleteCommand.Connection = oCnn1
            End With

            ' One transaction covers deletes, inserts and updates, so a failure anywhere rolls
            ' back the whole database save.
            Dim oTran As DbTransaction = oCnn1.BeginTransaction
            Try
              _objDa.DeleteCommand.Transaction = oTran
              _objDa.InsertCommand.Transaction = oTran
              _objDa.UpdateCommand.Transaction = oTran
              ' Update works on a GetChanges copy, so it accepts the copy's rows and not the
              ' originals; Machine is therefore accepted explicitly after the commit.
              _objDa.Update(_objDs.Tables("Machine").GetChanges())
              'Save transaction
              oTran.Commit()
              _objDs.Tables("Machine").AcceptChanges()
            Catch exSql2 As Exception
              oTran.Rollback()
              ' On failure the unsaved edits stay pending in the Machine table for the next save, and the
              ' exception goes to the outer handler, so none of the local XML files below are written.
              Throw
            Finally
              oTran.Dispose()
              If (oCnn1.State = ConnectionState.Open) Then
                oCnn1.Close()
              End If
            End Try

            If (oCnn1.State = ConnectionState.Open) Then
              oCnn1.Close()
            End If

          End If

          Dim strFilePath As String = ""

          ' Each local table is written only when it has changes. AcceptChanges first drops
          ' deleted rows and marks the rest unchanged, then the whole table overwrites the file
          ' for the connection key.
          If (Not (_objDs.Tables("MachineLocal").GetChanges()) Is Nothing) Then

            strFilePath = clsIo.GetFileMachineLocal(_dbDc.DataCnnKey)
            _objDs.Tables("MachineLocal").AcceptChanges()
            _objDs.Tables("MachineLocal").WriteXml(strFilePath)

          End If

          If (Not (_objDs.Tables("MachineLocalDnc").GetChanges()) Is Nothing) Then

            strFilePath = clsIo.GetFileMachineLocalDnc(_dbDc.DataCnnKey)
            _objDs.Tables("MachineLocalDnc").AcceptChanges()
            _objDs.Tables("MachineLocalDnc").WriteXml(strFilePath)

          End If

          If (Not (_objDs.Tables("MachineDirJob").GetChanges()) Is Nothing) Then

            strFilePath = clsIo.GetFileMachineDirJob(_dbDc.DataCnnKey)
            _objDs.Tables("MachineDirJob").AcceptChanges()
            _objDs.Tables("MachineDirJob").WriteXml(strFilePath)

          End If

          If (Not (_objDs.Tables("MachineDirNc").GetChanges()) Is Nothing) Then

            strFilePath = clsIo.GetFileMachineDirNc(_dbDc.DataCnnKey)
            _objDs.Tables("MachineDirNc").AcceptChanges()
            _objDs.Tables("MachineDirNc").WriteXml(strFilePath)

          End If

          If (Not (_objDs.Tables("MachineDirOpt").GetChanges()) Is Nothing) Then

            strFilePath = clsIo.GetFileMachineDirOpt(_dbDc.DataCnnKey)
            _objDs.Tables("MachineDirOpt").AcceptChanges()
            _objDs.Tables("MachineDirOpt").WriteXml(strFilePath)

          End If

          ' Clears change flags left in any other table, NcData among them, so HasChanges is false
          ' after a successful save.
          _objDs.AcceptChanges()

          Return True

        End If

      End If

    Catch ex As Exception
      Dim objDeclaringType As Type = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try


  End Function


#End Region

#Region "DataImport"

  ''' <summary>
  '''   Import Daten 
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub DataImportReg()

    Try

      If (_objDs Is Nothing) Then
        Exit Sub
      End If

      ' Pending grid edits are saved first, so the merge below starts from a saved Machine table.
      UltraGrid1.UpdateData()

      ' Save Data
      DataSave()

      'Document was modified.
      Me.UseWaitCursor = True

      Dim intCnt As Integer = clsPeps.DtCamMachine.Rows.Count
      ' The dialog grid edits a copy, so changes made there do not touch clsPeps.DtCamMachine.
      Dim dtImport As DataTable = clsPeps.DtCamMachine.Copy()

      'PathConfig Dialog
      Dim dlg As dlgInfo
      dlg = New dlgInfo With {.Name = "dlgDataImportReg", _
                              .Text = Rm.GetString("ToolImportReg_Caption"), _
                              .Icon = Rm.GetIcon("ToolImportReg")}      'Dialog

      'Deactivate Ignor Button 
      dlg.Ignor_Button.Visible = False

      'Ultra Grid 
      Dim oUg As New Infragistics.Win.UltraWinGrid.UltraGrid
      ' This name is part of the layout file name and the RowHeight setting key saved after the
      ' dialog closes.
      oUg.Name = "UltraGrid2"
      dlg.Panel1.Controls.Add(oUg)                                    'Add grid to dialog

      'Init Grid 
      UltraGrid2Init(oUg, dtImport)

      'Show Dialog 
      If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
        ' Accepting makes the dialog's edits the rows' current values, and these are the values
        ' copied by ItemArray below.
        dtImport.AcceptChanges()
        If (oUg.Rows.FilteredInRowCount > 0) Then
          'Import only one row, if no row is selected 
          If (oUg.Selected.Rows.Count = 0) Then
            ' With no selection, the active row is selected, so a single row is imported.
            UGrid.SelectActiveRow(oUg)
          End If
          intCnt = oUg.Selected.Rows.Count
          If (intCnt > 0) Then
            Dim strMsg As String = Rm.GetString("Msg_MachineImport", "Wollen Sie:'{0}' Machine(n) importieren?", intCnt)
            Dim response As MsgBoxResult = MyMsgBox.Show(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Rm.GetString("Msg_Question", "Frage"))
            If (response = MsgBoxResult.Yes) Then
              Dim dt = dtImport.Clone
              ' Selected rows are copied into an array, and each underlying DataRow's values are
              ' added to an empty clone with the import table's schema.
              Dim arr(oUg.Selected.Rows.Count - 1) As UltraGridRow
              oUg.Selected.Rows.CopyTo(arr, 0)
              For Each oUr In arr
                dt.Rows.Add(DirectCast(oUr.ListObject, DataRowView).Row.ItemArray)
              Next
              ' The rows in dt were added and never accepted, so they arrive in Machine as pending
              ' changes that the next save writes to the database.
              _objDs.Tables("Machine").Merge(dt, True)
            End If
          End If
        End If
      End If

      'Save Layout
      Dim strXmlLayout As String = clsIo.PathCombine(clsIo.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, oUg.Name))
      ' The import grid's layout and row height are saved whether the dialog ended with OK or not.
      oUg.DisplayLayout.SaveAsXml(strXmlLayout)
      StU(Name & "." & oUg.Name & ".RowHeight", Nothing) = oUg.DisplayLayout.Rows.FilterRow.Height
      ' After the dialog is disposed, the import source is released on every run, whether or not
      ' rows were imported.
      dlg.Dispose()

      'Delete Import data table 
      clsPeps.DtCamMachine = Nothing

      'Refresh Status info
      StatusStripText()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      ' Resets the wait cursor that was set before the dialog opened, even when an error occurred.
      Me.UseWaitCursor = False
    End Try

  End Sub


#End Region

End Class
