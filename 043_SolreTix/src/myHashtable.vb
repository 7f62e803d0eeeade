' Wraps Hashtable so that reading a missing key through Item throws with the key in the message,
' while GetItem returns a default supplied by the caller instead; writes add or replace as in the
' base class.
Imports System.Collections
Imports System.StringComparer
Public Class myHashtable
    Inherits Hashtable
    Sub New()
    End Sub
    ''' <summary>
    ''' The comparer given here decides how keys match in both lookups, for example ignoring case.
    ''' </summary>
    Sub New(ByVal IEqualityComparer As StringComparer)
        MyBase.New(IEqualityComparer)
    End Sub
    Public Overrides Property Item(ByVal key As Object) As Object
        Get
            If MyBase.ContainsKey(key) Then
                Return MyBase.Item(key)
            Else
                Throw New Exception("Der Schlüssel: " & key.ToString & " fehlt in der Hashtable!")
            End If
        End Get
        Set(ByVal value As Object)
            MyBase.Item(key) = value
        End Set
    End Property
    Public Function GetItem(ByVal key As Object, ByVal DefaultValue As Object) As Object
        If MyBase.ContainsKey(key) Then
            Return MyBase.Item(key)
        Else
            Return DefaultValue
        End If
    End Function
End Class
