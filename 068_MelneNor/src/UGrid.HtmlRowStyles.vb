' Builds inline CSS style attributes for exporting an Infragistics UltraGrid to HTML: one for
' ordinary rows, one for alternate rows and one for column header cells. Each function starts from
' an open style=" prefix, appends declarations and closes the quote. Each value comes from the
' most specific appearance that sets it: band 0 or the column header first, then the layout-wide
' override, then the grid control's own colors and font. Point sizes are passed with the grid to
' UGrid.PointsToPixel and written with a px unit. The functions are shared, keep no state between
' calls and never assign to the grid they receive.
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms
Imports Microsoft.Win32

Imports System.IO.IsolatedStorage

Imports System.Drawing.Printing
Imports System.Drawing
Imports Infragistics.Win
Imports System.Drawing.Imaging
Imports VB = Microsoft.VisualBasic

Partial Public Class UGrid

#Region "Html"
    ''' <summary>
    ''' Returns a complete style="..." attribute for ordinary rows. For example, with CellSpacing 2,
    ''' no row spacing and no row appearance set, the result starts style="padding: 2px;
    ''' border-color: Black; and ends with the grid's own back color, font family and font size. The
    ''' grid font is always present, so the result always holds background-color, font-family and
    ''' font-size.
    ''' </summary>
    Private Shared Function GetRowStyle1(ByRef ug As UltraGrid) As String
        Dim sRes As String = "style=""" ' default

        ' Only a positive CellSpacing becomes padding. Zero or a negative value leaves padding
        ' out, so the browser default applies.
        If ug.DisplayLayout.Override.CellSpacing > 0 Then
            sRes &= "padding: " & CType(ug.DisplayLayout.Override.CellSpacing, String) & "px; "
        End If
        ' The border color is always black, whatever borders the grid has.
        sRes &= "border-color: " & ColorTranslator.ToHtml(Color.Black) & "; "

        ' Row spacing before and after maps to top and bottom margins, and each is emitted only
        ' when it is above zero.
        If ug.DisplayLayout.Override.RowSpacingBefore > 0 Then
            sRes &= "margin-top: " & CType(ug.DisplayLayout.Override.RowSpacingBefore, String) & "px; "
        End If

        If ug.DisplayLayout.Override.RowSpacingAfter > 0 Then
            sRes &= "margin-bottom: " & CType(ug.DisplayLayout.Override.RowSpacingAfter, String) & "px; "
        End If

        ' Band 0 is checked first and then the layout override, so a band-level color wins.
        ' Color.Empty counts as unset and falls through to the next level. Only band 0 is read, so
        ' rows of every band get this style. Has... is tested before each appearance so one that
        ' was never assigned is not consulted.
        If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor <> Color.Empty Then
            sRes &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor) & "; "
        ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.BackColor <> Color.Empty Then
            sRes &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
        Else
            sRes &= "background-color: " & ColorTranslator.ToHtml(ug.BackColor) & "; "
        End If

        ' The family name is wrapped in single quotes so names with spaces stay one CSS value
        ' inside the double-quoted attribute. A Nothing name falls through to the next level.
        If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name IsNot Nothing Then
            sRes &= "font-family: '" & ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name & "'; "
        ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Name IsNot Nothing Then
            sRes &= "font-family: '" & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "'; "
        Else
            sRes &= "font-family: '" & ug.Font.FontFamily.Name & "'; "
        End If

        ' A size of zero or less counts as unset. The final fallback uses the grid control's font
        ' size.
        If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints > 0 Then
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints) & "px; "
        ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "px; "
        Else
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.Font.SizeInPoints) & "px; "
        End If
        ' Closes the attribute. The last declaration keeps its trailing "; ", which CSS accepts.
        sRes &= """"

        Return sRes
    End Function

    ''' <summary>
    ''' Same as GetRowStyle1, but it reads RowAlternateAppearance at both levels. The fallbacks are
    ''' the same, so when no alternate appearance is set the two functions return identical strings.
    ''' Alternate rows then look no different from ordinary rows.
    ''' </summary>
    Private Shared Function GetRowStyle2(ByRef ug As UltraGrid) As String
        Dim sRes As String = "style=""" ' default
        If ug.DisplayLayout.Override.CellSpacing > 0 Then
            sRes &= "padding: " & CType(ug.DisplayLayout.Override.CellSpacing, String) & "px; "
        End If
        sRes &= "border-color: " & ColorTranslator.ToHtml(Color.Black) & "; "

        If ug.DisplayLayout.Override.RowSpacingBefore > 0 Then
            sRes &= "margin-top: " + CType(ug.DisplayLayout.Override.RowSpacingBefore, String) & "px; "
        End If

        If ug.DisplayLayout.Override.RowSpacingAfter > 0 Then
            sRes &= "margin-bottom: " + CType(ug.DisplayLayout.Override.RowSpacingAfter, String) & "px; "
        End If

        ' If only the ordinary row appearance has a color, it is not used here. Alternate rows
        ' drop straight to the grid back color.
        If ug.DisplayLayout.Bands(0).Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.BackColor <> Color.Empty Then
            sRes &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.BackColor) & "; "
        ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.BackColor <> Color.Empty Then
            sRes &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAlternateAppearance.BackColor) & "; "
        Else
            sRes &= "background-color: " & ColorTranslator.ToHtml(ug.BackColor) & "; "
        End If

        If ug.DisplayLayout.Bands(0).Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.Name IsNot Nothing Then
            sRes &= "font-family: '" & ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.Name & "'; "
        ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name IsNot Nothing Then
            sRes &= "font-family: '" & ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name & "'; "
        Else
            sRes &= "font-family: '" & ug.Font.FontFamily.Name & "'; "
        End If

        ' The size cascade here reads RowAlternateAppearance at both levels, as the other values
        ' in this function do.
        If ug.DisplayLayout.Bands(0).Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.SizeInPoints > 0 Then
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.SizeInPoints) & "px; "
        ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints > 0 Then
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints) & "px; "
        Else
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.Font.SizeInPoints) & "px; "
        End If
        sRes &= """"

        Return sRes
    End Function

    ''' <summary>
    ''' The attribute starts with literal $(width) and $(height) tokens, which nothing here
    ''' substitutes. Colors fall back to the grid control. Font family, size, weight, style and
    ''' decoration have no grid-level fallback, so each is left out when neither the column header
    ''' nor the layout override sets it. Unlike the row styles, the family name is not quoted.
    ''' </summary>
    Private Shared Function GetHeaderStyle(ByRef ug As UltraGrid, ByRef ugCol As UltraGridColumn) As String
        Dim sRes As String = "style=""width: $(width)px; height: $(height)px; " ' default

        ' The column's own header appearance wins over the layout-wide header appearance.
        ' Color.Empty at both levels falls back to the grid's BackColor.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.BackColor <> Color.Empty Then
            sRes &= "background-color: " + ColorTranslator.ToHtml(ugCol.Header.Appearance.BackColor) + "; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.BackColor <> Color.Empty Then
            sRes &= "background-color: " + ColorTranslator.ToHtml(ug.DisplayLayout.Override.HeaderAppearance.BackColor) + "; "
        Else
            sRes &= "background-color: " + ColorTranslator.ToHtml(ug.BackColor) + "; "
        End If

        ' Text color follows the same cascade, ending at the grid's ForeColor.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.ForeColor <> Color.Empty Then
            sRes &= "color: " + ColorTranslator.ToHtml(ugCol.Header.Appearance.ForeColor) + "; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.ForeColor <> Color.Empty Then
            sRes &= "color: " + ColorTranslator.ToHtml(ug.DisplayLayout.Override.HeaderAppearance.ForeColor) + "; "
        Else
            sRes &= "color: " + ColorTranslator.ToHtml(ug.ForeColor) + "; "
        End If

        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Name IsNot Nothing Then
            sRes &= "font-family: " + ugCol.Header.Appearance.FontData.Name + "; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Name IsNot Nothing Then
            sRes &= "font-family: " + ug.DisplayLayout.Override.HeaderAppearance.FontData.Name + "; "
        End If

        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.SizeInPoints > 0 Then
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ugCol.Header.Appearance.FontData.SizeInPoints) & "px; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints > 0 Then
            sRes &= "font-size: " & UGrid.PointsToPixel(ug, ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints) & "px; "
        End If

        ' Bold is written only for DefaultableBoolean.True. For example, a column header with Bold
        ' False still gets bold when the override has Bold True, because False fails the first
        ' test and the ElseIf is then checked.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Bold = DefaultableBoolean.True Then
            sRes &= "font-weight: bold; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True Then
            sRes &= "font-weight: bold; "
        End If

        ' Italic follows the same rule: only True writes it, at either level.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Italic = DefaultableBoolean.True Then
            sRes &= "font-style: italic; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Italic = DefaultableBoolean.True Then
            sRes &= "font-style: italic; "
        End If

        ' Strike-through and underline both write text-decoration. When both are set, the two
        ' declarations are joined into one, so CSS applies both.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Strikeout = DefaultableBoolean.True Then
            sRes &= "text-decoration: line-through; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Strikeout = DefaultableBoolean.True Then
            sRes &= "text-decoration: line-through; "
        End If

        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Underline = DefaultableBoolean.True Then
            sRes &= "text-decoration: underline; "
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Underline = DefaultableBoolean.True Then
            sRes &= "text-decoration: underline; "
        End If
        ' The exact text match works only because the strikeout block is appended directly before
        ' the underline block. Putting any declaration between them would leave two
        ' text-decoration declarations, and the later one would win.
        sRes = sRes.Replace("text-decoration: line-through; text-decoration: underline; ", "text-decoration: line-through underline; ")

        ' Center and Right map directly. Left and every other non-default value become left.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.TextHAlign <> HAlign.Default Then
            If ugCol.Header.Appearance.TextHAlign = HAlign.Center Then
                sRes &= "text-align: center; "
            ElseIf ugCol.Header.Appearance.TextHAlign = HAlign.Right Then
                sRes &= "text-align: right; "
            Else
                sRes &= "text-align: left; "
            End If
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.TextHAlign <> HAlign.Default Then
            If ug.DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Center Then
                sRes &= "text-align: center; "
            ElseIf ug.DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Right Then
                sRes &= "text-align: right; "
            Else
                sRes &= "text-align: left; "
            End If
        Else
            ' With no alignment set at either level, headers are centered.
            sRes &= "text-align: center; "
        End If

        ' Middle and Top map directly. Bottom and every other non-default value become bottom.
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.TextVAlign <> VAlign.Default Then
            If ugCol.Header.Appearance.TextVAlign = VAlign.Middle Then
                sRes &= "vertical-align: middle; "
            ElseIf ugCol.Header.Appearance.TextVAlign = VAlign.Top Then
                sRes &= "vertical-align: top; "
            Else
                sRes &= "vertical-align: bottom; "
            End If
        ElseIf ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.TextVAlign <> VAlign.Default Then
            If ug.DisplayLayout.Override.HeaderAppearance.TextVAlign = VAlign.Middle Then
                sRes &= "vertical-align: middle; "
            ElseIf ug.DisplayLayout.Override.HeaderAppearance.TextVAlign = VAlign.Top Then
                sRes &= "vertical-align: top; "
            Else
                sRes &= "vertical-align: bottom; "
            End If
        Else
            ' With no vertical alignment set, the header text sits in the middle.
            sRes &= "vertical-align: middle; "
        End If
        ' Closes the attribute, as the row styles do.
        sRes &= """"

        Return sRes
    End Function
#End Region

End Class
