Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Partial Public Class UGrid

    ''' <summary>
    ''' Grid-wide appearance from the settings: font size, selection overlay colour and the cell
    ''' colour of the template add-row.
    ''' </summary>
    Public Shared Sub DefaultRowAppearanceGeneral(ByVal ug As UltraGrid, ByVal st As MelneNorSettings.MelneNorSettings)
        DefaultRowAppearanceFontDataSizeInPoints(ug, st)
        ug.DisplayLayout.SelectionOverlayColor = st.Item("UgSelectionOverlayColor", Color.Empty)
        ug.DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor = st.Item("UgTemplateAddRowCellAppearance", Color.Empty)
    End Sub

    ''' <summary>
    ''' Shows the grid caption with the given text (e.g. the data connection key) when the setting
    ''' UgCaptionVisible is on, in the caption appearance of the settings.
    ''' </summary>
    Public Shared Sub CaptionAppearance(ByVal ug As UltraGrid, ByVal st As MelneNorSettings.MelneNorSettings, ByVal caption As String)
        With ug.DisplayLayout
            If CBool(st.Item("UgCaptionVisible", False)) Then
                ug.Text = caption
                .CaptionVisible = DefaultableBoolean.True
                .CaptionAppearance.TextHAlign = st.Item("UgCaptionAppearanceTextHAlign", HAlign.Default)
                Dim sizeInPoints As Integer = st.Item("UgCaptionAppearanceFontDataSizeInPoints", -1)
                ' -1 (or 0) keeps the grid's own caption font size.
                If sizeInPoints > 0 Then .CaptionAppearance.FontData.SizeInPoints = sizeInPoints
                .CaptionAppearance.FontData.Bold = st.Item("UgCaptionAppearanceFontDataBold", DefaultableBoolean.Default)
                .CaptionAppearance.ForeColor = st.Item("UgCaptionAppearanceForeColor", Color.Empty)
                .CaptionAppearance.BackColor = st.Item("UgCaptionAppearanceBackColor", Color.Empty)
            Else
                .CaptionVisible = DefaultableBoolean.False
            End If
        End With
    End Sub

    ''' <summary>
    ''' The largest value a scroll bar beside the grid needs: the height of all rows of the grid,
    ''' i.e. the lowest row edge.
    ''' </summary>
    Public Shared Function ScrollBarMax(ByVal ug As UltraGrid) As Integer
        Dim max As Integer = 0
        For Each ugRow As UltraGridRow In ug.Rows
            max += ugRow.Height + ug.DisplayLayout.Override.RowSpacingBefore + ug.DisplayLayout.Override.RowSpacingAfter
        Next
        Return max
    End Function

End Class
