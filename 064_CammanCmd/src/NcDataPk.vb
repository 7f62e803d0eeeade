' Works out the next free key for an NC data record, either a file name or a program number, by
' reading the values already stored in the NcData or Data source and stepping past them.
' GetNewPrimaryKey builds a provider-specific query from the key mode and the synchron setting,
' reads the existing values, and then calls IncrementStr. IncrementStr uses SplitStrInStrNum to
' separate a text prefix from a trailing number before advancing the value. A connection that
' GetNewPrimaryKey opens itself is closed again there, and the result then gets the configured
' casing and file-name character replacement. On any error the user sees a message box and an
' empty string is returned.
Imports System.Numerics
Imports System.Windows.Forms

''' <summary>
''' Holds only shared members and no state, so each call works solely from its arguments and the
''' database.
''' </summary>
Public Class NcDataPk


    ''' <summary>
    ''' A value split into its leading text (Str) and its trailing number (Num); Num stays a string
    ''' so its leading zeros and width carry into IncrementStr's padding.
    ''' </summary>
    Private Structure strucStrNum
        Dim [Str] As String
        Dim [Num] As String
    End Structure

    ''' <summary>
    ''' Returns the next key after value, or an empty string if anything fails. With
    ''' PrimaryKeySynchron off, isPrimaryKey picks the Filename column over ProgramNumber; with it
    ''' on, both columns are pooled so the new value is unused in either. bolNcDataIsTable chooses
    ''' between the NcData and Data sources. A closed connection is opened and closed again here,
    ''' while an already open one is left open.
    ''' </summary>
    Public Shared Function GetNewPrimaryKey(ByVal value As String, ByVal isPrimaryKey As Boolean, ByVal objCnn As System.Data.Common.DbConnection, ByVal objNcDataPk As clsPGData, ByVal bolNcDataIsTable As Boolean) As String

        ' Starts True so that a failure before the connection step does not make the Catch close a
        ' connection this call never opened.
        Dim wasOpen As Boolean = True
        Try
            Dim strNcDataName As String = "NcData"

            ' The source name is concatenated straight into the SQL text, so only these two fixed
            ' names ever reach it.
            If Not bolNcDataIsTable Then
                strNcDataName = "Data"
            End If

            Dim numFetch As Numerics.BigInteger = 0
            ' bolNumFetch is True only for whole-number text; the integer parse style also allows
            ' surrounding whitespace and a leading sign. It routes mode 0 to the digit-only
            ' queries and keeps likeFetchStr at "%".
            Dim bolNumFetch = Numerics.BigInteger.TryParse(value, numFetch)
            ' Str is the text before the trailing number and Num is the number itself; both are
            ' empty when SplitStrInStrNum finds no number.
            Dim TupleRetStrNum As strucStrNum = SplitStrInStrNum(value)
            Dim likeFetchStr As String = "%" 'immer alles bis zum Ende matchen
            ' The pattern is narrowed only for non-blank, non-numeric input: with an empty Num it
            ' is Str minus its final character, otherwise Str itself. Example: 'P10' split into
            ' Str 'P' and Num '10' gives 'P%'.
            If value.Trim.Length > 0 And
               bolNumFetch = False Then
                'value soll mit filter_value beginnen
                If TupleRetStrNum.Num.Length = 0 Then
                    'value ist alphanummerisch und endet mit einem character
                    'deshalb schneide ich das letzte value-Segment ab und suche nach Namen mit demselben Beginn und einer andere Endung
                    likeFetchStr = TupleRetStrNum.Str.Substring(0, TupleRetStrNum.Str.Length - 1) & "%"
                Else
                    'value ist alphanummerisch und endet mit einer Zahl
                    'deshalb such ich nach Namen mit demselben Beginn aber einer anderen Zahl
                    likeFetchStr = TupleRetStrNum.Str & "%"
                End If
            End If

            ' Cleared just before the state check and set back to True only when the connection
            ' was already in use, so the flag records whether this call owns the close.
            wasOpen = False

            If objCnn.State = ConnectionState.Closed Then
                'Open Connection 
                objCnn.Open()
            Else
                wasOpen = True
            End If

            Dim cmd As Data.Common.DbCommand = objCnn.CreateCommand
            ' The command's concrete type name picks the SQL dialect: SqlClient, either Oracle
            ' client, or a fallback that uses IsNumeric and CDbl.
            Dim pfType As clsMain.EnumPfType = clsMain.GetPfType(cmd.GetType.ToString)


            ' Mode 0 collects every stored value that could collide and steps value forward until
            ' it reaches an unused one; MaxStr and MaxNum instead continue from the current
            ' maximum.
            If objNcDataPk.PrimaryKeyMode = 0 Then
                ' Synchronous keys pool Filename and ProgramNumber through a UNION, so the result
                ' is checked against both columns at once.
                If objNcDataPk.PrimaryKeySynchron Then
                    ' A blank value reads every stored value as a possible collision.
                    If value.Trim.Length = 0 Then
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T"
                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T"
                        Else
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T"
                        End If
                    ElseIf bolNumFetch = True Then
                        'Befehl if value numerisch
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            ' PATINDEX returning 0 means the value has no non-digit character, so
                            ' only purely numeric values are read.
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE PATINDEX('%[^0-9]%', T.V) = 0"

                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            ' TRANSLATE drops the digits and keeps spaces. After TRIM, an
                            ' all-digit value is left as an empty string, which Oracle treats as
                            ' NULL, so Is Null selects the digit-only values.
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
                        Else
                            ' IsNumeric alone would also accept decimal and exponent forms, so
                            ' values containing d, e, '.' or ',' are excluded as well.
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " Where (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%')) union " &
                                                                     "SELECT ProgramNumber as V FROM " & strNcDataName & " Where (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))) T"
                        End If
                    Else
                        'Befehl if value not numerisch and not null
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            ' Non-numeric case: only values containing a non-digit, sorting after
                            ' the prefix Str and matching the LIKE pattern are read, which limits
                            ' the collision set to names that share the prefix.
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T " &
                                              "WHERE PATINDEX('%[^0-9]%', T.V) > 0 AND T.V > @paraStr AND T.V LIKE @paraLike"
                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            ' Is NOT Null keeps the values that have at least one character other
                            ' than a digit or a space.
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T " &
                                              "WHERE LENGTH(TRIM(TRANSLATE( T.V, ' 0123456789', ' '))) Is NOT Null AND T.V > @paraStr AND T.V LIKE @paraLike"
                        Else
                            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " Where NOT (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%')) union " &
                                                                     "SELECT ProgramNumber as V FROM " & strNcDataName & " Where NOT (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))) T " &
                                                                     "WHERE T.V > @paraStr AND T.V LIKE @paraLike"
                        End If
                        ' Parameters are bound only here, because these are the only synchronous
                        ' mode-0 queries that reference them.
                        cmd.Parameters.Add(clsMain.DbCreateParameter(cmd, "@paraStr", DbType.String, 225, TupleRetStrNum.Str))
                        cmd.Parameters.Add(clsMain.DbCreateParameter(cmd, "@paraLike", DbType.String, 225, likeFetchStr))
                    End If
                Else
                    ' Without synchronisation only one column is checked: Filename for the primary
                    ' key, ProgramNumber otherwise.
                    If isPrimaryKey Then
                        If value.Trim.Length = 0 Then
                            If pfType = clsMain.EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " "
                            ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " "
                            Else
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " "
                            End If
                        ElseIf bolNumFetch = True Then
                            'Befehl if value numerisch
                            If pfType = clsMain.EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', Filename) = 0"
                            ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is Null"
                            Else
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " Where (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%'))"
                            End If
                        Else
                            'Befehl if value not numerisch  and not null
                            If pfType = clsMain.EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', Filename) > 0 AND Filename > @paraStr AND Filename LIKE @paraLike"
                            ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is NOT Null AND Filename > @paraStr AND Filename LIKE @paraLike"
                            Else
                                cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " Where NOT (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%')) AND Filename > @paraStr AND Filename LIKE @paraLike"
                            End If
                            ' Same prefix filter as the synchronous branch, applied to Filename
                            ' alone.
                            cmd.Parameters.Add(clsMain.DbCreateParameter(cmd, "@paraStr", DbType.String, 225, TupleRetStrNum.Str))
                            cmd.Parameters.Add(clsMain.DbCreateParameter(cmd, "@paraLike", DbType.String, 225, likeFetchStr))
                        End If
                    Else
                        ' The ProgramNumber branch mirrors the Filename branch above with the same
                        ' three cases: blank, numeric and prefixed text.
                        If value.Trim.Length = 0 Then
                            If pfType = clsMain.EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " "
                            ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " "
                            Else
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " "
                            End If
                        ElseIf bolNumFetch = True Then
                            'Befehl if value numerisch
                            If pfType = clsMain.EnumPfType.pf_SqlClient Then
                                cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) = 0"
                            ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is Null"
                            Else
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " Where (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))"
                            End If
                        Else
                            'Befehl if value not numerisch and not null
                            If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) > 0 AND ProgramNumber > @paraStr AND ProgramNumber LIKE @paraLike"
                            ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is NOT Null AND ProgramNumber > @paraStr AND ProgramNumber LIKE @paraLike"
                            Else
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " Where NOT (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%')) AND ProgramNumber > @paraStr AND ProgramNumber LIKE @paraLike"
                            End If
                            cmd.Parameters.Add(clsMain.DbCreateParameter(cmd, "@paraStr", DbType.String, 225, TupleRetStrNum.Str))
                            cmd.Parameters.Add(clsMain.DbCreateParameter(cmd, "@paraLike", DbType.String, 225, likeFetchStr))
                        End If
                    End If
                End If


                ' Stored values are kept uppercased so that the membership test after the read
                ' ignores case.
                Dim s As New HashSet(Of String)

                cmd.Connection = objCnn
                clsMain.CommandFix(cmd)
                Dim dbRead As System.Data.Common.DbDataReader = Nothing
                dbRead = cmd.ExecuteReader()
                If dbRead.HasRows Then
                    While dbRead.Read
                        ' A NULL column value converts to an empty string through ToString and is
                        ' added as such.
                        s.Add(dbRead.GetValue(0).ToString.ToUpper)
                    End While
                End If
                ' The loop below increments at least once, so the input value itself is never
                ' returned, and it repeats while the candidate is taken. Example: with 'P10' split
                ' into 'P' and '10', step 1 and stored 'p11' and 'P12', both P11 and P12 count as
                ' taken and 'P13' results.
                dbRead.Close()
                'Einen neuen Wert errechnen
                Do
                    'wenn nicht erhöht wird entspricht value dem Endwert
                    value = IncrementStr(value, objNcDataPk.PrimaryKeyNumStep, objNcDataPk.PrimaryKeyNumLength)
                Loop While s.Contains(value.ToUpper)
            ElseIf objNcDataPk.PrimaryKeyMode = clsPGData.enumPrimaryKeyMode.MaxStr Then
                'MaxStr
                If objNcDataPk.PrimaryKeySynchron Then
                    ' MaxStr continues after the largest value that contains a non-digit, by
                    ' string order across both columns.
                    If pfType = clsMain.EnumPfType.pf_SqlClient Then
                        cmd.CommandText = "SELECT DISTINCT MAX(T.V) FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE PATINDEX('%[^0-9]%', T.V) > 0"
                    ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                        cmd.CommandText = "SELECT DISTINCT MAX(T.V) FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE LENGTH(TRIM(TRANSLATE( T.V, ' 0123456789', ' '))) Is NOT Null"
                    Else
                        cmd.CommandText = "SELECT DISTINCT MAX(T.V) FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE NOT (IsNumeric(T.V) AND NOT(T.V like '%[de.,]%'))"
                    End If
                Else
                    ' Unsynchronised MaxStr reads the string maximum of one column only.
                    If isPrimaryKey Then
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(Filename) as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', Filename) > 0"
                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(Filename) as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is NOT Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT MAX(Filename) as V FROM " & strNcDataName & " WHERE NOT (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%'))"
                        End If
                    Else
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(ProgramNumber) as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) > 0"
                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT MAX(ProgramNumber) as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is NOT Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT MAX(ProgramNumber) as V FROM " & strNcDataName & " WHERE NOT (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))"
                        End If
                    End If
                End If


                cmd.Connection = objCnn
                clsMain.CommandFix(cmd)
                Dim dbRead As System.Data.Common.DbDataReader = Nothing
                ' An aggregate without GROUP BY returns one row even when nothing matches, and its
                ' NULL becomes an empty string through ToString, the same start value as the
                ' no-rows branch.
                dbRead = cmd.ExecuteReader()
                If dbRead.HasRows Then
                    While dbRead.Read
                        value = dbRead.GetValue(0).ToString
                        Exit While
                    End While
                Else
                    ' With no rows, the increment starts from an empty value.
                    value = ""
                End If
                dbRead.Close()
                'Einen neuen Wert errechnen
                'wenn nicht erhöht wird entspricht value dem Endwert
                value = IncrementStr(value, objNcDataPk.PrimaryKeyNumStep, objNcDataPk.PrimaryKeyNumLength)
            ElseIf objNcDataPk.PrimaryKeyMode = clsPGData.enumPrimaryKeyMode.MaxNum Then
                'MaxNum
                If objNcDataPk.PrimaryKeySynchron Then
                    ' MaxNum: SQL Server and Oracle return every digit-only value, and the maximum
                    ' is taken below as BigInteger, so '9' ranks under '10' and leading zeros do
                    ' not affect the order. The fallback dialect computes Max(CDbl(...)) in SQL
                    ' and returns one value.
                    If pfType = clsMain.EnumPfType.pf_SqlClient Then
                        cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE PATINDEX('%[^0-9]%', T.V) = 0"
                    ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                        cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
                    Else
                        cmd.CommandText = "SELECT DISTINCT Max(CDbl(T.V)) FROM (SELECT Filename as V FROM " & strNcDataName & " UNION SELECT ProgramNumber as V FROM " & strNcDataName & ") T WHERE (IsNumeric(T.V) AND NOT(T.V like '%[de.,]%'))"
                    End If
                Else
                    ' Unsynchronised MaxNum looks at Filename for the primary key and at
                    ' ProgramNumber otherwise.
                    If isPrimaryKey Then
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', Filename) = 0"
                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT Filename as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT Max(CDbl(Filename)) as V FROM " & strNcDataName & " WHERE (IsNumeric(Filename) AND NOT(Filename like '%[de.,]%'))"
                        End If
                    Else
                        If pfType = clsMain.EnumPfType.pf_SqlClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " WHERE PATINDEX('%[^0-9]%', ProgramNumber) = 0"
                        ElseIf pfType = clsMain.EnumPfType.pf_OracleClient Or
                                                              pfType = clsMain.EnumPfType.pf_OracleManagedDataAccessClient Then
                            cmd.CommandText = "SELECT DISTINCT ProgramNumber as V FROM " & strNcDataName & " WHERE LENGTH(TRIM(TRANSLATE(ProgramNumber, ' 0123456789', ' '))) Is Null"
                        Else
                            cmd.CommandText = "SELECT DISTINCT Max(CDbl(ProgramNumber)) as V FROM " & strNcDataName & " WHERE (IsNumeric(ProgramNumber) AND NOT(ProgramNumber like '%[de.,]%'))"
                        End If
                    End If
                End If


                cmd.Connection = objCnn
                clsMain.CommandFix(cmd)
                Dim dbRead As System.Data.Common.DbDataReader = Nothing
                dbRead = cmd.ExecuteReader()
                If dbRead.HasRows Then
                    ' Numeric set of the values read; text that does not parse as a BigInteger is
                    ' skipped.
                    Dim res As New HashSet(Of Numerics.BigInteger)
                    While dbRead.Read
                        Dim numRead As Numerics.BigInteger = 0
                        If Numerics.BigInteger.TryParse(dbRead.GetValue(0).ToString, numRead) AndAlso res.Contains(numRead) = False Then
                            res.Add(numRead)
                        End If
                    End While
                    ' No parseable value, like no rows at all, makes the count start from '0'.
                    If res.Count = 0 Then
                        value = "0"
                    Else
                        ' Example: stored '0007' and '12' parse to 7 and 12, so value becomes
                        ' '12'. Leading zeros are lost here and come back only through
                        ' IncrementStr's padding to PrimaryKeyNumLength.
                        value = res.Max.ToString
                    End If
                Else
                    value = "0"
                End If
                dbRead.Close()
                'Einen neuen Wert errechnen
                'wenn nicht erhöht wird entspricht value dem Endwert
                value = IncrementStr(value, objNcDataPk.PrimaryKeyNumStep, objNcDataPk.PrimaryKeyNumLength)
            End If

            ' Only a connection this call opened is closed; a caller's open connection stays as it
            ' was.
            If wasOpen = False Then
                If objCnn.State = ConnectionState.Open Then
                    objCnn.Close()
                End If
            End If

            ' Casing is applied after all collision checks; Normal leaves the value unchanged.
            If objNcDataPk.PrimaryKeyCharacterCasing = CharacterCasing.Lower Then
                value = value.ToLower
            ElseIf objNcDataPk.PrimaryKeyCharacterCasing = CharacterCasing.Upper Then
                value = value.ToUpper
            End If

            ' This replacement runs after the collision check, so the returned text is the output
            ' of this call rather than the exact value tested against the stored set.
            value = CamString.ReplaceInvalidFileNameChars(value)
            Return value
        Catch ex As Exception
            ' Same ownership rule as the normal path: only a connection opened by this call is
            ' closed.
            If wasOpen = False AndAlso objCnn IsNot Nothing AndAlso objCnn.State <> ConnectionState.Closed Then
                objCnn.Close()
            End If
            'funktion sendet fehlermeldung
            MsgBox(ex.ToString, MsgBoxStyle.Critical, Nothing)
            ' An empty string is the failure result, returned after the message box has shown the
            ' exception text.
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Splits value at the index from CamString.GetLastIndexOfNumber: Str is everything before it
    ''' and Num is everything from it on. Both branches set both fields of the implicit return
    ''' variable, so callers read .Length without null checks. When no index is found both parts are
    ''' empty, so the value's text is not kept either.
    ''' </summary>
    Private Shared Function SplitStrInStrNum(ByVal value As String) As strucStrNum
        Dim inx As Integer = CamString.GetLastIndexOfNumber(value)

        If inx > -1 Then
            'Wert im Namen Segmentieren
            SplitStrInStrNum.Str = value.Substring(0, inx)
            ' Example: index 1 in 'P10' gives Str 'P' and Num '10'.
            SplitStrInStrNum.Num = value.Substring(inx)
        Else
            'kein nummerischer Wert
            SplitStrInStrNum.Str = ""
            SplitStrInStrNum.Num = ""
        End If

    End Function

    ''' <summary>
    ''' Returns the value that follows value: with a trailing number it adds NumStep to it,
    ''' otherwise it advances the last letter. Exceptions, such as a Num that does not parse, reach
    ''' the caller unchanged through the rethrow.
    ''' </summary>
    Private Shared Function IncrementStr(ByVal value As String, ByVal NumStep As Integer, ByVal NumLength As Integer) As String
        'Erhöhen des Wertes selbst

        Try
            Dim TupleRetStrNum As strucStrNum = SplitStrInStrNum(value)
            Dim ErsatzstrSN As strucStrNum
            ErsatzstrSN.Str = ""
            ErsatzstrSN.Num = ""

            ' With no trailing number, the text part is advanced letter-wise.
            If TupleRetStrNum.Num.Length = 0 Then
                If TupleRetStrNum.Str.Length = 0 Then
                    'noch kein Name (value ist leer)
                    ErsatzstrSN.Str = "A"
                Else
                    Dim lastchr As Char = TupleRetStrNum.Str.Chars(TupleRetStrNum.Str.Length - 1)

                    ' A to Y and a to y move to the next character code, so Str 'AB' becomes 'AC'.
                    If (lastchr >= "A"c AndAlso lastchr <= "Y"c) OrElse (lastchr >= "a"c AndAlso lastchr <= "y"c) Then
                        ErsatzstrSN.Str = TupleRetStrNum.Str.Substring(0, TupleRetStrNum.Str.Length - 1) & Microsoft.VisualBasic.Chr(Microsoft.VisualBasic.Asc(TupleRetStrNum.Str(TupleRetStrNum.Str.Length - 1)) + 1).ToString

                    ElseIf lastchr = "Z"c Then

                        ' 'Z' cannot be advanced, so a new 'A' is appended and 'AZ' becomes 'AZA';
                        ' a lowercase 'z' appends 'a' to keep the case.
                        ErsatzstrSN.Str = TupleRetStrNum.Str & "A"
                    ElseIf lastchr = "z"c Then

                        ErsatzstrSN.Str = TupleRetStrNum.Str & "a"
                    Else

                        ' Any other last character keeps the text and appends 'A'.
                        ErsatzstrSN.Str = TupleRetStrNum.Str & "A"
                    End If

                End If
            Else
                ' A zero or negative step is treated as 1, so the number always grows.
                If NumStep <= 0 Then NumStep = 1
                ErsatzstrSN.Str = TupleRetStrNum.Str
                ' BigInteger lets a number of any length be incremented without overflow.
                Dim numFetch As Numerics.BigInteger = Numerics.BigInteger.Parse(TupleRetStrNum.Num)
                Dim numAdd As Numerics.BigInteger = NumStep
                ' Padding to the old width keeps leading zeros: Str 'P', Num '009' and step 1 give
                ' '010'. A carry past the width, such as '99' to '100', simply makes the number
                ' longer.
                ErsatzstrSN.Num = Numerics.BigInteger.Add(numFetch, numAdd).ToString.PadLeft(TupleRetStrNum.Num.Length, "0"c)
                ' NumLength only widens the number: with NumLength 5, '010' becomes '00010', and a
                ' longer number is never cut.
                If NumLength > ErsatzstrSN.Num.Length Then
                    ErsatzstrSN.Num = ErsatzstrSN.Num.PadLeft(NumLength, "0"c)
                End If

            End If

            ' Example result: 'P' and '00010' give 'P00010'.
            Return ErsatzstrSN.Str & ErsatzstrSN.Num
        Catch ex As Exception

            Throw
        End Try

    End Function


End Class
