' Static string helpers that expand $(Left(n)), $(Right(n)) and $(Mid(start,length)) placeholder
' tokens against a source string, test text against semicolon-separated value lists, search,
' replace and split with 1-based starts and counts, filter characters, convert to and from Base64
' and lists, wrap Regex calls, and check or style HTML text. The members share no state; each is a
' Shared function working only on its arguments. Some build on others: RemoveDblStr loops over
' Vb6Replace, and InsertPercents filters through RemoveSpecialChar. The three placeholder methods
' catch their own errors, show them in a message box and return an empty string, while most other
' members rethrow or let exceptions pass.
Imports System.Text.RegularExpressions

Public Class Text
    ''' <summary>
    ''' Expands every $(Left(n)) token in strExpression to the first n characters of strReplace,
    ''' matching token text case-insensitively; for example "ID-$(Left(3))" with "ABCDEF" gives
    ''' "ID-ABC".
    ''' </summary>
    Public Shared Function ReplaceLeft(strExpression As String, strReplace As String) As String
        Try
            Dim strKey1 As String = "$(Left(", strKey2 As String = "))"
            ' Element 0 holds the text before the first token and each later element starts just
            ' after one, so the loop begins at 1.
            Dim ss1 As String() = Split(strExpression, strKey1, , CompareMethod.Text)
            If ss1.Length = 0 Then Return strExpression

            Dim keys As New List(Of Hashtable)
            For i As Integer = 1 To ss1.Length - 1
                ' With a limit of 2 only the first "))" splits, so ss2(0) is exactly the argument
                ' text inside the token's brackets.
                Dim ss2 As String() = Split(ss1(i), strKey2, 2)
                If ss2.Length > 0 Then
                    Dim key As New Hashtable
                    ' The key is rebuilt with this casing, which still matches "$(left(3))"
                    ' because the replace below compares as text; when no "))" follows, the
                    ' rebuilt key does not occur and the text stays unchanged.
                    key.Add("key", strKey1 & ss2(0) & strKey2)
                    ' Val reads the leading number, so "3" gives 3 and "x" gives 0; a number too
                    ' large for Integer makes CInt throw, which lands in the Catch.
                    key.Add("val", CInt(Val(ss2(0))))
                    keys.Add(key)
                End If
            Next

            For Each key As Hashtable In keys
                ' A zero or negative length leaves the token in place.
                If key("val") > 0 Then
                    Dim newExpr As String = Left(strReplace, key("val"))
                    ' Replace swaps every occurrence at once, so a token listed twice is finished
                    ' on its first entry and the second finds nothing.
                    strExpression = Replace(strExpression, key("key").ToString, newExpr, , , CompareMethod.Text)
                End If
            Next
            Return strExpression
        Catch ex As Exception
            ' Any failure is reported in a message box and the caller gets an empty string instead
            ' of the expression.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as ReplaceLeft for $(Right(n)) tokens, taking the last n characters:
    ''' "$(Right(2))" with "ABCDEF" gives "EF".
    ''' </summary>
    Public Shared Function ReplaceRight(strExpression As String, strReplace As String) As String
        Try
            Dim strKey1 As String = "$(Right(", strKey2 As String = "))"
            Dim ss1 As String() = Split(strExpression, strKey1, , CompareMethod.Text)
            If ss1.Length = 0 Then Return strExpression

            Dim keys As New List(Of Hashtable)
            For i As Integer = 1 To ss1.Length - 1
                Dim ss2 As String() = Split(ss1(i), strKey2, 2)
                If ss2.Length > 0 Then
                    Dim key As New Hashtable
                    key.Add("key", strKey1 & ss2(0) & strKey2)
                    key.Add("val", CInt(Val(ss2(0))))
                    keys.Add(key)
                End If
            Next

            For Each key As Hashtable In keys
                If key("val") > 0 Then
                    ' Right returns the whole of strReplace when n exceeds its length.
                    Dim newExpr As String = Right(strReplace, key("val"))
                    strExpression = Replace(strExpression, key("key").ToString, newExpr, , , CompareMethod.Text)
                End If
            Next
            Return strExpression
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Same scheme for $(Mid(start)) and $(Mid(start,length)) tokens with a 1-based start:
    ''' "$(Mid(2,3))" with "ABCDEF" gives "BCD" and "$(Mid(4))" gives "DEF".
    ''' </summary>
    Public Shared Function ReplaceMid(strExpression As String, strReplace As String) As String
        Try
            Dim strKey1 As String = "$(Mid(", strKey2 As String = "))", delimit As String = ","
            Dim ss1 As String() = Split(strExpression, strKey1, , CompareMethod.Text)
            If ss1.Length = 0 Then Return strExpression

            Dim keys As New List(Of Hashtable)
            For i As Integer = 1 To ss1.Length - 1
                Dim ss2 As String() = Split(ss1(i), strKey2, 2)
                If ss2.Length > 0 Then
                    Dim key As New Hashtable
                    key.Add("key", strKey1 & ss2(0) & strKey2)
                    ' Without a comma only a start is stored, and the missing "len" entry later
                    ' selects the Mid call that runs to the end.
                    If ss2(0).IndexOf(delimit, StringComparison.CurrentCultureIgnoreCase) = -1 Then
                        key.Add("val", CInt(Val(ss2(0))))
                    Else
                        ' Only the first comma splits, so for "2,3,9" the length text is "3,9",
                        ' which Val reads as 3.
                        Dim ss3 As String() = Split(ss2(0), delimit, 2)
                        key.Add("val", CInt(Val(ss3(0))))
                        key.Add("len", CInt(Val(ss3(1))))
                    End If
                    keys.Add(key)
                End If
            Next

            For Each key As Hashtable In keys
                ' Skipping starts below 1 also keeps Mid from throwing, since it rejects a start
                ' under 1.
                If key("val") > 0 Then
                    Dim newExpr As String = ""
                    If key.ContainsKey("len") Then
                        ' A negative length makes Mid throw, which is reported through the Catch
                        ' and yields an empty string.
                        newExpr = Mid(strReplace, key("val"), key("len"))
                    Else
                        newExpr = Mid(strReplace, key("val"))
                    End If
                    strExpression = Replace(strExpression, key("key").ToString, newExpr, , , CompareMethod.Text)
                End If
            Next

            Return strExpression
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' True when any semicolon-separated entry of vals occurs anywhere in str, ignoring case;
    ''' "x;cd" against "abcde" is True because of "cd".
    ''' </summary>
    Public Shared Function StrContainsVal(str As String, vals As String) As Boolean
        Try
            ' Both arguments must be non-Nothing, since Or evaluates both Length calls.
            If str.Length = 0 Or vals.Length = 0 Then Return False
            ' An empty entry, as left by a trailing ";", matches any non-empty str because IndexOf
            ' of an empty string returns 0.
            For Each val As String In vals.Split(";")
                If str.IndexOf(val, StringComparison.CurrentCultureIgnoreCase) > -1 Then Return True
            Next
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' True when str matches any semicolon-separated Like pattern in vals, such as "*.txt;report?"
    ''' for "Report1".
    ''' </summary>
    Public Shared Function StrLikeVal(str As String, vals As String) As Boolean
        Try
            If str.Length = 0 Or vals.Length = 0 Then Return False
            ' Lowercasing both sides makes the match ignore case whatever Option Compare setting
            ' is in effect.
            str = str.ToLower
            vals = vals.ToLower
            For Each val As String In vals.Split(";")
                If str Like val Then Return True
            Next
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces each character that Path reports as invalid in file names with the literal text
    ''' Chr(code), so "a:b" becomes "aChr(58)b".
    ''' </summary>
    Public Shared Function ReplaceInvalidFileNameChars(strVal As String) As String
        Try
            Dim defaultInvalids As Char() = System.IO.Path.GetInvalidFileNameChars
            For Each invalidChar As Char In System.IO.Path.GetInvalidFileNameChars
                If strVal.IndexOf(invalidChar) > -1 Then strVal = strVal.Replace(invalidChar.ToString, "Chr(" & Asc(invalidChar).ToString & ")")
            Next
            Return strVal
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the index where the trailing run of digits starts: "abc123" gives 3, "abc" gives 3
    ''' (its length, as there are no digits), "123" gives 0 and "" gives -1.
    ''' </summary>
    Public Shared Function GetLastIndexOfNumber(value As String) As Integer
        Try
            If value.Length = 0 Then Return -1
            For i As Integer = value.Length - 1 To 0 Step -1
                Dim c As Char = value(i)
                ' The first non-digit found from the right ends the scan; the digit run begins one
                ' position after it.
                If Not (Asc("0") <= Asc(c) And Asc(c) <= Asc("9")) Then Return i + 1
            Next
            Return 0
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Counts non-overlapping occurrences of FindWhat, case-insensitive by default; "aaaa" with
    ''' "aa" finds positions 1 and 3 and returns 2.
    ''' </summary>
    Public Shared Function CountString(Expression As String, FindWhat As String, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Text) As Long
        Dim count As Long = 0, idx As Long = 0, idxLast As Long = 0, increment As Integer = FindWhat.Length, start As Integer = 1
        Do
            ' InStr is 1-based: the first search starts at 1, and after a hit start becomes
            ' FindWhat's length, so the next search begins right after the match.
            idx = InStr(idx + start, Expression, FindWhat, CompareMethod)
            ' An index of 0 means no further match; the check against idxLast also ends the loop
            ' when a search returns the same position again.
            If idx <> idxLast And idx <> 0 Then
                count += 1
                idxLast = idx
                start = increment
            Else
                Exit Do
            End If
        Loop
        Return count
    End Function
    ''' <summary>
    ''' Returns the text before the last occurrence of s2, ignoring case, or "" when s2 is absent:
    ''' "a.b.c" with "." gives "a.b".
    ''' </summary>
    Public Shared Function GetStrLeft(s1 As String, s2 As String) As String
        Dim idx As Long = s1.LastIndexOf(s2, StringComparison.CurrentCultureIgnoreCase)
        If idx = -1 Then
            Return ""
        Else
            Return s1.Substring(0, idx)
        End If
    End Function
    ''' <summary>
    ''' Replaces Find with Replacement from a 1-based Start, at most Count times (-1 for all), and
    ''' returns only the text from Start on: ("abcabc", "b", "X", 3) gives "caXc".
    ''' </summary>
    Public Shared Function Vb6Replace(Expression As String _
                                      , Find As String _
                                      , Replacement As String _
                                      , Optional Start As Integer = 1 _
                                      , Optional Count As Integer = -1 _
                                      , Optional Compare As StringComparison = StringComparison.CurrentCulture) As String
        If Expression Is Nothing Then Return Nothing
        If String.IsNullOrEmpty(Find) Then Return Expression
        ' A Start past the end returns Nothing rather than an empty string.
        If Start > Expression.Length Then Return Nothing
        Start -= 1
        ' A Start of 0 behaves like 1.
        If Start = -1 Then Start = 0
        Dim matchCounter As Integer = 0
        Dim startIndex As Integer = Start
        Dim findLength As Integer = Find.Length
        Dim index As Integer = Expression.IndexOf(Find, startIndex, Compare)
        Dim result As New System.Text.StringBuilder()
        While (index >= 0 And (index - startIndex) >= 0)
            If Count > -1 Then
                ' A Count of 0 exits at once, returning the text from Start with nothing replaced.
                If matchCounter = Count Then Exit While
            End If
            ' Copies the unmatched span between the previous match and this one.
            result.Append(Expression, startIndex, index - startIndex)
            result.Append(Replacement)
            startIndex = index + findLength
            index = Expression.IndexOf(Find, startIndex, Compare)
            matchCounter += 1
        End While
        ' Whatever follows the last replaced match is copied unchanged, including matches beyond
        ' Count.
        result.Append(Expression, startIndex, Expression.Length - startIndex)
        Return result.ToString()
    End Function
    ''' <summary>
    ''' Splits Expression at Delimiter with an optional piece limit: "a,b,c" with "," gives three
    ''' pieces, and with Limit 2 gives "a" and "b,c".
    ''' </summary>
    Public Shared Function Vb6Split(Expression As String _
                                    , Delimiter As String _
                                    , Optional Limit As Integer = -1 _
                                    , Optional Compare As StringComparison = StringComparison.CurrentCulture) As String()
        Dim result As New Generic.List(Of String)
        ' A Nothing expression, like an empty delimiter below, yields one empty element rather
        ' than an empty array.
        If Expression Is Nothing Then
            result.Add("")
            Return result.ToArray
        End If
        If String.IsNullOrEmpty(Delimiter) Then
            result.Add("")
            Return result.ToArray
        End If
        Dim matchCounter As Integer = 0
        Dim startIndex As Integer = 0
        Dim delimiterLength As Integer = Delimiter.Length
        Dim index As Integer = Expression.IndexOf(Delimiter, Compare)
        Dim sb As New System.Text.StringBuilder()
        While (index >= 0)
            ' The counter rises before each cut, so reaching Limit stops after Limit-1 cuts and
            ' the rest becomes the last piece; Limit 1 returns the whole string, while 0 and -1
            ' set no limit.
            matchCounter += 1
            If Limit > -1 Then
                If matchCounter = Limit Then Exit While
            End If
            result.Add(Expression.Substring(startIndex, index - startIndex))
            startIndex = index + delimiterLength
            index = Expression.IndexOf(Delimiter, startIndex, Compare)
        End While
        ' The remainder is always added, so the result has at least one element and a trailing
        ' delimiter yields a final empty string.
        result.Add(Expression.Substring(startIndex, Expression.Length - startIndex))
        Return result.ToArray
    End Function
    ''' <summary>
    ''' Collapses runs of Find into one, ignoring case; "a,,,,b" with "," becomes "a,,b" and then
    ''' "a,b" over two passes. Find must be non-empty for the loop to end.
    ''' </summary>
    Public Shared Function RemoveDblStr(Expression As String, Find As String) As String
        While (Expression.IndexOf(Find & Find, StringComparison.CurrentCultureIgnoreCase) > -1)
            Expression = Vb6Replace(Expression, Find & Find, Find, , , StringComparison.CurrentCultureIgnoreCase)
        End While

        Return Expression
    End Function
    ''' <summary>
    ''' When s is shorter than length the whole of s is returned trimmed and startIndex is ignored;
    ''' otherwise startIndex plus length must stay within s or Substring throws.
    ''' </summary>
    Public Shared Function SubstringTrim(s As String, startIndex As Integer, length As Integer) As String
        If s.Length < length Then
            Return s.Trim
        Else
            Return s.Substring(startIndex, length).Trim
        End If
    End Function
    ''' <summary>
    ''' Applies each two-element entry as a regex pattern and replacement, in list order, each on
    ''' the previous result; entries of any other length are skipped.
    ''' </summary>
    Public Shared Function StrRegexReplaceList(Expression As String, ByRef Replacement As List(Of String())) As String
        For Each replace As String() In Replacement
            If replace.Length = 2 Then
                Expression = System.Text.RegularExpressions.Regex.Replace(Expression, replace(0), replace(1))
            End If
        Next
        Return Expression
    End Function
    ''' <summary>
    ''' Keeps only ASCII letters, digits and '*', so "a-b_1*" becomes "ab1*".
    ''' </summary>
    Public Shared Function RemoveSpecialChar(sValue As String) As String
        Dim sResult As New System.Text.StringBuilder, i As Long, asc_val As Integer
        For i = 0 To sValue.Length - 1
            asc_val = Asc(sValue.Substring(i, 1))
            If asc_val = Asc("*") Or (Asc("0") <= asc_val And asc_val <= Asc("9")) Or (Asc("A") <= asc_val And asc_val <= Asc("Z")) Or (Asc("a") <= asc_val And asc_val <= Asc("z")) Then
                sResult.Append(Chr(asc_val))
            End If
        Next
        Return sResult.ToString
    End Function
    ''' <summary>
    ''' Puts a '%' between every character RemoveSpecialChar keeps and preserves a leading or
    ''' trailing '%' from the input: "%ab-1" gives "%a%b%1" and "ab%" gives "a%b%".
    ''' </summary>
    Public Shared Function InsertPercents(sValue As String) As String
        Dim sResult As New System.Text.StringBuilder, i As Long, asc_val As Integer
        ' The '%' flags are read before filtering because RemoveSpecialChar drops '%'.
        Dim startPercent As Boolean = sValue.StartsWith("%")
        Dim endPercent As Boolean = sValue.EndsWith("%")

        If startPercent Then sResult.Append("%")
        sValue = RemoveSpecialChar(sValue)
        For i = 0 To sValue.Length - 1
            asc_val = Asc(sValue.Substring(i, 1))
            If i > 0 Then sResult.Append("%")
            sResult.Append(Chr(asc_val))
        Next
        ' With nothing written no trailing '%' is added, so "-" gives ""; an input of "%" still
        ' gives "%%" because the leading '%' counts.
        If sResult.Length > 0 And endPercent Then sResult.Append("%")
        Return sResult.ToString
    End Function
    ''' <summary>
    ''' Encodes the UTF-8 bytes of s as Base64, so "Hi" gives "SGk="; StrFromBase64String reverses
    ''' it.
    ''' </summary>
    Public Shared Function StrToBase64String(ByVal s As String) As String
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(s)
        Return System.Convert.ToBase64String(bytes)
    End Function
    Public Shared Function StrFromBase64String(ByVal s As String) As String
        ' Throws FormatException when s is not valid Base64.
        Dim bytes() As Byte = System.Convert.FromBase64String(s)
        Return System.Text.Encoding.UTF8.GetString(bytes)
    End Function
    ''' <summary>
    ''' An empty string gives an empty list, not one empty item; otherwise empty entries between
    ''' semicolons are kept, so "a;;b" gives three items.
    ''' </summary>
    Public Shared Function StringToList(s As String) As List(Of String)
        StringToList = New List(Of String)
        If s.Length > 0 Then
            For Each item As String In s.Split(";")
                StringToList.Add(item)
            Next
        End If
    End Function
    ''' <summary>
    ''' Joins with ';' as StringToList expects; Trim only removes whitespace at the two ends of the
    ''' joined text.
    ''' </summary>
    Public Shared Function StringFromList(l As List(Of String)) As String
        Return String.Join(";", l.ToArray).Trim
    End Function
    ''' <summary>
    ''' IgnoreCase, Multiline (^ and $ at each line) and Singleline ('.' also matches newlines)
    ''' apply here and in GetRegexReplace.
    ''' </summary>
    Public Shared Function GetRegexMatchesCount(input As String, pattern As String) As Integer
        Return System.Text.RegularExpressions.Regex.Matches(input, pattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline).Count
    End Function
    Public Shared Function GetRegexReplace(input As String, pattern As String, replacement As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(input, pattern, replacement, RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline)
    End Function
    ''' <summary>
    ''' True only when the text begins with "&lt;!DOCTYPE html&gt;" and ends with "&lt;/html&gt;",
    ''' ignoring case; surrounding whitespace is not trimmed, so it makes the result False.
    ''' </summary>
    Public Shared Function IsHtmlString(value As String) As Boolean
        Try
            If value Is Nothing Then Return False
            If value.StartsWith("<!DOCTYPE html>", StringComparison.CurrentCultureIgnoreCase) AndAlso value.EndsWith("</html>", StringComparison.CurrentCultureIgnoreCase) Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function GetHtmlStringTitle(value As String) As String
        ' The pattern is case-sensitive, so only a lowercase title tag is found; the lazy group
        ' between the two \s* returns the title without surrounding whitespace, e.g. "<title>
        ' Report </title>" gives "Report".
        Dim match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(value, "<title>\s*(.+?)\s*</title>")
        If match.Success Then
            Return match.Groups(1).Value
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Prepares text for HTML display: CR+LF line breaks become &lt;br/&gt;, spaces become
    ''' &amp;nbsp;, and the bare tags &lt;h1&gt; to &lt;h3&gt; and &lt;c1&gt; to &lt;c5&gt; get
    ''' inline color and font styles.
    ''' </summary>
    Public Shared Function InfragisticsHtmlFormatted(value As String) As String
        Dim strFind As String = String.Empty, strReplace As String = String.Empty

        ' vbNewLine is CR+LF, so a lone LF is not converted.
        strFind = vbNewLine : strReplace = "<br/>"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        ' Spaces are replaced before the styles are added; otherwise the space in "<h1 style="
        ' would become &nbsp; and break the inserted tag.
        value = value.Replace(" ", "&nbsp;")

        ' Matching is ordinal, so only exact lowercase tags without attributes are styled.
        strFind = "<h1>" : strReplace = "<h1 style=""color:darkblue;font-size:14pt;font-weight:bold;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<h2>" : strReplace = "<h2 style=""color:darkblue;font-size:13pt;font-weight:bold;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<h3>" : strReplace = "<h3 style=""color:darkblue;font-size:12pt;font-weight:bold;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<c1>" : strReplace = "<c1 style=""color:red;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<c2>" : strReplace = "<c2 style=""color:green;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<c3>" : strReplace = "<c3 style=""color:blue;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<c4>" : strReplace = "<c4 style=""color:tomato;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        strFind = "<c5>" : strReplace = "<c5 style=""color:yellowgreen;"">"
        If value.IndexOf(strFind) > -1 Then value = value.Replace(strFind, strReplace)

        Return value
    End Function
End Class
