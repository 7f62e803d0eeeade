' Turns grid filter operators into comparison text and saves an UltraGrid's current layout under a
' chosen layout name. DefaultLayoutSave loads the layout definition for fileName into a DsUg and
' lets the user confirm or pick a name through dlgUg. It records that name in the oStL settings,
' removes any stored Grid, Band and Column rows for the name, and writes fresh rows read from the
' live grid before calling DataSave. The three tables share a Key column, which ties each band and
' column row to its grid row. PointsToPixel and Odd are standalone helpers outside that save path.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports GalsaRen
Imports MelneNor.CtlPgFlags
Imports EvteVik
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars
Imports Microsoft.VisualBasic.Conversion


Partial Public Class UGrid

    ''' <summary>
    ''' Metodo che Restituisce la stringa corrispondete al tipo di filtro selezionato dall'utente
    ''' </summary>
    ''' <param name="ugFc"></param>
    ''' <returns></returns>
    Public Shared Function GetFilterConditionStr(ByRef ugFc As FilterCondition) As String
        'https : //msdn.microsoft.com/en-us/library/windows/desktop/bb808062(v=office.12).aspx
        If ugFc.ComparisionOperator = FilterComparisionOperator.Contains Then
            ' Each branch returns a String.Format template where {0} takes the field and {1} the
            ' compared value. The template carries no wildcards or quotes, so Contains,
            ' StartsWith, EndsWith, Match and Like all yield the same LIKE text. They differ only
            ' in the value the caller places in {1}.
            Return "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Custom Then
            Return "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotContain Then
            ' Negative text operators wrap the same LIKE in NOT(...), so DoesNotContain on field F
            ' with pattern P gives NOT(F LIKE P) once formatted.
            Return "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotEndWith Then
            Return "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotMatch Then
            Return "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotStartWith Then
            Return "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.EndsWith Then
            Return "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Equals Then
            ' Relational operators map one to one onto their symbols, so GreaterThanOrEqualTo on
            ' field F with value 5 formats as F >= 5.
            Return "{0} = {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.GreaterThan Then
            Return "{0} > {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.GreaterThanOrEqualTo Then
            Return "{0} >= {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.LessThan Then
            Return "{0} < {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.LessThanOrEqualTo Then
            Return "{0} <= {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Like Then
            Return "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Match Then
            Return "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.NotEquals Then
            Return "{0} <> {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.NotLike Then
            Return "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.StartsWith Then
            Return "{0} LIKE {1}"
        Else
            ' Any operator not matched above falls back to a plain LIKE template rather than
            ' raising an error.
            Return "{0} LIKE {1}"
        End If
    End Function

    ''' <summary>
    ''' Metodo che Converte un'altezza in pixel con il font di default
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="points"></param>
    ''' <returns></returns>
    Private Shared Function PointsToPixel(ByRef grid As UltraGrid, points As Single) As Integer
        ' The Graphics created from the grid supplies the display's horizontal DPI. It is disposed
        ' before returning, so each call releases what it acquired.
        Dim g As Drawing.Graphics = grid.CreateGraphics

        ' One point is 1/72 inch, so pixels = points × DPI / 72. For example, 12 points at 96 DPI
        ' gives 12 × 96 / 72 = 16. CInt rounds a fractional result to the nearest integer, with
        ' exact halves going to the even neighbour.
        Dim intR As Integer = CInt(points * g.DpiX / 72)
        g.Dispose()
        Return intR
    End Function

    ''' <summary>
    ''' Metodo che Restituisce se il numero è pari
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    Private Shared Function Odd(x As Long) As Boolean
        ' Returns True when x divides evenly by 2, so Odd(4) is True and Odd(3) is False. A
        ' negative odd value leaves a remainder of -1 and also returns False.
        If x Mod 2 = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Saves the grid's current appearance, band and column layout into the definition file under a
    ''' name chosen in dlgUg. Only bands listed in lstBand are saved. The chosen name is also stored
    ''' in oStL as the default layout for this form, file and grid key.
    ''' </summary>
    Public Shared Sub DefaultLayoutSave(fileName As String, ByRef oStU As MelneNorSettings.MelneNorSettings, bLayoutSave As Boolean, ByRef oStL As MelneNorSettings.MelneNorSettings, ByRef ug As UltraGrid, ugKey As String, lstBand As List(Of String))
        ' Any exception from loading, the dialog or saving is caught here and shown to the user,
        ' so the caller never receives it.
        Try
            ' Si apre il file di definizione
            Dim dsUg As New DsUg
            ' The layout file text is handed to DsUg as XML. DataLoad then fills the Grid, Band
            ' and Column tables that the rest of the method edits.
            Dim strLayout As String = EvteVik.EvteVik.GetFileUg(fileName)
            dsUg.XmlFile = strLayout
            dsUg.DataLoad()

            ' The form name is part of the setting key, so two forms that use the same file and
            ' grid key keep separate default layout names.
            Dim className As String = ug.FindForm.Name
            If className Is Nothing Then className = ""

            'Se non cè il valore ugKeyDefault prende il valore di defualt ugKey 
            Dim ugKeyDefault As String = CStr(oStL(String.Format("DefaultLayout_{0}_{1}_{2}", className, fileName, ugKey), ugKey))
            ' Se è stimpostato il valore di ugKeyDefault cerca se il valore è presente nel db
            If dsUg.Tables("Grid").Rows.Find(ugKeyDefault) Is Nothing Then
                ' Rows.Find searches by the Grid table's primary key. A stored name whose layout
                ' row no longer exists therefore falls back to ugKey as the dialog's preselected
                ' choice.
                ugKeyDefault = ugKey
            End If


            ' InvokeR della form con parametri
            Dim d As New dlgUg

            ' All dialog properties, including the loaded dataset and the preselected name, are
            ' set before ShowDialog so the dialog has them when it opens.
            d.StU = oStU
            d.LayoutSave = bLayoutSave
            ' Sequenza di caricamento
            d.objDs = dsUg
            d.UgKeyDefault = ugKeyDefault
            d.UgSaveAs = True
            ' OK returns the name chosen in the dialog. Cancel or any other result empties the
            ' name, and the empty name then ends the method before the settings or the dataset are
            ' touched.
            If d.ShowDialog = DialogResult.OK Then
                ugKeyDefault = d.UgKey
            Else
                ugKeyDefault = ""
            End If
            d.Dispose()
            d = Nothing

            If ugKeyDefault.Length = 0 Then Exit Sub

            ' The setting is always written. Picking ugKey itself stores ugKey, replacing any
            ' earlier stored name. This assignment runs before
            ' DataSave, so a later failure does not undo it.
            oStL(String.Format("DefaultLayout_{0}_{1}_{2}", className, fileName, ugKey), Nothing) = ugKeyDefault

            ' The three tables hold one Grid row per layout name, one Band row per saved band, and
            ' one Column row per saved column. Every row carries the layout name in Key.
            Dim tblGrid As DataTable = dsUg.Tables("Grid")
            Dim tblBand As DataTable = dsUg.Tables("Band")
            Dim tblColumn As DataTable = dsUg.Tables("Column")

            'Cerco se il layout è già presente nella tabella
            Dim rowGrid As DataRow = tblGrid.Rows.Find(ugKeyDefault)

            ' AcceptChanges removes the row marked Deleted for good, so the row added below
            ' replaces the old layout instead of sitting next to it. The Grid row and the
            ' existing Band and Column rows for the same key are all removed here.
            For i As Integer = tblColumn.Rows.Count - 1 To 0 Step -1
                ' The loop runs from the end because Delete on a row still in Added state removes
                ' it from the collection at once, which would shift the indexes of rows not yet
                ' visited. Rows already marked Deleted are skipped, since reading their Key would
                ' throw.
                If tblColumn.Rows(i).RowState <> DataRowState.Deleted AndAlso Object.Equals(tblColumn.Rows(i)("Key"), ugKeyDefault) Then tblColumn.Rows(i).Delete()
            Next
            For i As Integer = tblBand.Rows.Count - 1 To 0 Step -1
                If tblBand.Rows(i).RowState <> DataRowState.Deleted AndAlso Object.Equals(tblBand.Rows(i)("Key"), ugKeyDefault) Then tblBand.Rows(i).Delete()
            Next
            ' rowGrid was looked up before any deletion, so it is the previous Grid row for this
            ' name, or Nothing on a first save.
            If Not rowGrid Is Nothing Then rowGrid.Delete()
            ' After this call no row for the chosen key remains, so adding the new Grid row below
            ' cannot clash with the primary key.
            dsUg.AcceptChanges()

            Dim row As DataRow = tblGrid.NewRow
            row("Key") = ugKeyDefault

            ' Spacing values are copied as the grid reports them, with no conversion.
            row("CellSpacing") = ug.DisplayLayout.Override.CellSpacing
            row("RowSpacingAfter") = ug.DisplayLayout.Override.RowSpacingAfter
            row("RowSpacingBefore") = ug.DisplayLayout.Override.RowSpacingBefore

            'Gestione Default Grid Appearance
            row("HasAppearance") = ug.DisplayLayout.HasAppearance
            ' The Has flag is always stored, but the detailed fields are written only when it is
            ' True and stay unset otherwise. Colours are kept as ARGB integers via ToArgb so each
            ' colour fits one integer column, and alignments are stored as their enum values.
            If ug.DisplayLayout.HasAppearance Then
                row("Appearance_BackColor") = ug.DisplayLayout.Appearance.BackColor.ToArgb
                row("Appearance_DataFont_Bold") = ug.DisplayLayout.Appearance.FontData.Bold
                row("Appearance_DataFont_Italic") = ug.DisplayLayout.Appearance.FontData.Italic
                row("Appearance_DataFont_Name") = ug.DisplayLayout.Appearance.FontData.Name
                row("Appearance_DataFont_SizeInPoints") = ug.DisplayLayout.Appearance.FontData.SizeInPoints
                row("Appearance_DataFont_Strikeout") = ug.DisplayLayout.Appearance.FontData.Strikeout
                row("Appearance_DataFont_Underline") = ug.DisplayLayout.Appearance.FontData.Underline
                row("Appearance_ForeColor") = ug.DisplayLayout.Appearance.ForeColor.ToArgb
                row("Appearance_TextHAlign") = ug.DisplayLayout.Appearance.TextHAlign
                row("Appearance_TextVAlign") = ug.DisplayLayout.Appearance.TextVAlign
            End If


            'Gestione Default Grid Header Appearance
            row("HasHeaderAppearance") = ug.DisplayLayout.Override.HasHeaderAppearance
            ' Header, alternate row, row and row selector appearances come from the layout
            ' Override. They follow the same Has-flag pattern as the grid appearance above, each
            ' under its own column prefix.
            If ug.DisplayLayout.Override.HasHeaderAppearance Then
                row("HeaderAppearance_BackColor") = ug.DisplayLayout.Override.HeaderAppearance.BackColor.ToArgb
                row("HeaderAppearance_DataFont_Bold") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Bold
                row("HeaderAppearance_DataFont_Italic") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Italic
                row("HeaderAppearance_DataFont_Name") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Name
                row("HeaderAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints
                row("HeaderAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Strikeout
                row("HeaderAppearance_DataFont_Underline") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Underline
                row("HeaderAppearance_ForeColor") = ug.DisplayLayout.Override.HeaderAppearance.ForeColor.ToArgb
                row("HeaderAppearance_TextHAlign") = ug.DisplayLayout.Override.HeaderAppearance.TextHAlign
                row("HeaderAppearance_TextVAlign") = ug.DisplayLayout.Override.HeaderAppearance.TextVAlign
            End If

            'Gestione Default Grid Row Alternate Appearance
            row("HasRowAlternateAppearance") = ug.DisplayLayout.Override.HasRowAlternateAppearance
            If ug.DisplayLayout.Override.HasRowAlternateAppearance Then
                row("RowAlternateAppearance_BackColor") = ug.DisplayLayout.Override.RowAlternateAppearance.BackColor.ToArgb
                row("RowAlternateAppearance_DataFont_Bold") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Bold
                row("RowAlternateAppearance_DataFont_Italic") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Italic
                row("RowAlternateAppearance_DataFont_Name") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name
                row("RowAlternateAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints
                row("RowAlternateAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Strikeout
                row("RowAlternateAppearance_DataFont_Underline") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Underline
                row("RowAlternateAppearance_ForeColor") = ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor.ToArgb
                row("RowAlternateAppearance_TextHAlign") = ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign
                row("RowAlternateAppearance_TextVAlign") = ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign
            End If


            'Gestione Default Grid Row Appearance
            row("HasRowAppearance") = ug.DisplayLayout.Override.HasRowAppearance
            If ug.DisplayLayout.Override.HasRowAppearance Then
                row("RowAppearance_BackColor") = ug.DisplayLayout.Override.RowAppearance.BackColor.ToArgb
                row("RowAppearance_DataFont_Bold") = ug.DisplayLayout.Override.RowAppearance.FontData.Bold
                row("RowAppearance_DataFont_Italic") = ug.DisplayLayout.Override.RowAppearance.FontData.Italic
                row("RowAppearance_DataFont_Name") = ug.DisplayLayout.Override.RowAppearance.FontData.Name
                row("RowAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints
                row("RowAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout
                row("RowAppearance_DataFont_Underline") = ug.DisplayLayout.Override.RowAppearance.FontData.Underline
                row("RowAppearance_ForeColor") = ug.DisplayLayout.Override.RowAppearance.ForeColor.ToArgb
                row("RowAppearance_TextHAlign") = ug.DisplayLayout.Override.RowAppearance.TextHAlign
                row("RowAppearance_TextVAlign") = ug.DisplayLayout.Override.RowAppearance.TextVAlign
            End If

            'Gestione Default Grid Row Selector Appearance
            row("HasRowSelectorAppearance") = ug.DisplayLayout.Override.HasRowSelectorAppearance
            If ug.DisplayLayout.Override.HasRowSelectorAppearance Then
                row("RowSelectorAppearance_BackColor") = ug.DisplayLayout.Override.RowSelectorAppearance.BackColor.ToArgb
                row("RowSelectorAppearance_DataFont_Bold") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Bold
                row("RowSelectorAppearance_DataFont_Italic") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Italic
                row("RowSelectorAppearance_DataFont_Name") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Name
                row("RowSelectorAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.SizeInPoints
                row("RowSelectorAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Strikeout
                row("RowSelectorAppearance_DataFont_Underline") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Underline
                row("RowSelectorAppearance_ForeColor") = ug.DisplayLayout.Override.RowSelectorAppearance.ForeColor.ToArgb
                row("RowSelectorAppearance_TextHAlign") = ug.DisplayLayout.Override.RowSelectorAppearance.TextHAlign
                row("RowSelectorAppearance_TextVAlign") = ug.DisplayLayout.Override.RowSelectorAppearance.TextVAlign
            End If

            ' The Grid row is added and accepted before any band row, so the layout name already
            ' exists in Grid while the Band and Column rows sharing that Key are written.
            tblGrid.Rows.Add(row)
            tblGrid.AcceptChanges()


            ' Only bands whose key is in lstBand get rows. Any other band keeps no stored layout
            ' under this name, because its earlier rows were deleted above.
            For Each b As Infragistics.Win.UltraWinGrid.UltraGridBand In ug.DisplayLayout.Bands
                'Gestione caricamento da default delle sole Band attive

                If lstBand.Contains(b.Key) Then
                    ' Bande
                    Dim rowBand As DataRow = tblBand.NewRow
                    rowBand("Key") = ugKeyDefault
                    rowBand("Band") = b.Key
                    ' Hidden is always stored as False for a saved band, whatever the band's
                    ' current state.
                    rowBand("Hidden") = False
                    rowBand("RowLayoutStyle") = b.RowLayoutStyle
                    rowBand("RowLayoutLabelPosition") = b.RowLayoutLabelPosition
                    rowBand("RowLayoutLabelStyle") = b.RowLayoutLabelStyle
                    tblBand.Rows.Add(rowBand)
                    tblBand.AcceptChanges()

                    ' Each column in a saved band gets one row, keyed by layout name, band key and
                    ' column key. The row holds visibility, visible header position and width.
                    For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In b.Columns
                        Dim rowColumn As DataRow = tblColumn.NewRow
                        rowColumn("Key") = ugKeyDefault
                        rowColumn("Band") = b.Key
                        rowColumn("Name") = c.Key
                        rowColumn("Hidden") = c.Hidden
                        rowColumn("VisiblePosition") = c.Header.VisiblePosition
                        rowColumn("Width") = c.Width

                        ' Origin, spans, label settings and actual cell and label sizes are
                        ' captured only for bands in ColumnLayout style. For other styles these
                        ' fields stay unset.
                        If b.RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                            rowColumn("LabelPosition") = c.RowLayoutColumnInfo.LabelPosition
                            rowColumn("LabelSpan") = c.RowLayoutColumnInfo.LabelSpan
                            rowColumn("OriginX") = c.RowLayoutColumnInfo.OriginX
                            rowColumn("OriginY") = c.RowLayoutColumnInfo.OriginY
                            rowColumn("SpanX") = c.RowLayoutColumnInfo.SpanX
                            rowColumn("SpanY") = c.RowLayoutColumnInfo.SpanY
                            rowColumn("ActualCellSizeHeight") = c.RowLayoutColumnInfo.ActualCellSize.Height
                            rowColumn("ActualCellSizeWidth") = c.RowLayoutColumnInfo.ActualCellSize.Width
                            rowColumn("ActualLabelSizeHeight") = c.RowLayoutColumnInfo.ActualLabelSize.Height
                            rowColumn("ActualLabelSizeWidth") = c.RowLayoutColumnInfo.ActualLabelSize.Width
                        End If

                        ' Cell appearance follows the same Has-flag pattern as the grid-level
                        ' blocks. Colours are again stored via ToArgb.
                        rowColumn("HasCellAppearance") = c.HasCellAppearance
                        If c.HasCellAppearance Then
                            rowColumn("CellAppearance_BackColor") = c.CellAppearance.BackColor.ToArgb
                            rowColumn("CellAppearance_DataFont_Bold") = c.CellAppearance.FontData.Bold
                            rowColumn("CellAppearance_DataFont_Italic") = c.CellAppearance.FontData.Italic
                            rowColumn("CellAppearance_DataFont_Name") = c.CellAppearance.FontData.Name
                            rowColumn("CellAppearance_DataFont_SizeInPoints") = c.CellAppearance.FontData.SizeInPoints
                            rowColumn("CellAppearance_DataFont_Strikeout") = c.CellAppearance.FontData.Strikeout
                            rowColumn("CellAppearance_DataFont_Underline") = c.CellAppearance.FontData.Underline
                            rowColumn("CellAppearance_ForeColor") = c.CellAppearance.ForeColor.ToArgb
                            rowColumn("CellAppearance_TextHAlign") = c.CellAppearance.TextHAlign
                            rowColumn("CellAppearance_TextVAlign") = c.CellAppearance.TextVAlign
                        End If

                        ' This is the column's own header appearance, kept in the Column row. It
                        ' is separate from the grid-wide header appearance stored in the Grid row.
                        rowColumn("HasHeaderAppearance") = c.Header.HasAppearance
                        If c.Header.HasAppearance Then
                            rowColumn("HeaderAppearance_BackColor") = c.Header.Appearance.BackColor.ToArgb
                            rowColumn("HeaderAppearance_DataFont_Bold") = c.Header.Appearance.FontData.Bold
                            rowColumn("HeaderAppearance_DataFont_Italic") = c.Header.Appearance.FontData.Italic
                            rowColumn("HeaderAppearance_DataFont_Name") = c.Header.Appearance.FontData.Name
                            rowColumn("HeaderAppearance_DataFont_SizeInPoints") = c.Header.Appearance.FontData.SizeInPoints
                            rowColumn("HeaderAppearance_DataFont_Strikeout") = c.Header.Appearance.FontData.Strikeout
                            rowColumn("HeaderAppearance_DataFont_Underline") = c.Header.Appearance.FontData.Underline
                            rowColumn("HeaderAppearance_ForeColor") = c.Header.Appearance.ForeColor.ToArgb
                            rowColumn("HeaderAppearance_TextHAlign") = c.Header.Appearance.TextHAlign
                            rowColumn("HeaderAppearance_TextVAlign") = c.Header.Appearance.TextVAlign
                        End If
                        ' Each row is accepted as soon as it is added, so the tables never hold
                        ' pending Added rows between iterations.
                        tblColumn.Rows.Add(rowColumn)
                        tblColumn.AcceptChanges()
                    Next
                End If
            Next
            ' A final AcceptChanges leaves every row Unchanged before DataSave writes the dataset
            ' back. If DataSave throws, the settings entry written earlier still names this
            ' layout.
            dsUg.AcceptChanges()
            dsUg.DataSave()
        Catch ex As Exception
            ' The full exception text, including its stack trace, is shown in a critical message
            ' box and the method then returns normally.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
