#Region "Imports"

Imports System.Globalization
Imports System.Globalization.CultureInfo
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Xml.XPath
Imports System.ComponentModel
Imports System.IO

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Imports MelneNor
Imports MelneNorResources
Imports EvteVik
Imports MelneNorSerializable

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports System.Drawing
#End Region 'Imports

Public Class PrilaTix

	''' <summary>
	''' Created at the end of UltraTbsMngInit over the toolbar manager and kept in a field, so the
	''' object stays referenced for the control's lifetime.
	''' </summary>
	Private _UTbsMngEvent As UTbsMngEvent

	''' <summary>
	''' Raised by FilterApplyToGrid with the filter name, the literal condition text, the
	''' parameterized text, the parameter dictionary and the ToolRowFilterClear state.
	''' </summary>
	Public Event FilterApply(ByVal sender As Object, ByVal e As FilterApplyEventArgs)
	''' <summary>
	''' Raised by the ToolFilterFilterOff tool with an empty string and the ToolRowFilterClear
	''' state.
	''' </summary>
	Public Event FilterRemove(ByVal sender As Object, ByVal e As FilterRemoveEventArgs)
	''' <summary>
	''' Raised from BeforeCellListDropDown when the value list named after a field is still empty,
	''' so the handler can add the choices for Value and Value2.
	''' </summary>
	Public Event FilterFillDropDown(ByVal sender As Object, ByVal e As FilterFillDropDownEventArgs)

