' Stand-in for Office's file dialog (Application.FileDialog of Word and Excel, type 1 msoFileDialogOpen) over the
' WinForms open dialog; Show gives -1 when a file was chosen, 0 when cancelled.
Namespace Office

  Public Class FileDialog
    Public Property AllowMultiSelect As Boolean
    Public Property InitialFileName As String = ""
    Public Property FilterIndex As Integer = 1
    Public ReadOnly Property Filters As New FileDialogFilters
    Public ReadOnly Property SelectedItems As New FileDialogSelectedItems

    Public Function Show() As Integer
      Using dlg As New OpenFileDialog With {.Multiselect = AllowMultiSelect, .InitialDirectory = InitialFileName.TrimEnd("\"c, "/"c), .FilterIndex = FilterIndex,
                                            .Filter = String.Join("|", Filters.List.Select(Function(f) f.Key & "|" & f.Value))}
        If dlg.ShowDialog <> DialogResult.OK Then Return 0
        SelectedItems.List.AddRange(dlg.FileNames)
        Return -1
      End Using
    End Function
  End Class

  Public Class FileDialogFilters
    Friend ReadOnly List As New List(Of KeyValuePair(Of String, String))

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    ''' <summary>
    ''' Position is ignored, so each filter is appended at the end; Office inserts it at the given
    ''' position.
    ''' </summary>
    Public Sub Add(Description As String, Extensions As String, Optional Position As Object = Nothing)
      List.Add(New KeyValuePair(Of String, String)(Description, Extensions))
    End Sub

    Public Sub Clear()
      List.Clear()
    End Sub
  End Class

  ''' <summary>The chosen files, counted from 1.</summary>
  Public Class FileDialogSelectedItems
    Implements IEnumerable
    Friend ReadOnly List As New List(Of String)

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As String
      Get
        Return List(Index - 1)
      End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.GetEnumerator
    End Function
  End Class

End Namespace
