' Helpers for filtering and sizing an Infragistics UltraGrid. One method reads the active cell
' into a filter column key and value, and another maps a filter comparison operator to a format
' string with {0} and {1} placeholders. The other two convert a font size in points to screen
' pixels and test whether a number divides evenly by two. All methods are Shared and keep no state
' between calls.
Imports GalsaRen
Imports System.Collections.Generic
Imports System.Drawing.Printing
Imports System.Text
Imports GalsaRen.dlgPropertyGrid
Imports JalleLia.clsCamMan
Imports BrariTro
Imports EvteVik
Imports GalbeVex.LocalizedText
Imports MelneNorResources.R
Imports MelneNorResources.R.enumLanguage
Imports MelneNorSettings
Imports Infragistics.Documents.Excel
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinInsbar

Partial Public Class clsUltraGrid

    Public Shared Sub GetFilterSimpleAddValue(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef strDataColumnKey As String, ByRef strDataColumnValue As String)
        ' display as additional filter condition

        Try
            ' Both outputs are cleared first, so a grid with no active cell returns Nothing for
            ' key and value.
            strDataColumnKey = Nothing
            strDataColumnValue = Nothing

            With grid

                ' get the acive cell
                If (Not .ActiveCell Is Nothing) Then

                    strDataColumnKey = .ActiveCell.Column.Key
                    ' Drop-down list columns use the cell's underlying Value, not its displayed
                    ' text.
                    If (.ActiveCell.Column.Style = ColumnStyle.DropDownList) Then
                        strDataColumnValue = CStr(.ActiveCell.Value)
                    Else
                        With .ActiveCell
                            ' In a string column being edited, the selection sets the pattern.
                            ' With text "Berlin", selecting "Ber" at SelStart 0 gives "Ber%", and
                            ' selecting "rli" at SelStart 2 gives "%rli%". With no selection, the
                            ' whole text is used.
                            If (.Column.DataType.FullName = "System.String" And .IsInEditMode) Then ' if in edit mode-> always use current cell-text
                                If (.SelLength = 0) Then
                                    strDataColumnValue = .Text
                                ElseIf (.SelStart = 0) Then
                                    strDataColumnValue = .SelText & "%" ' begins with
                                Else
                                    strDataColumnValue = "%" & .SelText & "%" ' contains
                                End If
                            Else
                                strDataColumnValue = CStr(.Value)
                            End If
                        End With
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are only shown in a message box, not rethrown. The key may already be set
            ' while the value stays Nothing.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a template with {0} for the column and {1} for the value, for example "NOT({0} LIKE
    ''' {1})" for DoesNotContain. Every negated text operator wraps LIKE in NOT(). Custom and any
    ''' operator not listed fall back to LIKE. The ByRef argument is only read.
    ''' </summary>
    Public Shared Function GetFilterConditionStr(ByRef ugFc As FilterCondition) As String
        Dim strFilterCondition As String

        If ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotStartWith Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotEndWith Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotContain Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.EndsWith Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotMatch Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.StartsWith Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Contains Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Equals Then
            strFilterCondition = "{0} = {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.GreaterThan Then
            strFilterCondition = "{0} > {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.GreaterThanOrEqualTo Then
            strFilterCondition = "{0} >= {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.LessThan Then
            strFilterCondition = "{0} < {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.LessThanOrEqualTo Then
            strFilterCondition = "{0} <= {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Like Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Match Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.NotEquals Then
            strFilterCondition = "{0} <> {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.NotLike Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Custom Then
            strFilterCondition = "{0} LIKE {1}"
        Else
            ' Unlisted operators fall back to LIKE, so the result is never Nothing.
            strFilterCondition = "{0} LIKE {1}"
        End If

        Return strFilterCondition
    End Function

    ''' <summary>
    ''' Converts points to pixels at 72 points per inch, using the grid's horizontal DPI. For
    ''' example, 12 pt at 96 DPI gives 12 * 96 / 72 = 16 pixels. CInt rounds to the nearest integer.
    ''' </summary>
    Private Shared Function PointsToPixel(ByRef grid As UltraWinGrid.UltraGrid, ByVal points As Single) As Integer

        Dim g As Graphics
        g = grid.CreateGraphics()

        Dim pixel As Integer
        pixel = CInt(points * g.DpiX / 72)

        ' The Graphics object is disposed right after DpiX is read, because it is needed only for
        ' that value.
        g.Dispose()
        g = Nothing

        Return pixel
    End Function

    ''' <summary>
    ''' Returns True when x Mod 2 is 0: 4 gives True, while 3 and -3 give False (-3 Mod 2 is -1).
    ''' </summary>
    Private Shared Function Odd(ByVal x As Long) As Boolean
        If ((x Mod 2) = 0) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
