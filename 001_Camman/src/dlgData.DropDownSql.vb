' Fills the lookup list behind a grid column's dropdown from a database query, an XML file or a
' built-in list, building SELECT lists and ORDER BY clauses for the main NcData query from the
' grid's sort and visibility state, and dispatching toolbar clicks. The LayCol table in
' clsGlobal.DsLayCols is the shared configuration, found by column key for dropdown sources,
' required flags and the alphanumeric sort flag. Dropdown loading also expects a table in
' _objDsDropDown and an UltraDropDown in _colUDropDown under the same column key. Sorting and
' visibility are always read from band 0 of UltraGrid1.
Imports Camman.clsCamman
Imports Camman.clsGlobal

Imports System.Data.Common
Imports System.IO
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports EvteVik
Imports SolmeFen
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinTree

Partial Public Class dlgData
  Inherits System.Windows.Forms.Form
  Implements PluginIface.IFrmData

#Region " DataLoad "
  ''' <summary>
  ''' Returns True only when a dropdown-styled column with a LayCol row was refilled without error.
  ''' Any other column returns False untouched. Exceptions are shown in a message box and also give
  ''' False.
  ''' </summary>
  Private Function DataLoadActionUgDropDownCell(
      ByVal objMyTask As MyTask,
      ByVal ugCol As UltraGridColumn) As Boolean

    Try

      ' The current task id selects this worker's progress entry inside objMyTask, so parallel
      ' loads report separately.
      Dim intThreadId As Integer = Task.CurrentId
      Dim result As Boolean = False

      Dim objProgressArg As LorvotroProgressChangedEventArgs = Nothing
      If objMyTask IsNot Nothing Then
        objProgressArg = objMyTask.item(intThreadId)
        ' The three flags are combined with Or so that text, value and maximum are all reported as
        ' changed.
        objProgressArg.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
        objProgressArg.ProgressText = "DataLoadDropDown: " & ugCol.Header.Caption
        objProgressArg.ProgressValue = 0
        objProgressArg.ProgressMax = 100
      End If


      ' A column that has no LayCol row, or that is not a DropDown, DropDownList or
      ' DropDownValidate style, skips loading entirely and leaves result False.
      If clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) AndAlso
              (ugCol.Style = ColumnStyle.DropDown Or ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then

        ' -1 means no data type is known, so the Elc-specific branches below cannot match, because
        ' they compare this value with Elc.
        Dim intDataType As enumCamDataType = -1


        ' Only these keys depend on the active row's DataType cell, which is read when the row is
        ' a data row with a non-null value.
        Select Case ugCol.Key.ToLower
          Case "partnumber", "elecreffilename", "elecfamily", "elecprioritypart", "elecpriority"
            Dim ugRow As UltraGridRow = ugCol.Layout.ActiveRow
            If ugRow IsNot Nothing AndAlso ugRow.IsDataRow AndAlso Not IsDBNull(ugRow.Cells("DataType").Value) Then
              intDataType = ugRow.Cells("DataType").Value
            End If

        End Select

        ' A fresh connection is made from the provider factory on each call and is opened only if
        ' a command is built below.
        Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
        dbCnn.ConnectionString = _dbDc.CnnStr

        Dim strSqlSelect As String = ""

        Dim dbCmd As DbCommand = Nothing

        ' BeginUpdate is paired with EndUpdate in the Finally block, so the dropdown is released
        ' even when loading throws.
        Dim cboDropDown As UltraDropDown = _colUDropDown.Item(ugCol.Key)
        cboDropDown.BeginUpdate()
        Try

          'add all to dropdownlist
          Dim dt As DataTable = _objDsDropDown.Tables(ugCol.Key)
          ' The table is emptied first so each call rebuilds the list, and the ERROR extended
          ' property is reset for this load.
          dt.Clear()
          MyData.DtExtendedPropertiesItem(dt, "ERROR") = ""

          Dim strTableName As String = ""
          Dim strDisplayMember As String = ""
          Dim blnInTableIncombatible As Boolean = False

          ' Branch order matters, with fixed keys first, then Elc-only keys, then the LayCol
          ' configuration. For example, PartNumber on a row whose DataType is not Elc skips the
          ' Elc branch and falls through to the LayCol branch.
          If ugCol.Key.ToLower = "machine" Then
            strDisplayMember = ugCol.Key
            strTableName = ugCol.Key
            blnInTableIncombatible = False
            strSqlSelect = String.Format("SELECT DISTINCT {0} FROM MACHINE WHERE NOT({0} IS NULL) ORDER BY {0}", strDisplayMember)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.CommandText = strSqlSelect
            dbCmd.Connection = dbCnn
          ElseIf ugCol.Key.ToLower = "datatype" Then
            dbCmd = Nothing
            ' The datatype list needs no query, since GetDtCamDataType supplies it and progress is
            ' marked complete at once.
            dt.Merge(GetDtCamDataType(ugCol.Key))
            dt.AcceptChanges()
            strDisplayMember = ugCol.Key
            strTableName = ugCol.Key & "_Desc"
            blnInTableIncombatible = False
            If objProgressArg IsNot Nothing Then
              objProgressArg.ProgressMax = dt.Rows.Count
              objProgressArg.ProgressValue = objProgressArg.ProgressMax
            End If
          ElseIf ugCol.Key.ToLower = "partnumber" And intDataType = enumCamDataType.Elc Then
            strDisplayMember = ugCol.Key
            strTableName = ugCol.Key
            blnInTableIncombatible = False
            ' Part numbers are limited to Elc rows through the @DataType parameter, and blanks are
            ' excluded.
            strSqlSelect = "SELECT DISTINCT PartNumber FROM NcData WHERE DataType = @DataType AND NOT(PartNumber IS NULL) ORDER BY PartNumber"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.CommandText = strSqlSelect
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16, enumCamDataType.Elc))
          ElseIf ugCol.Key.ToLower = "elecreffilename" And intDataType = enumCamDataType.Elc Then
            strDisplayMember = ugCol.Key
            strTableName = ugCol.Key
            blnInTableIncombatible = True
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            dt = _objDsDropDown.Tables(ugCol.Key)
            Dim ugRow As UltraGridRow = ugCol.Layout.ActiveRow

            ' With no active row, every Elc file name without a reference file name is offered.
            ' With an active row, the list is narrowed to that row's PartNumber, and a DBNull part
            ' number converts to an empty string.
            If ugRow Is Nothing Then

              strSqlSelect = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData WHERE ElecRefFilename IS NULL AND DataType = @DataType ORDER BY FileName ASC"
              dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
            Else
              strSqlSelect = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData WHERE ElecRefFilename IS NULL AND DataType = @DataType AND PartNumber = @PartNumber ORDER BY FileName ASC"
              dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
              dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, ugRow.Cells("PartNumber").Value.ToString))
            End If

            ' CommandText is assigned after the branch because the statement text depends on
            ' whether a row is active.
            dbCmd.CommandText = strSqlSelect

          ElseIf ugCol.Key.ToLower = "elecfamily" And intDataType = enumCamDataType.Elc Then
            strDisplayMember = ugCol.Key
            strTableName = ugCol.Key
            blnInTableIncombatible = True
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            dt = _objDsDropDown.Tables(ugCol.Key)

            Dim ugRow As UltraGridRow = ugCol.Layout.ActiveRow
            If ugRow Is Nothing Then
              ' The family list follows the same active-row rule as the reference file names,
              ' matching on the row's PartNumber when one exists.
              strSqlSelect = "SELECT DISTINCT ElecFamily FROM NcData WHERE NOT(ElecFamily IS NULL) AND DataType = @DataType ORDER BY ElecFamily ASC"
              dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
            Else
              strSqlSelect = "SELECT DISTINCT ElecFamily FROM NcData WHERE NOT(ElecFamily IS NULL) AND DataType = @DataType AND PartNumber = @PartNumber ORDER BY ElecFamily ASC"
              dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
              dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, ugRow.Cells("PartNumber").Value.ToString))
            End If

            dbCmd.CommandText = strSqlSelect

          ElseIf ugCol.Key.ToLower = "nestmode" Then
            strDisplayMember = ugCol.Key
            strTableName = ugCol.Key
            ' Setting this to True makes a blank entry eligible further down for DropDownList and
            ' DropDownValidate columns.
            blnInTableIncombatible = True
            strSqlSelect = String.Format("SELECT DISTINCT {0} FROM NESTMODE WHERE NOT({0} IS NULL) ORDER BY {0}", strDisplayMember)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            dbCmd.CommandText = strSqlSelect
            dbCmd.Connection = dbCnn

          ElseIf clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) Then
            ' The ValueMember setting names the field that the null check below looks for. An
            ' empty DataSource replaces it with the column key.
            Dim drCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugCol.Key)
            Dim intStyleEdit As Integer = drCol("StyleEdit")
            Dim strDataSource As String = drCol("DataSource").ToString
            strDisplayMember = drCol("ValueMember").ToString
            Dim strSortMember As String = drCol("DisplayMember").ToString

            blnInTableIncombatible = True

            ' An empty DataSource lists the distinct non-null values of the same-named NcData
            ' column. The alphanumeric flag does not change the statement here, only MaxLength
            ' does. For example, MaxLength 4000 gives SUBSTRING(col, 1, 255) in both the select
            ' and the sort.
            If strDataSource.Length = 0 Then
              strDisplayMember = ugCol.Key
              strTableName = ugCol.Key
              If Not ColsIsSortAlphaNumeric(ugCol.Key) Then
                If ugCol.MaxLength <= 255 Then
                  strSqlSelect = String.Format("SELECT DISTINCT {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", strDisplayMember)
                Else
                  strSqlSelect = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY SUBSTRING({0}, 1, 255)", strDisplayMember)
                End If
              Else
                If ugCol.MaxLength <= 255 Then
                  strSqlSelect = String.Format("SELECT DISTINCT {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", strDisplayMember)
                Else
                  strSqlSelect = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY SUBSTRING({0}, 1, 255)", strDisplayMember)
                End If
              End If

              dbCmd = dbCnn.CreateCommand
              dbCmd.CommandType = CommandType.Text
              dbCmd.CommandText = strSqlSelect

            ElseIf Path.GetExtension(strDataSource).ToLower = ".xml" Then
              dbCmd = Nothing
              strDataSource = EvteVik.EvteVik.PathReplacePlaceholder(strDataSource)
              Dim outDt As New DataTable("Item")
              outDt.ReadXmlSchema(strDataSource)
              outDt.ReadXml(strDataSource)
              outDt.PrimaryKey = Nothing
              outDt.Columns(0).AllowDBNull = True
              outDt.AcceptChanges()
              dt.Merge(outDt)
              dt.AcceptChanges()
              If objProgressArg IsNot Nothing Then
                objProgressArg.ProgressMax = dt.Rows.Count
                objProgressArg.ProgressValue = objProgressArg.ProgressMax
              End If
            Else
              dbCmd = dbCnn.CreateCommand
              ' A DataSource that starts with "Select " in any case, at position 0, runs as SQL
              ' text. Anything else is sent as a table name through TableDirect, so " Select x"
              ' with a leading space would become TableDirect.
              If strDataSource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                dbCmd.CommandType = CommandType.Text
              Else
                dbCmd.CommandType = CommandType.TableDirect
              End If
              dbCmd.CommandText = strDataSource
            End If
          End If
          ' Only command paths touch the database. The datatype and XML paths have already filled
          ' dt and count as success.
          If dbCmd IsNot Nothing Then
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            Dim intRowCount As Integer = 0
            dbCmd.Connection = dbCnn
            ' The command goes through clsDbPf.CommandFix after the connection is attached and
            ' before loading.
            clsDbPf.CommandFix(dbCmd)
            If objProgressArg IsNot Nothing Then
              ' intRowCount is still 0 here, so the progress maximum is set to 0 before
              ' DataTableLoad runs.
              objProgressArg.ProgressMax = intRowCount
            End If
            ' The outcome of MyTask.DataTableLoad, which is given the task, command and target
            ' table, becomes this method's result.
            result = MyTask.DataTableLoad(objMyTask, dbCmd, dt)
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
          Else
            result = True
          End If
          ' Restricted styles cannot accept free text, so table-backed lists get one empty row
          ' that lets the user clear the value. This happens only if no null already exists in the
          ' display column.
          If blnInTableIncombatible And (ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then
            ' The filter is built from the display member, for example "ElecRefFilename IS NULL",
            ' so it matches the aliased query column.
            Dim blnIsNullFound As Boolean = dt.Select(String.Format("{0} IS NULL", strDisplayMember)).Count <> 0
            If blnIsNullFound = False Then
              For Each dc As DataColumn In dt.Columns
                If dc.AllowDBNull = False Then
                  ' blnInTableIncombatible is True at this point, so every non-nullable column
                  ' becomes nullable and the empty NewRow can be added.
                  dc.AllowDBNull = blnInTableIncombatible
                End If
              Next


              ' The empty row goes to the end when the select is ordered descending, and to the
              ' top otherwise.
              If clsDbPf.IsSqlOrderByDesc(strSqlSelect) Then
                dt.Rows.Add(dt.NewRow)
              Else
                dt.Rows.InsertAt(dt.NewRow, 0)
              End If
            End If
          End If
        Finally
          cboDropDown.EndUpdate()
          ' The connection is closed again here so that it is released when the load throws before
          ' the normal close.
          If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        End Try
      End If

      Return result

    Catch ex As Exception
      ' The full exception text is shown to the user. The Finally block above has already run
      ' EndUpdate and closed the connection.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    End Try

  End Function

#End Region

#Region " SPecial "

  ''' <summary>
  ''' Turns band 0's sorted columns, in their sort order, into a provider-specific ORDER BY list,
  ''' and returns an empty string when nothing is sorted. For example, an ascending alphanumeric
  ''' column on SqlServer gives a numeric key first and then the text, so "2" sorts before "10", and
  ''' non-numeric text follows all numbers.
  ''' </summary>
  Private Function GetSqlOrderBy(intPfType As BrariTro.EnumPfType) As String

    Dim strSelect As New List(Of String)

    For Each ugSortedCol As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns
      Dim blnUgColIsSortAlphaNumeric As Boolean = False
      Dim blnUgColIsSortAlphaNumericAndLong As Boolean = False
      ' Only string columns get alphanumeric or long handling. A long column, with MaxLength over
      ' 255, takes precedence and is sorted on its first 255 characters.
      If ugSortedCol.DataType Is GetType(String) Then
        blnUgColIsSortAlphaNumeric = ColsIsSortAlphaNumeric(ugSortedCol.Key)
        blnUgColIsSortAlphaNumericAndLong = ugSortedCol.MaxLength > 255
      End If

      If ugSortedCol.SortIndicator = SortIndicator.Ascending Then
        If blnUgColIsSortAlphaNumericAndLong Then
          strSelect.Add(String.Format("SUBSTRING({0}, 1, 255) {1}", ugSortedCol.Key, "ASC"))
        ElseIf blnUgColIsSortAlphaNumeric Then
          ' Access treats a value as numeric when IsNumeric holds and it contains none of d, e,
          ' dot or comma. Nulls get 0 and other text gets a very large number, so text sorts after
          ' numbers.
          If intPfType = BrariTro.EnumPfType.Access Then
            strSelect.Add(String.Format("IIf((IsNumeric([{0}]) AND NOT([{0}] like '%[de.,]%')), Val([{0}]), IIf(([{0}] Is Null), 0, 1.79E+308)) {1}, [{0}] {1}", ugSortedCol.Key, "ASC"))
          ElseIf intPfType = BrariTro.EnumPfType.OracleManaged Or intPfType = BrariTro.EnumPfType.Oracle Then
            strSelect.Add(String.Format("TO_NUMBER(DECODE(TRIM(TRANSLATE(replace(NVL({0},''),'.',','),'+-.0123456789',' ')), NULL, replace(NVL({0},''),'.',',') ,TO_CHAR(1E+125))) {1}, {0} {1}", ugSortedCol.Key, "ASC NULLS FIRST"))
          ElseIf intPfType = BrariTro.EnumPfType.SqlServer Then
            ' Commas are turned into dots before ISNUMERIC and CAST. Non-numeric values get a very
            ' large float, and a provider not named in this branch adds nothing for the column.
            strSelect.Add(String.Format("CASE ISNUMERIC(REPLACE(ISNULL({0},''),',','.')) WHEN 1 THEN CAST(REPLACE(ISNULL({0},''),',','.') AS float) ELSE 1.79E+308  END {1}, {0} {1}", ugSortedCol.Key, "ASC"))
          End If
        Else
          If intPfType = BrariTro.EnumPfType.OracleManaged Or intPfType = BrariTro.EnumPfType.Oracle Then
            strSelect.Add(String.Format("{0} {1}", ugSortedCol.Key, "ASC NULLS FIRST"))
          Else
            strSelect.Add(String.Format("{0} {1}", ugSortedCol.Key, "ASC"))
          End If
        End If
      ElseIf ugSortedCol.SortIndicator = SortIndicator.Descending Then
        ' Descending sorts mirror the ascending branches with DESC, and on Oracle nulls move to
        ' the end.
        If blnUgColIsSortAlphaNumericAndLong Then
          strSelect.Add(String.Format("SUBSTRING({0}, 1, 255) {1}", ugSortedCol.Key, "DESC"))
        ElseIf blnUgColIsSortAlphaNumeric Then
          If intPfType = BrariTro.EnumPfType.Access Then
            strSelect.Add(String.Format("IIf((IsNumeric([{0}]) AND NOT([{0}] like '%[de.,]%')), Val([{0}]), IIf(([{0}] Is Null), 0, 1.79E+308)) {1}, [{0}] {1}", ugSortedCol.Key, "DESC"))
          ElseIf intPfType = BrariTro.EnumPfType.OracleManaged Or intPfType = BrariTro.EnumPfType.Oracle Then
            strSelect.Add(String.Format("TO_NUMBER(DECODE(TRIM(TRANSLATE(replace(NVL({0},''),'.',','),'+-.0123456789',' ')), NULL, replace(NVL({0},''),'.',',') ,TO_CHAR(1E+125))) {1}, {0} {1}", ugSortedCol.Key, "DESC NULLS LAST"))
          ElseIf intPfType = BrariTro.EnumPfType.SqlServer Then
            strSelect.Add(String.Format("CASE ISNUMERIC(REPLACE(ISNULL({0},''),',','.')) WHEN 1 THEN CAST(REPLACE(ISNULL({0},''),',','.') AS float) ELSE 1.79E+308  END {1}, {0} {1}", ugSortedCol.Key, "DESC"))
          End If
        Else
          If intPfType = BrariTro.EnumPfType.OracleManaged Or intPfType = BrariTro.EnumPfType.Oracle Then
            strSelect.Add(String.Format("{0} {1}", ugSortedCol.Key, "DESC NULLS LAST"))
          Else
            strSelect.Add(String.Format("{0} {1}", ugSortedCol.Key, "DESC"))
          End If
        End If
      End If
    Next

    If strSelect.Count = 0 Then
      Return ""
    Else
      Return String.Join(", ", strSelect.ToArray)
    End If

  End Function

  ''' <summary>
  ''' Builds the NcData select list in the column order of the NCDATA table. The five key columns
  ''' are always included, and others are included when visible in the grid or required for
  ''' intDataType. The result is "*" when the table has no columns.
  ''' </summary>
  Private Function GetSqlCols(ByVal intDataType As enumCamDataType) As String
    Dim strSelect As New List(Of String)

    For Each objCol As DataColumn In _objDs.Tables("NCDATA").Columns
      Select Case objCol.ColumnName.ToLower
        Case "datatype", "filename", "machine", "machineset", "programnumber"
          strSelect.Add(objCol.ColumnName)
        Case Else
          If ColsIsVisibleTable(objCol.ColumnName) Then
            strSelect.Add(objCol.ColumnName)
          ElseIf ColsIsRequired(objCol.ColumnName, intDataType) Then
            strSelect.Add(objCol.ColumnName)
          End If
      End Select
    Next
    If strSelect.Count = 0 Then
      Return "*"
    Else
      Return String.Join(", ", strSelect.ToArray)
    End If
  End Function

  Private Function ColsIsVisibleTable(ByVal strColumnName As String) As Boolean
    Dim ugBand As UltraGridBand = UltraGrid1.DisplayLayout.Bands(0)
    ' Exists is checked first so that indexing by the name cannot fail for a column the band
    ' lacks. A column counts as visible only when it is present and not hidden.
    If ugBand.Columns.Exists(strColumnName) AndAlso Not ugBand.Columns(strColumnName).Hidden Then
      Return True
    Else
      ugBand = Nothing
      Return False
    End If
  End Function

  ''' <summary>
  ''' Is a column extra required
  ''' </summary>
  ''' <param name="strColumnName">Key of the Column</param>
  ''' <param name="intDataType">Dantatype for which the column is required. If intDataType is -1 then the column is required for all datatypes</param>
  ''' <returns>True if column is required for the datatype</returns>
  Private Function ColsIsRequired(ByVal strColumnName As String, ByVal intDataType As enumCamDataType) As Boolean
    ' The flag is read from a LayCol field named "Required" plus the enum name, so Elc reads
    ' RequiredElc. The All value ORs the six per-type flags, and a column without a LayCol row is
    ' never required.
    Dim drCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColumnName)
    If drCol IsNot Nothing Then
      If intDataType = enumCamDataType.All Then
        Return drCol("Required" & enumCamDataType.Prt.ToString) Or
          drCol("Required" & enumCamDataType.Elc.ToString) Or
          drCol("Required" & enumCamDataType.Asm.ToString) Or
          drCol("Required" & enumCamDataType.Ord.ToString) Or
          drCol("Required" & enumCamDataType.Prg.ToString) Or
          drCol("Required" & enumCamDataType.Sht.ToString)
      Else
        Return drCol("Required" & intDataType.ToString)
      End If
    Else
      Return False
    End If
  End Function

  Private Function ColsIsSortAlphaNumeric(ByVal strColumnName As String) As Boolean
    ' The value is the LayCol SortAlphaNumeric flag, and it is False when the column has no LayCol
    ' row.
    Dim drCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColumnName)
    If drCol IsNot Nothing Then
      Return drCol("SortAlphaNumeric")
    Else
      Return False
    End If
  End Function

