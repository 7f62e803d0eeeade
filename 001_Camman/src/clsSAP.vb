Imports System.IO
Imports System.Text
Imports Infragistics.Win.UltraWinGrid
Imports System.Management
Imports System.Runtime.InteropServices
Imports EvteVik
Imports MelneNorSettings

Public Class clsSap
    Public Shared Sub SapFilter(ByRef Ug As UltraGrid, ByRef frmData1 As Camman.frmData)
        Try
            Dim hwnd As System.IntPtr = System.IntPtr.Zero

#Region "Dem Sap Export das Flag übergeben"
            '19.12.2018
            'vom Excell Export abholen
            Dim sapFilter As String = CStr(StA("SapFilter", ""))
            ' An empty SapFilter setting turns the whole import off. Nothing is moved, the grid
            ' keeps its filters and no program is started.
            If (sapFilter.Length = 0) Then
                Exit Sub
            End If
            If (Not Directory.Exists(EvteVik.TmpDirCam())) Then
                Exit Sub
            End If
            ' Each call handles only the first .rdy file in the array. Any others stay in the
            ' folder and are found by later calls.
            Dim rdyFilenames() As String = IO.Directory.GetFiles(EvteVik.TmpDirCam(), "*.rdy")
            If (rdyFilenames.Length = 0) Then
                Exit Sub
            End If
            Dim bakDir As String = EvteVik.PathCombine(EvteVik.TmpDir(), "CAMMANBACKUP")
            If (Not Directory.Exists(bakDir)) Then
                System.IO.Directory.CreateDirectory(bakDir)
            End If
            Dim rdyFilename As String = rdyFilenames(0)
            Dim csvFilename As String = Path.ChangeExtension(rdyFilename, ".csv")
            ' An .rdy file without a .csv partner is moved to the backup folder so later calls
            ' don't find it again. The call then ends without touching the grid.
            If IO.File.Exists(csvFilename) = False Then
                My.Computer.FileSystem.MoveFile(rdyFilename, Path.Combine(bakDir, Path.GetFileName(rdyFilename)), True)
                Exit Sub
            End If
            ' The form's current row is handled here, before anything below clears or changes the
            ' grid filters.
            frmData1.UpdateDataRow()
            If (frmData1.GetDataRowIsEdit()) Then
                frmData1.DataUpdate()
            End If
