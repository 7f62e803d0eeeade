' Static helpers that make one SQL text and parameter set work across ADO.NET providers. GetPfType
' derives the provider kind from a type's full name, and CommandFix uses it to rewrite SQL written
' with @name parameters and SQL Server-style SUBSTRING into OleDb or Oracle form, renaming
' matching parameters in step. The class also creates, opens and closes connections from
' configuration settings and builds parameters through a factory or a command. GetDbType maps type
' names to DbType through a shared cache, and two helpers turn SELECT text into count queries or
' detect a descending ORDER BY.
Option Compare Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Data.Common
Imports Oracle.ManagedDataAccess.Client
Public Class clsDbPf

    ''' <summary>
    ''' Cache from type name to DbType for GetDbType(String), with case-insensitive keys; it is
    ''' filled lazily and only with names that parsed.
    ''' </summary>
    Private Shared _htDbType As New Hashtable(StringComparer.CurrentCultureIgnoreCase)

    ''' <summary>
    ''' Matches on the namespace prefix of a full type name, e.g. "System.Data.SqlClient.SqlCommand"
    ''' gives pf_SqlClient; both SQLite namespaces map to Sqlite and any other name to pf_Unknown.
    ''' </summary>
    Public Shared Function GetPfType(ByVal strType As String) As EnumPfType
        If strType.StartsWith("System.Data.OleDb.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.pf_OleDb
        ElseIf strType.StartsWith("System.Data.OracleClient.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.pf_OracleClient
        ElseIf strType.StartsWith("Oracle.ManagedDataAccess.Client.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.pf_OracleManagedDataAccessClient
        ElseIf strType.StartsWith("System.Data.SqlClient.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.pf_SqlClient
        ElseIf strType.StartsWith("System.Data.Odbc.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.Odbc
        ElseIf strType.StartsWith("Mono.Data.Sqlite.", StringComparison.CurrentCultureIgnoreCase) = True OrElse strType.StartsWith("System.Data.SQLite.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.Sqlite
        ElseIf strType.StartsWith("Npgsql.", StringComparison.CurrentCultureIgnoreCase) = True Then
            Return EnumPfType.Postgres
        Else
            Return EnumPfType.pf_Unknown
        End If
    End Function

    Public Shared Sub CommandFix(ByRef dbCmd As DbCommand)
        Try
            Dim strSql As String = dbCmd.CommandText
            Dim strParamSign As String = ""
            Dim blnIsSpecify As Boolean = True

            Dim strParamName As String

            Dim regEx As New Regex("@\w+")
            Dim objMatch As Match

            ' Only the command's runtime type decides the dialect; OleDb and both Oracle kinds are
            ' rewritten, and every other kind returns at Case Else with CommandText untouched.
            Dim pfType As EnumPfType = GetPfType(dbCmd.GetType.ToString())
            Select Case pfType
                Case EnumPfType.pf_OleDb
                    blnIsSpecify = True
                    strParamSign = "?"
                    If strSql.IndexOf("SUBSTRING", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        ' Replace follows Option Compare Text, so "substring" in any case is
                        ' replaced too.
                        strSql = Replace(strSql, "SUBSTRING", "MID")
                    End If

                Case EnumPfType.pf_OracleClient
                    blnIsSpecify = False
                    strParamSign = ":"
                    If strSql.IndexOf("SUBSTRING", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        strSql = Replace(strSql, "SUBSTRING", "dbms_lob.substr")
                        ' Because dbms_lob.substr takes the amount before the offset, a leading ",
                        ' 1" is dropped, e.g. "dbms_lob.substr(NOTE, 1, 255)" becomes
                        ' "dbms_lob.substr(NOTE, 255)"; this only applies when the first argument
                        ' has no comma or parenthesis and the spacing is exactly ", 1, 255)".
                        strSql = Regex.Replace(strSql, "(dbms_lob\.substr\([^,()]*), 1, 255\)", "$1, 255)", RegexOptions.IgnoreCase)
                    End If
                    ' String.Replace is case-sensitive, so only the uppercase " AS " with single
                    ' spaces is removed; this also strips the " AS TEMP" alias produced by
                    ' GetSqlCount.
                    strSql = strSql.Replace(" AS ", " ")

                Case EnumPfType.pf_OracleManagedDataAccessClient
                    blnIsSpecify = False
                    strParamSign = ":"
                    If strSql.IndexOf("SUBSTRING", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        strSql = Replace(strSql, "SUBSTRING", "dbms_lob.substr")
                        strSql = Regex.Replace(strSql, "(dbms_lob\.substr\([^,()]*), 1, 255\)", "$1, 255)", RegexOptions.IgnoreCase)
                    End If
                    strSql = strSql.Replace(" AS ", " ")
                    ' A value of -1 makes ODP.NET fetch the whole LOB with each row.
                    CType(dbCmd, OracleCommand).InitialLOBFetchSize = -1

                    strSql = Regex.Replace(strSql, "'[^']*'|""[^""]*""|[^'""]+", Function(m As Match) If(m.Value.StartsWith("'") OrElse m.Value.StartsWith(""""), m.Value, m.Value.ToUpper))
                    ' Setting BINARY_CI sort with LINGUISTIC comparison makes the session compare
                    ' and sort case-insensitively; it changes the connection's session, so it
                    ' stays in effect for later commands on that connection.
                    Dim oraGlob As OracleGlobalization = CType(dbCmd.Connection, OracleConnection).GetSessionInfo
                    oraGlob.Sort = "BINARY_CI"
                    oraGlob.Comparison = "LINGUISTIC"
                    CType(dbCmd.Connection, OracleConnection).SetSessionInfo(oraGlob)

                Case Else
                    Return
            End Select

            ' OleDb binds by position, so each marker becomes "?" and parameter names are left
            ' alone; the collection order must match the order of appearance, e.g. "a=@x AND b=@y"
            ' becomes "a=? AND b=?".
            If blnIsSpecify = True Then
                objMatch = regEx.Match(strSql)
                While objMatch.Success
                    ' The text gets shorter, so the search restarts from the beginning each time;
                    ' it ends once no "@" marker remains.
                    strSql = strSql.Substring(0, objMatch.Index) & strParamSign & strSql.Substring(objMatch.Index + objMatch.Length)
                    strParamName = objMatch.Value
                    objMatch = regEx.Match(strSql)
                End While
            Else
                ' Named binding: only the "@" character is swapped for ":", so the length stays
                ' the same and the search can resume right after each match.
                Dim intStartPoint As Integer = 0
                objMatch = regEx.Match(strSql, intStartPoint)
                While objMatch.Success
                    strSql = strSql.Substring(0, objMatch.Index) & strParamSign & strSql.Substring(objMatch.Index + 1)
                    intStartPoint = objMatch.Index + objMatch.Length
                    strParamName = objMatch.Value

                    ' Only markers whose name matches a parameter are renamed, e.g. "@id" becomes
                    ' ":id" (":ID" for the managed client); markers without a matching parameter
                    ' keep their new ":" text only.
                    If dbCmd.Parameters.Contains(strParamName) = True Then
                        Dim pm As DbParameter = dbCmd.Parameters(strParamName)
                        strParamName = strParamSign & strParamName.Replace("@", "")
                        If pfType = EnumPfType.pf_OracleManagedDataAccessClient Then
                            strParamName = strParamName.ToUpper
                        End If
                        pm.ParameterName = strParamName
                        ' String parameters are switched to AnsiString, so they are sent as
                        ' non-Unicode text.
                        If pm.DbType = DbType.String Then
                            pm.DbType = DbType.AnsiString
                        End If
                        pm = Nothing
                    End If
                    objMatch = regEx.Match(strSql, intStartPoint)
                End While
            End If


            dbCmd.CommandText = strSql
        Catch err As Exception
            ' Rethrows the original exception unchanged, keeping its stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the connection of the setting (provider and connection string) and opens it when bolOpen is True.
    ''' </summary>
    Public Shared Sub Connection_Open(ByRef dbCnn As DbConnection, ByVal cnnSetting As System.Configuration.ConnectionStringSettings, ByVal bolOpen As Boolean)
        ' GetFactory throws if ProviderName is not a registered provider invariant name; the
        ' caller's variable is replaced through ByRef even when bolOpen is False.
        dbCnn = DbProviderFactories.GetFactory(cnnSetting.ProviderName).CreateConnection()
        dbCnn.ConnectionString = cnnSetting.ConnectionString
        If bolOpen Then dbCnn.Open()
    End Sub

    ''' <summary>
    ''' Closes and releases the connection; Nothing is allowed.
    ''' </summary>
    Public Shared Sub Connection_Close(ByRef dbCnn As DbConnection)
        If dbCnn Is Nothing Then Return
        ' Close is only called on a connection that is not already closed; the caller's variable
        ' still points to the disposed object afterwards.
        If dbCnn.State <> ConnectionState.Closed Then dbCnn.Close()
        dbCnn.Dispose()
    End Sub

    ''' <summary>
    ''' Overloads differ by source (factory or command) and by which of type, size and value they
    ''' set; properties left unset keep the provider's defaults.
    ''' </summary>
    Public Shared Function CreateParameter(ByRef dbPf As DbProviderFactory, ByVal strParameterName As String, ByVal dbType As DbType, ByVal intSize As Integer, ByVal objValue As Object) As DbParameter
        CreateParameter = dbPf.CreateParameter
        CreateParameter.ParameterName = strParameterName
        CreateParameter.DbType = dbType
        CreateParameter.Size = intSize
        CreateParameter.Value = objValue
    End Function
    Public Shared Function CreateParameter(ByRef dbPf As DbProviderFactory, ByVal strParameterName As String, ByVal dbType As DbType, ByVal objValue As Object) As DbParameter
        CreateParameter = dbPf.CreateParameter
        CreateParameter.ParameterName = strParameterName
        CreateParameter.DbType = dbType
        CreateParameter.Value = objValue
    End Function
    Public Shared Function CreateParameter(ByRef dbPf As DbProviderFactory, ByVal strSourceColumn As String, ByVal strTypeName As String, ByVal intSize As Integer) As DbParameter
        CreateParameter = dbPf.CreateParameter
        CreateParameter.ParameterName = "@" & strSourceColumn
        CreateParameter.SourceColumn = strSourceColumn
        CreateParameter.DbType = GetDbType(strTypeName)
        CreateParameter.Size = intSize
    End Function
    Public Shared Function CreateParameter(ByRef dbPf As DbProviderFactory, ByVal strParameterName As String, ByVal objValue As Object) As DbParameter
        CreateParameter = dbPf.CreateParameter
        CreateParameter.ParameterName = strParameterName
        CreateParameter.Value = objValue
    End Function

    Public Shared Function CreateParameter(ByRef dbCmd As DbCommand, ByVal strParameterName As String, ByVal dbType As DbType, ByVal intSize As Integer, ByVal objValue As Object) As DbParameter
        CreateParameter = dbCmd.CreateParameter
        CreateParameter.ParameterName = strParameterName
        CreateParameter.DbType = dbType
        CreateParameter.Size = intSize
        CreateParameter.Value = objValue
    End Function
    Public Shared Function CreateParameter(ByRef dbCmd As DbCommand, ByVal strParameterName As String, ByVal dbType As DbType, ByVal objValue As Object) As DbParameter
        CreateParameter = dbCmd.CreateParameter
        CreateParameter.ParameterName = strParameterName
        CreateParameter.DbType = dbType
        CreateParameter.Value = objValue
    End Function
    Public Shared Function CreateParameter(ByRef dbCmd As DbCommand, ByVal strSourceColumn As String, ByVal strTypeName As String, ByVal intSize As Integer) As DbParameter
        CreateParameter = dbCmd.CreateParameter
        CreateParameter.ParameterName = "@" & strSourceColumn
        CreateParameter.SourceColumn = strSourceColumn
        CreateParameter.DbType = GetDbType(strTypeName)
        CreateParameter.Size = intSize
    End Function
    Public Shared Function CreateParameter(ByRef dbCmd As DbCommand, ByVal strParameterName As String, ByVal objValue As Object) As DbParameter
        CreateParameter = dbCmd.CreateParameter
        CreateParameter.ParameterName = strParameterName
        CreateParameter.Value = objValue
    End Function

    ''' <summary>
    ''' .Net Type 轉資料庫 Type 
    ''' </summary>
    ''' <param name="type">.Net Type</param>
    ''' <returns>資料庫 Type</returns>
    ''' <remarks>如果轉換不過時, 傳回 DbType.String</remarks>
    Public Shared Function GetDbType(ByVal type As Type) As DbType
        ' Type.Name has no namespace, so e.g. GetType(Int32) gives "Int32", which parses to
        ' DbType.Int32, while a name such as "Byte[]" has no matching member.
        Dim strType = type.Name.Replace("System.", "")
        GetDbType = DbType.String

        Try
            GetDbType = System.Enum.Parse(GetType(DbType), strType, True)
        Catch err As Exception

        End Try
    End Function

    ''' <summary>
    ''' .Net Type 轉資料庫 Type 
    ''' </summary>
    ''' <param name="typeName">.Net Type 名稱</param>
    ''' <returns>資料庫 Type</returns>
    ''' <remarks>如果轉換不過時, 傳回 DbType.String</remarks>
    Public Shared Function GetDbType(ByVal typeName As String) As DbType
        ' e.g. "System.DateTime" is reduced to "DateTime" and cached as DbType.DateTime; names
        ' that fail to parse are not cached, so they are parsed again on each call.
        Dim strType = typeName.Replace("System.", "")
        GetDbType = DbType.String

        Try
            If _htDbType.ContainsKey(strType) = False Then
                GetDbType = System.Enum.Parse(GetType(DbType), strType, True)
                _htDbType.Add(strType, GetDbType)
            End If
            GetDbType = CType(_htDbType(strType), DbType)
        Catch err As Exception

        End Try
    End Function

    ''' <summary>
    ''' 判斷 SQL 敘述中, ORDER BY 的 DESC 是否有使用
    ''' </summary>
    ''' <param name="sql">Sql 敘述</param>
    ''' <returns>True 有使用</returns>
    ''' <remarks>如果該 SQL 行成比較多行時, 無法適用</remarks>
    Public Shared Function IsSqlOrderByDesc(ByVal sql As String) As Boolean
        ' Looks from the first "order by" (exactly one space) to the end, so a DESC anywhere after
        ' it counts, including inside a later clause or subquery.
        sql = sql.ToLower
        Dim intIndex = sql.IndexOf("order by")
        If intIndex = -1 Then Return False
        If Regex.IsMatch(sql.Substring(intIndex), "\bdesc\b") = False Then Return False
        Return True
    End Function

    ''' <summary>
    ''' 將日期欄位的毫秒歸零
    ''' </summary>
    ''' <param name="val">原資料</param>
    ''' <returns>毫秒歸零的資料</returns>
    Public Shared Function GetDateTime(ByVal val As DateTime) As DateTime
        ' Drops everything below a second, and the result's Kind is Unspecified whatever the
        ' input's Kind was.
        Return New DateTime(val.Year, val.Month, val.Day, val.Hour, val.Minute, val.Second)
    End Function

    ''' <summary>
    ''' 將 SQL 敘述, 變更為計算筆數之 SQL
    ''' </summary>
    ''' <param name="sql">原 SQL 敘述</param>
    ''' <returns>計算筆數 SQL 敘述</returns>
    Public Shared Function GetSqlCount(ByVal sql As String) As String
        ' Text lacking "SELECT " or " FROM" is treated as a table expression, e.g. "T WHERE X=1"
        ' becomes "SELECT COUNT(*) FROM T WHERE X=1".
        Dim intSelect = sql.IndexOf("SELECT ", StringComparison.CurrentCultureIgnoreCase)
        Dim intFrom = sql.IndexOf(" FROM", StringComparison.CurrentCultureIgnoreCase)
        If intSelect = -1 OrElse intFrom = -1 Then
            sql = "SELECT COUNT(*) FROM " & sql
        Else
            ' Everything from the first " ORDER BY " on is cut, e.g. "SELECT a FROM t ORDER BY a"
            ' becomes "SELECT COUNT(*) FROM (SELECT a FROM t) AS TEMP".
            Dim intIndex = sql.IndexOf(" ORDER BY ", StringComparison.CurrentCultureIgnoreCase)
            If intIndex > -1 Then
                sql = sql.Substring(0, intIndex)
            End If
            sql = "SELECT COUNT(*) FROM (" & sql & ") AS TEMP"
        End If
        Return sql
    End Function

End Class
