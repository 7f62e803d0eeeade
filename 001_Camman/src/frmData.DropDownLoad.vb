' Fills the value lists behind dropdown-style grid columns and builds the column list and ORDER BY
' fragments for queries on NcData, driven by the grid layout and by the LayCol table in
' clsGlobal.DsLayCols. DataLoadUgDropDown binds each dropdown column to the UltraDropDown stored
' under its key in _colUDropDown. DataLoadActionUgDropDownCell later fills that dropdown's
' DataTable in _objDsDropDown on demand, reporting progress through a MyTask entry. The list comes
' from a fixed query, a built-in type table, an XML file or a source named in LayCol. The table in
' _objDsDropDown and the dropdown in _colUDropDown must both exist under the column key before a
' load. Option Compare Text makes the = and Select Case string comparisons in this file
' case-insensitive, but not the List.IndexOf lookup in GetSqlCols.
Option Compare Text

Imports System.Data.Common
Imports Infragistics.Win.UltraWinGrid
Imports MelneNor
Imports SolmeFen
Imports JalleLia
Imports BrariTro
Imports PluginIface

Partial Public Class frmData
    Inherits Form
    Implements IFrmData

    ''' <summary>
    ''' Die Liste wird für ein spez. Col bei Bedarf geladen.
    ''' </summary>
    ''' <param name="objMyTask"></param>
    ''' <param name="ugCol"></param>
    ''' <returns></returns>
    Public Function DataLoadActionUgDropDownCell(ByVal objMyTask As MyTask, ByVal ugCol As UltraGridColumn) As Boolean
        Try
            ' The id of the running task is the key under which objMyTask holds this load's
            ' progress arguments, so the caller must run this method inside a task registered in
            ' objMyTask.
            Dim intTaskID As Integer = System.Threading.Tasks.Task.CurrentId
            Dim f As Boolean = False
            Dim pro As SolmeFen.LorvotroProgressChangedEventArgs = Nothing

            ' Progress is only reported when a task object is passed; with Nothing, pro stays
            ' Nothing and every later progress update is skipped.
            If objMyTask IsNot Nothing Then
                pro = objMyTask.Item(intTaskID)
                pro.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                pro.ProgressText = String.Concat("DataLoadDropDown: ", ugCol.Header.Caption)
                pro.ProgressValue = 0
            End If

            ' Only columns that have a LayCol row and one of the three dropdown styles are loaded;
            ' any other column returns False with its list untouched, because f keeps its initial
            ' value.
            If clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) AndAlso (ugCol.Style = ColumnStyle.DropDown Or ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then
                ' The data type defaults to All. Only the five electrode-related keys read it from
                ' the active row. The special electrode branches below require Elc, and with any
                ' other type those keys fall through to the generic LayCol branch.
                Dim intDataType As enumCamDataType = enumCamDataType.All

                Select Case ugCol.Key.ToLower
                    Case "partnumber", "elecreffilename", "elecfamily", "elecprioritypart", "elecpriority"
                        Dim AktRow As UltraGridRow = ugCol.Layout.ActiveRow
                        If AktRow IsNot Nothing AndAlso AktRow.IsDataRow AndAlso Not IsDBNull(AktRow.Cells("DataType").Value) Then
                            intDataType = CType(AktRow.Cells("DataType").Value, enumCamDataType)
                        End If
                End Select

                ' The connection is only configured here; it is opened later, and only when a
                ' branch has built a command.
                Dim cnn As DbConnection = _pf.CreateConnection
                cnn.ConnectionString = _cnnStr

                Dim strSQL As String = ""
                Dim cmd As DbCommand = Nothing

                Dim ddsCol As UltraDropDown = CType(_colUDropDown(ugCol.Key), UltraDropDown)
                ' The matching EndUpdate is in the Finally below, so the dropdown leaves update
                ' mode even when the load throws.
                ddsCol.BeginUpdate()
                Try

                    ' nicht mehrere Grids auf einem dds
                    Dim dt As DataTable = _objDsDropDown.Tables(ugCol.Key)
                    ' Clearing first means each call replaces the list instead of appending to the
                    ' rows of an earlier load.
                    dt.Clear()
                    Dim dtItem = MyData.DtExtendedPropertiesItem(dt, "ERROR")

                    Dim strDataSource As String = ""
                    Dim ValueMember As String = ""
                    Dim ordinarySource As Boolean = False

                    ' Machines come from their own table as distinct non-null values.
                    ' ordinarySource is False, so no blank entry is added for this list.
                    If ugCol.Key.ToLower = "machine" Then
                        ValueMember = ugCol.Key
                        Dim DisplayMember As String = ugCol.Key
                        ordinarySource = False
                        strSQL = String.Format("SELECT DISTINCT {0} FROM MACHINE WHERE NOT({0} IS NULL) ORDER BY {0}", ValueMember)

                        cmd = cnn.CreateCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = strSQL
                        cmd.Connection = cnn

                    ElseIf ugCol.Key.ToLower = "datatype" Then
                        ' The type list needs no database access: the table from clsCamman is
                        ' merged in, and progress is set to complete in one step because nothing
                        ' is loaded row by row.
                        cmd = Nothing
                        dt.Merge(clsCamman.GetDtCamDataType(ugCol.Key))
                        dt.AcceptChanges()
                        ValueMember = ugCol.Key
                        Dim DisplayMember As String = String.Concat(ugCol.Key, "_Desc")
                        ordinarySource = False
                        'set die Anzahl der Work Steps
                        If pro IsNot Nothing Then
                            pro.ProgressMax = dt.Rows.Count
                            pro.ProgressValue = pro.ProgressMax
                        End If

                    ElseIf ugCol.Key.ToLower = "partnumber" And intDataType = enumCamDataType.Elc Then
                        ValueMember = ugCol.Key
                        Dim DisplayMember As String = ugCol.Key
                        ordinarySource = False
                        strSQL = "SELECT DISTINCT PartNumber FROM NcData WHERE DataType = @DataType AND NOT(PartNumber IS NULL) ORDER BY PartNumber"

                        cmd = cnn.CreateCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = strSQL
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16, enumCamDataType.Elc))

                    ElseIf ugCol.Key.ToLower = "elecreffilename" And intDataType = enumCamDataType.Elc Then
                        ValueMember = ugCol.Key
                        Dim DisplayMember As String = ugCol.Key
                        ordinarySource = True

                        cmd = cnn.CreateCommand()
                        cmd.CommandType = CommandType.Text

                        ' dt stays the table of _objDsDropDown, so the load and the blank row below go
                        ' into the bound list.
                        dt = _objDsDropDown.Tables(ugCol.Key)
                        ' Without an active row, all electrode files are offered. With one, the
                        ' list is narrowed to the PartNumber of that row, so the choices depend on
                        ' which grid row is active when the dropdown loads.
                        Dim AktRow As UltraGridRow = ugCol.Layout.ActiveRow
                        If AktRow Is Nothing Then
                            ' Offers the file names of electrode records that have no
                            ' ElecRefFilename themselves. The alias gives the result column the
                            ' name of the dropdown table's column, so the load fills that column.
                            strSQL = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData WHERE ElecRefFilename IS NULL AND DataType = @DataType ORDER BY FileName ASC"
                            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
                        Else
                            strSQL = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData WHERE ElecRefFilename IS NULL AND DataType = @DataType AND PartNumber = @PartNumber ORDER BY FileName ASC"
                            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
                            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_pf, "@PartNumber", DbType.String, 50, AktRow.Cells("PartNumber").Value.ToString))
                        End If
                        cmd.CommandText = strSQL

                    ElseIf ugCol.Key.ToLower = "elecfamily" And intDataType = enumCamDataType.Elc Then
                        ValueMember = ugCol.Key
                        Dim DisplayMember As String = ugCol.Key
                        ordinarySource = True

                        cmd = cnn.CreateCommand()
                        cmd.CommandType = CommandType.Text

                        dt = _objDsDropDown.Tables(ugCol.Key)
                        ' Same pattern as the reference file list: the active row, if there is
                        ' one, limits the families to its PartNumber.
                        Dim AktRow As UltraGridRow = ugCol.Layout.ActiveRow
                        If AktRow Is Nothing Then
                            strSQL = "SELECT DISTINCT ElecFamily FROM NcData WHERE NOT(ElecFamily IS NULL) AND DataType = @DataType ORDER BY ElecFamily ASC"
                            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
                        Else
                            strSQL = "SELECT DISTINCT ElecFamily FROM NcData WHERE NOT(ElecFamily IS NULL) AND DataType = @DataType AND PartNumber = @PartNumber ORDER BY ElecFamily ASC"
                            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_pf, "@DataType", DbType.Int16, CInt(enumCamDataType.Elc)))
                            cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_pf, "@PartNumber", DbType.String, 50, AktRow.Cells("PartNumber").Value.ToString))
                        End If
                        cmd.CommandText = strSQL

                    ElseIf ugCol.Key.ToLower = "nestmode" Then
                        ValueMember = ugCol.Key
                        Dim DisplayMember As String = ugCol.Key
                        ordinarySource = True
                        ' Nest modes come from their own table; ordinarySource is True here, so a
                        ' blank entry may be added below.
                        strSQL = String.Format("SELECT DISTINCT {0} FROM NESTMODE WHERE NOT({0} IS NULL) ORDER BY {0}", ValueMember)

                        cmd = cnn.CreateCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = strSQL
                        cmd.Connection = cnn

                    ElseIf clsGlobal.DsLayCols.Tables("LayCol").Rows.Contains(ugCol.Key) Then
                        ' The LayCol row supplies the source. An empty DataSource means distinct
                        ' values of the column itself from NcData, a path ending in .xml means a
                        ' file, and anything else is SQL text or a table name.
                        Dim row As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(ugCol.Key)

                        Dim intStyleEdit As Integer = CInt(row.Item("StyleEdit"))
                        strDataSource = row.Item("DataSource").ToString
                        ValueMember = row.Item("ValueMember").ToString
                        Dim DisplayMember As String = row.Item("DisplayMember").ToString
                        ordinarySource = True

                        If strDataSource.Length = 0 Then
                            ValueMember = ugCol.Key
                            DisplayMember = ugCol.Key
                            ' Long text columns are cut to their first 255 characters and aliased
                            ' back to the column name, so a column with MaxLength 4000 lists
                            ' values of at most 255 characters under its own key.
                            If ugCol.MaxLength <= 255 Then
                                strSQL = String.Format("SELECT DISTINCT {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", ValueMember)
                            Else
                                strSQL = String.Format("SELECT DISTINCT SUBSTRING({0}, 1, 255) as {0} FROM NcData WHERE NOT({0} IS NULL) ORDER BY SUBSTRING({0}, 1, 255)", ValueMember)
                            End If

                            cmd = cnn.CreateCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = strSQL

                        ElseIf System.IO.Path.GetExtension(strDataSource).ToLower = ".xml" Then
                            cmd = Nothing

                            ' Placeholders in the configured path are resolved first; the schema
                            ' is then read before the data, so the XML columns get their declared
                            ' types.
                            strDataSource = EvteVik.EvteVik.PathReplacePlaceholder(strDataSource)
                            Dim dta As New DataTable("Item")
                            dta.ReadXmlSchema(strDataSource) 'liest das Schema der XML-Datei
                            dta.ReadXml(strDataSource) 'lädt Daten aus der XML-Datei
                            ' Dropping the key from the file's schema and allowing null in the
                            ' first column means the merged rows carry no uniqueness or not-null
                            ' rule from the XML into dt.
                            dta.PrimaryKey = Nothing
                            dta.Columns(0).AllowDBNull = True
                            dta.AcceptChanges()
                            dt.Merge(dta)
                            dt.AcceptChanges()
                            'set die Anzahl der Work Steps
                            If pro IsNot Nothing Then
                                pro.ProgressMax = dt.Rows.Count
                                pro.ProgressValue = pro.ProgressMax
                            End If
                        Else
                            cmd = cnn.CreateCommand()
                            ' Only a source that begins with "Select " (any case) at position 0
                            ' runs as SQL text. For example "select Name from Tools" runs as a
                            ' query, while "Tools" is passed as a table name through TableDirect.
                            If strDataSource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
                                cmd.CommandType = CommandType.Text
                            Else
                                cmd.CommandType = CommandType.TableDirect
                            End If
                            cmd.CommandText = strDataSource
                        End If

                    End If

                    If cmd IsNot Nothing Then
                        ' The new connection is opened only now, and the Finally below closes it
                        ' whether the load succeeds or throws.
                        If cnn.State = System.Data.ConnectionState.Closed Then cnn.Open()
                        cmd.Connection = cnn

                        BrariTro.clsDbPf.CommandFix(cmd)

                        Try
                            ' f receives the result of DataTableLoad and becomes the return value
                            ' of the method.
                            f = MyTask.DataTableLoad(objMyTask, cmd, dt)
                        Finally
                            If cnn.State = System.Data.ConnectionState.Open Then cnn.Close()
                        End Try

                    Else
                        'cmd kann Nothing sein
                        f = True
                    End If

                    ' A blank choice is added only for ordinary sources whose style restricts
                    ' input to the list. It lets the user pick an empty value, and it is skipped
                    ' when a row with a null ValueMember already exists, so repeated loads add it
                    ' at most once.
                    If ordinarySource And (ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then
                        If dt.Select(String.Format("{0} IS NULL", ValueMember)).Count = 0 Then
                            ' A new row has all columns null, so any column that rejects nulls is
                            ' relaxed first; otherwise adding the blank row would throw.
                            For Each col As DataColumn In dt.Columns
                                If col.AllowDBNull = False Then col.AllowDBNull = ordinarySource
                            Next
                            ' The blank row follows the list's sort direction. With ascending
                            ' values A, B, C it is inserted at index 0; if the query sorts with
                            ' DESC it is appended after the last row.
                            Dim TrackSQLOBD As Boolean = BrariTro.clsDbPf.IsSqlOrderByDesc(strSQL)
                            If TrackSQLOBD Then
                                dt.Rows.Add(dt.NewRow)
                            Else
                                dt.Rows.InsertAt(dt.NewRow, 0)
                            End If
                        End If
                    End If

                Finally
                    ddsCol.EndUpdate()
                End Try
            End If

            Return f
        Catch ex As Exception
            ' Any failure is shown with its full text and reported as False, so callers see a
            ' failed load without handling an exception.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

#Region "Generate Select"
    ''' <summary>
    ''' Builds the ORDER BY list from the columns sorted in the main grid, in sort order, adapting
    ''' each term to the database type. Example: PartNumber ascending, then FileName descending, on
    ''' SqlClient gives "PartNumber ASC, FileName DESC". On Oracle the same sort gives "PartNumber
    ''' ASC NULLS FIRST, FileName DESC NULLS LAST".
    ''' </summary>
    Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String
        Dim ColOrderBy As New List(Of String)

        For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns 'use this method to get an array sorted according to the SortIndicators
            Dim IsSortAlphaNumeric As Boolean = False
            Dim maxLenCell As Boolean = False
            ' Alphanumeric sorting and the 255-character limit are only checked for string
            ' columns; other types sort on the plain column.
            If col.DataType Is GetType(String) Then
                IsSortAlphaNumeric = ColsIsSortAlphaNumeric(col.Key)
                If col.MaxLength > 255 Then maxLenCell = True
            End If

            If col.SortIndicator = SortIndicator.Ascending Then
                ' Long string columns sort on their first 255 characters, matching the truncated
                ' values that the dropdown query above selects.
                If maxLenCell Then
                    ColOrderBy.Add(String.Format("SUBSTRING({0}, 1, 255) {1}", col.Key, "ASC"))
                Else
                    ' For columns flagged SortAlphaNumeric in LayCol, two sort keys are emitted:
                    ' first a numeric key that ranks values readable as numbers before text
                    ' values, then the raw column as a tie-breaker. Each supported database gets
                    ' its own expression for this.
                    If IsSortAlphaNumeric Then
                        If intPfType = EnumPfType.Access Then
                            'Teile mit Zahlen kommen vor denen mit Text
                            ColOrderBy.Add(String.Format("IIf((IsNumeric([{0}]) And Not([{0}] Like '%[de.,]%')), Val([{0}]), IIf(([{0}] Is Null), 0, 1.79E+308)) {1}, [{0}] {1}", col.Key, "ASC"))
                        ElseIf intPfType = EnumPfType.Oracle Or intPfType = EnumPfType.OracleManaged Then
                            ColOrderBy.Add(String.Format("TO_NUMBER(DECODE(TRIM(TRANSLATE(replace(NVL({0},''),'.',','),'+-.0123456789',' ')), NULL, replace(NVL({0},''),'.',',') ,TO_CHAR(1E+125))) {1}, {0} {1}", col.Key, "ASC NULLS FIRST"))
                        ElseIf intPfType = EnumPfType.SqlClient Then
                            ColOrderBy.Add(String.Format("CASE ISNUMERIC(REPLACE(ISNULL({0},''),',','.')) WHEN 1 THEN CAST(REPLACE(ISNULL({0},''),',','.') AS float) ELSE 1.79E+308  END {1}, {0} {1}", col.Key, "ASC"))
                        End If
                    Else
                        If intPfType = EnumPfType.Oracle Or intPfType = EnumPfType.OracleManaged Then
                            ColOrderBy.Add(String.Format("{0} {1}", col.Key, "ASC NULLS FIRST"))
                        Else
                            ColOrderBy.Add(String.Format("{0} {1}", col.Key, "ASC"))
                        End If
                    End If
                End If
            ElseIf col.SortIndicator = SortIndicator.Descending Then
                If maxLenCell Then
                    ColOrderBy.Add(String.Format("SUBSTRING({0}, 1, 255) {1}", col.Key, "DESC"))
                Else
                    If IsSortAlphaNumeric Then
                        If intPfType = EnumPfType.Access Then
                            'Teile mit Zahlen kommen vor denen mit Text
                            ColOrderBy.Add(String.Format("IIf((IsNumeric([{0}]) AND NOT([{0}] like '%[de.,]%')), Val([{0}]), IIf(([{0}] Is Null), 0, 1.79E+308)) {1}, [{0}] {1}", col.Key, "DESC"))
                        ElseIf intPfType = EnumPfType.Oracle Or intPfType = EnumPfType.OracleManaged Then
                            ColOrderBy.Add(String.Format("TO_NUMBER(DECODE(TRIM(TRANSLATE(replace(NVL({0},''),'.',','),'+-.0123456789',' ')), NULL, replace(NVL({0},''),'.',',') ,TO_CHAR(1E+125))) {1}, {0} {1}", col.Key, "DESC NULLS LAST"))
                        ElseIf intPfType = EnumPfType.SqlClient Then
                            ColOrderBy.Add(String.Format("CASE ISNUMERIC(REPLACE(ISNULL({0},''),',','.')) WHEN 1 THEN CAST(REPLACE(ISNULL({0},''),',','.') AS float) ELSE 1.79E+308  END {1}, {0} {1}", col.Key, "DESC"))
                        End If
                    Else
                        If intPfType = EnumPfType.Oracle Or intPfType = EnumPfType.OracleManaged Then
                            ColOrderBy.Add(String.Format("{0} {1}", col.Key, "DESC NULLS LAST"))
                        Else
                            ColOrderBy.Add(String.Format("{0} {1}", col.Key, "DESC"))
                        End If
                    End If
                End If
            End If
        Next
        ' An empty string means the grid has no sort indicator, so callers must not append an
        ' ORDER BY clause in that case.
        If ColOrderBy.Count = 0 Then
            Return "" 'Kein Sortindikator
        Else
            Return Join(ColOrderBy.ToArray, ", ")
        End If
    End Function

    ''' <summary>
    ''' Builds the select list for NcData from the columns of the NCDATA table in _objDs. A column
    ''' is taken if it is one of five fixed key columns, visible in the main or detail grid,
    ''' required for the given data type, bound to the memo box, or the data member of a plugin
    ''' control.
    ''' </summary>
    Private Function GetSqlCols(ByVal intDataType As enumCamDataType) As String
        Dim ColSelectList As New List(Of String)
        Dim PluginCtlsDataMember As New List(Of String)
        If _pluginCtlServices IsNot Nothing Then
            PluginCtlsDataMember = _pluginCtlServices.PluginCtlsDataMembers
        End If
        ' Each column is added at most once, because the first matching test ends the checks for
        ' it.
        For Each col As DataColumn In _objDs.Tables("NCDATA").Columns
            Dim ColName As String = col.ColumnName.ToLower

            If ColName = "datatype" OrElse ColName = "filename" OrElse ColName = "machine" OrElse ColName = "machineset" OrElse ColName = "programnumber" Then
                ColSelectList.Add(col.ColumnName)
            ElseIf ColsIsVisibleTable(col.ColumnName) Then
                ColSelectList.Add(col.ColumnName)
            ElseIf ColsIsVisibleDetail(col.ColumnName) Then
                ColSelectList.Add(col.ColumnName)
            ElseIf ColsIsRequired(col.ColumnName, intDataType) Then
                ColSelectList.Add(col.ColumnName)
            ElseIf _TbMemo IsNot Nothing AndAlso col.ColumnName.ToLower = _TbMemo.DataMember.ToLower Then
                'Der Memo-Text muss auch rein
                ColSelectList.Add(col.ColumnName)
            ElseIf PluginCtlsDataMember.IndexOf(col.ColumnName.ToLower) > -1 Then
                ColSelectList.Add(col.ColumnName)
            End If
        Next

        ' If no column qualifies, * selects all columns, so the generated SELECT never has an
        ' empty column list.
        If ColSelectList.Count = 0 Then
            Return "*"
        Else
            Return Join(ColSelectList.ToArray, ", ")
        End If
    End Function


#End Region

#Region "Techn"
    ''' <summary>
    ''' Sichtbare Columns im Grid
    ''' </summary>
    ''' <param name="strColumnName"></param>
    ''' <returns></returns>
    Private Function ColsIsVisibleTable(ByVal strColumnName As String) As Boolean
        ' A column counts as visible only if it exists in the first band of the main grid and is
        ' not hidden.
        Dim Band As UltraGridBand = UltraGrid1.DisplayLayout.Bands(0)
        If Band.Columns.Exists(strColumnName) AndAlso Not Band.Columns(strColumnName).Hidden Then
            Return True
        Else
            Band = Nothing
            Return False
        End If
    End Function
    Private Function ColsIsVisibleDetail(ByVal strColumnName As String) As Boolean
        ' Without a detail control no column counts as visible in the detail grid.
        If _CtlData IsNot Nothing Then
            Dim Band As UltraGridBand = _CtlData.UltraGrid1.DisplayLayout.Bands(0)
            If Band.Columns.Exists(strColumnName) AndAlso Not Band.Columns(strColumnName).Hidden Then
                Return True
            Else
                Band = Nothing
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Reads the Required flag column of the LayCol row that belongs to the data type, whose name
    ''' is "Required" followed by the enum name, for example RequiredElc. For All, the column counts
    ''' as required if any of the six type flags is set; a column without a LayCol row is never
    ''' required.
    ''' </summary>
    Private Function ColsIsRequired(ByVal strColumnName As String, ByVal intDataType As enumCamDataType) As Boolean
        Dim rowLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColumnName)
        If rowLayCol IsNot Nothing Then
            If intDataType = enumCamDataType.All Then
                Return _
                CBool(rowLayCol("Required" & enumCamDataType.Prt.ToString)) Or
                CBool(rowLayCol("Required" & enumCamDataType.Elc.ToString)) Or
                CBool(rowLayCol("Required" & enumCamDataType.Asm.ToString)) Or
                CBool(rowLayCol("Required" & enumCamDataType.Ord.ToString)) Or
                CBool(rowLayCol("Required" & enumCamDataType.Prg.ToString)) Or
                CBool(rowLayCol("Required" & enumCamDataType.Sht.ToString))
            Else
                Return CBool(rowLayCol("Required" & intDataType.ToString))
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The SortAlphaNumeric flag comes from LayCol; columns without a row there sort as plain text.
    ''' </summary>
    Private Function ColsIsSortAlphaNumeric(ByVal strColumnName As String) As Boolean
        Dim rowLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColumnName)
        If rowLayCol IsNot Nothing Then
            Return CBool(rowLayCol("SortAlphaNumeric"))
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Binds each dropdown-style column of the first band to the UltraDropDown stored under its key
    ''' and clears the value list of every other column. Row synchronization and painting are
    ''' suspended during the loop and resumed in Finally, even when an assignment throws.
    ''' </summary>
    Public Sub DataLoadUgDropDown(ByVal objUltraGrid As UltraGrid)
        Try
            objUltraGrid.BeginUpdate()
            objUltraGrid.SuspendRowSynchronization()

            For Each col As UltraGridColumn In objUltraGrid.DisplayLayout.Bands(0).Columns
                If col.Style = ColumnStyle.DropDown _
                Or col.Style = ColumnStyle.DropDownList _
                Or col.Style = ColumnStyle.DropDownValidate Then
                    col.ValueList = CType(_colUDropDown(col.Key), Infragistics.Win.IValueList)
                Else
                    col.ValueList = Nothing
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            objUltraGrid.ResumeRowSynchronization()
            objUltraGrid.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a task under a wait cursor and a MyTask titled with the localized filter-load text,
    ''' limited by the configured dropdown timeout. Errors are shown in a message box instead of
    ''' being passed to the caller.
    ''' </summary>
    Private Sub DataLoadUgFilterComboValueList(ByVal ugCol As UltraGridColumn, ByVal ugValueList As Infragistics.Win.ValueList)
        Try
            Using New MelneNor.WaitCursor
                Dim objMyTask As New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_FilterLoad", "Filter laden"))
                objMyTask.TaskAdd(New Task(New Action(Sub()
                                                      End Sub)))

                objMyTask.Run(Me, clsGlobal.TaskTimeoutDropDown)
                objMyTask = Nothing
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region


End Class
