' Builds a review-and-import dialog that runs inside a host plugin. Rows from the table loaded
' from the XlsFile setting are filtered and grouped by AS_Nummer into one row each in the
' NcDataNew table of _objDs. DataLoad matches each row by Name against NCDATA, gives it a status
' from 0 to 3 and puts the matching NCDATA rows under it in NcDataOrg, which the grid shows as its
' child band. ErpImport then writes status 0 and status 2 rows to the database through
' ErpImportRecord, creates their directories and optional HTML files, and filters the host grid to
' the imported filenames. Load must build the settings objects and _objDs before UltraGridInit
' binds the grid, and DataLoad must set _objDtM before UltraGridColInit builds the machine list.
Imports System.Data.Common
Imports System.Numerics
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports PluginIface
Imports PluginIface.PluginDllIface
Imports EvteVik
Imports BrariTro
Imports JalleLia
Imports MelneNor
Imports MelneNorResources
Imports MelneNorSettings

Public Class frmMain
#Region "Constructors"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#End Region

#Region "Member"
    Private myHost As IPluginHost = Nothing
    ''' <summary>
    ''' Must be assigned before the form loads. Load, DataLoad, ErpImport and the filter methods all
    ''' read Parent from it for the host grid, the database connection, the host dataset and the
    ''' host's own FilterRowApply.
    ''' </summary>
    Private myPlugin As IPlugin = Nothing
    Private _UTbsMngEvent As UTbsMngEvent
    Private _intRecords As Integer = 0
    Private _objDs As clsDsOpl
    ''' <summary>
    ''' After loading it is keyed on FILENAME, and DataLoad searches it by NAME to find matches for
    ''' each grouped row.
    ''' </summary>
    Private _objDtD As DataTable ' alle Datensätze von NCDATA im Filter ausgewählte Datensätze
    Private _objDsCam As DataSet
    ''' <summary>
    ''' Machine table taken from the host dataset. It feeds the Machine drop-down, the default
    ''' machine for each row, and the Rows.Find(Machine) lookup in ErpImportRecord, so the table
    ''' needs a primary key.
    ''' </summary>
    Private _objDtM As DataTable
    ''' <summary>
    ''' Kept as text and read from StACam in ErpImport with a default of 9. It is converted with
    ''' CInt only when a new filename is padded.
    ''' </summary>
    Private _PrimaryKeyNumLength As String = ""
    ''' <summary>
    ''' Amount added to _FilenameMaxNumber for each new record. It defaults to 1 and is converted
    ''' with CDbl at the point of use.
    ''' </summary>
    Private _PrimaryKeyNumStep As String = ""
    Private _PrimaryKeyCharacterCasing As System.Windows.Forms.CharacterCasing = Windows.Forms.CharacterCasing.Normal
    Private _Country As String = "044"
    ''' <summary>
    ''' Highest all-digit Filename or ProgramNumber found in DATA at the start of an import. Every
    ''' new record in the same run advances it, so consecutive new rows get consecutive numbers.
    ''' </summary>
    Private _FilenameMaxNumber As BigInteger
    Private _LoginUser As String = ""
    Private _XlsFile As String = String.Empty
    ''' <summary>
    ''' Read from StA at each import. When True, ErpImportRecord saves the row's Html column as
    ''' &lt;Filename&gt;.html under the job directory.
    ''' </summary>
    Private _HtmlCreate As Boolean = False
    Private _HtmlDirSub As String = String.Empty
#End Region

#Region "Properties"
    Public Property PluginHost() As PluginIface.PluginDllIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPluginHost)
            myHost = value
        End Set
    End Property

    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPlugin)
            myPlugin = value
        End Set
    End Property
#End Region


#Region "Form Events"
    ''' <summary>
    ''' Runs after FormClosing. When a layout reset was requested with Ctrl+Alt+F4, it deletes the
    ''' files matched by the given patterns in the user directory, so the next start finds no saved
    ''' layout XML.
    ''' </summary>
    Private Sub frmMain_Disposed(sender As System.Object, e As System.EventArgs) Handles Me.Disposed
        Try
            If bolLayoutRemove Then
                Dim tempFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir, 0, enumFileSearchMode.Files, "*.*", "*.xml|*.dat")
                EvteVik.EvteVik.FilesDelete(tempFiles, False, False, False, Nothing)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the all-user settings unconditionally. The user settings and the XML layouts are saved
    ''' only when no layout reset is pending, which keeps the Disposed handler's deletion from being
    ''' undone.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            StA.Save()

            ' FormPos
            MelneNor.MyForm.LayoutSaveSize(Me, StU, LayoutSave)

            With StU
                If UltraGrid1.ActiveRow IsNot Nothing Then
                    ' Stored under a key built from the form name so that several forms can share
                    ' the same user settings store.
                    .Item(Me.Name & "_ActiveRow_Index") = UltraGrid1.ActiveRow.Index
                End If
            End With

            ' With a reset pending, StU and both XML layouts are skipped entirely. Only the StA
            ' save above and the missing-resource save below still happen.
            If bolLayoutRemove = False Then
                StU.Save()
                If LayoutSave Then
                    ' These file names must match the ones UltraTbsMngInit and UltraGridInit read,
                    ' otherwise the saved layouts are never loaded again.
                    Dim xmlFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(xmlFile, True)
                    xmlFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(xmlFile)
                End If
            End If

            RmI.SaveMissingStrResources()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Ctrl+Alt+F4 marks the stored layout for removal and closes the form. FormClosing and
            ' Disposed both check the flag this sets.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters. The settings objects come first because later steps read them,
    ''' _objDs must exist before UltraGridInit binds to it, and DataLoad fills the bound tables
    ''' last. Everything sits in one Try, so an exception stops the remaining steps and only shows a
    ''' message.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            SettingsDefault(StA)

            StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

            StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
            ' Placeholders in the stored path are expanded before the path is used both in the
            ' caption and by DataLoad.
            _XlsFile = StA.Item("XlsFile", "")
            _XlsFile = EvteVik.EvteVik.PathReplacePlaceholder(_XlsFile)
            Text = RmI.GetString(Me.Name & "_Text", "OLP Bestückung - [{0}]", New Object() {_XlsFile})
            Me.Icon = My.Resources.icPlugin

            ' Captions are cleared so that only the localized images show on the two buttons.
            btn_Ok.Text = ""
            btn_Cancel.Text = ""
            btn_Ok.Image = RmI.GetImage("Button_Accept", Size16)
            btn_Cancel.Image = RmI.GetImage("Button_Cancel", Size16)

            ' FormPos
            MelneNor.MyForm.LayoutLoadSize(Me, StU)

            _objDs = New clsDsOpl
            ' Localizing against the host grid happens before binding so that the grid picks up
            ' the adjusted column captions.
            _objDs.Localize(myPlugin.Parent.objUltraGrid)

            ' UltraToolbarsManagerInit
            UltraTbsMngInit()

            ' StatusStripInit
            StatusStripInit()

            ' UltraGrid1Init
            UltraGridInit()

            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


