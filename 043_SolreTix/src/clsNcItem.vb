' Keeps one input field both as the text the user entered and as a typed value ready for the
' database, along with its database key, DbType, caption and maximum length. Assigning NcValue
' drives everything: it marks the item as set, converts the text according to DbDbType, and stores
' the result in DbValue. Conversion problems are added to Err instead of being thrown. Err and Org
' are string lists whose Add helpers skip entries already present.
Imports SolreTix.clsDbPf

Public Class clsNcItem
    Private _NcKey As String = ""
    Private _DbKey As String = ""
    Private _DbDbType As DbType = DbType.String
    Private _Caption As String = ""
    Private _MaxLength As Integer = 0
    Private _NcValue As String = ""
    ''' <summary>
    ''' Untyped, and starts as DBNull.Value. A blank string, or a date that fails to parse, leaves
    ''' it unchanged, so it stays DBNull or keeps whatever an earlier assignment stored.
    ''' </summary>
    Private _DbValue = DBNull.Value
    Private _Err As List(Of String)
    Private _IsSet As Boolean = False
    Private _Org As List(Of String)


    ''' <summary>
    ''' Err and Org always start as empty lists. For text types a maxLength of -1 disables
    ''' truncation in the NcValue setter.
    ''' </summary>
    Public Sub New(ByVal strNcKey As String, ByVal strDbKey As String, ByVal intDbType As DbType _
              , ByVal strCaption As String, ByVal intMaxLength As Integer)
        _NcKey = strNcKey
        _DbKey = strDbKey
        _DbDbType = intDbType
        _Caption = strCaption
        _MaxLength = intMaxLength
        _Err = New List(Of String)
        _Org = New List(Of String)

    End Sub

    Public Property NcKey() As String
        Get
            Return _NcKey
        End Get
        Set(value As String)
            _NcKey = value
        End Set
    End Property


    Public Property DbKey() As String
        Get
            Return _DbKey
        End Get
        Set(value As String)
            _DbKey = value
        End Set
    End Property

    Public Property DbDbType() As DbType
        Get
            Return _DbDbType
        End Get
        Set(value As DbType)
            _DbDbType = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(value As String)
            _Caption = value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return _MaxLength
        End Get
        Set(value As Integer)
            _MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' The raw text is stored and IsSet becomes True before conversion, so both happen even when
    ''' parsing fails. Int16, Int32, Double and DateTime are parsed; every other DbType is handled
    ''' as trimmed text.
    ''' </summary>
    Public Property NcValue As String
        Get
            Return _NcValue
        End Get
        Set(value As String)
            _NcValue = value
            _IsSet = True
            ' Example: "40000" is outside the Int16 range, so both passes throw; DbValue becomes 0
            ' and the second exception's message is recorded.
            If _DbDbType = DbType.Int16 Then
                Try
                    ' The current culture is tried first, without group separators, so a dot
                    ' under a comma culture is not read as one; the invariant culture is only
                    ' tried after it throws. NumberStyles.Any also accepts currency symbols and
                    ' exponents, and in the invariant pass group separators.
                    _DbValue = Int16.Parse(_NcValue, Globalization.NumberStyles.Any And Not Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture)
                Catch ex As Exception
                    ' Example: where the current culture's group separator is a comma, "1,234"
                    ' fails the first pass but gives 1234 here.
                    Try
                        _DbValue = Int16.Parse(_NcValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
                    Catch ex2 As Exception
                        ' A numeric field that cannot be parsed, including an empty string, gets 0
                        ' rather than DBNull.
                        _Err.Add(ex2.Message)
                        _DbValue = 0
                    End Try
                End Try
            ElseIf _DbDbType = DbType.Int32 Then
                Try
                    _DbValue = Int32.Parse(_NcValue, Globalization.NumberStyles.Any And Not Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture)
                Catch ex As Exception
                    Try
                        _DbValue = Int32.Parse(_NcValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
                    Catch ex2 As Exception
                        _Err.Add(ex2.Message)
                        _DbValue = 0
                    End Try
                End Try
            ElseIf _DbDbType = DbType.Double Then
                Try
                    _DbValue = Double.Parse(_NcValue, Globalization.NumberStyles.Any And Not Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture)
                Catch ex As Exception
                    Try
                        _DbValue = Double.Parse(_NcValue, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture)
                    Catch ex2 As Exception
                        _Err.Add(ex2.Message)
                        _DbValue = 0
                    End Try
                End Try
            ElseIf _DbDbType = DbType.DateTime Then
                Try
                    ' Dates are parsed with the current culture only, with no invariant fallback.
                    ' A parsed date passes through CorrectDateTime before it is stored.
                    _DbValue = CorrectDateTime(Date.Parse(_NcValue, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None))
                Catch exdate As Exception
                    ' DbValue is not touched here.
                    _Err.Add(exdate.Message)
                End Try
            Else
                ' Whitespace-only text leaves DbValue unchanged and records no error.
                If _NcValue.Trim.Length > 0 Then
                    ' -1 means no limit. The check uses the trimmed length and stores the
                    ' trimmed text. For example, with MaxLength 5, " abcdef" is cut to "abcde".
                    If _MaxLength = -1 Or _MaxLength >= _NcValue.Trim.Length Then
                        _DbValue = _NcValue.Trim
                    Else
                        _DbValue = _NcValue.Trim.Substring(0, _MaxLength)
                        ' The message comes from a resource format string filled with the limit.
                        _Err.Add(String.Format(My.Resources.H_Err_StrMaxLengh, _MaxLength))
                    End If
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Can hold an Int16, Int32, Double, Date or String, the fallback 0, or DBNull.
    ''' </summary>
    Public Property DbValue
        Get
            Return _DbValue
        End Get
        Set(value)
            _DbValue = value
        End Set
    End Property

    Public Property Err() As List(Of String)
        Get
            Return _Err
        End Get
        Set(value As List(Of String))
            _Err = value
        End Set
    End Property

    ''' <summary>
    ''' Adds the message only if an equal string is not already in the list. The NcValue setter
    ''' calls _Err.Add directly, so duplicates can still come from there.
    ''' </summary>
    Public Sub ErrAdd(ByVal item As String)

        If _Err.IndexOf(item) = -1 Then
            _Err.Add(item)
        End If

    End Sub


    ''' <summary>
    ''' The NcValue setter only ever sets this to True; callers must clear it through this setter.
    ''' </summary>
    Public Property IsSet() As Boolean
        Get
            Return _IsSet
        End Get
        Set(value As Boolean)
            _IsSet = value
        End Set
    End Property

    Public Property Org() As List(Of String)
        Get
            Return _Org
        End Get
        Set(value As List(Of String))
            _Org = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same duplicate check as ErrAdd.
    ''' </summary>
    Public Sub OrgAdd(ByVal item As String)

        If _Org.IndexOf(item) = -1 Then
            _Org.Add(item)
        End If

    End Sub


End Class
