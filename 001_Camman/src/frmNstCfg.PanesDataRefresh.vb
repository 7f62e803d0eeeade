' Keeps the form's docked panes in step with the grid's active row. Activating a row runs
' DataRefresh, which filters or positions the detail view, rebuilds CamData from the row and its
' Machine row, and restarts TimerUpdate. When the timer ticks, it scans the CAM files once and
' then updates the file pane and each plugin pane by name. Panes get an empty Panel when
' initialized, get their control only when first displayed, and lose it when closed. _objCamData
' and _objCamFiles are shared state: DataLoadDetail clears both, and CtrlUpdate or the tick reload
' the file list lazily.
Imports System.Data.Common
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.Misc
Imports QuadaVo
Imports System.IO
Imports MelneNorSettings
Imports PluginIface
Imports SettingsIface
Imports MelneNorResources
Imports MelneNorIniFile
Imports PrilaTix


Partial Public Class frmNstCfg
  Inherits System.Windows.Forms.Form
  Implements IFrmData

#Region "Members"

#End Region


#Region "Ctrl"
  ''' <summary>
  ''' Fills one pane control from the current CamData. The file pane gets the whole CamFiles list,
  ''' while a plugin pane gets one file chosen by its configured extensions. If DataLoadDetail
  ''' cleared the file list while a row is active, the list is read again here.
  ''' </summary>
  Private Sub CtrlUpdate(ctrl As Control)
    Try
      If ctrl Is Nothing Then Exit Sub

      'Dateinamen stehen hier nicht fest, sondern anhand der Filenamen und der Anzahl
      'der Unterverzeichnisse. Die Namen setzen sich aus der Position und einem
      'Pluginkey zusammen.
      If TypeOf ctrl Is ctlFiles Then
        ' Both operands are evaluated (And, not AndAlso). The list is loaded only when a row has
        ' CamData but no file list yet.
        If _objCamData IsNot Nothing And _objCamFiles Is Nothing Then
          GetCamFiles()
        End If
        If IsNothing(_objCamFiles) Then
          CtrlCaption(ctrl.Name, Rm.GetString("CtlFiles_Text", "Dateien"))
        Else
          CtrlCaption(ctrl.Name, Rm.GetString("CtlFiles_Text", "Dateien") & String.Format(" - [{0}]", _objCamFiles.Filename))
        End If
        'IPluginCtl setzen
        With CType(ctrl, ctlFiles)
          .CamFiles = _objCamFiles
          .SetFilenamePrefix(_objCamData)
        End With

      ElseIf ctrl.Name.StartsWith("PluginCtl") Then
        Dim strFilenameView As String = ""

        If _objCamData IsNot Nothing Then
          If _objCamFiles Is Nothing Then
            GetCamFiles()
          End If
          If IsNothing(_objCamFiles) = False Then
            Dim strExt1 As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Extensions
            Dim dicExt1 As Dictionary(Of String, CamFile) = _objCamFiles.GetdicFileLikeSort(strExt1, False)
            ' The Tag holds the file shown last, so repeated updates step through the matching
            ' files. An empty or unknown Tag starts again at the first entry; a known one moves to
            ' the key after it through GetDicNextKey.
            If dicExt1.Count > 0 Then

              'Extensions müssen abgegrast werden
              If ctrl.Tag.ToString.Length = 0 OrElse Not dicExt1.ContainsKey(CType(ctrl.Tag, String)) Then
                'Den ersten Eintrag holen
                Dim objElement As KeyValuePair(Of String, CamFile) = dicExt1.First
                strFilenameView = objElement.Value.FullName
              Else
                strFilenameView = CamFiles.GetDicNextKey(dicExt1, CType(ctrl.Tag, String))
              End If
              ' Stored so the next call can advance from this file. Every path without a match
              ' clears it, so the next call starts at the first entry.
              ctrl.Tag = strFilenameView
            Else
              ctrl.Tag = ""
            End If
          Else
            ctrl.Tag = ""
          End If

        Else
          ctrl.Tag = ""
        End If


        'IPluginCtl setzen
        Dim obj As IPluginCtl = _pluginCtlServices.PluginCtlGet(ctrl.Name)
        ' The configured caption wins; an empty one falls back to the caption the plugin instance
        ' reports.
        Dim strCaption As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption
        If strCaption.Length = 0 Then
          strCaption = obj.Instance.Caption
        End If

        CtrlCaption(ctrl.Name, strCaption & String.Format(" - [{0}]", strFilenameView))
        ' Unlike NstCtrlsUpdate and the tool click, no "/open" switch is passed here.
        obj.Instance.Parameter = "/firmcodetype " & LicenseFirmCodeType & " /country " & Country
        obj.Instance.Filename = strFilenameView

        obj = Nothing

      End If
    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Walks every docked pane's Panel and blanks what CtrlUpdate filled in. The file pane loses its
  ''' list, and plugin panes keep their caption with empty brackets "[]" and get an empty filename.
  ''' The cast to Panel relies on InitializePane having given each pane a Panel.
  ''' </summary>
  Private Sub CtrlsClear()
    Try
      For Each objPane As Infragistics.Win.UltraWinDock.DockableControlPane In UltraDockManager1.ControlPanes
        Dim objPanel As Panel = CType(objPane.Control, Panel)
        For Each ctrl As Control In objPanel.Controls
          If ctrl Is Nothing Then Continue For

          'Dateinamen stehen hier nicht fest, sondern anhand der Filenamen und der Anzahl
          'der Unterverzeichnisse. Die Namen setzen sich aus der Position und einem
          'Pluginkey zusammen.
          If TypeOf ctrl Is ctlFiles Then
            CtrlCaption(ctrl.Name, Rm.GetString("CtlFiles_Text", "Dateien"))
            CType(ctrl, ctlFiles).CamFiles = Nothing

          ElseIf ctrl.Name.StartsWith("PluginCtl") Then
            Dim strFilenameView As String = ""

            'IPluginCtl setzen
            Dim obj As IPluginCtl = _pluginCtlServices.PluginCtlGet(ctrl.Name)
            Dim strCaption As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption
            If strCaption.Length = 0 Then
              strCaption = obj.Instance.Caption
            End If

            CtrlCaption(ctrl.Name, strCaption & String.Format(" - [{0}]", strFilenameView))
            obj.Instance.Parameter = "/firmcodetype " & LicenseFirmCodeType & " /country " & Country
            obj.Instance.Filename = strFilenameView

            obj = Nothing

          End If
        Next
      Next

    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Builds its own CamData and CamFiles from drD instead of the form's shared fields, so the
  ''' active-row state is left as it is. The Machine value is looked up by primary key; a missing
  ''' machine gives Nothing, which is passed on to CamData. Captions are prefixed with strText, e.g.
  ''' "A1" gives "A1/Dateien - [name]".
  ''' </summary>
  Public Sub NstCtrlsUpdate(strText As String, ByRef drD As DataRow)
    Try
      Dim nstCamData As CamData = Nothing
      Dim nstCamFiles As CamFiles = Nothing
      Dim strMachine As String = CStr(drD("Machine"))
      Dim drM As DataRow = _objDs.Tables("Machine").Rows.Find(strMachine)

      nstCamData = New CamData(Country, drD, drM)
      nstCamFiles = New CamFiles(nstCamData, Depth, FileSearchMode)

      If _CtlFiles IsNot Nothing Then
        With _CtlFiles
          .CamFiles = nstCamFiles
          .SetFilenamePrefix(nstCamData)
          If IsNothing(nstCamFiles) Then
            CtrlCaption(_CtlFiles.Name, strText & "/" & Rm.GetString("CtlFiles_Text", "Dateien"))
          Else
            CtrlCaption(_CtlFiles.Name, strText & "/" & Rm.GetString("CtlFiles_Text", "Dateien") & String.Format(" - [{0}]", nstCamFiles.Filename))
          End If
        End With
      End If

      ' Only plugin panes whose key contains "View" are filled. Each gets the first file matching
      ' its instance's extensions (sort flag True), or an empty name if none match, and is told to
      ' open it.
      For Each kvp As KeyValuePair(Of String, PluginCtl) In CType(_pluginCtlServices.PluginCtls, Dictionary(Of String, PluginCtl))
        If Not kvp.Key.Contains("View") Then Continue For

        Dim strFilename As String = ""

        Dim strExt As String = kvp.Value.Instance.Extentions
        Dim dicExt As Dictionary(Of String, CamFile) = nstCamFiles.GetdicFileLikeSort(strExt, True)
        If dicExt.Count > 0 Then
          Dim objFirst As KeyValuePair(Of String, CamFile) = dicExt.First
          strFilename = objFirst.Value.FullName
        End If

        With kvp.Value
          CtrlCaption(.Instance.Name, strText & "/" & .Instance.Caption & String.Format(" - [{0}]", strFilename))

          .Instance.Parameter = "/firmcodetype " & LicenseFirmCodeType & " /country " & Country & " /open"
          .Instance.Filename = strFilename
        End With

      Next

    Catch ex As Exception
      ' Errors are shown here, whereas CtrlUpdate and CtrlsClear rethrow them to their caller.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub
  ''' <summary>
  ''' Counterpart of NstCtrlsUpdate: it keeps the strText prefix but drops the file list, the
  ''' filename and the "/open" switch for the same panes.
  ''' </summary>
  Public Sub NstCtrlsClear(strText As String)
    Try

      If _CtlFiles IsNot Nothing Then
        CtrlCaption(_CtlFiles.Name, strText & "/" & Rm.GetString("CtlFiles_Text", "Dateien"))
        _CtlFiles.CamFiles = Nothing
      End If

      For Each kvp As KeyValuePair(Of String, PluginCtl) In CType(_pluginCtlServices.PluginCtls, Dictionary(Of String, PluginCtl))
        If Not kvp.Key.Contains("View") Then Continue For

        With kvp.Value
          CtrlCaption(.Instance.Name, strText & "/" & .Instance.Caption)

          .Instance.Parameter = "/firmcodetype " & LicenseFirmCodeType & " /country " & Country
          .Instance.Filename = ""
        End With

      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub
