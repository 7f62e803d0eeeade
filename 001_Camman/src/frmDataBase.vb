' Builds filter dropdown lists for the data grid, keeps the active grid row and its filename in
' step with the cached NCDATA table, and reads or writes single NCDATA rows keyed by filename. The
' filter list queries the distinct values of one column, narrowed by the other columns' grid
' filters and by the stored D, E, F and C filter sets, and can map each value to a display text
' from a lookup table. All methods share the provider factory, connection string and the DataSet
' whose NCDATA table is searched by filename with Rows.Find. Each database method opens its own
' connection and closes it in a Finally block. Option Compare Text makes string = and <>
' comparisons in this file case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Threading.Tasks
Imports SolmeFen
Imports SolmeFen.MyTask
Imports MelneNor.UGrid
Imports JalleLia
Imports BrariTro
Imports EvteVik
Imports MelneNorSerializable
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports PluginIface

Partial Public Class frmData
  Inherits System.Windows.Forms.Form
  Implements IFrmData

#Region "Member Variables"

#End Region ' Member Variables

#Region "Private Methodes"
  ''' <summary>
  ''' Fills the passed value list with the distinct non-null values of ugCol that survive all the
  ''' other active filters, and reports progress when a task object is given. Returns True on
  ''' success; any exception, cancellation included, is shown in a message box and the function
  ''' returns False.
  ''' </summary>
  Private Function DataLoadUgFilterComboValueList2(ByVal objMyTask As SolmeFen.MyTask,
                                                   ByVal ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn,
                                                   ByRef ugValueList As Infragistics.Win.ValueList) As Boolean
    Dim ii As Integer
    Dim prgInfo As LorvotroProgressChangedEventArgs
    Dim cnn As Common.DbConnection = Nothing
    Dim timer As Threading.Timer = Nothing
    Dim strSql As String = ""
    Dim cmd As Common.DbCommand = Nothing
    Dim intRowsAffected As Integer = 0
    Dim tbl As DataTable = Nothing
    Dim strDataSource As String = ""
    Dim strDisplayMember As String = ""

    Dim strValueMember As String = ""
    Dim bolIsDataSourceCombo As Boolean = False
    Dim tblCombo As DataTable = Nothing
    Try

      ' Task.CurrentId is Nothing outside a task, so 0 is used there; the id picks this task's
      ' progress record from objMyTask.
      ii = Task.CurrentId.GetValueOrDefault()
      prgInfo = Nothing
      If objMyTask IsNot Nothing Then
        prgInfo = objMyTask(ii)
        prgInfo.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
        prgInfo.ProgressText = "Filter: " & ugCol.Key
        prgInfo.ProgressValue = 0
      End If

      cnn = _pf.CreateConnection()
      cnn.ConnectionString = _cnnStr

      strSql = ""
      cmd = Nothing
      intRowsAffected = 0
      tblCombo = Nothing

      strValueMember = ""
      strDisplayMember = ""
      ' The datatype column takes its lookup from clsCamman and shows the column named Key &
      ' "_Desc", e.g. DataType_Desc for DataType.
      If ugCol.Key.ToLower = "datatype" Then
        tblCombo = clsCamman.GetDtCamDataType(ugCol.Key)
        strValueMember = ugCol.Key
        strDisplayMember = ugCol.Key & "_Desc"
      Else
        If clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) Then
          Dim objRowLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugCol.Key)

          Dim intStyleEdit As Integer = CInt(objRowLayCol("StyleEdit"))
          strDataSource = objRowLayCol("DataSource").ToString
          strValueMember = objRowLayCol("ValueMember").ToString
          strDisplayMember = objRowLayCol("DisplayMember").ToString


          ' A lookup table is loaded only when a data source is configured and value and display
          ' members differ; with equal members the raw values are shown. Under Option Compare
          ' Text, "Id" and "ID" count as equal here.
          If strDataSource.Length > 0 And strValueMember <> strDisplayMember Then

            ' For an XML source, path placeholders are resolved, and the schema is read before the
            ' data so the columns get their types. The first column becomes the primary key so the
            ' Rows.Find lookup in the item loop can match by value.
            If System.IO.Path.GetExtension(strDataSource).ToLower = ".xml" Then
              strDataSource = EvteVik.EvteVik.PathReplacePlaceholder(strDataSource)
              tblCombo = New DataTable("Item")
              tblCombo.ReadXmlSchema(strDataSource)
              tblCombo.ReadXml(strDataSource)
              tblCombo.PrimaryKey = {tblCombo.Columns(0)}
            Else
              If cnn.State = ConnectionState.Closed Then
                cnn.Open()
              End If
              tblCombo = New DataTable
              cmd = cnn.CreateCommand

              ' Only a source that begins with "Select " is run as SQL text; anything else, such
              ' as a bare table name, is sent as TableDirect.
              If strDataSource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                cmd.CommandType = CommandType.Text
              Else
                cmd.CommandType = CommandType.TableDirect
              End If

              cmd.CommandText = strDataSource
              clsDbPf.CommandFix(cmd)
              If objMyTask IsNot Nothing Then
                prgInfo.ProgressMax = intRowsAffected
              End If
              MyTask.DataTableLoad(objMyTask, cmd, tblCombo)

              If cnn.State = ConnectionState.Open Then
                cnn.Close()
              End If
            End If
          End If
        End If
      End If

      ' A fresh command is needed because every filter parameter below is attached to it before
      ' the distinct-value query text is set.
      cmd = cnn.CreateCommand
      Dim strColumn As String
      Dim strColumnAs As String
      strColumn = ugCol.Key
      strColumnAs = ugCol.Key


      Dim strWc As String
      Dim strWcSp As String

      strWc = Nothing
      strWcSp = Nothing

      Dim dicFilterSp As New SerializableDictionary(Of String, Object)
      Dim bolSeleSpOn As Boolean = False

      Dim lstWc As New List(Of String)
      Dim lstWcSp As New List(Of String)
      ' The column being listed is skipped, so its dropdown offers every value that passes the
      ' other filters, not just the ones its own filter already keeps.
      For Each objColFilter As ColumnFilter In Me.UltraGrid1.DisplayLayout.Bands(0).ColumnFilters
        Dim strLogOperator As String = GetColumnFilterLogicalOperatorStr(objColFilter)

        If objColFilter.Column.Key.ToLower <> strColumn.ToLower Then
          Dim lstFC As New List(Of String)
          Dim lstFCSp As New List(Of String)
          For Each objFC As Infragistics.Win.UltraWinGrid.FilterCondition In objColFilter.FilterConditions

            ' Having no initializer, this counter keeps its value across iterations and across
            ' columns, so the names run @R1, @R2, @R3 and stay unique as keys of dicFilterSp.
            Dim lngNo As Long
            lngNo += 1
            Dim strPhpName As String = String.Format("@R{0}", lngNo)
            ' The returned format takes the column key as {0} and the value or parameter name as
            ' {1}; each condition is formatted once with the parameter name and once with a
            ' literal.
            Dim strFormat As String = GetFilterConditionStr(objFC)
            lstFCSp.Add(String.Format(strFormat, objFC.Column.Key, strPhpName))
            Dim strValue As String
            dicFilterSp.Add(strPhpName, objFC.CompareValue)

            strValue = CStr(objFC.CompareValue)
            ' Literal forms: dates become #MM/dd/yyyy#, doubles get "." as the decimal separator,
            ' and strings are quoted with inner quotes doubled, e.g. O'Neil becomes 'O''Neil'.
            If TypeOf objFC.CompareValue Is DateTime Then
              strValue = "#" & CDate(objFC.CompareValue).ToString("MM\/dd\/yyyy") & "#"
            ElseIf TypeOf objFC.CompareValue Is Double Then
              strValue = strValue.Replace(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, ".")
            ElseIf TypeOf objFC.CompareValue Is String Then
              strValue = "'" & strValue.Replace("'", "''") & "'"
            End If

            lstFC.Add(String.Format(strFormat, objFC.Column.Key, strValue))
          Next
          If lstFC.Count > 0 Then
            ' Conditions of one column are joined by that filter's own logical operator and the
            ' columns are joined with AND, e.g. "(Material = @R1 OR Material = @R2) AND (Machine =
            ' @R3)".
            lstWc.Add("(" & Join(lstFC.ToArray, " " & strLogOperator & " ") & ")")
          End If
          If lstFCSp.Count > 0 Then
            lstWcSp.Add("(" & Join(lstFCSp.ToArray, " " & strLogOperator & " ") & ")")
          End If
        End If
      Next
      If lstWc.Count > 0 Then
        strWc = Join(lstWc.ToArray, " AND ")
      End If
      If lstWcSp.Count > 0 Then
        strWcSp = Join(lstWcSp.ToArray, " AND ")
        bolSeleSpOn = True
      Else
        bolSeleSpOn = False
      End If


      Dim lstWhere As New List(Of String)
      Dim lstWhereSp As New List(Of String)

      ' Each enabled stored filter set adds its SQL clause and copies its parameters onto the
      ' command. The parameter names of all sets end up in one collection.
      If _bolFilterOnD Then
        lstWhere.Add(String.Format("({0})", _strFilterRowD))
        lstWhereSp.Add(String.Format("({0})", _strFilterSqlD))
        For Each objKeyPairValue As KeyValuePair(Of String, Object) In _dicFilterParD
          Dim PrmD As Common.DbParameter = cmd.CreateParameter
          PrmD.ParameterName = objKeyPairValue.Key
          PrmD.Value = objKeyPairValue.Value
          cmd.Parameters.Add(PrmD)
        Next
      End If

      If _bolFilterOnE Then
        lstWhere.Add(String.Format("({0})", _strFilterRowE))
        lstWhereSp.Add(String.Format("({0})", _strFilterSqlE))
        For Each objKeyPairValue As KeyValuePair(Of String, Object) In _dicFilterParE
          Dim PrmD As Common.DbParameter = cmd.CreateParameter
          PrmD.ParameterName = objKeyPairValue.Key
          PrmD.Value = objKeyPairValue.Value
          cmd.Parameters.Add(PrmD)
        Next
      End If

      If _bolFilterOnF Then
        lstWhere.Add(String.Format("({0})", _strFilterRowF))
        lstWhereSp.Add(String.Format("({0})", _strFilterSqlF))
        For Each objKeyPairValue As KeyValuePair(Of String, Object) In _dicFilterParF
          Dim PrmD As Common.DbParameter = cmd.CreateParameter
          PrmD.ParameterName = objKeyPairValue.Key
          PrmD.Value = objKeyPairValue.Value
          cmd.Parameters.Add(PrmD)
        Next
      End If

      If _bolFilterOnC Then
        lstWhere.Add(String.Format("({0})", _strFilterRowC))
        lstWhereSp.Add(String.Format("({0})", _strFilterSqlC))
        For Each objKeyPairValue As KeyValuePair(Of String, Object) In _dicFilterParC
          Dim PrmD As Common.DbParameter = cmd.CreateParameter
          PrmD.ParameterName = objKeyPairValue.Key
          PrmD.Value = objKeyPairValue.Value
          cmd.Parameters.Add(PrmD)
        Next
      End If

      If bolSeleSpOn Then
        lstWhere.Add(String.Format("({0})", strWc))
        lstWhereSp.Add(String.Format("({0})", strWcSp))
        For Each objKeyPairValue As KeyValuePair(Of String, Object) In dicFilterSp
          Dim PrmD As Common.DbParameter = cmd.CreateParameter
          PrmD.ParameterName = objKeyPairValue.Key
          PrmD.Value = objKeyPairValue.Value
          cmd.Parameters.Add(PrmD)
        Next
      End If

      ' NULLs are excluded from the query. Dropdown-style columns get a blank entry added further
      ' down.
      lstWhere.Add(String.Format("NOT({0} IS NULL)", strColumn))
      lstWhereSp.Add(String.Format("NOT({0} IS NULL)", strColumn))

      ' Columns longer than 255 characters are listed by their first 255 characters. The alias
      ' keeps the result column named after the key, so the row lookups further down still find
      ' it.
      If ugCol.MaxLength <= 255 Then
        strSql = String.Format("SELECT DISTINCT {0} FROM NCDATA WHERE {1} ORDER BY {0}",
                               strColumn, Join(lstWhereSp.ToArray, " AND "))
      Else
        strSql = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NCDATA WHERE {1} ORDER BY SUBSTRING({0}, 1, 255)",
                               strColumn, Join(lstWhereSp.ToArray, " AND "))

      End If

      If cnn.State = ConnectionState.Closed Then
        cnn.Open()
      End If

      cmd.CommandText = strSql

      clsDbPf.CommandFix(cmd)
      If objMyTask IsNot Nothing Then
        prgInfo.ProgressValue = 0
        ' Progress starts from zero again for the distinct-value load.
        prgInfo.ProgressMax = intRowsAffected
      End If


      tbl = New DataTable
      MyTask.DataTableLoad(objMyTask, cmd, tbl)

      If cnn.State = ConnectionState.Open Then
        cnn.Close()
      End If

      bolIsDataSourceCombo = True


      If bolIsDataSourceCombo = True And
        (ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then
        ' DropdownList / Combobox / Autocomplete

        Dim intCount As Integer = tbl.Select(String.Format("{0} IS NULL", strColumn)).Count

        ' A blank row is added only when the result has no null value yet. AllowDBNull is relaxed
        ' first because NewRow leaves every field DBNull, which would be rejected otherwise.
        If intCount = 0 Then
          For Each objColumn As DataColumn In tbl.Columns
            If objColumn.AllowDBNull = False Then
              objColumn.AllowDBNull = bolIsDataSourceCombo
            End If
          Next
          ' The blank row goes to the end for a descending ORDER BY and to the top otherwise.
          If BrariTro.clsDbPf.IsSqlOrderByDesc(strSql) Then
            tbl.Rows.Add(tbl.NewRow)
          Else
            tbl.Rows.InsertAt(tbl.NewRow, 0)
          End If
        End If

      End If

      Dim inti As Integer = 0

      If objMyTask IsNot Nothing Then
        ' While the items are added, the timer calls FillProgress every Periode, starting after
        ' DueTime, to push the current progress record.
        timer = New Threading.Timer(New Threading.TimerCallback(Sub() objMyTask.FillProgress(prgInfo)), Nothing, objMyTask.DueTime, objMyTask.Periode)
      End If

      For Each objRow As DataRow In tbl.Rows
        ' Without a lookup table, each value is its own display text. With one, the display member
        ' of the row whose key equals the value is shown, and values missing from the lookup fall
        ' back to their own text.
        If tblCombo Is Nothing Then
          ugValueList.ValueListItems.Add(objRow(strColumn))
        Else
          Dim objRowCombo As DataRow = tblCombo.Rows.Find(objRow(strColumn))
          If objRowCombo Is Nothing Then
            ugValueList.ValueListItems.Add(objRow(strColumn), objRow(strColumn).ToString)
          Else
            ugValueList.ValueListItems.Add(objRow(strColumn), objRowCombo(strDisplayMember).ToString)
          End If
        End If

        inti = inti + 1
        If objMyTask IsNot Nothing Then
          prgInfo.ProgressValue = inti
          If objMyTask IsNot Nothing Then
            ' The cancellation throw leaves the loop through the Catch block, so a cancelled load
            ' shows a message box and returns False.
            If objMyTask.Po.CancellationToken.IsCancellationRequested Then
              objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
            End If
          End If
        End If
      Next

      If objMyTask IsNot Nothing Then
        timer.Dispose()
        ' The final report sets value and maximum to the row count, so the progress display ends
        ' at 100 percent.
        prgInfo.ProgressValue = tbl.Rows.Count
        prgInfo.ProgressMax = prgInfo.ProgressValue
        objMyTask.Prog.Report(prgInfo)
      End If
      Return True

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      ' Runs on every path, so the timer stops and the connection is released even after an error
      ' or a cancellation.
      If timer IsNot Nothing Then timer.Dispose()
      If cnn IsNot Nothing Then cnn.Dispose()
    End Try
  End Function
  ''' <summary>
  ''' Stores the active row's filename under "&lt;form name&gt;.ActiveFilename" before DataLoad
  ''' reloads the rows. The wait cursor is reset in Finally even when the load fails.
  ''' </summary>
  Public Sub DataRowsRefresh() Implements IFrmData.DataRowsRefresh
    Try
      Me.UseWaitCursor = True
      clsGlobal.StU(Me.Name & ".ActiveFilename", Nothing) = FilenameGet()
      DataLoad()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.UseWaitCursor = False
    End Try
  End Sub
  ''' <summary>
  ''' Returns "" when there is no active row or the active row is not a data row, such as a group-by
  ''' row.
  ''' </summary>
  Public Function FilenameGet() As String Implements IFrmData.FilenameGet
    Dim objRow As UltraGridRow = UltraGrid1.ActiveRow
    If objRow Is Nothing Then
      Return ""
    End If
    If objRow.IsDataRow = False Then
      Return ""
    End If
    Return CStr(objRow.Cells("Filename").Value)
  End Function
  ''' <summary>
  ''' Returns -1 in the same cases in which FilenameGet returns "", otherwise the row's index in the
  ''' bound list.
  ''' </summary>
  Public Function IndexGet() As Integer
    Dim objRow As UltraGridRow = UltraGrid1.ActiveRow
    If objRow Is Nothing Then
      Return -1
    End If
    If objRow.IsDataRow = False Then
      Return -1
    End If
    Return objRow.ListIndex
  End Function
  ''' <summary>
  ''' When the filename is empty or missing from NCDATA, the first visible row is activated and
  ''' False is returned. An empty grid still triggers DataRefresh.
  ''' </summary>
  Public Function FilenameSet(ByVal strFilename As String) As Boolean Implements IFrmData.FilenameSet
    Me.UltraGrid1.Refresh()
    If strFilename.Length = 0 Then
      If UltraGrid1.Rows.Count > 0 Then
        If FirstVisibleRowActivate(UltraGrid1) Then DataRefresh()
      Else
        DataRefresh()
      End If
      Return False
    End If
    Dim dt As DataTable = _objDs.Tables("NCDATA")
    ' The lookup relies on NCDATA being keyed by filename, and the DataTable row index is used as
    ' the grid row index.
    Dim objRow As DataRow = dt.Rows.Find(strFilename)
    If objRow Is Nothing Then
      If UltraGrid1.Rows.Count > 0 Then
        If FirstVisibleRowActivate(UltraGrid1) Then DataRefresh()
      Else
        DataRefresh()
      End If
      Return False
    End If
    If RowIndexActivate(UltraGrid1, dt.Rows.IndexOf(objRow)) Then DataRefresh()
    Return True
  End Function
  ''' <summary>
  ''' Wraps DataRowRefresh for the active data row and reports errors in a message box instead of
  ''' passing them on.
  ''' </summary>
  Private Sub DataRowRefresh2()
    Try
      Dim objRow As UltraGridRow = UltraGrid1.ActiveRow
      If objRow Is Nothing Then
        Exit Sub
      End If
      If objRow.IsDataRow = False Then
        Exit Sub
      End If
      Dim strFilename As String = CStr(objRow.Cells("Filename").Value)
      DataRowRefresh(strFilename)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Re-reads one NCDATA row by filename and merges it into the cached table. If the query returns
  ''' several rows, the last one read wins, and if it returns none the cached row is left as it is.
  ''' </summary>
  Private Sub DataRowRefresh(ByVal strFilename As String) Implements IFrmData.DataRowRefresh
    Dim dbPf As Common.DbProviderFactory = _pf
    Dim cnn As Common.DbConnection = dbPf.CreateConnection
    cnn.ConnectionString = _cnnStr
    Dim cmd As Common.DbCommand = cnn.CreateCommand
    ' The column list comes from the DataSet, so the values come back in the table's column order,
    ' as the ItemArray assignments below need.
    cmd.CommandText = "SELECT " & _objDs.GetStrDataColumns("NCDATA", "") & " FROM NCDATA" &
                           " WHERE FILENAME=@FILENAME"
    cmd.Parameters.Add(clsDbPf.CreateParameter(dbPf, "@FILENAME", DbType.String, 225, strFilename))
    Dim objValues() As Object = Nothing

    Dim reader As Data.Common.DbDataReader = Nothing
    Try
      If cnn.State = ConnectionState.Closed Then cnn.Open()
      clsDbPf.CommandFix(cmd)
      reader = cmd.ExecuteReader
      Do While reader.Read
        ReDim objValues(reader.FieldCount - 1)
        reader.GetValues(objValues)
      Loop
    Finally
      If reader IsNot Nothing Then reader.Close()
      If cnn.State = ConnectionState.Open Then cnn.Close()
    End Try

    If objValues Is Nothing Then
      Exit Sub
    End If
    Dim rowNew As DataRow = _objDs.Tables("NCDATA").NewRow
    rowNew.ItemArray = objValues

    Dim rowOld As DataRow = _objDs.Tables("NCDATA").Rows.Find(strFilename)
    ' A row not yet cached is loaded with AcceptChanges set to True, so it is added unchanged. An
    ' existing row is overwritten only when a value differs, then accepted so it is not seen as a
    ' pending edit.
    If rowOld Is Nothing Then
      _objDs.Tables("NCDATA").BeginLoadData()
      _objDs.Tables("NCDATA").LoadDataRow(objValues, True)
      _objDs.Tables("NCDATA").EndLoadData()
    Else
      If DataRowComparer.Default.Equals(rowOld, rowNew) = False Then
        rowOld.ItemArray = objValues
        rowOld.AcceptChanges()
      End If
    End If
  End Sub
  ''' <summary>
  ''' Stamps the active row with the current user and time in the database, then mirrors both values
  ''' into the cached row. Nothing happens for a read-only database or when the active row is not a
  ''' data row.
  ''' </summary>
  Private Sub DataRowLastEditRowAndPrgUpdate()
    Try
      If clsGlobal.IsDbReadOnly Then
        Exit Sub
      End If
      Dim objRow As UltraGridRow = UltraGrid1.ActiveRow
      If objRow Is Nothing Then
        Exit Sub
      End If
      If objRow.IsDataRow = False Then
        Exit Sub
      End If
      Dim dr As DataRow = CType(objRow.ListObject, DataRowView).Row
      Dim strFilename As String = CStr(dr("Filename"))
      Dim strProgrammer As String = EvteVik.EvteVik.Username
      Dim datLastEditDate As DateTime = clsNst.GetDateTime(Now)

      Dim cnn As System.Data.Common.DbConnection = _pf.CreateConnection
      cnn.ConnectionString = _cnnStr

      Try
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim cmd As Common.DbCommand = cnn.CreateCommand
        cmd.CommandText = "UPDATE NCDATA" &
            " SET" &
            " PROGRAMMER=@PROGRAMMER, LastEditDate=@LastEditDate" &
            " WHERE FILENAME=@FILENAME"
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@PROGRAMMER", DbType.String, 50, strProgrammer))
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@LASTEDITDATE", DbType.DateTime, datLastEditDate))
        cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, strFilename))
        clsDbPf.CommandFix(cmd)
        Dim intRowsAffected As Long = cmd.ExecuteNonQuery
      Finally
        If cnn.State = ConnectionState.Open Then cnn.Close()
      End Try

      ' The cached row is updated only after the UPDATE ran without an exception; AcceptChanges
      ' keeps the change from showing up as an unsaved edit.
      dr("Programmer") = strProgrammer
      dr("LastEditDate") = datLastEditDate
      dr.AcceptChanges()
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True when at least one NCDATA row has this filename. Database errors are not caught
  ''' and go to the caller, though the connection is still closed.
  ''' </summary>
  Friend Function DataRowExists(ByVal strFilename As String) As Boolean
    Dim cnn As Common.DbConnection = _dbDc.Pf.CreateConnection
    cnn.ConnectionString = _dbDc.CnnStr
    Dim intCount As Integer
    Try
      If cnn.State = ConnectionState.Closed Then cnn.Open()
      Dim cmd As Common.DbCommand = _dbDc.Pf.CreateCommand
      cmd.Connection = cnn
      cmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
      cmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, strFilename))
      clsDbPf.CommandFix(cmd)
      intCount = CInt(cmd.ExecuteScalar)
    Finally
      If cnn.State = ConnectionState.Open Then cnn.Close()
    End Try
    If intCount = 0 Then
      Return False
    Else
      Return True
    End If
  End Function
#End Region ' Private Methodes

End Class
