' Rebuilds an Infragistics UltraGrid's named appearance collection from a dictionary of
' LayColCellAppearance lists, creating one Appearance per entry under its AppearanceKey. Colors
' equal to Color.Empty are not assigned, so such appearances keep their default colors.
Imports System.Drawing
Imports MelneNor

Public Class UGridCam
    Public Shared Sub LoadColCellApperance(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef DicLay As Dictionary(Of String, List(Of LayColCellAppearance)))
        Try
            ' Clearing first means repeated calls replace the collection instead of adding to it.
            ' The dictionary keys are only iterated, never read.
            ug.DisplayLayout.Appearances.Clear()
            For Each kv As KeyValuePair(Of String, List(Of LayColCellAppearance)) In DicLay
                For Each ccp As LayColCellAppearance In kv.Value
                    Dim Appearance1 As New Infragistics.Win.Appearance(ccp.AppearanceKey)
                    If ccp.BackColor <> Color.Empty Then
                        Appearance1.BackColor = ccp.BackColor
                    End If
                    If ccp.ForeColor <> Color.Empty Then
                        Appearance1.ForeColor = ccp.ForeColor
                    End If
                    ug.DisplayLayout.Appearances.Add(Appearance1)
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