#End Region

#Region "Events"
  ''' <summary>
  ''' Panes that the dock manager creates itself are skipped. A pane without a control gets an empty
  ''' Panel named after its key, and PaneDisplayed adds the real control later. A pane that has a
  ''' control but an empty key is given the options caption and cannot be closed.
  ''' </summary>
  Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
    Try
      If e.CreatedAutomatically Then Exit Sub
      If TypeOf e.Pane Is DockableControlPane Then
        Dim objPane As DockableControlPane = CType(e.Pane, DockableControlPane)
        If objPane.Control Is Nothing Then
          Dim objPanel As New System.Windows.Forms.Panel
          objPanel.Name = "Panel_" & objPane.Key
          objPanel.Parent = Me
          objPane.Control = objPanel
        Else
          Dim strKey As String = objPane.Key
          If strKey.Length = 0 Then
            objPane.Settings.AllowClose = Infragistics.Win.DefaultableBoolean.False
            objPane.Text = Rm.GetString("DockableControlPane_Text", "Optionen")
          End If
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' Creates a pane's control only while its Panel is still empty, so later displays reuse it. If
  ''' CtrlCreate returns Nothing for the key, the pane is closed.
  ''' </summary>
  Private Sub UltraDockManager1_PaneDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
    Try
      If e.Pane.Control IsNot Nothing Then
        With CType(e.Pane.Control, Panel)
          If .Controls.Count = 0 Then
            Dim ctrl As Control = CtrlCreate(e.Pane.Key)
            If ctrl IsNot Nothing Then
              CType(e.Pane.Control, Panel).Controls.Add(ctrl)
              CtrlLayoutLoad(ctrl)

              ' Skipped during a tool click, whose handler sets the file itself; otherwise
              ' CtrlUpdate would pick its own file first.
              If _objCamData IsNot Nothing AndAlso Not _IsToolClick Then
                e.Pane.Activate()
                CtrlUpdate(ctrl)
              End If
            Else
              e.Pane.Close()
            End If
          End If
        End With
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Sub UltraDockManager1_PaneHidden(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
    Try
      ' The event also fires for panes that are only hidden. The control is removed only for a
      ' real close, and PaneDisplayed rebuilds it when the pane is shown again.
      If e.Pane.Closed Then
        CtrlRemove(e.Pane)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Runs once per start. DataRefresh stops and restarts the timer on every row activation, so
  ''' quick row changes lead to a single file scan after the last one.
  ''' </summary>
  Private Sub TimerUpdate_Tick(sender As Object, e As EventArgs) Handles TimerUpdate.Tick
    Try
      'Timer deaktivieren
      Me.TimerUpdate.Stop()

      If _objCamData IsNot Nothing Then
        If _objCamFiles Is Nothing Then
          ' The scan is skipped when neither a file pane nor any plugin pane exists to show it.
          If _CtlFiles IsNot Nothing OrElse _pluginCtlServices.PluginCtls.Count > 0 Then
            GetCamFiles()
          End If
        End If
      End If

      CtrlUpdateByName("CtlFiles")
      For Each kvp As KeyValuePair(Of String, PluginCtl) In CType(_pluginCtlServices.PluginCtls, Dictionary(Of String, PluginCtl))
        CtrlUpdateByName(kvp.Key)
      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
    Try
      ' A count of zero skips the layout-column lookup for every edit.
      If CharacterCasingCount = 0 Then Exit Sub

      'Werte in Grossbuchstaben umwandeln
      Dim strColNam As String = clsNst.GetLayColName(e.Cell.Column.Key)
      Dim drL As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColNam)
      If IsNothing(drL) = False Then
        Dim iCC As CharacterCasing = CType(CInt(drL("CharacterCasing")), CharacterCasing)
        UGrid.CellValueCharacterCasing(e.Cell, iCC)
      End If
    Catch ex As Exception

    End Try

  End Sub

  Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowActivate
    Try
      UGrid.ChangeActiveRowAppearance(sender, StA)
      DataRefresh()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region "Data"
  ''' <summary>
  ''' DataLoadDetail resets CamData before the timer restarts, so the tick works on the new row.
  ''' While _InAction is set, the timer stays stopped and the panes keep their content.
  ''' </summary>
  Private Sub DataRefresh() Implements PluginIface.IFrmData.DataRefresh
    Try
      Me.StatusStripText()
      Me.DataLoadDetail()

      With TimerUpdate
        .Stop()
        If _InAction = False Then
          .Start()
        End If
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Refreshes only the active grid row, using its Filename cell. Rows that are not data rows are
  ''' ignored.
  ''' </summary>
  Private Sub DataRowRefresh2()
    Try

      Dim objRow As UltraGridRow = Me.UltraGrid1.ActiveRow
      If IsNothing(objRow) = True Then Exit Sub

      If objRow.IsDataRow = False Then Exit Sub

      Dim strFilename As String = CType(objRow.Cells("Filename").Value, String)
      DataRowRefresh(strFilename)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Reloads one NestCfgOrd row from the database and merges it into the dataset without marking it
  ''' as changed. The query joins each configuration order to the NcData row of its part file and of
  ''' its order file. It keeps only the rows of the current workstation and user with the given
  ''' order filename.
  ''' </summary>
  Private Sub DataRowRefresh(strFilename As String) Implements IFrmData.DataRowRefresh
    Dim dbCmd As DbCommand
    Dim dbRead As DbDataReader = Nothing

    Dim dbCnn As DbConnection = _pf.CreateConnection
    dbCnn.ConnectionString = _cnnStr

    Dim strColumns As String = _objDs.GetStrDataColumns("NCDATA", "")
    Dim strSqlCommand As String = "SELECT " + clsGlobal.DsNcData.GetStrDataColumns("NESTCFGORD", "n") + ", " + strColumns + " FROM (NestCfgOrd AS n INNER JOIN NcData AS d ON n.CfgOrdPrtFilename = d.Filename) INNER JOIN NcData AS o ON n.CfgOrdFilename = o.Filename " +
      "WHERE (((n.CfgOrdWsId)=@CfgOrdWsId) AND ((n.CfgOrdUserId)=@CfgOrdUserId)) AND o.Filename=@FILENAME"
    dbCmd = dbCnn.CreateCommand
    dbCmd.CommandText = strSqlCommand

    'Hinzufügen der Parameter
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CfgOrdWsId", DbType.String, 50, _WsId))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@CfgOrdUserId", DbType.String, 50, _UserId))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225, strFilename))

    Dim objValues As Object() = Nothing
    Try
      If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
      clsDbPf.CommandFix(dbCmd)
      dbRead = dbCmd.ExecuteReader
      ' If several rows match, each read overwrites the array, so the last row is kept.
      Do While dbRead.Read

        ReDim objValues(dbRead.FieldCount - 1)
        dbRead.GetValues(objValues)
      Loop
    Finally
      ' Runs on success and on error, so the reader and connection are closed before any exception
      ' leaves the method.
      If dbRead IsNot Nothing Then dbRead.Close()
      If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
    End Try

    ' When no row matches, the dataset is left unchanged.
    If objValues Is Nothing = False Then
      Dim objRowNew As DataRow = _objDs.Tables("NestCfgOrd").NewRow
      objRowNew.ItemArray = objValues
      ' Looked up by the table's primary key using the filename. A missing row is added, and an
      ' existing one is overwritten only if a column value differs.
      Dim dr As DataRow = _objDs.Tables("NestCfgOrd").Rows.Find(strFilename)
      If dr Is Nothing Then
        _objDs.Tables("NestCfgOrd").BeginLoadData()
        ' LoadDataRow with True, followed by AcceptChanges, leaves the row Unchanged, so it does
        ' not count as a pending edit.
        _objDs.Tables("NestCfgOrd").LoadDataRow(objValues, True)
        _objDs.Tables("NestCfgOrd").EndLoadData()
        _objDs.Tables("NestCfgOrd").AcceptChanges()
      Else
        If DataRowComparer.Default.Equals(dr, objRowNew) = False Then
          dr.ItemArray = objValues
          ' Accepting the changes keeps the refreshed row Unchanged.
          dr.AcceptChanges()
        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' Syncs the detail view to the active grid row and rebuilds the shared CamData for it. Plugin
  ''' events are switched off meanwhile, and the Finally block turns them back on, also after each
  ''' early Exit Sub.
  ''' </summary>
  Private Sub DataLoadDetail()
    Try
      Dim strFilename As String = FilenameGet()

      If _bl Is Nothing Then

        ' Without a binding list, the DataView is filtered by filename. Single quotes are doubled
        ' for the filter syntax, e.g. a'b.nc becomes 'a''b.nc'. An empty name, meaning no band-1
        ' row is active, matches only rows whose Filename is null.
        If strFilename.Length = 0 Then
          _dv.RowFilter = "Filename Is Null"
        Else
          _dv.RowFilter = "Filename = '" & strFilename.Replace("'", "''") & "'"
        End If
      Else
        _bl.Index = IndexGet()
      End If

      If _pluginCtlServices IsNot Nothing Then
        _pluginCtlServices.PluginCtlsEventsEnabled = False
      End If

      ' Cleared first, so every early exit below leaves no stale data for CtrlUpdate or the timer.
      _objCamData = Nothing
      _objCamFiles = Nothing
      Dim objRow As UltraGridRow = Me.UltraGrid1.ActiveRow
      If IsNothing(objRow) = True Then Exit Sub

      If objRow.IsDataRow = False Then Exit Sub

      ' Rows of the top band never build CamData.
      If objRow.Band.Index = 0 Then Exit Sub

      'Die anderen Controls neuladen
      Dim dr As DataRow = CType(objRow.ListObject, DataRowView).Row
      ' A row without a machine gives no CamData, so the panes show no files.
      If IsDBNull(dr("Machine")) Then Exit Sub

      'CamData herstellen
      Dim strMachine As String = CStr(dr("Machine"))
      Dim drM As DataRow = _objDs.Tables("Machine").Rows.Find(strMachine)
      _objCamData = New CamData(Country, dr, drM)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally

      If _pluginCtlServices IsNot Nothing Then
        _pluginCtlServices.PluginCtlsEventsEnabled = True
      End If
    End Try
  End Sub
  Public Sub DataRowsRefresh() Implements PluginIface.IFrmData.DataRowsRefresh
    Try
      UseWaitCursor = True

      Me.DataLoad()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      UseWaitCursor = False

    End Try
  End Sub

  ''' <summary>
  ''' Only a data row of band 1 reports a filename; in every other case the result is an empty
  ''' string.
  ''' </summary>
  Public Function FilenameGet() As String Implements PluginIface.IFrmData.FilenameGet
    Dim objRow As UltraGridRow = Me.UltraGrid1.ActiveRow
    If IsNothing(objRow) = True Then Return ""
    If objRow.IsDataRow = False Then Return ""
    If objRow.Band.Index <> 1 Then Return ""

    Return CType(objRow.Cells("Filename").Value, String)
  End Function

  ''' <summary>
  ''' Returns -1 when there is no active data row; otherwise it returns the row's index in its bound
  ''' list, which DataLoadDetail assigns to _bl.Index.
  ''' </summary>
  Public Function IndexGet() As Integer
    Dim objRow As UltraGridRow = Me.UltraGrid1.ActiveRow
    If IsNothing(objRow) = True Then Return -1
    If objRow.IsDataRow = False Then Return -1

    Return objRow.ListIndex
  End Function

  Public Function FilenameSet(ByVal strFilename As String) As Boolean Implements PluginIface.IFrmData.FilenameSet
    Return False
  End Function

