''' <summary>
''' A Hashtable whose indexer throws when asked to read a missing key, instead of returning Nothing.
''' GetItem gives a read that does not throw and falls back to a given value.
''' </summary>
Public Class myHashtable
    Inherits Hashtable

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The comparer decides key equality, for example ignoring case in string keys.
    ''' </summary>
    Public Sub New(ByVal IEqualityComparer As StringComparer)
        MyBase.New(IEqualityComparer)
    End Sub

    Default Public Overrides Property Item(ByVal key As Object) As Object
        Get
            If Me.ContainsKey(key) = True Then
                Return MyBase.Item(key)
            End If
            Throw New Exception("Der Schlüssel: " & key.ToString & " fehlt in der Hashtable!")
        End Get
        Set(ByVal value As Object)
            ' Writes add a missing key or replace an existing one, so they never throw for absent
            ' keys.
            MyBase.Item(key) = value
        End Set
    End Property

    '''<summary>DefaultValue muss ein instanzierter Wert sein</summary>
    Public Function GetItem(key As Object, DefaultValue As Object) As Object
        If Me.ContainsKey(key) = True Then
            Return MyBase.Item(key)
        Else
            Return DefaultValue
        End If
    End Function

End Class
