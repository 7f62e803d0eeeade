' Loads the NCDATA rows for this form into the shared dataset and prepares the data adapters that
' later edits are saved through. It first adds the machine data held in clsGlobal, then builds a
' parameterised WHERE clause from up to five independent filter groups (D, E, F, C, R). It counts
' the matching rows to set the progress maximum, then narrows the SELECT for demo mode, a
' pre-filter or an optional ORDER BY, and fills the NcData table through MyTask. Last, it replaces
' or creates adapters whose insert, update and delete commands come from command builders, and
' closes the connection.
Imports JalleLia
Imports BrariTro
Imports System.Drawing
Imports MelneNorSerializable
Imports SolmeFen
Imports System.Data.SqlClient


Partial Public Class frmData
    Inherits Form
    Implements PluginIface.IFrmData

#Region "Members"

#End Region ' Members

#Region "Filter"

#End Region  'Filter

#Region "Pre-filter"

#End Region 'Pre-filter

#Region "Data"

    Public Function DataLoadAction(objMyTask As MyTask) As Boolean

        ' Task.CurrentId is Nothing outside a running Task, so .Value throws there; this method
        ' must be started as a Task even when objMyTask is Nothing.
        Dim intTaskId As Integer = Task.CurrentId.Value
        If Not objMyTask Is Nothing Then
            With objMyTask.Item(intTaskId)
                ' Progress runs in text mode with a value of 0 until ProgressMax is set from the
                ' record count further down.
                .ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                .ProgressText = "DataLoadAction_" & Name
                .ProgressValue = 0
            End With
        End If

        ' 1: prepare
        _objDs.Clear()

        ' ProviderFactoryInit is called first because _pf, the provider factory every connection,
        ' command and adapter below comes from, is read straight after it.
        ProviderFactoryInit()
        Dim objPf As Common.DbProviderFactory = _pf

        Dim objCnn As Common.DbConnection = objPf.CreateConnection
        objCnn.ConnectionString = _cnnStr
        ' _cnn gets the same connection string but is not opened here; all commands in this method
        ' run on the local objCnn.
        _cnn = objPf.CreateConnection
        _cnn.ConnectionString = _cnnStr
        If objCnn.State = ConnectionState.Closed Then
            objCnn.Open()
        End If

        ' The flag is published before the adapter branch at the end, which reads the same
        ' _bolIsTable value.
        clsNst.NcDataIsTable = _bolIsTable
        Dim objSqlCommand As Common.DbCommand = Nothing
        Dim strCols As String = ""
        Dim sql As String = ""

        '   add 09/05/2014
        _objDs.Merge(clsGlobal.DsNcDataMachine)
        ' AcceptChanges marks the merged machine rows as unchanged, so a later adapter Update does
        ' not treat them as new inserts.
        _objDs.AcceptChanges()

        sql = "SELECT * FROM NCDATA"
        objSqlCommand = objPf.CreateCommand
        objSqlCommand.CommandText = sql
        objSqlCommand.Connection = objCnn

        Dim objDR As Common.DbDataReader = objSqlCommand.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
        Dim objTbl As DataTable = objDR.GetSchemaTable()
        objDR.Close()

        _strFilterRowD = Nothing
        _strFilterSqlD = Nothing
        If _dicFilterParD Is Nothing Then _dicFilterParD = New SerializableDictionary(Of String, Object)
        _dicFilterParD.Clear()
        ' The D filter is off only for the All type; any other type limits rows to one DataType.
        If _objNcDataFormType = EnumCamDataType.All Then
            _bolFilterOnD = False
        Else
            ' The row-filter text embeds the number, e.g. an enum value of 3 gives "DataType = 3",
            ' while the SQL text uses the @D0 parameter holding the same value as a Short.
            _strFilterRowD = String.Format("DataType = {0}", CStr(CInt(_objNcDataFormType)))
            _strFilterSqlD = "DataType = @D0"

            _dicFilterParD.Add("@D0", CShort(_objNcDataFormType))

            _bolFilterOnD = True
        End If

        '============================================================================
        'else filter
        _strFilterRowE = Nothing
        _strFilterSqlE = Nothing
        If _dicFilterParE Is Nothing Then _dicFilterParE = New SerializableDictionary(Of String, Object)
        _dicFilterParE.Clear()
        _bolFilterOnE = False
        If _objNcDataFormType = EnumCamDataType.Elc Then
            ' And does not short-circuit, so both string lengths are read for any Elc load;
            ' _strElcPartnumber (and _strElcElecFamily in the Fam case) must not be Nothing then.
            If _dataElcMode = EnumDataElcMode.Prt And _strElcPartnumber.Length > 0 Then
                ' Single quotes are doubled for the row-filter literal, e.g. A'B becomes 'A''B';
                ' the SQL form passes the raw value as a parameter, so it needs no escaping.
                _strFilterRowE = String.Format("Partnumber ='{0}'", _strElcPartnumber.Replace("'", "''"))
                _strFilterSqlE = "Partnumber = @E0"

                _dicFilterParD.Add("@E0", _strElcPartnumber)
                _bolFilterOnE = True
            ElseIf _dataElcMode = EnumDataElcMode.Fam And _strElcPartnumber.Length > 0 And _strElcElecFamily.Length > 0 Then
                _strFilterRowE = String.Format("Partnumber = '{0}' AND ElecFamily = '{1}'",
                                               _strElcPartnumber.Replace("'", "''"), _strElcElecFamily.Replace("'", "''"))
                _strFilterSqlE = "Partnumber = @E0 AND ElecFamily = @E1"
                _dicFilterParD.Add("@E0", _strElcPartnumber)
                _dicFilterParD.Add("@E1", _strElcElecFamily)
                _bolFilterOnE = True

            End If
        End If

        objSqlCommand = objPf.CreateCommand

        '-----
        '   Set sql where

        Dim strWhereFlt As New List(Of String)
        ' strWhereFlt collects the row-filter form of each active clause and strWherePar the
        ' parameterised SQL form, kept in the same order.
        Dim strWherePar As New List(Of String)
        If _bolFilterOnD Then
            strWhereFlt.Add($"({_strFilterRowD})")
            strWherePar.Add($"({_strFilterSqlD})")
            For Each de As KeyValuePair(Of String, Object) In _dicFilterParD
                Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                objPar.ParameterName = de.Key
                objPar.Value = de.Value
                objSqlCommand.Parameters.Add(objPar)
            Next
        End If
        If _bolFilterOnE Then
            strWhereFlt.Add($"({_strFilterRowE})")
            strWherePar.Add($"({_strFilterSqlE})")
            For Each de As KeyValuePair(Of String, Object) In _dicFilterParE
                Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                objPar.ParameterName = de.Key
                objPar.Value = de.Value
                objSqlCommand.Parameters.Add(objPar)
            Next
        End If

        ' filter text search
        If _strFilterRowF Is Nothing OrElse _strFilterSqlF Is Nothing OrElse _strFilterRowF.Length = 0 OrElse _strFilterSqlF.Length = 0 Then _bolFilterOnF = False
        ' The F text filter is used only when both its row and SQL texts are non-empty; otherwise
        ' it is switched off before its parameters are added.
        If _bolFilterOnF Then
            strWhereFlt.Add($"({_strFilterRowF})")
            strWherePar.Add($"({_strFilterSqlF})")
            For Each de As KeyValuePair(Of String, Object) In _dicFilterParF
                Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                objPar.ParameterName = de.Key
                objPar.Value = de.Value
                objSqlCommand.Parameters.Add(objPar)
            Next
        End If

        ' filter visible
        If _bolFilterVisibleC = False OrElse _strFilterRowC Is Nothing OrElse _strFilterSqlC Is Nothing OrElse _strFilterRowC.Length = 0 OrElse _strFilterSqlC.Length = 0 Then _bolFilterOnC = False
        ' The C filter also needs _bolFilterVisibleC; when it is false the filter is switched off
        ' even if its texts are set.
        If _bolFilterOnC Then
            strWhereFlt.Add($"({_strFilterRowC})")
            strWherePar.Add($"({_strFilterSqlC})")
            For Each de As KeyValuePair(Of String, Object) In _dicFilterParC
                Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                objPar.ParameterName = de.Key
                objPar.Value = de.Value
                objSqlCommand.Parameters.Add(objPar)
            Next
        End If

        '   add filtro su plugin
        If _bolFilterOnR Then
            ' The R group has no emptiness check here, so when _bolFilterOnR is set its texts and
            ' dictionary must already be filled.
            strWhereFlt.Add($"({_strFilterRowR})")
            strWherePar.Add($"({_strFilterSqlR})")
            For Each de As KeyValuePair(Of String, Object) In _dicFilterParR
                Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                objPar.ParameterName = de.Key
                objPar.Value = de.Value
                objSqlCommand.Parameters.Add(objPar)
            Next
        End If

        '-----

        sql = "SELECT * FROM NCDATA"
        If strWherePar.Count > 0 Then
            ' Each clause is wrapped in parentheses before joining, e.g. D and F active give
            ' "WHERE (DataType = @D0) AND (<F text>)", so OR inside one filter cannot leak into
            ' another.
            sql = "SELECT * FROM NCDATA WHERE " & Join(strWherePar.ToArray(), " AND ")
        End If
        objSqlCommand.CommandText = sql
        objSqlCommand.Connection = objCnn
        ' The command text becomes a count query built from the same WHERE and parameters; sql
        ' itself still holds the SELECT used for the fill.
        objSqlCommand.CommandText = clsDbPf.GetSqlCount(objSqlCommand.CommandText)
        clsDbPf.CommandFix(objSqlCommand)
        ' The count is taken before any demo or pre-filter limit, so it is the total number of
        ' matching rows and can exceed the rows actually loaded; it becomes the progress maximum.
        _intRecords = CInt(Val(objSqlCommand.ExecuteScalar))

        Dim strSel As String = "*"

        ' When only visible columns are wanted, the * is swapped for an explicit column list for
        ' this data type.
        If SqlSelectVisibleColumns() Then
            strSel = GetSqlCols(_objNcDataFormType)
        End If

        ' Replace changes every asterisk in sql, not only the one after SELECT, so filter texts
        ' must not contain one.
        sql = sql.Replace("*", strSel)

        '   demo mode:
        If Not clsGlobal.LicenseCam Then
            ' Without a CAM licence the load is capped at _DemoCount rows: Oracle gets a ROWNUM
            ' condition, and every other provider gets TOP inserted after SELECT.
            Select Case clsDbPf.GetPfType(objSqlCommand.GetType().ToString)
                Case EnumPfType.Oracle, EnumPfType.OracleManaged
                    If _bolFilterOnD Then
                        sql &= " AND ROWNUM <= " & _DemoCount.ToString
                    Else
                        sql &= " WHERE ROWNUM <= " & _DemoCount.ToString
                    End If
                Case EnumPfType.Odbc
                    ' attenzione che Odbc usa il sql di Access e di conseguenza i parametri nominali !!!
                    sql = sql.Replace("SELECT ", "SELECT TOP " & _DemoCount.ToString & " ")
                Case Else
                    sql = sql.Replace("SELECT ", "SELECT TOP " & _DemoCount.ToString & " ")
            End Select
        Else
            ' The pre-filter applies only when E, F and R filters are all off; D and C filters can
            ' still be combined with it.
            If _PreFilterMode <> clsPGAllUsersSettings.enumPreFilter.Off AndAlso
           _bolFilterOnE = False AndAlso _bolFilterOnF = False AndAlso
               _bolFilterOnR = False Then
                If _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.XDaysAgo Then
                    ' The cut-off is midnight of today minus N days, e.g. N = 7 keeps rows whose
                    ' later date is on or after midnight seven days ago.
                    Dim dtpdaysago As DateTime = DateTime.Now.Date.AddDays(-_PreFilterXDaysAgo)
                    Select Case clsDbPf.GetPfType(objSqlCommand.GetType().ToString)
                        Case EnumPfType.Oracle, EnumPfType.OracleManaged
                            If strWherePar.Count > 0 Then
                                ' The row's effective date is the later of LastEditDate and
                                ' CreateDate, and AND or WHERE is chosen by whether a WHERE clause
                                ' already exists.
                                sql &= " AND (CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) >= @LastEditDate"
                            Else
                                sql &= " WHERE (CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) >= @LastEditDate"
                            End If
                            ' This parameter is added after all filter parameters, so it comes
                            ' last in the collection, matching its place at the end of the SQL
                            ' text.
                            Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                            objPar.ParameterName = "@LastEditDate"
                            objPar.Value = dtpdaysago
                            objSqlCommand.Parameters.Add(objPar)
                        Case EnumPfType.Odbc
                            ' attenzione che Odbc usa il sql di Access e di conseguenza i parametri nominali !!!
                            If strWherePar.Count > 0 Then
                                sql &= " AND (CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) >= @LastEditDate"
                            Else
                                sql &= " WHERE (CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) >= @LastEditDate"
                            End If
                            Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                            objPar.ParameterName = "@LastEditDate"
                            objPar.Value = dtpdaysago
                            objSqlCommand.Parameters.Add(objPar)
                        Case Else
                            If strWherePar.Count > 0 Then
                                sql &= " AND IIF(LastEditDate > CreateDate, LastEditDate, CreateDate) >= @LastEditDate"
                            Else
                                sql &= " WHERE IIF(LastEditDate > CreateDate, LastEditDate, CreateDate) >= @LastEditDate"
                            End If
                            Dim objPar As Common.DbParameter = objSqlCommand.CreateParameter()
                            objPar.ParameterName = "@LastEditDate"
                            objPar.Value = dtpdaysago
                            objSqlCommand.Parameters.Add(objPar)
                    End Select

                    objSqlCommand.CommandText = sql
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.LastX Then
                    Select Case clsDbPf.GetPfType(objSqlCommand.GetType().ToString)
                        Case EnumPfType.Oracle, EnumPfType.OracleManaged
                            ' Oracle applies ROWNUM before ORDER BY, so the ordered query is
                            ' wrapped in a subselect and the outer ROWNUM keeps the N most
                            ' recently edited or created rows.
                            sql = $"SELECT * FROM ({sql} ORDER BY (CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) DESC) WHERE ROWNUM <= {_PreFilterLastX.ToString()}"

                        Case EnumPfType.Odbc
                            ' attenzione che Odbc usa il sql di Access e di conseguenza i parametri nominali !!!
                            sql = $"{sql.Replace("SELECT ", "SELECT TOP " & _PreFilterLastX.ToString & " ")} ORDER BY (CASE WHEN lasteditdate > CreateDate THEN lasteditdate ELSE CreateDate END) DESC"

                        Case Else
                            ' TOP with ORDER BY on the later of the two dates DESC returns the N
                            ' most recent rows.
                            sql = $"{sql.Replace("SELECT ", "SELECT TOP " & _PreFilterLastX.ToString & " ")} ORDER BY IIF(lasteditdate > CreateDate, lasteditdate, CreateDate) DESC"

                    End Select
                    objSqlCommand.CommandText = sql
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.FirtsX Then

                    Select Case clsDbPf.GetPfType(objSqlCommand.GetType().ToString)
                        Case EnumPfType.Oracle, EnumPfType.OracleManaged
                            If strWherePar.Count > 0 Then
                                ' FirstX takes N rows with no ORDER BY, so which rows are returned
                                ' depends on the database.
                                sql &= " AND ROWNUM <= " & _PreFilterFirtsX.ToString
                            Else
                                sql &= " WHERE ROWNUM <= " & _PreFilterFirtsX.ToString
                            End If

                        Case EnumPfType.Odbc
                            ' attenzione che Odbc usa il sql di Access e di conseguenza i parametri nominali !!!
                            sql = sql.Replace("SELECT ", "SELECT TOP " & _PreFilterFirtsX.ToString & " ")

                        Case Else
                            sql = sql.Replace("SELECT ", "SELECT TOP " & _PreFilterFirtsX.ToString & " ")
                    End Select
                    objSqlCommand.CommandText = sql
                End If

            Else
                ' add 28/09/2018 se presente abilito ORDER
                If clsGlobal.StA("SqlOrderBy", False) Then
                    ' The ORDER BY is added only when the pre-filter did not apply, and only if
                    ' the global SqlOrderBy setting is on and GetSqlOrderBy returns non-empty
                    ' text.
                    Dim strOrderBy As String = GetSqlOrderBy(clsDbPf.GetPfType(objSqlCommand.GetType().ToString))
                    If strOrderBy.Length > 0 Then
                        sql = sql & " ORDER BY " & strOrderBy
                    End If
                End If
            End If

        End If
        ' The final SELECT replaces the count text; CommandFix runs again because the text changed
        ' since its call for the count.
        objSqlCommand.CommandText = sql

        _objDa = objPf.CreateDataAdapter
        clsDbPf.CommandFix(objSqlCommand)  'add 29/06/2023
        _objDa.SelectCommand = objSqlCommand
        If Not objMyTask Is Nothing Then objMyTask.Item(intTaskId).ProgressMax = _intRecords
        ' The method's result is the fill result; the adapter setup below runs whatever that
        ' result is.
        DataLoadAction = MyTask.DataAdapterFill(objMyTask, _objDa, _objDs.Tables("NcData")) 'gestione asincrona del datatadapter.fill 23/04/2014

        '   set dataAdapter for NcData table:

        If _bolIsTable Then
            ' WHERE FILENAME IS NULL is used only to give the command builder a SELECT with the
            ' table's columns; this replaces _objDa, so later saves go through these generated
            ' commands.
            sql = "Select * FROM NCDATA WHERE FILENAME Is NULL"
            objSqlCommand = objPf.CreateCommand
            objSqlCommand.CommandText = sql
            objSqlCommand.Connection = objCnn

            _objDa = objPf.CreateDataAdapter
            Dim objCb As Common.DbCommandBuilder = objPf.CreateCommandBuilder
            ' ConflictOption decides which columns the generated UPDATE and DELETE put in their
            ' WHERE clause to detect concurrent changes.
            objCb.ConflictOption = clsGlobal.CbConflictOption
            objCb.DataAdapter = _objDa
            'add 01/04/2014 solo modifica CbConflictOption
            With _objDa
                .SelectCommand = objSqlCommand
                ' The commands are generated now, while objCnn is still open, so the builder can
                ' read the table's key information.
                .InsertCommand = objCb.GetInsertCommand
                .UpdateCommand = objCb.GetUpdateCommand
                .DeleteCommand = objCb.GetDeleteCommand
            End With

        Else

            'data
            strCols = objDs.GetStrDataColumns("DATA", "")
            ' When data is not in the single NCDATA table, one adapter per related table (DATA,
            ' ELECTRODE, EXTRA, NEST) is built the same way, using an explicit column list, and
            ' _objDa keeps the fill adapter.
            sql = "Select " & strCols & " FROM DATA WHERE FILENAME Is NULL"
            objSqlCommand = objPf.CreateCommand
            objSqlCommand.CommandText = sql
            objSqlCommand.Connection = objCnn

            _objDaData = objPf.CreateDataAdapter
            'add 01/04/2014 solo modifica CbConflictOption
            Dim objCb As Common.DbCommandBuilder = objPf.CreateCommandBuilder
            objCb.ConflictOption = clsGlobal.CbConflictOption
            objCb.DataAdapter = _objDaData
            'add 01/04/2014 solo modifica CbConflictOption
            With _objDaData
                ' AddWithKey makes a later Fill through this adapter add primary key information,
                ' so rows merge by key instead of duplicating.
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = objSqlCommand
                .InsertCommand = objCb.GetInsertCommand
                .UpdateCommand = objCb.GetUpdateCommand
                .DeleteCommand = objCb.GetDeleteCommand
            End With

            'ElectrodeAssociation
            strCols = objDs.GetStrDataColumns("ELECTRODE", "")
            ' Same pattern as DATA; objCb is reused as a variable, but each adapter gets its own
            ' new builder.
            sql = "Select " & strCols & " FROM ELECTRODE WHERE FILENAME Is NULL"
            objSqlCommand = objPf.CreateCommand
            objSqlCommand.CommandText = sql
            objSqlCommand.Connection = objCnn

            _objDaElec = objPf.CreateDataAdapter
            'add 01/04/2014 solo modifica CbConflictOption
            objCb = objPf.CreateCommandBuilder
            objCb.ConflictOption = clsGlobal.CbConflictOption
            objCb.DataAdapter = _objDaElec
            'add 01/04/2014 solo modifica CbConflictOption
            With _objDaElec
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = objSqlCommand
                .InsertCommand = objCb.GetInsertCommand
                .UpdateCommand = objCb.GetUpdateCommand
                .DeleteCommand = objCb.GetDeleteCommand
            End With

            'ExtraDataAssociation
            strCols = objDs.GetStrDataColumns("EXTRA", "")
            ' Same pattern for EXTRA rows.
            sql = "Select " & strCols & " FROM EXTRA WHERE FILENAME Is NULL"
            objSqlCommand = objPf.CreateCommand
            objSqlCommand.CommandText = sql
            objSqlCommand.Connection = objCnn

            _objDaExtr = objPf.CreateDataAdapter
            'add 01/04/2014 solo modifica CbConflictOption
            objCb = objPf.CreateCommandBuilder
            objCb.ConflictOption = clsGlobal.CbConflictOption
            objCb.DataAdapter = _objDaExtr
            'add 01/04/2014 solo modifica CbConflictOption
            With _objDaExtr
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = objSqlCommand
                .InsertCommand = objCb.GetInsertCommand
                .UpdateCommand = objCb.GetUpdateCommand
                .DeleteCommand = objCb.GetDeleteCommand
            End With

            'NestSheetAssociation
            strCols = objDs.GetStrDataColumns("NEST", "")
            ' Same pattern for NEST rows.
            sql = "Select " & strCols & " FROM NEST WHERE FILENAME Is NULL"
            objSqlCommand = objPf.CreateCommand
            objSqlCommand.CommandText = sql
            objSqlCommand.Connection = objCnn

            _objDaNest = objPf.CreateDataAdapter
            'add 01/04/2014 solo modifica CbConflictOption
            objCb = objPf.CreateCommandBuilder
            objCb.ConflictOption = clsGlobal.CbConflictOption
            objCb.DataAdapter = _objDaNest
            'add 01/04/2014 solo modifica CbConflictOption
            With _objDaNest
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = objSqlCommand
                .InsertCommand = objCb.GetInsertCommand
                .UpdateCommand = objCb.GetUpdateCommand
                .DeleteCommand = objCb.GetDeleteCommand
            End With
        End If

        ' The connection is closed after setup; the adapters keep objCnn as their connection, and
        ' a DbDataAdapter opens and closes a closed connection itself during Fill or Update.
        If objCnn.State = ConnectionState.Open Then objCnn.Close()
        ' Marking all loaded rows unchanged means later Update calls send only edits made after
        ' this load.
        _objDs.AcceptChanges()

    End Function
#End Region  'Data

End Class
