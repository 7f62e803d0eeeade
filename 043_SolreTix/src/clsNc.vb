''' <summary>
''' The header fields of one NC program. Each field is marked in the file by a line holding
''' "(#nn value)" or ";#nn value"; the marker lines are kept in the field's Org so that
''' clsGlobal.NcFileCreateNew can write new values into them. A field is found by its NC key
''' ("#02") or by its database column ("DrawingNumber"), ignoring case. #13 to #30 have no column of
''' their own and go into DATACOMMENT.
''' </summary>
Public Class clsNc

    Private ReadOnly _Collection As New Dictionary(Of String, clsNcItem)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _DicDb As New Dictionary(Of String, clsNcItem)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        Add("#FILENAME", "Filename", DbType.String, 225)
        Add("#00", "ProjectNumber", DbType.String, 255)
        Add("#01", "Name", DbType.String, 100)
        Add("#02", "DrawingNumber", DbType.String, 50)
        Add("#03", "Material", DbType.String, 50)
        Add("#04", "MaterialFormat", DbType.String, 50)
        Add("#05", "Author", DbType.String, 50)
        Add("#06", "CreateDate", DbType.DateTime, -1)
        Add("#07", "ProjectName", DbType.String, 255)
        Add("#08", "Version", DbType.Int16, -1)
        Add("#09", "OrderNumber", DbType.String, 50)
        Add("#10", "Integer03", DbType.Int16, -1)
        Add("#11", "Double02", DbType.Double, -1)
        Add("#12", "Double03", DbType.Double, -1)
        For i As Integer = 13 To 30
            Add("#" & i.ToString("00"), "#" & i.ToString("00"), DbType.String, -1)
        Next
        Add("#TEXT01", "Text01", DbType.String, 50)
        Add("#MEMO04", "Memo04", DbType.String, -1)
    End Sub

    Private Sub Add(ByVal strNcKey As String, ByVal strDbKey As String, ByVal intDbType As DbType, ByVal intMaxLength As Integer)
        Dim item As New clsNcItem(strNcKey, strDbKey, intDbType, clsGlobal.GetString(strNcKey.Replace("#", "H")), intMaxLength)
        _Collection.Add(strNcKey, item)
        _DicDb.Add(strDbKey, item)
    End Sub

    ''' <summary>The fields by NC key.</summary>
    Public ReadOnly Property Collection As Dictionary(Of String, clsNcItem)
        Get
            Return _Collection
        End Get
    End Property

    ''' <summary>The fields by database column.</summary>
    Public ReadOnly Property DicDb As Dictionary(Of String, clsNcItem)
        Get
            Return _DicDb
        End Get
    End Property

    ''' <summary>The field of an NC key or a database column.</summary>
    Default Public ReadOnly Property Item(ByVal key As String) As clsNcItem
        Get
            If _Collection.ContainsKey(key) Then Return _Collection(key)
            Return _DicDb(key)
        End Get
    End Property

    Public Function ContainsKey(ByVal key As String) As Boolean
        Return _Collection.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Reads the marked lines of an NC program. A field marked twice with different values keeps
    ''' the first and notes the conflict.
    ''' </summary>
    Public Sub GetValsFromTxtFile(ByVal strText As String)
        Dim rx As New Text.RegularExpressions.Regex("[(;](#[0-9A-Z]+)(.*)$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim lstRead As New List(Of String)
        For Each strLine As String In strText.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
            Dim m As Text.RegularExpressions.Match = rx.Match(strLine)
            If Not m.Success OrElse Not _Collection.ContainsKey(m.Groups(1).Value) Then Continue For
            Dim strValue As String = m.Groups(2).Value
            If strLine.Substring(m.Index, 1) = "(" AndAlso strValue.LastIndexOf(")") > -1 Then strValue = strValue.Substring(0, strValue.LastIndexOf(")"))
            strValue = strValue.Trim
            Dim item As clsNcItem = _Collection(m.Groups(1).Value)
            If Not lstRead.Contains(item.NcKey) Then
                item.NcValue = strValue
                lstRead.Add(item.NcKey)
            ElseIf item.NcValue <> strValue Then
                item.ErrAdd(clsGlobal.GetString("H_Err_KeyNotUnique", item.NcKey))
            End If
            item.OrgAdd(strLine)
        Next
    End Sub

    ''' <summary>True when no text field is longer than its database column.</summary>
    Public Function CheckMaxLength() As Boolean
        For Each item As clsNcItem In _Collection.Values
            If item.DbDbType = DbType.String AndAlso item.MaxLength > -1 AndAlso item.NcValue.Trim.Length > item.MaxLength Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checks the fields: a file name, the project number of the file name in #00, a drawing number
    ''' in #02, values that convert. Returns the messages, empty when all pass.
    ''' </summary>
    Public Function Check() As String
        Dim strFilename As String = Item("#FILENAME").NcValue
        If strFilename.Length = 0 Then
            Item("#FILENAME").ErrAdd(clsGlobal.GetString("msg_Nc_Err_FILENAME_01"))
        ElseIf Item("#00").NcValue <> clsGlobal.GetProjectNumber(strFilename) Then
            Item("#00").ErrAdd(clsGlobal.GetString("msg_Nc_Err_00_01", clsGlobal.GetProjectNumber(strFilename)))
        End If
        If Item("#02").NcValue.Trim.Length = 0 Then Item("#02").ErrAdd(clsGlobal.GetString("msg_Nc_Err_02_01"))
        Return GetErrText()
    End Function

    Private Function GetErrText() As String
        Dim lst As New List(Of String)
        For Each item As clsNcItem In _Collection.Values
            If item.Err.Count > 0 Then lst.Add(item.NcKey & ": " & String.Join("; ", item.Err.ToArray))
        Next
        Return String.Join(vbCrLf, lst.ToArray)
    End Function

    ''' <summary>The fields without a column of their own, one "#nn value" line each.</summary>
    Public ReadOnly Property DbDataComment As String
        Get
            Dim lst As New List(Of String)
            For i As Integer = 13 To 30
                Dim item As clsNcItem = _Collection("#" & i.ToString("00"))
                If item.NcValue.Length > 0 Then lst.Add(item.NcKey & " " & item.NcValue)
            Next
            Return String.Join(vbNewLine, lst.ToArray)
        End Get
    End Property

    ''' <summary>The problems found while reading the fields (values cut or not converted).</summary>
    Public ReadOnly Property DbMemo03 As String
        Get
            Return GetErrText()
        End Get
    End Property

End Class
