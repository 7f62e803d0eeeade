' Provides a two-box range editor for an Infragistics grid column filter. The left box holds the
' lower bound and the right box the upper bound. Setting ColumnFilter copies the column's data
' type and format, and these drive the keystroke checks. On Enter the boxes are filled from the
' filter's existing greater-or-equal and less-or-equal conditions. On Leave the text is parsed
' into a new And-joined filter; only when its text form differs from the current one are the grid
' filter's conditions replaced and the hosting form's AfterRowFilterChanged handler called.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Public Class ctlUgFilterNumeric

#Region "Properties"
  ''' <summary>
  ''' Setting a filter also overwrites ColumnDataType and ColumnFormat from its column, while
  ''' setting Nothing leaves them unchanged. The Enter, Leave, double-click and tb2 KeyDown handlers
  ''' all check this field and do nothing while it is Nothing.
  ''' </summary>
  Public Property ColumnFilter As UltraWinGrid.ColumnFilter
    Get
      Return _ColumnFilter
    End Get
    Set(value As UltraWinGrid.ColumnFilter)
      _ColumnFilter = value
      If Not _ColumnFilter Is Nothing Then
        _ColumnDataType = _ColumnFilter.Column.DataType
        _ColumnFormat = _ColumnFilter.Column.Format
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only tb_KeyPress and tb_TextChanged read this value; FilterConditions reads the column's type
  ''' directly, and a later ColumnFilter assignment replaces it.
  ''' </summary>
  Public Property ColumnDataType As Type
    Get
      Return _ColumnDataType
    End Get
    Set(value As Type)
      _ColumnDataType = value
    End Set
  End Property
  ''' <summary>
  ''' Any value other than Nothing switches off the per-keystroke parse checks.
  ''' </summary>
  Public Property ColumnFormat As String
    Get
      Return _ColumnFormat
    End Get
    Set(value As String)
      _ColumnFormat = value
    End Set
  End Property
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Construktor
  ''' </summary>
  Public Sub New()

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

  End Sub
#End Region

#Region "Methods"

  ''' <summary>
  ''' Legt das Backcolor und ForeColor fest
  ''' </summary>
  Private Sub ctlUgFilterNumeric_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    Try

      ' The colours are copied once, at load, so later colour changes on the control do not reach
      ' the boxes.
      tb1.BackColor = Me.BackColor
      tb2.BackColor = Me.BackColor
      tb1.ForeColor = Me.ForeColor
      tb2.ForeColor = Me.ForeColor
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Passt die Größe des Controls an
  ''' </summary>
  Private Sub ctrlBetween_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
    Try
      _tb1.Location = New System.Drawing.Point(0, 0)
      ' Each box gets half the width, rounded by CInt: a width of 200 gives 100 each with tb2
      ' starting at x = 100, while 101 gives 50.5, which rounds to even, so 50 each.
      _tb1.Size = New System.Drawing.Size(CInt(Me.Width / 2), Me.Height)
      _tb2.Location = New System.Drawing.Point(CInt(Me.Width / 2), 0)
      _tb2.Size = New System.Drawing.Size(CInt(Me.Width / 2), Me.Height)

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Zeigt das FastFilter Fenster an
  ''' </summary>
  Private Sub tb1_DoubleClick(sender As Object, e As System.EventArgs) Handles tb1.DoubleClick
    Try
      If Not _ColumnFilter Is Nothing Then
        ' The grid is reached as the parent of the parent; if the control sits elsewhere, the
        ' conversion throws and the empty Catch discards the error.
        Dim ug As UltraWinGrid.UltraGrid = Me.Parent.Parent
        ' CObj makes this a late-bound call, so any parent form exposing FastFilterDoubleClickCell
        ' with a grid and a Boolean argument will do.
        CObj(Me.ParentForm).FastFilterDoubleClickCell(ug, True)
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Zum nächsten Control springen
  ''' </summary>
  Private Sub tb1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles tb1.KeyDown
    Try
      ' Space and Enter both move focus to the upper-bound box, letting the user type the lower
      ' bound, then Space or Enter, then the upper bound.
      If e.KeyCode = Keys.Space Then
        tb2.Focus()
      ElseIf e.KeyCode = Keys.Enter Then
        tb2.Focus()
      End If
    Catch ex As Exception

    End Try
  End Sub
  ''' <summary>
  ''' Eingaben überprüfen
  ''' </summary>
  Private Sub tb1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles tb1.KeyPress
    ' _s1 is passed ByRef so tb_KeyPress can store tb1's text as it was before this keystroke.
    tb_KeyPress(sender, e, _s1)
  End Sub

  ''' <summary>
  ''' Beendet den Bearbeitungsmodus des Grids
  ''' </summary>
  Private Sub tb2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles tb2.KeyDown
    Try
      ' Space or Enter in the upper-bound box tells the grid to leave edit mode, ending range
      ' entry.
      If e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Enter Then
        If Not _ColumnFilter Is Nothing Then
          DirectCast(Me.Parent.Parent, UltraWinGrid.UltraGrid).PerformAction(UltraGridAction.ExitEditMode)
        End If
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Eingaben überprüfen
  ''' </summary>
  Private Sub tb2_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles tb2.KeyPress
    tb_KeyPress(sender, e, _s2)
  End Sub

  ''' <summary>
  ''' Zeigt dasFastFilterFenster an
  ''' </summary>
  Private Sub tb2_DoubleClick(sender As Object, e As System.EventArgs) Handles tb2.DoubleClick
    Try
      If Not _ColumnFilter Is Nothing Then
        Dim ug As UltraWinGrid.UltraGrid = Me.Parent.Parent
        CObj(Me.ParentForm).FastFilterDoubleClickCell(ug, True)
      End If
    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Setzt den Filter
  ''' </summary>
  Private Sub FilterConditions()
    Try
      ' A new filter is built instead of editing _ColumnFilter, so that it can be compared before
      ' the grid's filter is touched.
      Dim UltraGridColumnFilter As New UltraWinGrid.ColumnFilter(_ColumnFilter.Column, UltraWinGrid.FilterLogicalOperator.And)

      ' Von
      Dim s As String = _tb1.Text.Trim
      ' An empty box adds no condition. For Int16, Int32 or Double columns, text that fails to
      ' parse is dropped without notice, leaving that side open; for any other type the trimmed
      ' text goes in as a string compare value.
      If s.Length > 0 Then
        If _ColumnFilter.Column.DataType Is GetType(Int16) Then
          Dim ii As Int16
          If Int16.TryParse(s, ii) Then
            UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo, ii)
          End If
        ElseIf _ColumnFilter.Column.DataType Is GetType(Int32) Then
          Dim ii As Int32
          If Int32.TryParse(s, ii) Then
            UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo, ii)
          End If
        ElseIf _ColumnFilter.Column.DataType Is GetType(Double) Then
          ' Both "." and "," become the culture's number decimal separator before parsing, so
          ' "2.5" and "2,5" give the same value. Where that separator is ",", "2.5" is parsed as
          ' "2,5".
          s = s.Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
          s = s.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
          Dim ii As Double
          If Double.TryParse(s, ii) Then
            UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo, ii)
          End If
        Else
          UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo, s)
        End If
      End If

      ' bis 
      Dim s2 As String = _tb2.Text.Trim
      ' Mirrors the lower-bound block with LessThanOrEqualTo. Together the two bounds form an
      ' inclusive range: 5 and 10 on an Int32 column keep values 5 through 10.
      If s2.Length > 0 Then
        If _ColumnFilter.Column.DataType Is GetType(Int16) Then
          Dim ii As Int16
          If Int16.TryParse(s2, ii) Then
            UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo, ii)
          End If
        ElseIf _ColumnFilter.Column.DataType Is GetType(Int32) Then
          Dim ii As Int32
          If Int32.TryParse(s2, ii) Then
            UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo, ii)
          End If
        ElseIf _ColumnFilter.Column.DataType Is GetType(Double) Then
          s2 = s2.Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
          s2 = s2.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
          Dim ii As Double
          If Double.TryParse(s2, ii) Then
            UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo, ii)
          End If
        Else
          UltraGridColumnFilter.FilterConditions.Add(UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo, s2)
        End If
      End If

      Dim a1 As New UltraWinGrid.BeforeRowFilterChangedEventArgs(UltraGridColumnFilter)
      Dim a2 As New UltraWinGrid.AfterRowFilterChangedEventArgs(_ColumnFilter.Column, UltraGridColumnFilter)

      ' Comparing the text forms skips the update when nothing changed. Re-entering and leaving
      ' with the same 5 and 10 gives identical strings, so the conditions are not replaced and the
      ' form handler is not called.
      If CStr(GetColumnFilterString(UltraGridColumnFilter)) <> CStr(GetColumnFilterString(_ColumnFilter)) Then
        ' The filter object the grid already holds is cleared and refilled in place, with its
        ' logical operator set to And.
        _ColumnFilter.FilterConditions.Clear()
        _ColumnFilter.LogicalOperator = UltraGridColumnFilter.LogicalOperator
        For Each f1 As UltraWinGrid.FilterCondition In UltraGridColumnFilter.FilterConditions
          _ColumnFilter.FilterConditions.Add(f1)
        Next

        ' The hosting form is chosen by name prefix. A form whose name starts with neither prefix
        ' still gets the new conditions, but no handler call.
        If GetParentForm(Me).Name.StartsWith("frmData") Then
          DirectCast(GetParentForm(Me), frmData).UltraGrid1_AfterRowFilterChanged(DirectCast(GetParentForm(Me), frmData).UltraGrid1, a2)

        ElseIf GetParentForm(Me).Name.StartsWith("dlgData") Then
          DirectCast(GetParentForm(Me), dlgData).UltraGrid1_AfterRowFilterChanged(DirectCast(GetParentForm(Me), dlgData).UltraGrid1, a2)

        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Löscht den Inhalt
  ''' </summary>
  Public Sub Clear()
    Try
      ' Only the boxes are emptied; the grid filter keeps its conditions until the next Leave
      ' applies the empty boxes.
      _tb1.Text = ""
      _tb2.Text = ""
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Gibt den Filterstring zurück
  ''' </summary>
  ''' <param name="ugColumnFilter"></param>
  Private Function GetColumnFilterString(ugColumnFilter As UltraWinGrid.ColumnFilter)
    Dim ret As String = ""
    ' The check is on the field, not the argument, so while no filter is assigned the result is an
    ' empty string for any input.
    If Not _ColumnFilter Is Nothing Then

      For Each f1 As UltraWinGrid.FilterCondition In ugColumnFilter.FilterConditions
        If ret.Length > 0 Then
          ret &= String.Format(" {0} ", ugColumnFilter.LogicalOperator.ToString())
        End If
        ' Each condition is written as column key, operator name and value, joined by the logical
        ' operator, for example "Amount GreaterThanOrEqualTo 5 And Amount LessThanOrEqualTo 10".
        ret &= String.Format("{0} {1} {2}", f1.Column.Key, f1.ComparisionOperator.ToString(), f1.CompareValue.ToString())
      Next

    End If
    Return ret
  End Function


  ''' <summary>
  ''' Gibt nur das aktuelle Format zurück 
  ''' </summary>
  Private Sub tb_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef p As String)
    Try
      ' Behält folgende Zeichen
      If Char.IsControl(e.KeyChar) Then Exit Sub
      Dim t As TextBox = CType(sender, TextBox)
      Dim s As String = t.Text
      ' Through ByRef, p receives the box text from before this keystroke.
      p = s
      ' Builds the text as it would read after the keystroke: the selection is replaced by the
      ' typed character. For example, "12" with "2" selected and "5" typed gives "15".
      s = s.Remove(t.SelectionStart, t.SelectionLength)
      s = s.Insert(t.SelectionStart, e.KeyChar)

      ' Keystrokes are only checked when the column has no format. A lone minus sign is kept so
      ' that a negative bound can be started.
      If IsNothing(_ColumnFormat) And s.Length > 0 And s <> System.Globalization.NumberFormatInfo.CurrentInfo.NegativeSign Then
        If _ColumnDataType Is GetType(Short) Then
          Dim i As Short
          ' Setting Handled discards the character, so a key that would make the text unparseable
          ' never reaches the box. On a Short column, typing "8" after "3276" gives "32768", which
          ' overflows, so the key is rejected.
          e.Handled = Not Short.TryParse(s, i)
        ElseIf _ColumnDataType Is GetType(Integer) Then
          Dim i As Integer
          e.Handled = Not Integer.TryParse(s, i)
        ElseIf _ColumnDataType Is GetType(Double) Then
          Dim i As Double
          e.Handled = Not Double.TryParse(s, i)
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Gibt nur das aktuelle Format zurück 
  ''' </summary>
  Private Sub tb_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef p As String)
    ' Reverts the box to p when its whole text no longer parses as the column's type; an empty
    ' box, or a column with a format, is not checked. Unlike tb_KeyPress, this gives no exception
    ' for a lone minus sign.
    Try
      Dim ctrl As TextBox = CType(sender, TextBox)
      Dim s As String = ctrl.Text

      If IsNothing(_ColumnFormat) And s.Length > 0 Then
        If _ColumnDataType Is GetType(Short) Then
          Dim i As Short
          If Not Short.TryParse(s, i) Then
            ctrl.Text = p
          End If

        ElseIf _ColumnDataType Is GetType(Integer) Then
          Dim i As Integer
          If Not Integer.TryParse(s, i) Then
            ctrl.Text = p
          End If

        ElseIf _ColumnDataType Is GetType(Double) Then
          Dim i As Double
          If Not Double.TryParse(s, i) Then
            ctrl.Text = p
          End If

        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub


#End Region


  'Variablen
  Private _ColumnFilter As UltraWinGrid.ColumnFilter = Nothing
  Private _ColumnDataType As Type
  Private _ColumnFormat As String = Nothing
  ''' <summary>
  ''' Hold the last accepted text of tb1 and tb2. They are set on Enter and before each keystroke
  ''' that passes the control-character check.
  ''' </summary>
  Private _s1 As String = ""
  Private _s2 As String = ""

  Private Sub ctlUgFilterNumeric_Enter(sender As Object, e As EventArgs) Handles MyBase.Enter

    Try
      If IsNothing(_ColumnFilter) Then
        Exit Sub
      End If

      ' The boxes are cleared first so that a bound with no matching condition shows empty. If
      ' several conditions share an operator, the last one wins, and conditions with other
      ' operators are not shown.
      tb1.Text = ""
      tb2.Text = ""

      For Each f1 As UltraWinGrid.FilterCondition In _ColumnFilter.FilterConditions

        If f1.ComparisionOperator = UltraWinGrid.FilterComparisionOperator.GreaterThanOrEqualTo Then
          tb1.Text = f1.CompareValue
          _s1 = tb1.Text
        ElseIf f1.ComparisionOperator = UltraWinGrid.FilterComparisionOperator.LessThanOrEqualTo Then
          tb2.Text = f1.CompareValue
          _s2 = tb2.Text
        End If
      Next

    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try

  End Sub

  Private Sub ctlUgFilterNumeric_Leave(sender As Object, e As EventArgs) Handles MyBase.Leave
    Try
      If Not IsNothing(_ColumnFilter) Then
        ' Leaving the control is the step that applies the typed range to the grid's filter.
        FilterConditions()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
