' Selects rows in an Infragistics UltraGrid. The current selection is cleared first. If a cell is
' being edited, its text is selected instead of rows; otherwise the active row's sibling rows are
' selected. Any exception is shown in a message box.
Imports Infragistics.Win.UltraWinGrid
Public Class clsUltraGrid

    Public Overloads Shared Sub SelectAll(ByRef grid As UltraGrid)
        Try
            With grid
                Dim enumRows As RowEnumerator
                .Selected.Rows.Clear()
                If Not .ActiveCell Is Nothing AndAlso .ActiveCell.IsInEditMode Then
                    .ActiveCell.SelectAll()
                Else
                    If Not .ActiveRow Is Nothing Then
                        ' For a child row, only the rows of the same child band under the same
                        ' parent are selected. Top-level rows use the filtered-in, non-group-by
                        ' rows.
                        If .ActiveRow.HasParent Then
                            enumRows = .ActiveRow.ParentRow.ChildBands(.ActiveRow.Band.Key).Rows.GetEnumerator
                            Do While enumRows.MoveNext
                                enumRows.Current.Selected = True
                            Loop
                        Else
                            .Selected.Rows.AddRange(.Rows.GetFilteredInNonGroupByRows)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