#Region "UltraToolbarsManager"
    ''' <summary>
    ''' Defines two button tools, ToolFilterOn with the F4 shortcut and ToolFilterOff, places both
    ''' on a toolbar docked right and in a ribbon group, and passes the saved XML path to Init. The
    ''' restore point is created after localization and customization are set.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            ' --- Tool
            Dim cuts As New Dictionary(Of String, cUT)
            cuts.Add("ToolFilterOn", New cUT(enumToolType.Button, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.F4, False, Nothing))
            cuts.Add("ToolFilterOff", New cUT(enumToolType.Button, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))

            ' --- StatusBar
            Dim cubs As New Dictionary(Of String, cUB)
            cubs.Add("TbBar", New cUB(DockedPosition.Right, -1, -1, False, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolFilterOn", DefaultableBoolean.Default), New cUTP("ToolFilterOff", DefaultableBoolean.Default)})))

            ' --- Ribbon
            Dim curts As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' --- Visible Tools Entfernen
            ' --- Tabs mit ihren Gruppen
            ' --- Toolbars die nicht Visible werden dürfen
            Dim lstRemoves As New List(Of String)({})

            ' Same path that FormClosing writes when layouts are saved.
            Dim xmlFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, cuts, cubs, curts, xmlFile, lstRemoves)

            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, RmI, "ToolSettings")
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            UltraToolbarsManager1.CreateRestorePoint()
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a single ribbon tab, RibbonTabTool, with one group, RibbonTabTool_Filter, that holds
    ''' both filter tools.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim curts As New Dictionary(Of String, cURT)
        Dim curtGs As New Dictionary(Of String, cURTG)
        curtGs.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolFilterOff", DefaultableBoolean.False), New cUTP("ToolFilterOn", DefaultableBoolean.False)})))
        curts.Add("RibbonTabTool", New cURT(False, curtGs))
        Return curts
    End Function
#End Region

#Region "UltraGrid, DropDown ValueList Initialize"
    ''' <summary>
    ''' Takes one of two paths. With a saved layout XML, the grid is bound first and the XML is then
    ''' loaded on top of it, and the edit permissions are set again after the load. Without one, the
    ''' full layout is built in code. Both paths end by rebuilding the STATUS_n appearances.
    ''' </summary>
    Private Sub UltraGridInit()
        Try
            Dim xmlFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, UltraGrid1.Name))
            If IO.File.Exists(xmlFile) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.ViewStyle = ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                    ' Binding must come before LoadFromXml so that the loaded layout applies to
                    ' the bands created from NcDataNew and its child relation.
                    .SetDataBinding(_objDs, "NcDataNew")
                    .DisplayLayout.LoadFromXml(xmlFile)

                    ' A stored value of 0 or less leaves the filter row height that came from the
                    ' XML.
                    Dim RowHeight As Integer = StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If RowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = RowHeight

                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StACam)
                    UGrid.UseFixedHeaders(UltraGrid1)

                    ' DataBinding
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                End With
            Else
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.ViewStyle = ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                    ' DataBinding
                    .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

                    ' Layout
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag

                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinBand
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' Filtering
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.UseColumnEditor
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                    UGrid.UseFixedHeaders(UltraGrid1)
                    UGrid.DefaultRowAppearance(UltraGrid1, StACam)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChangeOrLostFocus
                    .RowUpdateCancelAction = UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                    ' DataBinding
                    .SetDataBinding(_objDs, "NcDataNew")

                    ' The child band shows the stored NCDATA copies, so it is read-only and has no
                    ' filter row. The green header marks it apart from the parent band.
                    .DisplayLayout.Bands(1).Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Bands(1).Override.AllowRowFiltering = DefaultableBoolean.False
                    .DisplayLayout.Bands(1).Override.HeaderAppearance.BackColor = Color.LightGreen
                    .DisplayLayout.Bands(1).Override.RowSelectorAppearance.BackColor = Color.LightGreen

                    ' Html holds the generated HTML document for each row. It is kept for
                    ' ErpImportRecord and is not shown.
                    .DisplayLayout.Bands(0).Columns("Html").Hidden = True

                    Dim column1 As UltraGridColumn
                    ' A child column stays visible only when it is Filename or when the parent
                    ' band has a column with the same key, so both bands show comparable fields
                    ' side by side. Id and Machine are always hidden here.
                    For Each column1 In .DisplayLayout.Bands(1).Columns
                        Select Case column1.Key
                            Case "Id", "Machine"
                                column1.Hidden = True
                            Case "Filename"
                                column1.Hidden = False
                            Case Else
                                If .DisplayLayout.Bands(0).Columns.Exists(column1.Key) Then
                                    column1.Hidden = False
                                Else
                                    column1.Hidden = True
                                End If
                        End Select
                    Next

                    ' Sets the left-to-right order of the parent columns. Every key must exist in
                    ' band 0, or the indexer throws and the remaining setup is skipped after the
                    ' message.
                    Dim Columns0() As String = {"Id", "Status", "Count", "Name", "Quantity", "Text07", "ElecMaterial", "ElecQuality", "ElecMeasuredata", "ElecShape", "ElecType", "Machine"}
                    For i As Integer = 0 To Columns0.Length - 1
                        .DisplayLayout.Bands(0).Columns(Columns0(i)).Header.SetVisiblePosition(i, False)
                    Next

                    Dim Columns1() As String = {"Filename", "Name", "Quantity", "Text07", "ElecMaterial", "ElecQuality", "ElecMeasuredata", "ElecShape", "ElecType", "Machine"}
                    For i As Integer = 0 To Columns1.Length - 1
                        .DisplayLayout.Bands(1).Columns(Columns1(i)).Header.SetVisiblePosition(i, False)
                    Next

                End With
            End If
            Dim appearance1 As Infragistics.Win.Appearance

            With UltraGrid1
                ' The collection is cleared before the status appearances are added, so
                ' appearances that came from a loaded XML do not remain. InitializeRow picks these
                ' by status: 0 gets green, 2 gets blue, 3 and above get red, and 1 gets none.
                .DisplayLayout.Appearances.Clear()

                appearance1 = New Infragistics.Win.Appearance("STATUS_0")
                appearance1.BackColor = Color.LightGreen
                .DisplayLayout.Appearances.Add(appearance1)

                appearance1 = New Infragistics.Win.Appearance("STATUS_2")
                appearance1.BackColor = Color.PowderBlue
                .DisplayLayout.Appearances.Add(appearance1)

                appearance1 = New Infragistics.Win.Appearance("STATUS_3")
                appearance1.BackColor = Color.Tomato
                .DisplayLayout.Appearances.Add(appearance1)

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Called at the end of DataLoad because it needs _objDtM. It makes every parent cell
    ''' activate-only, then makes Machine the one editable cell, with a validated drop-down of
    ''' machine names. Status stays read-only but shows localized texts for the values 0 to 3.
    ''' </summary>
    Private Sub UltraGridColInit()
        Try
            With UltraGrid1
                .DisplayLayout.ValueLists.Clear()
                .DisplayLayout.ValueLists.Add("Machine")
                ' One list item per Machine row, with the column value used as the item value.
                For Each dr As DataRow In _objDtM.Rows
                    .DisplayLayout.ValueLists("Machine").ValueListItems.Add(dr("Machine"))
                Next
                Dim column0 As UltraGridColumn
                For Each column0 In .DisplayLayout.Bands(0).Columns
                    column0.CellActivation = Activation.ActivateOnly
                Next column0
                .DisplayLayout.Bands(0).Columns("Machine").CellActivation = Activation.AllowEdit
                .DisplayLayout.Bands(0).Columns("Machine").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .DisplayLayout.Bands(0).Columns("Machine").ValueList = .DisplayLayout.ValueLists("Machine")

                .DisplayLayout.ValueLists.Add("Status")
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(0, RmI.GetString("Enum_Status_0", "Hinzufügen"))
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(1, RmI.GetString("Enum_Status_1", "Gleich"))
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(2, RmI.GetString("Enum_Status_2", "Aktualisieren"))
                .DisplayLayout.ValueLists("Status").ValueListItems.Add(3, RmI.GetString("Enum_Status_3", "Nicht Eindeutig"))

                .DisplayLayout.Bands(0).Columns("Status").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Status").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                .DisplayLayout.Bands(0).Columns("Status").ValueList = .DisplayLayout.ValueLists("Status")
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region


#Region "Daten Laden"
    ''' <summary>
    ''' Builds one NcDataNew row per distinct AS_Nummer from the filtered spreadsheet rows. It then
    ''' loads the matching NCDATA records by Name, copies them into NcDataOrg under the same Id and
    ''' derives each row's Status and Count. A failure anywhere leaves the tables partly filled and
    ''' shows a message.
    ''' </summary>
    Sub DataLoad()
        Try
            Dim htParmeter As New Dictionary(Of String, Object)
            Dim strSql As String = String.Empty

            ' Dataset
            Dim dt1 As DataTable = _objDs.Tables("NcDataNew")
            Dim dt2 As DataTable = _objDs.Tables("NcDataOrg")

            ' Grid Laden
            Dim objXls As New clsDtXlsx(_XlsFile)

            ' Filter LP und bearbeiten.
            Dim dt11 As DataTable = (New DataView(objXls) With {.Sort = "FAUF_Termin, FAUF", .RowFilter = String.Format("KurztextVorgang LIKE '%{0}%' AND (Arbeitsplatz = '{1}' OR Arbeitsplatz = '{2}') AND offen <> 0", "Bestückung", "295-BEST", "295-LOG1")}).ToTable
            ' ToTable with distinct set to True yields each AS_Nummer once, in order of first
            ' appearance.
            Dim dt111 As DataTable = dt11.DefaultView.ToTable(True, "AS_Nummer")
            For Each dr11 As DataRow In dt111.Rows
                Dim dt12 As DataTable = (New DataView(dt11) With {.Sort = "FAUF_Termin, FAUF", .RowFilter = String.Format("AS_Nummer = '{0}'", dr11(0))}).ToTable

                Dim ValueName As String = ""
                ' Rows of a group are merged into this single row. Row 0 gives Name, Text07,
                ' ElecMeasuredata and the starting Quantity. Row 1 gives ElecMaterial and
                ' ElecShape. Row 2 and every later row fill ElecQuality and ElecType, with later
                ' values joined by "; ". Every row adds its offen to Quantity, so offen values of
                ' 5, 3 and 2 give 10.
                Dim dr2 As DataRow = dt1.NewRow
                For i As Integer = 0 To dt12.Rows.Count - 1
                    If i = 0 Then
                        ' Id is counted from the rows already in the table, because the new row is
                        ' only added after the inner loop. An empty table therefore gives Ids 1,
                        ' 2, 3 and so on.
                        dr2("Id") = dt1.Rows.Count + 1
                        dr2("Status") = 0

                        Dim AsNummer As String = dt12.Rows(i)("AS_Nummer").ToString
                        Dim Kennung As String = dt12.Rows(i)("Kennung").ToString.ToUpper
                        ' Kennung is upper-cased first, so "p" and "a" also become "SGP" and
                        ' "SGA". Any other value is used as it is.
                        If Kennung = "P" Then
                            Kennung = "SG" & Kennung
                        ElseIf Kennung = "A" Then
                            Kennung = "SG" & Kennung
                        End If
                        Dim Kurztext As String = dt12.Rows(i)("Kurztext").ToString
                        Kurztext = GetKurztext(Kurztext)
                        ' For example, AS_Nummer 123, Kennung "p" and Kurztext "LP_Alpha beta"
                        ' give "AS123_SGP_Alpha".
                        ValueName = String.Format("AS{0}_{1}_{2}", AsNummer, Kennung, Kurztext)
                        ' Each group adds one named parameter, @FN_1, @FN_2 and so on, which later
                        ' fill the IN list of the NCDATA query.
                        htParmeter.Add("@FN_" & (htParmeter.Count + 1).ToString, ValueName)

                        dr2("Name") = ValueName
                        dr2("Text07") = dt12.Rows(i)("FAUF").ToString
                        dr2("ElecMeasuredata") = dt12.Rows(i)("Material").ToString
                        dr2("Quantity") = Integer.Parse(dt12.Rows(i)("offen").ToString)
                    ElseIf i = 1 Then
                        dr2("ElecMaterial") = dt12.Rows(i)("FAUF").ToString
                        dr2("ElecShape") = dt12.Rows(i)("Material").ToString
                        dr2("Quantity") = dr2("Quantity") + Integer.Parse(dt12.Rows(i)("offen").ToString)
                    ElseIf i = 2 Then
                        dr2("ElecQuality") = dt12.Rows(i)("FAUF").ToString
                        dr2("ElecType") = dt12.Rows(i)("Material").ToString
                        dr2("Quantity") = dr2("Quantity") + Integer.Parse(dt12.Rows(i)("offen").ToString)
                    Else
                        dr2("ElecQuality") = dr2("ElecQuality").ToString & "; " & dt12.Rows(i)("FAUF").ToString
                        dr2("ElecType") = dr2("ElecType").ToString & "; " & dt12.Rows(i)("Material").ToString
                        dr2("Quantity") = dr2("Quantity") + Integer.Parse(dt12.Rows(i)("offen").ToString)
                    End If
                Next
                ' The HTML is built from all rows of the group and is stored with the row for a
                ' later HTML export.
                dr2("Html") = GetHtml(dt12, ValueName)
                dt1.Rows.Add(dr2)
            Next

            ' Alle Daten zu den Sätzen von NcData abrufen
            dt1.AcceptChanges()

            ' Datentabell aus NCDATA Füllen nach den Filenamen
            Dim cnn As DbConnection = myPlugin.Parent.DbCnn
            ' The connection belongs to the host. It is opened here only if needed, but it is
            ' closed again after the query in any case.
            If cnn.State <> ConnectionState.Open Then
                cnn.Open()
            End If

            ' Read late-bound through CObj from the host's objDs. _objDtM is needed below for the
            ' default machine and in UltraGridColInit.
            Me._objDsCam = CType(CObj(myPlugin.Parent).objDs, DataSet)
            Me._objDtM = Me._objDsCam.Tables("Machine")
            Dim cmd0 As DbCommand = cnn.CreateCommand
            cmd0.CommandType = CommandType.Text

            ' With no groups, a query that still returns the NCDATA columns keeps _objDtD usable
            ' for the PrimaryKey assignment and the NAME select below.
            If htParmeter.Count = 0 Then
                cmd0.CommandText = "SELECT * FROM NCDATA WHERE FILENAME IS NULL"
            Else
                cmd0.CommandText = "SELECT * FROM NCDATA WHERE NAME IN(" & String.Join(", ", htParmeter.Keys.ToArray()) & ")"

                For Each kvp As KeyValuePair(Of String, Object) In htParmeter
                    cmd0.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmd0, kvp.Key, DbType.String, 225, kvp.Value))
                Next
            End If

            _objDtD = New DataTable("NCDATA")
            _objDtD.Load(cmd0.ExecuteReader)
            _objDtD.AcceptChanges()
            ' Duplicate FILENAME values in the result make this assignment throw, which stops
            ' DataLoad.
            _objDtD.PrimaryKey = New DataColumn() {_objDtD.Columns("FILENAME")}

            If cnn.State <> ConnectionState.Closed Then
                cnn.Close()
            End If

            Dim Name As String = ""
            For Each dr1 As DataRow In dt1.Rows
                Dim Id As Integer = dr1("Id")
                Name = dr1("Name")
                ' Every row starts with the first machine in the table. The comparison below then
                ' sees this value, so a stored record with a different Machine gets status 2.
                If _objDtM.Rows.Count > 0 Then
                    dr1("Machine") = _objDtM.Rows(0)("Machine")
                End If

                Dim intStatus As Integer = 0
                ' Single quotes in the name are doubled so the value stays inside the select
                ' filter literal.
                Dim dr2() As DataRow = _objDtD.Select(String.Format("NAME = '{0}'", Name.Replace("'", "''")))
                ' Each match gives status 1 and a copy in NcDataOrg with the parent's Id, which
                ' links it to the parent row. NcDataOrg must therefore contain every NCDATA
                ' column. Any column shared with NcDataNew whose text differs, ignoring case, sets
                ' status 2.
                For Each dr3 As DataRow In dr2
                    intStatus = 1

                    Dim dr4 As DataRow = dt2.NewRow
                    dr4("Id") = Id
                    For Each column1 As DataColumn In dr3.Table.Columns
                        dr4(column1.ColumnName) = dr3(column1.ColumnName)
                        If dt1.Columns.Contains(column1.ColumnName) Then
                            If Not dr1(column1.ColumnName).ToString.ToLower.Equals(dr3(column1.ColumnName).ToString.ToLower) Then intStatus = 2
                        End If
                    Next
                    dt2.Rows.Add(dr4)
                Next

                ' More than one stored record with the same name always gives status 3, whatever
                ' the comparison found. No match leaves status 0.
                If dr2.Count > 1 Then
                    intStatus = 3
                End If

                dr1("Status") = intStatus
                dr1("Count") = dr2.Count
            Next
            dt2.AcceptChanges()

            ' Bindings aufsetzen 
            UltraGridColInit()
            UltraGrid1.Refresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Buttons"
    ''' <summary>
    ''' The dialog closes only when ErpImport reports success. On failure it stays open so the row
    ''' errors remain visible.
    ''' </summary>
    Private Sub btn_Ok_Click(sender As Object, e As EventArgs) Handles btn_Ok.Click
        Try
            If ErpImport() Then
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Cancel_Click(sender As Object, e As EventArgs) Handles btn_Cancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "StatusStrip"
    ''' <summary>
    ''' Returns DefaultValue for both Nothing and DBNull, and the value itself otherwise.
    ''' </summary>
    Public Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If IsNothing(Value) Then
            Return DefaultValue
        ElseIf IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function
