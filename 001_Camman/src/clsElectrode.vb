''' <summary>
''' Reads and checks electrode records in the NcData table through the database context passed to
''' the constructor, and exports selected records for an external program. The list methods return
''' distinct part numbers, reference files and families, each with a blank row added at the end. The
''' priority methods work out part and family priorities by stepping above the stored maxima.
''' CheckDataElectrode works on the grid's active row in one of two ways: it copies every field from
''' a referenced file through GetElecParameterToElecRefFilename, or it checks part number and family
''' and assigns priorities through GetNewElecPriorityPart and GetNewElecPriority. ElectrodeRun turns
''' the selected rows into a sectioned text file and launches the configured program, while each
''' query method opens a connection for its own query and closes it afterwards.
''' </summary>
Public Class clsElectrode
    ''' <summary>
    ''' Database context handed in by the constructor and shared by every query in this class; its
    ''' CnnStr supplies the connection string that each method applies to a fresh connection.
    ''' </summary>
    Private _dbDc As BrariTro.BrariTroCls

    ' ---   Construktor   -------------------------------------------------------------
    Public Sub New(ByRef dbDc As BrariTro.BrariTroCls)
        ' The Try only rethrows, so any exception reaches the caller unchanged; the query methods
        ' below follow the same pattern.
        Try

            _dbDc = dbDc

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' ---   Liefert eine DataTable mit Partnummern   ----------------------------------
    Public Function GetDtElecPartnumber() As DataTable
        Try

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            ' Each method builds its own connection from the stored connection string rather than
            ' keeping one open between calls.
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim sql As String

            ' DISTINCT together with the NOT NULL filter gives each electrode part number once, in
            ' sorted order; records without a part number are left out.
            sql = "SELECT DISTINCT PartNumber FROM NcData " &
                  "WHERE DataType = @DataType AND NOT(PartNumber IS NULL) " &
                  "ORDER BY PartNumber"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                ' DataType is bound as Int16 with the electrode enum value, so only electrode
                ' records are listed.
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()
                ' Load takes its columns and rows from the reader. The blank row added next comes
                ' after the sorted values and holds DBNull, so even an empty result gives a table
                ' with one row.
                dt.Load(dbDataReader)
                ' ### Add empty row
                dt.Rows.Add(dt.NewRow)

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Liefert eine DataTable mit ElecRefFilename   ------------------------------
    Public Function GetDtElecRefFilename(ByVal strPartNumber As String) As DataTable
        ' Lists the file names under one electrode part number that can serve as a reference:
        ' electrode records of that part whose own ElecRefFilename is null.
        Try

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim sql As String

            ' The alias only renames the output column; in the WHERE clause ElecRefFilename names
            ' the table column, so files that already refer to another file are excluded.
            sql = "SELECT DISTINCT FileName as ElecRefFilename FROM NcData " &
                  "WHERE DataType = @DataType AND PartNumber = @PartNumber AND ElecRefFilename IS NULL " &
                  "ORDER BY FileName"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                ' The part number is passed as a parameter and never spliced into the SQL text.
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, strPartNumber))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()
                dt.Load(dbDataReader)
                ' ### Add empty row
                dt.Rows.Add(dt.NewRow)

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Liefert eine DataTable mit ElecFamily   -----------------------------------
    Public Function GetDtElecFamily(ByVal strPartNumber As String) As DataTable
        ' Returns the distinct non-null electrode families used under one part number, sorted,
        ' with the same blank trailing row as the other list methods.
        Try

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim sql As String

            sql = "SELECT DISTINCT ElecFamily FROM NcData " &
                  "WHERE DataType = @DataType AND PartNumber = @PartNumber AND NOT(ElecFamily IS NULL) " &
                  "ORDER BY ElecFamily"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, strPartNumber))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()
                dt.Load(dbDataReader)
                ' ### Add empty row
                dt.Rows.Add(dt.NewRow)

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Elektrode Priorität der Partnummer ermitteln   ----------------------------
    Public Function GetElecPriorityPart(ByVal strFileName As String, ByVal strPartnumber As String, ByVal strElecFamily As String) As Long
        ' Finds the part priority already given to this family under this part number by some
        ' other file. The current file is excluded so that its own stored value is not reused, and
        ' the result stays 0 when no such record exists.
        Try

            Dim lngElecPriorityPart As Long = 0

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim sql As String

            ' There is no ORDER BY, so if records of the family carry different values, the
            ' database decides which row comes first.
            sql = "SELECT ElecPriorityPart FROM NcData " &
                  "WHERE DataType = @DataType and PartNumber = @PartNumber and ElecFamily = @ElecFamily and Filename <> @Filename"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, strPartnumber))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecFamily", DbType.String, 50, strElecFamily))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFileName))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()

                ' Only the first row is read; Exit While stops after one value.
                If dbDataReader.HasRows Then
                    While dbDataReader.Read
                        lngElecPriorityPart = clsGlobal.NZ(dbDataReader.GetValue(0), 0)
                        Exit While
                    End While
                End If

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return lngElecPriorityPart
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Höchste Elektrode Priorität der Partnummer ermitteln   --------------------
    Public Function GetMaxElecPriorityPart(ByVal strFileName As String, ByVal strPartnumber As String) As Long
        ' Gives the highest part priority among all electrode records of the part except the given
        ' file, across every family; GetNewElecPriorityPart uses it to place a new family one step
        ' above.
        Try

            Dim lngElecPriorityPart As Long = 0

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim sql As String

            ' MAX returns a single row even when nothing matches, its value then being NULL, so
            ' HasRows holds and the loop reads that one value.
            sql = "SELECT MAX(ElecPriorityPart) FROM NcData " &
                  "WHERE DataType = @DataType and PartNumber = @PartNumber and Filename <> @Filename"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, strPartnumber))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFileName))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()

                If dbDataReader.HasRows Then
                    While dbDataReader.Read
                        lngElecPriorityPart = clsGlobal.NZ(dbDataReader.GetValue(0), 0)
                        Exit While
                    End While
                End If

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return lngElecPriorityPart
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Neue höchste Elektrode Priorität der Partnummer ermitteln   ---------------
    Public Function GetNewElecPriorityPart(ByVal strFileName As String, ByVal strPartnumber As String, ByVal strElecFamily As String) As Long
        ' Chooses the part priority for a family: it reuses the family's existing value from
        ' another file, or else places the family on the next step above the part's current
        ' maximum.
        Try

            Dim lngElecPriorityPart As Long = 0
            Dim lngStep As Long

            ' Ermittelte höchste Priorität der Partnumber um Stufenbreite hochsetzen
            lngStep = clsGlobal.StA("ElecPriorityPartStep", 0)
            ' A missing, zero or negative setting falls back to a step of 10.
            If lngStep <= 0 Then lngStep = 10

            lngElecPriorityPart = GetElecPriorityPart(strFileName, strPartnumber, strElecFamily)
            ' Only a result above 0 counts as an existing value, so a family stored with priority
            ' 0 is handled like a new one.
            If lngElecPriorityPart <= 0 Then
                lngElecPriorityPart = GetMaxElecPriorityPart(strFileName, strPartnumber)
                ' A negative maximum is clamped to 0, so the first family of a part gets exactly
                ' one step.
                If lngElecPriorityPart < 0 Then lngElecPriorityPart = 0
                ' The division yields a Double, Fix drops the fraction, and one step is added to
                ' the rounded-down multiple. With step 10, a maximum of 23 gives Fix(2.3)*10+10 =
                ' 30, a maximum of 30 gives 40, and 0 gives 10. The result is always a positive
                ' multiple of the step.
                lngElecPriorityPart = Fix(lngElecPriorityPart / lngStep) * lngStep + lngStep
            End If

            Return lngElecPriorityPart
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Elektrode Priority ermitteln   --------------------------------------------
    Public Function GetMaxElecPriority(ByVal strFileName As String, ByVal strPartnumber As String, ByVal strElecFamily As String) As Long
        ' Gives the highest ElecPriority within one part and family, ignoring the given file so
        ' that a record being checked again does not count against itself.
        Try

            Dim lngElecPriority As Long = 0

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim sql As String

            ' As in GetMaxElecPriorityPart, the maximum is NULL when no other file matches.
            sql = "SELECT MAX(ElecPriority) FROM NcData " &
                  "WHERE DataType = @DataType and PartNumber = @PartNumber and ElecFamily = @ElecFamily and Filename <> @Filename"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@PartNumber", DbType.String, 50, strPartnumber))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecFamily", DbType.String, 50, strElecFamily))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFileName))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()

                If dbDataReader.HasRows Then
                    While dbDataReader.Read
                        lngElecPriority = clsGlobal.NZ(dbDataReader.GetValue(0), 0)
                        Exit While
                    End While
                End If

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return lngElecPriority
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Neue Elektrode Priorität ermitteln   --------------------------------------
    Public Function GetNewElecPriority(ByVal strFileName As String, ByVal strPartnumber As String, ByVal strElecFamily As String) As Long
        ' Computes the next priority inside a family: one step above the family's highest priority
        ' on other files, so it is above every value those files hold.
        Try

            Dim lngElecPriority As Long = 0
            Dim lngStep As Long

            ' Ermittelte höchste Priorität um Stufenbreite hochsetzen
            lngStep = clsGlobal.StA("ElecPriorityStep", CLng(0))
            ' Uses its own setting, ElecPriorityStep, with the same fallback to 10 when the value
            ' is not positive.
            If lngStep <= 0 Then lngStep = 10

            lngElecPriority = GetMaxElecPriority(strFileName, strPartnumber, strElecFamily)
            If lngElecPriority < 0 Then lngElecPriority = 0
            ' Uses the same rounding as the part priority. With step 10, a family maximum of 25
            ' gives Fix(2.5)*10+10 = 30, and a family with no other file gives 0 and so 10.
            lngElecPriority = Fix(lngElecPriority / lngStep) * lngStep + lngStep

            Return lngElecPriority
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Maschinen-, Partnumber-, Familien- und Prioritätswerte ermitteln   --------
    Public Function GetElecParameterToElecRefFilename(ByVal strElecRefFilename As String, ByRef strMachine As String, ByRef strPartnumber As String,
                                                      ByRef strElecFamily As String, ByRef lngElecPriorityPart As Long, ByRef lngElecPriority As Long) As Boolean
        ' Copies machine, part number, family and both priorities from the referenced file into
        ' the ByRef arguments and returns True. When no record matches, the arguments keep the
        ' values the caller passed in and the result is False.
        Try

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Get DataTable
            Dim dt As New DataTable

            Dim blnFound As Boolean = False
            Dim sql As String

            ' The referenced file must itself be an electrode record with a part number and no
            ' reference of its own, so references are only ever one level deep.
            sql = "SELECT Machine, Partnumber, ElecFamily, ElecPriorityPart, ElecPriority FROM NcData " &
                  "WHERE DataType = @DataType and Not(PartNumber is Null) and ElecRefFilename is Null and Filename = @Filename"
            Dim dbCmd As Common.DbCommand
            dbCmd = _dbDc.Pf.CreateCommand
            With dbCmd
                .CommandType = CommandType.Text
                .CommandText = sql
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                             JalleLia.enumCamDataType.Elc))
                .Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strElecRefFilename))
                .Connection = dbCnn
                ' ### Open connection with this command
                If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                ' ### Fix command
                BrariTro.clsDbPf.CommandFix(dbCmd)
                Dim dbDataReader As Common.DbDataReader = .ExecuteReader()

                If dbDataReader.HasRows Then
                    ' Only the first matching row is used.
                    While dbDataReader.Read
                        strMachine = clsGlobal.NZ(dbDataReader.GetValue(0), "")
                        strPartnumber = clsGlobal.NZ(dbDataReader.GetValue(1), "")
                        strElecFamily = clsGlobal.NZ(dbDataReader.GetValue(2), "")
                        lngElecPriorityPart = clsGlobal.NZ(dbDataReader.GetValue(3), 0)
                        lngElecPriority = clsGlobal.NZ(dbDataReader.GetValue(4), 0)
                        blnFound = True
                        Exit While
                    End While
                End If

                dbDataReader.Close()
                ' ### Close connection (connection is opened with this command)
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End With

            Return blnFound
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   prüfen/ergänzen der Elektrode Zusatzdaten   -------------------------------
    Public Function CheckDataElectrode(ByVal ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid) As Boolean
        ' Checks and fills the electrode fields of the grid's active row, which must exist because
        ' its cells are read without a check. It returns False after marking the offending cell,
        ' and True once the grid's edits are committed; rows of any other data type pass straight
        ' through.
        Try

            Dim sql As String

            Dim strFilename As String = ""
            Dim strElecRefFilename As String = ""
            Dim strMachine As String = ""
            Dim strPartnumber As String = ""
            Dim strElecFamily As String = ""
            Dim lngElecPriorityPart As Long = 0
            Dim lngElecPriority As Long = 0

            Dim cmd As Common.DbCommand = Nothing
            Dim lngFound As Long = 0
            Dim o As Object

            ' Create connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' Aktive Zeile
            Dim ugr As Infragistics.Win.UltraWinGrid.UltraGridRow = ugGrid.ActiveRow

            'Row raus
            If ugr.Cells("DataType").Value = JalleLia.enumCamDataType.Elc Then
                ' ToString turns a DBNull cell into an empty string, so a blank reference cell
                ' takes the Else branch.
                strFilename = ugr.Cells("Filename").Value.ToString
                strElecRefFilename = ugr.Cells("ElecRefFilename").Value.ToString

                ' With a reference set, every other field is taken from the referenced file,
                ' overwriting what the user entered in those cells.
                If strElecRefFilename.Length > 0 Then
                    ' Machine, Partnumber, ElecFamily, ElecPriorityPart, ElecPriority ermitteln und in Grid setzen
                    If GetElecParameterToElecRefFilename(strElecRefFilename, strMachine, strPartnumber, strElecFamily,
                                                         lngElecPriorityPart, lngElecPriority) Then

                        ugr.Cells("Machine").Value = strMachine
                        ugr.Cells("Partnumber").Value = strPartnumber
                        ugr.Cells("ElecFamily").Value = strElecFamily
                        ugr.Cells("ElecPriorityPart").Value = lngElecPriorityPart
                        ugr.Cells("ElecPriority").Value = lngElecPriority

                    Else
                        ' A reference that matches no suitable record marks the cell and returns
                        ' early, without calling UpdateData.
                        MelneNor.UGrid.SetUgError(ugr.Cells("ElecRefFilename"), "VarValMissing")
                        Return False
                    End If

                Else
                    ' One connection is opened here and shared by this branch's own queries; the
                    ' priority helpers called below open their own separate connections while this
                    ' one stays open.
                    If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
                    ' An empty reference is stored as DBNull, so the record is saved without a
                    ' reference.
                    ugr.Cells("ElecRefFilename").Value = DBNull.Value

                    strPartnumber = ugr.Cells("Partnumber").Value.ToString
                    sql = "SELECT COUNT(*) FROM NcData WHERE DataType = @DataType AND Partnumber = @Partnumber"
                    cmd = _dbDc.Pf.CreateCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = sql
                    ' The part number is checked against Prt records, not electrodes. An
                    ' electrode may only use a part number for which a Config record exists.
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                                 JalleLia.enumCamDataType.Prt))
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Partnumber", DbType.String, 50, strPartnumber))
                    cmd.Connection = dbCnn
                    ' ### Fix command
                    BrariTro.clsDbPf.CommandFix(cmd)
                    lngFound = CLng(cmd.ExecuteScalar)
                    ' An empty part number and a part number with no Prt record both fail the
                    ' check; the shared connection is closed before the early return.
                    If strPartnumber.Length = 0 Or lngFound = 0 Then
                        MelneNor.UGrid.SetUgError(ugr.Cells("Partnumber"), "VarValMissing")
                        If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
                        Return False
                    End If

                    strElecFamily = ugr.Cells("ElecFamily").Value.ToString
                    ' A family is required before any priority can be worked out, because the
                    ' priority queries filter on it.
                    If strElecFamily.Length = 0 Then
                        MelneNor.UGrid.SetUgError(ugr.Cells("ElecFamily"), "VarValMissing")
                        If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
                        Return False
                    End If

                    ' Counts the existing electrode records for this part and family, including
                    ' the current file if it is already stored.
                    sql = "SELECT COUNT(*) FROM NcData WHERE DataType = @DataType AND Partnumber = @Partnumber AND " &
                                                                                        "ElecFamily = @ElecFamily"
                    cmd = _dbDc.Pf.CreateCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = sql
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                                 JalleLia.enumCamDataType.Elc))
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Partnumber", DbType.String, 50, strPartnumber))
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecFamily", DbType.String, 50, strElecFamily))
                    cmd.Connection = dbCnn
                    ' ### Fix command
                    BrariTro.clsDbPf.CommandFix(cmd)
                    lngFound = CLng(cmd.ExecuteScalar)
                    If lngFound <> 0 Then
                        sql = "SELECT ElecPriorityPart FROM NcData WHERE DataType = @DataType AND Partnumber = @Partnumber AND " &
                                                                                        "ElecFamily = @ElecFamily"
                        cmd = _dbDc.Pf.CreateCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = sql
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                                     JalleLia.enumCamDataType.Elc))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Partnumber", DbType.String, 50, strPartnumber))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecFamily", DbType.String, 50, strElecFamily))
                        cmd.Connection = dbCnn
                        ' ### Fix command
                        BrariTro.clsDbPf.CommandFix(cmd)
                        ' ExecuteScalar yields the first column of the first row, which may be
                        ' DBNull.
                        o = cmd.ExecuteScalar
                        ugr.Cells("ElecPriorityPart").Value = o
                    End If

                    ' The value, null or not, is replaced by GetNewElecPriorityPart, which reuses
                    ' the family's part priority from another file or starts the next step. So
                    ' the cell is not null when it is read into a Long below.
                    ugr.Cells("ElecPriorityPart").Value = GetNewElecPriorityPart(strFilename, strPartnumber, strElecFamily)
                    lngElecPriorityPart = ugr.Cells("ElecPriorityPart").Value

                    ' A priority the user left empty gets a fresh one. A priority the user entered
                    ' is kept unless another file already holds the same part, family, part
                    ' priority and priority.
                    If Not IsDBNull(ugr.Cells("ElecPriority").Value) Then
                        lngElecPriority = ugr.Cells("ElecPriority").Value
                        ' The current file is excluded so that saving a record again does not
                        ' collide with itself.
                        sql = "SELECT COUNT(*) FROM NcData WHERE DataType = @DataType AND Partnumber = @Partnumber AND " &
                                                                                        "ElecFamily = @ElecFamily AND " &
                                                                                        "ElecPriorityPart = @ElecPriorityPart  and ElecPriority = @ElecPriority and " &
                                                                                        "Filename <> @Filename"
                        cmd = _dbDc.Pf.CreateCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = sql
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                                     JalleLia.enumCamDataType.Elc))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Partnumber", DbType.String, 50, strPartnumber))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecFamily", DbType.String, 50, strElecFamily))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecPriorityPart", DbType.Int32,
                                                     lngElecPriorityPart))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@ElecPriority", DbType.Int32, lngElecPriority))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFilename))
                        cmd.Connection = dbCnn
                        ' ### Fix command
                        BrariTro.clsDbPf.CommandFix(cmd)
                        lngFound = CLng(cmd.ExecuteScalar)
                        If lngFound <> 0 Then
                            ' On a clash the new value is one step above the family maximum on
                            ' other files; for example, other files at 10 and 20 with step 10 give
                            ' 30.
                            ugr.Cells("ElecPriority").Value = GetNewElecPriority(strFilename, strPartnumber, strElecFamily)
                        End If

                        If IsDBNull(ugr.Cells("ElecPriority").Value) Then
                            ugr.Cells("ElecPriority").Value = GetNewElecPriority(strFilename, strPartnumber, strElecFamily)
                        End If
                    Else
                        ugr.Cells("ElecPriority").Value = GetNewElecPriority(strFilename, strPartnumber, strElecFamily)
                    End If

                    ' ### Close connection (connection is opened with this command)
                    If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
                End If
            End If
            ugr = Nothing

            ' UpdateData commits the edited cells to the grid's data source. It runs both for
            ' checked electrode rows and for rows of any other type.
            ugGrid.UpdateData()
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ' ---   Aufrufen des Programms mit Electrode NC-Dateien   ------------------------
    Public Sub ElectrodeRun(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid)
        ' Writes the selected grid rows, together with their database records, into a text file of
        ' sections and then starts the configured electrode program on it. Errors are shown in a
        ' message box instead of being passed to the caller.
        Try

            Dim strElectrodeFile As String = clsPeps.GetCammanValue("ElectrodeFile")
            Dim strElectrodeExe As String = clsPeps.GetCammanValue("ElectrodeExe")
            ' Val reads the leading number of the setting, so an empty or non-numeric mode becomes
            ' 0.
            Dim lngMode As Integer = CInt(Val(clsPeps.GetCammanValue("ElectrodeExeMode")))
            Dim strIniFileName As String

            ' Placeholders are resolved only for the path from GetCammanValue; a path read from
            ' the ini file below is used as written.
            If strElectrodeFile.Length > 0 Then
                strElectrodeFile = EvteVik.EvteVik.PathReplacePlaceholder(strElectrodeFile)
            End If

            ' The ini file is read only when both settings are empty; either one being set is
            ' enough to skip it.
            If strElectrodeFile.Length = 0 And strElectrodeExe.Length = 0 Then
                strIniFileName = clsPeps.GetCamPepsIni
                If System.IO.File.Exists(strIniFileName) Then
                    strElectrodeFile = MelneNorIniFile.MelneNorIniFile.GetINIValue(strIniFileName, "CAMMAN", "ElectrodeFile")
                    strElectrodeExe = MelneNorIniFile.MelneNorIniFile.GetINIValue(strIniFileName, "CAMMAN", "ElectrodeExe")
                    lngMode = CInt(Val(MelneNorIniFile.MelneNorIniFile.GetINIValue(strIniFileName, "CAMMAN", "ElectrodeExeMode")))
                End If
            End If
            ' Without an output path nothing is written or started, even if a program is
            ' configured.
            If strElectrodeFile.Length = 0 Then Exit Sub

            lngMode = clsProcess.GetWindowStyle(lngMode)

            ' ### Selektierte Datensätze in ElecSel schreiben
            MelneNor.UGrid.SelectRow(ug)
            ' Only the file name, part number and the two priorities of each selected row are
            ' kept; the rest of each record is read from the database below.
            Dim elecSel As New DataTable("ElecSel")
            With elecSel
                .Columns.Add("Filename", GetType(System.String))
                .Columns.Add("Partnumber", GetType(System.String))
                .Columns.Add("ElecPriorityPart", GetType(System.Int32))
                .Columns.Add("ElecPriority", GetType(System.Int32))
                ' Primary key
                Dim pk(0) As DataColumn
                ' pk has a single slot, so the key is the first column, Filename. A file selected
                ' twice makes Rows.Add throw, and the outer Catch reports the error.
                For i As Integer = 0 To pk.Length - 1
                    pk(i) = .Columns(i)
                Next
                .PrimaryKey = pk
            End With
            For Each ugr As Infragistics.Win.UltraWinGrid.UltraGridRow In ug.Selected.Rows
                elecSel.Rows.Add(ugr.Cells("Filename").Value, ugr.Cells("Partnumber").Value,
                                 ugr.Cells("ElecPriorityPart").Value, ugr.Cells("ElecPriority").Value)
            Next
            elecSel.AcceptChanges()

            ' With no rows selected, nothing is deleted, written or launched.
            If elecSel.Rows.Count = 0 Then Return

            ' ### Sortieren der Ref.tabelle
            elecSel.DefaultView.Sort = "Partnumber ASC, ElecPriorityPart ASC, ElecPriority ASC, Filename ASC"
            ' ToTable copies the rows in view order, so the loop below sees rows grouped by part
            ' number. The sort follows the table's CaseSensitive setting, false by default, which
            ' agrees with the ToLower comparison used for grouping.
            elecSel = elecSel.DefaultView.ToTable

            ' ### Temporäre Datei löschen wenn vorhanden
            If System.IO.File.Exists(strElectrodeFile) Then
                ' The previous file is deleted before any query runs, so if a query then fails,
                ' the old content is gone and no new file is written.
                EvteVik.EvteVik.FileDelete(strElectrodeFile, False)
            End If

            ' Connection
            Dim dbCnn As Common.DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr

            ' ### Connection open
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim cmd As Common.DbCommand = _dbDc.Pf.CreateCommand
            Dim dbDataReader As Common.DbDataReader = Nothing

            ' ### Temporäre Datei schreiben
            Dim sb As New System.Text.StringBuilder
            Dim strPartnumber As String = ""
            ' The Finally closes the reader and the connection however the loop ends; an exception
            ' still reaches the outer Catch afterwards.
            Try
                For Each r As DataRow In elecSel.Rows
                    Dim strPN As String = r("Partnumber").ToString

                    'Partnummer als Segment schreiben
                    If strPartnumber.ToLower <> strPN.ToLower Then
                        strPartnumber = strPN
                        Dim dtNcData As New DataTable
                        cmd = _dbDc.Pf.CreateCommand
                        cmd.CommandType = CommandType.Text
                        ' Selects the Prt record of the part; only its first row is written,
                        ' because Exit For ends the loop after one section.
                        cmd.CommandText = "SELECT * FROM NCDATA WHERE Partnumber = @Partnumber AND DataType = @DataType"
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Partnumber", DbType.String, strPartnumber))
                        cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@DataType", DbType.Int16,
                                                     JalleLia.enumCamDataType.Prt))
                        cmd.Connection = dbCnn
                        ' ### Fix command
                        BrariTro.clsDbPf.CommandFix(cmd)
                        dbDataReader = cmd.ExecuteReader()
                        dtNcData.Load(dbDataReader)
                        dbDataReader.Close()

                        For Each r2 As DataRow In dtNcData.Rows
                            ' Segmentnamen schreiben
                            sb.AppendLine("[" & r2("Filename").ToString & "]")
                            ' Datensätze schreiben
                            For Each col As DataColumn In dtNcData.Columns
                                Dim strField As String = col.ColumnName
                                Dim strValue As String = r2(strField).ToString
                                ' Each CRLF inside a value is followed by the field name and an
                                ' equals sign, so continuation lines keep the key. A field Notes
                                ' holding the lines a and b is written as Notes=a followed by
                                ' Notes=b.
                                strValue = strValue.Replace(vbCrLf, vbCrLf & strField & "=")
                                sb.AppendLine(strField & "=" & strValue)
                            Next
                            sb.AppendLine("")
                            Exit For
                        Next
                    End If

                    'Elektrode-Referenzdatei schreiben
                    Dim strFilename As String = r("Filename").ToString
                    Dim dtData As New DataTable
                    cmd = _dbDc.Pf.CreateCommand
                    cmd.CommandType = CommandType.Text
                    ' The file's own records are fetched by Filename alone, with no DataType
                    ' filter, and every matching row is written as its own section.
                    cmd.CommandText = "SELECT * FROM NCDATA WHERE Filename = @Filename"
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(_dbDc.Pf, "@Filename", DbType.String, strFilename))
                    cmd.Connection = dbCnn
                    ' ### Fix command
                    BrariTro.clsDbPf.CommandFix(cmd)
                    dbDataReader = cmd.ExecuteReader()
                    dtData.Load(dbDataReader)
                    dbDataReader.Close()

                    For Each r2 As DataRow In dtData.Rows
                        ' Segmentnamen schreiben
                        sb.AppendLine("[" & r2("Filename").ToString & "]")
                        ' Datensätze schreiben
                        For Each col As DataColumn In dtData.Columns
                            Dim strField As String = col.ColumnName
                            Dim strValue As String = r2(strField).ToString
                            strValue = strValue.Replace(vbCrLf, vbCrLf & strField & "=")
                            sb.AppendLine(strField & "=" & strValue)
                        Next
                        sb.AppendLine("")
                    Next

                Next

            Finally
                If dbDataReader IsNot Nothing AndAlso Not dbDataReader.IsClosed Then dbDataReader.Close()
                ' ### Connection close
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            End Try

            ' ### Write txtFile
            MelneNor.TxtFile.Write(strElectrodeFile, sb.ToString, False)

            ' ### Programm Electrode aufrufen
            If strElectrodeExe <> "" Then
                ' Every $(FullFile) in the command line, in any letter case, is replaced by the
                ' output path; a count of -1 means all occurrences.
                strElectrodeExe = Replace(strElectrodeExe, "$(FullFile)", strElectrodeFile, 1, -1, CompareMethod.Text)
                Dim dic As Collections.Specialized.StringDictionary = clsPeps.GetPrgCallDic(strElectrodeExe)
                ' The filename and args entries of the dictionary built from the command line are
                ' handed to ShellNew together with the window style worked out above.
                clsGlobal.Pro.ShellNew(dic.Item("filename"), dic.Item("args"), lngMode)
            End If

        Catch ex As Exception
            ' Unlike the query methods, which rethrow, this method ends any error here with a
            ' message box showing the full exception text.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
