''' <summary>
''' A Hashtable whose indexer throws an exception naming the key when it is absent, while GetItem
''' returns the caller's default instead. The comparer constructor lets Run's configuration table
''' match keys regardless of case. Assigning through the indexer adds a key or replaces its value.
''' </summary>
Public Class myHashtable
    Inherits Hashtable

    Public Sub New()
    End Sub
    Public Sub New(IEqualityComparer As StringComparer)
        MyBase.New(IEqualityComparer)
    End Sub

    Default Overrides Property Item(key As Object) As Object
        Get
            If MyBase.ContainsKey(key) Then
                Return MyBase.Item(key)
            Else
                Throw New Exception("Der Schlüssel: " & key.ToString & " fehlt in der Hashtable!")
            End If
        End Get
        Set(value As Object)
            MyBase.Item(key) = value
        End Set
    End Property

    Public Function GetItem(key As Object, DefaultValue As Object) As Object
        If MyBase.ContainsKey(key) Then
            Return MyBase.Item(key)
        Else
            Return DefaultValue
        End If
    End Function
End Class
