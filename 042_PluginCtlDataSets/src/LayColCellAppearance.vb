' Holds one cell-appearance rule read from a LayColCellAppearance data row: a column Key, a
' Compare string, a Value string and optional back and fore colors. The constructor copies the
' row's fields and builds AppearanceKey from Key, Compare and Value. Later changes through the
' setters do not rebuild AppearanceKey, because it is only computed in the constructor.
Imports System.Drawing

Public Class LayColCellAppearance


#Region "Private"
  Private _AppearanceKey As String
  Private _Key As String
  Private _Compare As String
  Private _Value As String
  Private _BackColor As Color = Color.Empty
  Private _ForeColor As Color = Color.Empty
#End Region


#Region "New"
  Sub New(ByRef dr2 As DataRow)

    _Key = dr2("Key").ToString
    _Compare = dr2("Compare").ToString
    _Value = dr2("Value").ToString
    ' A DBNull color becomes Color.Empty, which HasBackColor and HasForeColor report as "no color
    ' set".
    If IsDBNull(dr2("BackColor")) Then
      _BackColor = Color.Empty
    Else
      ' The stored integer is read as a packed ARGB value, so -65536 (0xFFFF0000) gives opaque
      ' red.
      _BackColor = Color.FromArgb(CInt(dr2("BackColor")))
    End If
    If IsDBNull(dr2("ForeColor")) Then
      _ForeColor = Color.Empty
    Else
      _ForeColor = Color.FromArgb(CInt(dr2("ForeColor")))
    End If
    ' With Key "Material", Compare "=" and Value "Steel" this gives "Material_=_Steel", the same
    ' three fields that form the table's primary key.
    _AppearanceKey = String.Format("{0}_{1}_{2}", _Key, _Compare, _Value)
  End Sub

#End Region


#Region "Property"


  Public ReadOnly Property AppearanceKey As String
    Get
      Return _AppearanceKey
    End Get
  End Property

  Public Property Key As String
    Get
      Return _Key
    End Get
    Set(value As String)
      _Key = value
    End Set
  End Property

  Public Property Compare As String
    Get
      Return _Compare
    End Get
    Set(value As String)
      _Compare = value
    End Set
  End Property

  Public Property Value As String
    Get
      Return _Value
    End Get
    Set(value As String)
      _Value = value
    End Set
  End Property

  Public Property BackColor As Color
    Get
      Return _BackColor
    End Get
    Set(value As Color)
      _BackColor = value
    End Set
  End Property

  Public Property ForeColor As Color
    Get
      Return _ForeColor
    End Get
    Set(value As Color)
      _ForeColor = value
    End Set
  End Property

  Public Function HasBackColor() As Boolean

    ' Color equality also compares the state of the Color, so a stored 0 loaded through FromArgb
    ' is not Color.Empty and still counts as a set color.
    Return Not _BackColor = Color.Empty

  End Function

  Public Function HasForeColor() As Boolean

    Return Not _ForeColor = Color.Empty

  End Function
#End Region


End Class
