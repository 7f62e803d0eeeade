' Draws a horizontal gradient bar behind the text of grid cells whose column key is registered in
' PercentColumns, sized by the cell value as a share of that column's reference number, and
' centres the value text over it. GetPhasesToFilter asks to be called before embeddable editor
' elements draw and at two cell phases. DrawElement suppresses the editor for registered columns,
' paints the bar after the cell background, then draws the text itself and skips the cell's child
' elements. An empty dictionary turns the whole filter off.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Drawing

Public Class UGridUIElementDrawFilter
    Implements IUIElementDrawFilter

    ''' <summary>
    ''' Maps a column key to the value that counts as 100 percent, and keys match ignoring case.
    ''' </summary>
    Public PercentColumns As New Dictionary(Of String, Integer)(StringComparer.InvariantCultureIgnoreCase)
    Public Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase Implements IUIElementDrawFilter.GetPhasesToFilter
        If PercentColumns.Count = 0 Then
            Return DrawPhase.None
        ElseIf TypeOf drawParams.Element Is EmbeddableUIElementBase Then
            Return DrawPhase.BeforeDrawElement
        ElseIf TypeOf drawParams.Element Is CellUIElement Then
            Return DrawPhase.AfterDrawImageBackground Or
                DrawPhase.BeforeDrawChildElements
        End If
        Return DrawPhase.None
    End Function

    Public Function DrawElement(drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean Implements IUIElementDrawFilter.DrawElement
        If PercentColumns.Count = 0 Then Return False

        If (TypeOf drawParams.Element Is EmbeddableUIElementBase) Then
            Dim cell As UltraGridCell = drawParams.Element.GetContext(GetType(UltraGridCell))

            ' Returning True cancels the editor's own drawing, so its text does not cover the bar.
            If PercentColumns.ContainsKey(cell.Column.Key) Then
                Return True
            End If
        End If

        ' Any element other than a cell or text element is drawn normally.
        If (drawParams.Element.GetType IsNot GetType(CellUIElement)) And
           (drawParams.Element.GetType IsNot GetType(TextUIElement)) Then Return False

        If (drawParams.Element.GetType Is GetType(TextUIElement)) And
           (drawParams.Element.Parent IsNot GetType(RowCellAreaUIElement)) Then Return True


        Dim cellElem As CellUIElement
        Dim cell2 As UltraGridCell

        If (drawParams.Element.GetType Is GetType(TextUIElement)) Then
            cellElem = drawParams.Element.Parent
            If cellElem Is Nothing Then Return False
            cell2 = cellElem.Cell
            If cell2 Is Nothing Then Return False
            If Not PercentColumns.ContainsKey(cell2.Column.Key) Then Return False
        End If

        cellElem = drawParams.Element
        If cellElem Is Nothing Then Return False
        cell2 = cellElem.Cell
        If cell2 Is Nothing Then Return False

        If Not PercentColumns.ContainsKey(cell2.Column.Key) Then Return False

        ' ######################################################################

        Dim colW As Integer = cellElem.RectInsideBorders.Width
        ' For example, a value of 45 with a reference of 200 gives 4500 / 200 = 22.5, which
        ' Math.Round rounds to even as 22. That is 0.22 of a 150-pixel cell, so the bar is 33
        ' pixels wide. Values above the reference are capped at a full-width bar.
        Dim core As Int64 = PercentColumns.Item(cell2.Column.Key)
        Dim val As Int64 = 0

        ' DBNull counts as zero, which gives no bar, and any other value must convert to Long.
        If Not cell2.Value Is DBNull.Value Then val = CLng(cell2.Value)

        Dim perc As Single = GetPercent(val, core) / 100
        If perc > 1 Then perc = 1

        Dim barW As Integer = CInt(colW * perc)

        'now get a rectangle that prepresents portion of the Cell that will be taken up by the bar
        Dim barR As New Rectangle(
            cellElem.RectInsideBorders.X,
            cellElem.RectInsideBorders.Y,
            barW,
            cellElem.RectInsideBorders.Height
            )

        If drawParams.DrawPhase = DrawPhase.AfterDrawImageBackground Then
            Dim backBrush As New SolidBrush(Color.Red)

            ' The gradient spans the whole inner rectangle, so a short bar shows only the
            ' start-colour end. Returning False afterwards lets the cell's remaining default
            ' drawing continue.
            Dim barBrush As New Drawing2D.LinearGradientBrush(cellElem.RectInsideBorders, Color.FromArgb(255, 215, 80, 91), Color.FromArgb(255, 110, 193, 137), Drawing2D.LinearGradientMode.Horizontal)

            drawParams.Graphics.FillRectangle(barBrush, barR)
            backBrush.Dispose()
            barBrush.Dispose()
            Return False

            '*******************************
        ElseIf drawParams.DrawPhase = DrawPhase.BeforeDrawChildElements Then
            Dim apprData As New AppearanceData()
            Dim propF As AppearancePropFlags = AppearancePropFlags.FontData Or
                                               AppearancePropFlags.ForeColor

            ' resolve the cell's appearance...
            cell2.ResolveAppearance(apprData, propF)

            ' Only the resolved fore colour is used, while the text is measured and drawn in the
            ' grid's font.
            Dim cellFont As Font = cell2.Band.Layout.Grid.Font
            Dim textBrush As New SolidBrush(apprData.ForeColor)
            Dim s As String = If(cell2.Value Is Nothing, String.Empty, cell2.Value.ToString)

            'w is how long the text is on the screen in pixels
            Dim w As Integer = drawParams.Graphics.MeasureString(s, cellFont).Width

            'll will be X position for the text to start printing in the cell
            Dim ll As Integer = CInt(cellElem.RectInsideBorders.X + (cellElem.RectInsideBorders.Width / 2))
            ll = CInt(ll - (w / 2))

            Dim tt As Integer = cellElem.RectInsideBorders.Y

            drawParams.Graphics.DrawString(s, cellFont, textBrush, ll, tt)

            textBrush.Dispose()
            ' True skips the cell's child elements, so the default text is not drawn a second
            ' time.
            Return True
        End If

        Return False
    End Function

    Private Function GetPercent(percentValue As Int64, coreValue As Int64) As Integer
        Dim d As Double = 0
        ' A reference of zero or less yields 0, which avoids dividing by zero.
        If (coreValue > 0) Then d = ((percentValue * 100) / coreValue)
        Return Math.Round(d, 0)
    End Function

End Class
