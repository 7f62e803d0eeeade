' Provides shared helpers for ADO.NET commands: it identifies the provider from the command's type
' name and rewrites parameter placeholders in command text so one SQL string can serve several
' providers. GetPfType feeds both rewrite routines, which pick a placeholder style and then either
' replace whole names positionally or swap only the prefix character and rename matching entries
' in dbCmd.Parameters. The CreatePara overloads build parameters through the command, and the
' remaining functions normalise dates and null values.
Option Explicit On
Option Strict On

Public Class clsDbPf

    ''' <summary>
    ''' Classifies a provider by a case-insensitive prefix of a full type name; for example
    ''' "System.Data.SqlClient.SqlCommand" yields pf_SqlClient, and a name matching none of the
    ''' listed namespaces yields pf_Unknown.
    ''' </summary>
    Public Shared Function GetPfType(ByVal strType As String) As EnumPfType
        If strType.StartsWith("System.Data.OleDb.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_OleDb
        ElseIf strType.StartsWith("System.Data.OracleClient.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_OracleClient
        ElseIf strType.StartsWith("Oracle.ManagedDataAccess.Client.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_OracleManagedDataAccessClient
        ElseIf strType.StartsWith("System.Data.SqlClient.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_SqlClient
        ElseIf strType.StartsWith("System.Data.SqlServerCe.", StringComparison.CurrentCultureIgnoreCase) Then
            Return EnumPfType.pf_SqlServerCe
        Else
            Return EnumPfType.pf_Unknown
        End If
    End Function

    'gewandelt von @ auf sDbType
    Public Shared Sub CommandFix(ByRef dbCmd As Data.Common.DbCommand)
        ' Rewrites @name placeholders for the command's provider: OleDb gets positional ?, both
        ' Oracle providers get :name with matching parameters renamed, and SqlClient, SqlServerCe
        ' and unknown providers return with text and parameters untouched.
        Try
            Dim strCommand As String = dbCmd.CommandText
            Dim sDbType As String = ""
            Dim bPositionCount As Boolean = True

            Dim ParameterName As String = ""

            Dim regex As New System.Text.RegularExpressions.Regex("@\w+")
            Dim mMatch As System.Text.RegularExpressions.Match

            ' The provider is read from the runtime type of the command object, so a command type
            ' outside the listed namespaces falls through to Case Else.
            Select Case GetPfType(dbCmd.GetType.ToString)
                Case EnumPfType.pf_OleDb
                    bPositionCount = True
                    sDbType = "?"
                Case EnumPfType.pf_OracleClient
                    bPositionCount = False
                    sDbType = ":"
                Case EnumPfType.pf_OracleManagedDataAccessClient
                    bPositionCount = False
                    sDbType = ":"
                Case EnumPfType.pf_SqlClient, EnumPfType.pf_SqlServerCe
                    'nothing to do
                    bPositionCount = False
                    sDbType = "@"
                    Return
                Case Else
                    Return
            End Select

            ' Each match is replaced whole and the search restarts at the beginning of the new
            ' text, which ends because ? cannot match @\w+; "A=@id AND B=@x" becomes "A=? AND
            ' B=?". Parameter names are left as they are, so binding depends on the order of the
            ' parameters in the collection.
            If bPositionCount Then
                mMatch = regex.Match(strCommand)
                Do While mMatch.Success
                    strCommand = strCommand.Substring(0, mMatch.Index) & sDbType & strCommand.Substring(mMatch.Index + mMatch.Length)
                    ParameterName = mMatch.Value
                    mMatch = regex.Match(strCommand)
                Loop
            Else
                ' Only the single @ character is swapped, so the text keeps its length and Index +
                ' Length lands just past the name just rewritten; "A=@id" becomes "A=:id".
                Dim iPosition As Integer = 0

                mMatch = regex.Match(strCommand, iPosition)
                Do While mMatch.Success
                    strCommand = strCommand.Substring(0, mMatch.Index) & sDbType & strCommand.Substring(mMatch.Index + 1)
                    iPosition = mMatch.Index + mMatch.Length
                    ParameterName = mMatch.Value

                    ' Only a parameter whose name equals the placeholder including its @ is
                    ' renamed, here from @id to :id; a placeholder with no such parameter changes
                    ' only in the text.
                    If dbCmd.Parameters.Contains(ParameterName) Then
                        Dim aParameter As Data.Common.DbParameter = dbCmd.Parameters.Item(ParameterName)
                        ParameterName = sDbType & ParameterName.Replace("@", "")
                        aParameter.ParameterName = ParameterName
                    End If
                    mMatch = regex.Match(strCommand, iPosition)
                Loop
            End If
            ' The text is written back only after every placeholder has been processed, and any
            ' exception from these steps is rethrown unchanged.
            dbCmd.CommandText = strCommand
        Catch ex As Exception
            Throw
        End Try
    End Sub
    'gewandelt von @ auf sDbType
    Public Shared Sub CommandFixx(ByRef dbCmd As Data.Common.DbCommand)
        ' Mirror of CommandFix for text written with :name placeholders: OleDb again gets
        ' positional ?, SqlClient and SqlServerCe get @name with matching parameters renamed, and
        ' Oracle and unknown providers return unchanged.
        Try
            Dim strCommand As String = dbCmd.CommandText
            Dim sDbType As String = ""
            Dim bPositionCount As Boolean = True

            Dim ParameterName As String = ""

            Dim regex As New System.Text.RegularExpressions.Regex(":\w+")
            Dim mMatch As System.Text.RegularExpressions.Match

            Select Case GetPfType(dbCmd.GetType.ToString)
                Case EnumPfType.pf_OleDb
                    bPositionCount = True
                    sDbType = "?"
                Case EnumPfType.pf_OracleClient
                    bPositionCount = False
                    sDbType = ":"
                    Return
                Case EnumPfType.pf_OracleManagedDataAccessClient
                    bPositionCount = False
                    sDbType = ":"
                    Return
                Case EnumPfType.pf_SqlClient, EnumPfType.pf_SqlServerCe
                    bPositionCount = False
                    sDbType = "@"
                Case Else
                    Return
            End Select

            ' As in CommandFix, "A=:id" becomes "A=?" for OleDb, and restarting from the beginning
            ' ends because ? does not match :\w+.
            If bPositionCount Then
                mMatch = regex.Match(strCommand)
                Do While mMatch.Success
                    strCommand = strCommand.Substring(0, mMatch.Index) & sDbType & strCommand.Substring(mMatch.Index + mMatch.Length)
                    ParameterName = mMatch.Value
                    mMatch = regex.Match(strCommand)
                Loop
            Else
                ' For the SQL Server providers "A=:id" becomes "A=@id", and a parameter named :id,
                ' if present, is renamed @id.
                Dim iPosition As Integer = 0

                mMatch = regex.Match(strCommand, iPosition)
                Do While mMatch.Success
                    strCommand = strCommand.Substring(0, mMatch.Index) & sDbType & strCommand.Substring(mMatch.Index + 1)
                    iPosition = mMatch.Index + mMatch.Length
                    ParameterName = mMatch.Value

                    If dbCmd.Parameters.Contains(ParameterName) Then
                        Dim aParameter As Data.Common.DbParameter = dbCmd.Parameters.Item(ParameterName)
                        ParameterName = sDbType & ParameterName.Replace(":", "")
                        aParameter.ParameterName = ParameterName
                    End If
                    mMatch = regex.Match(strCommand, iPosition)
                Loop
            End If
            dbCmd.CommandText = strCommand
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the parameter through the command's own factory, so it has that provider's concrete
    ''' type; it is not added to dbCmd.Parameters, which the caller must do.
    ''' </summary>
    Public Shared Function CreatePara(ByRef dbCmd As Data.Common.DbCommand, ByVal strParameterName As String, ByVal objDbType As Data.DbType, ByVal intSize As Int32, ByVal objValue As Object) As Data.Common.DbParameter
        Dim iPara As Data.Common.DbParameter = dbCmd.CreateParameter
        iPara.ParameterName = strParameterName
        iPara.DbType = objDbType
        iPara.Size = intSize
        iPara.Value = objValue
        Return iPara
    End Function

    ''' <summary>
    ''' Same as the sized overload but leaves Size at the provider's default.
    ''' </summary>
    Public Shared Function CreatePara(ByRef dbCmd As Data.Common.DbCommand, ByVal strParameterName As String, ByVal objDbType As Data.DbType, ByVal objValue As Object) As Data.Common.DbParameter
        Dim iPara As Data.Common.DbParameter = dbCmd.CreateParameter
        iPara.ParameterName = strParameterName
        iPara.DbType = objDbType
        iPara.Value = objValue
        Return iPara
    End Function

    ''' <summary>
    ''' Sets only name and value, leaving DbType and Size at whatever the provider's parameter
    ''' starts with.
    ''' </summary>
    Public Shared Function CreatePara(ByRef dbCmd As Data.Common.DbCommand, ByVal strParameterName As String, ByVal objValue As Object) As Data.Common.DbParameter
        Dim iPara As Data.Common.DbParameter = dbCmd.CreateParameter
        iPara.ParameterName = strParameterName
        iPara.Value = objValue
        Return iPara
    End Function

    ''' <summary>
    ''' Rebuilds the value from its parts down to seconds, dropping milliseconds and finer ticks;
    ''' the result's Kind is Unspecified whatever the input's Kind was.
    ''' </summary>
    Public Shared Function GetDateTime(val As DateTime) As DateTime
        Return New DateTime(val.Year, val.Month, val.Day, val.Hour, val.Minute, val.Second)
    End Function

    ''' <summary>
    ''' Clamps into a fixed window but returns a point one hour inside it rather than the bound:
    ''' 1700-01-01 yields 1753-01-01 13:00:00, anything after 9999-12-13 11:59:59 yields 9999-12-13
    ''' 10:59:59, and values exactly on a bound pass through.
    ''' </summary>
    Public Shared Function CorrectDateTime(ByVal dDate As DateTime) As DateTime
        Dim dMin As New DateTime(1753, 1, 1, 12, 0, 0)
        Dim dMax As New DateTime(9999, 12, 13, 11, 59, 59)
        If dDate < dMin Then
            dDate = dMin.AddHours(1)
        ElseIf dDate > dMax Then
            dDate = dMax.AddHours(-1)
        End If
        Return dDate
    End Function

    ''' <summary>
    ''' Returns DefaultValue for Nothing and for DBNull.Value, the value a DataRow or data reader
    ''' gives for SQL NULL; any other value, including an empty string or zero, is returned as is.
    ''' </summary>
    Public Shared Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If IsNothing(Value) Then
            Return DefaultValue
        ElseIf IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function

End Class
