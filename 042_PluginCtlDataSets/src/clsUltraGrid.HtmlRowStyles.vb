' Builds inline HTML `style="..."` attribute strings from an UltraGrid's layout settings. Two row
' functions cover ordinary and alternate rows, and one function covers a single column header.
' Each visual property is resolved by a cascade: the most specific appearance that actually sets a
' value wins. For rows that means band 0, then the layout-wide override, then the grid control's
' own BackColor or Font. For headers it means the column header, then the layout-wide header
' appearance, then, for colours only, the grid. Point sizes pass through PointsToPixel, which also
' receives the grid, and are written with a px suffix.
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Data.SqlClient
Imports BrariTro

Partial Public Class clsUltraGrid

#Region "local funcs"

    ''' <summary>
    ''' Produces the style for ordinary rows. Spacing and border come straight from the layout
    ''' override, while background, font-family and font-size each walk the band 0, layout, grid
    ''' cascade. For example, suppose band 0 has a row appearance whose BackColor is Color.Empty and
    ''' the layout override's BackColor is Color.Red. The first test fails and the second succeeds,
    ''' so "background-color: Red; " is emitted, because ToHtml gives the name for named colours and
    ''' "#RRGGBB" otherwise.
    ''' </summary>
    Private Shared Function GetRowStyle1(ByRef ug As UltraGrid) As String
        ' The attribute is opened with a double quote here and closed only at the end, so every
        ' value placed inside must avoid double quotes.
        Dim style As String = "style="""

        ' A CellSpacing of zero or less emits no padding declaration at all. A value of 3 becomes
        ' "padding: 3px; ".
        If ug.DisplayLayout.Override.CellSpacing > 0 Then
            style &= "padding: " & ug.DisplayLayout.Override.CellSpacing & "px; "
        End If

        ' The border colour is fixed to black and does not follow any grid border setting; no
        ' border width or style is written here.
        style &= "border-color: " & ColorTranslator.ToHtml(Color.Black) & "; "

        ' Row spacing before and after maps to top and bottom margins, and each is emitted only
        ' when positive.
        If ug.DisplayLayout.Override.RowSpacingBefore > 0 Then
            style &= "margin-top: " & ug.DisplayLayout.Override.RowSpacingBefore & "px; "
        End If

        If ug.DisplayLayout.Override.RowSpacingAfter > 0 Then
            style &= "margin-bottom: " & ug.DisplayLayout.Override.RowSpacingAfter & "px; "
        End If

        ' Only band 0 is consulted, so every band gets the top band's row colours. The Has check
        ' comes first so an unset row appearance is never read, and an Empty BackColor counts as
        ' unset and falls through to the next level.
        If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor = Color.Empty Then
            style &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor) & "; "
        Else
            If ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.BackColor = Color.Empty Then
                style &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
            Else
                ' This final fallback guarantees that a background-color declaration is always
                ' present in the row style.
                style &= "background-color: " & ColorTranslator.ToHtml(ug.BackColor) & "; "
            End If
        End If

        ' The font name is wrapped in single quotes because the surrounding attribute already uses
        ' double quotes, which keeps names containing spaces intact.
        If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name IsNot Nothing Then
            style &= "font-family: '" & ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name & "'; "
        Else
            If ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Name IsNot Nothing Then
                style &= "font-family: '" & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "'; "
            Else
                ' When neither override names a font, the grid control's own font family is used,
                ' so font-family is always emitted.
                style &= "font-family: '" & ug.Font.FontFamily.Name & "'; "
            End If
        End If

        ' A SizeInPoints of zero or less is treated as "not set" and falls through to the next
        ' level.
        If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints > 0 Then
            style &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints) & "px; "
        Else
            If ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
                style &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "px; "
            Else
                ' The grid's own font size is the last resort, so a font-size declaration is
                ' always produced.
                style &= "font-size: " & PointsToPixel(ug, ug.Font.SizeInPoints) & "px; "
            End If
        End If

        ' This closes the attribute value opened at the start of the string.
        style &= """"

        Return style
    End Function

    ''' <summary>
    ''' Mirrors the ordinary-row function but reads RowAlternateAppearance at both levels, and the
    ''' padding, border and margin parts are the same. When no alternate appearance sets a value, it
    ''' falls back to the grid's BackColor and Font, not to RowAppearance. So an alternate row can
    ''' differ from an ordinary row even when only RowAppearance was configured.
    ''' </summary>
    Private Shared Function GetRowStyle2(ByRef ug As UltraGrid) As String
        Dim style As String = "style="""

        If ug.DisplayLayout.Override.CellSpacing > 0 Then
            style &= "padding: " & ug.DisplayLayout.Override.CellSpacing & "px; "
        End If

        style &= "border-color: " & ColorTranslator.ToHtml(Color.Black) & "; "

        If ug.DisplayLayout.Override.RowSpacingBefore > 0 Then
            style &= "margin-top: " & ug.DisplayLayout.Override.RowSpacingBefore & "px; "
        End If

        If ug.DisplayLayout.Override.RowSpacingAfter > 0 Then
            style &= "margin-bottom: " & ug.DisplayLayout.Override.RowSpacingAfter & "px; "
        End If

        ' Band 0 alternate appearance takes precedence, and an Empty BackColor there defers to the
        ' layout-wide alternate appearance.
        If ug.DisplayLayout.Bands(0).Override.HasRowAlternateAppearance AndAlso Not ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.BackColor = Color.Empty Then
            style &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.BackColor) & "; "
        Else
            If ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso Not ug.DisplayLayout.Override.RowAlternateAppearance.BackColor = Color.Empty Then
                style &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAlternateAppearance.BackColor) & "; "
            Else
                style &= "background-color: " & ColorTranslator.ToHtml(ug.BackColor) & "; "
            End If
        End If

        ' Font-family resolution matches the ordinary-row version, including the single quotes
        ' around the name.
        If ug.DisplayLayout.Bands(0).Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.Name IsNot Nothing Then
            style &= "font-family: '" & ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.Name & "'; "
        Else
            If ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name IsNot Nothing Then
                style &= "font-family: '" & ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name & "'; "
            Else
                style &= "font-family: '" & ug.Font.FontFamily.Name & "'; "
            End If
        End If

        ' As with ordinary rows, a size of zero or less at a level counts as unset.
        If ug.DisplayLayout.Bands(0).Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.SizeInPoints > 0 Then
            style &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Bands(0).Override.RowAlternateAppearance.FontData.SizeInPoints) & "px; "
        Else
            If ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints > 0 Then
                style &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints) & "px; "
            Else
                style &= "font-size: " & PointsToPixel(ug, ug.Font.SizeInPoints) & "px; "
            End If
        End If

        style &= """"

        Return style
    End Function

    ''' <summary>
    ''' Builds the style for one column header. Background and text colour always end in a
    ''' declaration, because the grid's BackColor and ForeColor are the last fallback. Font family,
    ''' size, weight, style and decorations have no grid-level fallback and are simply omitted when
    ''' neither the column header nor the layout header appearance sets them.
    ''' </summary>
    Private Shared Function GetHeaderStyle(ByRef ug As UltraGrid, ByRef ugCol As UltraGridColumn) As String
        ' The $(width) and $(height) tokens are literal text; this function never computes or
        ' substitutes them, so the returned string still contains them.
        Dim style As String = "style=""width: $(width)px; height: $(height)px; "

        If ugCol.Header.HasAppearance AndAlso Not ugCol.Header.Appearance.BackColor = Color.Empty Then
            style &= "background-color: " & ColorTranslator.ToHtml(ugCol.Header.Appearance.BackColor) & "; "
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso Not ug.DisplayLayout.Override.HeaderAppearance.BackColor = Color.Empty Then
                style &= "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.HeaderAppearance.BackColor) & "; "
            Else
                style &= "background-color: " & ColorTranslator.ToHtml(ug.BackColor) & "; "
            End If
        End If

        ' Foreground colour follows the same three-level cascade as the background, ending at the
        ' grid's ForeColor.
        If ugCol.Header.HasAppearance AndAlso Not ugCol.Header.Appearance.ForeColor = Color.Empty Then
            style &= "color: " & ColorTranslator.ToHtml(ugCol.Header.Appearance.ForeColor) & "; "
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso Not ug.DisplayLayout.Override.HeaderAppearance.ForeColor = Color.Empty Then
                style &= "color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.HeaderAppearance.ForeColor) & "; "
            Else
                style &= "color: " & ColorTranslator.ToHtml(ug.ForeColor) & "; "
            End If
        End If

        'font-family
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso Not ugCol.Header.Appearance.FontData.Name Is Nothing Then
            style &= "font-family: " & ugCol.Header.Appearance.FontData.Name & "; "
        Else
            ' There is no further Else here, so a header with no font name at either level gets no
            ' font-family declaration.
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso Not ug.DisplayLayout.Override.HeaderAppearance.FontData.Name Is Nothing Then
                style &= "font-family: " & ug.DisplayLayout.Override.HeaderAppearance.FontData.Name & "; "
            End If
        End If

        'font-size
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.SizeInPoints > 0 Then
            style &= "font-size: " & PointsToPixel(ug, ugCol.Header.Appearance.FontData.SizeInPoints) & "px; "
        Else
            ' Without an explicit size at either level, no font-size is written, unlike the row
            ' styles, which always write one.
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints > 0 Then
                style &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints) & "px; "
            End If
        End If

        'font-weight
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Bold = DefaultableBoolean.True Then
            style &= "font-weight: bold; "
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True Then
                style &= "font-weight: bold; "
            End If
        End If

        'font-style
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Italic = DefaultableBoolean.True Then
            style &= "font-style: italic; "
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Italic = DefaultableBoolean.True Then
                style &= "font-style: italic; "
            End If
        End If

        'text-decoration: line-through
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Strikeout = DefaultableBoolean.True Then
            style &= "text-decoration: line-through; "
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Strikeout = DefaultableBoolean.True Then
                style &= "text-decoration: line-through; "
            End If
        End If

        'text-decoration: underline
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.HasFontData AndAlso ugCol.Header.Appearance.FontData.Underline = DefaultableBoolean.True Then
            style &= "text-decoration: underline; "
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.HasFontData AndAlso ug.DisplayLayout.Override.HeaderAppearance.FontData.Underline = DefaultableBoolean.True Then
                style &= "text-decoration: underline; "
            End If
        End If

        'horizontal text alignment
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.TextHAlign <> HAlign.Default Then
            If ugCol.Header.Appearance.TextHAlign = HAlign.Center Then
                style &= "text-align: center; "
            ElseIf ugCol.Header.Appearance.TextHAlign = HAlign.Right Then
                style &= "text-align: right; "
            Else
                style &= "text-align: left; "
            End If
        Else
            ' The layout-level header alignment uses the same mapping when the column leaves
            ' TextHAlign at Default.
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.TextHAlign <> HAlign.Default Then
                If ug.DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Center Then
                    style &= "text-align: center; "
                ElseIf ug.DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Right Then
                    style &= "text-align: right; "
                Else
                    style &= "text-align: left; "
                End If
            Else
                'default 
                style &= "text-align: center; "
            End If
        End If

        'vertical text alignment
        If ugCol.Header.HasAppearance AndAlso ugCol.Header.Appearance.TextVAlign <> VAlign.Default Then
            ' Middle and Top map directly, and any other non-default vertical alignment becomes
            ' bottom.
            If ugCol.Header.Appearance.TextVAlign = VAlign.Middle Then
                style &= "vertical-align: middle; "
            ElseIf ugCol.Header.Appearance.TextVAlign = VAlign.Top Then
                style &= "vertical-align: top; "
            Else
                style &= "vertical-align: bottom; "
            End If
        Else
            If ug.DisplayLayout.Override.HasHeaderAppearance AndAlso ug.DisplayLayout.Override.HeaderAppearance.TextVAlign <> VAlign.Default Then
                If ug.DisplayLayout.Override.HeaderAppearance.TextVAlign = VAlign.Middle Then
                    style &= "vertical-align: middle; "
                ElseIf ug.DisplayLayout.Override.HeaderAppearance.TextVAlign = VAlign.Top Then
                    style &= "vertical-align: top; "
                Else
                    style &= "vertical-align: bottom; "
                End If
            Else
                'default 
                style &= "vertical-align: middle; "
            End If
        End If

        ' This closes the attribute, leaving the width and height placeholders inside the returned
        ' string.
        style &= """"

        Return style
    End Function

#End Region 'local funcs

End Class
