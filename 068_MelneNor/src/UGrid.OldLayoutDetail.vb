' Turns saved layout files into rows of the DsUg grid-layout dataset and saves them, and applies
' input masks to grid columns. OldLayoutImportDetail reads an XML description of form controls
' grouped by table, snaps their positions to a 10-unit grid, and builds one Grid row, one "NcData"
' Band row and one Column row per requested column name for each table. It then clusters control
' positions into column and row origins and numbers the visible positions. LayoutImport reads a
' file already in DsUg form and only re-keys its grids. Both build a separate dataset, merge it
' into ds1, call DataSave, and report any exception in a message box instead of rethrowing.
' SetColMaskInput chooses a column's mask from the row's MaskInput value, from a date/time
' default, or resets it.
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinMaskedEdit
Imports MelneNor.MoreTsql.MoreTableEnvironment
Imports System.Data.SqlClient
Imports Infragistics.Win
Imports <xmlns:ss="urn:schemas-microsoft-com:office:spreadsheet">

Partial Public Class UGrid
#Region "OldLayoutImportDetail"
    ''' <summary>
    ''' ds1 receives the merged result. x and y are the horizontal and vertical tolerances, in the
    ''' same units as the snapped Left and Top values, used to decide whether two controls share a
    ''' grid column or row. lstNcDataCols fixes which Column rows are created and in what order.
    ''' Columns missing from the file are still created, but hidden.
    ''' </summary>
    Public Shared Sub OldLayoutImportDetail(ByRef ds1 As DsUg, ByVal xmlFile2 As String, ByVal x As Integer, ByVal y As Integer, ByRef lstNcDataCols As List(Of String))
        Try
            Dim xmldoc As New Xml.XmlDocument
            xmldoc.Load(xmlFile2)

            ' Text sitting directly inside each child of the root is wrapped in a "Name" element.
            ' Without this, the inferred Table has no Name column, and drTable("Name") below would
            ' fail. The loop goes by index because it replaces nodes while walking them; each swap
            ' is one-for-one, so the count stays the same.
            For Each xNode1 As Xml.XmlNode In xmldoc.DocumentElement.ChildNodes
                For i As Integer = 0 To xNode1.ChildNodes.Count - 1
                    Dim xn1 As Xml.XmlNode = xNode1.ChildNodes(i)
                    If xn1.NodeType = Xml.XmlNodeType.Text Then
                        Dim xn2 As Xml.XmlNode = xmldoc.CreateNode(Xml.XmlNodeType.Element, "Name", "")
                        xn2.AppendChild(xmldoc.CreateTextNode(xn1.Value.Trim))
                        xNode1.ReplaceChild(xn2, xn1)
                    End If
                Next
            Next

            ' Reading through an XmlNodeReader makes the DataSet see the edited document, not the
            ' file on disk. Schema inference then adds the Table_Id column that links each Row to
            ' its parent Table.
            Dim xnr As New Xml.XmlNodeReader(xmldoc)

            Dim ndsOld As New DataSet
            ndsOld.ReadXml(xnr)
            ndsOld.AcceptChanges()

            Dim dsNew As New DsUg

            Dim dtGrid As DataTable = dsNew.Tables("Grid")
            Dim dtBand As DataTable = dsNew.Tables("Band")
            Dim dtColumn As DataTable = dsNew.Tables("Column")

            Dim dtTable As DataTable = ndsOld.Tables("Table")
            Dim dtRow As DataTable = ndsOld.Tables("Row")

            ' Left and Top are rounded to the nearest multiple of 10 and zero-padded to five
            ' digits. Inferred columns hold strings, so padding makes the later string sorts
            ' follow numeric order for values up to 99999. Example: "1234" gives 123.4, rounded to
            ' 123, so "01230". Math.Round rounds halves to even, so 1245 becomes 1240.
            Dim XyZ As Integer = 10
            For Each drRow As DataRow In dtRow.Rows
                drRow("Left") = CInt(Math.Round(Val(drRow("Left")) / XyZ) * XyZ).ToString.PadLeft(5, "0")
                drRow("Top") = CInt(Math.Round(Val(drRow("Top")) / XyZ) * XyZ).ToString.PadLeft(5, "0")
            Next
            dtRow.AcceptChanges()

            For Each drTable As DataRow In dtTable.Rows
                Dim Table_Id As Integer = drTable("Table_Id")

                ' The ControlType -1 row supplies the grid-wide colors and font. If a table has
                ' none, drs(0) throws, the Catch reports it, and nothing from the file is merged.
                Dim drs() As DataRow = dtRow.Select("Table_Id = " & Table_Id & " AND ControlType = -1")

                'Grid
                Dim drG As DataRow = dtGrid.NewRow
                ' A timestamp to the second, an underscore and the table's name form the key
                ' shared by this table's Grid, Band and Column rows.
                Dim Key As String = Now.ToString("yyyyMMddHHmmss") & "_" & drTable("Name")
                drG("Key") = Key
                drG("CellSpacing") = 1
                drG("RowSpacingAfter") = 1
                drG("RowSpacingBefore") = 8
                drG("HasAppearance") = True
                ' FromOle turns the stored OLE color value into a Color, and ToArgb keeps it as a
                ' 32-bit integer.
                drG("Appearance_BackColor") = System.Drawing.ColorTranslator.FromOle(drs(0)("BackColor")).ToArgb
                drG("Appearance_DataFont_Bold") = drs(0)("FontBold")
                drG("Appearance_DataFont_Italic") = drs(0)("FontItalic")
                drG("Appearance_DataFont_Name") = drs(0)("FontName")
                drG("Appearance_DataFont_SizeInPoints") = CInt(Val(drs(0)("FontSize")))
                drG("Appearance_DataFont_Strikeout") = drs(0)("FontStrikethrough")
                drG("Appearance_DataFont_Underline") = drs(0)("FontUnderline")
                drG("Appearance_ForeColor") = System.Drawing.ColorTranslator.FromOle(drs(0)("ForeColor")).ToArgb
                drG("Appearance_TextHAlign") = 0
                drG("Appearance_TextVAlign") = 0

                drG("HasHeaderAppearance") = True
                drG("HeaderAppearance_BackColor") = System.Drawing.ColorTranslator.FromOle(drs(0)("BackColor")).ToArgb
                drG("HeaderAppearance_DataFont_Bold") = drs(0)("FontBold")
                drG("HeaderAppearance_DataFont_Italic") = drs(0)("FontItalic")
                drG("HeaderAppearance_DataFont_Name") = drs(0)("FontName")
                drG("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(drs(0)("FontSize")))
                drG("HeaderAppearance_DataFont_Strikeout") = drs(0)("FontStrikethrough")
                drG("HeaderAppearance_DataFont_Underline") = drs(0)("FontUnderline")
                drG("HeaderAppearance_ForeColor") = System.Drawing.ColorTranslator.FromOle(drs(0)("ForeColor")).ToArgb
                drG("HeaderAppearance_TextHAlign") = 0
                drG("HeaderAppearance_TextVAlign") = 0

                ' Alternate-row and row-selector appearances are switched off. Their fields are
                ' zeroed and the font name is null, so the row still fills every column.
                drG("HasRowAlternateAppearance") = False
                drG("RowAlternateAppearance_BackColor") = 0
                drG("RowAlternateAppearance_DataFont_Bold") = 0
                drG("RowAlternateAppearance_DataFont_Italic") = 0
                drG("RowAlternateAppearance_DataFont_Name") = System.DBNull.Value
                drG("RowAlternateAppearance_DataFont_SizeInPoints") = 0
                drG("RowAlternateAppearance_DataFont_Strikeout") = 0
                drG("RowAlternateAppearance_DataFont_Underline") = 0
                drG("RowAlternateAppearance_ForeColor") = 0
                drG("RowAlternateAppearance_TextHAlign") = 0
                drG("RowAlternateAppearance_TextVAlign") = 0

                drG("HasRowAppearance") = True
                drG("RowAppearance_BackColor") = System.Drawing.ColorTranslator.FromOle(drs(0)("BackColor")).ToArgb
                drG("RowAppearance_DataFont_Bold") = drs(0)("FontBold")
                drG("RowAppearance_DataFont_Italic") = drs(0)("FontItalic")
                drG("RowAppearance_DataFont_Name") = drs(0)("FontName")
                drG("RowAppearance_DataFont_SizeInPoints") = CInt(Val(drs(0)("FontSize")))
                drG("RowAppearance_DataFont_Strikeout") = drs(0)("FontStrikethrough")
                drG("RowAppearance_DataFont_Underline") = drs(0)("FontUnderline")
                drG("RowAppearance_ForeColor") = System.Drawing.ColorTranslator.FromOle(drs(0)("ForeColor")).ToArgb
                drG("RowAppearance_TextHAlign") = 0
                drG("RowAppearance_TextVAlign") = 0

                drG("HasRowSelectorAppearance") = False
                drG("RowSelectorAppearance_BackColor") = 0
                drG("RowSelectorAppearance_DataFont_Bold") = 0
                drG("RowSelectorAppearance_DataFont_Italic") = 0
                drG("RowSelectorAppearance_DataFont_Name") = System.DBNull.Value
                drG("RowSelectorAppearance_DataFont_SizeInPoints") = 0
                drG("RowSelectorAppearance_DataFont_Strikeout") = 0
                drG("RowSelectorAppearance_DataFont_Underline") = 0
                drG("RowSelectorAppearance_ForeColor") = 0
                drG("RowSelectorAppearance_TextHAlign") = 0
                drG("RowSelectorAppearance_TextVAlign") = 0

                ' AcceptChanges after each Add leaves the new rows Unchanged before they are
                ' merged into ds1.
                dtGrid.Rows.Add(drG)
                dtGrid.AcceptChanges()

                'Band
                Dim drB As DataRow = dtBand.NewRow
                ' Each table gets exactly one band, named "NcData". Its layout settings are stored
                ' as plain integers.
                drB("Key") = Key
                drB("Band") = "NcData"
                drB("Hidden") = False
                drB("RowLayoutStyle") = 1
                drB("RowLayoutLabelPosition") = 2
                drB("RowLayoutLabelStyle") = 1
                dtBand.Rows.Add(drB)
                dtBand.AcceptChanges()

                'Column
                Dim drs2() As DataRow = Nothing
                ' drs4 remembers the most recent label row found in this table. A later column
                ' with no label of its own reuses that label's header appearance. It is reset for
                ' each table because it is declared inside the table loop.
                Dim drs3() As DataRow = Nothing
                Dim drs4 As DataRow = Nothing
                For Each sCol2 As String In lstNcDataCols
                    Dim drC As DataRow = dtColumn.NewRow
                    drC("Key") = Key
                    drC("Band") = drB("Band")
                    drC("Name") = sCol2

                    ' A column's value control is the ControlType 3 row whose Key equals the
                    ' column name. Its label is the ControlType 2 row keyed "Lb_" plus that name.
                    drs2 = dtRow.Select("Table_Id = " & Table_Id & " AND Key = '" & sCol2 & "' AND ControlType = 3")
                    drs3 = dtRow.Select("Table_Id = " & Table_Id & " AND Key = 'Lb_" & sCol2 & "' AND ControlType = 2")

                    ' Only an exact single match makes the column visible. Zero or several
                    ' matching controls fall through to the hidden defaults.
                    If drs2.Length = 1 Then
                        drC("Hidden") = False
                        drC("VisiblePosition") = 100
                        ' Val parses the stored width text before it is converted from twips to
                        ' pixels.
                        drC("Width") = Measure.ConvertTwipsToPixels(Val(drs2(0)("Width")), MeasureDirection.Horizontal)
                        If drs3.Length = 1 Then
                            drC("LabelPosition") = 0
                        Else
                            drC("LabelPosition") = 0
                        End If
                        drC("LabelSpan") = 1
                        ' Origins start at -1. The clustering passes below overwrite them only for
                        ' columns that have a matching ControlType 3 control. A span of 2 matches
                        ' the step of 2 used there.
                        drC("OriginX") = -1
                        drC("OriginY") = -1
                        drC("SpanX") = 2
                        drC("SpanY") = 2
                        drC("ActualCellSizeHeight") = Measure.ConvertTwipsToPixels(drs2(0)("Height"), MeasureDirection.Vertical)
                        drC("ActualCellSizeWidth") = Measure.ConvertTwipsToPixels(drs2(0)("Width"), MeasureDirection.Horizontal)
                        If drs3.Length = 1 Then
                            drC("ActualLabelSizeHeight") = Measure.ConvertTwipsToPixels(drs3(0)("Height"), MeasureDirection.Vertical)
                            drC("ActualLabelSizeWidth") = Measure.ConvertTwipsToPixels(drs3(0)("Width"), MeasureDirection.Horizontal)
                        Else
                            drC("ActualLabelSizeHeight") = 0
                            drC("ActualLabelSizeWidth") = 0
                        End If

                        drC("HasCellAppearance") = True
                        drC("CellAppearance_BackColor") = System.Drawing.ColorTranslator.FromOle(drs2(0)("BackColor")).ToArgb
                        drC("CellAppearance_DataFont_Bold") = drs2(0)("FontBold")
                        drC("CellAppearance_DataFont_Italic") = drs2(0)("FontItalic")
                        drC("CellAppearance_DataFont_Name") = drs2(0)("FontName")
                        drC("CellAppearance_DataFont_SizeInPoints") = CInt(Val(drs2(0)("FontSize")))
                        drC("CellAppearance_DataFont_Strikeout") = drs2(0)("FontStrikethrough")
                        drC("CellAppearance_DataFont_Underline") = drs2(0)("FontUnderline")
                        drC("CellAppearance_ForeColor") = System.Drawing.ColorTranslator.FromOle(drs2(0)("ForeColor")).ToArgb
                        drC("CellAppearance_TextHAlign") = 0
                        drC("CellAppearance_TextVAlign") = 0

                        ' With its own label, the header takes the label's colors and font, with
                        ' horizontal alignment 1.
                        If drs3.Length = 1 Then
                            drC("HasHeaderAppearance") = True
                            drC("HeaderAppearance_BackColor") = System.Drawing.ColorTranslator.FromOle(drs3(0)("BackColor")).ToArgb
                            drC("HeaderAppearance_DataFont_Bold") = drs3(0)("FontBold")
                            drC("HeaderAppearance_DataFont_Italic") = drs3(0)("FontItalic")
                            drC("HeaderAppearance_DataFont_Name") = drs3(0)("FontName")
                            drC("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(drs3(0)("FontSize")))
                            drC("HeaderAppearance_DataFont_Strikeout") = drs3(0)("FontStrikethrough")
                            drC("HeaderAppearance_DataFont_Underline") = drs3(0)("FontUnderline")
                            drC("HeaderAppearance_ForeColor") = System.Drawing.ColorTranslator.FromOle(drs3(0)("ForeColor")).ToArgb
                            drC("HeaderAppearance_TextHAlign") = 1
                            drC("HeaderAppearance_TextVAlign") = 0
                            drs4 = drs3(0)
                        ElseIf drs4 Is Nothing Then
                            drC("HasHeaderAppearance") = False
                            drC("HeaderAppearance_BackColor") = 0
                            drC("HeaderAppearance_DataFont_Bold") = 0
                            drC("HeaderAppearance_DataFont_Italic") = 0
                            drC("HeaderAppearance_DataFont_Name") = System.DBNull.Value
                            drC("HeaderAppearance_DataFont_SizeInPoints") = 0
                            drC("HeaderAppearance_DataFont_Strikeout") = 0
                            drC("HeaderAppearance_DataFont_Underline") = 0
                            drC("HeaderAppearance_ForeColor") = 0
                            drC("HeaderAppearance_TextHAlign") = 1
                            drC("HeaderAppearance_TextVAlign") = 0
                        Else
                            drC("HasHeaderAppearance") = True
                            drC("HeaderAppearance_BackColor") = System.Drawing.ColorTranslator.FromOle(drs4("BackColor")).ToArgb
                            drC("HeaderAppearance_DataFont_Bold") = drs4("FontBold")
                            drC("HeaderAppearance_DataFont_Italic") = drs4("FontItalic")
                            drC("HeaderAppearance_DataFont_Name") = drs4("FontName")
                            drC("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(drs4("FontSize")))
                            drC("HeaderAppearance_DataFont_Strikeout") = drs4("FontStrikethrough")
                            drC("HeaderAppearance_DataFont_Underline") = drs4("FontUnderline")
                            drC("HeaderAppearance_ForeColor") = System.Drawing.ColorTranslator.FromOle(drs4("ForeColor")).ToArgb
                            drC("HeaderAppearance_TextHAlign") = 1
                            drC("HeaderAppearance_TextVAlign") = 0
                        End If
                    Else
                        ' Columns with no single matching control are hidden. They get a width
                        ' converted from 900 twips and zero cell and label sizes.
                        drC("Hidden") = True
                        drC("VisiblePosition") = 100
                        drC("Width") = Measure.ConvertTwipsToPixels(900, MeasureDirection.Horizontal)
                        drC("LabelPosition") = 0
                        drC("LabelSpan") = 1
                        drC("OriginX") = -1
                        drC("OriginY") = -1
                        drC("SpanX") = 2
                        drC("SpanY") = 2
                        drC("ActualCellSizeHeight") = 0
                        drC("ActualCellSizeWidth") = 0
                        drC("ActualLabelSizeHeight") = 0
                        drC("ActualLabelSizeWidth") = 0

                        drC("HasCellAppearance") = True
                        drC("CellAppearance_BackColor") = 0
                        drC("CellAppearance_DataFont_Bold") = 0
                        drC("CellAppearance_DataFont_Italic") = 0
                        drC("CellAppearance_DataFont_Name") = System.DBNull.Value
                        drC("CellAppearance_DataFont_SizeInPoints") = 0
                        drC("CellAppearance_DataFont_Strikeout") = 0
                        drC("CellAppearance_DataFont_Underline") = 0
                        drC("CellAppearance_ForeColor") = 0
                        drC("CellAppearance_TextHAlign") = 0
                        drC("CellAppearance_TextVAlign") = 0

                        drC("HasHeaderAppearance") = True
                        drC("HeaderAppearance_BackColor") = 0
                        drC("HeaderAppearance_DataFont_Bold") = 0
                        drC("HeaderAppearance_DataFont_Italic") = 0
                        drC("HeaderAppearance_DataFont_Name") = System.DBNull.Value
                        drC("HeaderAppearance_DataFont_SizeInPoints") = 0
                        drC("HeaderAppearance_DataFont_Strikeout") = 0
                        drC("HeaderAppearance_DataFont_Underline") = 0
                        drC("HeaderAppearance_ForeColor") = 0
                        drC("HeaderAppearance_TextHAlign") = 0
                        drC("HeaderAppearance_TextVAlign") = 0
                    End If

                    dtColumn.Rows.Add(drC)
                    dtColumn.AcceptChanges()
                Next

                ' The copy holds only this table's value controls. CopyToDataTable throws when no
                ' row matches, which ends the whole import through the Catch.
                Dim dt As DataTable = dtRow.Select("Table_Id = " & Table_Id & " AND ControlType = 3").CopyToDataTable
                Dim vPos As Integer = 0
                Dim lastOX As Integer = -1, OX As Integer = -1
                dt.DefaultView.RowFilter = "ControlType = 3"
                ' Controls sorted left to right share an OriginX while each one's Left is within x
                ' of the previous control's Left. A larger gap moves to the next origin, 2 further
                ' on. Example with x = 20: Lefts 100, 110 and 130 all get 0 (130 is within 20 of
                ' 110), and 200 gets 2. Because each comparison is with the previous control, not
                ' the first in the group, a slow drift can keep a long chain together.
                dt.DefaultView.Sort = "Left ASC, Top ASC"
                For Each drv As DataRowView In dt.DefaultView
                    ' drv("Left") is the padded string, converted implicitly to Integer here.
                    OX = drv("Left")
                    If lastOX = -1 Or (lastOX - x <= OX And OX <= lastOX + x) Then
                        lastOX = OX
                    Else
                        lastOX = OX
                        vPos += 2
                    End If
                    ' The lookup uses the Column table's three-part key: grid key, band and column
                    ' name. A control whose name is not in lstNcDataCols finds nothing, but it
                    ' still advanced vPos above.
                    Dim drC As DataRow = dtColumn.Rows.Find(New Object() {Key, "NcData", drv("Key")})
                    If Not IsNothing(drC) Then
                        drC("OriginX") = vPos
                    End If
                Next

                vPos = 0
                Dim lastOY As Integer = -1, OY As Integer = -1
                dt.DefaultView.RowFilter = "ControlType = 3"
                ' The same clustering sets OriginY: controls are sorted by Top, and y is the
                ' tolerance between neighbouring Tops.
                dt.DefaultView.Sort = "Top ASC, Left ASC"
                For Each drv As DataRowView In dt.DefaultView
                    OY = drv("Top")
                    If lastOY = -1 Or (lastOY - y <= OY And OY <= lastOY + y) Then
                        lastOY = OY
                    Else
                        lastOY = OY
                        vPos += 2
                    End If
                    Dim drC As DataRow = dtColumn.Rows.Find(New Object() {Key, "NcData", drv("Key")})
                    If Not IsNothing(drC) Then
                        drC("OriginY") = vPos
                    End If
                Next

                ' Visible columns are numbered first, in OriginX then OriginY order, and hidden
                ' columns continue the count. Example: visible origins (0,0), (0,2) and (2,0)
                ' become 0, 1 and 2, and two hidden columns become 3 and 4. Quotes in Key are
                ' doubled so the RowFilter expression stays valid.
                Dim i As Integer = 0
                dtColumn.DefaultView.RowFilter = "Key = '" & Key.Replace("'", "''") & "' AND Band = 'NcData' AND Hidden = False"
                dtColumn.DefaultView.Sort = "OriginX ASC, OriginY ASC"
                For Each drv As DataRowView In dtColumn.DefaultView
                    drv("VisiblePosition") = i
                    i += 1
                Next

                dtColumn.DefaultView.RowFilter = "Key = '" & Key.Replace("'", "''") & "' AND Band = 'NcData' AND Hidden = True"
                dtColumn.DefaultView.Sort = "OriginX ASC, OriginY ASC"
                For Each drv As DataRowView In dtColumn.DefaultView
                    drv("VisiblePosition") = i
                    i += 1
                Next
            Next

            ' Everything is built in dsNew first, so an exception before this point leaves ds1
            ' unchanged.
            ds1.Merge(dsNew)
            ds1.DataSave()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "LayoutImport"
    ''' <summary>
    ''' Imports a file already in DsUg form. Grid keys get a timestamp prefix so the imported layout
    ''' does not collide with existing ones. Only the Grid table's key is rewritten here.
    ''' </summary>
    Public Shared Sub LayoutImport(ByRef ds1 As DsUg, ByVal xmlFile2 As String)
        Try
            Dim ds2 As New DsUg
            ds2.ReadXml(xmlFile2)
            ds2.AcceptChanges()

            For Each drG As DataRow In ds2.Tables("Grid").Rows
                ' "key" differs in case from "Key". DataRow column lookup falls back to a
                ' case-insensitive match when there is no exact one.
                drG("key") = Now.ToString("yyyyMMddHHmmss") & "_" & drG("key")
            Next
            ds2.AcceptChanges()

            ds1.Merge(ds2)
            ds1.DataSave()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "SetColMaskInput"
    ''' <summary>
    ''' Mask priority: a non-blank MaskInput value in dr wins. Otherwise DateTime columns get a date
    ''' and long-time mask, and every other column has its mask settings reset to defaults.
    ''' </summary>
    Public Shared Sub SetColMaskInput(ByRef dr As DataRow, ByRef ugCol As UltraGridColumn)

        ' Contains is checked first, and AndAlso stops evaluation early, so rows from tables
        ' without a MaskInput column never index a missing column.
        If dr.Table.Columns.Contains("MaskInput") AndAlso dr("MaskInput") IsNot DBNull.Value AndAlso dr("MaskInput").ToString.Trim.Length > 0 Then
            ' An existing Format is cleared before a mask is applied. The same happens in the
            ' DateTime branch.
            If ugCol.Format IsNot Nothing Then
                ugCol.ResetFormat()
            End If
            ugCol.MaskInput = dr("MaskInput")
            ' Raw data mode returns only the characters the user typed. IncludeBoth displays the
            ' mask's literals and prompt characters.
            ugCol.MaskDataMode = MaskMode.Raw
            ugCol.MaskDisplayMode = MaskMode.IncludeBoth
        Else
            If ugCol.DataType Is GetType(System.DateTime) Then
                If ugCol.Format IsNot Nothing Then
                    ugCol.ResetFormat()
                End If
                ' The {date} and {longtime} tokens build the mask from the date and long-time
                ' patterns.
                ugCol.MaskInput = "{date} {longtime}"
                ugCol.MaskDataMode = MaskMode.Raw
                ugCol.MaskDisplayMode = MaskMode.IncludeBoth
            Else
                ' Resetting all three settings undoes a mask left by an earlier call on the same
                ' column.
                ugCol.ResetMaskInput()
                ugCol.ResetMaskDataMode()
                ugCol.ResetMaskDisplayMode()
            End If
        End If
    End Sub
#End Region

End Class
