' Maintains the nesting records of a database whose schema is either one NcData table or separate
' Nest, Data and Extra tables, chosen by the shared NcDataIsTable flag that every query builder
' reads. The entry points for programs, orders and assemblies are NstPrgUpdate, NstPrgDelete,
' NstOrdUpdate, NstAsmUpdate and NstStatus. Each creates a connection from a provider factory and
' connection string, then hands it to helpers that recompute per-order part totals, rebuild
' readable and delimited comment texts, set Validuntil and move NestStatus between the values 0 to
' 7. The helpers open the passed connection when it is closed, and most close it when done, so a
' caller that chains several of them sees the connection reopened each time. Every write runs as a
' single command in its own transaction, and the update routines catch errors and show them in a
' message box instead of passing them up. The remaining functions parse the part comparison rules,
' sheet names and layout column keys.
Imports MelneNor.Text
Imports EvteVik.EvteVik
Imports BrariTro

Public Class clsNst
    ''' <summary>
    ''' Shared for the whole process and read by every query builder here. True targets the single
    ''' NcData table for program, part, order and sheet records; False targets the split Nest, Data
    ''' and Extra tables. Nothing in this class assigns it, so it must be set before any of these
    ''' methods run, and changing it between calls mixes the two schemas.
    ''' </summary>
    Public Shared NcDataIsTable As Boolean

    ''' <summary>
    ''' Returns False without reading any setting when LicenseNst is False; otherwise returns the
    ''' NstMode setting read by StA, with False as its default. NstPrgDelete returns early when this
    ''' is False, so without the license no program rows are deleted.
    ''' </summary>
    Public Shared Function GetNstMode() As Boolean
        If LicenseNst = False Then
            GetNstMode = False
        Else
            GetNstMode = StA("NstMode", False)
        End If
    End Function

    Public Sub NestSheetOpenMacro()

    End Sub

    ''' <summary>
    ''' Returns one string of three parts joined by semicolons: the path of the ini file, the
    ''' project value read from the environment file, and the fixed key DFLT_NESTGAP. Example: an
    ''' environment file with project=Sheet1 and neither a pepsini= nor an ini= line yields the
    ''' Windows directory plus \Peps.ini, then ;Sheet1;DFLT_NESTGAP. The ini file itself is never
    ''' opened here.
    ''' </summary>
    Public Shared Function GetDfltNestGap(sEnv As String, sDirPeps As String) As String
        Dim strRet As String = "DFLT_NESTGAP"
        Dim strNstSec As String
        Dim strPepsIni As String

        ' read the project from the environment file
        strNstSec = MelneNor.TxtFile.ReadLine(sEnv, "project=")
        '           look for a PEPSINI in the environment file
        strPepsIni = MelneNor.TxtFile.ReadLine(sEnv, "pepsini=")
        ' The pepsini= key takes precedence; ini= is consulted only when pepsini= gave no text.
        If strPepsIni.Length = 0 Then
            strPepsIni = MelneNor.TxtFile.ReadLine(sEnv, "ini=")
        End If
        ' With neither key present, the fallback is Peps.ini in the Windows directory and the
        ' existence checks below are skipped, so that path is returned even when the file does not
        ' exist.
        If strPepsIni.Length = 0 Then
            strPepsIni = Environ("WinDir") & "\Peps.ini"
        Else
            ' Environment.ExpandEnvironmentVariables leaves unknown variable names as they are. A
            ' %commondocs% token that is not defined in the environment therefore survives this
            ' step and is replaced with ComDocsDir() in the next one, matched regardless of case.
            If strPepsIni.IndexOf("%") > -1 Then
                strPepsIni = Environment.ExpandEnvironmentVariables(strPepsIni)
            End If
            If strPepsIni.IndexOf("%commondocs%", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                strPepsIni = Vb6Replace(strPepsIni, "%commondocs%", ComDocsDir(), , , StringComparison.CurrentCultureIgnoreCase)
            End If
            ' The configured value is kept before any directory is prefixed, so the
            ' Windows-directory fallback combines with the name as written rather than with the
            ' sDirPeps-prefixed path. Example: pepsini=Peps.ini, when not found as given, is tried
            ' as sDirPeps plus Peps.ini and then as WINDIR plus Peps.ini. The last candidate is
            ' returned whether or not it exists.
            Dim strPepsIniRel As String = strPepsIni
            If Not System.IO.File.Exists(strPepsIni) Then
                strPepsIni = PathCombine(sDirPeps, strPepsIni)
            End If
            If Not System.IO.File.Exists(strPepsIni) Then
                strPepsIni = PathCombine(Environment.GetEnvironmentVariable("WINDIR"), strPepsIniRel)
            End If
        End If

        GetDfltNestGap = strPepsIni & ";" & strNstSec & ";" & strRet

    End Function

    ''' <summary>
    ''' Removes every NestCfgSheet row and every NestCfgOrd row for one pair of workstation id and
    ''' user id. The two deletes run in separate transactions, sheet rows first, so a failure in the
    ''' second leaves the sheet deletion committed. Returns True after both succeed. On an exception
    ''' it shows the error text and, with no Return on that path, yields the Boolean default False.
    ''' The connection is opened if closed and is closed at the end even when the caller had opened
    ''' it.
    ''' </summary>
    Public Shared Function NstCfgOrdDel(ByRef dbCnn As System.Data.Common.DbConnection, strWsId As String, strUserId As String) As Boolean
        Try
            Dim strSql As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing
            Dim dbTra As System.Data.Common.DbTransaction = Nothing
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            strSql = "DELETE FROM NestCfgSheet WHERE CfgSheetWsId = @CfgSheetWsId AND CfgSheetUserId = @CfgSheetUserId"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CfgSheetWsId", DbType.String, 50, strWsId))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CfgSheetUserId", DbType.String, 50, strUserId))
            clsDbPf.CommandFix(dbCmd)

            ' Commit makes this delete permanent before the NestCfgOrd delete is prepared. The
            ' inner Catch rolls back only this statement and rethrows to the outer handler, so the
            ' second delete is then skipped.
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            strSql = "DELETE FROM NestCfgOrd WHERE CfgOrdWsId = @CfgOrdWsId AND CfgOrdUserId = @CfgOrdUserId"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CfgOrdWsId", DbType.String, 50, strWsId))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CfgOrdUserId", DbType.String, 50, strUserId))
            clsDbPf.CommandFix(dbCmd)

            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the NestPrg rows of one program file and then recomputes every order that had parts
    ''' on that program. It runs only when nesting mode is on, the file name is non-empty and the
    ''' data type is Prg; in every other case it returns silently. It owns its connection, created
    ''' from dbPf and sCnnStr and disposed in Finally, while each order recomputation opens a
    ''' further connection of its own.
    ''' </summary>
    Public Shared Sub NstPrgDelete(ByRef dbPf As System.Data.Common.DbProviderFactory, ByRef sCnnStr As String, sPrg As String, iNcDataType As JalleLia.enumCamDataType)
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            Dim strSql As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing
            If GetNstMode() = False Then
                Return
            End If
            If sPrg.Length = 0 Then
                Return
            End If
            If iNcDataType <> JalleLia.enumCamDataType.Prg Then
                Return
            End If
            dbCnn = dbPf.CreateConnection
            dbCnn.ConnectionString = sCnnStr
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            ' The affected order file names are read from NestPrgPrt before anything is removed,
            ' so the list is fixed first. DataTable.Load copies all rows into memory, which also
            ' releases the reader before the next command runs on the same connection.
            strSql = "SELECT DISTINCT p.PrgOrdFilename FROM NestPrgPrt AS p Where p.PrgFilename = @Filename"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            Dim dtPrg As New DataTable("Tmp")
            dtPrg.Load(dbCmd.ExecuteReader)
            dtPrg.AcceptChanges()

            ' Only NestPrg is deleted here. The order total queries in NstOrdCountUpdate
            ' inner-join NestPrg to NestPrgPrt, so the deleted program's NestPrgPrt rows no longer
            ' add to the recomputed order sums even if they stay in that table.
            strSql = "DELETE FROM NestPrg WHERE PrgFilename = @Filename"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)

            Dim dbTra As System.Data.Common.DbTransaction
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            ' Each distinct order gets a full NstOrdUpdate pass: totals, order comments,
            ' Validuntil and NestStatus. Ord is passed explicitly, so NstOrdUpdate gets past its
            ' type check whatever type this method was called with.
            For Each drPrg As DataRow In dtPrg.Rows
                Dim strOrd As String = CStr(NZ(drPrg.Item("PrgOrdFilename"), ""))
                NstOrdUpdate(dbPf, sCnnStr, strOrd, JalleLia.enumCamDataType.Ord)
            Next

            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If dbCnn IsNot Nothing Then
                dbCnn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes everything derived for one order file. For each part and assembly pair listed in
    ''' NestOrd it refreshes the planned, produced and waste totals. It then rebuilds the order
    ''' comments, sets Validuntil and the NestStatus bit of value 1 through NstOrdStatusSet, and
    ''' sets the bit of value 4 through NstStatusUpdate. The call order matters, because
    ''' NstOrdStatusSet compares OrdPrtPrgCount and OrdPrtProCount, which NstOrdCountUpdate has just
    ''' written. The connection is created here, passed to each helper and disposed in Finally.
    ''' </summary>
    Public Shared Sub NstOrdUpdate(ByRef dbPf As System.Data.Common.DbProviderFactory, ByRef sCnnStr As String, sOrd As String, iNcDataType As JalleLia.enumCamDataType)
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            If sOrd.Length = 0 Then
                Return
            End If
            ' LoadDataRowsAdd runs before the type check, so it is called for any non-empty name
            ' even when the rest of the method is skipped because the type is not Ord.
            LoadDataRowsAdd(sOrd)
            If iNcDataType <> JalleLia.enumCamDataType.Ord Then
                Return
            End If

            dbCnn = dbPf.CreateConnection
            dbCnn.ConnectionString = sCnnStr
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If
            Dim strSql As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing
            strSql = "SELECT o.OrdFilename, o.OrdPrtFilename, o.OrdAsmFilename FROM NestOrd AS o Where o.OrdFilename = @OrdFilename"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdFilename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            Dim dtPrg As New DataTable("NestOrd")
            dtPrg.Load(dbCmd.ExecuteReader)
            dtPrg.AcceptChanges()

            ' Each NestOrd row is keyed by order, part and assembly file names, and the total
            ' update receives all three so it can match NestPrgPrt rows on each of them.
            ' NstOrdCountUpdate closes the connection when it finishes; the next helper reopens
            ' it, because each one checks for the Closed state first.
            For Each drPrg As DataRow In dtPrg.Rows
                Dim strO As String = CStr(NZ(drPrg.Item("OrdFilename"), ""))
                Dim strP As String = CStr(NZ(drPrg.Item("OrdPrtFilename"), ""))
                Dim strA As String = CStr(NZ(drPrg.Item("OrdAsmFilename"), ""))
                NstOrdCountUpdate(dbCnn, strO, strP, strA)
            Next

            NstOrdCommentUpdate(dbCnn, sOrd)
            NstOrdStatusSet(dbCnn, sOrd)
            NstStatusUpdate(dbCnn, sOrd, iNcDataType)

            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If dbCnn IsNot Nothing Then
                dbCnn.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes three totals for one order, part and assembly triple and stores them in the
    ''' matching NestOrd row. OrdPrtPrgCount is the sum of PrgPrtSum over every program containing
    ''' the triple. OrdPrtProCount is the same sum limited to programs whose NestPrgCount equals
    ''' NestPrgProCount. OrdPrtWaste is the sum of PrgPrtWaste. A program counts only when it has
    ''' both a NestPrg row and a Nest or NcData row under its file name, because all three queries
    ''' use inner joins.
    ''' </summary>
    Public Shared Sub NstOrdCountUpdate(ByRef dbCnn As System.Data.Common.DbConnection, ByRef sOrd As String, ByRef sPrt As String, ByRef sAsm As String)
        Try

            Dim strSql As String = ""
            Dim lPrtPrgCount As Long = 0
            Dim lPrtProCount As Long = 0
            Dim lPrtWaste As Long = 0
            Dim dbCmd As System.Data.Common.DbCommand = Nothing

            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            ' The two branches differ only in the table that holds NestPrgCount and
            ' NestPrgProCount: NcData when NcDataIsTable is set, Nest otherwise. With no matching
            ' rows the SQL SUM is NULL; the result is passed through NZ with 0 as its second
            ' argument before CLng.
            If NcDataIsTable Then
                strSql = "SELECT SUM(t3.PrgPrtSum) as Result FROM NcData AS t1 INNER JOIN (NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename WHERE t3.PrgOrdFilename = @PrgOrdFilename and  t3.PrgPrtFilename = @PrgPrtFilename and  t3.PrgAsmFilename = @PrgAsmFilename"
            Else
                strSql = "SELECT SUM(t3.PrgPrtSum) as Result FROM Nest AS t1 INNER JOIN (NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename WHERE t3.PrgOrdFilename = @PrgOrdFilename and  t3.PrgPrtFilename = @PrgPrtFilename and  t3.PrgAsmFilename = @PrgAsmFilename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgOrdFilename", DbType.String, 225, sOrd))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgPrtFilename", DbType.String, 225, sPrt))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgAsmFilename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            lPrtPrgCount = CLng(NZ(dbCmd.ExecuteScalar, 0))

            If NcDataIsTable Then
                strSql = "SELECT t3.PrgPrtSum, t1.NestPrgCount, t1.NestPrgProCount FROM NcData AS t1 INNER JOIN " & _
                    "(NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename " & _
                    "WHERE t3.PrgOrdFilename = @PrgOrdFilename and " & _
                    "t3.PrgPrtFilename = @PrgPrtFilename and " & _
                    "t3.PrgAsmFilename = @PrgAsmFilename"
            Else
                strSql = "SELECT t3.PrgPrtSum, t1.NestPrgCount, t1.NestPrgProCount FROM Nest AS t1 INNER JOIN " & _
                    "(NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename " & _
                    "WHERE t3.PrgOrdFilename = @PrgOrdFilename and " & _
                    "t3.PrgPrtFilename = @PrgPrtFilename and " & _
                    "t3.PrgAsmFilename = @PrgAsmFilename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgOrdFilename", DbType.String, 225, sOrd))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgPrtFilename", DbType.String, 225, sPrt))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgAsmFilename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            Dim dtPrg As New DataTable()
            dtPrg.Load(dbCmd.ExecuteReader)
            ' The produced total is summed in memory. Each row's PrgPrtSum is added only when its
            ' program's NestPrgCount equals NestPrgProCount, the same condition the comment
            ' builders show as Manufactured. Example: program A with PrgPrtSum 10 and counts 3 and
            ' 3, plus program B with PrgPrtSum 5 and counts 2 and 1, give a planned total of 15
            ' and a produced total of 10.
            For Each drPrg As Object In dtPrg.Rows
                Dim PrgPrtSum As Long = CLng(NZ(drPrg.item("PrgPrtSum"), 0))
                Dim NestPrgCount As Long = CLng(NZ(drPrg.item("NestPrgCount"), 0))
                Dim NestPrgProCount As Long = CLng(NZ(drPrg.item("NestPrgProCount"), 0))
                If NestPrgCount = NestPrgProCount Then
                    lPrtProCount += PrgPrtSum
                End If
            Next

            If NcDataIsTable Then
                strSql = "SELECT SUM(t3.PrgPrtWaste) as Result FROM NcData AS t1 INNER JOIN (NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename WHERE t3.PrgOrdFilename = @PrgOrdFilename and  t3.PrgPrtFilename = @PrgPrtFilename and  t3.PrgAsmFilename = @PrgAsmFilename"
            Else
                strSql = "SELECT SUM(t3.PrgPrtWaste) as Result FROM Nest AS t1 INNER JOIN (NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename WHERE t3.PrgOrdFilename = @PrgOrdFilename and  t3.PrgPrtFilename = @PrgPrtFilename and  t3.PrgAsmFilename = @PrgAsmFilename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgOrdFilename", DbType.String, 225, sOrd))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgPrtFilename", DbType.String, 225, sPrt))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgAsmFilename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            lPrtWaste = CLng(NZ(dbCmd.ExecuteScalar, 0))

            ' The three totals are held as Long but bound as Int32 parameters. The WHERE clause
            ' names all three file names, so a NestOrd row for the same order and part under a
            ' different assembly keeps its own totals.
            strSql = "UPDATE NestOrd SET " & _
                "OrdPrtPrgCount = @OrdPrtPrgCount, " & _
                "OrdPrtProCount = @OrdPrtProCount, " & _
                "OrdPrtWaste = @OrdPrtWaste " & _
                "WHERE OrdFilename=@OrdFilename AND " & _
                "OrdPrtFilename=@OrdPrtFilename AND " & _
                "OrdAsmFilename=@OrdAsmFilename"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdPrtPrgCount", DbType.Int32, lPrtPrgCount))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdPrtProCount", DbType.Int32, lPrtProCount))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdPrtWaste", DbType.Int32, lPrtWaste))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdFilename", DbType.String, 225, sOrd))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdPrtFilename", DbType.String, 225, sPrt))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdAsmFilename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            Dim dbTra As System.Data.Common.DbTransaction
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try
            ' This closes the connection the caller passed in; callers that continue on it rely on
            ' the next helper reopening it.
            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds two texts for one program file and writes them to the program's records.
    ''' DataComment is a fixed-width table of the program's order, part and assembly lines with
    ''' count, waste and a produced flag. NestComment is a delimited text built by
    ''' GetPrgNestComment0, or by GetPrgNestComment1 when the NstPrgNestComment template setting is
    ''' non-blank. The passed connection is opened if needed and closed in Finally, also after an
    ''' error, which the Catch reports in a message box.
    ''' </summary>
    Public Shared Sub NstPrgCommentUpdate(ByRef dbCnn As System.Data.Common.DbConnection, ByRef sPrg As String)
        Try
            LoadDataRowsAdd(sPrg)
            ' The NestCommentDivider setting separates the fields of the delimited NestComment
            ' text, and a blank setting falls back to a vertical bar. The fixed-width DataComment
            ' always uses a vertical bar (str1) between its columns, whatever this setting holds.
            Dim strNestCommentDivider As String = StA("NestCommentDivider", "|")
            If strNestCommentDivider.Length = 0 Then
                strNestCommentDivider = "|"
            End If

            Dim strSql As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing

            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            Dim strH As String = ""
            Dim strD1 As String = ""
            Dim strD2 As String()
            strD1 = strNestCommentDivider
            Dim strCmp As String = ""
            Dim str1 As String = ""
            Dim strCap As String()
            Dim strPad As String()
            Dim lLen As Long()

            str1 = "|"
            strD2 = New String(5) {}
            strD2(0) = "Order"
            strD2(1) = "Part"
            strD2(2) = "Assembly"
            strD2(3) = "Count"
            strD2(4) = "Waste"
            strD2(5) = "Manufactured"
            strH = Join(strD2, strD1)

            ' Rm.GetString is called with default texts padded with asterisks. The full length,
            ' asterisks included, sets the column width; the asterisks are then stripped from the
            ' visible caption. Example: Anzahl* gives width 7 and the caption Anzahl plus one
            ' space, and Fertig*** gives width 9. An empty text falls back to width 30 for the
            ' three name columns or 10 for the number columns, with the English header word as
            ' caption.
            strCap = New String(5) {}
            strCap(0) = Rm.GetString("MSG_InfoNestCommentOrd", "Auftrag****************************")
            strCap(1) = Rm.GetString("MSG_InfoNestCommentPrt", "Teil*******************************")
            strCap(2) = Rm.GetString("MSG_InfoNestCommentAsm", "Zusammenbau************************")
            strCap(3) = Rm.GetString("MSG_InfoNestCommentPrtCount", "Anzahl*")
            strCap(4) = Rm.GetString("MSG_InfoNestCommentPrtWaste", "Aussch.")
            strCap(5) = Rm.GetString("MSG_InfoNestCommentPro", "Fertig***")
            lLen = New Long(5) {}
            lLen(0) = IIf(Len(strCap(0)) = 0, 30, strCap(0).Length)
            lLen(1) = IIf(Len(strCap(1)) = 0, 30, strCap(1).Length)
            lLen(2) = IIf(Len(strCap(2)) = 0, 30, strCap(2).Length)
            lLen(3) = IIf(Len(strCap(3)) = 0, 10, strCap(3).Length)
            lLen(4) = IIf(Len(strCap(4)) = 0, 10, strCap(4).Length)
            lLen(5) = IIf(Len(strCap(5)) = 0, 10, strCap(5).Length)
            strCap(0) = IIf(Len(strCap(0)) = 0, "Order", Replace(strCap(0), "*", ""))
            strCap(1) = IIf(Len(strCap(1)) = 0, "Part", Replace(strCap(1), "*", ""))
            strCap(2) = IIf(Len(strCap(2)) = 0, "Assembly", Replace(strCap(2), "*", ""))
            strCap(3) = IIf(Len(strCap(3)) = 0, "Count", Replace(strCap(3), "*", ""))
            strCap(4) = IIf(Len(strCap(4)) = 0, "Waste", Replace(strCap(4), "*", ""))
            strCap(5) = IIf(Len(strCap(5)) = 0, "Manufactured", Replace(strCap(5), "*", ""))
            strPad = New String(5) {}
            ' PadRight only lengthens. A value longer than its column keeps its full length and
            ' pushes the following columns to the right; nothing is truncated.
            strPad(0) = strCap(0).ToString.PadRight(lLen(0), " ")
            strPad(1) = strCap(1).ToString.PadRight(lLen(1), " ")
            strPad(2) = strCap(2).ToString.PadRight(lLen(2), " ")
            strPad(3) = strCap(3).ToString.PadRight(lLen(3), " ")
            strPad(4) = strCap(4).ToString.PadRight(lLen(4), " ")
            strPad(5) = strCap(5).ToString.PadRight(lLen(5), " ")
            strCmp = Join(strPad, str1)
            ' A second line of dashes, as wide as each column, separates the captions from the
            ' data lines. strPad is then reused for every data row.
            strPad(0) = "".PadRight(lLen(0), "-")
            strPad(1) = "".PadRight(lLen(1), "-")
            strPad(2) = "".PadRight(lLen(2), "-")
            strPad(3) = "".PadRight(lLen(3), "-")
            strPad(4) = "".PadRight(lLen(4), "-")
            strPad(5) = "".PadRight(lLen(5), "-")
            strCmp = strCmp & vbCrLf & Join(strPad, str1)

            ' Rows are joined as in NstOrdCountUpdate but filtered by this program's own file
            ' name, and sorted by order, part and assembly. Manufactured is NestPrgCount minus
            ' NestPrgProCount, so it is 0 when the two counters are equal.
            If NcDataIsTable Then
                strSql = "SELECT t3.PrgOrdFilename, t3.PrgPrtFilename, t3.PrgAsmFilename, t3.PrgPrtSum, " &
                        "t3.PrgPrtWaste,  (t1.NestPrgCount - t1.NestPrgProCount) as Manufactured" &
                        " FROM NcData AS t1 INNER JOIN " &
                        "(NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename " &
                        "WHERE t1.Filename = @Filename " &
                        "ORDER BY t3.PrgOrdFilename, t3.PrgPrtFilename, t3.PrgAsmFilename"
            Else
                strSql = "SELECT t3.PrgOrdFilename, t3.PrgPrtFilename, t3.PrgAsmFilename, t3.PrgPrtSum, " &
                        "t3.PrgPrtWaste,  (t1.NestPrgCount - t1.NestPrgProCount) as Manufactured" &
                        " FROM Nest AS t1 INNER JOIN " & _
                        "(NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename " & _
                        "WHERE t1.Filename = @Filename " &
                        "ORDER BY t3.PrgOrdFilename, t3.PrgPrtFilename, t3.PrgAsmFilename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)

            Dim dtPrg As New DataTable("Tmp")
            dtPrg.Load(dbCmd.ExecuteReader)
            dtPrg.AcceptChanges()

            For Each drPrg As DataRow In dtPrg.Rows
                strD2(0) = CStr(NZ(drPrg.Item("PrgOrdFilename"), ""))
                strD2(1) = CStr(NZ(drPrg.Item("PrgPrtFilename"), ""))
                strD2(2) = CStr(NZ(drPrg.Item("PrgAsmFilename"), ""))
                strD2(3) = CStr(NZ(drPrg.Item("PrgPrtSum"), 0))
                strD2(4) = CStr(NZ(drPrg.Item("PrgPrtWaste"), 0))
                ' The displayed flag inverts that difference: 1 when it is 0, otherwise 0.
                ' Example: counts 4 and 4 give 1; counts 4 and 3 give 0.
                If NZ(drPrg.Item("Manufactured"), 0) = 0 Then
                    strD2(5) = "1"
                Else
                    strD2(5) = "0"
                End If
                strH = strH & vbCrLf & Join(strD2, strD1)
                strPad(0) = strD2(0).ToString.PadRight(lLen(0), " ")
                strPad(1) = strD2(1).ToString.PadRight(lLen(1), " ")
                strPad(2) = strD2(2).ToString.PadRight(lLen(2), " ")
                strPad(3) = strD2(3).ToString.PadRight(lLen(3), " ")
                strPad(4) = strD2(4).ToString.PadRight(lLen(4), " ")
                strPad(5) = strD2(5).ToString.PadRight(lLen(5), " ")
                strCmp = strCmp & vbCrLf & Join(strPad, str1)
            Next

            ' The readable table goes to DataComment of the Data table, or of NcData when
            ' NcDataIsTable is set.
            If NcDataIsTable Then
                strSql = "UPDATE NcData SET DataComment = @DataComment WHERE Filename=@Filename"
            Else
                strSql = "UPDATE Data SET DataComment = @DataComment WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@DataComment", strCmp))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)

            Dim dbTra As System.Data.Common.DbTransaction
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            Dim strNestComment As String = ""
            ' A blank NstPrgNestComment setting selects the fixed layout of GetPrgNestComment0;
            ' any other text is treated as a template and expanded by GetPrgNestComment1. Both
            ' receive the divider, so their field separators match the setting.
            If StA("NstPrgNestComment", "").ToString.Trim.Length = 0 Then
                strNestComment = GetPrgNestComment0(dbCnn, sPrg, strD1)
            Else
                strNestComment = GetPrgNestComment1(dbCnn, sPrg, strD1)
            End If

            If NcDataIsTable Then
                strSql = "UPDATE NcData SET NestComment = @NestComment WHERE Filename=@Filename"
            Else
                strSql = "UPDATE Nest SET NestComment = @NestComment WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestComment", strNestComment))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)

            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' The Finally reads dbCnn.State, so a connection object must be passed in. It closes
            ' the connection on both the success path and the error path.
            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the default NestComment for a program. It starts with a Divider= line, then writes
    ''' the Program, Count, File and Sheet lines of each distinct program row. After that comes one
    ''' Part= line per NestPrgPrt row, with eight fields joined by sD1: part number, part file,
    ''' count, order number, order file, order name, part name and assembly file. Example with
    ''' divider |: Part=P-1|P1|12|A-7|O7|Order 7|Bracket|_ . Both queries use the connection as
    ''' given, without opening or closing it.
    ''' </summary>
    Public Shared Function GetPrgNestComment0(ByRef dbCnn As System.Data.Common.DbConnection, ByRef sPrg As String, sD1 As String) As String
        Dim strSql As String = Nothing
        Dim dbCmd As System.Data.Common.DbCommand = Nothing
        Dim dtPrg As DataTable = Nothing
        Dim strRet As String = "Divider=" & sD1

        If NcDataIsTable Then
            strSql = "SELECT DISTINCT d.Name, p.PrgCount, p.PrgFilename, p.PrgShtFilename " &
                "FROM NcData AS d " &
                "INNER JOIN NestPrg AS p ON d.Filename = p.PrgFilename " &
                "WHERE p.PrgFilename=@Filename"
        Else
            strSql = "SELECT DISTINCT d.Name, p.PrgCount, p.PrgFilename, p.PrgShtFilename " &
                "FROM Data AS d " &
                "INNER JOIN NestPrg AS p ON d.Filename = p.PrgFilename " &
                "WHERE p.PrgFilename=@Filename"
        End If
        dbCmd = dbCnn.CreateCommand
        dbCmd.CommandText = strSql
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
        clsDbPf.CommandFix(dbCmd)

        dtPrg = New DataTable("Tmp")
        dtPrg.Load(dbCmd.ExecuteReader)
        dtPrg.AcceptChanges()
        ' DISTINCT over name, count, file and sheet collapses the NestPrg rows of one program, one
        ' per part, into a single block when those four values agree. A program whose rows name
        ' several sheets yields one block per sheet.
        For Each drPrg As DataRow In dtPrg.Rows
            Dim strName As String = CStr(NZ(drPrg.Item("Name"), ""))
            strRet &= vbCrLf & "Program=" & CStr(NZ(drPrg.Item("Name"), ""))
            strRet &= vbCrLf & "Count=" & CStr(NZ(drPrg.Item("PrgCount"), ""))
            strRet &= vbCrLf & "File=" & CStr(NZ(drPrg.Item("PrgFilename"), ""))
            strRet &= vbCrLf & "Sheet=" & CStr(NZ(drPrg.Item("PrgShtFilename"), ""))
        Next

        ' Data, or NcData, is joined twice under two aliases: once as the part record, matched on
        ' the part file name, and once as the order record, matched on the order file name. Parts
        ' whose part record or order record is missing drop out, because both joins are inner
        ' joins.
        If NcDataIsTable Then
            strSql = "SELECT prt.PARTNUMBER , prt.FILENAME, prg.PRGPRTSUM, ord.ORDERNUMBER, prg.PRGORDFILENAME, ord.NAME as OrdName, prt.NAME as PrtName, prg.PRGASMFILENAME  as AsmName " &
                     "FROM (NcData AS prt INNER JOIN NestPrgPrt AS prg ON prt.FILENAME = prg.PRGPRTFILENAME) " &
                     "INNER JOIN NcData AS ord ON prg.PRGORDFILENAME = ord.FILENAME " &
                     "WHERE prg.PrgFilename=@Filename"
        Else
            strSql = "SELECT prt.PARTNUMBER , prt.FILENAME, prg.PRGPRTSUM, ord.ORDERNUMBER, prg.PRGORDFILENAME, ord.NAME as OrdName, prt.NAME as PrtName, prg.PRGASMFILENAME  as AsmName " &
                     "FROM (Data AS prt INNER JOIN NestPrgPrt AS prg ON prt.FILENAME = prg.PRGPRTFILENAME) " &
                     "INNER JOIN Data AS ord ON prg.PRGORDFILENAME = ord.FILENAME " &
                     "WHERE prg.PrgFilename=@Filename"
        End If
        dbCmd = dbCnn.CreateCommand
        dbCmd.CommandText = strSql
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
        clsDbPf.CommandFix(dbCmd)

        dtPrg = New DataTable("Tmp")
        dtPrg.Load(dbCmd.ExecuteReader)
        dtPrg.AcceptChanges()
        Dim strMapTmp As String
        For Each drPrg As DataRow In dtPrg.Rows
            strMapTmp = "Part=" & CStr(NZ(drPrg.Item("PartNumber"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("Filename"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("PrgPrtSum"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("ORDERNUMBER"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("PrgOrdFilename"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("OrdName"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("PrtName"), "")) _
                & sD1 & CStr(NZ(drPrg.Item("AsmName"), ""))
            ' Removing CR-LF pairs keeps each part on a single line of the line-oriented text.
            ' Only the CR-LF pair is removed, not a lone CR or LF.
            strMapTmp = Replace(strMapTmp, vbCrLf, "")
            strRet &= vbCrLf & strMapTmp
        Next
        GetPrgNestComment0 = strRet
    End Function

    ''' <summary>
    ''' Expands the NstPrgNestComment template for one program. A placeholder $(GROUP.COLUMN) names
    ''' a column of NestPrg, NestPrgPrt or NestOrd. Through the groups NCDATAPRG, NCDATAPRT,
    ''' NCDATAORD, NCDATASHT and NCDATAASM it can also name a column of the NcData record of the
    ''' program, its parts, orders, sheet or assemblies. Each table is queried once for just the
    ''' named columns. A Part= template line is repeated for every NestPrgPrt row, Header= and
    ''' Caption= lines are completed with column keys and captions, and other lines are filled from
    ''' the program-level rows. Placeholders still left over are erased at the end.
    ''' </summary>
    Public Shared Function GetPrgNestComment1(ByRef dbCnn As System.Data.Common.DbConnection, ByRef sPrg As String, sD1 As String) As String
        Dim strSql As String = Nothing
        Dim dbCmd As System.Data.Common.DbCommand = Nothing
        Dim drPrg As DataRow = Nothing
        Dim dcCol As DataColumn = Nothing
        Dim strVal As String = ""
        Dim strNestPrgNestComment As String = StA("NstPrgNestComment", "")

        Dim hsPrg As New HashSet(Of String)
        Dim hsNestPrg As New HashSet(Of String)
        Dim hsNestPrgPrt As New HashSet(Of String)
        Dim hsNestOrd As New HashSet(Of String)
        Dim hsNcDataPrg As New HashSet(Of String)
        Dim hsNcDataPrt As New HashSet(Of String)
        Dim hsNcDataOrd As New HashSet(Of String)
        Dim hsNcDataSht As New HashSet(Of String)
        Dim hsNcDataAsm As New HashSet(Of String)
        ' These seeded placeholders give each of the eight groups at least one column. Every query
        ' below therefore runs, and every key column used for PrimaryKey and Find is selected,
        ' whatever the template contains. They are also in the final cleanup list, so any of them
        ' left unfilled disappears from the output.
        hsPrg.Add("$(NESTPRG.PRGFILENAME)")
        hsPrg.Add("$(NESTPRG.PRGPRTFILENAME)")
        hsPrg.Add("$(NESTPRG.PRGSHTFILENAME)")
        hsPrg.Add("$(NESTPRGPRT.PRGFILENAME)")
        hsPrg.Add("$(NESTPRGPRT.PRGORDFILENAME)")
        hsPrg.Add("$(NESTPRGPRT.PRGPRTFILENAME)")
        hsPrg.Add("$(NESTPRGPRT.PRGASMFILENAME)")
        hsPrg.Add("$(NESTORD.ORDFILENAME)")
        hsPrg.Add("$(NESTORD.ORDPRTFILENAME)")
        hsPrg.Add("$(NESTORD.ORDASMFILENAME)")
        hsPrg.Add("$(NCDATAPRG.FILENAME)")
        hsPrg.Add("$(NCDATAPRT.FILENAME)")
        hsPrg.Add("$(NCDATAORD.FILENAME)")
        hsPrg.Add("$(NCDATASHT.FILENAME)")
        hsPrg.Add("$(NCDATAASM.FILENAME)")
        FillHashSetParameterFromString(hsPrg, strNestPrgNestComment)

        ' Each placeholder is split at the dot into a group and a column name; for example
        ' $(NCDATAPRT.NAME) adds NAME to hsNcDataPrt. A placeholder whose group is not one of the
        ' eight is not queried and is only removed at the end. The sets are HashSets, so a column
        ' named twice is selected once.
        For Each strPrg As String In hsPrg
            Dim strTn As String() = strPrg.Replace("$(", "").Replace(")", "").Trim.Split(".")
            If strTn(0) = "NESTPRG" Then
                hsNestPrg.Add(strTn(1))
            ElseIf strTn(0) = "NESTPRGPRT" Then
                hsNestPrgPrt.Add(strTn(1))
            ElseIf strTn(0) = "NESTORD" Then
                hsNestOrd.Add(strTn(1))
            ElseIf strTn(0) = "NCDATAPRG" Then
                hsNcDataPrg.Add(strTn(1))
            ElseIf strTn(0) = "NCDATAPRT" Then
                hsNcDataPrt.Add(strTn(1))
            ElseIf strTn(0) = "NCDATAORD" Then
                hsNcDataOrd.Add(strTn(1))
            ElseIf strTn(0) = "NCDATASHT" Then
                hsNcDataSht.Add(strTn(1))
            ElseIf strTn(0) = "NCDATAASM" Then
                hsNcDataAsm.Add(strTn(1))
            End If
        Next

        ' The column lists are joined unquoted into the SELECT text, so every column named in the
        ' template must exist in the table its group queries.
        Dim strNestPrg As String = String.Join(", ", hsNestPrg.ToArray)
        Dim strNestPrgPrt As String = String.Join(", ", hsNestPrgPrt.ToArray)
        Dim strNestOrd As String = String.Join(", ", hsNestOrd.ToArray)
        Dim strNcDataPrg As String = String.Join(", ", hsNcDataPrg.ToArray)
        Dim strNcDataPrt As String = String.Join(", ", hsNcDataPrt.ToArray)
        Dim strNcDataOrd As String = String.Join(", ", hsNcDataOrd.ToArray)
        Dim strNcDataSht As String = String.Join(", ", hsNcDataSht.ToArray)
        Dim strNcDataAsm As String = String.Join(", ", hsNcDataAsm.ToArray)

        Dim dtNestPrg As DataTable = Nothing
        If hsNestPrg.Count > 0 Then
            strSql = String.Format("SELECT {0} FROM NestPrg WHERE PrgFilename=@PrgFilename", strNestPrg)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgFilename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNestPrg = New DataTable("NestPrg")
            With dtNestPrg
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                ' A composite key of program file and part file lets the Part= loop find the sheet
                ' of each part with Rows.Find. Setting PrimaryKey fails if two loaded rows share
                ' that pair.
                .PrimaryKey = {.Columns("PRGFILENAME"), .Columns("PRGPRTFILENAME")}
            End With
        End If

        Dim dtNestPrgPrt As DataTable = Nothing
        If hsNestPrgPrt.Count > 0 Then
            strSql = String.Format("SELECT {0} FROM NestPrgPrt WHERE PrgFilename=@PrgFilename ORDER BY PrgOrdFilename, PrgPrtFilename", strNestPrgPrt)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgFilename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNestPrgPrt = New DataTable("NestPrgPrt")
            With dtNestPrgPrt
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                ' The key is program, order, part and assembly. The ORDER BY fixes the order of
                ' the expanded Part= lines: by order file, then by part file.
                .PrimaryKey = {.Columns("PRGFILENAME"), .Columns("PRGORDFILENAME"), .Columns("PRGPRTFILENAME"), .Columns("PRGASMFILENAME")}
            End With
        End If

        Dim dtNestOrd As DataTable = Nothing
        If hsNestOrd.Count > 0 Then
            ' NestOrd rows are limited to the orders that occur in this program's NestPrgPrt rows.
            ' They are keyed by order, part and assembly, so each NestPrgPrt row finds its own
            ' NestOrd row.
            strSql = String.Format("SELECT {0} FROM NestOrd WHERE OrdFilename IN(SELECT DISTINCT PrgOrdFilename as OrdFilename FROM NestPrgPrt WHERE PrgFilename=@PrgFilename)", strNestOrd)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgFilename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNestOrd = New DataTable("NestOrd")
            With dtNestOrd
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                .PrimaryKey = {.Columns("ORDFILENAME"), .Columns("ORDPRTFILENAME"), .Columns("ORDASMFILENAME")}
            End With
        End If

        Dim dtNcDataPrg As DataTable = Nothing
        If hsNcDataPrg.Count > 0 Then
            strSql = String.Format("SELECT {0} FROM NcData WHERE Filename=@Filename", strNcDataPrg)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNcDataPrg = New DataTable("NcData")
            With dtNcDataPrg
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                .PrimaryKey = {.Columns("FILENAME")}
            End With
        End If

        Dim dtNcDataPrt As DataTable = Nothing
        If hsNcDataPrt.Count > 0 Then
            strSql = String.Format("SELECT {0} FROM NcData WHERE Filename IN(SELECT DISTINCT PrgPrtFilename as Filename FROM NestPrgPrt WHERE PrgFilename=@PrgFilename)", strNcDataPrt)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgFilename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNcDataPrt = New DataTable("NcData")
            With dtNcDataPrt
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                .PrimaryKey = {.Columns("FILENAME")}
            End With
        End If

        Dim dtNcDataOrd As DataTable = Nothing
        If hsNcDataOrd.Count > 0 Then
            strSql = String.Format("SELECT {0} FROM NcData WHERE Filename IN(SELECT DISTINCT PrgOrdFilename as Filename FROM NestPrgPrt WHERE PrgFilename=@PrgFilename)", strNcDataOrd)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgFilename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNcDataOrd = New DataTable("NcData")
            With dtNcDataOrd
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                .PrimaryKey = {.Columns("FILENAME")}
            End With
        End If

        ' The sheet's NcData record is loaded for one sheet only: the PrgShtFilename of the first
        ' NestPrg row. In the Part= loop a sheet record is found only for parts on that same
        ' sheet; any other part gets the sheet error bit 2.
        Dim strSheet As String = ""
        Dim dtNcDataSht As DataTable = Nothing
        If hsNcDataSht.Count > 0 Then
            For Each drPrg In dtNestPrg.Rows
                strSheet = CStr(NZ(drPrg.Item("PrgShtFilename"), ""))
                Exit For
            Next
            strSql = String.Format("SELECT {0} FROM NcData WHERE Filename=@Filename", strNcDataSht)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, strSheet))
            clsDbPf.CommandFix(dbCmd)
            dtNcDataSht = New DataTable("NcData")
            With dtNcDataSht
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                .PrimaryKey = {.Columns("FILENAME")}
            End With
        End If

        Dim dtNcDataAsm As DataTable = Nothing
        If hsNcDataAsm.Count > 0 Then
            strSql = String.Format("SELECT {0} FROM NcData WHERE Filename IN(SELECT DISTINCT PrgAsmFilename as Filename FROM NestPrgPrt WHERE PrgFilename=@PrgFilename AND PrgFilename<>'_')", strNcDataAsm)
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@PrgFilename", DbType.String, 225, sPrg))
            clsDbPf.CommandFix(dbCmd)
            dtNcDataAsm = New DataTable("NcData")
            With dtNcDataAsm
                .Load(dbCmd.ExecuteReader)
                .AcceptChanges()
                .PrimaryKey = {.Columns("FILENAME")}
            End With
        End If

        Dim sb As New System.Text.StringBuilder()
        ' The template is split into lines. A first pass reads only the first Part= line and
        ' collects its placeholders, as uppercase column keys for Header= and as captions for
        ' Caption=. Later Part= lines do not add to either list.
        Dim s() As String = Vb6Split(strNestPrgNestComment, vbCrLf)
        Dim sKey As String = ""
        Dim hsHeader As New HashSet(Of String)
        Dim lsCaption As New List(Of String)
        Dim hsCaption As New HashSet(Of String)
        ' Captions come from a JalleLia.DsNcData dataset after Localize. Each NCDATA column
        ' caption is then overwritten with the Caption of the LayCol row in DsLayCols whose Key
        ' names that column. NESTPRG, NESTPRGPRT and NESTORD placeholders use the captions of the
        ' dataset tables of the same name, and all five NcData groups share the captions of the
        ' NCDATA table.
        Dim dtsNcData As New JalleLia.DsNcData
        dtsNcData.Localize()
        For Each drLayCol As DataRow In DsLayCols.Tables("LayCol").Rows
            dtsNcData.Tables("NCDATA").Columns.Item(drLayCol.Item("Key")).Caption = drLayCol.Item("Caption")
        Next
        For Each str As String In s
            str = str.Trim
            If str.StartsWith("Part=", StringComparison.CurrentCultureIgnoreCase) Then
                FillHashSetParameterFromString(hsCaption, str)
                For Each strCap As String In hsCaption
                    strCap = strCap.Replace("$(", "").Replace(")", "").Trim.ToUpper
                    hsHeader.Add(strCap)
                    Dim strTn As String() = strCap.Split(".")
                    Select Case strTn(0)
                        Case "NESTPRG" : lsCaption.Add(dtsNcData.Tables(strTn(0)).Columns(strTn(1)).Caption)
                        Case "NESTPRGPRT" : lsCaption.Add(dtsNcData.Tables(strTn(0)).Columns(strTn(1)).Caption)
                        Case "NESTORD" : lsCaption.Add(dtsNcData.Tables(strTn(0)).Columns(strTn(1)).Caption)
                        Case "NCDATAPRG" : lsCaption.Add(dtsNcData.Tables("NCDATA").Columns(strTn(1)).Caption)
                        Case "NCDATAPRT" : lsCaption.Add(dtsNcData.Tables("NCDATA").Columns(strTn(1)).Caption)
                        Case "NCDATAORD" : lsCaption.Add(dtsNcData.Tables("NCDATA").Columns(strTn(1)).Caption)
                        Case "NCDATASHT" : lsCaption.Add(dtsNcData.Tables("NCDATA").Columns(strTn(1)).Caption)
                        Case "NCDATAASM" : lsCaption.Add(dtsNcData.Tables("NCDATA").Columns(strTn(1)).Caption)
                    End Select
                Next
                Exit For
            End If
        Next

        ' The second pass writes the output in template order. Lines that are blank after trimming
        ' are dropped.
        Dim ix As Integer = 0
        For Each str As String In s
            str = str.Trim
            If str.StartsWith("Part=", StringComparison.CurrentCultureIgnoreCase) Then
                ' The Part= line is written once per NestPrgPrt row, in that table's sort order,
                ' each time starting again from the unexpanded template line. For each row the
                ' related record of every other group is looked up by key. A group with no
                ' matching row leaves its placeholders in place, for the final cleanup.
                For Each drPrt As DataRow In dtNestPrgPrt.Rows
                    Dim strMap As String = str
                    Dim strPrg As String = CStr(NZ(drPrt.Item("PRGFILENAME"), ""))
                    Dim strPrt As String = CStr(NZ(drPrt.Item("PRGPRTFILENAME"), ""))
                    Dim strOrd As String = CStr(NZ(drPrt.Item("PRGORDFILENAME"), ""))
                    Dim strAsm As String = CStr(NZ(drPrt.Item("PRGASMFILENAME"), ""))
                    Dim strSht As String = ""
                    Dim drSht As DataRow = Nothing
                    ' The sheet file of a part is the PRGSHTFILENAME of its NestPrg row, found by
                    ' program file and part file.
                    If dtNestPrg IsNot Nothing Then
                        drSht = dtNestPrg.Rows.Find({strPrg, strPrt})
                        strSht = CStr(NZ(drSht.Item("PRGSHTFILENAME"), ""))
                    End If
                    Dim drPrgPrg As DataRow = Nothing
                    If dtNcDataPrg IsNot Nothing Then
                        drPrgPrg = dtNcDataPrg.Rows.Find(strPrg)
                    End If
                    Dim drPrgPrt As DataRow = Nothing
                    If dtNcDataPrt IsNot Nothing Then
                        drPrgPrt = dtNcDataPrt.Rows.Find(strPrt)
                    End If
                    Dim drPrgSht As DataRow = Nothing
                    If dtNcDataSht IsNot Nothing Then
                        drPrgSht = dtNcDataSht.Rows.Find(strSht)
                    End If
                    Dim drOrdOrd As DataRow = Nothing
                    If dtNestOrd IsNot Nothing Then
                        drOrdOrd = dtNestOrd.Rows.Find({strOrd, strPrt, strAsm})
                    End If
                    Dim drOrdPrt As DataRow = Nothing
                    If dtNcDataOrd IsNot Nothing Then
                        drOrdPrt = dtNcDataOrd.Rows.Find(strOrd)
                    End If
                    Dim drOrdAsm As DataRow = Nothing
                    If dtNcDataAsm IsNot Nothing Then
                        drOrdAsm = dtNcDataAsm.Rows.Find(strAsm)
                    End If

                    ' Substitution walks every loaded column of a row and replaces
                    ' $(TABLE.COLUMN), built from the DataTable's own name and matched regardless
                    ' of case. The three Nest tables were created with the names NestPrg,
                    ' NestPrgPrt and NestOrd, so their names are the placeholder groups. The
                    ' NcData tables all share the name NcData and get a suffix below instead.
                    If str.IndexOf("$(") > -1 And drSht IsNot Nothing Then
                        'replace parameters with NestPrg values
                        For Each dcCol In drSht.Table.Columns
                            strVal = GetPrgNestComment1Val(drSht.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}.{1})", drSht.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    If str.IndexOf("$(") > -1 And drPrt IsNot Nothing Then
                        'replace parameters with NestPrgPrt values
                        For Each dcCol In drPrt.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrt.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}.{1})", drPrt.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    If str.IndexOf("$(") > -1 And drOrdOrd IsNot Nothing Then
                        'replace parameters with NestOrd values
                        For Each dcCol In drOrdOrd.Table.Columns
                            strVal = GetPrgNestComment1Val(drOrdOrd.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}.{1})", drOrdOrd.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    ' For NcData rows the group is the table name plus a fixed suffix. NcData plus
                    ' PRG gives $(NcDataPRG.NAME), which matches a template $(NCDATAPRG.NAME)
                    ' because replacement ignores case. The suffix keeps the program, part, order,
                    ' sheet and assembly records of the same table apart.
                    If str.IndexOf("$(") > -1 And drPrgPrg IsNot Nothing Then
                        'replace parameters with NcData values of the program
                        For Each dcCol In drPrgPrg.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrgPrg.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}PRG.{1})", drPrgPrg.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    If str.IndexOf("$(") > -1 And drPrgPrt IsNot Nothing Then
                        'replace parameters with NcData values of the part
                        For Each dcCol In drPrgPrt.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrgPrt.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}PRT.{1})", drPrgPrt.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    If str.IndexOf("$(") > -1 And drOrdPrt IsNot Nothing Then
                        'replace parameters with NcData values of the order
                        For Each dcCol In drOrdPrt.Table.Columns
                            strVal = GetPrgNestComment1Val(drOrdPrt.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}ORD.{1})", drOrdPrt.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    If str.IndexOf("$(") > -1 And drPrgSht IsNot Nothing Then
                        'replace parameters with NcData values of the sheet
                        For Each dcCol In drPrgSht.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrgSht.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}SHT.{1})", drPrgSht.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    If str.IndexOf("$(") > -1 And drOrdAsm IsNot Nothing Then
                        'replace parameters with NcData values of the assembly
                        For Each dcCol In drOrdAsm.Table.Columns
                            strVal = GetPrgNestComment1Val(drOrdAsm.Item(dcCol.ColumnName))
                            strMap = Vb6Replace(strMap, String.Format("$({0}ASM.{1})", drOrdAsm.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                    End If
                    ' iErr collects one bit per missing related record: 1 for the order row in
                    ' NestOrd, 2 for the sheet record, 4 for the part record and 8 for the
                    ' assembly record. An assembly named _ never sets bit 8. hsErr gets one entry
                    ' for each of the four, with a minus before the quote when the record is
                    ' missing.
                    Dim iErr As Integer = 0
                    Dim hsErr As New HashSet(Of String)
                    If drOrdOrd Is Nothing Then
                        iErr = iErr Or &H1
                        hsErr.Add("Order:-'" & strOrd & "'")
                    Else
                        hsErr.Add("Order: '" & strOrd & "'")
                    End If
                    If drPrgSht Is Nothing Then
                        iErr = iErr Or &H2
                        hsErr.Add("Sheet:-'" & strSht & "'")
                    Else
                        hsErr.Add("Sheet: '" & strSht & "'")
                    End If
                    If drPrgPrt Is Nothing Then
                        iErr = iErr Or &H4
                        hsErr.Add("Part:-'" & strPrt & "'")
                    Else
                        hsErr.Add("Part: '" & strPrt & "'")
                    End If
                    If drOrdAsm Is Nothing And strAsm <> "_" Then
                        iErr = iErr Or &H8
                        hsErr.Add("Assembly:-'" & strAsm & "'")
                    Else
                        hsErr.Add("Assembly: '" & strAsm & "'")
                    End If
                    ' A row with any bit set is written as an Error= line instead of the expanded
                    ' template. Example with divider |: order found but sheet and part missing
                    ' gives iErr 6, written as Error=06 followed by the entries for order, sheet,
                    ' part and assembly. The sheet and part entries are the two that carry the
                    ' minus.
                    If iErr = 0 Then
                        sb.AppendLine(strMap)
                    Else
                        strMap = "Error=" & iErr.ToString("00") & sD1 & String.Join(sD1, hsErr)
                        sb.AppendLine(strMap)
                    End If
                    ix += 1
                Next
            ElseIf str.ToUpper = "Header=".ToUpper Then
                ' A line that is exactly Header= (ignoring case and surrounding spaces) gets the
                ' uppercase GROUP.COLUMN keys of the first Part= line appended, joined by the
                ' divider. A Header= line carrying other text falls through to the generic branch
                ' below.
                str &= String.Join(sD1, hsHeader)
                sb.AppendLine(str)
                ix += 1
            ElseIf str.ToUpper = "Caption=".ToUpper Then
                ' Caption= is completed in the same way with the captions gathered in the first
                ' pass. Captions and keys were added in the same loop, so the Caption= fields line
                ' up with the Header= fields.
                str &= String.Join(sD1, lsCaption.ToArray)
                sb.AppendLine(str)
                ix += 1
            ElseIf str.Length > 0 Then
                ' Any other non-empty line is filled from program-level data only: the first
                ' NestPrg row, the program's NcData record and the sheet record. Part, order and
                ' assembly placeholders on such a line are not filled here and are erased by the
                ' cleanup.
                If str.IndexOf("$(") > -1 And dtNestPrg IsNot Nothing Then
                    'replace parameters with NestPrg values
                    For Each drPrg In dtNestPrg.Rows
                        For Each dcCol In drPrg.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrg.Item(dcCol.ColumnName))
                            str = Vb6Replace(str, String.Format("$({0}.{1})", drPrg.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                        Exit For
                    Next
                End If
                If str.IndexOf("$(") > -1 And dtNcDataPrg IsNot Nothing Then
                    'replace parameters with NcDataPrg values
                    For Each drPrg In dtNcDataPrg.Rows
                        For Each dcCol In drPrg.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrg.Item(dcCol.ColumnName))
                            str = Vb6Replace(str, String.Format("$({0}PRG.{1})", drPrg.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                        Exit For
                    Next
                End If
                If str.IndexOf("$(") > -1 And dtNcDataSht IsNot Nothing Then
                    'replace parameters with NcDataSht values
                    For Each drPrg In dtNcDataSht.Rows
                        For Each dcCol In drPrg.Table.Columns
                            strVal = GetPrgNestComment1Val(drPrg.Item(dcCol.ColumnName))
                            str = Vb6Replace(str, String.Format("$({0}SHT.{1})", drPrg.Table.TableName, dcCol.ColumnName), strVal, , , StringComparison.CurrentCultureIgnoreCase)
                        Next
                        Exit For
                    Next
                End If
                sb.AppendLine(str)
                ix += 1
            End If
        Next

        'remove empty parameter
        strSheet = sb.ToString.Trim
        ' Every placeholder collected into hsPrg, seeded or taken from the template, is removed if
        ' it is still present. A field whose record or column was missing therefore comes out
        ' empty rather than as $(...) text. The text was trimmed first, so leading and trailing
        ' blank lines are gone.
        If strSheet.IndexOf("$(") > -1 Then
            For Each h As String In hsPrg
                strSheet = Vb6Replace(strSheet, h, "", , , StringComparison.CurrentCultureIgnoreCase)
            Next
        End If

        Return strSheet
    End Function

    ''' <summary>
    ''' Flattens a field value for the line-based, bar-separated output: CR-LF becomes a space and a
    ''' vertical bar becomes an underscore, and the result is trimmed. Example: A|B, then CR-LF,
    ''' then C and a space, becomes A_B C. The bar is replaced even when a different divider is
    ''' configured.
    ''' </summary>
    Private Shared Function GetPrgNestComment1Val(oVal As Object) As String
        Return CStr(NZ(oVal, "")).Replace(vbCrLf, " ").Replace("|", "_").Trim
    End Function

    Private Shared Sub FillHashSetParameterFromString(ByRef hs As HashSet(Of String), input As String)
        ' The lazy .*? ends each match at the first closing parenthesis, so $(A.X)|$(B.Y) yields
        ' two placeholders rather than one spanning both. Matches are trimmed and uppercased
        ' before they are added, which is why all later lookups compare placeholders in uppercase
        ' or regardless of case.
        Dim regex As New System.Text.RegularExpressions.Regex("\$\(.*?\)")
        Dim matches As System.Text.RegularExpressions.MatchCollection
        matches = regex.Matches(input)
        For Each m As System.Text.RegularExpressions.Match In matches
            Dim strInsert As String = m.Value.Trim.ToUpper
            If Not hs.Contains(strInsert) Then
                hs.Add(strInsert)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the two comment texts of one order file. NestComment is a Divider= line followed by
    ''' a header row and one delimited line per program part row. DataComment is a fixed-width table
    ''' grouped by part and assembly, with a dashed line before each new group. The order's records
    ''' are Nest and Data, or NcData when NcDataIsTable is set. The connection is opened if needed
    ''' and closed on success.
    ''' </summary>
    Public Shared Sub NstOrdCommentUpdate(ByRef dbCnn As System.Data.Common.DbConnection, ByRef sOrd As String)
        Try

            Dim strNestCommentDivider As String = StA("NestCommentDivider", "|")
            If strNestCommentDivider.Length = 0 Then
                strNestCommentDivider = "|"
            End If

            Dim strSql As String = ""
            Dim strComment As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing

            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            Dim strPrt As String = ""
            Dim strCmp As String = ""
            Dim strD1 As String = ""
            Dim strD2 As String()
            Dim strCap As String()
            Dim strPad As String()
            Dim lLen As Long()

            strD1 = strNestCommentDivider
            strD2 = New String(5) {}
            strD2(0) = "Part"
            strD2(1) = "Assembly"
            strD2(2) = "Program"
            strD2(3) = "Count"
            strD2(4) = "Waste"
            strD2(5) = "Manufactured"
            ' The first line of the delimited text names the six fields. The data lines below use
            ' the same order: part, assembly, program, count, waste and the produced flag.
            strComment = Join(strD2, strD1)

            Dim str1 As String = ""
            str1 = "|"
            ' Widths and captions follow the same rules as in NstPrgCommentUpdate. The program
            ' column takes the place of the order column, because every row here belongs to the
            ' same order.
            strCap = New String(5) {}
            strCap(0) = Rm.GetString("MSG_InfoNestCommentPrt", "Teil*******************************")
            strCap(1) = Rm.GetString("MSG_InfoNestCommentAsm", "Zusammenbau************************")
            strCap(2) = Rm.GetString("MSG_InfoNestCommentPrg", "Programm***************************")
            strCap(3) = Rm.GetString("MSG_InfoNestCommentPrtCount", "Anzahl*")
            strCap(4) = Rm.GetString("MSG_InfoNestCommentPrtWaste", "Aussch.")
            strCap(5) = Rm.GetString("MSG_InfoNestCommentPro", "Fertig***")
            lLen = New Long(5) {}
            lLen(0) = IIf(Len(strCap(0)) = 0, 30, strCap(0).Length)
            lLen(1) = IIf(Len(strCap(1)) = 0, 30, strCap(1).Length)
            lLen(2) = IIf(Len(strCap(2)) = 0, 30, strCap(2).Length)
            lLen(3) = IIf(Len(strCap(3)) = 0, 10, strCap(3).Length)
            lLen(4) = IIf(Len(strCap(4)) = 0, 10, strCap(4).Length)
            lLen(5) = IIf(Len(strCap(5)) = 0, 10, strCap(5).Length)
            strCap(0) = IIf(Len(strCap(0)) = 0, "Part", Replace(strCap(0), "*", ""))
            strCap(1) = IIf(Len(strCap(1)) = 0, "Assembly", Replace(strCap(1), "*", ""))
            strCap(2) = IIf(Len(strCap(2)) = 0, "Program", Replace(strCap(2), "*", ""))
            strCap(3) = IIf(Len(strCap(3)) = 0, "Count", Replace(strCap(3), "*", ""))
            strCap(4) = IIf(Len(strCap(4)) = 0, "Waste", Replace(strCap(4), "*", ""))
            strCap(5) = IIf(Len(strCap(5)) = 0, "Manufactured", Replace(strCap(5), "*", ""))

            strPad = New String(5) {}
            strPad(0) = strCap(0).ToString.PadRight(lLen(0), " ")
            strPad(1) = strCap(1).ToString.PadRight(lLen(1), " ")
            strPad(2) = strCap(2).ToString.PadRight(lLen(2), " ")
            strPad(3) = strCap(3).ToString.PadRight(lLen(3), " ")
            strPad(4) = strCap(4).ToString.PadRight(lLen(4), " ")
            strPad(5) = strCap(5).ToString.PadRight(lLen(5), " ")
            strCmp = Join(strPad, str1)

            ' The rows are all NestPrgPrt lines of programs that place parts of this order. They
            ' are sorted by part, assembly and program, so rows of the same part and assembly are
            ' adjacent for the grouping below.
            If NcDataIsTable Then
                strSql = "SELECT t3.PrgPrtFilename, t3.PrgAsmFilename, t3.PrgFilename, t3.PrgPrtSum, " &
                    "t3.PrgPrtWaste,  (t1.NestPrgCount - t1.NestPrgProCount) as Manufactured" &
                    " FROM NcData AS t1 INNER JOIN " &
                    "(NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename " &
                    "WHERE t3.PrgOrdFilename = @Filename " &
                    "ORDER BY t3.PrgPrtFilename, t3.PrgAsmFilename, t3.PrgFilename"
            Else
                strSql = "SELECT t3.PrgPrtFilename, t3.PrgAsmFilename, t3.PrgFilename, t3.PrgPrtSum, " &
                    "t3.PrgPrtWaste,  (t1.NestPrgCount - t1.NestPrgProCount) as Manufactured" &
                    " FROM Nest AS t1 INNER JOIN " &
                    "(NestPrg AS t2 INNER JOIN NestPrgPrt AS t3 ON (t2.PrgPrtFilename = t3.PrgPrtFilename) AND (t2.PrgFilename = t3.PrgFilename)) ON t1.Filename = t2.PrgFilename " &
                    "WHERE t3.PrgOrdFilename = @Filename " &
                    "ORDER BY t3.PrgPrtFilename, t3.PrgAsmFilename, t3.PrgFilename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)

            Dim dt As New DataTable("Tmp")
            dt.Load(dbCmd.ExecuteReader)
            dt.AcceptChanges()
            For Each dr As DataRow In dt.Rows
                ' strD2 still holds the previous row's part and assembly, or at first the header
                ' words Part and Assembly. A dashed separator is therefore added whenever the
                ' concatenated pair changes, compared regardless of case. Example: rows P1 with _,
                ' P1 with _, then P2 with _ produce a separator before the first row and before
                ' the third row only.
                If StrComp(strD2(0) & strD2(1), NZ(dr.Item("PrgPrtFilename"), "") & NZ(dr.Item("PrgAsmFilename"), ""), CompareMethod.Text) <> 0 Then
                    strPad(0) = "".PadRight(lLen(0), "-")
                    strPad(1) = "".PadRight(lLen(1), "-")
                    strPad(2) = "".PadRight(lLen(2), "-")
                    strPad(3) = "".PadRight(lLen(3), "-")
                    strPad(4) = "".PadRight(lLen(4), "-")
                    strPad(5) = "".PadRight(lLen(5), "-")
                    strCmp = strCmp & vbCrLf & Join(strPad, str1)
                End If
                strD2(0) = CStr(NZ(dr.Item("PrgPrtFilename"), ""))
                strD2(1) = CStr(NZ(dr.Item("PrgAsmFilename"), ""))
                strD2(2) = CStr(NZ(dr.Item("PrgFilename"), ""))
                strD2(3) = CStr(NZ(dr.Item("PrgPrtSum"), 0))
                strD2(4) = CStr(NZ(dr.Item("PrgPrtWaste"), 0))
                ' This is the same produced flag as in the program comment: 1 when the program's
                ' NestPrgCount equals NestPrgProCount, otherwise 0.
                If NZ(dr.Item("Manufactured"), 0) = 0 Then
                    strD2(5) = "1"
                Else
                    strD2(5) = "0"
                End If
                strComment = strComment & vbCrLf & Join(strD2, strD1)
                strPad(0) = strD2(0).ToString.PadRight(lLen(0), " ")
                strPad(1) = strD2(1).ToString.PadRight(lLen(1), " ")
                strPad(2) = strD2(2).ToString.PadRight(lLen(2), " ")
                strPad(3) = strD2(3).ToString.PadRight(lLen(3), " ")
                strPad(4) = strD2(4).ToString.PadRight(lLen(4), " ")
                strPad(5) = strD2(5).ToString.PadRight(lLen(5), " ")
                strCmp = strCmp & vbCrLf & Join(strPad, str1)
            Next

            If NcDataIsTable Then
                strSql = "UPDATE NcData SET NestComment=@NestComment WHERE Filename=@Filename"
            Else
                strSql = "UPDATE Nest SET NestComment=@NestComment WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            ' The Divider= first line records which divider the following lines use, and the
            ' header and data lines follow it.
            strPrt = "Divider=" & strD1 & vbCrLf & strComment
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestComment", strPrt))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            Dim dbTra As System.Data.Common.DbTransaction
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            If NcDataIsTable Then
                strSql = "UPDATE NcData SET DataComment=@DataComment WHERE Filename=@Filename"
            Else
                strSql = "UPDATE Data SET DataComment=@DataComment WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            ' DataComment receives the fixed-width table. It is written in its own transaction
            ' after NestComment, so a failure here leaves the new NestComment committed.
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@DataComment", strCmp))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether every counted part line of an order is fully produced and records the result
    ''' twice. Validuntil is set to the current time in whole seconds when it is and cleared to NULL
    ''' when it is not. The NestStatus bit of value 1 is set or cleared to match. The check relies
    ''' on OrdPrtPrgCount and OrdPrtProCount being current, which NstOrdUpdate ensures by calling
    ''' NstOrdCountUpdate first.
    ''' </summary>
    Public Shared Sub NstOrdStatusSet(ByRef dbCnn As System.Data.Common.DbConnection, ByRef sOrd As String)
        Try
            Dim strSql As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            ' lCount counts the part lines that require a quantity. Rows whose OrdPrtCount is 0 or
            ' NULL are left out of both counts.
            strSql = "SELECT Count(*) as Result FROM NestOrd WHERE OrdFilename = @OrdFilename AND OrdPrtCount > 0"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdFilename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            Dim lCount As Long = 0
            lCount = CLng(dbCmd.ExecuteScalar)

            Dim lValidCount As Long = 0
            ' A row is valid when the programs cover its required count (OrdPrtCount <=
            ' OrdPrtPrgCount) and all of those programs are produced (OrdPrtPrgCount =
            ' OrdPrtProCount). Example: required 10, planned 12 and produced 12 is valid; required
            ' 10, planned 12 and produced 8 is not.
            strSql = "SELECT Count(*) as Result FROM NestOrd WHERE OrdFilename = @OrdFilename AND OrdPrtCount > 0 AND OrdPrtCount <= OrdPrtPrgCount AND OrdPrtPrgCount = OrdPrtProCount"
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@OrdFilename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            lValidCount = CLng(dbCmd.ExecuteScalar)

            If NcDataIsTable Then
                strSql = "UPDATE NcData SET Validuntil=@Validuntil WHERE Filename=@Filename"
            Else
                strSql = "UPDATE Data SET Validuntil=@Validuntil WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            ' Complete means at least one counted row, with every counted row valid. Example: 3
            ' counted rows with 3 valid give a timestamp; 3 rows with 2 valid, or no counted rows
            ' at all, give NULL. Validuntil is rewritten on every call, so the timestamp moves to
            ' the latest call that found the order complete.
            If lCount > 0 And lCount = lValidCount Then
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Validuntil", DbType.DateTime, GetDateTime(Now)))
            Else
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Validuntil", DbType.DateTime, DBNull.Value))
            End If
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            Dim dbTra As System.Data.Common.DbTransaction = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            Dim lStatusCur As Long = 0
            Dim lStatusNew As Long = 0
            If NcDataIsTable Then
                strSql = "SELECT NestStatus FROM NcData WHERE Filename=@Filename"
            Else
                strSql = "SELECT NestStatus FROM Nest WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sOrd))
            clsDbPf.CommandFix(dbCmd)
            ' The current status is read through NZ with 0 as its second argument and is used both
            ' to pick the new value and in the WHERE clause of the update.
            lStatusCur = CLng(NZ(dbCmd.ExecuteScalar, 0))
            If NcDataIsTable Then
                ' The update names the status just read in its WHERE clause. If another writer
                ' changed NestStatus between the read and the update, no row matches and that
                ' writer's value stays.
                strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
            Else
                strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
            End If
            ' Completion sets the bit of value 1: 0 becomes 1, 2 becomes 3, 4 becomes 5 and 6
            ' becomes 7, leaving the bits of value 2 and 4 as they were. Any other value, whether
            ' already odd or outside 0 to 7, clears strSql so no update runs.
            If lCount > 0 And lCount = lValidCount Then
                If lStatusCur = 0 Then
                    '=> 1
                    lStatusNew = 1
                ElseIf lStatusCur = 2 Then
                    '=> 3
                    lStatusNew = 3
                ElseIf lStatusCur = 4 Then
                    '=> 5
                    lStatusNew = 5
                ElseIf lStatusCur = 6 Then
                    '=> 7
                    lStatusNew = 7
                Else
                    strSql = ""
                End If
            Else
                ' Incompletion clears that bit: 1 becomes 0, 3 becomes 2, 5 becomes 4 and 7
                ' becomes 6. Even values and values outside 0 to 7 are left as they are.
                If lStatusCur = 1 Then
                    '0 <= 1
                    lStatusNew = 0
                ElseIf lStatusCur = 3 Then
                    '2 <= 3
                    lStatusNew = 2
                ElseIf lStatusCur = 5 Then
                    '4 <= 5
                    lStatusNew = 4
                ElseIf lStatusCur = 7 Then
                    '6 <= 7
                    lStatusNew = 6
                Else
                    strSql = ""
                End If
            End If
            If strSql.Length > 0 Then
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sOrd))
                clsDbPf.CommandFix(dbCmd)
                dbTra = dbCnn.BeginTransaction
                dbCmd.Transaction = dbTra
                Try
                    dbCmd.ExecuteNonQuery()
                    dbTra.Commit()
                Catch ex As Exception
                    dbTra.Rollback()
                    Throw
                End Try
            End If

            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Updates one assembly. First its NestStatus is set from the statuses of its parts. Then its
    ''' total production time is stored in Double01 of its Extra or NcData record: the sum of each
    ''' part's count in NestAsm times that part's own Double01. Example: part A with count 2 and
    ''' time 30 plus part B with count 1 and time 15 give 75. Parts with a time of 0 or NULL are
    ''' listed in an information message together with the total. It runs only for a non-empty name
    ''' of type Asm.
    ''' </summary>
    Public Shared Sub NstAsmUpdate(ByRef dbPf As System.Data.Common.DbProviderFactory, ByRef sCnnStr As String, sAsm As String, iNcDataType As JalleLia.enumCamDataType)
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            If sAsm.Length = 0 Then
                Return
            End If
            If iNcDataType <> JalleLia.enumCamDataType.Asm Then
                Return
            End If

            LoadDataRowsAdd(sAsm)
            dbCnn = dbPf.CreateConnection
            dbCnn.ConnectionString = sCnnStr
            ' NstStatusUpdate opens and closes the new connection itself; the state check below
            ' reopens it for the time queries.
            NstStatusUpdate(dbCnn, sAsm, iNcDataType)

            Dim strSql As String = ""
            Dim dblSumTime As Double = 0
            Dim strErrorList As String = ""
            Dim dbCmd As System.Data.Common.DbCommand = Nothing

            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            If NcDataIsTable Then
                strSql = "SELECT Sum((a.AsmPrtCount * e.Double01)) AS SumTime FROM NcData AS e INNER JOIN NestAsm AS a ON e.Filename = a.AsmPrtFilename WHERE a.AsmFilename=@Filename"
            Else
                strSql = "SELECT Sum((a.AsmPrtCount * e.Double01)) AS SumTime FROM Extra AS e INNER JOIN NestAsm AS a ON e.Filename = a.AsmPrtFilename WHERE a.AsmFilename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            ' An assembly without NestAsm rows, or without part times, gives a NULL sum. The sum
            ' is passed through NZ with 0 as its second argument before CDbl, and the result is
            ' written over Double01.
            dblSumTime = CDbl(NZ(dbCmd.ExecuteScalar, 0))

            If NcDataIsTable Then
                strSql = "UPDATE NcData SET Double01 = @Double01 WHERE Filename=@Filename"
            Else
                strSql = "UPDATE Extra SET Double01 = @Double01 WHERE Filename=@Filename"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Double01", DbType.Double, dblSumTime))
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            Dim dbTra As System.Data.Common.DbTransaction
            dbTra = dbCnn.BeginTransaction
            dbCmd.Transaction = dbTra
            Try
                dbCmd.ExecuteNonQuery()
                dbTra.Commit()
            Catch ex As Exception
                dbTra.Rollback()
                Throw
            End Try

            If NcDataIsTable Then
                ' Parts whose own Double01 is 0 or NULL are listed, since they add nothing to the
                ' sum above. Only parts with a matching Extra or NcData record can appear, because
                ' the join is an inner join.
                strSql = "SELECT AsmPrtFilename FROM NcData AS e INNER JOIN NestAsm AS a ON e.Filename = a.AsmPrtFilename WHERE a.AsmFilename=@Filename and (e.Double01 = 0 or e.Double01 Is Null)"
            Else
                strSql = "SELECT AsmPrtFilename FROM Extra AS e INNER JOIN NestAsm AS a ON e.Filename = a.AsmPrtFilename WHERE a.AsmFilename=@Filename and (e.Double01 = 0 or e.Double01 Is Null)"
            End If
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandText = strSql
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sAsm))
            clsDbPf.CommandFix(dbCmd)
            Dim dt As New DataTable("NestAsm")
            dt.Load(dbCmd.ExecuteReader)
            dt.AcceptChanges()
            For Each dr As DataRow In dt.Rows
                If strErrorList.Length = 0 Then
                    strErrorList = " - " & CStr(NZ(dr.Item(0), ""))
                Else
                    strErrorList &= vbCrLf & " - " & CStr(NZ(dr.Item(0), ""))
                End If
            Next
            If strErrorList.Length > 0 Then
                ' Shown only when at least one part lacks a time. Rm.GetString is called with the
                ' key, a default text containing {0}, and dblSumTime, and the result is followed
                ' by one line per listed part file.
                strErrorList = Rm.GetString("MSG_NestAsmProductionTime", "ZB - Fertigungszeit: {0} s" & vbCrLf & vbCrLf & "Zeitangaben fehlen für folgende Teile:", dblSumTime) & vbCrLf & strErrorList
                MelneNor.MyMsgBox.Show(strErrorList, MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Information"))
            End If

            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If dbCnn IsNot Nothing Then
                dbCnn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes one program: it rebuilds the program's comments with NstPrgCommentUpdate, then
    ''' recomputes its NestStatus bits from its parts and orders. Unlike NstOrdUpdate it does not
    ''' recompute order totals. It returns for an empty name or a type other than Prg, and the
    ''' connection it creates is disposed in Finally.
    ''' </summary>
    Public Shared Sub NstPrgUpdate(ByRef dbPf As System.Data.Common.DbProviderFactory, ByRef sCnnStr As String, sPrg As String, iNcDataType As JalleLia.enumCamDataType)
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            If sPrg.Length = 0 Then
                Return
            End If
            If iNcDataType <> JalleLia.enumCamDataType.Prg Then
                Return
            End If

            LoadDataRowsAdd(sPrg)
            dbCnn = dbPf.CreateConnection
            dbCnn.ConnectionString = sCnnStr
            ' NstPrgCommentUpdate closes the connection in its Finally, and NstStatusUpdate opens
            ' it again for the program branch.
            NstPrgCommentUpdate(dbCnn, sPrg)
            NstStatusUpdate(dbCnn, sPrg, iNcDataType)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If dbCnn IsNot Nothing Then
                dbCnn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the NestStatus of the record shown in frm (tool ToolNstStatus).
    ''' </summary>
    Public Shared Sub NstStatus(ByVal frm As Form, ByRef dbPf As System.Data.Common.DbProviderFactory, ByVal sCnnStr As String, ByVal objCamData As JalleLia.CamData)
        ' The Using block disposes the connection after NstStatusUpdate, which opens and closes it
        ' itself. The file name and data type come from objCamData.
        Using dbCnn As System.Data.Common.DbConnection = dbPf.CreateConnection
            dbCnn.ConnectionString = sCnnStr
            NstStatusUpdate(dbCnn, objCamData.Filename, objCamData.NcDataType)
        End Using
    End Sub

    ''' <summary>
    ''' Recomputes the NestStatus of one record from its related records, depending on the record's
    ''' type. An assembly is set to 4 when any of its parts has status exactly 4, and to 0
    ''' otherwise. An order's bit of value 4 follows whether any of its parts has status 4. A
    ''' program's bit of value 4 follows its NestPrg parts, and its bit of value 2 follows whether
    ''' any of its orders has that bit set. Other types and empty names change nothing, and errors
    ''' are shown in a message box rather than rethrown.
    ''' </summary>
    Public Shared Sub NstStatusUpdate(ByRef dbCnn As System.Data.Common.DbConnection, sFilename As String, iNcDataType As JalleLia.enumCamDataType)
        Try
            Dim strSql As String = ""
            Dim lCount As Long = 0
            Dim lStatusCur As Long = 0
            Dim lStatusNew As Long = 0
            Dim dbCmd As System.Data.Common.DbCommand = Nothing
            If sFilename.Length = 0 Then
                Return
            End If

            If iNcDataType = JalleLia.enumCamDataType.Asm Then
                If dbCnn.State = ConnectionState.Closed Then
                    dbCnn.Open()
                End If

                If NcDataIsTable Then
                    ' NestAsm links the assembly to its part files. Only parts whose own
                    ' NestStatus is exactly 4 are counted, so parts at 5, 6 or 7 do not count
                    ' here.
                    strSql = "SELECT COUNT(*) FROM NcData AS n INNER JOIN NestAsm AS a ON n.filename = a.AsmPrtFilename WHERE n.NestStatus=4 AND a.AsmFilename=@Filename"
                Else
                    strSql = "SELECT COUNT(*) FROM Nest AS n INNER JOIN NestAsm AS a ON n.filename = a.AsmPrtFilename WHERE n.NestStatus=4 AND a.AsmFilename=@Filename"
                End If
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                clsDbPf.CommandFix(dbCmd)
                lCount = CLng(dbCmd.ExecuteScalar)
                ' Unlike the order and program branches, the assembly branch writes the whole
                ' value, 0 or 4, rather than a single bit, so any other bits of the assembly's
                ' status are cleared.
                If lCount = 0 Then
                    If NcDataIsTable Then
                        strSql = "SELECT FILENAME FROM NCDATA WHERE NestStatus<>0 AND Filename=@Filename"
                    Else
                        strSql = "SELECT FILENAME FROM Nest WHERE NestStatus<>0 AND Filename=@Filename"
                    End If
                    dbCmd = dbCnn.CreateCommand
                    dbCmd.CommandText = strSql
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                    clsDbPf.CommandFix(dbCmd)
                    ' The file goes to LoadDataRowsAdd only when the following update will change
                    ' its status, because this SELECT uses the same condition as the UPDATE.
                    Dim _dr As System.Data.Common.DbDataReader = dbCmd.ExecuteReader
                    While _dr.Read
                        LoadDataRowsAdd(_dr.GetString(0))
                    End While
                    _dr.Close()

                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=0 WHERE NestStatus<>0 AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=0 WHERE NestStatus<>0 AND Filename=@Filename"
                    End If
                    dbCmd = dbCnn.CreateCommand
                    dbCmd.CommandText = strSql
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                    clsDbPf.CommandFix(dbCmd)
                    Dim dbTra As System.Data.Common.DbTransaction
                    dbTra = dbCnn.BeginTransaction
                    dbCmd.Transaction = dbTra
                    Try
                        dbCmd.ExecuteNonQuery()
                        dbTra.Commit()
                    Catch ex As Exception
                        dbTra.Rollback()
                        Throw
                    End Try
                Else
                    If NcDataIsTable Then
                        strSql = "SELECT FILENAME FROM NCDATA WHERE NestStatus<>4 AND Filename=@Filename"
                    Else
                        strSql = "SELECT FILENAME FROM Nest WHERE NestStatus<>4 AND Filename=@Filename"
                    End If
                    dbCmd = dbCnn.CreateCommand
                    dbCmd.CommandText = strSql
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                    clsDbPf.CommandFix(dbCmd)
                    Dim _dr As System.Data.Common.DbDataReader = dbCmd.ExecuteReader
                    While _dr.Read
                        LoadDataRowsAdd(_dr.GetString(0))
                    End While
                    _dr.Close()

                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=4 WHERE NestStatus<>4 AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=4 WHERE NestStatus<>4 AND Filename=@Filename"
                    End If
                    dbCmd = dbCnn.CreateCommand
                    dbCmd.CommandText = strSql
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                    clsDbPf.CommandFix(dbCmd)
                    Dim dbTra As System.Data.Common.DbTransaction
                    dbTra = dbCnn.BeginTransaction
                    dbCmd.Transaction = dbTra
                    Try
                        dbCmd.ExecuteNonQuery()
                        dbTra.Commit()
                    Catch ex As Exception
                        dbTra.Rollback()
                        Throw
                    End Try
                End If

                If dbCnn.State = ConnectionState.Open Then
                    dbCnn.Close()
                End If
            ElseIf iNcDataType = JalleLia.enumCamDataType.Ord Then
                ' Order branch: lCount4 counts the order's part files from NestOrd whose
                ' NestStatus is exactly 4. The order's own status then moves only in its bit of
                ' value 4.
                If dbCnn.State = ConnectionState.Closed Then
                    dbCnn.Open()
                End If

                If NcDataIsTable Then
                    strSql = "SELECT COUNT(*) FROM NcData AS n INNER JOIN NestOrd AS o ON n.filename = o.OrdPrtFilename WHERE n.NestStatus=4 AND o.OrdFilename=@Filename"
                Else
                    strSql = "SELECT COUNT(*) FROM Nest AS n INNER JOIN NestOrd AS o ON n.filename = o.OrdPrtFilename WHERE n.NestStatus=4 AND o.OrdFilename=@Filename"
                End If
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                clsDbPf.CommandFix(dbCmd)
                Dim lCount4 As Long = CLng(dbCmd.ExecuteScalar)

                If NcDataIsTable Then
                    strSql = "SELECT NestStatus FROM NcData WHERE Filename=@Filename"
                Else
                    strSql = "SELECT NestStatus FROM Nest WHERE Filename=@Filename"
                End If
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                clsDbPf.CommandFix(dbCmd)
                lStatusCur = CLng(NZ(dbCmd.ExecuteScalar, 0))

                If lCount4 = 0 Then
                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    End If
                    ' With no part at status 4, the bit of value 4 is cleared: 4 becomes 0, 5
                    ' becomes 1, 6 becomes 2 and 7 becomes 3. Statuses 0 to 3 already lack the
                    ' bit, and values outside 0 to 7 are left alone; both cases clear strSql.
                    ' Example: order status 5 with no part at 4 becomes 1.
                    If lStatusCur = 4 Then '0 <= 4
                        lStatusNew = 0
                    ElseIf lStatusCur = 5 Then '1 <= 5
                        lStatusNew = 1
                    ElseIf lStatusCur = 6 Then '2 <= 6
                        lStatusNew = 2
                    ElseIf lStatusCur = 7 Then '3 <= 7
                        lStatusNew = 3
                    Else
                        strSql = ""
                    End If
                    If strSql.Length > 0 Then
                        dbCmd = dbCnn.CreateCommand
                        dbCmd.CommandText = strSql
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                        clsDbPf.CommandFix(dbCmd)
                        Dim dbTra As System.Data.Common.DbTransaction
                        dbTra = dbCnn.BeginTransaction
                        dbCmd.Transaction = dbTra
                        Try
                            dbCmd.ExecuteNonQuery()
                            dbTra.Commit()
                        Catch ex As Exception
                            dbTra.Rollback()
                            Throw
                        End Try
                    End If
                Else
                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    End If
                    ' With at least one part at status 4, the bit is set: 0 becomes 4, 1 becomes
                    ' 5, 2 becomes 6 and 3 becomes 7. Example: order status 1 becomes 5, keeping
                    ' the bit of value 1 set by NstOrdStatusSet.
                    If lStatusCur = 0 Then '<= 4
                        lStatusNew = 4
                    ElseIf lStatusCur = 1 Then '<= 5
                        lStatusNew = 5
                    ElseIf lStatusCur = 2 Then '<= 6
                        lStatusNew = 6
                    ElseIf lStatusCur = 3 Then '<= 7
                        lStatusNew = 7
                    Else
                        strSql = ""
                    End If
                    If strSql.Length > 0 Then
                        dbCmd = dbCnn.CreateCommand
                        dbCmd.CommandText = strSql
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                        clsDbPf.CommandFix(dbCmd)
                        Dim dbTra As System.Data.Common.DbTransaction
                        dbTra = dbCnn.BeginTransaction
                        dbCmd.Transaction = dbTra
                        Try
                            dbCmd.ExecuteNonQuery()
                            dbTra.Commit()
                        Catch ex As Exception
                            dbTra.Rollback()
                            Throw
                        End Try
                    End If
                End If


                If dbCnn.State = ConnectionState.Open Then
                    dbCnn.Close()
                End If
            ElseIf iNcDataType = JalleLia.enumCamDataType.Prg Then
                ' Program branch: two independent bits are derived. lCount1 counts NestPrg part
                ' files whose NestStatus is exactly 4 and drives the bit of value 4. lCount counts
                ' the program's orders whose status has the bit of value 2 set (2, 3, 6 or 7) and
                ' drives the bit of value 2.
                If dbCnn.State = ConnectionState.Closed Then
                    dbCnn.Open()
                End If

                'Einlagig
                If NcDataIsTable Then
                    strSql = "SELECT COUNT(*) FROM NcData AS n INNER JOIN NestPrg AS p ON n.filename = p.PrgPrtFilename WHERE n.NestStatus=4 AND p.PrgFilename=@Filename"
                Else
                    strSql = "SELECT COUNT(*) FROM Nest AS n INNER JOIN NestPrg AS p ON n.filename = p.PrgPrtFilename WHERE n.NestStatus=4 AND p.PrgFilename=@Filename"
                End If
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                clsDbPf.CommandFix(dbCmd)
                Dim lCount1 As Long = CLng(dbCmd.ExecuteScalar)

                'Vielfach
                If NcDataIsTable Then
                    ' NestPrgPrt is joined on PrgOrdFilename, so an order is counted once for
                    ' every NestPrgPrt row that references it. Only zero versus non-zero matters
                    ' below.
                    strSql = "SELECT COUNT(*) FROM NcData AS n INNER JOIN NestPrgPrt AS p ON n.filename = p.PrgOrdFilename WHERE n.NestStatus IN(2,3,6,7) AND p.PrgFilename=@Filename"
                Else
                    strSql = "SELECT COUNT(*) FROM Nest AS n INNER JOIN NestPrgPrt AS p ON n.filename = p.PrgOrdFilename WHERE n.NestStatus IN(2,3,6,7) AND p.PrgFilename=@Filename"
                End If
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                clsDbPf.CommandFix(dbCmd)
                lCount = CLng(dbCmd.ExecuteScalar)

                If NcDataIsTable Then
                    strSql = "SELECT NestStatus FROM NcData WHERE Filename=@Filename"
                Else
                    strSql = "SELECT NestStatus FROM Nest WHERE Filename=@Filename"
                End If
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandText = strSql
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                clsDbPf.CommandFix(dbCmd)
                lStatusCur = CLng(NZ(dbCmd.ExecuteScalar, 0))

                'Einlagig
                If lCount1 = 0 Then
                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    End If
                    ' This is the same rule for the bit of value 4 as in the order branch: cleared
                    ' when no NestPrg part has status 4 (4 becomes 0, 5 becomes 1, 6 becomes 2, 7
                    ' becomes 3), and set in the Else part otherwise.
                    If lStatusCur = 4 Then '0 <= 4
                        lStatusNew = 0
                    ElseIf lStatusCur = 5 Then '1 <= 5
                        lStatusNew = 1
                    ElseIf lStatusCur = 6 Then '2 <= 6
                        lStatusNew = 2
                    ElseIf lStatusCur = 7 Then '3 <= 7
                        lStatusNew = 3
                    Else
                        strSql = ""
                    End If
                    If strSql.Length > 0 Then
                        dbCmd = dbCnn.CreateCommand
                        dbCmd.CommandText = strSql
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                        clsDbPf.CommandFix(dbCmd)
                        Dim dbTra As System.Data.Common.DbTransaction
                        dbTra = dbCnn.BeginTransaction
                        dbCmd.Transaction = dbTra
                        Try
                            dbCmd.ExecuteNonQuery()
                            dbTra.Commit()
                        Catch ex As Exception
                            dbTra.Rollback()
                            Throw
                        End Try
                    End If
                Else
                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    End If
                    If lStatusCur = 0 Then '<= 4
                        lStatusNew = 4
                    ElseIf lStatusCur = 1 Then '<= 5
                        lStatusNew = 5
                    ElseIf lStatusCur = 2 Then '<= 6
                        lStatusNew = 6
                    ElseIf lStatusCur = 3 Then '<= 7
                        lStatusNew = 7
                    Else
                        strSql = ""
                    End If
                    If strSql.Length > 0 Then
                        dbCmd = dbCnn.CreateCommand
                        dbCmd.CommandText = strSql
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                        clsDbPf.CommandFix(dbCmd)
                        Dim dbTra As System.Data.Common.DbTransaction
                        dbTra = dbCnn.BeginTransaction
                        dbCmd.Transaction = dbTra
                        Try
                            dbCmd.ExecuteNonQuery()
                            dbTra.Commit()
                        Catch ex As Exception
                            dbTra.Rollback()
                            Throw
                        End Try
                    End If
                End If

                ' The second update must match the status as it is stored now, so once the first
                ' update has been issued its new value becomes the current one. Example: status 0,
                ' with a part at 4 and an order with the bit of value 2: the first update writes
                ' 4, and the second turns 4 into 6. Without this step the second WHERE would look
                ' for 0 and match nothing. When the first step made no change, strSql is empty and
                ' lStatusCur stays as read.
                If strSql.Length > 0 Then lStatusCur = lStatusNew
                'Vielfach
                If lCount = 0 Then
                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    End If
                    ' With no order carrying the bit of value 2, that bit is cleared: 2 becomes 0,
                    ' 3 becomes 1, 6 becomes 4 and 7 becomes 5.
                    If lStatusCur = 2 Then '0 <= 2
                        lStatusNew = 0
                    ElseIf lStatusCur = 3 Then '1 <= 3
                        lStatusNew = 1
                    ElseIf lStatusCur = 6 Then '4 <= 6
                        lStatusNew = 4
                    ElseIf lStatusCur = 7 Then '5 <= 7
                        lStatusNew = 5
                    Else
                        strSql = ""
                    End If
                    If strSql.Length > 0 Then
                        dbCmd = dbCnn.CreateCommand
                        dbCmd.CommandText = strSql
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                        clsDbPf.CommandFix(dbCmd)
                        Dim dbTra As System.Data.Common.DbTransaction
                        dbTra = dbCnn.BeginTransaction
                        dbCmd.Transaction = dbTra
                        Try
                            dbCmd.ExecuteNonQuery()
                            dbTra.Commit()
                        Catch ex As Exception
                            dbTra.Rollback()
                            Throw
                        End Try
                    End If
                Else
                    If NcDataIsTable Then
                        strSql = "UPDATE NcData SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    Else
                        strSql = "UPDATE Nest SET NestStatus=@NestStatusNew WHERE NestStatus=@NestStatus AND Filename=@Filename"
                    End If
                    ' With at least one such order, the bit is set: 0 becomes 2, 1 becomes 3, 4
                    ' becomes 6 and 5 becomes 7.
                    If lStatusCur = 0 Then '<= 2
                        lStatusNew = 2
                    ElseIf lStatusCur = 1 Then '<= 3
                        lStatusNew = 3
                    ElseIf lStatusCur = 4 Then '<= 6
                        lStatusNew = 6
                    ElseIf lStatusCur = 5 Then '<= 7
                        lStatusNew = 7
                    Else
                        strSql = ""
                    End If
                    If strSql.Length > 0 Then
                        dbCmd = dbCnn.CreateCommand
                        dbCmd.CommandText = strSql
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatusNew", DbType.Int16, lStatusNew))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestStatus", DbType.Int16, lStatusCur))
                        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, 225, sFilename))
                        clsDbPf.CommandFix(dbCmd)
                        Dim dbTra As System.Data.Common.DbTransaction
                        dbTra = dbCnn.BeginTransaction
                        dbCmd.Transaction = dbTra
                        Try
                            dbCmd.ExecuteNonQuery()
                            dbTra.Commit()
                        Catch ex As Exception
                            dbTra.Rollback()
                            Throw
                        End Try
                    End If
                End If
                If dbCnn.State = ConnectionState.Open Then
                    dbCnn.Close()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the sheet name up to its last underscore, or the whole name when it has none.
    ''' Examples: SHEET_12_3 gives SHEET_12, ABC stays ABC, and _X gives an empty string.
    ''' </summary>
    Shared Function GetNstSheetRel(sShtName As String) As String
        Dim ix As Integer = sShtName.LastIndexOf("_")
        If ix = -1 Then
            GetNstSheetRel = sShtName
        Else
            GetNstSheetRel = sShtName.Substring(0, ix)
        End If

    End Function

    ''' <summary>
    ''' Drops the sub-second part of a DateTime, so a stored Validuntil holds whole seconds. The
    ''' result's Kind is Unspecified, because the six-argument constructor takes none. Example:
    ''' 10:15:30.789 becomes 10:15:30.
    ''' </summary>
    Shared Function GetDateTime(val As DateTime) As DateTime
        Return New DateTime(val.Year, val.Month, val.Day, val.Hour, val.Minute, val.Second)
    End Function

    ''' <summary>
    ''' Strips one table prefix from a column key to get the plain layout column name. Longer
    ''' prefixes are tested before their shorter forms, so AsmPrt wins over Asm and OrdPrt over Ord.
    ''' Examples: OrdPrtCount gives Count, AsmPrtFilename gives Filename and CfgSheetWsId gives
    ''' WsId. Prefixes are matched regardless of case, and a key with none of them comes back
    ''' unchanged.
    ''' </summary>
    Shared Function GetLayColName(strKey As String) As String
        ' Keys starting with Ordernumber are kept whole, because the Ord rule would otherwise turn
        ' them into ernumber. Any other key starting with Ord is still cut.
        If Not strKey.StartsWith("Ordernumber", StringComparison.CurrentCultureIgnoreCase) Then
            If strKey.StartsWith("AsmPrt", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("AsmPrt".Length)
            ElseIf strKey.StartsWith("Asm", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("Asm".Length)
            ElseIf strKey.StartsWith("OrdAsm", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("OrdAsm".Length)
            ElseIf strKey.StartsWith("OrdPrt", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("OrdPrt".Length)
            ElseIf strKey.StartsWith("Ord", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("Ord".Length)
            ElseIf strKey.StartsWith("CfgOrdAsm", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("CfgOrdAsm".Length)
            ElseIf strKey.StartsWith("CfgOrdPrt", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("CfgOrdPrt".Length)
            ElseIf strKey.StartsWith("CfgOrd", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("CfgOrd".Length)
            ElseIf strKey.StartsWith("CfgSheet", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("CfgSheet".Length)
            ElseIf strKey.StartsWith("Cfg", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("Cfg".Length)
            ElseIf strKey.StartsWith("Cut", StringComparison.CurrentCultureIgnoreCase) Then
                strKey = strKey.Substring("Cut".Length)
            End If
        End If
        Return strKey
    End Function

    ''' <summary>
    ''' Parses the NstPrtComparison setting into rules. The text is uppercased and split at
    ''' semicolons, and in each rule the $(...) tokens are the operands. With one token, the rest of
    ''' the rule after it is the operator and the second operand is empty, as in $(WIDTH) ISNULL.
    ''' With two tokens, the text between them is the operator: $(LEN) &lt;= $(MAXLEN) gives LEN,
    ''' &lt;= and MAXLEN. Rules with no token or more than two tokens are skipped.
    ''' </summary>
    Public Shared Function GetHsNstPrtComparison() As HashSet(Of NstPrtComp)
        Dim strArr() As String = CType(StA("NstPrtComparison", ""), String).ToUpper().Trim().Split(";")
        Dim hs As New HashSet(Of NstPrtComp)
        For Each str As String In strArr
            Dim regex As New System.Text.RegularExpressions.Regex("\$\(.*?\)")
            Dim matches As System.Text.RegularExpressions.MatchCollection
            Dim p1, p2, op As String
            matches = regex.Matches(str)
            If matches.Count = 1 Then
                p1 = matches.Item(0).Value().Replace("$(", "").Replace(")", "").Trim()
                p2 = ""
                ' Everything after the token, trimmed, becomes the operator, so any further text
                ' after it becomes part of the operator. GetNstPrtCompare then matches none of its
                ' known operators for that rule.
                op = str.Substring(matches.Item(0).Index + matches.Item(0).Length).Trim
                hs.Add(New NstPrtComp(p1, op, p2))
            ElseIf matches.Count = 2 Then
                p1 = matches.Item(0).Value().Replace("$(", "").Replace(")", "").Trim()
                p2 = matches.Item(1).Value().Replace("$(", "").Replace(")", "").Trim()
                ' The substring length is the gap between the end of the first token and the start
                ' of the second.
                op = str.Substring(matches.Item(0).Index + matches.Item(0).Length,
                                   matches.Item(1).Index - (matches.Item(0).Index + matches.Item(0).Length)).Trim
                hs.Add(New NstPrtComp(p1, op, p2))
            End If
        Next
        Return hs
    End Function

    ''' <summary>
    ''' Checks one part row against the rules from GetHsNstPrtComparison. It returns an empty string
    ''' when there are no rules or no rule fails. Otherwise it returns the part's CfgOrdPrtFilename
    ''' followed by the failed rules in parentheses, separated by semicolons. Each failure is
    ''' written as NOT(caption: value operator caption: value), using the column captions of the
    ''' row's table. Values are compared with VB late-bound Object operators.
    ''' </summary>
    Public Shared Function GetNstPrtCompare(ByRef hsNstPrtComparison As HashSet(Of NstPrtComp), ByRef drPrt As DataRow) As String
        Dim strError As String = ""
        Dim hsErr As New HashSet(Of String)
        If hsNstPrtComparison.Count > 0 Then
            ' The prefix is built before any rule is checked but appears in the result only when
            ' at least one rule fails.
            strError = " - " & NZ(drPrt.item("CfgOrdPrtFilename"), "") & " "
            For Each _omp As NstPrtComp In hsNstPrtComparison
                If _omp.C = "=" Then
                    Try
                        ' For =, two NULLs count as equal and pass, exactly one NULL fails, and
                        ' otherwise the two values must compare equal. An exception thrown during
                        ' the check, such as for values that cannot be compared, becomes an error
                        ' entry carrying the exception message.
                        If IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                        ElseIf IsDBNull(drPrt.item(_omp.P1)) And Not IsDBNull(drPrt.item(_omp.P2)) Or Not IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        ElseIf Not drPrt.item(_omp.P1) = drPrt.item(_omp.P2) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        End If
                    Catch ex As Exception
                        hsErr.Add(String.Format("NOT({0} {1} {2} Error: {3})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, ex.Message))
                    End Try
                ElseIf _omp.C = "<=" Or _omp.C = "=<" Then
                    Try
                        ' For the ordering operators, exactly one NULL fails. Both spellings are
                        ' accepted: <= and =< here, >= and => in the next case.
                        If IsDBNull(drPrt.item(_omp.P1)) And Not IsDBNull(drPrt.item(_omp.P2)) Or Not IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        ElseIf Not drPrt.item(_omp.P1) <= drPrt.item(_omp.P2) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        End If
                    Catch ex As Exception
                        hsErr.Add(String.Format("NOT({0} {1} {2} Error: {3})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, ex.Message))
                    End Try
                ElseIf _omp.C = ">=" Or _omp.C = "=>" Then
                    Try
                        If IsDBNull(drPrt.item(_omp.P1)) And Not IsDBNull(drPrt.item(_omp.P2)) Or Not IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        ElseIf Not drPrt.item(_omp.P1) >= drPrt.item(_omp.P2) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        End If
                    Catch ex As Exception
                        hsErr.Add(String.Format("NOT({0} {1} {2} Error: {3})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, ex.Message))
                    End Try
                ElseIf _omp.C = ">" Then
                    Try
                        If IsDBNull(drPrt.item(_omp.P1)) And Not IsDBNull(drPrt.item(_omp.P2)) Or Not IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        ElseIf Not drPrt.item(_omp.P1) > drPrt.item(_omp.P2) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        End If
                    Catch ex As Exception
                        hsErr.Add(String.Format("NOT({0} {1} {2} Error: {3})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, ex.Message))
                    End Try
                ElseIf _omp.C = "<" Then
                    Try
                        If IsDBNull(drPrt.item(_omp.P1)) And Not IsDBNull(drPrt.item(_omp.P2)) Or Not IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        ElseIf Not drPrt.item(_omp.P1) < drPrt.item(_omp.P2) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        End If
                    Catch ex As Exception
                        hsErr.Add(String.Format("NOT({0} {1} {2} Error: {3})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, ex.Message))
                    End Try
                ElseIf _omp.C = "<>" Then
                    Try
                        ' For <> the NULL rules are reversed: two NULLs fail as equal, exactly one
                        ' NULL passes as different, and two values fail only when they compare
                        ' equal. Example: 5 and 5 fails, while 5 and NULL passes.
                        If IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2)) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        ElseIf Not (IsDBNull(drPrt.item(_omp.P1)) And Not IsDBNull(drPrt.item(_omp.P2)) Or Not IsDBNull(drPrt.item(_omp.P1)) And IsDBNull(drPrt.item(_omp.P2))) _
                        AndAlso Not drPrt.item(_omp.P1) <> drPrt.item(_omp.P2) Then
                            hsErr.Add(String.Format("NOT({0}: {3} {1} {2}: {4})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, NZ(drPrt.item(_omp.P1), ""), NZ(drPrt.item(_omp.P2), "")))
                        End If
                    Catch ex As Exception
                        hsErr.Add(String.Format("NOT({0} {1} {2} Error: {3})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C, drPrt.Table.Columns(_omp.P2).Caption, ex.Message))
                    End Try
                ElseIf _omp.C = "ISNULL" Then
                    ' ISNULL and NOTISNULL test only the value at _omp.P1. An operator not listed
                    ' in this chain is skipped without an error entry.
                    If Not IsDBNull(drPrt.item(_omp.P1)) Then
                        hsErr.Add(String.Format("NOT({0} {1})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C))
                    End If
                ElseIf _omp.C = "NOTISNULL" Then
                    If IsDBNull(drPrt.item(_omp.P1)) Then
                        hsErr.Add(String.Format("NOT({0} {1})", drPrt.Table.Columns(_omp.P1).Caption, _omp.C))
                    End If
                End If

            Next
        End If
        ' Example with one failed rule: a space, dash and space, then the part file, two spaces,
        ' and the NOT(...) entry inside parentheses.
        If hsErr.Count > 0 Then
            GetNstPrtCompare = strError & " (" & String.Join("; ", hsErr) & ")"
        Else
            GetNstPrtCompare = ""
        End If

    End Function

End Class
