' Sets up the Files grid and the dropdown editors for grid columns. UltraGrid2Init binds
' UltraGrid2 to the Files table of _objDs. It then either restores a saved XML layout or builds a
' default one, and finally masks every DateTime column. UltraGridColInit walks the LayCol rows of
' clsGlobal.DsLayCols, applies each row's settings to the matching UltraGrid1 column and hands
' dropdown-style columns to UltraGridColInit2. That method builds or reuses a lookup table in
' _objDsDropDown and an UltraDropDown in _colUDropDown, both looked up by column key, and attaches
' the dropdown as the column's value list.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.ToolTip
Imports JalleLia
Imports BrariTro.clsDCBase
Imports BrariTro.clsDCEnum
Imports BrariTro.clsDCXML
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Data.Common
Imports MelneNor
Imports EvteVik
Imports GalbeVex
Imports MelneNorResources
Imports MelneNorSettings
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Documents.Excel


Partial Public Class PluginCtlDataSets
  Inherits System.Windows.Forms.UserControl

#Region "Grid 2 (Files)"
  ''' <summary>Init ultraGrid2: Files</summary>
  Private Sub UltraGrid2Init()
    ' Any failure here is shown to the user as a critical message box with the full exception
    ' text, and the grid is left partly set up.
    Try
      ' layout-file
      Dim filename As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, UltraGrid2.Name))
      Dim objCol As UltraGrid
      ' The layout file name combines form name, control name and grid name, so "Main", "ctl" and
      ' "UltraGrid2" give Main_ctl_UltraGrid2.xml in the user's app folder. If the file exists,
      ' the saved layout replaces the hand-built defaults of the Else branch.
      If System.IO.File.Exists(filename) Then
        objCol = UltraGrid2
        With objCol
          .Dock = DockStyle.Fill
          .Text = ""
          ' The grid is bound before LoadFromXml so that the loaded layout can match its columns
          ' against the bound Files table.
          .SetDataBinding(_objDs, "Files")
          .DisplayLayout.LoadFromXml(filename)
          'set rowheigt
          Dim rowHeight As Integer = CInt(clsGlobal.UserSettings(Name & ".UltraGrid2.RowHeight", 0))
          ' The setting defaults to 0, so unless a positive height was stored the height from the
          ' loaded layout is kept.
          If rowHeight > 0 Then
            .DisplayLayout.Rows.FilterRow.Height = rowHeight
          End If
          ' set the display style & behaviour of the grid and columns
          ' fixed column headers
          UGrid.UseFixedHeaders(UltraGrid2)
          ' Multi-line cells are forced on even when a saved layout is loaded, so a stored layout
          ' cannot switch them off.
          .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
        End With
        objCol = Nothing
      Else
        ' No saved layout: build a read-only, single-band default with a filter row, multi-column
        ' sorting and group-by.
        objCol = UltraGrid2
        With objCol
          .Dock = DockStyle.Fill  ' DockStyle.Fill, DockStyle.None
          .Text = ""
          .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
          .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
          ' Adding, deleting and editing rows are all switched off, so the grid only displays and
          ' filters the Files table.
          .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
          .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
          .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
          .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
          .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
          .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
          .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.ExtendedAutoDrag
          .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
          .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
          .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
          .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
          .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
          .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
          .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
          .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
          'filter options
          .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
          .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo
          .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
          .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
          .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
          ' multi line
          .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
          ' expansion indicator
          .DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand
          ' row colors
          UGrid.DefaultRowAppearance(UltraGrid2, clsGlobal.CamSettings)
          ' scroll bars
          .DisplayLayout.MaxColScrollRegions = 1
          .DisplayLayout.MaxRowScrollRegions = 1
          ' Binding happens after the override settings so the bound columns pick them up, and
          ' before the band-level settings below, which need the columns to exist.
          .SetDataBinding(_objDs, "Files")
          ' set the display style & behaviour of the grid and columns
          ' fixed column headers
          UGrid.UseFixedHeaders(UltraGrid2)
          ' This replaces the Vertical view style set above, so the group-by box can be shown.
          .DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
          .DisplayLayout.GroupByBox.Style = GroupByBoxStyle.Compact
          ' Group-by rows show the group value and its row count, for example ".dxf: 12".
          .DisplayLayout.Override.GroupByRowDescriptionMask = "[value]: [count]"
          .DisplayLayout.GroupByBox.Hidden = False
          .DisplayLayout.Bands(0).GroupHeadersVisible = True
          ' Adds Key as an ascending sort column with the group-by flag set, so rows start grouped
          ' by Key.
          .DisplayLayout.Bands(0).SortedColumns.Add(
                          .DisplayLayout.Bands(0).Columns("Key"), False, True)
          ' The two flags are combined with Or, so the Extension filter offers both "contains" and
          ' "ends with". Because "ends with" is the default, typing "xml" matches names ending in
          ' xml.
          .DisplayLayout.Bands(0).Columns("Extension").FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains Or FilterOperatorDropDownItems.EndsWith
          .DisplayLayout.Bands(0).Columns("Extension").FilterOperatorDefaultValue = FilterOperatorDefaultValue.EndsWith
        End With
        objCol = Nothing
      End If
      ' set display format of datetime-cols
      For Each ugColBand As UltraGridBand In UltraGrid2.DisplayLayout.Bands
        For Each col As UltraGridColumn In ugColBand.Columns
          If col.DataType Is GetType(DateTime) Then
            ' Any Format is cleared so that only the mask below controls how the date is
            ' displayed.
            If col.Format IsNot Nothing Then col.ResetFormat()
            col.MaskInput = "{date} {longtime}"
            ' Raw mode passes the value to the data source without mask literals, while the
            ' display keeps literals and prompt characters.
            col.MaskDataMode = UltraWinMaskedEdit.MaskMode.Raw
            col.MaskDisplayMode = UltraWinMaskedEdit.MaskMode.IncludeBoth
          End If
        Next
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>Init UltraGrid: Files, init dropdowns for col.ValueLit</summary>
  Private Sub UltraGridColInit()
    ' Without layout column settings nothing is changed and the grid keeps its current column
    ' setup.
    Try
      ' read the settings for the columns
      If clsGlobal.DsLayCols Is Nothing Then Exit Sub
      Dim ug As UltraWinGrid.UltraGrid = UltraGrid1
      ' prepare dropdowns for col.ValueLit
      ' 1.) clear the dropdowns
      _objDsDropDown.Clear()
      _colUDropDown.Clear()

      ' LayCol rows whose Key has no column in band 0 are skipped, so the settings table may list
      ' columns that this grid does not have.
      For Each drx As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows
        If ug.DisplayLayout.Bands(0).Columns.Exists(CType(drx("Key"), String)) Then
          ' get column for this layoutrecord
          Dim objCol As UltraGridColumn = ug.DisplayLayout.Bands(0).Columns(drx("Key"))
          ' set col properties
          _objDs.Tables(1).Columns(objCol.Key).Caption = CStr(drx("Caption"))
          ' ActivationEdit and StyleEdit hold the numeric values of the Infragistics Activation
          ' and ColumnStyle enums. They are read as Short and cast directly.
          objCol.CellActivation = CType(CShort(drx("ActivationEdit")), Activation)
          objCol.Style = CType(CShort(drx("StyleEdit")), ColumnStyle)
          ' MultiLine + Sort AlphaNumeric
          If objCol.DataType = GetType(String) Then
            objCol.CellMultiLine = CType(CShort(drx("MultiLine")), DefaultableBoolean)
            If CBool(drx("SortAlphaNumeric")) Then
              objCol.SortComparer = New UGridSortComparerAlphaNumeric
            Else
              objCol.SortComparer = Nothing
            End If
          Else
            objCol.CellMultiLine = DefaultableBoolean.False
            objCol.SortComparer = Nothing
          End If
          ' set the maskinput
          UGrid.SetColMaskInput(drx, objCol)
          ' Preparing for update given value in column:
          If objCol.Style <> ColumnStyle.CheckBox AndAlso
             objCol.Style <> ColumnStyle.DropDown Then
            If objCol.Style = ColumnStyle.DropDownList Then
              objCol.Style = ColumnStyle.DropDown
            ElseIf objCol.Style = ColumnStyle.DropDownValidate Then
              objCol.Style = ColumnStyle.DropDown
            End If
          End If
          ' set valuelist for dropDowns
          If objCol.Style = ColumnStyle.DropDown Or
            objCol.Style = ColumnStyle.DropDownList Or
            objCol.Style = ColumnStyle.DropDownValidate Then
            ' -1 is passed as the form type. The partnumber, elecreffilename and elecfamily
            ' branches only apply when it equals enumCamDataType.Elc.
            UltraGridColInit2(objCol, drx, _
                              enumCamDataType.All)
          Else
            ' Columns that are not dropdowns lose any value list left over from an earlier run.
            objCol.ValueList = Nothing
          End If
        End If
      Next

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>Init UltraGrid: Files, init dropdown for column objCol</summary>
  Public Sub UltraGridColInit2(ByRef ugCol As UltraGridColumn, _
                               ByRef drLayCol As DataRow, _
                               ByVal objNcDataFormType As enumCamDataType)
    ' Errors show only the exception message. The column then keeps whatever value list it already
    ' had.
    Try
      Dim cnn As DbConnection = Nothing
      Dim cmdDDown As DbCommand = Nothing
      Dim dtDDown As DataTable = Nothing
      Dim colDDown As DataColumn = Nothing
      Dim strSQL As String = ""
      Dim valueMemberName As String = ""
      Dim displayMemberName As String = ""
      Dim allowDbNulls As Boolean = False
      ' The branches are chosen by the lower-cased key, so "Machine" and "MACHINE" both take this
      ' path. The first match wins, and the Elc-only branches are skipped for any other form type.
      If ugCol.Key.ToLower = "machine" Then
        valueMemberName = ugCol.Key : displayMemberName = ugCol.Key : allowDbNulls = False
        ' Reusing a table already in _objDsDropDown avoids a duplicate-name error from Tables.Add
        ' on a second call for the same key.
        If _objDsDropDown.Tables.Contains(ugCol.Key) Then
          dtDDown = _objDsDropDown.Tables(ugCol.Key)
        Else
          ' create dtDDown from column of dt
          dtDDown = New DataTable(ugCol.Key)
          With dtDDown
            ' The lookup table copies only the name and data type of the source column, and its
            ' single column is the primary key. It starts empty.
            colDDown = _objDs.Tables("Machine").Columns(ugCol.Key)
            .Columns.Add(ugCol.Key, colDDown.DataType)
            .Columns(ugCol.Key).AllowDBNull = allowDbNulls
            .PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
          End With
          _objDsDropDown.Tables.Add(dtDDown)
        End If
      ElseIf ugCol.Key.ToLower = "datatype" Then
        ' The description column, for example "DataType_Desc", is shown while the code column is
        ' the value, so the value column is hidden further down.
        valueMemberName = ugCol.Key : displayMemberName = ugCol.Key & "_Desc" : allowDbNulls = False
        If _objDsDropDown.Tables.Contains(ugCol.Key) Then
          dtDDown = _objDsDropDown.Tables(ugCol.Key)
        Else
          dtDDown = clsGlobal.GetDtCamDataType(ugCol.Key)
          _objDsDropDown.Tables.Add(dtDDown)
        End If
      ElseIf ugCol.Key.ToLower = "partnumber" And objNcDataFormType = enumCamDataType.Elc Then
        ' DataForm: NcData
        valueMemberName = ugCol.Key : displayMemberName = ugCol.Key : allowDbNulls = False
        If _objDsDropDown.Tables.Contains(ugCol.Key) Then
          dtDDown = _objDsDropDown.Tables(ugCol.Key)
        Else
          ' create dtDDown from column of dt
          dtDDown = New DataTable(ugCol.Key)
          With dtDDown
            colDDown = _objDs.Tables("NcData").Columns(ugCol.Key)
            .Columns.Add(ugCol.Key, colDDown.DataType)
            .Columns(ugCol.Key).AllowDBNull = allowDbNulls
            .PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
          End With
          _objDsDropDown.Tables.Add(dtDDown)
        End If
      ElseIf ugCol.Key.ToLower = "elecreffilename" And objNcDataFormType = enumCamDataType.Elc Then
        ' DataForm: NcData
        valueMemberName = ugCol.Key : displayMemberName = ugCol.Key : allowDbNulls = True
        If _objDsDropDown.Tables.Contains(ugCol.Key) Then
          dtDDown = _objDsDropDown.Tables(ugCol.Key)
        Else
          ' create dtDDown from column of dt
          dtDDown = New DataTable(ugCol.Key)
          With dtDDown
            colDDown = _objDs.Tables("NcData").Columns(ugCol.Key)
            .Columns.Add(ugCol.Key, colDDown.DataType)
            .Columns(ugCol.Key).AllowDBNull = allowDbNulls
            .PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
          End With
          _objDsDropDown.Tables.Add(dtDDown)
        End If
      ElseIf ugCol.Key.ToLower = "elecfamily" And objNcDataFormType = enumCamDataType.Elc Then
        ' DataForm: NcData
        valueMemberName = ugCol.Key : displayMemberName = ugCol.Key : allowDbNulls = True
        If _objDsDropDown.Tables.Contains(ugCol.Key) Then
          dtDDown = _objDsDropDown.Tables(ugCol.Key)
        Else
          ' create dtDDown from column of dt
          dtDDown = New DataTable(ugCol.Key)
          With dtDDown
            colDDown = _objDs.Tables("NcData").Columns(ugCol.Key)
            .Columns.Add(ugCol.Key, colDDown.DataType)
            .Columns(ugCol.Key).AllowDBNull = allowDbNulls
            .PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
          End With
          _objDsDropDown.Tables.Add(dtDDown)
        End If
      ElseIf ugCol.Key.ToLower = "nestmode" Then
        ' DataForm: NcData
        valueMemberName = ugCol.Key : displayMemberName = ugCol.Key : allowDbNulls = True
        If _objDsDropDown.Tables.Contains(ugCol.Key) Then
          dtDDown = _objDsDropDown.Tables(ugCol.Key)
        Else
          ' create dtDDown from column of dt
          dtDDown = New DataTable(ugCol.Key)
          With dtDDown
            colDDown = _objDs.Tables("NcData").Columns(ugCol.Key)
            .Columns.Add(ugCol.Key, colDDown.DataType)
            .Columns(ugCol.Key).AllowDBNull = allowDbNulls
            .PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
          End With
          _objDsDropDown.Tables.Add(dtDDown)
        End If
      Else
        ' Any other column takes its dropdown from the LayCol row. An empty DataSource falls back
        ' to an empty table shaped like the NcData column. A path ending in .xml is read from
        ' file, and any other text is sent to the database.
        Dim stylEdit As Integer = CType(drLayCol("StyleEdit"), Integer)
        strSQL = drLayCol("DataSource").ToString
        valueMemberName = drLayCol("ValueMember").ToString
        displayMemberName = drLayCol("DisplayMember").ToString
        allowDbNulls = True
        ' no source given
        If strSQL.Length = 0 Then
          ' With no source the column key serves as both value and display member, whatever the
          ' LayCol row says.
          valueMemberName = ugCol.Key : displayMemberName = ugCol.Key
          If _objDsDropDown.Tables.Contains(ugCol.Key) Then
            dtDDown = _objDsDropDown.Tables(ugCol.Key)
          Else
            ' create dtDDown from column of dt
            dtDDown = New DataTable(ugCol.Key)
            With dtDDown
              colDDown = _objDs.Tables("NcData").Columns(ugCol.Key)
              .Columns.Add(ugCol.Key, colDDown.DataType)
              .Columns(ugCol.Key).AllowDBNull = allowDbNulls
              .PrimaryKey = New DataColumn() {.Columns(ugCol.Key)}
            End With
            _objDsDropDown.Tables.Add(dtDDown)
          End If
        ElseIf System.IO.Path.GetExtension(strSQL).ToLower = ".xml" Then
          ' Prepare dropdown-f-item:
          If _objDsDropDown.Tables.Contains(ugCol.Key) Then
            dtDDown = _objDsDropDown.Tables(ugCol.Key)
          Else
            ' Placeholders in the path are resolved before the schema and data are read. The table
            ' is renamed to the column key so later calls find it.
            strSQL = PathReplacePlaceholder(strSQL)
            dtDDown = New DataTable("Item")
            dtDDown.ReadXmlSchema(strSQL)
            dtDDown.ReadXml(strSQL)
            ' set primary key to nothing 
            ' reason: after xml transformation first cell value is allwas empty and a row with option none is not shown
            dtDDown.PrimaryKey = Nothing
            dtDDown.Columns(0).AllowDBNull = True
            dtDDown.TableName = ugCol.Key
            _objDsDropDown.Tables.Add(dtDDown)
          End If
        Else
          If _objDsDropDown.Tables.Contains(ugCol.Key) Then
            dtDDown = _objDsDropDown.Tables(ugCol.Key)
          Else
            ' A new connection is made from the parent's provider factory and connection string.
            ' It is disposed in the Finally block even when the query fails.
            cnn = _pluginParent.DbPf.CreateConnection
            cnn.ConnectionString = _pluginParent.DbCnn.ConnectionString
            cmdDDown = cnn.CreateCommand
            dtDDown = New DataTable()
            cmdDDown = cnn.CreateCommand
            ' Text starting with "Select " (any case), for example "select Name from Tools", runs
            ' as a SQL query. Anything else, such as "Tools", is treated as a table name.
            If strSQL.IndexOf("Select ", StringComparison.CurrentCultureIgnoreCase) = 0 Then
              cmdDDown.CommandType = CommandType.Text
            Else
              cmdDDown.CommandType = CommandType.TableDirect
            End If
            cmdDDown.CommandText = strSQL
            cmdDDown.Connection = cnn
            Try
              If cnn.State = ConnectionState.Closed Then cnn.Open()
              Using dr As DbDataReader = cmdDDown.ExecuteReader(CommandBehavior.SchemaOnly)
                dtDDown.Load(dr)
              End Using
            Finally
              cnn.Dispose()
            End Try
            dtDDown.TableName = ugCol.Key
            _objDsDropDown.Tables.Add(dtDDown)
          End If
        End If
      End If

      ' Each column key gets one UltraDropDown, created on first use and reused afterwards. Its
      ' data source is the lookup table prepared above.
      Dim objudd As UltraDropDown = Nothing
      If _colUDropDown.ContainsKey(ugCol.Key) Then
        objudd = CType(_colUDropDown.Item(ugCol.Key), UltraDropDown)
      Else
        objudd = New UltraDropDown
        objudd.Name = ugCol.Key
        objudd.DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.None
        objudd.DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.None
        ' The lower-cased key still finds the table because DataSet table lookup falls back to a
        ' case-insensitive match when only one table fits.
        objudd.DataSource = _objDsDropDown.Tables(ugCol.Key.ToLower)
        _colUDropDown.Add(objudd)
      End If
      ' If the LayCol row gives no member names, the first column of the lookup table is used. For
      ' a one-column XML item list that column is both value and display.
      If valueMemberName.Length = 0 Then
        ' take default of dt
        If _objDsDropDown.Tables(ugCol.Key.ToLower).Columns.Count >= 1 Then
          valueMemberName = _objDsDropDown.Tables(ugCol.Key.ToLower).Columns(0).ColumnName
        End If
      End If
      If displayMemberName.Length = 0 Then
        ' take default of dt
        If _objDsDropDown.Tables(ugCol.Key.ToLower).Columns.Count >= 1 Then
          displayMemberName = _objDsDropDown.Tables(ugCol.Key.ToLower).Columns(0).ColumnName
        End If
      End If

      objudd.ValueMember = valueMemberName
      objudd.DisplayMember = displayMemberName

      ' hide column header
      objudd.DisplayLayout.Bands(0).ColHeadersVisible = False
      ' hide columns that aren't displayed (special case: machine-dropdown)
      If valueMemberName.ToLower = displayMemberName.ToLower Then
        objudd.DisplayLayout.Bands(0).Columns(valueMemberName).Hidden = False
      Else
        objudd.DisplayLayout.Bands(0).Columns(valueMemberName).Hidden = True
      End If
      objudd.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
      ' set valued list for displayName in dropdown
      If ugCol.ValueList Is Nothing Then ugCol.ValueList = objudd

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

End Class