#End Region

#Region "toolbar"


  ''' <summary>
  ''' _IsToolClick stays True while the chosen action runs. The Finally block clears it and
  ''' _InAction even after an error. Empty or unknown tool keys do nothing.
  ''' </summary>
  Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    Try
      _IsToolClick = True
      If e.Tool.Key <> "" Then
        If e.Tool.Key = "ToolCustomize" Then
          UltraToolbarsManager1.Customize()

        ElseIf e.Tool.Key = "ToolDbOpen" Then
          ToolDbOpen()
        ElseIf e.Tool.Key = "ToolRowsRefresh" Then
          DataLoad()
        ElseIf e.Tool.Key = "ToolFilterCell" Then
          ' FastFilterDoubleClickCell_Before runs before either filter variant. Passing True
          ' selects the dialog form.
          FastFilterDoubleClickCell_Before()
          FastFilterDoubleClickCellTool(False)
        ElseIf e.Tool.Key = "ToolFilterCellDlg" Then
          FastFilterDoubleClickCell_Before()
          FastFilterDoubleClickCellTool(True)

        ElseIf e.Tool.Key = "ToolRowFilterClear" Then
          ' The filter is cleared first and the rows are then reloaded, so the grid reflects the
          ' unfiltered data.
          FastFilterClear()
          DataLoad()
        ElseIf e.Tool.Key = "ToolFilterOverColumns" Then
          CtlFilterOverColumnsShow()
        ElseIf e.Tool.Key = "ToolPreFilter" Then
          PreFilterDlgShow()
        ElseIf e.Tool.Key = "ToolSortOff" Then
          ' Clearing band 0's sorted columns also makes GetSqlOrderBy return an empty string.
          UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
        ElseIf e.Tool.Key = "ToolPropertyColumns" Then
          MelneNor.UGrid.ShowPropertyColumns(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, 0)
        ElseIf e.Tool.Key = "ToolPropertyGrid" Then
          MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
        ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
          ResetLayoutUg()
        ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
          SaveLayoutUg()
        ElseIf e.Tool.Key = "ToolFiles" Then
          CtrlShow("CtlFiles")
          CtrlUpdateByName("CtlFiles")
        ElseIf e.Tool.Key.StartsWith("PluginCtl") Then
          CtrlShow(e.Tool.Key)
          CtrlUpdateByName(e.Tool.Key)
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      _IsToolClick = False
      _InAction = False
    End Try
  End Sub

#End Region

End Class
