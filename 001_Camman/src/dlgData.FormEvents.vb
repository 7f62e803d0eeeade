' Drives the life of the data dialog: loading restores layouts, plugin services, timers, the
' NcData data set and filter state from the per-user store StU and the all-users store StA, and
' closing writes that state back. Shown runs after Load and picks one of three start modes from
' StA, either a stored filter string, a copy of the column filters of _frmData1, or a plain
' DataLoad. The fields ending in R and C hold the row and column filter state; they are read in
' Load, changed in Shown and written in FormClosing under keys prefixed with the form name.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock
Imports JalleLia
Imports MelneNor
Imports MelneNorSettings
Imports System.Threading
Imports System.IO
Imports EvteVik
Imports PluginIface
Imports MelneNorSerializable

Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

#Region "Declarations"

#Region "Controls"
#End Region

#Region "Class-Variables"

    'Plugins

    'SearchSpecialChar
#End Region

#Region "Class CTRLs"

    '***Filter
    'Row
    'Column
    'PreFilter
#End Region

#End Region

#Region "dlgData"
    ''' <summary>
    ''' DialogResult is set before Close so a caller using ShowDialog sees Cancel; Close then raises
    ''' FormClosing, which saves the dialog state.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' FormClosing runs on every way of closing, not only Cancel, so settings are always stored
    ''' under keys of the form name plus the field name, and dialogs with different names keep
    ''' separate values.
    ''' </summary>
    Private Sub dlgData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try

            ' Counterpart of MyForm.LayoutLoad in Load; the LayoutSave flag is passed along with
            ' the store.
            MyForm.LayoutSave(Me, StU, LayoutSave)
            With StU
                .Item(Me.Name & "._strFilterRowR") = _strFilterRowR
                .Item(Me.Name & "._strFilterSqlR") = _strFilterSqlR
                .Item(Me.Name & "._dicFilterParR") = _dicFilterParR
                .Item(Me.Name & "._bolFilterOnR") = _bolFilterOnR

                ' All C fields are written here, but Load reads back only visibility, wildcard
                ' mode and filter mode; text, columns, row, SQL, parameters and the on flag are
                ' reset to empty there.
                .Item(Me.Name & "._bolFilterVisibleC") = _bolFilterVisibleC
                .Item(Me.Name & "._intFilterWildcardModeC") = _intFilterWildcardModeC
                .Item(Me.Name & "._intFilterModeC") = _intFilterModeC
                .Item(Me.Name & "._strFilterTextC") = _strFilterTextC
                .Item(Me.Name & "._lstFilterColumnsC") = _lstFilterColumnsC
                .Item(Me.Name & "._strFilterRowC") = _strFilterRowC
                .Item(Me.Name & "._strFilterSqlC") = _strFilterSqlC
                .Item(Me.Name & "._dicFilterParC") = _dicFilterParC
                .Item(Me.Name & "._bolFilterOnC") = _bolFilterOnC
                .Item(Me.Name & "._PreFilterMode") = _PreFilterMode
                .Item(Me.Name & "._PreFilterXDaysAgo") = _PreFilterXDaysAgo
                .Item(Me.Name & "._PreFilterLastX") = _PreFilterLastX
                .Item(Me.Name & "._PreFilterFirtsX") = _PreFilterFirtsX
            End With

            ' XML layout files are written only when LayoutSave is on and bolLayoutRemove is
            ' False; otherwise this method writes none.
            If bolLayoutRemove = False AndAlso LayoutSave Then
                Dim p As String

                'UltraDockManager1
                p = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                UltraDockManager1.SaveAsXML(p)

                'UltraToolbarsManager1
                p = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(p, True)

                'UltraGrid
                p = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(p)

                'FilterRowHight
                StU.Item(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If

            ' Saving comes before CtrlsRemove and disposing the data set, so grid and controls
            ' still hold their layout when they are written.
            CtrlsRemove()
            If _objDs IsNot Nothing Then _objDs.Dispose()
            _dbDc = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Load"
    ''' <summary>
    ''' Order matters: the data set exists before it is bound, the grid is set up before its columns
    ''' and tooltip, the filter state is restored before the filter control is initialised, and the
    ''' dock layout is loaded last.
    ''' </summary>
    Private Sub dlgData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Me.Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            ' With a read-only database the dialog can only be cancelled.
            Me.OK_Button.Enabled = Not IsDbReadOnly

            ' _Add picks the icon and title; both title texts keep a {0} placeholder.
            If _Add = True Then
                Me.Icon = Rm.GetIcon("ToolDataDefault")
                Me.Text = Rm.GetString(Me.Name & "_Text_Add", "Daten & Datei(en) hinzufügen aus Datenbank - [{0}]", "")
            Else
                Me.Icon = Rm.GetIcon("ToolImportSelFilesToRow")
                Me.Text = Rm.GetString(Me.Name & "_Text", "Datei(en) hinzufügen aus Datenbank- [{0}]", "")
            End If

            MyForm.LayoutLoad(Me, StU)

            'Init PluginServices
            Me._pluginCtlServices = New PluginCtlServices
            ' Only controls of the NcData and NcDataPreview plugin types are gathered.
            Me._pluginCtlServices.FillPluginCtlInfos(New List(Of Integer)(New Integer() {PluginType.NcData, PluginType.NcDataPreview}))
            Me._pluginDllServices = New PluginDllServices
            Me._pluginExeServices = New PluginExeServices

            'TimerUpdate
            With TimerUpdate
                .Stop()
                ' The interval comes from StA with a default of 500; zero or a negative value is
                ' raised to 1, because a WinForms Timer rejects an interval below 1, so a stored
                ' -5 becomes 1.
                Dim intWert As Integer = CInt(StA.Item("DataTimerUpdateInterval", 500))
                If intWert <= 0 Then intWert = 1
                .Interval = intWert
            End With

            'RowFilterTimer
            With RowFilterTimer
                .Stop()
                ' A non-positive RowFilterTimerInterval leaves the timer's existing interval
                ' unchanged.
                If RowFilterTimerInterval > 0 Then .Interval = RowFilterTimerInterval
            End With

            'SearchSpecialChar
            _FrmNcDataFilterRowWildcardMode = CType(StA.Item("FrmNcDataFilterRowWildcardMode", clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth), clsPGAllUsersSettings.enumFilterRowWildcard)
            _FrmNcDataFilterSpecialCharFields = CStr(StA.Item("FrmNcDataFilterSpecialCharFields", ""))
            _FrmNcDataFilterSpecialCharMaxResultCount = CType(StA.Item("FrmNcDataFilterSpecialCharMaxResultCount", 30), Integer)
            _FrmNcDataFilterRowDlg = CType(StA.Item("FrmNcDataFilterRowDlg", False), Boolean)

            'Daten
            _objDs = New DsNcData
            _objDs.Localize()
            _objDsDropDown = New DataSet
            _colUDropDown = New Control.ControlCollection(Me)

            ' The member as the grid binds it: Mono's BindingContext tells members apart by case.
            _bm = Me.BindingContext(_objDs, "NcData")
            ' The view shows only NCDATA rows whose Filename is null.
            _dv = New DataView(_objDs.Tables("NCDATA"))
            _dv.RowFilter = "Filename Is Null"

            UltraTbsMngInit()

            StatusStripInit()

            _UGridUIElementDrawFilter = New UGridUIElementDrawFilter
            Me.UltraGrid1.DrawFilter = _UGridUIElementDrawFilter

            ' If UltraGridInit reports failure, the grid layout is reset instead.
            If UltraGridInit() = False Then
                ResetLayoutUg2(False)
            End If

            _UGridToolTip = New UGridToolTip(UltraGrid1)
            UltraGridColInit()

            'Load FilterRow
            With StU
                _strFilterRowR = CStr(.Item(Me.Name & "._strFilterRowR"))
                _strFilterSqlR = CStr(.Item(Me.Name & "._strFilterSqlR"))
                _dicFilterParR = CType(.Item(Me.Name & "._dicFilterParR"), SerializableDictionary(Of String, Object))
                _bolFilterOnR = CBool(.Item(Me.Name & "._bolFilterOnR"))
                _bolFilterVisibleC = CBool(.Item(Me.Name & "._bolFilterVisibleC"))
                _intFilterWildcardModeC = CType(.Item(Me.Name & "._intFilterWildcardModeC"), clsPGAllUsersSettings.enumFilterRowWildcard)
                _intFilterModeC = CInt(.Item(Me.Name & "._intFilterModeC"))
                ' These C fields are cleared rather than restored, so every new dialog opens with
                ' the column filter off.
                _strFilterTextC = String.Empty
                _lstFilterColumnsC = Nothing
                _strFilterRowC = String.Empty
                _strFilterSqlC = String.Empty
                _dicFilterParC = Nothing
                _bolFilterOnC = False
                ' Fallback chain: the per-user value, else the all-users value, else a fixed
                ' default; with neither stored, XDaysAgo is 30.
                _PreFilterMode = CType(.Item(Me.Name & "._PreFilterMode", StA.Item("PreFilterMode", clsPGAllUsersSettings.enumPreFilter.XDaysAgo)), clsPGAllUsersSettings.enumPreFilter)
                _PreFilterXDaysAgo = CInt(.Item(Me.Name & "._PreFilterXDaysAgo", StA.Item("PreFilterXDaysAgo", 30)))
                ' A stored value below 1 falls back to the default, so 0 days becomes 30, and 0
                ' for LastX or FirtsX becomes 100.
                If _PreFilterXDaysAgo < 1 Then _PreFilterXDaysAgo = 30
                _PreFilterLastX = CInt(.Item(Me.Name & "._PreFilterLastX", StA.Item("PreFilterLastX", 100)))
                If _PreFilterLastX < 1 Then _PreFilterLastX = 100
                _PreFilterFirtsX = CInt(.Item(Me.Name & "._PreFilterFirtsX", StA.Item("PreFilterFirtsX", 100)))
                If _PreFilterFirtsX < 1 Then _PreFilterFirtsX = 100
            End With

            'ctlFilterOverColumns
            With _CtlFilterOverColumns
                ' Runs after the filter fields are restored so the control starts from them.
                .Init(UltraGrid1, Rm)
            End With

            UltraDockManagerInit()

            If _Add Then
                Me.UltraGrid1.DisplayLayout.Override.HeaderCheckBoxVisibility = HeaderCheckBoxVisibility.Never
            Else
                Me.UltraGrid1.DisplayLayout.Override.HeaderCheckBoxVisibility = HeaderCheckBoxVisibility.Never
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "ProviderFactory"
    ''' <summary>
    ''' The default connection is opened only to supply its DataCnn as the fallback; a per-user
    ''' string under the form name plus "_DcCnn" wins, and a new BrariTroCls built from the chosen
    ''' string supplies _pf and _cnnStr. Errors are rethrown for the caller to report.
    ''' </summary>
    Private Sub ProviderFactoryInit()
        Try
            'Init ProviderFactory
            _dbDc = GetDcDefault(False, True)
            Dim strCnn As String = CStr(StU.Item(Me.Name & "_DcCnn", _dbDc.DataCnn))
            _dbDc = New BrariTro.BrariTroCls(strCnn)
            _pf = _dbDc.Pf
            _cnnStr = _dbDc.CnnStr

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "dlgData_Shown"
    ''' <summary>
    ''' Refresh paints the form before the slow load. The Filter and FilterRow branches clear
    ''' InAction before loading, while the default branch loads with InAction still True; Finally
    ''' clears it in every case. In each branch CtlFilterOverColumnsInit runs before the data call
    ''' so the control reflects the C fields.
    ''' </summary>
    Private Sub dlgData_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Me.Refresh()
            InAction = True

            'Vorfilter - nur IMMER wenn kein aufruf von Filter am Strart
            Dim filterMode As clsPGAllUsersSettings.enumDlgData_FilterMode = clsPGAllUsersSettings.enumDlgData_FilterMode.Normal
            Dim DlgData_Filter As String = String.Empty
            ' Add mode reads its own StA keys, so it can start in another mode than the normal
            ' dialog.
            If _Add = True Then
                filterMode = CType(StA.Item("DlgData_FilterMode_Add", clsPGAllUsersSettings.enumDlgData_FilterMode.Normal), clsPGAllUsersSettings.enumDlgData_FilterMode)
                DlgData_Filter = CStr(StA.Item("DlgData_Filter_Add", String.Empty))
            Else
                filterMode = CType(StA.Item("DlgData_FilterMode", clsPGAllUsersSettings.enumDlgData_FilterMode.Normal), clsPGAllUsersSettings.enumDlgData_FilterMode)
                DlgData_Filter = CStr(StA.Item("DlgData_Filter", String.Empty))
            End If

            If filterMode = clsPGAllUsersSettings.enumDlgData_FilterMode.Filter Then
                'Filter
                InAction = False

                'reset of filter
                _strFilterTextC = String.Empty
                _lstFilterColumnsC = Nothing
                _strFilterRowC = String.Empty
                _strFilterSqlC = String.Empty
                _dicFilterParC = Nothing
                _bolFilterOnC = False

                'ctlFilterOverColumns
                CtlFilterOverColumnsInit()
                DataFilter(DlgData_Filter)

            ElseIf filterMode = clsPGAllUsersSettings.enumDlgData_FilterMode.FilterRow Then
                'FilterRow
                InAction = False
                ' Copies the whole column filter state from the filter control of _frmData1 so
                ' this dialog starts with the same column filter.
                With _frmData1._CtlFilterOverColumns
                    _bolFilterVisibleC = .Visible
                    _intFilterWildcardModeC = .FilterWildcardMode
                    _intFilterModeC = .FilterMode
                    _strFilterTextC = .FilterText
                    _lstFilterColumnsC = .FilterColumns
                    _strFilterRowC = .FilterRow
                    _strFilterSqlC = .FilterSql
                    _dicFilterParC = .FilterDicPar
                    _bolFilterOnC = .FilterOn
                End With

                'ctlFilterOverColumns
                CtlFilterOverColumnsInit()
                DataFilterRow()

            Else
                'nur FilterRow
                'ctlFilterOverColumns
                CtlFilterOverColumnsInit()
                DataLoad()

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            InAction = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the column filters of _frmData1's grid on this grid, then applies them. The
    ''' connection is set up first because the special-character lookup queries _dbDc.
    ''' </summary>
    Private Sub DataFilterRow()
        Try
            ProviderFactoryInit()

            If _frmData1.UltraGrid1.Rows.FilterRow.Band.ColumnFilters.Count > 0 Then
                ' Existing filters are cleared first so copied conditions do not pile up on old
                ' ones.
                ClearAllFilters(UltraGrid1)
                For Each oldColFilter As ColumnFilter In _frmData1.UltraGrid1.Rows.Band.ColumnFilters
                    If oldColFilter.FilterConditions.Count > 0 Then
                        ' A filtered column is unhidden so its filter stays visible to the user.
                        If UltraGrid1.DisplayLayout.Bands(0).Columns(oldColFilter.Column.Key).Hidden = True Then
                            UltraGrid1.DisplayLayout.Bands(0).Columns(oldColFilter.Column.Key).Hidden = False
                        End If
                        Dim lstValues As List(Of String) = Nothing
                        ' For columns listed in _FrmNcDataFilterSpecialCharFields only the first
                        ' condition's value is used; it is looked up through
                        ' FilterSpecialCharFields, capped at
                        ' _FrmNcDataFilterSpecialCharMaxResultCount results, and each hit becomes
                        ' an Equals condition joined by Or, so hits A1 and A2 give Column = A1 Or
                        ' Column = A2.
                        If StrContainsVal(oldColFilter.Column.Key, _FrmNcDataFilterSpecialCharFields) = True Then
                            Dim newColFilter As ColumnFilter = UltraGrid1.DisplayLayout.Bands(0).ColumnFilters(oldColFilter.Column.Key)
                            With newColFilter
                                .LogicalOperator = FilterLogicalOperator.Or
                                Dim value As Object = oldColFilter.FilterConditions(0).CompareValue
                                lstValues = NcDataFilter.FilterSpecialCharFields(_dbDc, oldColFilter.Column.Key, CType(value, String), _FrmNcDataFilterSpecialCharMaxResultCount)
                                value = InsertPercents(CType(value, String))

                                If lstValues IsNot Nothing Then
                                    For Each strValue As String In lstValues
                                        .FilterConditions.Add(FilterComparisionOperator.Equals, strValue)
                                    Next
                                Else
                                    ' When the lookup returns Nothing, one Like condition with the
                                    ' value after InsertPercents is used.
                                    .FilterConditions.Add(FilterComparisionOperator.Like, value)
                                End If
                            End With
                        Else
                            Dim newColFilter As ColumnFilter = UltraGrid1.DisplayLayout.Bands(0).ColumnFilters(oldColFilter.Column.Key)
                            With newColFilter
                                ' Other columns copy the logical operator and every condition as
                                ' they are.
                                .LogicalOperator = oldColFilter.LogicalOperator
                                For Each oldCond As FilterCondition In oldColFilter.FilterConditions
                                    .FilterConditions.Add(oldCond.ComparisionOperator, oldCond.CompareValue)
                                Next
                            End With
                        End If
                    End If
                Next
                ' Filters are applied only when the source grid had any; FilterRowApply(True) runs
                ' in either case.
                UltraGrid1.Rows.FilterRow.ApplyFilters()
            End If

            FilterRowApply(True)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraDockManager-Init"
    ''' <summary>
    ''' BeginUpdate is paired with EndUpdate in Finally, so updating ends even when loading the XML
    ''' fails. A layout saved on close is loaded if its file exists; otherwise only the drag window
    ''' style is set.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        Try
            UDockMng.SuspendSTAThreadWarning(UltraDockManager1)
            UltraDockManager1.BeginUpdate()

            Dim p As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
            If File.Exists(p) Then
                UltraDockManager1.LoadFromXML(p)
            Else
                UltraDockManager1.DragWindowStyle = DragWindowStyle.LayeredWindowWithIndicators
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try
    End Sub

#End Region

#End Region 'dlgData

End Class