#End Region

#Region "Menu"
  ''' <summary>
  ''' Chooses a context menu from the grid element under the mouse and its band. The band index is
  ''' stored in _BandIndex, or 0 when the element has no band.
  ''' </summary>
  Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
    Try
      Dim objGrid As UltraGrid = CType(sender, UltraGrid)
      Dim objE As UIElement = objGrid.DisplayLayout.UIElement.LastElementEntered
      If objE Is Nothing Then Exit Sub

      Dim objBand As UltraGridBand = CType(objE.GetContext(GetType(UltraGridBand)), UltraGridBand)
      Dim objColHead As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(objE.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
      If objBand IsNot Nothing Then
        _BandIndex = objBand.Index
      Else
        _BandIndex = 0
      End If

      Dim objCell As UltraGridCell = CType(objE.GetContext(GetType(UltraGridCell)), UltraGridCell)
      'Bedingung wegen FindReplace
      If objCell Is Nothing Then
        ' Leaves edit mode when the click is outside a cell, so the edit-mode check below does not
        ' block the menu.
        objGrid.PerformAction(UltraGridAction.ExitEditMode)
      End If
      ' A click while a data cell is being edited is left to the editor, and no menu is shown.
      If IsNothing(objGrid.ActiveCell) = False Then
        If objGrid.ActiveCell.IsDataCell AndAlso objGrid.ActiveCell.IsInEditMode Then
          Exit Sub
        End If
      End If


      ' Check if the right mouse button is pressed
      If TypeOf objE Is RowSelectorHeaderUIElement Or TypeOf objE Is RowColRegionIntersectionUIElement Then
        ' A right click on the header corner shows the property menu of band 0, 1 or 2; other
        ' bands get none.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
          If _BandIndex = 0 Then
            Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
          ElseIf _BandIndex = 1 Then
            Me.UltraToolbarsManager1.ShowPopup("MenuPopupPropertyOrd")
          ElseIf _BandIndex = 2 Then
            Me.UltraToolbarsManager1.ShowPopup("MenuPopupPropertySht")
          End If
        End If
      ElseIf TypeOf objE Is RowSelectorUIElement Then
        ' On a row selector, a right click shows the row menu for the active row's band, and a
        ' left click saves pending edits at once.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
          Dim objRow As UltraGridRow = objGrid.ActiveRow
          If IsNothing(objRow) = True Then Exit Sub
          If objRow.Band.Index = 0 Then
            Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
          ElseIf objRow.Band.Index = 1 Then
            Me.UltraToolbarsManager1.ShowPopup("MenuPopupRowsOrd")
          ElseIf objRow.Band.Index = 2 Then
            Me.UltraToolbarsManager1.ShowPopup("MenuPopupRowsSht")
          End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
          'Änderungen sofort richtig speichern
          DataSave()
        End If
      ElseIf TypeOf objE Is TextUIElement And objColHead IsNot Nothing Then
        ' A right click on a column header caption shows the column menu.
        If e.Button = Windows.Forms.MouseButtons.Right Then
          Me.UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Shows the plugin pane requested by the file pane and gives it the file from the event.
  ''' _IsToolClick stops PaneDisplayed from filling the pane by itself. The Finally block resets it,
  ''' also after the Exit Sub.
  ''' </summary>
  Private Sub _CtlFiles_ToolClick(sender As Object, e As ctlFilesEventArgs) Handles _CtlFiles.ToolClick
    Try
      ' Removes every "Tool", ignoring case, e.g. "PluginCtlTool1" gives "PluginCtl1". The
      ' stripped key is used to find the control, while CtrlShow gets the key unchanged.
      Dim strKey As String = Replace(e.Key, "Tool", "", 1, -1, CompareMethod.Text)

      'Ist mit Camfiles direkt kein Anzeigen des Files oder Dir verbunden, also wird ein
      'Ctl aktiviert oder geschlossen. Wird z. B. vom Plugincontrol angefordert, da das
      'Pluginctl nach der Aktivierung stumm ist.
      _IsToolClick = True

      If e.Key <> "" Then
        If e.Key.StartsWith("PluginCtl") Then
          CtrlShow(e.Key)

          Dim ctrl As Control = CtrlGet(strKey)
          If ctrl Is Nothing Then Exit Sub

          'IPluginCtl setzen
          Dim obj As IPluginCtl = _pluginCtlServices.PluginCtlGet(ctrl.Name)
          Dim strCaption As String = _pluginCtlServices.PluginCtlInfos(ctrl.Name).Caption
          If strCaption.Length = 0 Then
            strCaption = obj.Instance.Caption
          End If

          CtrlCaption(ctrl.Name, strCaption & String.Format(" - [{0}]", e.File))
          ' Passes "/open" with e.File, as NstCtrlsUpdate does for its files.
          obj.Instance.Parameter = "/firmcodetype " & LicenseFirmCodeType & " /country " & Country & " /open"
          obj.Instance.Filename = e.File

          obj = Nothing
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      _IsToolClick = False
    End Try
  End Sub

  ''' <summary>
  ''' The grid is initialized again only when ResetLayoutUg2 returns True.
  ''' </summary>
  Private Sub ResetLayoutUg()
    Try
      If ResetLayoutUg2(True) Then
        UltraGridInit2()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub


#End Region

End Class