#Region "Control"
	''' <summary>
	''' Built in ResourceManagerInit; used to localize the toolbar and, in SaveLayout, to store
	''' missing string resources.
	''' </summary>
	Private _rm As MelneNorResources.MelneNorResourceManager
	''' <summary>
	''' Together with Me.Name, forms the prefix of every per-user file name, so two instances on one
	''' form need different control names.
	''' </summary>
	Private _frmName As String = ""
	''' <summary>
	''' Host grid set by Init; its band-0 columns feed the Field list, give each field's data type
	''' and MaxLength, and supply the colours copied onto UltraGrid1.
	''' </summary>
	Private _ug As Infragistics.Win.UltraWinGrid.UltraGrid
	Private _ComDocsAppDir As String = ""
	Private _ComDocsAppUserDir As String = ""
	''' <summary>
	''' Only applied when no saved grid layout exists and the value is greater than zero.
	''' </summary>
	Private _UgAppearancFontDataSizeInPoints As Integer
	''' <summary>
	''' When False, SaveLayout still writes the filter data but skips the toolbar and grid layout
	''' files.
	''' </summary>
	Private LayoutSave As Boolean

	''' <summary>
	''' The resource base name is EvteVik.AsmName plus ".Resources" under EvteVik.ResDir; on failure
	''' a message box is shown and `_rm` keeps its previous value.
	''' </summary>
	Private Sub ResourceManagerInit()
		Try
			Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
			Dim AsmName As String = assembly.GetName.Name
			_rm = New MelneNorResources.MelneNorResourceManager(EvteVik.AsmName & ".Resources", EvteVik.ResDir, False)
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Declares each tool by key, then declares the popup menu and the left-docked bar as ordered
	''' key lists with a DefaultableBoolean per entry, and hands everything to UTbsMng.Init with the
	''' per-user layout file. The key strings must match those tested in ToolClick and looked up
	''' through Tools(...) elsewhere.
	''' </summary>
	Private Sub UltraTbsMngInit()
		Try
			'Tool
			Dim dicUTbs As New Dictionary(Of String, cUT)
			dicUTbs.Add("ToolCustomize", New cUT(enumToolType.ToolBase_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
			dicUTbs.Add("ToolFilterFilterOn", New cUT(enumToolType.ToolBase_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
			dicUTbs.Add("ToolFilterFilterOff", New cUT(enumToolType.ToolBase_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
			dicUTbs.Add("ToolFilterClearSelected", New cUT(enumToolType.ToolBase_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
			' ToolFilterAddMode, ToolFilterEdit and ToolRowFilterClear are state buttons; their
			' Checked values are read by FilterAddMode, EditToggle and RowFilterClear.
			dicUTbs.Add("ToolFilterAddMode", New cUT(enumToolType.StateButtonTool_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
			dicUTbs.Add("ToolFilterEdit", New cUT(enumToolType.StateButtonTool_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
			dicUTbs.Add("ToolRowFilterClear", New cUT(enumToolType.StateButtonTool_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))

			' Shown by MouseUp on a right click under the key "MenuPopupRows".
			dicUTbs.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool_, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None,
																				False, New List(Of cUTP)({
																				New cUTP("ToolFilterFilterOn", DefaultableBoolean.True),
																				New cUTP("ToolFilterFilterOff", DefaultableBoolean.Default),
																				New cUTP("ToolFilterClearSelected", DefaultableBoolean.True),
																				New cUTP("ToolFilterEdit", DefaultableBoolean.True),
																				New cUTP("ToolCustomize", DefaultableBoolean.True)})))
			'Bar
			Dim dicUTbsBar As New Dictionary(Of String, cUB)
			dicUTbsBar.Add("TbBar", New cUB(DockedPosition.Left, 0, 0, False, False,
																New List(Of cUTP)({
																New cUTP("ToolFilterFilterOn", DefaultableBoolean.True),
																New cUTP("ToolFilterFilterOff", DefaultableBoolean.Default),
																New cUTP("ToolFilterClearSelected", DefaultableBoolean.True),
																New cUTP("ToolFilterAddMode", DefaultableBoolean.True),
																New cUTP("ToolFilterEdit", DefaultableBoolean.False),
																New cUTP("ToolRowFilterClear", DefaultableBoolean.True),
																New cUTP("ToolCustomize", DefaultableBoolean.True)})))

			' The ribbon tabs come from UltraTbsMngInitRibbon and are passed to the same Init call
			' as the tools and the bar.
			Dim dicRibbonTab As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

			Dim ControlNames As New List(Of String)
			' The name is built the same way as in SaveLayout, so a toolbar layout saved there is
			' the file passed here; for example, _frmName "Main" with control name "PrilaTix1"
			' gives "Main_PrilaTix1_UltraToolbarsManager1.xml" in the user directory.
			Dim fileName As String = PathCombine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))

			UTbsMng.Init(Me.UltraToolbarsManager1, dicUTbs, dicUTbsBar, dicRibbonTab, fileName, ControlNames)
			UTbsMng.Localize(Me.UltraToolbarsManager1, _rm, "ToolFilterEdit")

			'Set ToolbarSettings.AllowCustomize = True mus be set behind the Init
			Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True

			' Taken after AllowCustomize is switched on, so the restore point records the fully
			' initialised toolbar.
			Me.UltraToolbarsManager1.CreateRestorePoint()
			_UTbsMngEvent = New UTbsMngEvent(Me.UltraToolbarsManager1)

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Builds two ribbon tabs: "RibbonTabTool" with one group holding the filter tools, and
	''' "RibbonTabLayout" with one group holding only ToolCustomize.
	''' </summary>
	Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
		Dim dicRibbonTab As New Dictionary(Of String, cURT)

		Dim dicRibbonTabTool As New Dictionary(Of String, cURTG)
		dicRibbonTabTool.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)({
																					  New cUTP("ToolFilterFilterOn", DefaultableBoolean.False),
																					  New cUTP("ToolFilterFilterOff", DefaultableBoolean.False),
																					  New cUTP("ToolFilterClearSelected", DefaultableBoolean.False),
																					  New cUTP("ToolFilterAddMode", DefaultableBoolean.False),
																					  New cUTP("ToolFilterEdit", DefaultableBoolean.False),
																					  New cUTP("ToolRowFilterClear", DefaultableBoolean.False)})))
		dicRibbonTab.Add("RibbonTabTool", New cURT(False, dicRibbonTabTool))

		Dim dicRibbonTabLayout As New Dictionary(Of String, cURTG)
		dicRibbonTabLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({
																					  New cUTP("ToolCustomize", DefaultableBoolean.False)
																					  })))
		dicRibbonTab.Add("RibbonTabLayout", New cURT(False, dicRibbonTabLayout))

		Return dicRibbonTab

	End Function


	''' <summary>
	''' Filter data bound to UltraGrid1 through DataMember "Filter". It is created in UltraGridInit,
	''' replaced by ReadXml, reordered by drag and drop, and cloned by FilterApplyToGrid.
	''' </summary>
	Private _ds As DataSet

	''' <summary>
	''' Binds the grid to a fresh filter DataSet and applies either a saved layout or built-in
	''' defaults. It then copies the host grid's highlight colours and sets up band filtering and
	''' hidden keys. Finally it builds the Field, Compare and Link value lists that the condition
	''' bands use as drop-downs.
	''' </summary>
	Private Sub UltraGridInit()
		Try

			' Level 3 creates the tables Filter, Filter1, Filter2 and Filter3, so the grid shows
			' up to four nested bands.
			_ds = DsFilter(3)
			Dim fileName As String = PathCombine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraGrid1"))

			' The data source is set before LoadFromXml so the bands exist when the saved layout
			' is applied.
			If System.IO.File.Exists(fileName) Then
				With UltraGrid1
					.Dock = DockStyle.Fill
					.Text = ""
					.DataSource = _ds
					.DataMember = "Filter"
					.DisplayLayout.LoadFromXml(fileName)
				End With
			Else
				With UltraGrid1
					.Dock = DockStyle.Fill
					.Text = ""
					If Me._UgAppearancFontDataSizeInPoints > 0 AndAlso _UgAppearancFontDataSizeInPoints <> .DisplayLayout.Appearance.FontData.SizeInPoints Then .DisplayLayout.Appearance.FontData.SizeInPoints = _UgAppearancFontDataSizeInPoints
					.DisplayLayout.ViewStyle = ViewStyle.MultiBand
					.DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
					.DisplayLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns
					.DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
					.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
					.DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
					.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
					.DisplayLayout.Override.AllowColMoving = AllowColMoving.NotAllowed
					.DisplayLayout.Override.AllowColSizing = AllowColSizing.Synchronized
					.DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
					.DisplayLayout.Override.HeaderClickAction = UltraWinGrid.HeaderClickAction.SortMulti
					.DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
					.DisplayLayout.Override.FilterRowAppearance.BackColor = Color.LightYellow
					.DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
					.DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
					.DisplayLayout.Override.CellAppearance.ForeColorDisabled = Color.FromArgb(64, 64, 64)
				End With
			End If

			' Runs after either branch, so the drop indicator style and the colours from the host
			' grid apply even over a saved layout.
			With UltraGrid1
				.AllowDrop = True
				.DisplayLayout.Override.RowSelectorAppearance.ImageBackgroundStyle = ImageBackgroundStyle.Stretched

				' For each colour: if the host's value is Empty, a system colour is used;
				' otherwise the host colour is copied only when it differs from the current one.
				Dim cl As Color = _ug.DisplayLayout.Override.ActiveRowAppearance.BackColor
				If cl.Equals(Color.Empty) Then
					.DisplayLayout.Override.ActiveRowAppearance.BackColor = SystemColors.InactiveCaptionText
				Else
					cl = .DisplayLayout.Override.ActiveRowAppearance.BackColor
					If cl.Equals(_ug.DisplayLayout.Override.ActiveRowAppearance.BackColor) Then
						'OK
					Else : .DisplayLayout.Override.ActiveRowAppearance.BackColor = _ug.DisplayLayout.Override.ActiveRowAppearance.BackColor
					End If
				End If

				cl = _ug.DisplayLayout.Override.ActiveRowAppearance.ForeColor
				If cl.Equals(Color.Empty) Then
					.DisplayLayout.Override.ActiveRowAppearance.ForeColor = SystemColors.HighlightText
				Else
					cl = .DisplayLayout.Override.ActiveRowAppearance.ForeColor
					If cl.Equals(_ug.DisplayLayout.Override.ActiveRowAppearance.ForeColor) Then
						'OK
					Else : .DisplayLayout.Override.ActiveRowAppearance.ForeColor = _ug.DisplayLayout.Override.ActiveRowAppearance.ForeColor
					End If
				End If

				cl = _ug.DisplayLayout.SelectionOverlayColor
				If cl.Equals(Color.Empty) Then
					.DisplayLayout.SelectionOverlayColor = SystemColors.Highlight
				Else
					cl = .DisplayLayout.SelectionOverlayColor
					If cl.Equals(_ug.DisplayLayout.SelectionOverlayColor) Then
						'OK
					Else : .DisplayLayout.SelectionOverlayColor = _ug.DisplayLayout.SelectionOverlayColor
					End If
				End If

				.DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.True
				.DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.False
				.DisplayLayout.SelectionOverlayBorderThickness = 1
				.DisplayLayout.Override.ActiveRowAppearance.ForeColorDisabled = SystemColors.HighlightText

				' The add-row background follows the host's template add-row colour, or is reset
				' to default when the host leaves it empty.
				If _ug.DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor.Equals(Color.Empty) Then
					.DisplayLayout.Override.TemplateAddRowCellAppearance.ResetBackColor()
					.DisplayLayout.Override.AddRowCellAppearance.ResetBackColor()
				Else
					cl = .DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor
					If cl.Equals(_ug.DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor) Then
					Else
						.DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor = _ug.DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor
						.DisplayLayout.Override.AddRowCellAppearance.BackColor = _ug.DisplayLayout.Override.TemplateAddRowCellAppearance.BackColor
					End If
				End If
			End With

			'Properties
			UltraGrid1.DataSource = _ds
			UltraGrid1.DataMember = "Filter"
			' Only band 0, the filter names, gets a filter row with "contains" matching evaluated
			' on each keystroke, so a filter can be found by part of its name.
			For Each b As UltraGridBand In UltraGrid1.DisplayLayout.Bands
				If b.Index = 0 Then
					b.Override.AllowRowFiltering = DefaultableBoolean.True
					b.Override.FilterUIType = FilterUIType.FilterRow
					b.Override.FilterOperandStyle = FilterOperandStyle.Edit
					b.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
					b.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
					b.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
				Else
				End If
				b.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout
				b.RowLayoutLabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None
				b.RowLayoutLabelStyle = Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle.WithCellData
			Next
			UltraGrid1.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True

			' StartsWith matches FilterId, FilterId1, FilterId2 and so on, so every Guid key
			' column in every band is hidden.
			For Each b As UltraGridBand In UltraGrid1.DisplayLayout.Bands
				For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In b.Columns
					If c.Key.StartsWith("FilterId", StringComparison.CurrentCultureIgnoreCase) Then
						c.Hidden = True
					End If
				Next
			Next

			' Clearing first also drops the per-field value lists created by earlier drop-downs,
			' so the host is asked to fill them again through FilterFillDropDown.
			UltraGrid1.DisplayLayout.ValueLists.Clear()
			Dim vlField As Infragistics.Win.ValueList = UltraGrid1.DisplayLayout.ValueLists.Add("Field")
			' The list stores each host column key as the data value and its header caption as the
			' display text, so the Field cell holds the key that DataRowDeepSql writes into the
			' condition text.
			For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In _ug.DisplayLayout.Bands(0).Columns
				vlField.ValueListItems.Add(c.Key, c.Header.Caption)
			Next
			vlField.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

			' The data values are the operator codes that InitializeRow and DataRowDeepSql
			' examine; "=", "<", "<=", ">", ">=" and "<>" reach DataRowDeepSql's Case Else and are
			' written into the text as they stand.
			Dim vlCompare As Infragistics.Win.ValueList = UltraGrid1.DisplayLayout.ValueLists.Add("Compare")
			vlCompare.ValueListItems.Add("=", "=")
			vlCompare.ValueListItems.Add("<", "<")
			vlCompare.ValueListItems.Add("<=", "<=")
			vlCompare.ValueListItems.Add(">", ">")
			vlCompare.ValueListItems.Add(">=", ">=")
			vlCompare.ValueListItems.Add("<>", "<>")
			vlCompare.ValueListItems.Add("like", "Wie")
			vlCompare.ValueListItems.Add("between", "Zwischen")
			vlCompare.ValueListItems.Add("isnull", "Ist Null")
			vlCompare.ValueListItems.Add("notlike", "Nicht Wie")
			vlCompare.ValueListItems.Add("notbetween", "Nicht Zwischen")
			vlCompare.ValueListItems.Add("notisnull", "Nicht Ist Null")
			vlCompare.ValueListItems.Add("in", "In")
			vlCompare.ValueListItems.Add("notin", "Nicht In")

			' Each Link value is appended after its condition, and FilterApplyToGrid later trims
			' the link left dangling at the end.
			Dim vlLink As Infragistics.Win.ValueList = UltraGrid1.DisplayLayout.ValueLists.Add("Link")
			vlLink.ValueListItems.Add("and", "Und")
			vlLink.ValueListItems.Add("or", "Oder")
			vlLink.ValueListItems.Add("and not", "Und Nicht")
			vlLink.ValueListItems.Add("or not", "Oder Nicht")
			vlLink.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending

			Dim objUde As New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
			' Condition bands only: Field, Compare and Link accept only list items, while Value
			' and Value2 get their per-field lists or calendar style row by row in InitializeRow.
			For Each b As UltraGridBand In UltraGrid1.DisplayLayout.Bands
				If b.Index > 0 Then
					With b
						.Columns("Field").Style = ColumnStyle.DropDownValidate
						.Columns("Field").AutoCompleteMode = AutoCompleteMode.SuggestAppend
						.Columns("Field").ValueList = UltraGrid1.DisplayLayout.ValueLists("Field")
						.Columns("Compare").Style = ColumnStyle.DropDownValidate
						.Columns("Compare").AutoCompleteMode = AutoCompleteMode.SuggestAppend
						.Columns("Compare").ValueList = UltraGrid1.DisplayLayout.ValueLists("Compare")
						.Columns("Value").Style = ColumnStyle.DropDown
						.Columns("Value2").Style = ColumnStyle.DropDown
						.Columns("Link").Style = ColumnStyle.DropDownValidate
						.Columns("Link").AutoCompleteMode = AutoCompleteMode.SuggestAppend
						.Columns("Link").ValueList = UltraGrid1.DisplayLayout.ValueLists("Link")
					End With
				End If
			Next

			UseFixedHeaders(Me.UltraGrid1)
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Turns on fixed headers for the layout and gives every band a header button for pinning
	''' columns.
	''' </summary>
	Public Sub UseFixedHeaders(ByRef grid As UltraGrid)
		With grid
			.DisplayLayout.UseFixedHeaders = True
			For Each b As UltraGridBand In .DisplayLayout.Bands
				b.Override.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.Button
			Next
		End With
	End Sub

	''' <summary>
	''' Builds the filter schema. Filter(FilterId, FilterName) is keyed on FilterId. Each level N
	''' adds FilterN(parent key, FilterIdN, Field, Compare, Value, Value2, Link), keyed on both Guid
	''' columns. For level 2 that gives Filter1 linked to Filter by FilterId, and Filter2 linked to
	''' Filter1 by FilterId1. On an exception the partly built DataSet is still returned.
	''' </summary>
	Private Function DsFilter(ByVal level As Integer) As DataSet
		Dim ds As New DataSet("Filters")
		Try
			Dim dt As New clsGuidDataTable("Filter")
			ds.Tables.Add(dt)
			With ds.Tables("Filter")
				.Columns.Add("FilterId", GetType(Guid)).ReadOnly = True
				.Columns.Add("FilterName")
				' A one-element array, so the primary key is the first column, FilterId.
				Dim pkColumns(0) As DataColumn
				For i As Integer = 0 To pkColumns.Length - 1
					pkColumns(i) = .Columns(i)
				Next i
				.PrimaryKey = pkColumns
			End With
			For systemStufe As Integer = 1 To level
				dt = New clsGuidDataTable(String.Format("Filter{0}", systemStufe))
				ds.Tables.Add(dt)
				With ds.Tables(String.Format("Filter{0}", systemStufe))
					' The first column always links to the parent table's own key, and the second
					' is this level's key.
					If systemStufe = 1 Then
						.Columns.Add("FilterId", GetType(Guid)).ReadOnly = True
						.Columns.Add(String.Format("FilterId{0}", systemStufe), GetType(Guid)).ReadOnly = True
					Else
						.Columns.Add(String.Format("FilterId{0}", systemStufe - 1), GetType(Guid))
						.Columns.Add(String.Format("FilterId{0}", systemStufe), GetType(Guid)).ReadOnly = True
					End If
					.Columns.Add("Field")
					.Columns.Add("Compare")
					.Columns.Add("Value")
					.Columns.Add("Value2")
					.Columns.Add("Link")
					' New condition rows therefore start as a "like" test joined with "and".
					.Columns("Compare").DefaultValue = "like"
					.Columns("Link").DefaultValue = "and"

					' A two-element array: the key is the pair (parent id, own id).
					Dim pkColumns(1) As DataColumn
					For i As Integer = 0 To pkColumns.Length - 1
						pkColumns(i) = .Columns(i)
					Next i
					.PrimaryKey = pkColumns
				End With
			Next

			Dim ParentTabelle As String
			Dim ChildTabelle As String
			Dim RelationName As String
			Dim ParentKey() As DataColumn
			Dim ChildKey() As DataColumn
			For systemStufe As Integer = 1 To level
				If systemStufe = 1 Then
					ParentTabelle = "Filter"
					ChildTabelle = String.Format("Filter{0}", systemStufe)
					' The child name comes first, so level 1 gives "FK_Filter1_Filter" and level 2
					' gives "FK_Filter2_Filter1".
					RelationName = String.Format("FK_{1}_{0}", ParentTabelle, ChildTabelle)
				Else
					ParentTabelle = String.Format("Filter{0}", systemStufe - 1)
					ChildTabelle = String.Format("Filter{0}", systemStufe)
					RelationName = String.Format("FK_{1}_{0}", ParentTabelle, ChildTabelle)
				End If
				ReDim ParentKey(0)
				ReDim ChildKey(0)
				If systemStufe = 1 Then
					With ds.Tables(ParentTabelle)
						ParentKey(0) = .Columns("FilterId")
					End With
					With ds.Tables(ChildTabelle)
						ChildKey(0) = .Columns("FilterId")
					End With
				Else
					With ds.Tables(ParentTabelle)
						ParentKey(0) = .Columns(String.Format("FilterId{0}", systemStufe - 1))
					End With
					With ds.Tables(ChildTabelle)
						ChildKey(0) = .Columns(String.Format("FilterId{0}", systemStufe - 1))
					End With
				End If
				' Nested relations make WriteXml place child rows inside their parent elements;
				' the relation's default foreign-key constraint also makes deleting a parent row
				' delete its child rows.
				ds.Relations.Add(RelationName, ParentKey, ChildKey).Nested = True
			Next

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
		Return ds
	End Function

	''' <summary>
	''' Must run before LoadLayout, since UltraGridInit reads `_ug`, the directories and the font
	''' size stored here.
	''' </summary>
	Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppDir As String,
									ByVal strComDocsAppUserDir As String, ByRef objUg As UltraWinGrid.UltraGrid,
									ByVal iUgAppearancFontDataSizeInPoints As Integer, ByVal bolLayoutSave As Boolean)
		Try
			_frmName = strFrmName
			_ug = objUg
			_ComDocsAppDir = strComDocsAppDir
			_ComDocsAppUserDir = strComDocsAppUserDir
			_UgAppearancFontDataSizeInPoints = iUgAppearancFontDataSizeInPoints
			LayoutSave = bolLayoutSave

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub


	''' <summary>
	''' The order matters: `_rm` must exist before the toolbar is localized, and the toolbar must
	''' exist before ToolFilterEdit is looked up. `_ds` is created by UltraGridInit before ReadXml
	''' fills it. The control starts with structure editing off.
	''' </summary>
	Public Sub LoadLayout()
		Try
			ResourceManagerInit()
			UltraTbsMngInit()
			UltraGridInit()

			CType(Me.UltraToolbarsManager1.Tools("ToolFilterEdit"), StateButtonTool).InitializeChecked(False)
			EditOff()

			' Prefers the user's own data file and falls back to PrilaTix.xml in the application
			' directory; if neither exists, ReadXml leaves the grid empty.
			Dim fileName As String = PathCombine(_ComDocsAppUserDir, String.Format("{0}_{1}_Data.xml", _frmName, Me.Name))
			If Not System.IO.File.Exists(fileName) Then
				fileName = PathCombine(_ComDocsAppDir, "PrilaTix.xml")
			End If
			ReadXml(fileName)

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' The data file name matches the one LoadLayout prefers, so the next load shows what was saved
	''' here; the layout files match those read by UltraTbsMngInit and UltraGridInit.
	''' </summary>
	Public Sub SaveLayout()
		Try
			Dim fileName As String = PathCombine(_ComDocsAppUserDir, String.Format("{0}_{1}_Data.xml", _frmName, Me.Name))
			WriteXml(fileName)

			If LayoutSave Then
				fileName = ""

				fileName = PathCombine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
				Me.UltraToolbarsManager1.SaveAsXml(fileName, True)

				fileName = PathCombine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraGrid1"))
				Me.UltraGrid1.DisplayLayout.SaveAsXml(fileName)
			End If

			' Runs whether or not layouts were saved.
			_rm.SaveMissingStrResources()
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Clearing first replaces the rows instead of merging the file into existing ones; a missing
	''' file leaves the current rows untouched.
	''' </summary>
	Private Sub ReadXml(ByVal fileName As String)
		Try
			If System.IO.File.Exists(fileName) Then
				_ds.Clear()
				_ds.ReadXml(fileName)
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Because the relations are nested, child condition rows are written inside their parent rows.
	''' </summary>
	Private Sub WriteXml(ByVal fileName As String)
		Try
			_ds.WriteXml(fileName)
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Applies only to the Value and Value2 cells of data rows whose Field is set and whose host
	''' column is not DateTime, since DateTime fields use a calendar. The value list is named after
	''' the field and created on first use. The host is asked to fill it only while it has no items,
	''' so a filled list is reused for every row using that field.
	''' </summary>
	Private Sub UltraGrid1_BeforeCellListDropDown(ByVal sender As Object, ByVal e As UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
		Try
			If Not e.Cell.Row.IsDataRow Then Exit Sub
			If Not e.Cell.Row.IsDataRow Then Exit Sub
			If e.Cell.Column.Key = "Value" Or e.Cell.Column.Key = "Value2" Then
				'OK
			Else : Exit Sub
			End If

			Dim ugrBe As UltraGrid = CType(sender, UltraGrid)
			Dim FieldName As String = e.Cell.Row.Cells("Field").Value.ToString
			If FieldName.Length = 0 Then Exit Sub
			' The field key must exist in the host grid's band 0, or the lookup throws and ends in
			' the message box.
			If _ug.DisplayLayout.Bands(0).Columns(FieldName).DataType Is GetType(DateTime) Then Exit Sub

			Dim vl As Infragistics.Win.ValueList = Nothing
			If ugrBe.DisplayLayout.ValueLists.Exists(FieldName) Then
				vl = ugrBe.DisplayLayout.ValueLists(FieldName)
			Else : vl = ugrBe.DisplayLayout.ValueLists.Add(FieldName)
			End If

			If vl.ValueListItems.Count = 0 Then
				RaiseEvent FilterFillDropDown(Me, New FilterFillDropDownEventArgs(FieldName, vl))
			End If

			' Attaches the shared list only when the cell does not already point to it.
			If e.Cell.ValueList Is Nothing Then
				e.Cell.ValueList = vl
			Else
				If e.Cell.ValueList.Equals(vl) Then
				Else : e.Cell.ValueList = vl
				End If
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Applies the filter containing the double-clicked row, worked out by FilterApplyToGrid from
	''' the active row.
	''' </summary>
	Private Sub UltraGrid1_DoubleClickRow(ByVal sender As Object, ByVal e As UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
		FilterApplyToGrid()
	End Sub

	''' <summary>
	''' Fits a condition row to its operator, checks its values against the host column type, and
	''' sets the editor style of Value and Value2. IndexOf matches substrings, so "notbetween"
	''' follows the "between" branch and "notisnull" the "isnull" branch. Rows without a Field are
	''' left as they are.
	''' </summary>
	Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
		Try
			If e.Row.Band.Index = 0 Then Exit Sub
			If IsDBNull(e.Row.Cells("Field").Value) Then Exit Sub

			Dim FieldName As String = CType(e.Row.Cells("Field").Value, String)
			Dim ColType As Type = _ug.DisplayLayout.Bands(0).Columns(FieldName).DataType
			' A null Compare gives an empty string and falls through to the single-value branch.
			Dim strComp As String = e.Row.Cells("Compare").Value.ToString
			' Range tests show both value cells, null tests clear and hide both, and every other
			' operator shows Value only and clears Value2.
			If strComp.IndexOf("between") > -1 Then
				e.Row.Cells("Value").Activation = Activation.AllowEdit
				e.Row.Cells("Value").Hidden = False
				e.Row.Cells("Value2").Activation = Activation.AllowEdit
				e.Row.Cells("Value2").Hidden = False
			ElseIf strComp.IndexOf("isnull") > -1 Then
				e.Row.Cells("Value").Value = DBNull.Value
				e.Row.Cells("Value").Activation = Activation.Disabled
				e.Row.Cells("Value").Hidden = True
				e.Row.Cells("Value2").Value = DBNull.Value
				e.Row.Cells("Value2").Activation = Activation.Disabled
				e.Row.Cells("Value2").Hidden = True
			Else
				e.Row.Cells("Value").Activation = Activation.AllowEdit
				e.Row.Cells("Value").Hidden = False
				e.Row.Cells("Value2").Value = DBNull.Value
				e.Row.Cells("Value2").Activation = Activation.Disabled
				e.Row.Cells("Value2").Hidden = True
			End If

			' Only range and comparison operators are checked; "<>" matches through "<". A value
			' that does not parse is cleared, for example "12a" in an Int32 field; like, in and
			' the null tests are not checked.
			If strComp.IndexOf("between") > -1 Or strComp.IndexOf("=") > -1 Or strComp.IndexOf("<") > -1 Or strComp.IndexOf(">") > -1 Then
				If IsDBNull(e.Row.Cells("Value").Value) Then
				Else
					Dim strVal As String = CType(e.Row.Cells("Value").Value, String)
					If ColType Is GetType(DateTime) Then
						Dim x As DateTime = Nothing
						If DateTime.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value").Value = DBNull.Value
						End If
					ElseIf ColType Is GetType(Int16) Then
						Dim x As Int16 = Nothing
						If Int16.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value").Value = DBNull.Value
						End If
					ElseIf ColType Is GetType(Int32) Then
						Dim x As Int32 = Nothing
						If Int32.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value").Value = DBNull.Value
						End If
					ElseIf ColType Is GetType(Double) Then
						Dim x As Double = Nothing
						If Double.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value").Value = DBNull.Value
						End If
					End If
				End If

				If IsDBNull(e.Row.Cells("Value2").Value) Then
				Else
					Dim strVal As String = CType(e.Row.Cells("Value2").Value, String)
					If ColType Is GetType(DateTime) Then
						Dim x As DateTime = Nothing
						If DateTime.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value2").Value = DBNull.Value
						End If
					ElseIf ColType Is GetType(Int16) Then
						Dim x As Int16 = Nothing
						If Int16.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value2").Value = DBNull.Value
						End If
					ElseIf ColType Is GetType(Int32) Then
						Dim x As Int32 = Nothing
						If Int32.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value2").Value = DBNull.Value
						End If
					ElseIf ColType Is GetType(Double) Then
						Dim x As Double = Nothing
						If Double.TryParse(strVal, x) Then
						Else : e.Row.Cells("Value2").Value = DBNull.Value
						End If
					End If
				End If
			End If

			' DateTime fields get calendar editors; other fields get drop-downs bound to the
			' field-named value list, created empty here if missing and filled later by
			' BeforeCellListDropDown.
			With CType(sender, UltraGrid)
				If ColType Is GetType(DateTime) Then
					e.Row.Cells("Value").Style = ColumnStyle.DropDownCalendar
					e.Row.Cells("Value2").Style = ColumnStyle.DropDownCalendar
				Else
					e.Row.Cells("Value").Style = ColumnStyle.DropDown
					e.Row.Cells("Value2").Style = ColumnStyle.DropDown
					If .DisplayLayout.ValueLists.Exists(FieldName) Then
					Else : .DisplayLayout.ValueLists.Add(FieldName)
					End If
					e.Row.Cells("Value").ValueList = .DisplayLayout.ValueLists(FieldName)
					e.Row.Cells("Value2").ValueList = .DisplayLayout.ValueLists(FieldName)
				End If
			End With
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Ctrl+A selects through SelectAll instead of the grid's default handling.
	''' </summary>
	Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
		Try
			If e.Control = True And e.KeyCode = Keys.A Then
				SelectAll(Me.UltraGrid1)
			Else
				Select Case e.KeyCode
					Case Keys.Up
					Case Keys.Down
				End Select
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' First finishes any pending edit outside a calendar cell: a valid value leaves edit mode
	''' keeping the value, an invalid one is cancelled. A right click opens the row popup, though on
	''' a row selector only when a row is active. A left click on a row selector commits the data to
	''' `_ds`.
	''' </summary>
	Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
		Try
			Dim ugrDst As UltraGrid = CType(sender, UltraGrid)
			Dim ugrLastElementEntered As UIElement = ugrDst.DisplayLayout.UIElement.LastElementEntered
			If ugrLastElementEntered Is Nothing Then Exit Sub

			With ugrDst
				If Not IsNothing(.ActiveCell) Then
					If .ActiveCell.IsDataCell AndAlso .ActiveCell.IsInEditMode AndAlso .ActiveCell.Style <> ColumnStyle.DropDownCalendar Then
						If .ActiveCell.EditorResolved.IsValid Then
							.ActiveCell.EditorResolved.ExitEditMode(True, False)
						Else
							.ActiveCell.CancelUpdate()
						End If
					End If
				End If
			End With

			If TypeOf (ugrLastElementEntered) Is RowSelectorUIElement Then
				'row select area
				If e.Button = Windows.Forms.MouseButtons.Right Then
					If ugrDst.ActiveRow Is Nothing Then Exit Sub
					Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
				ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
					UltraGrid1.UpdateData()
				End If
			ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
				Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Imports the row into the same-named table of `ds` and then recurses into its children, so
	''' parents always arrive before their children; `ds` must share `_ds`'s schema.
	''' </summary>
	Private Sub DataRowDeepCopy(ByRef dr As DataRow, ByRef ds As Data.DataSet)
		ds.Tables(dr.Table.TableName).ImportRow(dr)
		For Each rmd As DataRelation In dr.Table.ChildRelations
			For Each cr As DataRow In dr.GetChildRows(rmd)
				DataRowDeepCopy(cr, ds)
			Next
		Next
	End Sub

	''' <summary>
	''' Prunes incomplete conditions below each top-level row and then commits the deletions, so
	''' DataDsDeepSql sees only the remaining rows.
	''' </summary>
	Private Sub DataDsDeepClear(ByRef ds As Data.DataSet)
		For Each dr0 As DataRow In ds.Tables(0).Rows
			For Each rmd As DataRelation In dr0.Table.ChildRelations
				For Each cr As DataRow In dr0.GetChildRows(rmd)
					DataRowDeepClear(cr)
				Next
			Next
		Next
		ds.AcceptChanges()
	End Sub

	''' <summary>
	''' Deletes a condition with no Field or Compare, or with no Value unless the operator is isnull
	''' or notisnull. For example, a Field "Name" with "like" and an empty Value is removed. Its
	''' children are then deleted by the relation's cascade instead of being visited.
	''' </summary>
	Private Sub DataRowDeepClear(ByRef dr As DataRow)
		If IsDBNull(dr("Field")) Or IsDBNull(dr("Compare")) Then
			dr.Delete()
		ElseIf IsDBNull(dr("Value")) And (dr("Compare").ToString <> "isnull" AndAlso dr("Compare").ToString <> "notisnull") Then
			dr.Delete()
		Else
			For Each rmd As DataRelation In dr.Table.ChildRelations
				For Each cr As DataRow In dr.GetChildRows(rmd)
					DataRowDeepClear(cr)
				Next
			Next
		End If
	End Sub

	''' <summary>
	''' Feeds each condition directly under a top-level row into DataRowDeepSql; `_sb1`, `_sb2` and
	''' `_dic` must already be reset by the caller.
	''' </summary>
	Private Sub DataDsDeepSql(ByRef ds As Data.DataSet)
		For Each dr0 As DataRow In ds.Tables(0).Rows
			For Each rmd As DataRelation In dr0.Table.ChildRelations
				For Each cr As DataRow In dr0.GetChildRows(rmd)
					DataRowDeepSql(cr)
				Next
			Next
		Next
	End Sub

	Private _sb1 As StringBuilder
	Private _sb2 As StringBuilder
	Private _dic As SerializableDictionary(Of String, Object) = Nothing
	Private Sub DataRowDeepSql(ByRef dr As DataRow)
		Dim fieldName As String = dr("Field").ToString
		Dim comp As String = dr("Compare").ToString
		Dim link As String = dr("Link").ToString
		' The field must be a column key of the host grid's band 0.
		Dim FieldType As Type = _ug.DisplayLayout.Bands(0).Columns(fieldName).DataType
		Dim MaxLength As Integer = _ug.DisplayLayout.Bands(0).Columns(fieldName).MaxLength
		Dim ParameterName As String = ""
		Dim ParameterName2 As String = ""
		Dim ParameterValue As String = ""
		Dim ParameterValue2 As String = ""
		If Not IsDBNull(dr("Value")) Then ParameterValue = dr("Value").ToString
		If Not IsDBNull(dr("Value2")) Then ParameterValue2 = dr("Value2").ToString

		Select Case comp
			Case "isnull"
				_sb1.Append(String.Format("{0} IS NULL {1} ", fieldName, link))
				_sb2.Append(String.Format("{0} IS NULL {1} ", fieldName, link))
			Case "notisnull"
				_sb1.Append(String.Format("NOT({0} IS NULL) {1} ", fieldName, link))
				_sb2.Append(String.Format("NOT({0} IS NULL) {1} ", fieldName, link))
			Case "like"
				' Like tests treat the value as text, so the parameter is stored as a string and
				' the literal is quoted.
				FieldType = GetType(String)
				ParameterName = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
				_sb1.Append(String.Format("{0} LIKE {2} {1} ", fieldName, link, ParameterName))
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, True)
				_sb2.Append(String.Format("{0} LIKE {2} {1} ", fieldName, link, ParameterValue))
			Case "notlike"
				FieldType = GetType(String)
				ParameterName = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
				_sb1.Append(String.Format("NOT({0} LIKE {2}) {1} ", fieldName, link, ParameterName))
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, True)
				_sb2.Append(String.Format("NOT({0} LIKE {2}) {1} ", fieldName, link, ParameterValue))
			Case "between"
				' A range takes two consecutive parameters, for example @F3 and @F4.
				ParameterName = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
				ParameterName2 = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName2, FieldType, MaxLength, ParameterValue2)
				_sb1.Append(String.Format("{0} BETWEEN {2} AND {3} {1} ", fieldName, link, ParameterName, ParameterName2))
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, False)
				ParameterValue2 = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue2, False)
				_sb2.Append(String.Format("{0} BETWEEN {2} AND {3} {1} ", fieldName, link, ParameterValue, ParameterValue2))
			Case "notbetween"
				ParameterName = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
				ParameterName2 = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName2, FieldType, MaxLength, ParameterValue2)
				_sb1.Append(String.Format("NOT({0} BETWEEN {2} AND {3}) {1} ", fieldName, link, ParameterName, ParameterName2))
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, False)
				ParameterValue2 = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue2, False)
				_sb2.Append(String.Format("NOT({0} BETWEEN {2} AND {3}) {1} ", fieldName, link, ParameterValue, ParameterValue2))
			Case "in"
				FieldType = GetType(String)
				' A value starting with "select" is placed inside IN(...) as it stands, without a
				' parameter; any other value becomes a single string parameter.
				If ParameterValue.StartsWith("select") Then
					_sb1.Append(String.Format("{0} IN({2}) {1} ", fieldName, link, ParameterValue))
				Else
					ParameterName = String.Format("@F{0}", _dic.Count + 1)
					DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
					_sb1.Append(String.Format("{0} IN({2}) {1} ", fieldName, link, ParameterName))
				End If
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, True)
				_sb2.Append(String.Format("{0} IN({2}) {1} ", fieldName, link, ParameterValue))
			Case "notin"
				FieldType = GetType(String)
				If ParameterValue.StartsWith("select") Then
					_sb1.Append(String.Format("{0} NOT IN({2}) {1} ", fieldName, link, ParameterValue))
				Else
					ParameterName = String.Format("@F{0}", _dic.Count + 1)
					DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
					_sb1.Append(String.Format("{0} NOT IN({2}) {1} ", fieldName, link, ParameterName))
				End If
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, True)
				_sb2.Append(String.Format("{0} NOT IN({2}) {1} ", fieldName, link, ParameterValue))

			Case Else
				' Comparison operators such as "=" or "<>" come from the Compare list and are
				' written between field and parameter as they stand.
				ParameterName = String.Format("@F{0}", _dic.Count + 1)
				DicParameterAdd(ParameterName, FieldType, MaxLength, ParameterValue)
				_sb1.Append(String.Format("{0} {3} {2} {1} ", fieldName, link, ParameterName, comp))
				ParameterValue = GetParameterStr(fieldName, FieldType, MaxLength, ParameterValue, False)
				_sb2.Append(String.Format("{0} {3} {2} {1} ", fieldName, link, ParameterValue, comp))
		End Select

		' A parent's link precedes the opening parenthesis, and the last child leaves its link
		' before the closing one; FilterApplyToGrid moves that link out afterwards.
		For Each rmd As DataRelation In dr.Table.ChildRelations
			If dr.GetChildRows(rmd).Length > 0 Then
				_sb1.Append(" (")
				_sb2.Append(" (")
				For Each cr As DataRow In dr.GetChildRows(rmd)
					DataRowDeepSql(cr)
				Next
				_sb1.Append(") ")
				_sb2.Append(") ")
			End If
		Next
	End Sub

	''' <summary>
	''' Repeats a case-insensitive replacement until strFind no longer occurs, which handles nested
	''' closers. For example, " or ) )" becomes " ) or )" on the first pass and " ) ) or" on the
	''' second. strReplace must not contain strFind, or the loop never ends.
	''' </summary>
	Private Function StrReplDeep(ByVal strText As String, ByVal strFind As String, ByVal strReplace As String) As String
		Do While strText.IndexOf(strFind, StringComparison.CurrentCultureIgnoreCase) <> -1
			strText = Replace(strText, strFind, strReplace, 1, -1, CompareMethod.Text)
		Loop
		Return strText
	End Function

	''' <summary>
	''' Converts the text to the host column's type with VB conversions under the current culture,
	''' and stores it. Any type not listed is stored as the original string. A value that cannot be
	''' converted throws, and FilterApplyToGrid then shows a message box without raising
	''' FilterApply.
	''' </summary>
	Private Sub DicParameterAdd(ByVal ParameterName As String, ByVal FieldType As Type, ByVal MaxLength As Integer, ByVal ParameterValue As String)
		If FieldType Is GetType(Byte) Then
			_dic.Add(ParameterName, CType(ParameterValue, Byte))
		ElseIf FieldType Is GetType(DateTime) Then
			_dic.Add(ParameterName, CType(ParameterValue, DateTime))
		ElseIf FieldType Is GetType(Double) Then
			' Both "." and "," become the current decimal separator first; for example, under a
			' comma culture "279.3" becomes "279,3" and converts to 279.3.
			ParameterValue = ParameterValue.Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
			ParameterValue = ParameterValue.Replace(",", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) 'To deck with unpermitted value 279,3 and return 279.3
			_dic.Add(ParameterName, CType(ParameterValue, Double))
		ElseIf FieldType Is GetType(Int16) Then
			_dic.Add(ParameterName, CType(ParameterValue, Int16))
		ElseIf FieldType Is GetType(Int32) Then
			_dic.Add(ParameterName, CType(ParameterValue, Int32))
		Else
			_dic.Add(ParameterName, ParameterValue)
		End If
	End Sub

	''' <summary>
	''' Formats a value as a literal for the second text. Like-style values are always quoted, with
	''' apostrophes doubled, for example O'Hara becomes 'O''Hara'. Otherwise Double uses "." as
	''' decimal point, DateTime becomes #month/day/year#, String is quoted, and other types such as
	''' integers stay unchanged.
	''' </summary>
	Private Function GetParameterStr(ByVal ParameterName As String, ByVal FieldType As Type, ByVal MaxLength As Integer, ByVal ParameterValue As String, ByVal bolIsLike As Boolean) As String
		If bolIsLike Then
			If FieldType Is GetType(Double) Then
				ParameterValue = ParameterValue.Replace(",", ".")
			ElseIf FieldType Is GetType(DateTime) Then
				ParameterValue = CDate(ParameterValue).ToString
			End If
			ParameterValue = "'" & ParameterValue.Replace("'", "''") & "'"
		Else
			If FieldType Is GetType(Double) Then
				ParameterValue = ParameterValue.Replace(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, ".")
			ElseIf FieldType Is GetType(DateTime) Then
				' The escaped slashes stay literal, so the separator is "/" whatever the culture's
				' date separator is.
				ParameterValue = "#" & CDate(ParameterValue).ToString("MM\/dd\/yyyy") & "#"
			ElseIf FieldType Is GetType(String) Then
				ParameterValue = "'" & ParameterValue.Replace("'", "''") & "'"
			End If
		End If
		Return ParameterValue
	End Function


	''' <summary>
	''' Commits pending grid edits first, so every action sees current values, then dispatches on
	''' the tool key.
	''' </summary>
	Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
		Try
			Me.UltraGrid1.UpdateData()
			If e.Tool.Key = "ToolCustomize" Then
				UltraTbsMngCustomize()
			ElseIf e.Tool.Key = "ToolFilterAddMode" Then
				FilterAddModeToggle()
			ElseIf e.Tool.Key = "ToolFilterEdit" Then
				EditToggle()
			ElseIf e.Tool.Key = "ToolFilterClearSelected" Then
				' Clears only the values of selected condition rows; fields, operators and links
				' stay in place.
				For Each r As UltraGridRow In UltraGrid1.Selected.Rows
					If r.Band.Index > 0 Then
						r.Cells("Value").Value = DBNull.Value
						r.Cells("Value2").Value = DBNull.Value
					End If
				Next
				UltraGrid1.UpdateData()
			ElseIf e.Tool.Key = "ToolFilterClearAll" Then
				For Each r As UltraGridRow In UltraGrid1.Rows.GetRowEnumerator(GridRowType.DataRow, Nothing, Nothing)
					If r.Band.Index > 0 Then
						r.Cells("Value").Value = DBNull.Value
						r.Cells("Value2").Value = DBNull.Value
					End If
				Next
				UltraGrid1.UpdateData()
			ElseIf e.Tool.Key = "ToolFilterFilterOn" Then
				FilterApplyToGrid()
			ElseIf e.Tool.Key = "ToolFilterFilterOff" Then
				FilterRemoveFromGrid()
			ElseIf e.Tool.Key = "ToolRowFilterClear" Then
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Makes every tool visible before opening the customize dialog, so tools hidden earlier can be
	''' placed again.
	''' </summary>
	Private Sub UltraTbsMngCustomize()
		Try
			Dim t As ToolBase
			For Each t In Me.UltraToolbarsManager1.Tools
				t.CustomizedVisible = DefaultableBoolean.True
				t.SharedProps.Visible = True
			Next
			Me.UltraToolbarsManager1.Customize()
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Reads Checked after the click has toggled it, so the grid follows the button's new state.
	''' </summary>
	Private Sub EditToggle()
		If CType(Me.UltraToolbarsManager1.Tools("ToolFilterEdit"), StateButtonTool).Checked Then
			EditOn()
		Else
			EditOff()
		End If
	End Sub

	''' <summary>
	''' Only changes the add row while editing is on; with add mode checked, new filters are entered
	''' at the bottom.
	''' </summary>
	Private Sub FilterAddModeToggle()
		If CType(Me.UltraToolbarsManager1.Tools("ToolFilterEdit"), StateButtonTool).Checked Then
			With UltraGrid1
				If FilterAddMode() Then
					.DisplayLayout.Bands(0).Override.AllowAddNew = AllowAddNew.FixedAddRowOnBottom
				Else
					.DisplayLayout.Bands(0).Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
				End If
			End With
		End If
	End Sub

	Private Function FilterAddMode() As Boolean
		If CType(Me.UltraToolbarsManager1.Tools("ToolFilterAddMode"), StateButtonTool).Checked Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Enables adding and deleting rows, and editing of filter names and of each condition's Field,
	''' Compare and Link. Band 0's own override takes precedence over the layout-wide setting, so
	''' only band 0 follows the add mode. Value and Value2 are not touched here.
	''' </summary>
	Private Sub EditOn()
		With UltraGrid1
			.DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop

			If FilterAddMode() Then
				.DisplayLayout.Bands(0).Override.AllowAddNew = AllowAddNew.FixedAddRowOnBottom
			Else
				.DisplayLayout.Bands(0).Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
			End If

			.DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
			For Each b As UltraGridBand In .DisplayLayout.Bands
				If b.Index = 0 Then
					b.Columns("FilterName").CellActivation = Activation.AllowEdit
				Else
					b.Columns("Field").CellActivation = Activation.AllowEdit
					b.Columns("Compare").CellActivation = Activation.AllowEdit
					b.Columns("Link").CellActivation = Activation.AllowEdit
				End If
			Next
		End With
	End Sub

	''' <summary>
	''' Reverses EditOn for the add rows, deletion and structure columns, while Value and Value2
	''' stay editable per row, so values can still be changed with editing off.
	''' </summary>
	Private Sub EditOff()
		With UltraGrid1
			.DisplayLayout.Override.AllowAddNew = AllowAddNew.No
			.DisplayLayout.Bands(0).Override.AllowAddNew = AllowAddNew.No

			.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
			For Each b As UltraGridBand In .DisplayLayout.Bands
				If b.Index = 0 Then
					b.Columns("FilterName").CellActivation = Activation.Disabled
				Else
					b.Columns("Field").CellActivation = Activation.Disabled
					b.Columns("Compare").CellActivation = Activation.Disabled
					b.Columns("Link").CellActivation = Activation.Disabled
				End If
			Next
		End With
	End Sub

	''' <summary>
	''' Picks the filter to apply. It takes the only row; or the first row when nothing or the
	''' filter row is active; otherwise it climbs from the active row to its band-0 ancestor. It
	''' then builds both condition texts from a pruned copy of that filter and raises FilterApply.
	''' </summary>
	Private Sub FilterApplyToGrid()
		Try
			Dim ugrFilter As UltraGridRow = Nothing
			With UltraGrid1
				If .Rows.Count = 0 Then Exit Sub
				If .Rows.Count = 1 Then
					ugrFilter = .Rows(0)
				Else
					If .ActiveRow Is Nothing Then
						ugrFilter = .Rows(0)
					ElseIf .ActiveRow.IsFilterRow Then
						ugrFilter = .Rows(0)
					Else
						Dim uGridRow0 As UltraGridRow = .ActiveRow
						Do While uGridRow0.Band.Index <> 0
							uGridRow0 = uGridRow0.ParentRow
						Loop
						ugrFilter = uGridRow0
					End If
				End If
			End With
			' An unnamed filter fails the String cast and ends in the message box without raising
			' the event.
			Dim dr As DataRow = CType(ugrFilter.ListObject, DataRowView).Row
			Dim strFilterName As String = CType(dr("FilterName"), String)
			UltraGrid1.UpdateData()
			Dim ds As Data.DataSet
			' Clone copies only the schema, so the copy holds just the chosen filter's rows.
			ds = _ds.Clone
			DataRowDeepCopy(dr, ds)
			' With rows Unchanged, Delete during pruning only marks them, and the AcceptChanges in
			' DataDsDeepClear then removes them.
			ds.AcceptChanges()
			DataDsDeepClear(ds)
			If _dic Is Nothing Then _dic = New SerializableDictionary(Of String, Object)
			_dic.Clear()
			_sb1 = New StringBuilder
			_sb2 = New StringBuilder
			DataDsDeepSql(ds)
			Dim strFilter1 As String = _sb1.ToString

			' Moves each link that sits before a closing parenthesis to after it. For example, "A
			' = @F1 and  (B = @F2 or ) " becomes "A = @F1 and  (B = @F2 ) or ", and after Trim and
			' the ending checks below it becomes "A = @F1 and  (B = @F2 )".
			strFilter1 = StrReplDeep(strFilter1, " and )", " ) and")
			strFilter1 = StrReplDeep(strFilter1, " and not )", " ) and not")
			strFilter1 = StrReplDeep(strFilter1, " or )", " ) or")
			strFilter1 = StrReplDeep(strFilter1, " or not )", " ) or not")
			strFilter1 = strFilter1.Trim
			' Drops the link left by the last condition; " and" is tested before " and not", and
			' "and not" does not end in " and", so only the matching ending is removed.
			If strFilter1.EndsWith(" and", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter1 = strFilter1.Substring(0, strFilter1.Length - " and".Length)
			End If
			If strFilter1.EndsWith(" and not", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter1 = strFilter1.Substring(0, strFilter1.Length - " and not".Length)
			End If
			If strFilter1.EndsWith(" or", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter1 = strFilter1.Substring(0, strFilter1.Length - " or".Length)
			End If
			If strFilter1.EndsWith(" or not", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter1 = strFilter1.Substring(0, strFilter1.Length - " or not".Length)
			End If
			' Same tidying for the literal text, so both strings keep the same structure.
			Dim strFilter2 As String = _sb2.ToString
			strFilter2 = StrReplDeep(strFilter2, " and )", " ) and")
			strFilter2 = StrReplDeep(strFilter2, " and not )", " ) and not")
			strFilter2 = StrReplDeep(strFilter2, " or )", " ) or")
			strFilter2 = StrReplDeep(strFilter2, " or not )", " ) or not")
			strFilter2 = strFilter2.Trim
			If strFilter2.EndsWith(" and", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter2 = strFilter2.Substring(0, strFilter2.Length - " and".Length)
			End If
			If strFilter2.EndsWith(" and not", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter2 = strFilter2.Substring(0, strFilter2.Length - " and not".Length)
			End If
			If strFilter2.EndsWith(" or", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter2 = strFilter2.Substring(0, strFilter2.Length - " or".Length)
			End If
			If strFilter2.EndsWith(" or not", StringComparison.CurrentCultureIgnoreCase) Then
				strFilter2 = strFilter2.Substring(0, strFilter2.Length - " or not".Length)
			End If

			' The argument order is name, literal text, parameterized text, parameter dictionary
			' and ToolRowFilterClear state.
			RaiseEvent FilterApply(Me, New FilterApplyEventArgs(strFilterName, strFilter2, strFilter1, _dic, Me.RowFilterClear))
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	Private Sub FilterRemoveFromGrid()
		Try
			RaiseEvent FilterRemove(Me, New FilterRemoveEventArgs(String.Empty, Me.RowFilterClear))
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Replaces the selection: when a cell is being edited, its text is selected. Otherwise, for a
	''' child row, all siblings under the same parent are selected, and for a top-level row, all
	''' top-level rows that pass the grid's filter.
	''' </summary>
	Private Sub SelectAll(ByRef grid As Infragistics.Win.UltraWinGrid.UltraGrid)
		Try
			With grid
				.Selected.Rows.Clear()
				If Not .ActiveCell Is Nothing AndAlso .ActiveCell.IsInEditMode Then
					.ActiveCell.SelectAll()
				Else
					If Not .ActiveRow Is Nothing Then
						If .ActiveRow.HasParent Then
							Dim x As RowEnumerator = .ActiveRow.ParentRow.ChildBands(.ActiveRow.Band.Key).Rows.GetEnumerator
							While x.MoveNext
								x.Current.Selected = True
							End While
						Else
							.Selected.Rows.AddRange(.Rows.GetFilteredInNonGroupByRows)
						End If
					End If
				End If
			End With
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Returns False when the tool cannot be found or cast, instead of throwing.
	''' </summary>
	Public Function RowFilterClear() As Boolean
		Try
			Return DirectCast(Me.UltraToolbarsManager1.Tools("ToolRowFilterClear"), StateButtonTool).Checked
		Catch ex As Exception
			Return False
		End Try
	End Function

#Region "UGRID_DRAGDROP"
	''' <summary>
	''' KeyState bit masks; holding Ctrl (8) while dragging switches the insertion point from after
	''' the target row to before it.
	''' </summary>
	Private Const _CTRL As Integer = 8
	Private Const _SHIFT As Integer = 4

	''' <summary>
	''' Only top-level filter rows start a drag. The active cell is deactivated first, and the
	''' selected rows collection becomes the drag data that DragOver and DragDrop read back by type.
	''' </summary>
	Private Sub UltraGrid1_SelectionDrag(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid1.SelectionDrag
		Try
			Dim grid As UltraGrid = TryCast(sender, UltraGrid)
			If grid.Selected.Rows.Count = 0 Then Exit Sub
			If grid.Selected.Rows(0).Band.Index > 0 Then
				'Nothing for ChildBands do
			Else
				grid.PerformAction(UltraGridAction.DeactivateCell)
				grid.DoDragDrop(grid.Selected.Rows, DragDropEffects.Move)
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' The effect starts as None and becomes Move only over a data row that is not itself being
	''' dragged. Within 20 pixels of the top or bottom edge, the grid scrolls one line. The target
	''' row's selector shows Bmp0 for insertion after it or Bmp1 for insertion before it.
	''' </summary>
	Private Sub UltraGrid1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraGrid1.DragOver
		Try
			e.Effect = DragDropEffects.None

			Dim bInsertAfter As Boolean = True
			If (e.KeyState And _CTRL) = _CTRL Then
				bInsertAfter = False
			End If

			Dim grid As UltraGrid = TryCast(sender, UltraGrid)
			' Drag coordinates arrive in screen space and are converted to grid client coordinates
			' for hit testing.
			Dim pointInGridClientCoords As Point = grid.PointToClient(New Point(e.X, e.Y))

			' check if we have to scroll the grid
			' scrolling can happen when dragging rows to a location outside the visible area of the grid. 
			If pointInGridClientCoords.Y < 20 Then
				grid.ActiveRowScrollRegion.Scroll(RowScrollAction.LineUp)
			ElseIf pointInGridClientCoords.Y > grid.Height - 20 Then
				grid.ActiveRowScrollRegion.Scroll(RowScrollAction.LineDown)
			End If

			' get the rows that are being dragged
			' if you are dragging a group of rows this collection will
			' contain them.     
			Dim rows As SelectedRowsCollection = DirectCast(e.Data.GetData(GetType(SelectedRowsCollection)), SelectedRowsCollection)
			If rows Is Nothing Then Exit Sub

			' a drag-drop would only be allowed if the rows are 
			' being dragged over a row. so, let us get this row.
			Dim ugrDst As UIElement = grid.DisplayLayout.UIElement.ElementFromPoint(pointInGridClientCoords)

			If Not ugrDst Is Nothing Then
				' Searching ancestors finds the row from any element inside it, such as a cell.
				Dim dragOverRow As UltraGridRow = TryCast(ugrDst.GetContext(GetType(UltraGridRow), True), UltraGridRow)
				If Not dragOverRow Is Nothing AndAlso dragOverRow.IsDataRow Then
					' When the pointer moves to another row, the previous row's indicator is
					' cleared before `_ugrOver` changes.
					If dragOverRow.Equals(_ugrOver) Then
					Else
						UgrOverHighlight(bInsertAfter) = False
						_ugrOver = dragOverRow
					End If
					If rows.IndexOf(dragOverRow) > -1 Then
						e.Effect = DragDropEffects.None
					Else
						UgrOverHighlight(bInsertAfter) = True
						e.Effect = DragDropEffects.Move
					End If
				Else
					UgrOverHighlight(bInsertAfter) = False
					e.Effect = DragDropEffects.None
				End If
			Else
				UgrOverHighlight(bInsertAfter) = False
				e.Effect = DragDropEffects.None
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' The row currently showing the drop indicator; shared by DragOver, DragLeave, DragDrop and
	''' UgrOverHighlight.
	''' </summary>
	Private _ugrOver As UltraGridRow = Nothing
	''' <summary>
	''' Clearing ignores the insert direction, so True is passed only to fill the argument.
	''' </summary>
	Private Sub UltraGrid1_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.DragLeave
		UgrOverHighlight(True) = False
	End Sub

	''' <summary>
	''' Moves the dragged filters with all their conditions. Each is copied into a clone and its
	''' original deleted; the cascade removes its conditions too. The copies are then reinserted at
	''' the target row or appended. For example, with the target at index 2 and rows A and B dropped
	''' after it, A goes to 3 and B to 4. With Ctrl held, A goes to 2 and B to 3.
	''' </summary>
	Private Sub UltraGrid1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles UltraGrid1.DragDrop
		Try

			UgrOverHighlight(True) = False
			Dim ugrDst As UltraGridRow = TryCast(CType(sender, UltraGrid).DisplayLayout.UIElement.ElementFromPoint(UltraGrid1.PointToClient(New Point(e.X, e.Y))).GetContext(GetType(UltraGridRow), True), UltraGridRow)
			If ugrDst Is Nothing Then Exit Sub

			Dim dstIndex As Integer = ugrDst.ListIndex

			' get a collection of the source rows that are being dragged.
			Dim rows As SelectedRowsCollection = DirectCast(e.Data.GetData(GetType(SelectedRowsCollection)), SelectedRowsCollection)
			If rows.Count = 0 Then Exit Sub

			Dim bInsertAfter As Boolean = True
			If (e.KeyState And _CTRL) = _CTRL Then
				bInsertAfter = False
			End If

			' Create a collection of source rows based on selected rows collection. This is neccessary to do here as removing 
			' the rows from the grid will affect the selected rows collection.
			Dim oldSelected As DataRow() = New DataRow(rows.Count - 1) {}
			Dim index As Integer = -1

			For index = 0 To rows.Count - 1
				oldSelected(index) = CType(rows(index).ListObject, DataRowView).Row
			Next
			' The clone keeps the copies while the originals are deleted, and the copies keep the
			' same Guid keys, so the conditions still match their filters when added back.
			Dim ds As Data.DataSet = _ds.Clone
			Dim dr As DataRow = Nothing
			For Each dr In oldSelected
				DataSetRowAddWithChildRows(ds, dr)
				dr.Delete()
			Next
			ds.AcceptChanges()
			' Committing makes the deletions final before the target's index is looked up, so the
			' index counts only rows that remain.
			_ds.AcceptChanges()

			Dim row0 As DataRow = CType(ugrDst.ListObject, DataRowView).Row
			' A target that is a condition row is not in the Filter table, gives -1, and the moved
			' filters are appended at the end.
			index = _ds.Tables(0).Rows.IndexOf(row0)
			If index = -1 Then
				For Each dr In ds.Tables(0).Rows
					DataSetRowAddWithChildRows(_ds, dr)
				Next
			Else
				For Each dr In ds.Tables(0).Rows
					' For insertion after, the index moves first; for insertion before, it moves
					' afterwards, so the moved rows keep their relative order.
					If bInsertAfter Then index = index + 1
					DataSetRowInsertAtWithChildRows(_ds, dr, index)
					If bInsertAfter = False Then index = index + 1
				Next
			End If

		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' Copies the row's values into a new row at pos and appends its children with
	''' DataSetRowAddWithChildRows; only the top-level position matters, since children are grouped
	''' by key.
	''' </summary>
	Private Sub DataSetRowInsertAtWithChildRows(ByRef dsDst As DataSet, ByRef drSrc As DataRow, ByVal pos As Integer)
		Dim drDst As DataRow = Nothing
		Dim strTabName As String = drSrc.Table.TableName
		drDst = dsDst.Tables(strTabName).NewRow
		drDst.ItemArray = drSrc.ItemArray
		dsDst.Tables(strTabName).Rows.InsertAt(drDst, pos)
		For Each rmd0 As DataRelation In drSrc.Table.ChildRelations
			For Each cr0 As DataRow In drSrc.GetChildRows(rmd0)
				DataSetRowAddWithChildRows(dsDst, cr0)
			Next
		Next
	End Sub

	''' <summary>
	''' Adds the parent before recursing into its children, so each child's foreign key finds its
	''' parent.
	''' </summary>
	Private Sub DataSetRowAddWithChildRows(ByRef dsDst As DataSet, ByRef drSrc As DataRow)
		Dim drDst As DataRow = Nothing
		Dim strTabName As String = drSrc.Table.TableName
		drDst = dsDst.Tables(strTabName).NewRow
		drDst.ItemArray = drSrc.ItemArray
		dsDst.Tables(strTabName).Rows.Add(drDst)
		For Each rmd0 As DataRelation In drSrc.Table.ChildRelations
			For Each cr0 As DataRow In drSrc.GetChildRows(rmd0)
				DataSetRowAddWithChildRows(dsDst, cr0)
			Next
		Next
	End Sub

	''' <summary>
	''' Only when band 0's add row sits at the bottom, the new filter row is passed to InsertAt at
	''' position 0 and scrolled into view.
	''' </summary>
	Private Sub UltraGrid1_AfterRowInsert(ByVal sender As Object, ByVal e As UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowInsert
		Try
			If e.Row.Band.Index = 0 Then
				If UltraGrid1.DisplayLayout.Bands(0).Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop Then
				Else
					Dim drSrc As DataRow = CType(e.Row.ListObject, DataRowView).Row
					_ds.Tables(0).Rows.InsertAt(drSrc, 0)
					UltraGrid1.ActiveRowScrollRegion.ScrollRowIntoView(e.Row)
				End If
			Else
				'Nothing for ChildBands do
			End If
		Catch ex As Exception
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try
	End Sub

	''' <summary>
	''' The getter reports whether `_ugrOver` shows a drop image. Setting True shows Bmp0 for
	''' insertion after or Bmp1 for insertion before, and assigns only when the image differs.
	''' Setting False removes the image and forgets the row; a row without an image stays in
	''' `_ugrOver`.
	''' </summary>
	Private Property UgrOverHighlight(ByVal bInsertAfter As Boolean) As Boolean
		Get
			If _ugrOver Is Nothing Then
				Return False
			Else
				If _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing Then
					Return False
				Else
					Return True
				End If
			End If
		End Get
		Set(ByVal bNewVal As Boolean)
			If bNewVal Then
				If bInsertAfter Then
					If _ugrOver Is Nothing Then
					Else
						If _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing OrElse _ugrOver.RowSelectorAppearance.ImageBackground.Equals(Bmp0) = False Then
							_ugrOver.RowSelectorAppearance.ImageBackground = Bmp0
						End If
					End If
				Else
					If _ugrOver Is Nothing Then
					Else
						If _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing OrElse _ugrOver.RowSelectorAppearance.ImageBackground.Equals(Bmp1) = False Then
							_ugrOver.RowSelectorAppearance.ImageBackground = Bmp1
						End If
					End If
				End If
			Else
				If _ugrOver Is Nothing Then
				Else
					If _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing Then
					Else
						_ugrOver.RowSelectorAppearance.ImageBackground = Nothing
						_ugrOver = Nothing
					End If
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Cached once per control, so repeated DragOver calls reuse the same Bitmap and the Equals
	''' check in UgrOverHighlight can match it.
	''' </summary>
	Private _bmp0 As Bitmap = Nothing
	''' <summary>
	''' A 12x12 image with a filled block over the upper ten pixel rows and a line across the bottom
	''' two, marking insertion after the row; the row selector stretches it.
	''' </summary>
	Private ReadOnly Property Bmp0() As Bitmap
		Get
			If _bmp0 Is Nothing Then
				_bmp0 = New Bitmap(12, 12)
				Using g As Graphics = Graphics.FromImage(_bmp0)
					Dim p As Pen = New Pen(SystemColors.HotTrack, 1.0)
					Dim sb As SolidBrush = New SolidBrush(SystemColors.ActiveCaption)
					g.FillRectangle(sb, 0, 0, 12, 10)
					g.DrawRectangle(p, 0, 10, 11, 1)
				End Using
			End If
			Return _bmp0
		End Get
	End Property

	''' <summary>
	''' Cached the same way as `_bmp0`.
	''' </summary>
	Private _bmp1 As Bitmap = Nothing
	''' <summary>
	''' The mirror of Bmp0: the line sits across the top two pixel rows and the block below it,
	''' marking insertion before the row.
	''' </summary>
	Private ReadOnly Property Bmp1() As Bitmap
		Get
			If _bmp1 Is Nothing Then
				_bmp1 = New Bitmap(12, 12)
				Using g As Graphics = Graphics.FromImage(_bmp1)
					Dim p As Pen = New Pen(SystemColors.HotTrack, 1.0)
					Dim sb As SolidBrush = New SolidBrush(SystemColors.ActiveCaption)
					g.FillRectangle(sb, 0, 2, 12, 10)
					g.DrawRectangle(p, 0, 0, 11, 1)
				End Using
			End If
			Return _bmp1
		End Get
	End Property
#End Region 'UGRID_DRAGDROP

#End Region 'Control

End Class
