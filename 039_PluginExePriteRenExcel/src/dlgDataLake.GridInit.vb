' Sets up the dialog's file grid and ties it to a tree of files. The grid is bound to the DataView
' _Dv. It either loads a saved XML layout or builds a default layout with code-to-text value lists
' and named colour appearances. Two helpers support ID matching: one builds a case-insensitive set
' of IDs from three tables of a dataset, and the other pulls an ID out of a file name using a
' chain of fallback rules. Checking a tree node enables the OK button, and activating a node
' filters _Dv down to the rows of that node's file. _Dv must be assigned before UltraGrid1Init
' runs, because both layout branches bind it.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinTree
Imports MelneNor
Imports PluginCtlPriteRenNumbers

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any check change, on or off, enables OK. The button is never disabled again here, and
    ''' exceptions are ignored.
    ''' </summary>
    Private Sub UltraTree1_AfterCheck(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTree.NodeEventArgs) Handles UltraTree1.AfterCheck
        Try
            OK_Button.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the grid was configured. On any exception it shows the full exception text
    ''' in a critical message box and returns False, so callers can stop showing the dialog.
    ''' </summary>
    Private Function UltraGrid1Init() As Boolean
        Dim strFileName As String

        ' Layout laden, falls es das Filelayout gibt
        Try
            ' The layout file sits in the per-user documents directory and is named
            ' "<assembly>_<form Name>_UltraGrid1.xml", so each form and grid pair keeps its own
            ' saved layout.
            strFileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, UltraGrid1.Name))
            If IO.File.Exists(strFileName) = True Then
                With UltraGrid1
                    .Text = ""
                    ' The data source is bound before the layout is loaded, so the loaded layout
                    ' has the bound view's columns to apply to.
                    .DataSource = _Dv
                    .DisplayLayout.LoadFromXml(strFileName)

                    ' The stored value is read under the key "<form Name>.UltraGrid1.RowHeight"
                    ' with a default of 0. Only a positive value is applied, and it sets the
                    ' filter row's height, not the height of data rows.
                    Dim iRowHeight As Integer = CInt(StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0))
                    If iRowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = iRowHeight
                    End If

                    ' Edits are committed when the active row changes or the grid loses focus. If
                    ' a row update is cancelled, the entered data and the active row are kept.
                    .UpdateMode = UpdateMode.OnRowChangeOrLostFocus
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                    ' These overrides are set after LoadFromXml, so whatever the saved layout
                    ' contains, the grid stays read-only with no adding or deleting, while
                    ' multi-cell operations are still allowed.
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False


                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StACam)
                    UGrid.UseFixedHeaders(UltraGrid1)
                End With
            Else
                ' Without a saved layout, the full default layout is built here. It needs the
                ' columns Status, UniqueIDStatus and Checked in band 0, otherwise the column
                ' lookups below throw and the method returns False.
                With UltraGrid1
                    .Text = ""

                    ' One band, with its columns laid out vertically.
                    .DisplayLayout.ViewStyle = UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False

                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement

                    .DisplayLayout.Override.SelectTypeCol = UltraWinGrid.SelectType.SingleAutoDrag

                    ' Spalten verschiebbar und in der Groesse veraenderbar
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll

                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti

                    ' Die ueberschriftszeile ist etwas abgesetzt
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard

                    ' Row filtering starts switched off. The filter-row settings below only take
                    ' effect once filtering is enabled: the operator sits with the operand, the
                    ' default operator is Contains, and the filter is re-evaluated on every cell
                    ' value change.
                    .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.False
                    .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                    ' Filter Operator links und das Dropdown  zum waehlen alle buttons oben rechts
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                    .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                    .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                    .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains


                    ' Rows are created only as they are needed for display, instead of all at once
                    ' when binding.
                    .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                    UGrid.DefaultRowAppearance(UltraGrid1, StACam)

                    .DisplayLayout.UseScrollWindow = UseScrollWindow.None ' <-- Hierdurch klappt es bei Rechtsklick auf Spaltenueberschrift mit angezeigter Filterzeile!
                    .DisplayLayout.MaxColScrollRegions = 1 ' <-- Hierdurch klappt es bei Rechtsklick auf Spaltenueberschrift mit angezeigter Filterzeile!
                    .DisplayLayout.MaxRowScrollRegions = 1 ' <-- Hierdurch klappt es bei Rechtsklick auf Spaltenueberschrift mit angezeigter Filterzeile!

                    .UpdateMode = UpdateMode.OnRowChangeOrLostFocus
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                    .DisplayLayout.UseFixedHeaders = True
                    ' Binding happens after the general overrides and before the column-specific
                    ' settings below, because those index columns that exist only once the view is
                    ' bound.
                    .DataSource = _Dv
                    UGrid.UseFixedHeaders(UltraGrid1)
                    ' This replaces the SortMulti value set earlier, so clicking a header selects
                    ' the column instead of sorting it.
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Select
                    .DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False
                    .DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False

                    ' Alle Spaltenüberschriften linkssbündig
                    .DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Left
                    .DisplayLayout.Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True

                    .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn

                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True

                    ' Clearing first means a repeated call starts from an empty collection rather
                    ' than adding a second "Status" list.
                    .DisplayLayout.ValueLists.Clear()

                    ' The stored integer codes 0 to 3 are shown as localized text. The second
                    ' argument is the German fallback text that is also repeated in the trailing
                    ' comments.
                    .DisplayLayout.ValueLists.Add("Status")
                    .DisplayLayout.ValueLists("Status").ValueListItems.Add(0, Rm.GetString("Status_0", "Datei ist nicht im Datalake!")) 'Datei ist nicht im Datalake!
                    .DisplayLayout.ValueLists("Status").ValueListItems.Add(1, Rm.GetString("Status_1", "Datei ist nicht mehr vorhanden, befindet sich aber im Datalake!")) 'Datei ist nicht mehr vorhanden, befindet sich aber im Datalake!
                    .DisplayLayout.ValueLists("Status").ValueListItems.Add(2, Rm.GetString("Status_2", "Datei ist nicht identisch mit der Datalakedatei!")) 'Datei ist nicht identisch mit der Datalakedatei!
                    .DisplayLayout.ValueLists("Status").ValueListItems.Add(3, Rm.GetString("Status_3", "Datei ist im Datalake!")) 'Datei ist im Datalake!

                    .DisplayLayout.ValueLists.Add("UniqueIDStatus")
                    .DisplayLayout.ValueLists("UniqueIDStatus").ValueListItems.Add(0, Rm.GetString("UniqueIDStatus_0", "UniqueID existiert!")) 'UniqueID existiert!
                    .DisplayLayout.ValueLists("UniqueIDStatus").ValueListItems.Add(1, Rm.GetString("UniqueIDStatus_1", "UniqueID fehlt im Dateinamen!")) 'UniqueID fehlt im Dateinamen!
                    .DisplayLayout.ValueLists("UniqueIDStatus").ValueListItems.Add(2, Rm.GetString("UniqueIDStatus_2", "UniqueID existiert nicht in H:B-Nummern!")) 'UniqueID existiert nicht in H:B-Nummern!

                    ' DropDownList style plus a value list makes each cell display the text for
                    ' its integer code. Since AllowUpdate is False, the user cannot pick a
                    ' different value.
                    .DisplayLayout.Bands(0).Columns("Status").Style = ColumnStyle.DropDownList
                    .DisplayLayout.Bands(0).Columns("Status").ValueList = .DisplayLayout.ValueLists("Status")
                    .DisplayLayout.Bands(0).Columns("UniqueIDStatus").Style = ColumnStyle.DropDownList
                    .DisplayLayout.Bands(0).Columns("UniqueIDStatus").ValueList = .DisplayLayout.ValueLists("UniqueIDStatus")

                    .DisplayLayout.Bands(0).Columns("Checked").Hidden = True
                    ' Appearances follow the naming patterns "Status_n" and
                    ' "Status_n_UniqueIDStatus_m", so a row's appearance can be found by joining
                    ' its two codes. Combined entries exist only for UniqueIDStatus 1 and 2. Each
                    ' combined entry is a horizontal gradient from the status colour to the ID
                    ' colour. For example, "Status_2_UniqueIDStatus_1" runs from BackColor_02 to
                    ' BackColor2_01.
                    .DisplayLayout.Appearances.Clear()

                    .DisplayLayout.Appearances.Add("Status_0").BackColor = _DataLakeUtNodeAppearanceBackColor_00 'Datei ist nicht im Datalake!

                    Dim appearance As Infragistics.Win.Appearance
                    appearance = .DisplayLayout.Appearances.Add("Status_0_UniqueIDStatus_1")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_00 'Datei ist nicht im Datalake!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_01 'UniqueID existiert!

                    appearance = .DisplayLayout.Appearances.Add("Status_0_UniqueIDStatus_2")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_00 'Datei ist nicht im Datalake!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_02 'UniqueID existiert nicht in H:B-Nummern!

                    .DisplayLayout.Appearances.Add("Status_1").BackColor = _DataLakeUtNodeAppearanceBackColor_01 'Datei ist nicht mehr vorhanden, befindet sich aber im Datalake!
                    appearance = .DisplayLayout.Appearances.Add("Status_1_UniqueIDStatus_1")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_01 'Datei ist nicht mehr vorhanden, befindet sich aber im Datalake!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_01 'UniqueID existiert!

                    appearance = .DisplayLayout.Appearances.Add("Status_1_UniqueIDStatus_2")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_01 'Datei ist nicht mehr vorhanden, befindet sich aber im Datalake!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_02 'UniqueID existiert nicht in H:B-Nummern!

                    .DisplayLayout.Appearances.Add("Status_2").BackColor = _DataLakeUtNodeAppearanceBackColor_02 'Datei ist nicht identisch mit der Datalakedatei!
                    appearance = .DisplayLayout.Appearances.Add("Status_2_UniqueIDStatus_1")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_02 'Datei ist nicht identisch mit der Datalakedatei!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_01 'UniqueID existiert!

                    appearance = .DisplayLayout.Appearances.Add("Status_2_UniqueIDStatus_2")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_02 'Datei ist nicht identisch mit der Datalakedatei!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_02 'UniqueID existiert nicht in H:B-Nummern!

                    .DisplayLayout.Appearances.Add("Status_3").BackColor = _DataLakeUtNodeAppearanceBackColor_03 'Datei ist im Datalake!
                    appearance = .DisplayLayout.Appearances.Add("Status_3_UniqueIDStatus_1")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_03 'Datei ist im Datalake!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_01 'UniqueID existiert!

                    appearance = .DisplayLayout.Appearances.Add("Status_3_UniqueIDStatus_2")
                    appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                    appearance.BackColor = _DataLakeUtNodeAppearanceBackColor_03 'Datei ist im Datalake!
                    appearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_02 'UniqueID existiert nicht in H:B-Nummern!

                    ' UniqueIDStatus 0 reuses the Status_3 colour, so "ID exists" and "file is in
                    ' the data lake" look the same.
                    .DisplayLayout.Appearances.Add("UniqueIDStatus_0").BackColor = _DataLakeUtNodeAppearanceBackColor_03 'UniqueID existiert!

                    .DisplayLayout.Appearances.Add("UniqueIDStatus_1").BackColor = _DataLakeUtNodeAppearanceBackColor2_01 'UniqueID fehlt im Dateinamen!

                    .DisplayLayout.Appearances.Add("UniqueIDStatus_2").BackColor = _DataLakeUtNodeAppearanceBackColor2_02 'UniqueID existiert nicht in H:B-Nummern!

                    ' Each band gets a row layout named "Vertical" that is applied after its
                    ' columns are placed. Each column is initialized at x 0, y iCount, with a span
                    ' of 2 by 1, so the columns stack top to bottom. For example, the third column
                    ' lands at y 2.
                    Dim utBand As UltraGridBand
                    Dim utLayout As RowLayout = Nothing
                    For Each utBand In .DisplayLayout.Bands
                        'Define the Rowlayout for the band
                        utLayout = utBand.RowLayouts.Add("Vertical")
                        utLayout.RowLayoutStyle = RowLayoutStyle.ColumnLayout
                        utLayout.RowLayoutLabelPosition = LabelPosition.Top
                        utLayout.RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData

                        Dim iCount As Integer = 0
                        Dim utCol As UltraGridColumn
                        For Each utCol In utBand.Columns
                            'set label spans for the band of the parent row
                            utLayout.ColumnInfos(utCol.Key).Initialize(0, iCount, 2, 1)
                            iCount += 1

                            ' Headers are coloured by key prefix: "Export" columns dark blue,
                            ' "FileInfo" columns olive green, and all others unchanged.
                            If utCol.Key.StartsWith("Export") = True Then
                                utCol.Header.Appearance.ForeColor = Color.DarkBlue
                            ElseIf utCol.Key.StartsWith("FileInfo") = True Then
                                utCol.Header.Appearance.ForeColor = Color.DarkOliveGreen
                            End If

                            ' For Date columns, any format is reset so the mask controls the
                            ' display. The mask shows date plus long time, the value is stored raw
                            ' without literals, and the display includes both literals and
                            ' prompts.
                            If utCol.DataType Is GetType(Date) Then
                                If Not utCol.Format Is Nothing Then utCol.ResetFormat()
                                utCol.MaskInput = "{date} {longtime}"
                                utCol.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
                                utCol.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
                            End If

                        Next utCol

                        'apply the rowlayout
                        utBand.RowLayouts("Vertical").Apply()

                    Next

                End With
            End If

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a case-insensitive set of trimmed, non-empty IDs from column 0 of table 0, column 1
    ''' of table 1 and column 2 of table 2. Duplicates collapse into one entry. A Nothing dataset
    ''' gives an empty set, and the dataset needs at least three tables.
    ''' </summary>
    Private Function GetUniqueIDHashSet(ByRef dsPriteRenNumbers3 As clsDsPriteRenNumbers3) As HashSet(Of String)

        GetUniqueIDHashSet = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If Not dsPriteRenNumbers3 Is Nothing Then
            Dim strValue As String = String.Empty

            ' Proj
            For Each row As DataRow In dsPriteRenNumbers3.Tables(0).Rows
                ' DBNull.ToString gives an empty string, so null cells are skipped by the length
                ' check just like blank ones.
                strValue = row.Item(0).ToString().Trim()
                If strValue.Length > 0 Then GetUniqueIDHashSet.Add(strValue)
            Next

            ' BO_NR
            For Each row As DataRow In dsPriteRenNumbers3.Tables(1).Rows
                strValue = row.Item(1).ToString().Trim()
                If strValue.Length > 0 Then GetUniqueIDHashSet.Add(strValue)
            Next

            ' CAM_NR
            For Each row As DataRow In dsPriteRenNumbers3.Tables(2).Rows
                strValue = row.Item(2).ToString().Trim()
                If strValue.Length > 0 Then GetUniqueIDHashSet.Add(strValue)
            Next
        End If

    End Function

    ''' <summary>
    ''' An empty ID is reported as not found. Any other ID is looked up through the set's
    ''' case-insensitive comparer. A Nothing ID throws, because Length is read first.
    ''' </summary>
    Private Function GetUniqueIDStatus(ByVal strUniqueID As String, ByRef hsUniqueID As HashSet(Of String)) As Boolean

        If strUniqueID.Length = 0 Then Return False
        Return hsUniqueID.Contains(strUniqueID)

    End Function

    ''' <summary>
    ''' Tries four rules in order and returns the first hit. Rule 1 is a known ID at the start of
    ''' the upper-cased file name, and rule 2 is a known ID anywhere in it. Rule 3 is the text after
    ''' "_Nr.", and rule 4 is the text up to the second underscore. For example, with set {"P100"}
    ''' and the file "x\p100_plan.pdf", the name becomes "P100_PLAN" and rule 1 returns "P100".
    ''' Rules 1 and 2 return the ID as stored in the set. When several IDs match, the winner depends
    ''' on HashSet enumeration order, which is not defined.
    ''' </summary>
    Private Function GetUniqueIDFromFilename(strFullFilename1 As String, ByRef hsUniqueID As HashSet(Of String)) As String

        Try
            Dim strFileName As String = IO.Path.GetFileNameWithoutExtension(strFullFilename1).ToUpper
            Dim strUniqueID As String = String.Empty

            For Each strItem As String In hsUniqueID
                If strFileName.StartsWith(strItem.ToUpper) Then
                    strUniqueID = strItem
                    Return strUniqueID
                End If
            Next

            ' This second pass accepts an ID found anywhere in the name, not only as a prefix.
            For Each strItem As String In hsUniqueID
                If strFileName.IndexOf(strItem.ToUpper) > -1 Then
                    strUniqueID = strItem
                    Return strUniqueID
                End If
            Next

            ' Once the marker is present, this rule always returns, even an empty result, so the
            ' underscore rule is not tried. The retry searches the full path with its original
            ' casing up to a ".".
            If strFileName.IndexOf("_Nr.".ToUpper) > -1 Then
                strUniqueID = GetStrBetween(strFileName, "_Nr.", "_").Trim()
                If strUniqueID.Length = 0 Then
                    strUniqueID = GetStrBetween(strFullFilename1, "_Nr.", ".").Trim()
                End If
                Return strUniqueID
            End If

            ' One underscore returns the whole upper-cased name, for example "AB_12". With two or
            ' more underscores, the first case has already taken the count of 1, so this branch
            ' returns the text before the second underscore: "AB_12_PLAN" gives "AB_12". A name
            ' with no underscore gets an empty result.
            Select Case MelneNor.Text.CountString(strFileName, "_", CompareMethod.Text)
                Case 1
                    strUniqueID = strFileName
                    Return strUniqueID
                Case Is >= 1
                    Dim Pos1 As Integer
                    Dim Pos2 As Integer
                    Pos1 = strFileName.IndexOf("_")
                    Pos2 = strFileName.IndexOf("_", Pos1 + 1)
                    strUniqueID = strFileName.Substring(0, Pos2).Trim()
                    Return strUniqueID
                Case Else
            End Select

            Return String.Empty

        Catch ex As Exception
            ' Any failure, such as a Nothing path making ToUpper throw, counts as "no ID found".
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Shows only the grid rows whose FullFile equals the activated node's key.
    ''' </summary>
    Private Sub UltraTree1_AfterActivate(ByVal sender As Object, ByVal e As NodeEventArgs) Handles UltraTree1.AfterActivate
        Try
            If e.TreeNode Is Nothing Then
                ' With no active node, the filter keeps only rows that have no FullFile value.
                _Dv.RowFilter = "FullFile Is Null"
            Else
                ' Single quotes are doubled to fit DataView filter syntax. For example, the key
                ' "a'b.pdf" becomes FullFile = 'a''b.pdf'. If setting the filter throws, the
                ' exception is ignored and the previous filter stays.
                _Dv.RowFilter = "FullFile = '" & e.TreeNode.Key.Replace("'", "''") & "'"
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
