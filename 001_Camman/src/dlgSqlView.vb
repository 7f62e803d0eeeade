' Shows the rows of a table or SELECT statement in an editable grid and lets the user mark which
' column is the value member and which is the display member. Load builds the toolbar manager,
' creates the DataTable, fills it through DataLoad, then binds the grid and labels the member
' columns. That order matters because the grid settings and the captions depend on the filled
' schema. Right-clicking a column header stores its key and opens a popup whose tools reassign the
' members and relabel the headers. OK writes pending edits back through the shared data adapter,
' and closing saves layout and toolbar state.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports BrariTro

Public Class dlgSqlView
  ''' <summary>
  ''' Created at the end of UltraTbsMngInit from the toolbar manager and kept for the life of the
  ''' form.
  ''' </summary>
  Private _UTbsMngEvent As MelneNor.UTbsMngEvent

  Private _strCnnStr As String = ""
  ''' <summary>
  ''' The grid's data source: created in Load, filled by DataLoad, written back by DataSave and
  ''' disposed in FormClosing.
  ''' </summary>
  Private _objDs As DataTable
  ''' <summary>
  ''' Kept from DataLoad to DataSave; it has insert, update and delete commands only when the loaded
  ''' table has a primary key.
  ''' </summary>
  Private _objDa As System.Data.Common.DbDataAdapter = Nothing
  ''' <summary>
  ''' Kept so DataSave can reuse the same provider factory and connection string that DataLoad used.
  ''' </summary>
  Private _dbDc As BrariTro.BrariTroCls = Nothing
  ''' <summary>
  ''' Key of the column header last right-clicked; the popup member tools in ToolClick act on it.
  ''' </summary>
  Private _strLastColumnName As String = ""

  Public Property strColumnName() As String = ""
  Public Property strColumnCaption() As String = ""
  Public Property strDataSource() As String = ""
  ''' <summary>
  ''' DataLoad replaces a name that matches no column with the first column's name, and the popup
  ''' tools change it, so after the dialog the property returns the chosen column.
  ''' </summary>
  Public Property strValueMember() As String = ""
  Public Property strDisplayMember() As String = ""

