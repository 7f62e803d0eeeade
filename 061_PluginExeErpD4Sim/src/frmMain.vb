''' <summary>
''' Windows form that loads an order list from an Excel workbook into a dataset, shows it in an
''' editable grid, generates new order rows or revised copies of selected rows, and writes the table
''' back to the workbook. Load creates the settings objects, resolves the workbook path, builds the
''' OLE DB connection string, binds the grid and reads the data. Every later action works on the
''' shared _objDs table. Add and Edit first commit pending grid edits, then call GetFs to find the
''' highest order number, the highest article number and the highest drawing index per article, and
''' derive new values from them. OK saves and closes, and closing always stores the grid layout and
''' user settings.
''' </summary>
Public Class frmMain
    Private _objDs As clsDsErp = Nothing
    Private _XlsFile As String = ""
    Private _XlsCnnStr As String = ""
    Private _RandomF2 As New Random
    Private _RandomF3 As New Random
    Private _RandomF4 As New Random
    Private _RandomF5 As New Random
    Private _RandomF7 As New Random
    ''' <summary>
    ''' Seeded from _RandomF7 instead of the default seed, so the F7 and F8 columns of a generated
    ''' row do not come from identical random sequences.
    ''' </summary>
    Private _RandomF8 As New Random(_RandomF7.Next())

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' clsGlobal.StU is only created in frmMain_Load, so if Load failed before that point
            ' this call raises an error, and the Catch shows it.
            MelneNor.MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            clsGlobal.StU.Save()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Icon = My.Resources.icPlugin
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
            clsGlobal.StAErpD4 = New MelneNorSettings.MelneNorSettings(clsGlobal.AllUserSettingsFileDllErp4)

            ' The second argument is the default used when the "XlsFile" setting is missing. The
            ' $(...) placeholder in it is expanded on the next line.
            _XlsFile = clsGlobal.StAErpD4("XlsFile", "$(ComDocsAppPath)\PluginDllErpD4\Sample\Import\Auftragsbestand.xls")
            _XlsFile = EvteVik.EvteVik.PathReplacePlaceholder(_XlsFile)

            Dim Provider As String = BrariTro.clsAccdb.FindOleDbProvider
            ' The {0} in the stored or default connection string is filled with the resolved
            ' workbook path on the next line. HDR=YES makes the first sheet row the column names,
            ' and the mixed-type options make columns import as text.
            _XlsCnnStr = clsGlobal.StAErpD4("XlsCnnStr", "Provider=" & Provider & ";Data Source={0};Extended Properties=""Excel 8.0;HDR=YES;TypeGuessRows=0;ImportMixedTypes=Text""")
            _XlsCnnStr = String.Format(_XlsCnnStr, _XlsFile)

            MelneNor.MyForm.LayoutLoad(Me, clsGlobal.StU)

            ' _objDs must exist before UltraGrid1Init, because that method binds the grid to
            ' _objDs.Tables(0) and configures its "F6" column.
            _objDs = New clsDsErp
            _objDs.Localize()
            Me.UltraGrid1Init(UltraGrid1)

            Text = "ERP-D4-Simulation - [" & _XlsFile & "]"
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataUpdata()
        Try
            ' Writes the whole dataset back to the workbook file, not through the connection
            ' string. Errors are shown rather than rethrown, so btn_OK_Click still closes the form
            ' after a failed save.
            Call clsExcel.Update(_XlsFile, _objDs)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Add_Click(sender As Object, e As EventArgs) Handles btn_Add.Click
        Try
            ' The grid only pushes edits to the DataTable when asked (UpdateMode.OnUpdate), so the
            ' active row is committed and UpdateData is called before the table is scanned.
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.CommitRow)
            UltraGrid1.UpdateData()
            _objDs.AcceptChanges()

            Dim dt As DataTable = _objDs.Tables(0)
            Dim hF2 As New HashSet(Of String)
            Dim hF3 As New HashSet(Of String)
            Dim hF5 As New HashSet(Of String)
            ' dF6 maps an article number (F5) to the highest drawing index found for it. The
            ' capacity argument is only an initial size.
            Dim dF6 As New Dictionary(Of String, String)(1)
            ' Floors for the maximum search in GetFs: with an empty table the first generated
            ' order becomes "U10000001" and the first article "U101".
            Dim sF2 As String = "U10000000"
            Dim sF3 As String = String.Empty
            Dim sF4 As String = String.Empty
            Dim sF5 As String = "U100"
            Dim sF6 As New System.Text.StringBuilder
            Dim sF7 As String = String.Empty
            Dim sF8 As String = String.Empty
            GetFs(hF2, hF3, hF5, dF6, sF2, sF5)

            ' Next's upper bound is exclusive, so one order gets 1 to 4 positions.
            Dim IntCount As Integer = _RandomF4.Next(1, 5)
            ' The order number is advanced once, outside the loop, so all positions of this order
            ' share the same F2. Each position gets its own new F5.
            sF2 = GetFNew(sF2)
            For i As Integer = 1 To IntCount
                ' Picks the element at a random position of the customer set. hF3 always holds the
                ' five fixed names from GetFs, so it is never empty.
                sF3 = hF3(_RandomF3.Next(0, hF3.Count))
                sF4 = i.ToString
                sF5 = GetFNew(sF5)
                sF6.Clear()
                sF6.AppendLine("UKP-Laserbearbeitung")
                sF6.AppendLine("P" & sF5.Substring(1))
                sF6.AppendLine("Z.-Nr.: Z" & sF5.Substring(1))
                sF6.AppendLine("Index: A vom " & Now.ToShortDateString)
                sF6.AppendLine("Ihre Artikel-Nr.: A" & sF5.Substring(1))
                sF7 = _RandomF7.Next(1, 10).ToString
                sF8 = _RandomF8.Next(1, 10).ToString
                ' Values are given in table column order. The first and last columns are left as
                ' DBNull, and the position number F4 is the loop counter.
                dt.Rows.Add(DBNull.Value, sF2, sF3, sF4, sF5, sF6.ToString, sF7, sF8, DBNull.Value)
            Next

            dt.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Edit_Click(sender As Object, e As EventArgs) Handles btn_Edit.Click
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.CommitRow)
            UltraGrid1.UpdateData()
            _objDs.AcceptChanges()

            Dim dt As DataTable = _objDs.Tables(0)
            Dim hF2 As New HashSet(Of String)
            Dim hF3 As New HashSet(Of String)
            Dim hF5 As New HashSet(Of String)
            Dim dF6 As New Dictionary(Of String, String)(1)
            Dim sF2 As String = "U10000000"
            Dim sF3 As String = String.Empty
            Dim sF4 As String = String.Empty
            Dim sF5 As String = "U100"
            Dim sF6 As String = String.Empty
            Dim sF7 As String = String.Empty
            Dim sF8 As String = String.Empty
            GetFs(hF2, hF3, hF5, dF6, sF2, sF5)

            ' Each selected grid row yields one new row: a new order number with the same customer
            ' and article, position "1", and the F6 text with the next drawing index.
            For Each ROW As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Selected.Rows
                Dim drv As DataRowView = CType(ROW.ListObject, DataRowView)
                Dim dr As DataRow = drv.Row
                sF2 = GetFNew(sF2)
                sF3 = dr("F3").ToString
                sF4 = 1.ToString
                sF5 = dr("F5").ToString
                ' NewF6Index updates dF6, so two selected rows of the same article get successive
                ' indexes instead of the same one.
                sF6 = NewF6Index(sF5, dr("F6").ToString, dF6)
                sF7 = _RandomF7.Next(1, 10).ToString
                sF8 = _RandomF8.Next(1, 10).ToString
                dt.Rows.Add(DBNull.Value, sF2, sF3, sF4, sF5, sF6.ToString, sF7, sF8, DBNull.Value)
            Next

            dt.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Load_Click(sender As Object, e As EventArgs) Handles btn_Load.Click
        Try
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_OK_Click(sender As Object, e As EventArgs) Handles btn_OK.Click
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.CommitRow)
            UltraGrid1.UpdateData()
            _objDs.AcceptChanges()
            DataUpdata()
            ' Close raises FormClosing, which saves the grid layout. Cancel does the same but
            ' skips DataUpdata, so table edits are not written to the workbook.
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Cancel_Click(sender As Object, e As EventArgs) Handles btn_Cancel.Click
        Try
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataLoad()
        ' Reads the workbook through the connection string built in frmMain_Load. The grid stays
        ' bound to the same table object.
        _objDs.DataLoadFromXls(_XlsCnnStr)
    End Sub

    Public Sub UltraGrid1Init(ByVal ug As Infragistics.Win.UltraWinGrid.UltraGrid)
        With ug
            .Text = "" 'Standard-Text im Grid löschen
            .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
            .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
            .DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Solid
            .DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Solid

            .DisplayLayout.Override.FilterRowAppearance.BackColor = Color.Ivory
            .DisplayLayout.Override.FilterRowAppearanceActive.BackColor = Color.LightGoldenrodYellow
            If (.DisplayLayout.Override.RowAlternateAppearance.BackColor.IsEmpty) Then
                .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
            End If

            .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
            .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All And Not Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.None
            .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
            .DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFree
            .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
            .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
            .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
            .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinGroup
            .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
            .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

            .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
            .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
            .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
            .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
            .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
            .DisplayLayout.Override.FixedRowIndicator = Infragistics.Win.UltraWinGrid.FixedRowIndicator.None
            .DisplayLayout.Override.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.None
            .DisplayLayout.Override.FixHeadersOnRight = Infragistics.Win.DefaultableBoolean.False
            ' All rows are loaded up front rather than on demand.
            .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows

            'Das Nachtraeglichen einfuegen von rows waere sonst nicht moeglich
            .DisplayLayout.MaxColScrollRegions = 1
            .DisplayLayout.MaxRowScrollRegions = 1

            ' With OnUpdate, cell edits reach the DataTable only on UpdateData or a row commit,
            ' which is why every button handler calls CommitRow and UpdateData first.
            .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
            .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

            .DisplayLayout.Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Left

            .DisplayLayout.Override.ColumnSizingArea = _
                Infragistics.Win.UltraWinGrid.ColumnSizingArea.EntireColumn
            .DisplayLayout.Override.SupportDataErrorInfo = _
                Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.CellsAndRows
            .DisplayLayout.Override.DataErrorCellAppearance.BackColor = Color.Tomato

            ' Binding happens here, so the columns named below must already exist in the table
            ' when this runs, before DataLoad has filled any rows.
            .DataSource = _objDs.Tables(0)
            ' F6 holds a five-line text block, so it is shown multi-line with its own scroll bar.
            .DisplayLayout.Bands(0).Columns("F6").CellMultiLine = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Bands(0).Columns("F6").VertScrollBar = True
        End With
    End Sub

    ''' <summary>
    ''' Fills the caller's collections and raises sF2 and sF5 to the highest matching values in the
    ''' table. The callers' starting values act as lower bounds.
    ''' </summary>
    Private Sub GetFs(ByRef hF2 As HashSet(Of String), ByRef hF3 As HashSet(Of String), _
                      ByRef hF5 As HashSet(Of String), ByRef dF6 As Dictionary(Of String, String), _
                      ByRef sF2 As String, ByRef sF5 As String)
        Dim dt As DataTable = _objDs.Tables(0)
        hF3.Add("NORDLASER")
        hF3.Add("KELTRA")
        hF3.Add("FERMONT")
        hF3.Add("FRANZ LEHMANN")
        hF3.Add("MEIER HOLZWERK")

        Dim sF6 As String = String.Empty
        For Each dr As DataRow In dt.Rows
            ' The Like pattern fixes the length at "U" plus eight digits, so the plain string
            ' comparison on the next line gives the same result as a numeric one. For example,
            ' "U10000012" > "U10000009".
            If (dr("F2").ToString Like "U########") Then
                hF2.Add(dr("F2").ToString)
                If (dr("F2").ToString > sF2) Then sF2 = dr("F2").ToString
            End If
            ' Every row's customer is added, including an empty string when F3 is DBNull.
            hF3.Add(dr("F3").ToString)
            ' Same length-fixed comparison as for F2, here with three digits, such as "U105" >
            ' "U099".
            If (dr("F5").ToString Like "U###") Then
                hF5.Add(dr("F5").ToString)
                If (dr("F5").ToString > sF5) Then sF5 = dr("F5").ToString
            End If

            ' Every row updates dF6, even when its F5 does not match "U###". Indexes are compared
            ' as strings, so for one article "B" beats "A".
            sF6 = GetF6Index(dr("F6").ToString)
            If (dF6.ContainsKey(dr("F5").ToString)) Then
                If (dF6(dr("F5").ToString) < sF6) Then
                    dF6(dr("F5").ToString) = sF6
                End If
            Else
                dF6.Add(dr("F5").ToString, sF6)
            End If
        Next
    End Sub

    Private Function GetFNew(ByVal sF As String) As String
        ' Increments the digits after the first character, so "U10000009" gives "U10000010". Val
        ' drops leading zeros, so "U007" would give "U8".
        Return sF.Substring(0, 1) & (Val(sF.Substring(1)) + 1).ToString
    End Function
    Private Structure strucStrNum
        Friend Str As String
        Friend Num As String
    End Structure
    ''' <summary>
    ''' Splits at the position returned by GetLastIndexOfNumber into a prefix and a number part.
    ''' When that position is -1, both parts are empty strings.
    ''' </summary>
    Private Function SplitStrInStrNum(ByVal value As String) As strucStrNum
        Dim IntPos As Integer = MelneNor.Text.GetLastIndexOfNumber(value)
        Dim sSrtNum As New strucStrNum
        If (IntPos > -1) Then
            sSrtNum.Str = value.Substring(0, IntPos)
            sSrtNum.Num = value.Substring(IntPos)
        Else
            sSrtNum.Str = ""
            sSrtNum.Num = ""
        End If
        Return sSrtNum
    End Function
    ''' <summary>
    ''' Returns the next value of an index. With a number part, the number is raised by NumStep and
    ''' zero-padded to its old width, so "A09" with step 1 gives "A10". Without a number part, the
    ''' last letter is advanced, or "A" is used when nothing is left.
    ''' </summary>
    Private Function IncrementStr(ByVal value As String, ByVal NumStep As Integer, ByVal NumLength As Integer) As String
        Try
            Dim sSrtNum As strucStrNum = SplitStrInStrNum(value)
            Dim sSrtNumNew As New strucStrNum
            sSrtNumNew.Str = ""
            sSrtNumNew.Num = ""

            If (sSrtNum.Num.Length = 0) Then
                If (sSrtNum.Str.Length = 0) Then
                    sSrtNumNew.Str = "A"
                Else
                    Select Case sSrtNum.Str(sSrtNum.Str.Length - 1)
                        Case "A"c To "Y"c, "a"c To "y"c
                            ' Advances the last letter by one, so "B" gives "C". "Z" and "z"
                            ' cannot advance and append a new letter instead.
                            sSrtNumNew.Str = sSrtNum.Str.Substring(0, sSrtNum.Str.Length - 1) & Chr(Asc(sSrtNum.Str(sSrtNum.Str.Length - 1)) + 1)
                        Case "Z"c
                            sSrtNumNew.Str = sSrtNum.Str & "A"
                        Case "z"c
                            sSrtNumNew.Str = sSrtNum.Str & "a"
                        Case Else
                            sSrtNumNew.Str = sSrtNum.Str & "A"
                    End Select
                End If
            Else
                ' A step of zero or less is treated as 1, so the result always differs from the
                ' input.
                If (NumStep <= 0) Then NumStep = 1
                sSrtNumNew.Str = sSrtNum.Str
                ' BigInteger lets a digit string of any length be parsed without overflow. The
                ' padding keeps the width of a zero-padded number such as "007", which becomes
                ' "008".
                sSrtNumNew.Num = (Numerics.BigInteger.Parse(sSrtNum.Num) + NumStep).ToString.PadLeft(sSrtNum.Num.Length, "0"c)
                If (NumLength > sSrtNumNew.Num.Length) Then
                    sSrtNumNew.Num = sSrtNumNew.Num.PadLeft(NumLength, "0"c)
                End If
            End If
            Return sSrtNumNew.Str & sSrtNumNew.Num
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the second space-separated word of the fourth line. For "Index: C vom …" it returns
    ''' "C". If the text has fewer lines or words, the exception is swallowed and "0" is returned.
    ''' </summary>
    Private Function GetF6Index(ByVal sF6 As String) As String
        Dim sRv As String = "0"
        Try

            Dim sF6s() As String = Nothing
            sF6s = MelneNor.Text.Vb6Split(sF6, vbLf)
            ' Double spaces are collapsed first so that word 1 is the index itself and not an
            ' empty word.
            sF6s(3) = MelneNor.Text.RemoveDblStr(sF6s(3), "  ")
            sRv = MelneNor.Text.Vb6Split(sF6s(3), " ")(1)
        Catch ex As Exception
        End Try
        Return sRv
    End Function
    Private Function NewF6Index(ByVal sF5 As String, ByVal sF6 As String, ByRef dF6 As Dictionary(Of String, String)) As String
        ' The index stored in dF6 for this article replaces the one parsed from this row's own
        ' text, so the new index follows the highest one across the table and earlier selections.
        Dim sNewIndex As String = GetF6Index(sF6)
        If (dF6.ContainsKey(sF5)) Then
            sNewIndex = dF6(sF5)
        End If
        ' A parsed default of "0" is numeric and becomes "1". The result is written back to dF6 so
        ' the next call for the same article continues from it.
        sNewIndex = IncrementStr(sNewIndex, 1, 0)
        If (dF6.ContainsKey(sF5)) Then
            dF6(sF5) = sNewIndex
        Else
            dF6.Add(sF5, sNewIndex)
        End If

        Dim sF6s As List(Of String) = Nothing
        Dim sF6s3 As List(Of String) = Nothing
        ' CRLF is folded to LF before splitting, so text from the workbook and text built here
        ' split the same way. The lines are rejoined with CRLF at the end.
        sF6s = MelneNor.Text.Vb6Split(sF6.Replace(vbCrLf, vbLf), vbLf).ToList
        '0: UKP-Laserbearbeitung
        '1: P101
        '2: Z.-Nr.: Z101 
        '3: Index: A vom 05.02.2015
        '4: Ihre Artikel-Nr.: A101
        If (sF6s.Count = 0) Then
            sF6s.Add("UKP-Laserbearbeitung")
        ElseIf (sF6s(0).Trim.Length = 0) Then
            sF6s(0) = "UKP-Laserbearbeitung"
        End If
        If (sF6s.Count = 1) Then
            sF6s.Add("P" & sF5.Substring(1))
        ElseIf (sF6s(1).Trim.Length = 0) Then
            sF6s(1) = "P" & sF5.Substring(1)
        End If
        If (sF6s.Count = 2) Then
            sF6s.Add("Z.-Nr.: Z" & sF5.Substring(1))
        ElseIf (sF6s(2).Trim.Length = 0) Then
            sF6s(2) = "Z.-Nr.: Z" & sF5.Substring(1)
        End If
        ' A missing fourth line is created whole with today's date. An existing one keeps its own
        ' date and words, and only the index word is replaced.
        If (sF6s.Count = 3) Then
            sF6s.Add("Index: " & sNewIndex & " vom " & Now.ToShortDateString)
        Else
            sF6s(3) = MelneNor.Text.RemoveDblStr(sF6s(3), "  ")
            sF6s3 = MelneNor.Text.Vb6Split(sF6s(3), " ").ToList
            '0: Index:
            '1: A
            '2: vom
            '3: 05.02.2015
            If (sF6s3.Count = 0) Then
                sF6s3.Add("Index:")
            ElseIf (sF6s3(0).Trim.Length = 0) Then
                sF6s3(0) = "Index:"
            End If
            If (sF6s3.Count = 1) Then
                sF6s3.Add(sNewIndex)
            Else
                ' The index word is always overwritten, whatever it held before.
                sF6s3(1) = sNewIndex
            End If
            If (sF6s3.Count = 2) Then
                sF6s3.Add("vom")
            ElseIf (sF6s3(2).Trim.Length = 0) Then
                sF6s3(2) = "vom"
            End If
            If (sF6s3.Count = 3) Then
                sF6s3.Add(Now.ToShortDateString)
            ElseIf (sF6s3(3).Trim.Length = 0) Then
                sF6s3(3) = Now.ToShortDateString
            End If
            sF6s(3) = String.Join(" ", sF6s3)
        End If
        If (sF6s.Count = 4) Then
            sF6s.Add("Ihre Artikel-Nr.: A" & sF5.Substring(1))
        ElseIf (sF6s(4).Trim.Length = 0) Then
            sF6s(4) = "Ihre Artikel-Nr.: A" & sF5.Substring(1)
        End If
        ' Lines beyond the fifth are kept unchanged in the returned text.
        sF6 = String.Join(vbCrLf, sF6s)
        Return sF6
    End Function
End Class
