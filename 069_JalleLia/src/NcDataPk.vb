' Generates the next key for a record in the NcData or Data table, either from the current time or
' by incrementing a value against what the Filename and ProgramNumber columns already hold.
' GetNewPrimaryKey reads the mode and options from an INcDataPk, builds a provider-specific
' SELECT, reads the existing values and hands the starting value to IncrementStr. IncrementStr
' relies on SplitStrInStrNum to separate a text part from a number part. The connection is opened
' only if it arrives closed, and it is closed again only in that case. Errors are shown in a
' message box and yield an empty string.
Imports System.Data.Common
Imports System.Numerics
Imports System.Windows.Forms
Imports BrariTro
Imports MelneNor

Public Class NcDataPk
    ''' <summary>
    ''' Holds a value split in two: Str is the text before the split point and Num is the rest. Num
    ''' is kept as a string so its leading zeros survive and later set the padding width.
    ''' </summary>
    Private Structure strucStrNum
        Public Str As String
        Public Num As String
    End Structure
    ''' <summary>
    ''' Returns the next key for value. isPrimaryKey picks Filename over ProgramNumber, and
    ''' bolNcDataIsTable picks NcData over Data. With PrimaryKeySynchron set, both columns are
    ''' searched together, so the new key is checked against both. Every result except the two
    ''' timestamp modes goes through the configured casing and file-name character replacement. An
    ''' empty string means the call failed.
    ''' </summary>
    Public Shared Function GetNewPrimaryKey(
                                            ByVal value As String,
                                            ByVal isPrimaryKey As Boolean,
                                            ByVal objCnn As DbConnection,
                                            ByVal objNcDataPk As INcDataPk,
                                            ByVal bolNcDataIsTable As Boolean) As String
        ' Starts True so that an exception thrown before the connection is touched cannot make the
        ' Catch block close a connection this call did not open.
        Dim bolWasOpen As Boolean = True
        Try
            ' The timestamp modes return before the connection is opened, with no database check
            ' for duplicates and without the casing and character replacement done at the end.
            If objNcDataPk.PrimaryKeyMode = INcDataPk.enumPrimaryKeyMode.DateTime Then
                Return Now.ToString("yyyyMMdd_HHmmss")
            End If
            If objNcDataPk.PrimaryKeyMode = INcDataPk.enumPrimaryKeyMode.DateShortTime Then
                Return Now.ToString("yyMMddHHmmss")
            End If

            ' strTable is one of these two literals, and it is concatenated into every query
            ' below.
            Dim strTable As String = "NcData"
            If Not bolNcDataIsTable Then strTable = "Data"
            Dim bi As BigInteger = 0
            ' isNumeric means the whole value parses as an integer of any size. It chooses between
            ' the all-digits queries and the prefix queries below.
            Dim isNumeric As Boolean = BigInteger.TryParse(value, bi)
            Dim strsn As strucStrNum = SplitStrInStrNum(value)
            Dim strLike As String = "%"
            ' strLike stays '%' for empty or numeric input. Otherwise it is the text part plus
            ' '%': if the split gives Str 'PRG' and Num '012', it is 'PRG%'. With no number part,
            ' the last character of Str is dropped first, so Str 'AB' gives 'A%', which also
            ' matches 'AC'.
            If value.Trim.Length > 0 And Not isNumeric Then
                If strsn.Num.Length = 0 Then
                    strLike = strsn.Str.Substring(0, strsn.Str.Length - 1) + "%"
                Else
                    strLike = strsn.Str + "%"
                End If
            End If
            ' From here on, bolWasOpen records whether the caller's connection was already open,
            ' and only a connection opened here is closed at the end or in the Catch block.
            bolWasOpen = False
            If objCnn.State = ConnectionState.Closed Then
                objCnn.Open()
            Else
                bolWasOpen = True
            End If  'open because we possibly want to create parameter
            Dim cmd As DbCommand = objCnn.CreateCommand
            ' The provider kind comes from the command's runtime type name and picks the SQL
            ' dialect. SqlClient tests for all-digit values with PATINDEX, the two Oracle
            ' providers with TRANSLATE, and any other provider with IsNumeric plus a LIKE
            ' exclusion.
            Dim typ As EnumPfType = clsDbPf.GetPfType(cmd.GetType.ToString)

            ' Standard mode loads every existing value that could collide, then increments value
            ' until the result is not in that set.
            If objNcDataPk.PrimaryKeyMode = INcDataPk.enumPrimaryKeyMode.Standard Then
                ' Synchron queries take the UNION of Filename and ProgramNumber, so the new key is
                ' checked against both columns at once.
                If objNcDataPk.PrimaryKeySynchron Then
                    ' With empty input, every existing value is loaded, because IncrementStr will
                    ' build the key from nothing.
                    If value.Trim.Length = 0 Then
                        If typ = EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T"
                        ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T"
                        Else
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T"
                        End If
                    Else
                        ' Numeric input is only compared with all-digit values, so text values are
                        ' filtered out in the query.
                        If isNumeric Then
                            If typ = EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE PATINDEX('%[^0-9]%', T.V) = 0"
                            ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
                            Else
                                cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " Where (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%')) union SELECT ProgramNumber as V FROM " & strTable & " Where (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))) T"
                            End If
                        Else
                            ' Text input is compared only with non-all-digit values that sort
                            ' after the text part and match strLike, which narrows the set to the
                            ' same prefix.
                            If typ = EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE PATINDEX('%[^0-9]%', T.V) > 0 AND T.V > @paraStr AND T.V LIKE @paraLike"
                            ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE LENGTH(TRIM(TRANSLATE( T.V, ' 0123456789', ' '))) Is NOT Null AND T.V > @paraStr AND T.V LIKE @paraLike"
                            Else
                                cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " Where NOT (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%')) union SELECT ProgramNumber as V FROM " & strTable & " Where NOT (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))) T WHERE T.V > @paraStr AND T.V LIKE @paraLike"
                            End If
                            ' Parameters are added only in the text-input branches, the only
                            ' queries that reference @paraStr and @paraLike.
                            cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@paraStr", DbType.String, 225, strsn.Str))
                            cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@paraLike", DbType.String, 225, strLike))
                        End If

                    End If
                Else
                    ' Without synchron, isPrimaryKey selects the Filename column. The Else branch
                    ' repeats the same three cases (empty, numeric, text) for ProgramNumber.
                    If isPrimaryKey Then
                        If value.Trim.Length = 0 Then
                            If typ = EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " "
                            ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " "
                            Else
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " "
                            End If
                        Else
                            If isNumeric Then
                                If typ = EnumPfType.pf_SqlClient Then
                                    cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', Filename) = 0"
                                ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                    cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is Null"
                                Else
                                    cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " Where (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%'))"
                                End If
                            Else
                                If typ = EnumPfType.pf_SqlClient Then
                                    cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', Filename) > 0 AND Filename > @paraStr AND Filename LIKE @paraLike"
                                ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                    cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is NOT Null AND Filename > @paraStr AND Filename LIKE @paraLike"
                                Else
                                    cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " Where NOT (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%')) AND Filename > @paraStr AND Filename LIKE @paraLike"
                                End If
                                cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@paraStr", DbType.String, 225, strsn.Str))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@paraLike", DbType.String, 225, strLike))
                            End If
                        End If
                    Else
                        If value.Trim.Length = 0 Then
                            If typ = EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " "
                            ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " "
                            Else
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " "
                            End If
                        Else
                            If isNumeric Then
                                If typ = EnumPfType.pf_SqlClient Then
                                    cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) = 0"
                                ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                    cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is Null"
                                Else
                                    cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " Where (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))"
                                End If
                            Else
                                If typ = EnumPfType.pf_SqlClient Then
                                    cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) > 0 AND ProgramNumber > @paraStr AND ProgramNumber LIKE @paraLike"
                                ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                                    cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is NOT Null AND ProgramNumber > @paraStr AND ProgramNumber LIKE @paraLike"
                                Else
                                    cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " Where NOT (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%')) AND ProgramNumber > @paraStr AND ProgramNumber LIKE @paraLike"
                                End If
                                cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@paraStr", DbType.String, 225, strsn.Str))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@paraLike", DbType.String, 225, strLike))
                            End If
                        End If
                    End If  ' If isPrimaryKey
                End If 'If objNcDataPk.PrimaryKeySynchron
                ' Values are stored upper-cased so the collision check below ignores case, and
                ' repeats from different rows collapse into one entry.
                Dim lst As New HashSet(Of String)
                cmd.Connection = objCnn
                clsDbPf.CommandFix(cmd)  ' fix audit trail disturbance, Fix for Audit Trail
                Dim rd As DbDataReader = Nothing
                rd = cmd.ExecuteReader()
                If rd.HasRows Then
                    While rd.Read
                        lst.Add(rd.GetValue(0).ToString.ToUpper)
                    End While
                End If
                rd.Close()
                ' Do...Loop While runs at least once, so value always advances even when it is
                ' itself free. For example, with {P010, P011} existing, input P009 and step 1, if
                ' the split gives Str 'P' and Num '009', the loop tries P010, then P011, and
                ' returns P012.
                Do
                    value = IncrementStr(value, objNcDataPk.PrimaryKeyNumStep, objNcDataPk.PrimaryKeyNumLength)
                Loop While lst.Contains(value.ToUpper)
            ElseIf objNcDataPk.PrimaryKeyMode = INcDataPk.enumPrimaryKeyMode.MaxStr Then
                ' MaxStr mode asks the database for the largest non-all-digit value in string
                ' order and increments it once, with no collision loop.
                If objNcDataPk.PrimaryKeySynchron Then
                    If typ = EnumPfType.pf_SqlClient Then
                        cmd.CommandText = "SELECT DISTINCT MAX(T.V) FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE PATINDEX('%[^0-9]%', T.V) > 0"
                    ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                        cmd.CommandText = "SELECT DISTINCT MAX(T.V) FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE LENGTH(TRIM(TRANSLATE( T.V, ' 0123456789', ' '))) Is NOT Null"
                    Else
                        cmd.CommandText = "SELECT DISTINCT MAX(T.V) FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE NOT (IsNumeric(T.V) AND NOT(T.V like '%[de.,]%'))"
                    End If
                Else
                    If isPrimaryKey Then
                        If typ = EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(Filename) as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', Filename) > 0"
                        ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(Filename) as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is NOT Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT MAX(Filename) as V FROM " & strTable & " WHERE NOT (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%'))"
                        End If
                    Else
                        If typ = EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(ProgramNumber) as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) > 0"
                        ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(ProgramNumber) as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is NOT Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT MAX(ProgramNumber) as V FROM " & strTable & " WHERE NOT (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))"
                        End If
                    End If
                End If 'If objNcDataPk.PrimaryKeySynchron
                cmd.Connection = objCnn
                clsDbPf.CommandFix(cmd)  ' fix audit trail disturbance, Fix for Audit Trail
                Dim rd As DbDataReader = Nothing
                rd = cmd.ExecuteReader()
                If rd.HasRows Then
                    While rd.Read
                        ' Only the first column of the first row is read. An aggregate without
                        ' GROUP BY yields a row even when nothing matches; its NULL reads as
                        ' DBNull, whose ToString is the empty string.
                        value = rd.GetValue(0).ToString
                        Exit While
                    End While
                Else
                    ' With no row, value becomes empty. IncrementStr then returns 'A' if the split
                    ' finds neither a text nor a number part.
                    value = ""
                End If
                rd.Close()
                ' In this mode the incoming value is discarded: only the database maximum decides
                ' the result.
                value = IncrementStr(value, objNcDataPk.PrimaryKeyNumStep, objNcDataPk.PrimaryKeyNumLength)
            ElseIf objNcDataPk.PrimaryKeyMode = INcDataPk.enumPrimaryKeyMode.MaxNum Then
                ' MaxNum mode finds the largest all-digit value and increments it, again ignoring
                ' the incoming value.
                If objNcDataPk.PrimaryKeySynchron Then
                    If typ = EnumPfType.pf_SqlClient Then
                        cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE PATINDEX('%[^0-9]%', T.V) = 0"
                    ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                        cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
                    Else
                        ' For other providers the maximum is computed in SQL through CDbl. For
                        ' SqlClient and Oracle, every all-digit value is returned and the maximum
                        ' is taken in code below.
                        cmd.CommandText = "SELECT DISTINCT Max(CDbl(T.V)) FROM (SELECT Filename as V FROM " & strTable & " UNION SELECT ProgramNumber as V FROM " & strTable & ") T WHERE (IsNumeric(T.V) AND NOT(T.V like '%[de.,]%'))"
                    End If
                Else
                    If isPrimaryKey Then
                        If typ = EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', Filename) = 0"
                        ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT Max(CDbl(Filename)) as V FROM " & strTable & " WHERE (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%'))"
                        End If
                    Else
                        If typ = EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) = 0"
                        ElseIf typ = EnumPfType.pf_OracleClient Or typ = EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strTable & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT Max(CDbl(ProgramNumber)) as V FROM " & strTable & " WHERE (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))"
                        End If
                    End If
                End If 'If objNcDataPk.PrimaryKeySynchron
                cmd.Connection = objCnn
                clsDbPf.CommandFix(cmd)  ' fix audit trail disturbance, Fix for Audit Trail
                Dim rd As DbDataReader = Nothing
                rd = cmd.ExecuteReader()
                If rd.HasRows Then
                    Dim lst As New HashSet(Of BigInteger)
                    While rd.Read
                        Dim biRow As BigInteger = 0
                        ' Rows that do not parse as BigInteger are skipped. Comparing as numbers
                        ' makes 100 outrank 99 and drops leading zeros.
                        If BigInteger.TryParse(rd.GetValue(0).ToString, biRow) Then
                            If Not lst.Contains(biRow) Then
                                lst.Add(biRow)
                            End If
                        End If
                    End While
                    ' If no row parsed, counting starts from '0'.
                    If lst.Count = 0 Then
                        value = "0"
                    Else
                        ' The maximum is written without leading zeros, so the width of the result
                        ' comes from PrimaryKeyNumLength. For example, a stored '00123' with step
                        ' 1 and length 5 gives 124 padded to '00124', if the split puts all of
                        ' '123' into Num.
                        value = lst.Max.ToString
                    End If
                Else
                    value = "0"
                End If
                rd.Close()
                value = IncrementStr(value, objNcDataPk.PrimaryKeyNumStep, objNcDataPk.PrimaryKeyNumLength)
            End If
            ' Closes only a connection this call opened, leaving a caller's open connection as it
            ' was.
            If Not bolWasOpen Then
                If objCnn.State = ConnectionState.Open Then objCnn.Close()
            End If

            ' CharacterCasing.Normal leaves the case unchanged.
            If objNcDataPk.PrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                value = value.ToLower
            ElseIf objNcDataPk.PrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                value = value.ToUpper
            End If
            ' The character replacement runs last, after casing, on every non-timestamp result.
            value = MelneNor.Text.ReplaceInvalidFileNameChars(value)
            Return value
        Catch ex As Exception
            ' On any failure, including one rethrown by IncrementStr, the connection is closed
            ' only if this call opened it. The full exception text is then shown, and the empty
            ' string is returned, so callers must treat '' as no key.
            If Not bolWasOpen AndAlso objCnn IsNot Nothing AndAlso objCnn.State <> ConnectionState.Closed Then objCnn.Close()
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Splits value at the index returned by MelneNor.Text.GetLastIndexOfNumber: Str is everything
    ''' before that index and Num is everything from it on. When the index is -1, both parts are
    ''' empty, not just Num.
    ''' </summary>
    Private Shared Function SplitStrInStrNum(ByVal value As String) As strucStrNum
        Dim intFirstIndex As Integer = MelneNor.Text.GetLastIndexOfNumber(value)
        Dim sn As strucStrNum
        If intFirstIndex > -1 Then
            sn.Str = value.Substring(0, intFirstIndex)
            sn.Num = value.Substring(intFirstIndex)
        Else
            sn.Str = ""
            sn.Num = ""
        End If
        Return sn
    End Function
    ''' <summary>
    ''' Returns the successor of value. A number part is increased by NumStep and kept at least as
    ''' wide as before and at least NumLength wide. Without a number part, the last letter is
    ''' advanced or a letter is appended.
    ''' </summary>
    Private Shared Function IncrementStr(value As String, NumStep As Integer, NumLength As Integer) As String
        Try
            Dim strsn As strucStrNum = SplitStrInStrNum(value)
            Dim strsn1 As New strucStrNum With {.Str = "", .Num = ""}
            If strsn.Num.Length = 0 Then
                ' No Number
                If strsn.Str.Length = 0 Then
                    ' Empty text with no number starts the sequence at 'A'.
                    strsn1.Str = "A"
                Else
                    ' The last character decides the result. A-Y and a-y step to the next letter
                    ' (AB gives AC), Z and z append a letter of the same case (AZ gives AZA), and
                    ' anything else appends 'A' (A- gives A-A).
                    Select Case strsn.Str(strsn.Str.Length - 1)
                        Case "A"c To "Y"c, "a"c To "y"c
                            ' Asc plus one gives the next letter because A-Y and a-y have
                            ' consecutive character codes.
                            strsn1.Str = strsn.Str.Substring(0, strsn.Str.Length - 1) & Chr(Asc(strsn.Str(strsn.Str.Length - 1)) + 1)
                        Case "Z"c
                            strsn1.Str = strsn.Str & "A"c
                        Case "z"c
                            strsn1.Str = strsn.Str & "a"c
                        Case Else
                            strsn1.Str = strsn.Str & "A"c
                    End Select
                End If
            Else
                ' Number
                If NumStep <= 0 Then NumStep = 1
                strsn1.Str = strsn.Str
                ' Steps of zero or less were forced to 1 just before, so the number always grows.
                ' The sum is a BigInteger, so length cannot overflow. For example, Num '009' plus
                ' 1 is 10, padded back to '010', and a carry past the old width is kept ('99' plus
                ' 1 gives '100').
                strsn1.Num = (BigInteger.Parse(strsn.Num) + New BigInteger(NumStep)).ToString.PadLeft(strsn.Num.Length, "0"c)
                ' NumLength only widens the result: '010' with NumLength 5 becomes '00010', while
                ' NumLength 2 leaves '010' unchanged.
                If NumLength > strsn1.Num.Length Then strsn1.Num = strsn1.Num.PadLeft(NumLength, "0"c)
            End If
            Return strsn1.Str & strsn1.Num
        Catch ex As Exception
            ' Rethrows with the original stack, leaving the message box to the Catch block of
            ' GetNewPrimaryKey.
            Throw
        End Try
    End Function
End Class