#Region "Form Event Methods"
  ''' <summary>
  ''' DataSave rethrows its errors, so a failed save skips setting DialogResult and closing; the
  ''' message shows and the dialog stays open with its edits still pending.
  ''' </summary>
  Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Try
      DataSave()
      Me.DialogResult = DialogResult.OK
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Try
      Me.DialogResult = DialogResult.Cancel
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub dlgSqlView_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      ' The filter row height is stored under a key built from the form name, but only when layout
      ' saving is on.
      MelneNor.MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)
      With clsGlobal.StU
        If clsGlobal.LayoutSave Then
          .Item(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
        End If
      End With
      If Not clsGlobal.bolLayoutRemove Then
        If clsGlobal.LayoutSave Then
          ' Same file name that UltraTbsMngInit passes to UTbsMng.Init, so the toolbar layout
          ' written here belongs to this form.
          Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
          UltraToolbarsManager1.SaveAsXml(strFilename, True)
        End If
      End If
      _objDs.Dispose()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub dlgSqlView_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    Try
      Me.Icon = clsGlobal.Rm.GetIcon("ToolEdit")
      ' The title is formatted from strColumnCaption and strDataSource, so both must be set before
      ' the form loads.
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "SQL-Ansicht: {0} - [{1}]", strColumnCaption, strDataSource)

      Me.OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
      Me.Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
      MelneNor.MyForm.LayoutLoad(Me, clsGlobal.StU)

      UltraTbsMngInit()

      ' DataLoad clears and fills this table, so it has to exist before that call.
      _objDs = New DataTable()

      DataLoad()
      ' UltraGridInit binds after the fill so it can read the primary key, and UltraGridSetMember
      ' needs the bound columns of band 0.
      Call UltraGridInit()
      UltraGridSetMember()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region "Grid Methods"
  Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
    Try
      If e.Control And e.KeyCode = Keys.A Then
        '// Select all rows in the grid.
        MelneNor.UGrid.SelectAll(UltraGrid1)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
    Try
      ' LastElementEntered is the element under the mouse; GetContext finds the column header it
      ' belongs to, or returns Nothing.
      Dim element As Infragistics.Win.UIElement = CType(sender, UltraGrid).DisplayLayout.UIElement.LastElementEntered
      If element Is Nothing Then Return
      Dim ch As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(element.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)

      If TypeOf element Is RowSelectorUIElement Then
        If Not e.Button = Windows.Forms.MouseButtons.Right Then
          ' Any click except the right button on a row selector first commits the current cell
          ' edit to the DataTable.
          UltraGrid1.UpdateData()
        End If
      ElseIf Not ch Is Nothing Then
        If Not e.Button = Windows.Forms.MouseButtons.Right Then
          '// not in right button. do nothing
        Else
          ' Remembered because the popup tools apply to the column whose header was right-clicked,
          ' not to the active cell.
          _strLastColumnName = ch.Column.Key

          UltraToolbarsManager1.ShowPopup("MenuPopupCols")
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGridInit()
    Try
      With UltraGrid1
        .Dock = System.Windows.Forms.DockStyle.Fill
        .Text = ""

        .DisplayLayout.ViewStyle = ViewStyle.SingleBand
        .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
        ' Editing is allowed by default here and withdrawn below when the table has no primary
        ' key.
        .DisplayLayout.Override.AllowAddNew = AllowAddNew.TemplateOnBottom
        .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Undo Or AllowMultiCellOperation.Paste
        .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
        .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
        .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

        .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
        .DisplayLayout.Override.AllowColSizing = AllowColSizing.Synchronized
        .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
        .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
        .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
        .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
        .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

        ' A filter row whose only operator is Contains, filtering again as each filter cell
        ' changes.
        .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
        .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
        .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
        .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange

        MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
        .DataSource = _objDs

        ' Without a primary key DataLoad builds no write commands and DataSave returns early, so
        ' the grid is made read-only; edits could not be written back.
        If _objDs.PrimaryKey.Length = 0 Then
          .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
          .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
          .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
        End If

        MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
      End With

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "UltraTbsMng"
  Private Sub UltraTbsMngInit()
    Try
      ' Tools are defined by key; ToolClick dispatches on these same keys.
      Dim dicUTools As New Dictionary(Of String, MelneNor.cUT)
      dicUTools.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
      dicUTools.Add("ToolValueMember", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing))
      dicUTools.Add("ToolDisplayMember", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, Nothing))
      ' The popup MenuPopupCols, opened from MouseDown on a right-clicked header, holds the two
      ' member tools.
      dicUTools.Add("MenuPopupCols", New MelneNor.cUT(MelneNor.enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                        New List(Of MelneNor.cUTP)(New MelneNor.cUTP() _
                                {New MelneNor.cUTP("ToolValueMember", Infragistics.Win.DefaultableBoolean.True) _
                                ,New MelneNor.cUTP("ToolDisplayMember", Infragistics.Win.DefaultableBoolean.Default) _
                                })))
      Dim dicUBars As New Dictionary(Of String, MelneNor.cUB)
      dicUBars.Add("TbBar", New MelneNor.cUB(DockedPosition.Top, -1, -1, False, False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() _
                      {New MelneNor.cUTP("ToolValueMember", Infragistics.Win.DefaultableBoolean.True) _
                      ,New MelneNor.cUTP("ToolDisplayMember", Infragistics.Win.DefaultableBoolean.Default) _
                      ,New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)
                      })))
      Dim dicRibbon As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()
      Dim aToolbarsNotUsed As New List(Of String)(New String() {})
      Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
      MelneNor.UTbsMng.Init(UltraToolbarsManager1, dicUTools, dicUBars, dicRibbon, strFilename, aToolbarsNotUsed)
      MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
      UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
      ' The restore point captures the toolbars after definition and localization.
      UltraToolbarsManager1.CreateRestorePoint()
      _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds two ribbon tabs: one group with the two member tools and one group with the Customize
  ''' tool.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
    Dim dicRibbon As New Dictionary(Of String, MelneNor.cURT)
    'RibbonTabTool
    Dim dicRibbonTabTool As New Dictionary(Of String, MelneNor.cURTG)
    dicRibbonTabTool.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {New MelneNor.cUTP("ToolValueMember", Infragistics.Win.DefaultableBoolean.False) _
                                                                                                                  , New MelneNor.cUTP("ToolDisplayMember", Infragistics.Win.DefaultableBoolean.False) _
                                                                                                                  })))
    dicRibbon.Add("RibbonTabTool", New MelneNor.cURT(False, dicRibbonTabTool))
    'RibbonTabLayout
    Dim dicRibbonTabLayout As New Dictionary(Of String, MelneNor.cURTG)
    dicRibbonTabLayout.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False) _
                                                                                                                  })))
    dicRibbon.Add("RibbonTabLayout", New MelneNor.cURT(False, dicRibbonTabLayout))
    Return dicRibbon
  End Function
#End Region

#Region "DS Methods"
  ''' <summary>
  ''' Loads strDataSource into _objDs and prepares _objDa for writing back; errors are shown and the
  ''' form keeps loading with whatever the table holds.
  ''' </summary>
  Private Sub DataLoad()
    Dim objDbCnn As System.Data.Common.DbConnection = Nothing
    Try
      Me.UseWaitCursor = True
      _objDs.Clear()
      ' Connection string comes from the "DcCnn" setting in StA, with an empty default.
      Dim strCnnStr As String = CStr(clsGlobal.StA.Item("DcCnn", ""))
      _dbDc = New BrariTro.BrariTroCls(strCnnStr)
      _dbDc.Init()

      objDbCnn = _dbDc.Pf.CreateConnection()
      objDbCnn.ConnectionString = _dbDc.CnnStr
      If objDbCnn.State = ConnectionState.Closed Then objDbCnn.Open()
      Dim objDbCmd As System.Data.Common.DbCommand = _dbDc.Pf.CreateCommand()
      objDbCmd = _dbDc.Pf.CreateCommand()
      ' Only text beginning with "Select " at index 0 runs as a query; " Select a" with a leading
      ' space, or a plain table name, goes out as TableDirect.
      If Me.strDataSource.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
        objDbCmd.CommandType = System.Data.CommandType.Text
      Else
        '/// nur Tabellen
        objDbCmd.CommandType = System.Data.CommandType.TableDirect
      End If
      objDbCmd.CommandText = Me.strDataSource
      objDbCmd.Connection = objDbCnn

      Call BrariTro.clsDbPf.CommandFix(objDbCmd)
      Me._objDa = _dbDc.Pf.CreateDataAdapter()
      ' AddWithKey makes Fill load key information, which the PrimaryKey checks here, in
      ' UltraGridInit and in DataSave rely on.
      Me._objDa.MissingSchemaAction = MissingSchemaAction.AddWithKey
      Me._objDa.SelectCommand = objDbCmd
      Me._objDa.Fill(_objDs)

      ' Write commands are generated only for keyed tables; ConflictOption from the global setting
      ' decides how the generated WHERE clauses detect concurrent changes.
      If _objDs.PrimaryKey.Length > 0 Then
        Dim objCb As System.Data.Common.DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder()
        objCb.ConflictOption = clsGlobal.CbConflictOption
        objCb.DataAdapter = Me._objDa
        With Me._objDa
          .InsertCommand = objCb.GetInsertCommand()
          .UpdateCommand = objCb.GetUpdateCommand()
          .DeleteCommand = objCb.GetDeleteCommand()
        End With
      End If

      ' The connection is closed after the fill; DataSave opens its own connection.
      If objDbCnn.State = ConnectionState.Open Then objDbCnn.Close()

      ' Marks loaded rows unchanged so GetChanges in DataSave returns only the user's later edits.
      Me._objDs.AcceptChanges()
      ' _strValueMember is the backing field of strValueMember; a table with columns ID and Name
      ' and a requested member "Nr" ends up with "ID".
      If Not Me._objDs.Columns.Contains(_strValueMember) Then
        _strValueMember = _objDs.Columns(0).ColumnName
      End If
      If Not Me._objDs.Columns.Contains(_strDisplayMember) Then
        _strDisplayMember = _objDs.Columns(0).ColumnName
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      If objDbCnn IsNot Nothing Then objDbCnn.Dispose()
      Me.UseWaitCursor = False
    End Try
  End Sub
  ''' <summary>
  ''' Writes pending edits back; returns quietly when there is no table, no change or no primary
  ''' key, the last because the adapter then has no write commands.
  ''' </summary>
  Private Sub DataSave()
    Dim objDbCnn As System.Data.Common.DbConnection = Nothing
    Try
      If Me._objDs Is Nothing Then Exit Sub
      If Me._objDs.GetChanges Is Nothing Then Exit Sub
      If Me._objDs.PrimaryKey.Length = 0 Then Exit Sub
      objDbCnn = _dbDc.Pf.CreateConnection()
      objDbCnn.ConnectionString = _dbDc.CnnStr
      If objDbCnn.State = ConnectionState.Closed Then objDbCnn.Open()
      With Me._objDa
        ' The commands still refer to the connection DataLoad closed and disposed, so each one
        ' gets the new open connection.
        .InsertCommand.Connection = objDbCnn
        .UpdateCommand.Connection = objDbCnn
        .DeleteCommand.Connection = objDbCnn
        ' Update runs on the changed rows from GetChanges, so the rows in _objDs still carry their
        ' change state afterwards.
        .Update(_objDs.GetChanges)
      End With

      ' Marks the saved rows unchanged so a second OK does not send them again.
      Me._objDs.AcceptChanges()
      If objDbCnn.State = ConnectionState.Open Then objDbCnn.Close()

    Catch ex As Exception
      ' Rethrown so OK_Button_Click reports the error and keeps the dialog open.
      Throw

    Finally
      If objDbCnn IsNot Nothing Then objDbCnn.Dispose()
    End Try
  End Sub

#End Region

#Region "SQL-Text"

  Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    Try
      If Not e.Tool.Key = "" Then
        If e.Tool.Key = "ToolCustomize" Then
          UltraToolbarsManager1.Customize()
        ElseIf e.Tool.Key = "ToolValueMember" Then
          ' If no header has been right-clicked yet, _strLastColumnName is empty, no column
          ' matches and every header shows only its key.
          _strValueMember = _strLastColumnName
          UltraGridSetMember()
        ElseIf e.Tool.Key = "ToolDisplayMember" Then
          _strDisplayMember = _strLastColumnName
          UltraGridSetMember()
        End If
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Relabels every column of band 0 and compares keys without regard to case; it runs after
  ''' loading and after each member change.
  ''' </summary>
  Private Sub UltraGridSetMember()
    Try
      Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn
      'benötigt so wird in foreach KeyValue dem Wert zugewiesen
      Dim enum1 As Infragistics.Win.UltraWinGrid.ColumnEnumerator = UltraGrid1.DisplayLayout.Bands(0).Columns.GetEnumerator
      While enum1.MoveNext
        col = enum1.Current
        ' With the default texts, a column ID that is both members gets "ID - (ValueMember &
        ' DisplayMember)", and one that is only the value member gets "ID - (ValueMember)".
        If col.Key.ToLower = _strValueMember.ToLower And col.Key.ToLower = _strDisplayMember.ToLower Then
          col.Header.Caption = col.Key & clsGlobal.Rm.GetString("ViewColCapValueDisplayMember", " - ({0} & {1})", "ValueMember", "DisplayMember")
        ElseIf col.Key.ToLower = _strValueMember.ToLower Then
          col.Header.Caption = col.Key & clsGlobal.Rm.GetString("ViewColCapValueMember", " - ({0})", "ValueMember")
        ElseIf col.Key.ToLower = _strDisplayMember.ToLower Then
          col.Header.Caption = col.Key & clsGlobal.Rm.GetString("ViewColCapDisplayMember", " - ({0})", "DisplayMember")
        Else
          col.Header.Caption = col.Key
        End If
      End While
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

End Class
