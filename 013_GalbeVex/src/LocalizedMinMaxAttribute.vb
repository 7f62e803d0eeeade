''' <summary>
''' Declares the allowed range, step and decimal places for a numeric property, and is read by the
''' numeric up-down editor and type converter. The values are fixed at construction through private
''' setters. IsInRange and PutInRange convert any input to Decimal before comparing, so integer and
''' decimal properties share the same bounds.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)> _
Public Class LocalizedMinMaxAttribute : Inherits Attribute
  Private m_Min As Decimal
  Private m_Max As Decimal
  Private m_Increment As Decimal
  Private m_DecimalPlaces As Integer

  Public Property Min As Decimal
    Get
      Return m_Min
    End Get
    Private Set(value As Decimal)
      m_Min = value
    End Set
  End Property
  Public Property Max As Decimal
    Get
      Return m_Max
    End Get
    Private Set(value As Decimal)
      m_Max = value
    End Set
  End Property
  Public Property Increment As Decimal
    Get
      Return m_Increment
    End Get
    Private Set(value As Decimal)
      m_Increment = value
    End Set
  End Property
  Public Property DecimalPlaces As Integer
    Get
      Return m_DecimalPlaces
    End Get
    Private Set(value As Integer)
      m_DecimalPlaces = value
    End Set
  End Property

  ''' <summary>
  ''' A single UInt16 gives the range 0 to max with step 1 and no decimals; for example, New(100)
  ''' allows 0 through 100.
  ''' </summary>
  Public Sub New(ByVal max As UInt16)
    Me.New(0, max, 1, 0)
  End Sub
  ''' <summary>
  ''' Integer bounds and step are widened to Decimal, with DecimalPlaces fixed at 0.
  ''' </summary>
  Public Sub New(ByVal min As Integer, ByVal max As Integer, Optional ByVal increment As Integer = 1)
    Me.New(CDec(min), CDec(max), CDec(increment), 0)
  End Sub
  Public Sub New(min__1 As Decimal, max__2 As Decimal, Optional increment__3 As Decimal = 1, Optional decimalPlaces__4 As Integer = 0)
    Me.Min = min__1
    Me.Max = max__2
    Me.Increment = increment__3
    Me.DecimalPlaces = decimalPlaces__4
  End Sub

  Public Function IsInRange(ByVal value As Object) As Boolean
    Dim decValue As Decimal = CDec(Convert.ChangeType(value, GetType(Decimal)))
    Return decValue <= Max AndAlso decValue >= Min
  End Function

  ''' <summary>
  ''' Clamps instead of rejecting: with Min 0 and Max 100, 150 becomes 100 and -5 becomes 0. Input
  ''' that cannot become a Decimal throws from Convert.ChangeType.
  ''' </summary>
  Public Function PutInRange(ByVal value As Object) As Decimal
    Dim decValue As Decimal = CDec(Convert.ChangeType(value, GetType(Decimal)))

    If decValue > Max Then
      decValue = Max
    ElseIf decValue < Min Then
      decValue = Min
    End If

    Return decValue
  End Function
End Class
