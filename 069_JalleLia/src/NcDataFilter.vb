Imports BrariTro
Imports System.Text.RegularExpressions
Imports System.Text.RegularExpressions.RegexOptions
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports MelneNor

''' <summary>
''' Shared helpers that expand filter templates with the placeholders $(Key), @(Key) and #(Key)
''' against NCDATA rows, either into display text or into a parameterized command.
''' </summary>
Public Class NcDataFilter

    ''' <summary>
    ''' Builds display text: $(Key) becomes the column's Caption, and @(Key) and #(Key) become the
    ''' row's value as a literal. Only keys that exist as columns of the row's table are replaced,
    ''' and other placeholders stay as written. For example, "$(Len) &gt; @(Len)" with caption
    ''' "Length" and value 12 gives "Length &gt; 12".
    ''' </summary>
    Public Shared Function GetFilterToString(ByRef dr As DataRow, strFilter As String) As String
        Dim lstCol As List(Of String) = GetLstCol(strFilter)
        Dim lstPara As List(Of String) = GetLstPara(strFilter)
        Dim lstParaArray As List(Of String) = GetLstParaArray(strFilter)
        Dim dt As DataTable = dr.Table

        Dim ColKey As String 'Spaltenschlüssel (Referenz)
        Dim colName As String 'Spaltenname auf den Forms, Ersetzwert
        For Each ColKey In lstCol
            If dt.Columns.Contains(ColKey) = True Then
                colName = dt.Columns(ColKey).Caption
                ' Replace swaps every occurrence at once, so a key listed twice is a no-op on its
                ' second pass.
                strFilter = Replace(strFilter, "$(" & ColKey & ")", colName)
            End If
        Next

        Dim colParaKey As String 'Spaltenschlüssel (Referenz),Parametername auf den Controls, Ersetzparameter
        Dim strParaText As String 'Parametername auf den Controls, Ersetzparameter
        For Each colParaKey In lstPara
            If dt.Columns.Contains(colParaKey) = True Then
                strParaText = ""
                If IsDBNull(dr(colParaKey)) Then
                    strParaText = "Null"
                Else
                    strParaText = dr(colParaKey).ToString
                    ' Strings are wrapped in single quotes and DateTime values in #. Every other
                    ' type goes in unquoted as its ToString text.
                    If dt.Columns(colParaKey).DataType Is GetType(String) Then
                        strParaText = $"'{strParaText}'"
                    ElseIf dt.Columns(colParaKey).DataType Is GetType(DateTime) Then
                        strParaText = $"#{strParaText}#"
                    End If
                End If
                strFilter = Replace(strFilter, "@(" & colParaKey & ")", strParaText)
            End If
        Next

        ' #(Key) is shown as a single value here, the same way as @(Key), unlike GetFilterCommand,
        ' which can expand it into a list.
        For Each strKey As String In lstParaArray
            If dt.Columns.Contains(strKey) = True Then
                Dim strValues As String = ""
                If IsDBNull(dr(strKey)) Then
                    strValues = "Null"
                Else
                    strValues = dr(strKey).ToString
                    If dt.Columns(strKey).DataType Is GetType(String) Then
                        strValues = $"'{strValues}'"
                    ElseIf dt.Columns(strKey).DataType Is GetType(DateTime) Then
                        strValues = $"#{strValues}#"
                    End If
                End If
                strFilter = Replace(strFilter, "#(" & strKey & ")", strValues)
            End If
        Next

        ' CompareMethod.Text makes the match case-insensitive, and count -1 replaces all
        ' occurrences. Only words with a space on both sides are matched, so " AND " also becomes
        ' " und ".
        strFilter = Replace(strFilter, " and ", " und ", 1, -1, CompareMethod.Text)
        strFilter = Replace(strFilter, " or ", " oder ", 1, -1, CompareMethod.Text)

        Return strFilter
    End Function
    ''' <summary>
    ''' Works in two stages. First it loads the NCDATA row whose Filename matches, to supply the
    ''' values. Then it builds a second command on the same connection in which each placeholder
    ''' becomes a named parameter. The returned command is not executed, and its connection is
    ''' closed again before return, so the caller must open it. lstDcs supplies the candidate values
    ''' for #(Key).
    ''' </summary>
    Public Shared Function GetFilterCommand(ByRef dbDc As BrariTroCls, strFilename As String, strFilter As String, strOrderBy As String, ByRef lstDcs As ObservableCollection(Of BrariTroCls)) As IDbCommand


        Dim dbCnn As IDbConnection = dbDc.Pf.CreateConnection
        dbCnn.ConnectionString = dbDc.CnnStr
        Dim dbcmd As IDbCommand = dbCnn.CreateCommand
        dbcmd.CommandText = "SELECT * FROM NCDATA WHERE Filename = @Filename"

        Dim newParaFilename As  IDbDataParameter = dbcmd.CreateParameter
        newParaFilename.ParameterName = "@Filename"
        dbcmd.Parameters.Add(newParaFilename)
        dbcmd.Parameters(newParaFilename.ParameterName).value = strFilename

        If dbCnn.State = ConnectionState.Closed Then
            dbCnn.Open()
        End If
        Dim fillColDataTable As DataTable
        Dim mdbcmd = CType(dbcmd, System.Data.Common.DbCommand)
        ' The lookup command goes through CommandFix before it runs. newDCmd is not passed through
        ' CommandFix in this method.
        clsDbPf.CommandFix(mdbcmd)
        dbcmd = mdbcmd

        fillColDataTable = New DataTable("NCDATA")
        fillColDataTable.Load(dbcmd.ExecuteReader())
        If dbCnn.State = ConnectionState.Open Then
            dbCnn.Close()
        End If
        Dim foundRow As DataRow = Nothing
        ' Only the first returned row is used. The query has no ORDER BY, so if Filename occurs
        ' more than once, which row is picked is not fixed.
        For Each dr1 In fillColDataTable.Rows
            foundRow = CType(dr1, DataRow)
            Exit For
        Next
        ' No record of that name (e.g. just deleted): its placeholders take Null, as an empty cell's do.
        If foundRow Is Nothing Then foundRow = fillColDataTable.NewRow

        Dim newDCmd As IDbCommand = dbCnn.CreateCommand
        Dim lstCol As List(Of String) = GetLstCol(strFilter)
        Dim lstPara As List(Of String) = GetLstPara(strFilter)
        Dim lstParaArray As List(Of String) = GetLstParaArray(strFilter)

        Dim count As Integer = 0
        Dim strParaName As String = ""
        ' Unlike GetFilterToString, $(Key) becomes the bare column name here, so it is valid in
        ' SQL. Keys that are not NCDATA columns stay literally in the command text.
        For Each strKey As String In lstCol
            If fillColDataTable.Columns.Contains(strKey) = True Then
                strFilter = Replace(strFilter, "$(" & strKey & ")", strKey)
            End If
        Next


        ' lstPara has one entry per match, and Replace with count 1 swaps only the first remaining
        ' occurrence. So a key used twice gets two distinct parameters: "@(A) < X and Y < @(A)"
        ' becomes "@A_1 < X and Y < @A_2". The counter is shared with the #(Key) loop, which keeps
        ' names unique across both loops.
        For Each strKey As String In lstPara
            If fillColDataTable.Columns.Contains(strKey) = True Then
                count += 1
                strParaName = $"@{strKey}_{count}"

                strFilter = Replace(strFilter, "@(" & strKey & ")", strParaName, 1, 1)

                Dim newPara As  IDbDataParameter
                newPara = newDCmd.CreateParameter
                newPara.ParameterName = strParaName
                ' The raw row value goes in as the parameter value. For the placeholder row of a
                ' missing Filename, that value is DBNull.
                newPara.Value = foundRow(strKey)

                newDCmd.Parameters.Add(newPara)
            End If
        Next

        For Each strKey As String In lstParaArray
            If fillColDataTable.Columns.Contains(strKey) = True Then
                Dim strFoundValue As String = foundRow(strKey).ToString
                ' Gathers the distinct matching values from all connections in lstDcs. With none,
                ' #(Key) falls back to one parameter holding the row value. Otherwise it becomes a
                ' comma-separated parameter list: two matches with count at 2 give "@K_3, @K_4".
                ' The list text is inserted as is, so any surrounding syntax, such as IN
                ' parentheses, must come from the filter text.
                Dim lstValues As List(Of String) = FilterSpecialCharFieldsDcs(lstDcs, strKey, strFoundValue)
                If lstValues.Count = 0 Then
                    count += 1
                    strParaName = $"@{strKey}_{count}"

                    strFilter = Replace(strFilter, "#(" & strKey & ")", strParaName, 1, 1)

                    Dim newPara As  IDbDataParameter
                    newPara = newDCmd.CreateParameter
                    newPara.ParameterName = strParaName
                    newPara.Value = foundRow(strKey)

                    newDCmd.Parameters.Add(newPara)
                Else
                    Dim lstParaTexts As New List(Of String)
                    For i = 0 To lstValues.Count - 1
                        count += 1
                        strParaName = $"@{strKey}_{count}"
                        Dim newPara As  IDbDataParameter
                        newPara = newDCmd.CreateParameter
                        newPara.ParameterName = strParaName
                        newPara.Value = lstValues(i)
                        newDCmd.Parameters.Add(newPara)
                        lstParaTexts.Add(newPara.ParameterName)
                    Next
                    strFilter = Replace(strFilter, "#(" & strKey & ")", String.Join(", ", lstParaTexts.ToArray), 1, 1)
                End If
            End If
        Next

        ' strOrderBy must not be Nothing, because .Length is read on it directly. The filter and
        ' the ORDER BY text are appended verbatim.
        If strOrderBy.Length = 0 Then
            newDCmd.CommandText = "SELECT * FROM NCDATA WHERE " & strFilter

        Else
            newDCmd.CommandText = "SELECT * FROM NCDATA WHERE " & strFilter & " ORDER BY " & strOrderBy
        End If


        Return newDCmd
    End Function
    ''' <summary>
    ''' Single-connection variant of the value search. A match needs both the database LIKE on the
    ''' pattern from InsertPercents and a VB Like check in memory on the lower-cased text from
    ''' RemoveSpecialChar. Returns Nothing both when there is no match and when there are more
    ''' matches than the limit: with a limit of 5, six matches give Nothing.
    ''' </summary>
    Public Shared Function FilterSpecialCharFields(ByRef dbDc As BrariTroCls, Key As String, compareValue As String, intFilterSpecialCharMaxResultCount As Integer) As List(Of String)
        Dim lstResults As New List(Of String)
        ' A leading space is turned into a leading %, so the next check also puts a * in front of
        ' the in-memory pattern.
        If compareValue.StartsWith(" ") Then compareValue = "%" & compareValue
        Dim strCompare As String = MelneNor.Text.RemoveSpecialChar(compareValue).ToLower
        ' A % at either end becomes the VB Like wildcard * at the same end of strCompare.
        If compareValue.StartsWith("%") Then strCompare = "*" & strCompare
        If compareValue.EndsWith("%") = True Then strCompare = strCompare + "*"
        Dim strFind As String = MelneNor.Text.InsertPercents(compareValue)

        Dim foundValue As String = ""
        Dim dbcnnColname As IDbConnection = dbDc.Pf.CreateConnection
        dbcnnColname.ConnectionString = dbDc.CnnStr
        If dbcnnColname.State = ConnectionState.Closed Then
            dbcnnColname.Open()
        End If
        Dim dbcmdColname As IDbCommand = dbcnnColname.CreateCommand
        Dim ParaColname As IDbDataParameter = dbcmdColname.CreateParameter

        ParaColname = dbcmdColname.CreateParameter
        ParaColname.ParameterName = "@" & Key
        ParaColname.Value = strFind
        ' Key is spliced in as both the column name and the parameter name, so it must be a valid
        ' NCDATA column.
        dbcmdColname.CommandText = String.Format("SELECT DISTINCT {0} FROM NCDATA WHERE {0} like @{0}", Key)
        dbcmdColname.Parameters.Add(ParaColname)
        Dim fillColDataTable As DataTable
        Dim mdbcmd = CType(dbcmdColname, System.Data.Common.DbCommand)
        clsDbPf.CommandFix(mdbcmd)
        dbcmdColname = mdbcmd

        fillColDataTable = New DataTable
        fillColDataTable.Load(dbcmdColname.ExecuteReader())
        fillColDataTable.AcceptChanges()
        If dbcnnColname.State = ConnectionState.Open Then
            dbcnnColname.Close()
        End If

        Dim strResult As String
        For Each dr As DataRow In fillColDataTable.Rows
            foundValue = dr(0).ToString
            strResult = MelneNor.Text.RemoveSpecialChar(foundValue).ToLower


            ' In VB Like, * matches any run of characters, and ?, # and [ ] in strCompare also act
            ' as pattern characters.
            If strResult.ToLower Like strCompare Then
                ' Duplicates are removed case-insensitively, and the first spelling found is the
                ' one kept.
                If lstResults.Contains(foundValue, StringComparer.OrdinalIgnoreCase) = False Then
                    lstResults.Add(foundValue)
                End If
            End If
        Next

        If lstResults.Count = 0 Then
            Return Nothing
        Else
            If lstResults.Count > intFilterSpecialCharMaxResultCount Then
                Return Nothing
            Else
                Return lstResults
            End If
        End If

    End Function

    ''' <summary>
    ''' Runs the same two-stage match against every connection in lstDcs and merges the results,
    ''' removing duplicates across connections. There is no result limit, and it returns an empty
    ''' list, never Nothing, when nothing matches or lstDcs is empty.
    ''' </summary>
    Private Shared Function FilterSpecialCharFieldsDcs(ByRef lstDcs As ObservableCollection(Of BrariTroCls), Key As String, compareValue As String) As List(Of String)
        Dim lstResults As New List(Of String)

        If compareValue.StartsWith(" ") Then compareValue = "%" & compareValue
        Dim strCompare As String = MelneNor.Text.RemoveSpecialChar(compareValue).ToLower
        If compareValue.StartsWith("%") Then strCompare = "*" & strCompare
        If compareValue.EndsWith("%") = True Then strCompare = strCompare + "*"
        Dim strFind As String = MelneNor.Text.InsertPercents(compareValue)

        Dim foundValue As String = ""

        ' Each connection is opened, queried and closed within its own iteration.
        For Each dc As BrariTroCls In lstDcs
            Dim dbcnnColname As IDbConnection = dc.Pf.CreateConnection
            dbcnnColname.ConnectionString = dc.CnnStr
            If dbcnnColname.State = ConnectionState.Closed Then
                dbcnnColname.Open()
            End If
            Dim dbcmdColname As IDbCommand = dbcnnColname.CreateCommand
            Dim ParaColname As IDbDataParameter = dbcmdColname.CreateParameter

            ParaColname = dbcmdColname.CreateParameter
            ParaColname.ParameterName = "@" & Key
            ParaColname.Value = strFind
            dbcmdColname.CommandText = String.Format("SELECT DISTINCT {0} FROM NCDATA WHERE {0} like @{0}", Key)
            dbcmdColname.Parameters.Add(ParaColname)
            Dim fillColDataTable As DataTable
            Dim mdbcmd = CType(dbcmdColname, System.Data.Common.DbCommand)
            clsDbPf.CommandFix(mdbcmd)
            dbcmdColname = mdbcmd

            fillColDataTable = New DataTable
            fillColDataTable.Load(dbcmdColname.ExecuteReader())
            fillColDataTable.AcceptChanges()
            If dbcnnColname.State = ConnectionState.Open Then
                dbcnnColname.Close()
            End If


            Dim strResult As String
            For Each dr As DataRow In fillColDataTable.Rows
                foundValue = dr(0).ToString
                strResult = MelneNor.Text.RemoveSpecialChar(foundValue).ToLower


                If strResult.ToLower Like strCompare Then
                    If lstResults.Contains(foundValue, StringComparer.OrdinalIgnoreCase) = False Then
                        lstResults.Add(foundValue)
                    End If
                End If
            Next

        Next

        Return lstResults
    End Function

    ''' <summary>
    ''' The lazy .*? stops at the first ")", so a key cannot contain ")". Substring(2, Length - 3)
    ''' strips "$(" and the closing ")", so "$(Len)" gives "Len". Duplicates are kept in order of
    ''' appearance.
    ''' </summary>
    Public Shared Function GetLstCol(strFilter As String) As List(Of String)
        Dim lst As List(Of String) = New List(Of String)
        Dim regehMC As MatchCollection = Regex.Matches(strFilter, "\$\(.*?\)", IgnoreCase)
        For Each MatchCol As Match In regehMC
            lst.Add(MatchCol.Value.Substring(2, MatchCol.Value.Length - 3))
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Same extraction for @(Key). Each occurrence is listed, which GetFilterCommand relies on to
    ''' give each occurrence its own parameter.
    ''' </summary>
    Private Shared Function GetLstPara(strFilter As String) As List(Of String)
        Dim lst As List(Of String) = New List(Of String)
        Dim regehMC As MatchCollection = Regex.Matches(strFilter, "\@\(.*?\)", IgnoreCase)
        For Each MatchCol As Match In regehMC
            lst.Add(MatchCol.Value.Substring(2, MatchCol.Value.Length - 3))
        Next
        Return lst
    End Function
    ''' <summary>
    ''' Same extraction for #(Key), one entry per occurrence.
    ''' </summary>
    Private Shared Function GetLstParaArray(strFilter As String) As List(Of String)
        Dim lst As List(Of String) = New List(Of String)
        Dim regehMC As MatchCollection = Regex.Matches(strFilter, "\#\(.*?\)", IgnoreCase)
        For Each MatchCol As Match In regehMC
            lst.Add(MatchCol.Value.Substring(2, MatchCol.Value.Length - 3))
        Next
        Return lst
    End Function

End Class