#End Region

            sapFilter = MelneNor.Text.RemoveDblStr(sapFilter, " ")
            Dim lstFilterItems As New List(Of clsFilterItem)
            Dim lst1 As New List(Of String)
            ' The filter text is split case-insensitively on " and ". A piece without " or "
            ' becomes one "and" item. A piece with " or " gives its first part as "and" and the
            ' rest as "or". Example: "Nr = $(0) and Typ = A or Typ = B" gives (and, Nr = $(0)),
            ' (and, Typ = A), (or, Typ = B).
            lst1.AddRange(MelneNor.Text.Vb6Split(sapFilter, " and ", -1, StringComparison.CurrentCultureIgnoreCase))
            For Each item As String In lst1
                If item.IndexOf(" or ", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                    lstFilterItems.Add(New clsFilterItem("and", item))
                Else
                    Dim lst2 As New List(Of String)
                    lst2.AddRange(MelneNor.Text.Vb6Split(item, " or ", -1, StringComparison.CurrentCultureIgnoreCase))
                    For ii As Integer = 0 To lst2.Count - 1
                        If ii = 0 Then
                            lstFilterItems.Add(New clsFilterItem("and", lst2(ii)))
                        Else
                            lstFilterItems.Add(New clsFilterItem("or", lst2(ii)))
                        End If
                    Next
                End If
            Next

            Dim defaultcodepage As Object = 1252 'default codepage - ANSI Latin 1; Western European (Windows) (1252)/ Modulnummer (7670)
            ' The CSV encoding comes from the SapCsvEn setting, with the default above as
            ' fallback. If it doesn't match how the file was written, non-ASCII characters are
            ' misread.
            Dim sapEncoding As Encoding = Encoding.GetEncoding(StA("SapCsvEn", defaultcodepage))
            ' The whole file is treated as one record and split on every ';' with no quoting
            ' rules. Field n fills placeholder $(n), so a ';' inside a value shifts every later
            ' index.
            Dim sapArgs() As String = System.IO.File.ReadAllText(csvFilename, sapEncoding).Split(";"c)

            For Each sapFilterItem As clsFilterItem In lstFilterItems
                ' Example: with fields "4711;AB12", a compareValue of "Nr$(1)" becomes "NrAB12".
                ' The closing parenthesis keeps "$(1)" from matching inside "$(10)". Placeholders
                ' above the last field index stay as literal text.
                For ii As Integer = 0 To sapArgs.Length - 1
                    If (sapFilterItem.compareValue.IndexOf("$(" & ii.ToString & ")") > -1) Then
                        sapFilterItem.compareValue = sapFilterItem.compareValue.Replace("$(" & ii.ToString & ")", sapArgs(ii))
                    End If
                Next
            Next

            ' Both files are moved only after the CSV has been read, overwriting backups of the
            ' same name. From here on the same import can't run again, even if filtering fails.
            My.Computer.FileSystem.MoveFile(rdyFilename, Path.Combine(bakDir, Path.GetFileName(rdyFilename)), True)
            My.Computer.FileSystem.MoveFile(csvFilename, Path.Combine(bakDir, Path.GetFileName(csvFilename)), True)

            'Leere Filter löschen
            For ii As Integer = lstFilterItems.Count - 1 To 0 Step -1
                If (lstFilterItems(ii).compareValue.Trim.Length = 0) Then
                    lstFilterItems.RemoveAt(ii)
                End If
            Next

            If lstFilterItems.Count = 0 Then
                Exit Sub
            End If
            ' Old filters are cleared only once at least one condition survives. An all-empty
            ' result therefore leaves the previous filtering in place.
            MelneNor.UGrid.ClearAllFilters(Ug)
            For Each sapFilterItem As clsFilterItem In lstFilterItems
                ' Items whose first token names no column in band 0 are skipped without any
                ' message.
                If Ug.DisplayLayout.Bands(0).Columns.Exists(sapFilterItem.columnName) Then
                    Dim uGridColumn As UltraGridColumn = Ug.DisplayLayout.Bands(0).Columns(sapFilterItem.columnName)
                    Dim uGridColumnFilter As ColumnFilter = Ug.DisplayLayout.Bands(0).ColumnFilters(uGridColumn.Key)
                    Dim uGridFilterCell As UltraGridFilterCell = CType(Ug.DisplayLayout.Rows.FilterRow.Cells(uGridColumn.Key), UltraGridFilterCell)
                    ' Each item rewrites its column's LogicalOperator. When a column has several
                    ' items, the operator of the last one applied governs all conditions on that
                    ' column.
                    uGridColumnFilter.LogicalOperator = sapFilterItem.logicalOperator
                    If uGridColumnFilter IsNot Nothing Then
                        ' This will generate an added filter condition.
                        Dim fc As New FilterCondition(uGridColumn, sapFilterItem.comparisonOperator(), sapFilterItem.compareValue)
                        uGridColumnFilter.FilterConditions.Add(fc)
                    End If
                End If
            Next
            ' The filter row is refreshed and applied, and then the form's window and this process
            ' are brought to the front.
            Ug.Rows.FilterRow.Refresh()
            frmData1.FilterRowApply(True)
            MelneNor.WinApi.ActivateWindow(frmData1.ParentForm.Handle)
            AppActivate(Process.GetCurrentProcess.Id)

            ' If the filters match no rows, no external program is started.
            If Ug.Rows.Count = 0 Then
                Exit Sub
            End If

            ' Both SapPrgCall and SapPrgArgs must be set for a program to run.
            Dim sapPrgCall As String = CStr(StA("SapPrgCall", ""))
            Dim sapPrgArgs As String = CStr(StA("SapPrgArgs", ""))
            If sapPrgCall.Length = 0 Then
                Exit Sub
            End If
            If sapPrgArgs.Length = 0 Then
                Exit Sub
            End If
            sapPrgCall = EvteVik.PathReplacePlaceholder(sapPrgCall)
            ' The argument string gets the same $(n) substitution from the CSV fields as the
            ' filters. After that, ReplaceParams runs, and finally $(hwnd) is replaced,
            ' case-insensitively, with the parent form's window handle as a number.
            For ii As Integer = 0 To sapArgs.Length - 1
                If (sapPrgArgs.IndexOf("$(" & ii.ToString & ")") > -1) Then
                    sapPrgArgs = sapPrgArgs.Replace("$(" & ii.ToString & ")", sapArgs(ii))
                End If
            Next
            sapPrgArgs = frmData1.objCamData.ReplaceParams(sapPrgArgs, "", frmData1.ctlFilesActiveFile, frmData1.ctlFilesSelFiles)
            If (sapPrgArgs.IndexOf("$(hwnd)", StringComparison.CurrentCultureIgnoreCase) > -1) Then
                hwnd = frmData1.ParentForm.Handle
                sapPrgArgs = Replace(sapPrgArgs, "$(hwnd)", hwnd.ToString, , , CompareMethod.Text)
            End If
            ' For PluginExePriteRenExcel.exe with "/t" in its arguments, the launch is skipped
            ' when no '$' is left in the arguments after all substitutions.
            If sapPrgCall.IndexOf("PluginExePriteRenExcel.exe", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                If sapPrgArgs.IndexOf("/t", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    If sapPrgArgs.IndexOf("$", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                        Exit Sub
                    End If
                End If
            End If
            If frmData1.ctlFilesSelFiles Is Nothing Then
                clsCamInfo.Write(sapPrgArgs, frmData1.UltraGrid1, Nothing, frmData1.dbDc.CnnStr)
            Else
                clsCamInfo.Write(sapPrgArgs, frmData1.UltraGrid1, frmData1.ctlFilesSelFiles, frmData1.dbDc.CnnStr)
            End If
            ' The value returned by ShellNew is used as the process id for AppActivate. A failed
            ' activation is ignored so it can't abort a program that has already started.
            Dim procId As Integer = Pro.ShellNew(sapPrgCall, sapPrgArgs, ProcessWindowStyle.Normal)

            Try
                AppActivate(procId)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Every failure reaches the caller unchanged. Files already moved to the backup folder
            ' stay there.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the CodeSet property of the first Win32_OperatingSystem WMI instance and converts it
    ''' with CInt. A value that can't be converted is skipped. If nothing is found or the query
    ''' fails, DefaultValue is returned.
    ''' </summary>
    Public Shared Function GetCodeSet(DefaultValue As Integer) As Integer
        Try
            Dim searcher As System.Management.ManagementObjectSearcher
            Dim queryCollection As System.Management.ManagementObjectCollection
            searcher = New ManagementObjectSearcher("SELECT * FROM Win32_OperatingSystem")
            queryCollection = Nothing
            Try
                queryCollection = searcher.Get()
                For Each mo As ManagementObject In queryCollection
                    Dim mgmtData As System.Management.PropertyData
                    For Each mgmtData In mo.Properties
                        Try
                            ' The property name is compared case-insensitively.
                            If mgmtData.Name.ToLower = "CodeSet".ToLower Then
                                Return CInt(mgmtData.Value)
                            End If
                        Catch ex As Exception
                        End Try
                    Next mgmtData
                Next mo
            Finally
                ' The Finally block disposes the collection and the searcher even when Return
                ' leaves from inside the loop.
                If queryCollection IsNot Nothing Then queryCollection.Dispose()
                searcher.Dispose()
            End Try
            Return DefaultValue
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

#Region "Inner Class clsFilterItem"
    ''' <summary>
    ''' Holds one condition of the form "column operator value" plus the link to the condition
    ''' before it. SapFilter later overwrites compareValue in place with the substituted text.
    ''' </summary>
    Friend Class clsFilterItem
        Public columnName As String = ""
        Public comparisonOperator2 As String = ""
        Public compareValue As String = ""
        Public logicalOperator2 As String = ""

        Sub New(strLink As String, strFilter As String)
            logicalOperator2 = strLink
            'strFilter vorher trimmen und den ersten Klammerausdruck entfernen
            strFilter = strFilter.Trim()
            ' Only one leading "(" is removed, so "((Nr = 1" keeps a "(" on the column name.
            If strFilter.StartsWith("(") Then strFilter = strFilter.Substring(1)

            ' The text splits on single spaces into at most three parts, so the value may contain
            ' spaces. Missing parts stay empty.
            Dim sapFilterSplit() As String = strFilter.Split(" ".ToCharArray(), 3)
            If sapFilterSplit.Length >= 1 Then
                columnName = sapFilterSplit(0).Trim()
            End If
            If sapFilterSplit.Length >= 2 Then
                comparisonOperator2 = sapFilterSplit(1).Trim()
            End If
            If sapFilterSplit.Length >= 3 Then
                compareValue = sapFilterSplit(2).Trim()
            End If
            If compareValue.IndexOf("'") > -1 Then
                compareValue = compareValue.Replace("'", "")
            End If
            'ursprünglich hatten wir Value (0) in den Klammer
            'das wurde ersetzt durch 'Die Value(0);'
            'Beim Splitten des Filterstring werden dann auch die Klammern mit getrennt das heisst die hintere Klammer mit dem Semikolon taucht dann auch im compareValue auf
            If compareValue.EndsWith(")") Then
                ' A trailing ")" is dropped only if it outnumbers the "$" signs. Example:
                ' "'4711')" becomes "4711)" after removing quotes, and 1 < 2 cuts it to "4711".
                ' "$(0))" gives 2 < 3 and becomes "$(0)". "$(0)" gives 2 = 2 and is kept.
                If compareValue.Split("$"c).Length < compareValue.Split(")"c).Length Then
                    compareValue = compareValue.Substring(0, compareValue.Length - 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The match is exact and case-sensitive. Any other token, including an empty one, falls
        ''' back to Like.
        ''' </summary>
        Public Function comparisonOperator() As FilterComparisionOperator
            If comparisonOperator2 = "=" Then
                Return FilterComparisionOperator.Equals
            ElseIf comparisonOperator2 = ">" Then
                Return FilterComparisionOperator.GreaterThan
            ElseIf comparisonOperator2 = ">=" Or comparisonOperator2 = "=>" Then
                Return FilterComparisionOperator.GreaterThanOrEqualTo
            ElseIf comparisonOperator2 = "<" Then
                Return FilterComparisionOperator.LessThan
            ElseIf comparisonOperator2 = "<=" Or comparisonOperator2 = "=<" Then
                Return FilterComparisionOperator.LessThanOrEqualTo
            ElseIf comparisonOperator2 = "!=" Or comparisonOperator2 = "<>" Then
                Return FilterComparisionOperator.NotEquals
            Else
                Return FilterComparisionOperator.Like
            End If
        End Function

        ''' <summary>
        ''' Only the exact lowercase "or" gives Or. Everything else, including the "and" SapFilter
        ''' passes, gives And.
        ''' </summary>
        Public Function logicalOperator() As FilterLogicalOperator
            If logicalOperator2 = "or" Then
                Return FilterLogicalOperator.Or
            Else
                Return FilterLogicalOperator.And
            End If
        End Function
    End Class
#End Region
End Class
