' Rewrites named SQL parameters so that one command text can run on different ADO.NET providers.
' GetPfType classifies a command by its runtime type name. CommandFix turns @name markers into the
' provider's form, and CommandFixx does the same for :name markers. Both also rename matching
' entries already in the command's Parameters collection, so parameters must be added before
' either is called. The CreatePara overloads build parameters specific to the provider, and NZ and
' GetDateTime normalise values that go to or come from the database.
Option Strict On '// prohibit any automatic data type conversion
Option Explicit On

Imports System.Data.Common
Imports System.Text.RegularExpressions

Imports System.Data.SqlClient

Public Class clsDbPf
    ''' <summary>
    ''' Matches the full type name by namespace prefix, ignoring case, so
    ''' "System.Data.OleDb.OleDbCommand" gives pf_OleDb. Any other provider yields pf_Unknown.
    ''' </summary>
    Public Shared Function GetPfType(strType As String) As EnumPfType
        If strType.StartsWith("System.Data.OleDb.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_OleDb
        End If

        If strType.StartsWith("System.Data.OracleClient.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_OracleClient
        End If

        If strType.StartsWith("Oracle.ManagedDataAccess.Client.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_OracleManagedDataAccessClient
        End If

        If strType.StartsWith("System.Data.SqlClient.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_SqlClient
        End If

        If strType.StartsWith("System.Data.SqlServerCe.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_SqlServerCe
        End If

        Return EnumPfType.pf_Unknown
    End Function

    Public Shared Sub CommandFix(ByRef dbCmd As DbCommand)
        Try
            Dim strCmd As String = dbCmd.CommandText
            Dim prefix As String = ""
            Dim bUseParaPos As Boolean = True

            Dim strPara As String = Nothing
            Dim regExp As New Regex("@\w+")
            ' Get the DbCommand type and see what value we need for the parameter prefix
            Select Case GetPfType(dbCmd.GetType().ToString())
                Case EnumPfType.pf_OleDb
                    bUseParaPos = True
                    prefix = "?"
                Case EnumPfType.pf_OracleClient
                    bUseParaPos = False
                    prefix = ":"
                Case EnumPfType.pf_OracleManagedDataAccessClient
                    bUseParaPos = False
                    prefix = ":"
                Case EnumPfType.pf_SqlClient, EnumPfType.pf_SqlServerCe
                    bUseParaPos = False
                    prefix = "@"
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
            If bUseParaPos Then
                Dim match As Match = regExp.Match(strCmd)
                Do While (match.Success)
                    ' The whole marker is replaced by ?, and the search restarts from the
                    ' beginning. This ends because ? never matches @\w+; for example, "a=@a AND
                    ' b=@b" becomes "a=? AND b=?".
                    strCmd = strCmd.Substring(0, match.Index) + prefix + strCmd.Substring(match.Index + match.Length)
                    ' Set up the paramter name
                    strPara = match.Value
                    ' check for additional matches
                    match = regExp.Match(strCmd)
                Loop
            Else
                Dim startpos As Integer = 0
                Dim match As Match = regExp.Match(strCmd, startpos)
                Do While (match.Success)
                    ' Only the @ is swapped for the one-character prefix, so the text length is
                    ' unchanged and the match positions stay valid; for example, "a=@id" becomes
                    ' "a=:id".
                    strCmd = strCmd.Substring(0, match.Index) + prefix + strCmd.Substring(match.Index + 1)
                    ' we must advance the pointer
                    startpos = match.Index + match.Length
                    ' set the paramter name
                    strPara = match.Value
                    ' check to see if the parameter by that name was added
                    If (dbCmd.Parameters.Contains(strPara)) Then
                        Dim para As DbParameter = dbCmd.Parameters(strPara)
                        ' A parameter added as "@id" is renamed ":id" to match the rewritten
                        ' marker. A marker with no such parameter is changed only in the text.
                        strPara = prefix + strPara.Replace("@", "")
                        para.ParameterName = strPara
                    End If
                    ' check for additional matches
                    match = regExp.Match(strCmd, startpos)
                Loop
            End If
            dbCmd.CommandText = strCmd
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Sub CommandFixx(ByRef dbCmd As DbCommand)
        Try
            Dim strCmd As String = dbCmd.CommandText
            Dim prefix As String = ""
            Dim bUseParaPos As Boolean = True

            Dim strPara As String = Nothing
            Dim regExp As New Regex(":\w+")
            ' Get the DbCommand type and see what value we need for the parameter prefix
            Select Case GetPfType(dbCmd.GetType().ToString())
                Case EnumPfType.pf_OleDb
                    bUseParaPos = True
                    prefix = "?"
                Case EnumPfType.pf_OracleClient
                    bUseParaPos = False
                    prefix = ":"
                    Exit Sub
                Case EnumPfType.pf_OracleManagedDataAccessClient
                    bUseParaPos = False
                    prefix = ":"
                    Exit Sub
                Case EnumPfType.pf_SqlClient, EnumPfType.pf_SqlServerCe
                    bUseParaPos = False
                    prefix = "@"
                Case Else
                    Exit Sub
            End Select
            If bUseParaPos Then
                Dim match As Match = regExp.Match(strCmd)
                Do While (match.Success)
                    strCmd = strCmd.Substring(0, match.Index) + prefix + strCmd.Substring(match.Index + match.Length)
                    ' Set up the paramter name
                    strPara = match.Value
                    ' check for additional matches
                    match = regExp.Match(strCmd)
                Loop
            Else
                Dim startpos As Integer = 0
                Dim match As Match = regExp.Match(strCmd, startpos)
                Do While (match.Success)
                    ' As in CommandFix, only the single : is replaced, so lengths and positions
                    ' stay the same. ":id" becomes "@id", and a parameter named ":id" is renamed
                    ' "@id".
                    strCmd = strCmd.Substring(0, match.Index) + prefix + strCmd.Substring(match.Index + 1)
                    ' we must advance the pointer
                    startpos = match.Index + match.Length
                    ' set the paramter name
                    strPara = match.Value
                    ' check to see if the parameter by that name was added
                    If (dbCmd.Parameters.Contains(strPara)) Then
                        Dim para As DbParameter = dbCmd.Parameters(strPara)
                        strPara = prefix + strPara.Replace(":", "")
                        para.ParameterName = strPara
                    End If
                    ' check for additional matches
                    match = regExp.Match(strCmd, startpos)
                Loop
            End If
            dbCmd.CommandText = strCmd
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The parameter comes from the command's own CreateParameter, so its type matches the
    ''' provider. It is returned without being added to dbCmd.Parameters; the caller adds it, and
    ''' must do so before calling CommandFix if the name is to be renamed.
    ''' </summary>
    Public Shared Function CreatePara(ByRef dbCmd As DbCommand, strParameterName As String, objDbType As DbType, intSize As Integer, objValue As Object) As DbParameter
        Dim para As DbParameter = dbCmd.CreateParameter()
        para.ParameterName = strParameterName
        para.DbType = objDbType
        para.Size = intSize
        para.Value = objValue
        Return para
    End Function

    ''' <summary>
    ''' Same as the overload above, but Size is left unset.
    ''' </summary>
    Public Shared Function CreatePara(ByRef dbCmd As DbCommand, strParameterName As String, objDbType As DbType, objValue As Object) As DbParameter
        Dim para As DbParameter = dbCmd.CreateParameter()
        para.ParameterName = strParameterName
        para.DbType = objDbType
        para.Value = objValue
        Return para
    End Function

    ''' <summary>
    ''' Sets only the name and value, leaving DbType and Size unset.
    ''' </summary>
    Public Shared Function CreatePara(ByRef dbCmd As DbCommand, strParameterName As String, objValue As Object) As DbParameter
        Dim para As DbParameter = dbCmd.CreateParameter()
        para.ParameterName = strParameterName
        para.Value = objValue
        Return para
    End Function

    ''' <summary>
    ''' Drops the fraction of a second, so 10:15:30.750 becomes 10:15:30.000. The result's Kind is
    ''' Unspecified whatever the Kind of the input was.
    ''' </summary>
    Public Shared Function GetDateTime(val As DateTime) As DateTime
        Return New DateTime(val.Year, val.Month, val.Day, val.Hour, val.Minute, val.Second)
    End Function

    ''' <summary>
    ''' Returns DefaultValue when Value is Nothing or DBNull.Value, as read from a nullable column;
    ''' any other value passes through unchanged.
    ''' </summary>
    Public Shared Function NZ(Value As Object, DefaultValue As Object) As Object
        If IsNothing(Value) Then
            Return DefaultValue
        ElseIf IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function
End Class
