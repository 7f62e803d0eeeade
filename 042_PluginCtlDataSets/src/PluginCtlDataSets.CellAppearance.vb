' Applies conditional formatting to a grid: each time a root-band row is initialized, every column
' listed in clsGlobal.DsLayCols.DicLay is tested against its list of rules, and the first rule
' that matches chooses a named appearance from the grid's DisplayLayout.Appearances. The rules
' come from that shared dictionary and the appearances from the grid's layout, so both must be
' filled before rows are initialized or the handler returns without touching any cell. Two helpers
' check and open the docked pane that hosts UltraGrid2, reloading data only when it was closed.
' The file also holds a small key/filename pair class and the event argument type that carries a
' feedback string and a plugin.
Imports Infragistics.Win.UltraWinTree
Imports GalsaRen
Imports MelneNor
Imports JalleLia
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports PluginIface.PluginCtlIface
Imports EvteVik
Imports Infragistics.Win


Partial Public Class PluginCtlDataSets
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Evaluates the rules column by column, and within a column in list order, so earlier rules take
  ''' priority: with rules "&gt;" "100" key A then "&gt;" "50" key B on an Int32 cell, 120 gets A,
  ''' 70 gets B and 30 gets neither, so its appearances are cleared.
  ''' </summary>
  Private Sub UltraGrid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
    Dim bAppSet As Boolean
    Dim strAppKey As String

    Try
      ' Only visible rows of the top band are styled; child-band rows keep whatever appearance
      ' they already have.
      If e.Row.Band.Hidden Then Exit Sub
      If e.Row.Band.Index <> 0 Then Exit Sub
      ' With no rules configured there is nothing to evaluate, and existing cell appearances are
      ' left as they are rather than reset.
      If clsGlobal.DsLayCols.DicLay.Count = 0 Then Exit Sub
      Dim UltraGrid1 As UltraGrid
      UltraGrid1 = sender
      ' Every rule resolves to a key in this collection, so an empty collection means no rule
      ' could be applied.
      If UltraGrid1.DisplayLayout.Appearances.Count = 0 Then Exit Sub

      ' Each dictionary key is used as a column key in the row, so a key naming a column the band
      ' lacks fails on the next line and lands in the catch, skipping the remaining columns of
      ' this row.
      For Each pair As KeyValuePair(Of String, List(Of LayColCellAppearance)) In clsGlobal.DsLayCols.DicLay
        Dim ultraCell As UltraGridCell = e.Row.Cells(pair.Key)

        ' Reset for each column so a match in one column never carries over to the next.
        bAppSet = False
        strAppKey = ""
        ' Exit For in any matching branch leaves only this inner loop, so the outer loop still
        ' goes on to the next column.
        For Each colCellAppearanceLocal As LayColCellAppearance In pair.Value
          ' A Compare value outside the listed operators matches no case, so that rule is simply
          ' passed over.
          Select Case colCellAppearanceLocal.Compare
            Case "="
              ' All value comparisons skip DBNull cells, so a null cell can only be matched by an
              ' "isnull" rule.
              If Not IsDBNull(ultraCell.Value) Then
                If ultraCell.Column.DataType Is GetType(DateTime) Then
                  Dim colDate As DateTime
                  ' The rule text is parsed with the current culture's date rules; if it does not
                  ' parse, bOk is False and the rule is skipped instead of raising an error.
                  Dim bOk As Boolean = DateTime.TryParse(colCellAppearanceLocal.Value, colDate)
                  ' The typed branches compare the cell object with a parsed value through late
                  ' binding; for column types other than DateTime, Int16, Int32 and Double, the
                  ' final ElseIf compares the cell directly with the rule's text.
                  If bOk AndAlso ultraCell.Value = colDate Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int16) Then
                  Dim colShort As Int16 = 0
                  Dim bOk As Boolean = Int16.TryParse(colCellAppearanceLocal.Value, colShort)
                  If bOk AndAlso ultraCell.Value = colShort Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int32) Then
                  Dim colInt As Int32 = 0
                  Dim bOk As Boolean = Int32.TryParse(colCellAppearanceLocal.Value, colInt)
                  If bOk AndAlso ultraCell.Value = colInt Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Double) Then
                  Dim colDouble As Double = 0
                  ' Commas become dots and the text is parsed with invariant culture, so "1,5" is
                  ' read as 1.5 whatever the machine's locale; "1.234,5" turns into "1.234.5",
                  ' fails to parse and the rule is skipped.
                  Dim bOk As Boolean = Double.TryParse(colCellAppearanceLocal.Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, colDouble)
                  If bOk AndAlso ultraCell.Value = colDouble Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Value = colCellAppearanceLocal.Value Then
                  bAppSet = True
                  strAppKey = colCellAppearanceLocal.AppearanceKey
                  Exit For
                End If
              End If
            ' The "<", "<=", ">", ">=" and "<>" cases repeat the "=" logic with only the operator
            ' changed, so a change to parsing or null handling has to be made in all six.
            Case "<"
              If Not IsDBNull(ultraCell.Value) Then
                If ultraCell.Column.DataType Is GetType(DateTime) Then
                  Dim colDate As DateTime
                  Dim bOk As Boolean = DateTime.TryParse(colCellAppearanceLocal.Value, colDate)
                  If bOk AndAlso ultraCell.Value < colDate Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int16) Then
                  Dim colShort As Int16 = 0
                  Dim bOk As Boolean = Int16.TryParse(colCellAppearanceLocal.Value, colShort)
                  If bOk AndAlso ultraCell.Value < colShort Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int32) Then
                  Dim colInt As Int32 = 0
                  Dim bOk As Boolean = Int32.TryParse(colCellAppearanceLocal.Value, colInt)
                  If bOk AndAlso ultraCell.Value < colInt Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Double) Then
                  Dim colDouble As Double = 0
                  Dim bOk As Boolean = Double.TryParse(colCellAppearanceLocal.Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, colDouble)
                  If bOk AndAlso ultraCell.Value < colDouble Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Value < colCellAppearanceLocal.Value Then
                  bAppSet = True
                  strAppKey = colCellAppearanceLocal.AppearanceKey
                  Exit For
                End If
              End If
            Case "<="
              If Not IsDBNull(ultraCell.Value) Then
                If ultraCell.Column.DataType Is GetType(DateTime) Then
                  Dim colDate As DateTime
                  Dim bOk As Boolean = DateTime.TryParse(colCellAppearanceLocal.Value, colDate)
                  If bOk AndAlso ultraCell.Value <= colDate Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int16) Then
                  Dim colShort As Int16 = 0
                  Dim bOk As Boolean = Int16.TryParse(colCellAppearanceLocal.Value, colShort)
                  If bOk AndAlso ultraCell.Value <= colShort Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int32) Then
                  Dim colInt As Int32 = 0
                  Dim bOk As Boolean = Int32.TryParse(colCellAppearanceLocal.Value, colInt)
                  If bOk AndAlso ultraCell.Value <= colInt Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Double) Then
                  Dim colDouble As Double = 0
                  Dim bOk As Boolean = Double.TryParse(colCellAppearanceLocal.Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, colDouble)
                  If bOk AndAlso ultraCell.Value <= colDouble Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Value <= colCellAppearanceLocal.Value Then
                  bAppSet = True
                  strAppKey = colCellAppearanceLocal.AppearanceKey
                  Exit For
                End If
              End If
            Case ">"
              If Not IsDBNull(ultraCell.Value) Then
                If ultraCell.Column.DataType Is GetType(DateTime) Then
                  Dim colDate As DateTime
                  Dim bOk As Boolean = DateTime.TryParse(colCellAppearanceLocal.Value, colDate)
                  If bOk AndAlso ultraCell.Value > colDate Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int16) Then
                  Dim colShort As Int16 = 0
                  Dim bOk As Boolean = Int16.TryParse(colCellAppearanceLocal.Value, colShort)
                  If bOk AndAlso ultraCell.Value > colShort Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int32) Then
                  Dim colInt As Int32 = 0
                  Dim bOk As Boolean = Int32.TryParse(colCellAppearanceLocal.Value, colInt)
                  If bOk AndAlso ultraCell.Value > colInt Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Double) Then
                  Dim colDouble As Double = 0
                  Dim bOk As Boolean = Double.TryParse(colCellAppearanceLocal.Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, colDouble)
                  If bOk AndAlso ultraCell.Value > colDouble Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Value > colCellAppearanceLocal.Value Then
                  bAppSet = True
                  strAppKey = colCellAppearanceLocal.AppearanceKey
                  Exit For
                End If
              End If
            Case ">="
              If Not IsDBNull(ultraCell.Value) Then
                If ultraCell.Column.DataType Is GetType(DateTime) Then
                  Dim colDate As DateTime
                  Dim bOk As Boolean = DateTime.TryParse(colCellAppearanceLocal.Value, colDate)
                  If bOk AndAlso ultraCell.Value >= colDate Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int16) Then
                  Dim colShort As Int16 = 0
                  Dim bOk As Boolean = Int16.TryParse(colCellAppearanceLocal.Value, colShort)
                  If bOk AndAlso ultraCell.Value >= colShort Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int32) Then
                  Dim colInt As Int32 = 0
                  Dim bOk As Boolean = Int32.TryParse(colCellAppearanceLocal.Value, colInt)
                  If bOk AndAlso ultraCell.Value >= colInt Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Double) Then
                  Dim colDouble As Double = 0
                  Dim bOk As Boolean = Double.TryParse(colCellAppearanceLocal.Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, colDouble)
                  If bOk AndAlso ultraCell.Value >= colDouble Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Value >= colCellAppearanceLocal.Value Then
                  bAppSet = True
                  strAppKey = colCellAppearanceLocal.AppearanceKey
                  Exit For
                End If
              End If
            ' "<>" also ignores DBNull cells, so a null value never counts as different from the
            ' rule value.
            Case "<>"
              If Not IsDBNull(ultraCell.Value) Then
                If ultraCell.Column.DataType Is GetType(DateTime) Then
                  Dim colDate As DateTime
                  Dim bOk As Boolean = DateTime.TryParse(colCellAppearanceLocal.Value, colDate)
                  If bOk AndAlso ultraCell.Value <> colDate Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int16) Then
                  Dim colShort As Int16 = 0
                  Dim bOk As Boolean = Int16.TryParse(colCellAppearanceLocal.Value, colShort)
                  If bOk AndAlso ultraCell.Value <> colShort Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Int32) Then
                  Dim colInt As Int32 = 0
                  Dim bOk As Boolean = Int32.TryParse(colCellAppearanceLocal.Value, colInt)
                  If bOk AndAlso ultraCell.Value <> colInt Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If

                ElseIf ultraCell.Column.DataType Is GetType(Double) Then
                  Dim colDouble As Double = 0
                  Dim bOk As Boolean = Double.TryParse(colCellAppearanceLocal.Value.Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, colDouble)
                  If bOk AndAlso ultraCell.Value <> colDouble Then
                    bAppSet = True
                    strAppKey = colCellAppearanceLocal.AppearanceKey
                    Exit For
                  End If


                ElseIf ultraCell.Value <> colCellAppearanceLocal.Value Then
                  bAppSet = True
                  strAppKey = colCellAppearanceLocal.AppearanceKey
                  Exit For
                End If

              End If
            ' Uses the VB Like operator on the cell's string form, so the rule value is a Like
            ' pattern with ?, * and # wildcards, not a SQL LIKE pattern.
            Case "like"
              If Not IsDBNull(ultraCell.Value) AndAlso ultraCell.Value.ToString() Like colCellAppearanceLocal.Value Then
                bAppSet = True
                strAppKey = colCellAppearanceLocal.AppearanceKey
                Exit For
              End If
            ' The only operator that can match a DBNull cell.
            Case "isnull"
              If IsDBNull(ultraCell.Value) Then
                bAppSet = True
                strAppKey = colCellAppearanceLocal.AppearanceKey
                Exit For
              End If
            ' Like "like", a null cell never matches "notlike", so null cells are neither like nor
            ' unlike any pattern.
            Case "notlike"
              If Not IsDBNull(ultraCell.Value) AndAlso Not ultraCell.Value.ToString() Like colCellAppearanceLocal.Value Then
                bAppSet = True
                strAppKey = colCellAppearanceLocal.AppearanceKey
                Exit For
              End If
            ' Matches any non-null value regardless of column type, which makes it a catch-all
            ' when placed last in a column's list.
            Case "notisnull"
              If Not IsDBNull(ultraCell.Value) Then
                bAppSet = True
                strAppKey = colCellAppearanceLocal.AppearanceKey
                Exit For
              End If
          End Select
        Next

        ' The same appearance goes to the normal, active and selected states, so the formatting
        ' stays visible when the cell is focused or selected.
        If bAppSet Then
          ultraCell.Appearance = UltraGrid1.DisplayLayout.Appearances(strAppKey)
          ultraCell.ActiveAppearance = UltraGrid1.DisplayLayout.Appearances(strAppKey)
          ultraCell.SelectedAppearance = UltraGrid1.DisplayLayout.Appearances(strAppKey)
        Else
          ' Clearing matters when a row is initialized again after its value changed, so a cell
          ' that no longer meets any rule loses its earlier formatting.
          ultraCell.Appearance = Nothing
          ultraCell.ActiveAppearance = Nothing
          ultraCell.SelectedAppearance = Nothing
        End If
      Next

    Catch ex As Exception
      ' Any failure, including a missing column or a late-bound comparison that cannot be made,
      ' shows the full exception and abandons the rest of this row.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Reports whether the pane holding UltraGrid2 is open; any exception while locating or reading
  ''' the pane is treated as not visible rather than passed on.
  ''' </summary>
  Private Function CtlFilesVisible() As Boolean
    Dim dockablePane As DockableControlPane

    Try
      dockablePane = UltraDockManager1.PaneFromControl(UltraGrid2)

      ' Closed is the dock manager's own state, so this reflects whether the pane was closed by
      ' the user or in code, not whether it is scrolled into view.
      Return Not dockablePane.Closed

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Opens and focuses the pane holding UltraGrid2, and loads data into it only if it was not
  ''' already open.
  ''' </summary>
  Private Sub CtlFilesShow()
    Dim bVisible As Boolean
    Dim dockablePane As DockableControlPane

    Try
      ' Visibility must be read before Show runs, because afterwards the pane is always open and
      ' the reload below would never happen.
      bVisible = CtlFilesVisible()
      dockablePane = UltraDockManager1.PaneFromControl(UltraGrid2)

      dockablePane.Show()
      dockablePane.Activate()

      ' Repeated calls while the pane is open therefore only bring it to the front and do not
      ' reload from _Filename.
      If Not bVisible Then DataLoad(_Filename, True)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Pairs a key string with a file name; both fields start as empty strings, not Nothing, until
  ''' the constructor sets them.
  ''' </summary>
  Friend Class Keys
    Public Key As String = String.Empty
    Public Filename As String = String.Empty
    Public Sub New(strKey As String, strFilename As String)
      Key = strKey
      Filename = strFilename
    End Sub
  End Class

End Class
''' <summary>
''' Event arguments that carry a feedback message together with the plugin that raised it, exposed
''' through the IPluginEventArgs interface.
''' </summary>
Public Class PluginEventArgs
  Inherits EventArgs
  Implements IPluginEventArgs

  ''' <summary>
  ''' Starts as an empty string so Feedback never returns Nothing unless Nothing is assigned
  ''' explicitly.
  ''' </summary>
  Private _Feedback As String = String.Empty
  ''' <summary>
  ''' Stored as the concrete Plugin type even though the property exposes IPlugin.
  ''' </summary>
  Private _Plugin As Plugin

  Public Sub New(strFeedback As String, objPlugin As Plugin)
    _Feedback = strFeedback
    _Plugin = objPlugin
  End Sub

  Public Property Feedback As String Implements IPluginEventArgs.Feedback
    Get
      Return _Feedback
    End Get
    Set(value As String)
      _Feedback = value
    End Set
  End Property

  ''' <summary>
  ''' The getter returns the concrete instance widened to IPlugin; the setter narrows it back.
  ''' </summary>
  Public Property Plugin As IPlugin Implements IPluginEventArgs.Plugin
    Get
      Return _Plugin
    End Get
    Set(value As IPlugin)
      ' CType narrows to Plugin, so assigning an IPlugin implemented by any other class raises
      ' InvalidCastException, while Nothing is accepted.
      _Plugin = CType(value, Plugin)
    End Set
  End Property

End Class
