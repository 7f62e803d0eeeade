''' <summary>State of the filter over several columns, raised by ctlFilterOverColumns on apply and remove.</summary>
Public Class clsFilterOverColumnsEventArgs
  Inherits EventArgs

  ''' <summary>
  ''' Each argument is assigned once to a read-only auto-property and nothing is checked, so a
  ''' Nothing string or a Nothing dictionary reaches the handlers exactly as the raiser passed it.
  ''' </summary>
  Public Sub New(bolVisible As Boolean, intWildcardMode As clsPGAllUsersSettings.enumFilterRowWildcard, intFilterMode As Integer,
                 strFilterText As String, strFilterRow As String, strFilterSql As String,
                 dicFilterPar As MelneNorSerializable.SerializableDictionary(Of String, Object), bolFilterOn As Boolean)
    Me.FilterVisible = bolVisible
    Me.FilterWildcardMode = intWildcardMode
    Me.FilterMode = intFilterMode
    Me.FilterText = strFilterText
    Me.FilterRow = strFilterRow
    Me.FilterSql = strFilterSql
    Me.dicFilterPar = dicFilterPar
    Me.FilterOn = bolFilterOn
  End Sub

  Public ReadOnly Property FilterVisible As Boolean
  Public ReadOnly Property FilterWildcardMode As clsPGAllUsersSettings.enumFilterRowWildcard
  ''' <summary>
  ''' FilterMode is a plain Integer, unlike the enum-typed FilterWildcardMode, so handlers get
  ''' whatever number the raiser passes, with no check against a list of valid modes.
  ''' </summary>
  Public ReadOnly Property FilterMode As Integer
  Public ReadOnly Property FilterText As String
  Public ReadOnly Property FilterRow As String
  Public ReadOnly Property FilterSql As String
  Public ReadOnly Property dicFilterPar As MelneNorSerializable.SerializableDictionary(Of String, Object)
  Public ReadOnly Property FilterOn As Boolean
End Class
