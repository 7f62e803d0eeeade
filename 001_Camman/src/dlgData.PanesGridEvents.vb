' Hosts the dialog's docked content panes, an update timer and the main grid's events. Each pane
' gets an empty Panel when it is initialized. The first time the pane is shown, its control is
' created, its layout is loaded and, when cam data is loaded, it is filled from _objCamFiles.
' GetCamFiles loads that file set only when it is first needed. The timer refreshes the file
' control and every plugin control by name. The grid handlers rewrite filter-row input, attach
' custom filter editors and apply character casing. The grid handlers share _intFilterClear, which
' MouseDown sets, to tell a clear-all click apart from ordinary filter edits.
Imports MelneNor
Imports JalleLia

Partial Public Class dlgData
  Inherits System.Windows.Forms.Form
  Implements PluginIface.IFrmData

#Region "Declarations"
#End Region 'Declarations

#Region "UltraDockManager"
#Region "Declarations"
#End Region 'Declarations

#Region "Methods"
  ''' <summary>
  ''' Docks the control to fill its panel, then restores its layout. A ctlFiles goes through its
  ''' typed LayoutLoad. A control whose name starts with "PluginCtl" gets a late-bound LoadLayout
  ''' call, because ctrl is declared as Object. Any other control only gets the Dock setting. Errors
  ''' are rethrown to the event handler that called this.
  ''' </summary>
  Private Sub CtrlLayoutLoad(ByVal ctrl As Object)
    Try
      ctrl.Dock = DockStyle.Fill
      If Not ctrl Is Nothing Then
        If TypeOf ctrl Is ctlFiles Then
          DirectCast(ctrl, ctlFiles).LayoutLoad()
        ElseIf ctrl.Name.StartsWith("PluginCtl") Then
          ctrl.LoadLayout()
        End If
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub   'CtrlLayoutLoad

  ''' <summary>
  ''' CtrlGet resolves the name. When no such control exists, the method returns quietly, so the
  ''' timer can ask for panes that are not open.
  ''' </summary>
  Private Sub CtrlUpdateByName(ByVal name As String)
    Try
      Dim ctrl As Control = Me.CtrlGet(name)

      If ctrl Is Nothing Then Exit Sub

      Me.CtrlUpdate(ctrl)
    Catch ex As Exception
      Throw
    End Try
  End Sub   'CtrlUpdateByName

  ''' <summary>
  ''' Fills one control from the current cam data. A ctlFiles gets the whole file set and a caption
  ''' that ends with the set's Filename. A plugin control gets one matching file at a time, and the
  ''' control's Tag remembers which file it was.
  ''' </summary>
  Private Sub CtrlUpdate(ByVal ctrl As Control)
    Try
      If Not ctrl Is Nothing Then
        If TypeOf ctrl Is ctlFiles Then
          ' The file set is loaded at most once, and only when cam data exists. After that, every
          ' control reuses _objCamFiles.
          If Not (_objCamData Is Nothing) And (_objCamFiles Is Nothing) Then Me.GetCamFiles()

          If IsNothing(_objCamFiles) Then
            Me.CtrlCaption(ctrl.Name, clsGlobal.Rm.GetString("CtlFiles_Text", "Dateien"))
          Else
            Me.CtrlCaption(ctrl.Name, String.Concat(clsGlobal.Rm.GetString("CtlFiles_Text", "Dateien"), String.Format(" - [{0}]", _objCamFiles.Filename)))
          End If
          With DirectCast(ctrl, ctlFiles)
            .CamFiles = _objCamFiles
            .SetFilenamePrefix(_objCamData)
          End With

        ElseIf ctrl.Name.StartsWith("PluginCtl") Then
          ' Stays empty unless a matching file is found, so the caption then ends in " - []" and
          ' the plugin receives an empty Filename.
          Dim strFilename As String = ""

          If Not (_objCamData Is Nothing) Then
            If (_objCamFiles Is Nothing) Then Me.GetCamFiles()

            If Not IsNothing(_objCamFiles) Then
              ' The plugin's registered Extensions select which files it can show.
              ' GetdicFileLikeSort returns them as a string-keyed dictionary.
              Dim strExtensions As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Extensions
              Dim dicFileLike As Dictionary(Of String, CamFile) = _objCamFiles.GetdicFileLikeSort(strExtensions, False)

              If dicFileLike.Count > 0 Then
                ' Tag holds the file that was last handed to this plugin. If Tag is empty or no
                ' longer a key in the list, the first entry's FullName is used. Otherwise the
                ' result of CamFiles.GetDicNextKey for the current Tag is used. For example, with
                ' Tag "" and three matches, the first match is chosen.
                If ctrl.Tag.ToString.Length = 0 OrElse Not dicFileLike.ContainsKey(ctrl.Tag) Then
                  Dim kvpFirstFile As KeyValuePair(Of String, CamFile) = dicFileLike.First

                  strFilename = kvpFirstFile.Value.FullName
                Else
                  strFilename = CamFiles.GetDicNextKey(dicFileLike, ctrl.Tag)
                End If

                ' Storing the chosen file in Tag gives the next update its starting point.
                ctrl.Tag = strFilename
              Else
                ' Clearing Tag makes the next update start again from the first matching file.
                ctrl.Tag = ""
              End If
            Else
              ctrl.Tag = ""
            End If
          Else
            ctrl.Tag = ""
          End If

          ' The caption registered for the plugin wins. When it is empty, the plugin instance's
          ' own caption is used instead.
          Dim PluginCtl As PluginIface.IPluginCtl = _pluginCtlServices.PluginCtlGet(ctrl.Name)
          Dim strCaption As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption

          If strCaption.Length = 0 Then strCaption = PluginCtl.Instance.Caption
          Me.CtrlCaption(ctrl.Name, String.Concat(strCaption, String.Format(" - [{0}]", strFilename)))
          ' Builds the string "/firmcodetype <n> /country <c>". For example, if
          ' LicenseFirmCodeType converts to 3 and Country is X, the result is "/firmcodetype 3
          ' /country X". Parameter is set before Filename.
          PluginCtl.Instance.Parameter = String.Concat("/firmcodetype ", CInt(clsGlobal.LicenseFirmCodeType), " /country ", clsGlobal.Country)
          PluginCtl.Instance.Filename = strFilename
          PluginCtl = Nothing
        End If
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub   'CtrlUpdate

  ''' <summary>
  ''' Empties every pane. It walks all docked control panes and the controls inside each pane's
  ''' Panel. A ctlFiles loses its CamFiles and gets its plain caption back. A plugin gets an empty
  ''' Filename and the same " - []" caption that CtrlUpdate produces when there is no file. Tag is
  ''' left untouched here. The DirectCast to Panel throws if a pane holds any other kind of control.
  ''' </summary>
  Private Sub CtrlsClear()
    Try
      Dim UltraDockManagerEnum As Infragistics.Win.UltraWinDock.DockableControlPaneEnumerator = Me.UltraDockManager1.ControlPanes.GetEnumerator
      While UltraDockManagerEnum.MoveNext
        Dim pnlDocked As Panel = DirectCast(UltraDockManagerEnum.Current.Control, Panel)
        Dim plnDockedEnum As IEnumerator = pnlDocked.Controls.GetEnumerator

        Try
          Do While plnDockedEnum.MoveNext
            Dim ctrl As Control = CType(plnDockedEnum.Current, Control)

            If Not ctrl Is Nothing Then
              If TypeOf ctrl Is ctlFiles Then
                Me.CtrlCaption(ctrl.Name, clsGlobal.Rm.GetString("CtlFiles_Text", "Dateien"))
                With DirectCast(ctrl, ctlFiles)
                  .CamFiles = Nothing
                End With
              ElseIf ctrl.Name.StartsWith("PluginCtl") Then
                Dim strFilename As String = ""
                Dim PluginCtl As PluginIface.IPluginCtl = _pluginCtlServices.PluginCtlGet(ctrl.Name)
                Dim strCaption As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption

                If strCaption.Length = 0 Then strCaption = PluginCtl.Instance.Caption
                Me.CtrlCaption(ctrl.Name, String.Concat(strCaption, String.Format(" - [{0}]", strFilename)))
                PluginCtl.Instance.Parameter = String.Concat("/firmcodetype ", CInt(clsGlobal.LicenseFirmCodeType), " /country ", clsGlobal.Country)
                PluginCtl.Instance.Filename = strFilename
                PluginCtl = Nothing
              End If
            End If
          Loop
        Finally
          ' The inner enumerator is disposed even if handling a control throws, because this runs
          ' in a Finally block.
          If TypeOf plnDockedEnum Is IDisposable Then DirectCast(plnDockedEnum, IDisposable).Dispose()
        End Try
      End While
    Catch ex As Exception
      Throw
    End Try
  End Sub   'CtrlsClear

  ''' <summary>
  ''' Only panes that were not created automatically are handled. A control pane without a control
  ''' gets a new Panel named "Panel_" plus the pane's Key and parented to the form. PaneDisplayed
  ''' later fills that empty Panel. A pane that has a control but an empty Key is made non-closable
  ''' and gets the "Optionen" caption.
  ''' </summary>
  Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
    Try
      If Not e.CreatedAutomatically Then
        If TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then
          Dim ctlPane As Infragistics.Win.UltraWinDock.DockableControlPane = DirectCast(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane)

          If ctlPane.Control Is Nothing Then
            Dim pnl As New Panel

            pnl.Name = String.Concat("Panel_", ctlPane.Key)
            pnl.Parent = Me
            ctlPane.Control = pnl
          ElseIf ctlPane.Key.Length = 0 Then
            ctlPane.Settings.AllowClose = Infragistics.Win.DefaultableBoolean.False
            ctlPane.Text = clsGlobal.Rm.GetString("DockableControlPane_Text", "Optionen")
          End If
        End If
      End If
    Catch ex As Exception
      ' Event handlers show errors in a message box, and the Ctrl helpers rethrow their errors to
      ' these handlers.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraDockManager1_InitializePane

  ''' <summary>
  ''' Creates the pane's control only the first time the pane is shown, while its Panel is still
  ''' empty. The control is added to the Panel first, so the fill docking in CtrlLayoutLoad has a
  ''' parent. The control is filled only when cam data exists and _IsToolClick is False. When
  ''' CtrlCreate returns Nothing for the pane's Key, the pane is closed.
  ''' </summary>
  Private Sub UltraDockManager1_PaneDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
    Try
      If Not e.Pane.Control Is Nothing Then
        ' The cast relies on InitializePane having given the pane a Panel.
        If CType(e.Pane.Control, Panel).Controls.Count = 0 Then
          Dim ctrl As Control

          ctrl = CtrlCreate(e.Pane.Key)
          If Not ctrl Is Nothing Then
            CType(e.Pane.Control, Panel).Controls.Add(ctrl)
            Me.CtrlLayoutLoad(ctrl)
            If Not (_objCamData Is Nothing) Then
              If Not _IsToolClick Then
                e.Pane.Activate()
                Me.CtrlUpdate(ctrl)
              End If
            End If
          Else
            e.Pane.Close()
          End If
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraDockManager1_PaneDisplayed

  ''' <summary>
  ''' Only a pane that is hidden and also Closed has its control removed through CtrlRemove. A pane
  ''' hidden without being closed keeps its control.
  ''' </summary>
  Private Sub UltraDockManager1_PaneHidden(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
    Try
      If e.Pane.Closed Then
        Me.CtrlRemove(e.Pane)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraDockManager1_PaneHidden
#End Region 'Methods
#End Region 'UltraDockManager


#Region "TimerUpdate"
#Region "Declarations"
#End Region 'Declarations

#Region "Methods"
  ''' <summary>
  ''' The tick stops the timer first, so it acts once per Start. The file set is loaded only when
  ''' there is cam data and at least one consumer, meaning the file control or a plugin. Then the
  ''' file control and every registered plugin are refreshed by name. Because plugins use their Tag,
  ''' each tick moves each plugin on by the GetDicNextKey step.
  ''' </summary>
  Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
    Try
      Me.TimerUpdate.Stop()
      If Not (_objCamData Is Nothing) Then
        If _CtlFiles IsNot Nothing OrElse _pluginCtlServices.PluginCtls.Count > 0 Then
          If (_objCamFiles Is Nothing) Then Me.GetCamFiles()
        End If
      End If
      Me.CtrlUpdateByName("CtlFiles")

      For Each kvpPluginCtl As KeyValuePair(Of String, PluginCtl) In _pluginCtlServices.PluginCtls
        Me.CtrlUpdateByName(kvpPluginCtl.Key)
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub 'TimerUpdate_Tick
#End Region 'Methods
#End Region 'TimerUpdate


#Region "UltraGrid"
#Region "Declarations"

#End Region 'Declarations

#Region "Methods"
  ''' <summary>
  ''' Applies the CharacterCasing stored for the column in the LayCol table to the edited cell. The
  ''' BeforeExitEditMode and AfterCellUpdate events are switched off while the value is rewritten,
  ''' so the rewrite does not re-enter this handler. The Finally block turns them back on, including
  ''' after the early exit when CharacterCasingCount is 0. Errors are swallowed.
  ''' </summary>
  Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
    Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = sender

    Try
      If clsGlobal.CharacterCasingCount = 0 Then Exit Sub

      uGrid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.BeforeExitEditMode, False)
      uGrid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.AfterCellUpdate, False)

      ' Rows.Find looks the column up by its Key. It returns Nothing for a column that is not
      ' listed, and the cell is then left as it is.
      Dim drLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(e.Cell.Column.Key)

      If Not IsNothing(drLayCol) Then
        ' The stored integer is cast to the .NET CharacterCasing enum, where 0 is Normal, 1 is
        ' Upper and 2 is Lower.
        Dim enumCharacterCasing As CharacterCasing = CInt(drLayCol.Item("CharacterCasing"))

        MelneNor.UGrid.CellValueCharacterCasing(e.Cell, enumCharacterCasing)
      End If
    Catch
    Finally
      uGrid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.BeforeExitEditMode, True)
      uGrid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.AfterCellUpdate, True)
    End Try
  End Sub   'UltraGrid1_AfterCellUpdate

  ''' <summary>
  ''' Restyles the newly active row, then refreshes the data that depends on it through DataRefresh.
  ''' </summary>
  Private Sub UltraGrid1_AfterRowActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
    Try
      MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
      Me.DataRefresh()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_AfterRowActivate

  Private Sub UltraGrid1_BeforeRowFilterChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowFilterChangedEventArgs) Handles UltraGrid1.BeforeRowFilterChanged
    Try
      ' A value of 1 means MouseDown saw the clear-all button. The new filter is then left exactly
      ' as the grid built it.
      If _intFilterClear = 1 Then Exit Sub

      'Wildcard am Anfang und Ende des Eintrags automatisch setzen?
      Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

      ' Only string columns are rewritten, and only the first condition's CompareValue is read.
      If e.NewColumnFilter.Column.DataType Is GetType(String) Then
        If e.NewColumnFilter.FilterConditions.Count > 0 Then
          Dim strValue As String

          strValue = e.NewColumnFilter.FilterConditions(0).CompareValue.ToString
          ' With frwBoth, "abc" becomes "%abc%" and "%abc" becomes "%abc%". With frwEnd, "abc"
          ' becomes "abc%". Any other mode leaves the value unchanged.
          If _FrmNcDataFilterRowWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth Then ' Wildcard Am Anfang und Ende?
            If Not strValue.StartsWith("%") Then strValue = String.Concat("%", strValue)
            If Not strValue.EndsWith("%") Then strValue = String.Concat(strValue, "%")
          ElseIf _FrmNcDataFilterRowWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwEnd Then ' Wildcard Am Ende?
            If Not strValue.EndsWith("%") Then strValue = String.Concat(strValue, "%")
          End If

          Dim Column As Infragistics.Win.UltraWinGrid.UltraGridColumn = e.NewColumnFilter.Column
          Dim ColumnFilter As Infragistics.Win.UltraWinGrid.ColumnFilter = e.NewColumnFilter
          Dim lstFilterText As List(Of String) = Nothing

          ' For columns listed in _FrmNcDataFilterSpecialCharFields,
          ' NcDataFilter.FilterSpecialCharFields looks up matching values through _dbDc, limited
          ' by _FrmNcDataFilterSpecialCharMaxResultCount. InsertPercents then changes strValue,
          ' although strValue is used below only when no list was returned.
          If MelneNor.Text.StrContainsVal(Column.Key, _FrmNcDataFilterSpecialCharFields) Then
            lstFilterText = NcDataFilter.FilterSpecialCharFields(_dbDc, Column.Key, strValue, _FrmNcDataFilterSpecialCharMaxResultCount)

            strValue = MelneNor.Text.InsertPercents(strValue)
          End If

          If Not ColumnFilter Is Nothing Then
            ' When a list comes back, the conditions are replaced by one Equals condition per
            ' value, joined with Or. An empty list therefore leaves the filter with no conditions.
            ' Without a list, a single Like condition on strValue replaces everything.
            If Not lstFilterText Is Nothing Then
              ColumnFilter.FilterConditions.Clear()
              For Each strText As String In lstFilterText
                Dim ColumnFilterCondition As New Infragistics.Win.UltraWinGrid.FilterCondition(Column, Infragistics.Win.UltraWinGrid.FilterComparisionOperator.Equals, strText)

                ColumnFilter.FilterConditions.Add(ColumnFilterCondition)
              Next
              ColumnFilter.LogicalOperator = Infragistics.Win.UltraWinGrid.FilterLogicalOperator.Or
            Else
              ColumnFilter.FilterConditions.Clear()
              ' Neue Filterbedingung Like %Text%
              Dim ColumnFilterCondition As New Infragistics.Win.UltraWinGrid.FilterCondition(Column, Infragistics.Win.UltraWinGrid.FilterComparisionOperator.Like, strValue)

              ColumnFilter.FilterConditions.Add(ColumnFilterCondition)
            End If
          End If
        End If    'If e.NewColumnFilter.FilterConditions.Count > 0 Then
      End If      'If e.NewColumnFilter.Column.DataType Is GetType(String) Then
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_BeforeRowFilterChanged

  ''' <summary>Sperren der Standard_ClearAllFilter Button Functions</summary>
  Private Sub UltraGrid1_BeforeClearAllFilterButtonClicked(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ClearAllFilterButtonClickedEventArgs) Handles UltraGrid1.BeforeClearAllFilterButtonClicked
    Try
      ' The event is switched off here and turned back on by
      ' UltraGrid1_AfterClearAllFilterButtonClicked.
      Me.UltraGrid1.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.BeforeClearAllFilterButtonClicked, False)

    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub ' UltraGrid1_BeforeClearAllFilterButtonClicked

  ''' <summary>Sperren der Standard_ClearAllFilter Button Functions</summary>
  Private Sub UltraGrid1_AfterClearAllFilterButtonClicked(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ClearAllFilterButtonClickedEventArgs) Handles UltraGrid1.AfterClearAllFilterButtonClicked
    Try
      ' The event is turned on again before FilterRowApply rebuilds the filter row.
      Me.UltraGrid1.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.BeforeClearAllFilterButtonClicked, True)

      'Filterrow versionsgemäß aufbauen
      Me.FilterRowApply(True)
    Catch ex As Exception
      MsgBox(ex.ToString)
    End Try
  End Sub ' UltraGrid1_AfterClearAllFilterButtonClicked


  ''' <summary>
  ''' Rebuilds the filter row after every filter change, except while a clear-all click is in
  ''' progress. A single column's clear, value 2, still rebuilds it.
  ''' </summary>
  Public Sub UltraGrid1_AfterRowFilterChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterRowFilterChangedEventArgs) Handles UltraGrid1.AfterRowFilterChanged
    Try
      If _intFilterClear <> 1 Then
        Me.FilterRowApply(True)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_AfterRowFilterChanged

  ''' <summary>
  ''' Selection changes restyle the active row and refresh the status strip text.
  ''' </summary>
  Private Sub UltraGrid1_AfterSelectChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
    Try
      MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
      Me.StatusStripText()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_AfterSelectChange

  Private Sub UltraGrid1_AfterSortChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.BandEventArgs) Handles UltraGrid1.AfterSortChange
    Try
      ' The status strip is refreshed after a sort change.
      Me.StatusStripText()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_AfterSortChange

  ''' <summary>
  ''' Attaches a custom editor to an Edit-style filter-row cell, but only while the cell has no
  ''' editor yet, so each cell gets one editor at most. Date columns get ctlUgFilterDatetime. Short,
  ''' Integer and Double columns get ctlUgFilterNumeric. Any other type keeps the grid's default
  ''' editor. The new control receives band 0's ColumnFilter for that column, wrapped in an
  ''' UltraControlContainerEditor. The sender is used late-bound.
  ''' </summary>
  Private Sub UltraGrid1_BeforeCellActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellActivate
    Try
      If e.Cell.Row.IsFilterRow AndAlso e.Cell.Column.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit Then
        If e.Cell.Column.DataType Is GetType(Date) Then
          If IsNothing(e.Cell.EditorComponent) Then
            Dim ctlFilterDatetime As New ctlUgFilterDatetime

            ctlFilterDatetime.BackColor = e.Cell.Appearance.BackColor
            ctlFilterDatetime.ColumnFilter = sender.DisplayLayout.Bands(0).ColumnFilters(e.Cell.Column)

            Dim objContainerEditor As New Infragistics.Win.UltraWinEditors.UltraControlContainerEditor

            objContainerEditor.EditingControl = ctlFilterDatetime
            e.Cell.EditorComponent = objContainerEditor
          End If
        ElseIf e.Cell.Column.DataType Is GetType(Short) Or e.Cell.Column.DataType Is GetType(Integer) Or e.Cell.Column.DataType Is GetType(Double) Then
          If IsNothing(e.Cell.EditorComponent) Then
            Dim ctlFilterNumeric As New ctlUgFilterNumeric

            ctlFilterNumeric.BackColor = e.Cell.Appearance.BackColor
            ctlFilterNumeric.ColumnFilter = sender.DisplayLayout.Bands(0).ColumnFilters(e.Cell.Column)

            Dim objContainerEditor As New Infragistics.Win.UltraWinEditors.UltraControlContainerEditor

            objContainerEditor.EditingControl = ctlFilterNumeric
            e.Cell.EditorComponent = objContainerEditor
          End If
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_BeforeCellActivate

  Private Sub UltraGrid1_BeforeRowFilterDropDownPopulate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowFilterDropDownPopulateEventArgs) Handles UltraGrid1.BeforeRowFilterDropDownPopulate
    Try
      ' Setting e.Handled replaces the grid's own dropdown content. A wait cursor stays for the
      ' whole fill, because the Using block wraps it.
      Using New MelneNor.WaitCursor
        e.Handled = True

        ' Clear the ValueList
        For i As Integer = e.ValueList.ValueListItems.Count - 1 To 0 Step -1
          e.ValueList.ValueListItems.RemoveAt(i)
        Next

        ' DataLoadUgFilterComboValueList fills the list, and the dropdown is then sized to the
        ' column's width.
        Me.DataLoadUgFilterComboValueList(e.Column, e.ValueList)
        e.ValueList.DropDownListWidth = e.Column.Width
        e.ValueList.DropDownListAlignment = Infragistics.Win.DropDownListAlignment.Default
      End Using
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_BeforeRowFilterDropDownPopulate

  Private Sub UltraGrid1_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid1.DoubleClickCell
    Try
      Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = sender

      ' A double click is handed to FastFilterDoubleClickCell with the flags True and False.
      Me.FastFilterDoubleClickCell(uGrid, True, False)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_DoubleClickCell

  Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
    Try
      ' Ctrl+A selects every row. Return is passed to UGrid.KeyDownReturn. Escape only sets
      ' _bolIsEscape for other code to read.
      If e.Control And e.KeyCode = Keys.A Then
        MelneNor.UGrid.SelectAll(Me.UltraGrid1)
      ElseIf e.KeyCode = Keys.Return Then
        Dim intConfirmReturn As Integer = UGrid.KeyDownReturn(sender, e)

        If intConfirmReturn = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then
        End If
      ElseIf e.KeyCode = Keys.Escape Then
        _bolIsEscape = True
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_KeyDown

  Private Sub UltraGrid1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraGrid1.KeyPress
    ' Key handling is shared through UltraGrid_KeyPress, called here with the flag True.
    Me.UltraGrid_KeyPress(sender, e, True)
  End Sub   'UltraGrid1_KeyPress

  Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
    ' Key releases are shared through UltraGrid_KeyUp.
    Me.UltraGrid_KeyUp(sender, e)
  End Sub   'UltraGrid1_KeyUp

  ''' <summary>
  ''' Hit-tests the element under the mouse before the grid handles the click. This sets
  ''' _intFilterClear ahead of the filter events that the click then raises.
  ''' </summary>
  Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
    Try
      Dim uiElement As Infragistics.Win.UIElement

      uiElement = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.UIElement.LastElementEntered
      If uiElement Is Nothing Then Exit Sub

      Dim objFilterClearButtonUIElement As Infragistics.Win.UltraWinGrid.FilterClearButtonUIElement

      ' GetAncestor also finds the clear button when the pointer is over one of its child
      ' elements.
      objFilterClearButtonUIElement = TryCast(uiElement.GetAncestor(GetType(Infragistics.Win.UltraWinGrid.FilterClearButtonUIElement)), Infragistics.Win.UltraWinGrid.FilterClearButtonUIElement)
      If Not objFilterClearButtonUIElement Is Nothing Then
        ' 1 marks the clear-all button, 2 a column's clear button. UltraGrid1_MouseUp puts the
        ' value back to 0 when the click ends.
        If IsNothing(objFilterClearButtonUIElement.Column) Then
          _intFilterClear = 1
        Else
          _intFilterClear = 2
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub   'UltraGrid1_MouseDown
#End Region 'Methods
#End Region 'UltraGrid


#Region "Neu im Object Browser"
#Region "Declarations"
#End Region 'Declarations
#End Region 'Neu im Object Browser
End Class 'dlgData
