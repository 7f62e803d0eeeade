' Acts as a date-range editor inside a grid filter cell, with the left editor holding the lower
' bound and the right editor holding the upper bound. When the control gains focus, it reads the
' bound column filter's GreaterThanOrEqualTo and LessThanOrEqualTo conditions into the two
' editors. When it loses focus, it builds a new And filter from whichever editors hold values.
' That filter is compared with the current one in text form, and only on a difference is the bound
' filter replaced and the hosting form's after-filter handler called directly. ColumnFilter must
' be set before focus enters, because the enter and leave handlers do nothing while it is Nothing.
Imports Infragistics.Win.UltraWinGrid
Public Class ctlUgFilterDatetime
    ' *** 'ctlUgFilterDateTime'
    ' ***
    ' *** A UserControl for creating comparisons when filtering columns with Datetime
    ' *** values in a Infragistics UltraWinGrid.
    ' ***
    ' *** *** *** ***

    ' Private Members
    Private _ColumnFilter As Infragistics.Win.UltraWinGrid.ColumnFilter = Nothing
    Private _ColumnDataType As Type
    Private _ColumnFormat As String = Nothing

#Region "Properties"
    Public Property ColumnFilter() As Infragistics.Win.UltraWinGrid.ColumnFilter
        Get
            Return _ColumnFilter
        End Get

        Set(ByVal Value As Infragistics.Win.UltraWinGrid.ColumnFilter)
            ' Assigning a filter also copies its column's DataType and Format into the other two
            ' properties. Assigning Nothing leaves those values as they were.
            _ColumnFilter = Value
            If Not _ColumnFilter Is Nothing Then
                _ColumnDataType = _ColumnFilter.Column.DataType
                _ColumnFormat = _ColumnFilter.Column.Format
            End If
        End Set
    End Property

    Public Property ColumnDataType() As Type
        Get
            Return _ColumnDataType
        End Get

        Set(ByVal Value As Type)
            _ColumnDataType = Value
        End Set
    End Property

    Public Property ColumnFormat() As String
        Get
            Return _ColumnFormat
        End Get

        Set(ByVal Value As String)
            _ColumnFormat = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Both editors are blanked first, so a bound that has no matching condition shows empty. If
    ''' several conditions use the same operator, the last one read wins. Conditions with any other
    ''' operator are ignored.
    ''' </summary>
    Private Sub ctlUgFilterDatetime_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Try
            ' Load the filter values:
            If Not IsNothing(_ColumnFilter) Then
                Me.tb1.Value = Nothing
                Me.tb2.Value = Nothing

                For Each condition As Infragistics.Win.UltraWinGrid.FilterCondition In _ColumnFilter.FilterConditions
                    If condition.ComparisionOperator = Infragistics.Win.UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo Then
                        Me.tb1.Value = condition.CompareValue
                    ElseIf condition.ComparisionOperator = Infragistics.Win.UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo Then
                        Me.tb2.Value = condition.CompareValue
                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the control is the only point where edits are committed to the column filter.
    ''' </summary>
    Private Sub ctlUgFilterDatetime_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Try
            If Not IsNothing(_ColumnFilter) Then
                FilterConditions()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ctlUgFilterDatetime_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.tb1.BackColor = Me.BackColor
            Me.tb2.BackColor = Me.BackColor
            Me.tb1.ForeColor = Me.ForeColor
            Me.tb2.ForeColor = Me.ForeColor

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the control into two equal halves side by side, at full height. For example, a width
    ''' of 200 gives two editors of 100 pixels each, the second starting at x = 100.
    ''' </summary>
    Private Sub ctrlBetween_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            Me._tb1.Location = New Drawing.Point(0, 0)
            Me._tb1.Size = New Drawing.Size(CInt((Me.Width / 2)), Me.Height)

            Me._tb2.Location = New Drawing.Point(CInt((Me.Width / 2)), 0)
            Me._tb2.Size = New Drawing.Size(CInt((Me.Width / 2)), Me.Height)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FilterConditions()
        Try
            ' A new filter is built on the same column rather than edited in place, so the current
            ' conditions stay intact for the comparison below.
            Dim ugColumnFilter As New Infragistics.Win.UltraWinGrid.ColumnFilter(_ColumnFilter.Column, FilterLogicalOperator.And)

            If Not IsNothing(Me._tb1.Value) Then
                ugColumnFilter.FilterConditions.Add(Infragistics.Win.UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo, Me.tb1.Value)
            End If
            If Not IsNothing(Me._tb2.Value) Then
                Dim DateWork As Date = CDate(Me.tb2.Value)
                ' The upper bound is moved to 23:59:59 on the picked day, so rows at any time
                ' during that day still pass the LessThanOrEqualTo test.
                DateWork = New Date(DateWork.Year, DateWork.Month, DateWork.Day, 23, 59, 59)
                ugColumnFilter.FilterConditions.Add(Infragistics.Win.UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo, DateWork)
            End If

            Dim beforeRowFilterArgs As New Infragistics.Win.UltraWinGrid.BeforeRowFilterChangedEventArgs(ugColumnFilter)
            Dim AfterRowFilterArgs As New Infragistics.Win.UltraWinGrid.AfterRowFilterChangedEventArgs(Me._ColumnFilter.Column, ugColumnFilter)

            ' Both filters are reduced to text of the form "Key Operator Value" joined by the
            ' logical operator. When the two strings match, the bound filter is left alone and the
            ' form is not notified.
            If CStr(Me.GetColumnFilterString(ugColumnFilter)) = CStr(Me.GetColumnFilterString(_ColumnFilter)) Then
                ' => do nothing
            Else
                ' The bound filter object is refilled in place instead of being swapped out, so
                ' the grid column keeps the same filter instance.
                _ColumnFilter.FilterConditions.Clear()
                _ColumnFilter.LogicalOperator = ugColumnFilter.LogicalOperator
                For Each Condition As Infragistics.Win.UltraWinGrid.FilterCondition In ugColumnFilter.FilterConditions
                    _ColumnFilter.FilterConditions.Add(Condition)
                Next
                ' The parent form is chosen by its name prefix, and its public handler is called
                ' with the new arguments as if the grid had raised the event. A form with any
                ' other name is not notified.
                If clsGlobal.GetParentForm(Me).Name.StartsWith("frmData") Then
                    Dim frmDataCur As frmData = CType(clsGlobal.GetParentForm(Me), frmData)
                    frmDataCur.UltraGrid1_AfterRowFilterChanged(DirectCast(CType(clsGlobal.GetParentForm(Me), frmData).UltraGrid1, System.Object), AfterRowFilterArgs)
                ElseIf clsGlobal.GetParentForm(Me).Name.StartsWith("dlgData") Then
                    Dim dlgDataCur As dlgData = CType(clsGlobal.GetParentForm(Me), dlgData)
                    dlgDataCur.UltraGrid1_AfterRowFilterChanged(DirectCast(CType(clsGlobal.GetParentForm(Me), dlgData).UltraGrid1, System.Object), AfterRowFilterArgs)
                End If
            End If


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only empties the editors. The column filter stays unchanged until focus leaves the control.
    ''' </summary>
    Public Sub Clear()
        Try
            Me._tb1.Value = Nothing
            Me._tb2.Value = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when no filter is bound or the filter has no conditions. An empty
    ''' filter and an unbound state therefore compare as equal.
    ''' </summary>
    Private Function GetColumnFilterString(ByVal ugColumnFilter As Infragistics.Win.UltraWinGrid.ColumnFilter)
        Dim s As String = ""

        If Not IsNothing(Me._ColumnFilter) Then
            For Each filter As Infragistics.Win.UltraWinGrid.FilterCondition In ugColumnFilter.FilterConditions
                If s.Length > 0 Then
                    s &= String.Format(" {0} ", ugColumnFilter.LogicalOperator.ToString)
                End If
                s &= String.Format("{0} {1} {2}", filter.Column.Key, filter.ComparisionOperator.ToString, filter.CompareValue.ToString)
            Next
        End If

        Return s
    End Function

    Private Sub tb1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb1.DoubleClick
        Try
            If Not _ColumnFilter Is Nothing Then
                ' Expects the control to sit two levels below the grid. The form method is called
                ' late-bound through CObj, so a missing method or a failed cast fails at run time
                ' and is silently swallowed here.
                Dim ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(Me.Parent.Parent, Infragistics.Win.UltraWinGrid.UltraGrid)
                CObj(Me.ParentForm).FastFilterDoubleClickCell(ugGrid, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Space or Enter in the lower-bound editor moves focus to the upper-bound editor.
    ''' </summary>
    Private Sub tb1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tb1.KeyDown
        Try
            If e.KeyCode = Windows.Forms.Keys.Space Then
                Me.tb2.Focus()
            ElseIf e.KeyCode = Windows.Forms.Keys.Enter Then
                Me.tb2.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tb1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tb1.KeyPress
        If e.KeyChar = Chr(13) Then
            Me.tb2.Focus()
        End If
    End Sub

    Private Sub tb2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb2.DoubleClick
        Try
            If Not _ColumnFilter Is Nothing Then
                Dim ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(Me.Parent.Parent, Infragistics.Win.UltraWinGrid.UltraGrid)
                CObj(Me.ParentForm).FastFilterDoubleClickCell(ugGrid, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Space or Enter in the upper-bound editor asks the grid to leave edit mode through
    ''' AutoSizeEdit. Focus leaving can then run the Leave handler that commits the filter.
    ''' </summary>
    Private Sub tb2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tb2.KeyDown
        Try
            If e.KeyCode = Windows.Forms.Keys.Space Or e.KeyCode = Windows.Forms.Keys.Enter Or e.KeyCode = Windows.Forms.Keys.Enter Then
                If Not _ColumnFilter Is Nothing Then
                    CType(Me.Parent.Parent, Infragistics.Win.UltraWinGrid.UltraGrid).PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.AutoSizeEdit)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
