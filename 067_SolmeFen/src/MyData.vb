''' <summary>
''' Reads and writes string entries in the ExtendedProperties of a DataTable or DataSet, and treats
''' a missing key and an empty string as the same thing. It also totals the row counts across all of
''' a DataSet's tables.
''' </summary>
Public Class MyData
    Public Shared Property DtExtendedPropertiesItem(dt As DataTable, key As String) As String
        Get
            If dt.ExtendedProperties.ContainsKey(key) Then
                Return dt.ExtendedProperties.Item(key).ToString()
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' An empty value removes the key rather than storing it. This matches the getter,
            ' which returns String.Empty for a missing key, so setting an empty string and reading
            ' it back gives an empty string.
            If value.Length = 0 Then
                If dt.ExtendedProperties.ContainsKey(key) Then
                    dt.ExtendedProperties.Remove(key)
                End If
            Else
                If dt.ExtendedProperties.ContainsKey(key) Then
                    dt.ExtendedProperties.Item(key) = value
                Else
                    dt.ExtendedProperties.Add(key, value)
                End If
            End If
        End Set
    End Property

    Public Shared Property DsExtendedPropertiesItem(ds As DataSet, key As String) As String
        Get
            If ds.ExtendedProperties.ContainsKey(key) Then
                Return ds.ExtendedProperties.Item(key).ToString()
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If value.Length = 0 Then
                If ds.ExtendedProperties.ContainsKey(key) Then
                    ds.ExtendedProperties.Remove(key)
                End If
            Else
                If ds.ExtendedProperties.ContainsKey(key) Then
                    ds.ExtendedProperties.Item(key) = value
                Else
                    ds.ExtendedProperties.Add(key, value)
                End If
            End If
        End Set
    End Property

    Public Shared Function DsDtRowsCount(ds As DataSet) As Integer
        Dim RowCount As Integer = 0
        ' Sums Rows.Count over every table, so a DataSet with no tables gives 0. For example,
        ' tables of 3 and 5 rows give 8.
        For Each dt As DataTable In ds.Tables
            RowCount += dt.Rows.Count
        Next
        Return RowCount
    End Function
End Class