#End Region

    ''' <summary>
    ''' Creates the status strip items by name: Status (which stretches), Progress (hidden until
    ''' ErpImport shows it), Select, Filter, Sort and a fixed 155-pixel Space. StatusStripText and
    ''' ErpImport look them up by these names.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim tsStatusLabel As ToolStripStatusLabel = Nothing
            tsStatusLabel = New ToolStripStatusLabel
            tsStatusLabel.Name = "Status"
            tsStatusLabel.Spring = True
            tsStatusLabel.TextAlign = ContentAlignment.MiddleLeft
            tsStatusLabel.Text = ""
            StatusStrip1.Items.Add(tsStatusLabel)

            Dim tsProgressBar As New ToolStripProgressBar
            tsProgressBar.Name = "Progress"
            tsProgressBar.Visible = False
            StatusStrip1.Items.Add(tsProgressBar)

            tsStatusLabel = New ToolStripStatusLabel
            tsStatusLabel.Name = "Select"
            tsStatusLabel.TextAlign = ContentAlignment.MiddleLeft
            tsStatusLabel.Text = ""
            tsStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tsStatusLabel)

            tsStatusLabel = New ToolStripStatusLabel
            tsStatusLabel.Name = "Filter"
            tsStatusLabel.TextAlign = ContentAlignment.MiddleLeft
            tsStatusLabel.Text = ""
            tsStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tsStatusLabel)

            tsStatusLabel = New ToolStripStatusLabel
            tsStatusLabel.Name = "Sort"
            tsStatusLabel.TextAlign = ContentAlignment.MiddleLeft
            tsStatusLabel.Text = ""
            tsStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tsStatusLabel)

            tsStatusLabel = New ToolStripStatusLabel
            tsStatusLabel.Name = "Space"
            tsStatusLabel.TextAlign = ContentAlignment.MiddleLeft
            tsStatusLabel.Text = ""
            tsStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            tsStatusLabel.AutoSize = False
            tsStatusLabel.Width = 155
            StatusStrip1.Items.Add(tsStatusLabel)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub StatusStripText()
        Try
            Dim intVisibleIndex As Integer = 0
            If UltraGrid1.ActiveRow IsNot Nothing Then
                ' The position is 1-based, and 0 means there is no active row.
                intVisibleIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If


            With StatusStrip1
                ' The red "fetched of" text appears only when fewer rows pass the filter than
                ' _intRecords.
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = RmI.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", New Object() {intVisibleIndex, UltraGrid1.Rows.FilteredInRowCount, _intRecords})
                Else
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = RmI.GetString("Status_Status", "Datensatz: {0} von {1}", New Object() {intVisibleIndex, UltraGrid1.Rows.FilteredInRowCount})
                End If
                .Items("Select").Text = RmI.GetString("Status_Select", "Markiert: {0}", New Object() {UltraGrid1.Selected.Rows.Count})
                ' Shows True or False depending on whether any row is filtered out. For example,
                ' 20 rows with 15 passing shows True.
                .Items("Filter").Text = RmI.GetString("Status_Filter", "Gefilter: {0}", New Object() {UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0})
                .Items("Sort").Text = RmI.GetString("Status_Sort", "Sortiert: {0}", New Object() {UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count})
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Datagrid Event"
    ''' <summary>
    ''' After an edit or a cancel, the error mark on the cell or row is removed so that stale data
    ''' errors from UltraGrid1_Error do not stay.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellCancelUpdate(sender As Object, e As CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        Try
            UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowCancelUpdate(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            UGrid.SetUgError(e.Row, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowUpdate(sender As Object, e As UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
    End Sub

    ''' <summary>
    ''' When an edited cell returns to its original value, its error mark is cleared. Any exception
    ''' here is ignored, so a cell whose Value is Nothing just keeps its current mark.
    ''' </summary>
    Private Sub UltraGrid1_CellChange(sender As Object, e As UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        Try
            If e.Cell.IsDataCell = False Then Exit Sub
            If e.Cell.DataChanged Then
                If e.Cell.Value.Equals(e.Cell.OriginalValue) Then
                    UGrid.SetUgError(e.Cell, "")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Puts the grid's data error text on the cell or, if there is no cell, on the row. Cancel
    ''' keeps the grid from showing its own error message.
    ''' </summary>
    Private Sub UltraGrid1_Error(sender As Object, e As ErrorEventArgs) Handles UltraGrid1.Error
        Try
            If e.DataErrorInfo IsNot Nothing Then
                If e.DataErrorInfo.Cell IsNot Nothing Then
                    UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
                ElseIf e.DataErrorInfo.Row IsNot Nothing Then
                    UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
                End If
            End If
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the active-row appearance and the status strip counters when a row is activated.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            UGrid.ChangeActiveRowAppearance(sender, StA)
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            UGrid.ChangeActiveRowAppearance(sender, StA)
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowsDeleted(sender As Object, e As BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
    End Sub

    Private Sub UltraGrid1_KeyDown(sender As Object, e As KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A selects all rows through the shared grid helper.
            If e.Control And e.KeyCode = Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Works out the grid element under the mouse on release. A click outside any cell ends edit
    ''' mode, and a non-right click on a row selector commits pending edits with UpdateData.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim objUg As UltraGrid = Nothing

            objUg = CType(sender, UltraGrid)
            Dim uiE As UIElement = objUg.DisplayLayout.UIElement.LastElementEntered
            If uiE Is Nothing Then
                Exit Sub
            End If
            Dim objColumnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = uiE.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            Dim objRow As UltraGridRow = Nothing
            Dim objCell As UltraGridCell = uiE.GetContext(GetType(UltraGridCell))
            If objCell Is Nothing Then
                objUg.PerformAction(UltraGridAction.ExitEditMode)
            End If

            If TypeOf uiE Is RowSelectorHeaderUIElement Or TypeOf uiE Is RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                End If
            ElseIf TypeOf uiE Is RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    objRow = objUg.ActiveRow
                    If objRow Is Nothing Then
                        Exit Sub
                    End If
                    If objRow.Band.Index = 0 Then

                    End If
                Else
                    UltraGrid1.UpdateData()
                End If
            ElseIf TypeOf uiE Is TextUIElement And objColumnHeader IsNot Nothing Then
                Select Case e.Button
                    Case Windows.Forms.MouseButtons.Left
                    Case Windows.Forms.MouseButtons.Middle
                    Case Windows.Forms.MouseButtons.Right
                    Case Windows.Forms.MouseButtons.XButton1
                    Case Windows.Forms.MouseButtons.XButton2
                    Case Windows.Forms.MouseButtons.None
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The filtered-in counts change with the filter, so the status strip text is rebuilt.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowFilterChanged(sender As Object, e As AfterRowFilterChangedEventArgs) Handles UltraGrid1.AfterRowFilterChanged
        Try
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Splits on spaces and underscores and returns the first piece that is not "lp" and does not
    ''' match "*best*ckt*", ignoring case. For example, "LP_BESTCKT_Alpha" gives "Alpha". If every
    ''' piece is skipped, the whole input is returned. Two separators in a row produce an empty
    ''' piece, which is returned as an empty string.
    ''' </summary>
    Private Function GetKurztext(ByVal Kurztext As String) As String
        Dim Parts As String() = Kurztext.Split(" "c, "_"c)

        For i As Integer = 0 To Parts.Count - 1
            If Not (Parts(i).ToLower Like "lp" Or Parts(i).ToLower Like "*best*ckt*") Then
                Return Parts(i)
            End If
        Next
        Return Kurztext
    End Function

    ''' <summary>
    ''' Builds a complete HTML page with one table: a header row of column captions, then one row
    ''' per data row. Values are added as text nodes, so XDocument escapes special characters. The
    ''' string is later parsed again and saved as a file by ErpImportRecord, and ToString leaves out
    ''' the XML declaration.
    ''' </summary>
    Private Function GetHtml(ByRef dt As DataTable, ByVal sTitle As String) As String
        Dim xdoc As XDocument = Nothing
        Dim xElem1 As XElement = Nothing ' html
        Dim xElem2 As XElement = Nothing ' head
        Dim xElem3 As XElement = Nothing ' body
        Dim xElem4 As XElement = Nothing ' table
        Dim xElem5 As XElement = Nothing ' tr
        Dim xElem6 As XElement = Nothing ' td
        Dim xElem7 As XElement = Nothing ' title
        Dim xElem8 As XElement = Nothing ' meta
        Dim xAttr As XAttribute = Nothing

        If True Then
            ' html
            xdoc = New XDocument()
            xElem1 = New XElement("html")
            xdoc.Add(xElem1)
            xElem2 = New XElement("head")
            xElem1.Add(xElem2)
            xElem8 = New XElement("meta")
            xElem8.Add(New XAttribute("http-equiv", "Content-Language"))
            xElem8.Add(New XAttribute("content", "de"))
            xElem2.Add(xElem8)
            xElem8 = New XElement("meta")
            xElem8.Add(New XAttribute("http-equiv", "Content-Type"))
            xElem8.Add(New XAttribute("content", "text/html; charset=windows-1252"))
            xElem2.Add(xElem8)
            xElem7 = New XElement("title")
            xElem7.Value = "CAMMAN 7.0"
            xElem2.Add(xElem7)
            xElem8 = New XElement("style")
            xElem8.Value = "th, td {white-space: nowrap; white: auto;}"
            xElem2.Add(xElem8)

            ' body
            xElem3 = New XElement("body")
            xAttr = New XAttribute("style", "font-family: Arial")
            xElem3.Add(xAttr)
            xElem1.Add(xElem3)

            ' table
            xElem4 = New XElement("table")
            xAttr = New XAttribute("border", "1")
            xElem4.Add(xAttr)
            xElem3.Add(xElem4)


            ' th
            xElem5 = New XElement("tr")
            xElem4.Add(xElem5)
            ' Header cells are colored in three groups by column name, and columns not named in
            ' the two lists get the third color.
            For Each dc1 As DataColumn In dt.Columns
                xElem6 = New XElement("th")
                Select Case dc1.ColumnName
                    Case "LP_Termin", "BemerkungenEHT1", "Vorplanung"
                        xAttr = New XAttribute("bgcolor", "#A9D08E")
                    Case "bestaetigerHWTESM", "Material_anfrage", "BT_sbestelltam", "BTvor_handen", "BemerkungenESM"
                        xAttr = New XAttribute("bgcolor", "#9BC2E6")
                    Case Else
                        xAttr = New XAttribute("bgcolor", "#FFE699")

                End Select
                xElem6.Add(xAttr)
                xElem6.Value = dc1.Caption
                xElem5.Add(xElem6)
            Next

            Dim y As Integer = 0
            ' th1
            For Each dr1 As DataRow In dt.Rows
                y = y + 1

                xElem5 = New XElement("tr")
                ' y counts from 1, so the second, fourth and later even-numbered data rows get the
                ' silver background.
                If ((y And 1) = 0) Then
                    xAttr = New XAttribute("bgcolor", "silver")
                    xElem5.Add(xAttr)
                End If
                xElem4.Add(xElem5)

                For Each dc1 As DataColumn In dt.Columns
                    xElem6 = New XElement("td")
                    Select Case dc1.ColumnName
                        Case "FAUF"
                            xAttr = New XAttribute("bgcolor", "#92D050")
                            xElem6.Add(xAttr)
                        Case "FAUF_Termin"
                            xAttr = New XAttribute("bgcolor", "orange")
                            xElem6.Add(xAttr)
                    End Select

                    If dr1(dc1.ColumnName).ToString.StartsWith("L1") Then
                    End If
                    Dim value1 As String = dr1(dc1.ColumnName).ToString.Trim
                    ' Empty values get a br element so the cell keeps its height, and multi-line
                    ' values are split on LF with a br between the pieces.
                    If value1.Length = 0 Then
                        xElem6.Add(New XElement("br"))
                    Else
                        Dim value2() As String = value1.Split(New String() {vbLf}, StringSplitOptions.None)
                        For i As Integer = 0 To value2.Length - 1
                            If i = 0 Then
                                xElem6.Add(New XText(value2(i)))
                            Else
                                xElem6.Add(New XElement("br"))
                                xElem6.Add(New XText(value2(i)))
                            End If
                        Next
                    End If
                    xElem5.Add(xElem6)
                Next


            Next
        End If

        Return xdoc.ToString

    End Function

    ''' <summary>
    ''' Reads the key-generation and HTML settings, decides which rows to import, computes the
    ''' starting filename number once, and calls ErpImportRecord for each row. That method reports
    ''' problems through RowError rather than exceptions, so success is decided afterwards from
    ''' _objDs.HasErrors. Only a clean run filters the host grid to the imported filenames and
    ''' returns True.
    ''' </summary>
    Private Function ErpImport() As Boolean
        Try
            _PrimaryKeyNumLength = StACam.Item("PrimaryKeyNumLength", 9)
            _PrimaryKeyNumStep = StACam.Item("PrimaryKeyNumStep", 1)
            _PrimaryKeyCharacterCasing = StACam.Item("PrimaryKeyCharacterCasing", System.Windows.Forms.CharacterCasing.Normal)
            _Country = StACam.Item("PepsCountry", "049")
            _LoginUser = EvteVik.EvteVik.Username


            ' Settings Laden
            _HtmlCreate = StA.Item("HtmlCreate", False)
            _HtmlDirSub = StA.Item("HtmlDirSub", "")

            Dim lstFilenames As New List(Of String)
            Dim bolDrSelected As Boolean = False
            Dim ug As UltraGrid = UltraGrid1
            ' Selected rows can include child-band rows. Those are counted in the progress but
            ' skipped in the import loop.
            If ug.Selected.Rows.Count > 0 Then
                ' Cancel aborts with no change, Yes imports only the selected parent rows, and No
                ' falls through to all rows that pass the filter.
                Select Case MelneNor.MyMsgBox.Show(RmI.GetString("msg_ImportMode", "Sollen nur die markierten Datensätze importiert werden?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, RmI.GetString("msg_Question", "Frage"))
                    Case MsgBoxResult.Cancel
                        Return False
                    Case MsgBoxResult.Yes
                        bolDrSelected = True
                    Case MsgBoxResult.No

                End Select
            End If

            Me.UseWaitCursor = True
            Dim tspb As ToolStripProgressBar = CType(StatusStrip1.Items("Progress"), ToolStripProgressBar)
            tspb.Value = 0
            tspb.Minimum = 0
            If bolDrSelected Then
                ' One extra step is reserved, and the final increment after the loop fills it.
                tspb.Maximum = ug.Selected.Rows.Count + 1
            Else
                tspb.Maximum = ug.Rows.GetFilteredInNonGroupByRows.Count + 1
            End If
            tspb.Visible = True
            Me.StatusStrip1.Refresh()
            Dim dbCnn As IDbConnection = myPlugin.Parent.DbCnn
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If
            ' Computed once per run. The same connection must stay open through the loop because
            ' every record queries and writes through it.
            _FilenameMaxNumber = GetFilenameMaxNumber(dbCnn)

            If bolDrSelected Then
                For Each ugr As UltraGridRow In ug.Selected.Rows
                    tspb.Value += 1
                    If ugr.Band.Index <> 0 Then Continue For
                    ErpImportRecord(CType(ugr.ListObject, DataRowView).Row, dbCnn, lstFilenames)
                Next
            Else
                For Each ugr As UltraGridRow In ug.Rows.GetFilteredInNonGroupByRows
                    tspb.Value += 1
                    ErpImportRecord(CType(ugr.ListObject, DataRowView).Row, dbCnn, lstFilenames)
                Next
            End If
            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If
            tspb.Value += 1
            tspb.Visible = False
            ' Any row error, including one from a record whose database writes were already
            ' committed, keeps the dialog open and skips the host filter.
            If _objDs.HasErrors Then
                Return False
            End If

            ' FilterUltragrid
            FilterRowApply(lstFilenames)
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            Me.UseWaitCursor = False
        End Try
    End Function

    ''' <summary>
    ''' Imports one parent row with status 0 (new) or 2 (changed). Rows with status 1 or 3 and above
    ''' are skipped without an error. A new row gets a generated filename and four inserts, and a
    ''' changed row reuses its single stored filename and gets three updates. Either way the writes
    ''' share one transaction, and afterwards the record is re-read to create directories and an
    ''' optional HTML file. Failures go to RowError and return False.
    ''' </summary>
    Public Function ErpImportRecord(ByRef dr1 As DataRow, ByRef dbCnn As IDbConnection, ByRef lF As List(Of String)) As Boolean
        Try
            Dim Id As Integer = dr1("Id")
            Dim Filename As String = String.Empty
            ' Relies on NcDataOrg being the second table and its relation being the first relation
            ' in the dataset.
            Dim NcData As DataTable = dr1.Table.DataSet.Tables(1)
            Dim drC() As DataRow = dr1.GetChildRows(dr1.Table.DataSet.Relations(0))

            Dim Name As String = GetKeyValueUpperAndLowerCase(MelneNor.Common.NZ(dr1("Name"), ""), _PrimaryKeyCharacterCasing)
            Dim NameCaption As String = dr1.Table.Columns("Name").Caption
            ' Clears errors from an earlier attempt, so a retried row only shows new problems.
            dr1.ClearErrors()

            Dim Status As Int16 = dr1("Status")
            Select Case Status
                Case 0
                Case 1
                    Return False
                Case 2
                Case Else
                    Return False
            End Select

            Dim Machine As String = GetKeyValueUpperAndLowerCase(MelneNor.Common.NZ(dr1("Machine"), ""), _PrimaryKeyCharacterCasing)
            Dim MachineCaption As String = dr1.Table.Columns("Machine").Caption
            ' An empty machine blocks the import and puts a localized message on the row.
            If Machine.Length = 0 Then
                dr1.RowError = RmI.GetString("msg_MachineIsMissing", "Zur {0} = '{1}' fehlt die {2}!", New Object() {NameCaption, Name, MachineCaption})
                Return False
            End If

            ' Vorhandener Datensatz oder Kopie-DS
            If drC.Count = 1 Then
                Dim drCAMD As DataRow = drC(0)
                Filename = GetKeyValueUpperAndLowerCase(MelneNor.Common.NZ(drCAMD("Filename"), ""), _PrimaryKeyCharacterCasing)
            End If

            If Filename.Length = 0 Then
                ' For example, a maximum of 1234, a step of 1 and a length of 9 give "000001235".
                ' Longer numbers are not cut, and the number is used up even if the insert later
                ' fails.
                _FilenameMaxNumber += CDbl(_PrimaryKeyNumStep)
                Filename = _FilenameMaxNumber.ToString.PadLeft(CInt(_PrimaryKeyNumLength), "0"c)
            End If

            Dim dC0 As DbCommand = Nothing
            Dim dT0 As DataTable = Nothing
            Dim dR0 As DataRow = Nothing
            Dim dRM As DataRow = Nothing

            dC0 = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
            dC0.CommandType = CommandType.Text
            dC0.CommandText = "SELECT COUNT(*) FROM DATA WHERE FILENAME=@FILENAME"
            dC0.Parameters.Add(clsDbPf.CreateParameter(dC0, "@FILENAME", DbType.String, 225, Filename))
            BrariTro.clsDbPf.CommandFix(dC0)
            dT0 = New DataTable()
            dT0.Load(dC0.ExecuteReader)

            Dim intCount As Integer = 0
            For Each dR0 In dT0.Rows
                intCount = dr0(0)
                Exit For
            Next
            Dim dtNow As DateTime = Now
            ' Decides between insert and update from the existing DATA count for the filename, not
            ' from the row status.
            If intCount = 0 Then
                ' Neu Einfügen
                Dim cmd1 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd1.CommandType = CommandType.Text
                cmd1.CommandText = "INSERT INTO Data (Filename, ProgramNumber, Machine, DataType, Author, CreateDate, Programmer, LastEditDate, Name, Quantity) VALUES (@Filename, @ProgramNumber, @Machine, @DataType, @Author, @CreateDate, @Programmer, @LastEditDate, @Name, @Quantity)"
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Filename", DbType.String, 225, Filename))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@ProgramNumber", DbType.String, 225, Filename))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Machine", DbType.String, 100, Machine))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@DataType", DbType.Int16, 0))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Author", DbType.String, 50, _LoginUser))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@CreateDate", DbType.DateTime, clsDbPf.GetDateTime(dtNow)))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Programmer", DbType.String, 50, _LoginUser))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@LastEditDate", DbType.DateTime, clsDbPf.GetDateTime(dtNow)))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Name", DbType.String, 100, dr1("Name")))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Quantity", DbType.String, 10, dr1("Quantity")))

                Dim cmd2 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd2.CommandType = CommandType.Text
                cmd2.CommandText = "INSERT INTO Electrode (Filename, ElecMeasuredata, ElecMaterial, ElecShape, ElecType, ElecQuality) VALUES (@Filename, @ElecMeasuredata, @ElecMaterial, @ElecShape, @ElecType, @ElecQuality)"
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@Filename", DbType.String, 225, Filename))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecMeasuredata", DbType.String, 255, dr1("ElecMeasuredata")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecMaterial", DbType.String, 50, dr1("ElecMaterial")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecShape", DbType.String, 50, dr1("ElecShape")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecType", DbType.String, 50, dr1("ElecType")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecQuality", DbType.String, 50, dr1("ElecQuality")))

                Dim cmd3 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd3.CommandType = CommandType.Text
                cmd3.CommandText = "INSERT INTO Extra (Filename, Text07) VALUES (@Filename, @Text07)"
                cmd3.Parameters.Add(clsDbPf.CreateParameter(cmd3, "@FILENAME", DbType.String, 225, Filename))
                cmd3.Parameters.Add(clsDbPf.CreateParameter(cmd3, "@Text07", DbType.String, 255, dr1("Text07")))

                Dim cmd4 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd4.CommandType = CommandType.Text
                cmd4.CommandText = "INSERT INTO Nest (Filename) VALUES (@Filename)"
                cmd4.Parameters.Add(clsDbPf.CreateParameter(cmd4, "@Filename", DbType.String, 225, Filename))

                ' All four inserts share one transaction, so a failure in any of them rolls them
                ' all back and marks the row.
                Dim dbTra As DbTransaction = Nothing
                dbTra = CType(dbCnn.BeginTransaction, DbTransaction)
                cmd1.Transaction = dbTra
                cmd2.Transaction = dbTra
                cmd3.Transaction = dbTra
                cmd4.Transaction = dbTra
                Try
                    cmd1.ExecuteNonQuery()
                    cmd2.ExecuteNonQuery()
                    cmd3.ExecuteNonQuery()
                    cmd4.ExecuteNonQuery()
                    dbTra.Commit()

                    Try
                        ' Adds the new record as a child row with the parent's Id so it shows
                        ' under the parent. It then sets Status 1 and Count 1 and accepts the
                        ' changes, so the row is not imported again.
                        lF.Add(Filename)
                        Dim dr As DataRow = NcData.NewRow
                        dr("Id") = Id
                        dr("Filename") = Filename
                        dr("ProgramNumber") = Filename
                        dr("Machine") = Machine
                        dr("DataType") = 0
                        dr("Author") = _LoginUser
                        dr("CreateDate") = clsDbPf.GetDateTime(dtNow)
                        dr("Programmer") = _LoginUser
                        dr("LastEditDate") = clsDbPf.GetDateTime(dtNow)

                        dr("Name") = dr1("Name")
                        dr("Quantity") = dr1("Quantity")
                        dr("ElecMeasuredata") = dr1("ElecMeasuredata")
                        dr("ElecMaterial") = dr1("ElecMaterial")
                        dr("ElecShape") = dr1("ElecShape")
                        dr("ElecType") = dr1("ElecType")
                        dr("ElecQuality") = dr1("ElecQuality")
                        dr("Text07") = dr1("Text07")

                        NcData.Rows.Add(dr)
                        NcData.AcceptChanges()


                        dr1("Status") = 1
                        dr1("Count") = 1
                        dr1.AcceptChanges()
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.Critical)
                    End Try
                Catch ex As Exception
                    dbTra.Rollback()
                    dr1.RowError = ex.Message
                    Return False
                End Try

            Else
                ' Update
                Dim cmd1 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd1.CommandType = CommandType.Text
                ' Parameters are added in the order their placeholders appear, with Filename last,
                ' as providers that bind by position require. Machine and the creation fields are
                ' left as stored.
                cmd1.CommandText = "UPDATE Data SET Programmer = @Programmer, LastEditDate = @LastEditDate, Name = @Name, Quantity = @Quantity WHERE Filename = @Filename"
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Programmer", DbType.String, 50, _LoginUser))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@LastEditDate", DbType.DateTime, clsDbPf.GetDateTime(Now)))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Name", DbType.String, 100, dr1("Name")))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Quantity", DbType.String, 10, dr1("Quantity")))
                cmd1.Parameters.Add(clsDbPf.CreateParameter(cmd1, "@Filename", DbType.String, 225, Filename))

                Dim cmd2 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd2.CommandType = CommandType.Text
                cmd2.CommandText = "UPDATE Electrode SET ElecMeasuredata = @ElecMeasuredata, ElecMaterial = @ElecMaterial, ElecShape = @ElecShape, ElecType = @ElecType, ElecQuality = @ElecQuality WHERE Filename = @Filename"
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecMeasuredata", DbType.String, 255, dr1("ElecMeasuredata")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecMaterial", DbType.String, 50, dr1("ElecMaterial")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecShape", DbType.String, 50, dr1("ElecShape")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecType", DbType.String, 50, dr1("ElecType")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@ElecQuality", DbType.String, 50, dr1("ElecQuality")))
                cmd2.Parameters.Add(clsDbPf.CreateParameter(cmd2, "@Filename", DbType.String, 225, Filename))

                Dim cmd3 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd3.CommandType = CommandType.Text
                cmd3.CommandText = "UPDATE Extra SET Text07 = @Text07 WHERE Filename = @Filename"
                cmd3.Parameters.Add(clsDbPf.CreateParameter(cmd3, "@Text07", DbType.String, 255, dr1("Text07")))
                cmd3.Parameters.Add(clsDbPf.CreateParameter(cmd3, "@FILENAME", DbType.String, 225, Filename))

                Dim dbTra As DbTransaction = Nothing
                dbTra = CType(dbCnn.BeginTransaction, DbTransaction)
                cmd1.Transaction = dbTra
                cmd2.Transaction = dbTra
                cmd3.Transaction = dbTra
                Try
                    cmd1.ExecuteNonQuery()
                    cmd2.ExecuteNonQuery()
                    cmd3.ExecuteNonQuery()
                    dbTra.Commit()

                    Try
                        lF.Add(Filename)
                        ' The in-memory copies are brought in line with the written values, so the
                        ' parent and child now compare equal and Status becomes 1.
                        For Each dr2 As DataRow In drC
                            dr2("Programmer") = _LoginUser
                            dr2("LastEditDate") = clsDbPf.GetDateTime(dtNow)

                            dr2("Name") = dr1("Name")
                            dr2("Quantity") = dr1("Quantity")
                            dr2("ElecMeasuredata") = dr1("ElecMeasuredata")
                            dr2("ElecMaterial") = dr1("ElecMaterial")
                            dr2("ElecShape") = dr1("ElecShape")
                            dr2("ElecType") = dr1("ElecType")
                            dr2("ElecQuality") = dr1("ElecQuality")
                            dr2("Text07") = dr1("Text07")
                            dr2.AcceptChanges()
                        Next
                        dr1("Status") = 1
                        dr1.AcceptChanges()
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.Critical)
                    End Try
                Catch ex As Exception
                    dbTra.Rollback()
                    dr1.RowError = ex.Message
                    Return False
                End Try
            End If

            ' Runs after the commit. An error here, such as no NCDATA row for the filename making
            ' Rows(0) throw, marks the row even though the database changes remain.
            Try
                ' Mit Filename Daten Abrufen
                Dim cmd0 As DbCommand = CType(dbCnn.CreateCommand, System.Data.Common.DbCommand)
                cmd0.CommandType = CommandType.Text
                cmd0.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
                cmd0.Parameters.Add(clsDbPf.CreateParameter(cmd0, "@FILENAME", DbType.String, 225, Filename))
                BrariTro.clsDbPf.CommandFix(cmd0)
                dT0 = New DataTable()
                dT0.Load(cmd0.ExecuteReader)
                dR0 = dT0.Rows(0)
                dRM = _objDtM.Rows.Find(Machine)

                Dim objCamData As New JalleLia.CamData(_Country, dR0, dRM)
                Dim DirJob As String = objCamData.DirJob


                Dim DirNc As String = objCamData.DirNc
                ' When no separate NC directory is configured, the job directory is used instead.
                If DirNc.Length = 0 Then DirNc = DirJob

                ' neue Struktur erzeugen
                If intCount = 0 Then
                    For Each f As String In objCamData.LstDirSubJob
                        If Not System.IO.Directory.Exists(f) Then
                            System.IO.Directory.CreateDirectory(f)
                        End If
                    Next
                    For Each f As String In objCamData.LstDirSubNc
                        If Not System.IO.Directory.Exists(f) Then
                            System.IO.Directory.CreateDirectory(f)
                        End If
                    Next
                    For Each f As String In objCamData.LstDirSubOpt
                        If Not System.IO.Directory.Exists(f) Then
                            System.IO.Directory.CreateDirectory(f)
                        End If
                    Next
                End If

                objCamData = Nothing

                If Not IO.Directory.Exists(DirJob) Then
                    IO.Directory.CreateDirectory(DirJob)
                End If
                If Not IO.Directory.Exists(DirNc) Then
                    IO.Directory.CreateDirectory(DirNc)
                End If
                If _HtmlCreate Then
                    Dim FileTarget As String = String.Empty
                    ' Without HtmlDirSub the file goes straight into DirJob. Otherwise it goes
                    ' into that subfolder, whose directory is created first.
                    If _HtmlDirSub.Length = 0 Then
                        FileTarget = System.IO.Path.Combine(DirJob, Filename & ".html")
                    Else
                        FileTarget = System.IO.Path.Combine(System.IO.Path.Combine(DirJob, _HtmlDirSub), Filename & ".html")
                        EvteVik.EvteVik.FileDirectoryCreate(FileTarget)
                    End If
                    ' Parses the HTML stored by DataLoad and writes it to disk. Saving with
                    ' XDocument adds an XML declaration at the top of the file.
                    Dim xdoc As XDocument = System.Xml.Linq.XDocument.Load(New System.IO.StringReader(dr1("Html").ToString))
                    xdoc.Save(FileTarget)
                End If

            Catch ex As Exception
                dr1.RowError = ex.Message
                Return False
            End Try
            Return True
        Catch ex As Exception
            dr1.RowError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the configured key casing. Lower and Upper convert the value, and Normal returns it
    ''' unchanged.
    ''' </summary>
    Public Function GetKeyValueUpperAndLowerCase(ByVal sValue As String, ByVal intPrimaryKeyCharacterCasing As System.Windows.Forms.CharacterCasing) As String
        If intPrimaryKeyCharacterCasing = Windows.Forms.CharacterCasing.Lower Then
            Return sValue.ToLower
        ElseIf intPrimaryKeyCharacterCasing = Windows.Forms.CharacterCasing.Upper Then
            Return sValue.ToUpper
        Else
            Return sValue
        End If
    End Function

    ''' <summary>
    ''' Chooses the SQL by the connection's class name. SQL Server and Oracle return every distinct
    ''' Filename or ProgramNumber made only of digits, with spaces also allowed on Oracle. Other
    ''' providers return a single numeric maximum. Each value that parses as a BigInteger is kept,
    ''' and the largest wins, so "000123", "45" and "7" give 123. No rows or no parsable values give
    ''' 0.
    ''' </summary>
    Public Function GetFilenameMaxNumber(ByRef dbCnn As IDbConnection) As BigInteger
        Dim TableName As String = "DATA"
        Dim dbTypeName As String = dbCnn.GetType.ToString
        Dim cmd As IDbCommand = dbCnn.CreateCommand
        cmd.CommandType = CommandType.Text

        If dbTypeName.StartsWith("System.Data.SqlClient.", StringComparison.CurrentCultureIgnoreCase) Then
            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & TableName & " UNION SELECT ProgramNumber as V FROM " & TableName & ") T WHERE PATINDEX('%[^0-9]%', T.V) = 0"
        ElseIf dbTypeName.StartsWith("System.Data.OracleClient.", StringComparison.CurrentCultureIgnoreCase) Then
            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & TableName & " UNION SELECT ProgramNumber as V FROM " & TableName & ") T WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
        ElseIf dbTypeName.StartsWith("Oracle.ManagedDataAccess.Client.", StringComparison.CurrentCultureIgnoreCase) Then
            cmd.CommandText = "SELECT DISTINCT T.V FROM (SELECT Filename as V FROM " & TableName & " UNION SELECT ProgramNumber as V FROM " & TableName & ") T WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
        Else
            cmd.CommandText = "SELECT DISTINCT Max(CDbl(T.V)) FROM (SELECT Filename as V FROM " & TableName & " UNION SELECT ProgramNumber as V FROM " & TableName & ") T WHERE IsNumeric(T.V)"
        End If
        BrariTro.clsDbPf.CommandFix(cmd)

        Dim i As BigInteger = 0
        Dim dr As DbDataReader = Nothing

        dr = CType(cmd.ExecuteReader, System.Data.Common.DbDataReader)
        If dr.HasRows Then
            Dim objHashSet As New HashSet(Of BigInteger)
            Dim i0 As BigInteger = 0
            While dr.Read
                i0 = 0
                If BigInteger.TryParse(dr.GetValue(0).ToString, i0) Then
                    If objHashSet.Contains(i0) Then

                    Else
                        objHashSet.Add(i0)
                    End If
                End If
            End While
            If objHashSet.Count = 0 Then
                i = 0
            Else
                i = objHashSet.Max
            End If
        Else
            i = 0
        End If

        dr.Close()

        Return i
    End Function

    ''' <summary>
    ''' Colors the Status cell of each parent data row from the stored status. Child rows and
    ''' non-data rows are left alone, and any exception is ignored.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Dim ugr As UltraGridRow = e.Row
            If Not ugr.IsDataRow Then Exit Sub
            If ugr.Band.Index <> 0 Then Exit Sub
            Dim ugc As UltraGridCell = ugr.Cells("Status")
            If ugr.ListObject IsNot Nothing Then
                Dim Status As Short = CType(ugr.ListObject, DataRowView).Row("Status")
                If Status = 0 Then
                    ugc.Appearance = ug.DisplayLayout.Appearances("Status_0")
                    ugc.ActiveAppearance = ug.DisplayLayout.Appearances("Status_0")
                    ugc.SelectedAppearance = ug.DisplayLayout.Appearances("Status_0")
                ElseIf Status = 1 Then
                    ugc.Appearance = Nothing
                    ugc.ActiveAppearance = Nothing
                    ugc.SelectedAppearance = Nothing
                ElseIf Status = 2 Then
                    ugc.Appearance = ug.DisplayLayout.Appearances("Status_2")
                    ugc.ActiveAppearance = ug.DisplayLayout.Appearances("Status_2")
                    ugc.SelectedAppearance = ug.DisplayLayout.Appearances("Status_2")
                Else
                    ugc.Appearance = ug.DisplayLayout.Appearances("Status_3")
                    ugc.ActiveAppearance = ug.DisplayLayout.Appearances("Status_3")
                    ugc.SelectedAppearance = ug.DisplayLayout.Appearances("Status_3")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Filter Apply"

    ''' <summary>
    ''' Maps the two toolbar keys defined in UltraTbsMngInit to applying or clearing the host grid
    ''' filter.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            Select Case e.Tool.Key
                Case "ToolFilterOn"
                    FilterRowApply2()

                Case "ToolFilterOff"
                    FilterRowClear()

            End Select
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Works on the host grid, not on this form's grid. On the first visible band it replaces all
    ''' filters with Filename equal to any of the given names, combined with Or, and asks the host
    ''' to apply them. For example, "000001235" and "000001236" leave just those two records. An
    ''' empty list leaves the host filter unchanged.
    ''' </summary>
    Private Sub FilterRowApply(ByRef lF As List(Of String))
        Try
            If lF.Count = 0 Then
                Exit Sub
            End If


            For Each ugb As UltraGridBand In myPlugin.Parent.objUltraGrid.DisplayLayout.Bands
                If Not ugb.Hidden Then
                    ugb.ColumnFilters.ClearAllFilters()
                    ugb.ColumnFilters("Filename").LogicalOperator = FilterLogicalOperator.Or
                    For Each s As String In lF
                        ugb.ColumnFilters("Filename").FilterConditions.Add(FilterComparisionOperator.Equals, s)
                    Next

                    CObj(myPlugin).Parent.FilterRowApply(True)
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FilterRowClear()
        Try
            ' Only the first visible band of the host grid is cleared before the host re-applies
            ' its filter.
            For Each ugb As UltraGridBand In myPlugin.Parent.objUltraGrid.DisplayLayout.Bands
                If Not ugb.Hidden Then
                    ugb.ColumnFilters.ClearAllFilters()
                    CObj(myPlugin).Parent.FilterRowApply(True)
                    Exit For
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_DoubleClickRow(sender As Object, e As DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            If Not e.Row.IsDataRow Then Exit Sub
            FilterRowApply3(e.Row)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' With no selection, it collects the stored filenames under every parent row that passes the
    ''' filter. With a selection, a parent row contributes its children's filenames and a child row
    ''' its own. Parents without children add nothing, so the list can end up empty and leave the
    ''' host filter as it is.
    ''' </summary>
    Private Sub FilterRowApply2()
        Try
            Dim lF As New List(Of String)
            Dim dr1 As DataRow = Nothing
            Dim ugr As UltraGridRow = Nothing

            If UltraGrid1.Selected.Rows.Count = 0 Then
                For Each ugr In UltraGrid1.Rows.GetFilteredInNonGroupByRows
                    ' dr0
                    Dim dr0 As DataRow = CType(ugr.ListObject, DataRowView).Row

                    ' dr1
                    For Each dr1 In dr0.GetChildRows(dr0.Table.ChildRelations(0))
                        lF.Add(dr1("Filename"))
                    Next
                Next
            Else

                For Each ugr In UltraGrid1.Selected.Rows
                    If ugr.Band.Index = 0 Then
                        ' dr0
                        Dim dr0 As DataRow = CType(ugr.ListObject, DataRowView).Row

                        ' dr1
                        For Each dr1 In dr0.GetChildRows(dr0.Table.ChildRelations(0))
                            lF.Add(dr1("Filename"))
                        Next
                    ElseIf ugr.Band.Index = 1 Then
                        dr1 = CType(ugr.ListObject, DataRowView).Row
                        lF.Add(dr1("Filename"))
                    End If
                Next
            End If


            FilterRowApply(lF)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Same collection as FilterRowApply2, but for one double-clicked row: a parent gives its
    ''' children's filenames and a child gives its own.
    ''' </summary>
    Private Sub FilterRowApply3(ByRef ugRow As UltraGridRow)
        Try
            If Not ugRow.IsDataRow Then Exit Sub

            Dim lF As New List(Of String)
            Dim dr1 As DataRow = Nothing

            If ugRow.Band.Index = 0 Then
                ' dr0
                Dim dr0 As DataRow = CType(ugRow.ListObject, DataRowView).Row

                ' dr1
                For Each dr1 In dr0.GetChildRows(dr0.Table.ChildRelations(0))
                    lF.Add(dr1("Filename"))
                Next
            ElseIf ugRow.Band.Index = 1 Then
                dr1 = CType(ugRow.ListObject, DataRowView).Row
                lF.Add(dr1("Filename"))
            End If

            FilterRowApply(lF)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region
End Class
