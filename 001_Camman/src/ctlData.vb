' Hosts UltraGrid1 in this control and scrolls it vertically with the control's own VScrollBar1
' rather than the grid's row scrolling: the grid is made taller than the control and moved upward
' by the scrollbar value. UltraGridInit loads a saved layout XML named after the control and the
' grid, or falls back to the code defaults in UltraGridInit2. UgRegionSize measures the grid
' content from the first row, or from the filter row when there are no rows, sets the scrollbar
' range and steps, and then VScrollBar_ValueChanged applies the offset. Resize, column moves and
' the first row activation repeat that sizing, and cell activation scrolls so the active cell
' stays in view. DataEdit and DataReadOnly switch the grid's update permission and row selector
' images, and most grid events are passed on unchanged as Ug-prefixed events.
Imports Infragistics.Win.UltraWinGrid

Public Class ctlData
    ''' <summary>
    ''' Tooltip helper bound to UltraGrid1; it is only created by UGridToolTipInit and is not
    ''' otherwise read in this class.
    ''' </summary>
    Private _UGridToolTip As MelneNor.UGridToolTip
    ''' <summary>
    ''' Extra pixels added to the measured content height when UgRegionSize sets the scroll range.
    ''' For example, content 300, no horizontal bar and control height 280 gives 280 &lt; 310, so
    ''' Maximum becomes 30.
    ''' </summary>
    Private _ArrowHeight As Integer = 10
    ''' <summary>
    ''' Margin in pixels that UltraGrid1_AfterCellActivate keeps free below the active cell when it
    ''' decides whether to scroll.
    ''' </summary>
    Private _CellDeltaHeight As Integer = 2
    ''' <summary>
    ''' One-shot flag: the first AfterRowActivate runs UgRegionSize and clears it, and nothing in
    ''' this class sets it back to True.
    ''' </summary>
    Private _UgRegionSizeAfterRowActivat As Boolean = True
    ''' <summary>
    ''' Set only by SettingUpdate from the "DataEditMode" setting; it starts as SingleEdit until
    ''' that is called.
    ''' </summary>
    Private _dataEditMode As clsPGAllUsersSettings.enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit
    ''' <summary>
    ''' Backing field for DataEdit. It records the last value assigned, while the actual effect
    ''' lives in the grid's AllowUpdate, which DataReadOnly also writes, so whichever property was
    ''' set last decides.
    ''' </summary>
    Private _dataEdit As Boolean = False
    Private _dataReadOnly As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Must run after InitializeComponent so UltraGrid1 exists; calling it again replaces the held
    ''' helper, and any error is shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub UGridToolTipInit()
        Try
            _UGridToolTip = New MelneNor.UGridToolTip(UltraGrid1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Both branches end with the same UpdateMode and RowUpdateCancelAction. Those are set on the
    ''' grid itself, outside DisplayLayout, so the saved-layout branch sets them explicitly.
    ''' </summary>
    Public Sub UltraGridInit()
        Try
            Me.BackColor = System.Drawing.SystemColors.Control
            Dim sFullFile As String
            ' For a control named "ctlData1" holding "UltraGrid1", this becomes
            ' ctlData1_UltraGrid1.xml inside the user directory returned by ComDocsAppUserDir.
            sFullFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
            If IO.File.Exists(sFullFile) Then
                With UltraGrid1
                    .Text = ""
                    .DisplayLayout.LoadFromXml(sFullFile)
                    .UpdateMode = UpdateMode.OnUpdate
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                End With
            Else
                ' With no saved layout file, the code defaults are used instead.
                UltraGridInit2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the default layout: a single vertical band, new rows allowed, copy/cut/paste across
    ''' cells, column moving within a group, free column sizing, filtering off, and no selected or
    ''' active highlighting. Only one column scroll region and one row scroll region are allowed, so
    ''' ActiveColScrollRegion, which the sizing code reads, is the only one there is.
    ''' </summary>
    Public Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Location = New System.Drawing.Point(0, 0)
                .Text = ""
                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                ' The three operations are bit flags combined with Or, so all three are permitted
                ' together.
                .DisplayLayout.Override.AllowMultiCellOperations = (Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Cut Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste)
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinGroup
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Both
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.Default
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
                ' This runs before the white/black fallbacks below, so those fallbacks only fill
                ' colours this call left empty.
                MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
                .DisplayLayout.Override.SelectedAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.ActiveAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False
                ' Nothing assigned to a Color structure is Color.Empty, which clears any overlay
                ' colour.
                .DisplayLayout.SelectionOverlayColor = Nothing
                .DisplayLayout.UseFixedHeaders = True
                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                ' Edits are held until an explicit update, and a cancelled row update keeps the
                ' edited values and the active row, so the host's UgBeforeRowUpdate handler can
                ' cancel without losing input.
                .UpdateMode = UpdateMode.OnUpdate
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                ' One region in each direction; vertical scrolling is done by moving the whole
                ' grid with VScrollBar1 instead.
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                ' The colour is only set when it is still empty, so one already applied, for
                ' example by DefaultRowAppearance, is kept.
                If .DisplayLayout.Override.CellAppearance.BackColor.IsEmpty = True Then .DisplayLayout.Override.CellAppearance.BackColor = System.Drawing.Color.White
                If .DisplayLayout.Override.CellAppearance.ForeColor.IsEmpty = True Then .DisplayLayout.Override.CellAppearance.ForeColor = System.Drawing.Color.Black
                .DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
                MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Reads "DataEditMode" through clsGlobal.StA, converts it with CInt and then to the enum. If
    ''' the read or conversion throws, the message box is shown and _dataEditMode keeps its previous
    ''' value.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            _dataEditMode = CInt(clsGlobal.StA("DataEditMode", Nothing))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Set keeps AllowAddNew at Yes and AllowDelete at False in both cases. Only AllowUpdate (True
    ''' or False) and the active-row image ("RowEditOn" or "RowEditOff") differ. Each assignment is
    ''' guarded by a comparison, so unchanged settings are not assigned again, and the images are
    ''' only replaced when Rm is not Nothing.
    ''' </summary>
    Public Property DataEdit() As Boolean
        Get
            Try
                Return _dataEdit
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
                Return False
            End Try
        End Get
        Set(value As Boolean)
            Try
                If value Then
                    With UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> AllowAddNew.Yes Then .Override.AllowAddNew = AllowAddNew.Yes
                        If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                        If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                        If Not IsNothing(Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                            .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                        End If
                    End With
                Else
                    'Zrušení editace
                    With UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> AllowAddNew.Yes Then .Override.AllowAddNew = AllowAddNew.Yes
                        If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                        If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                        If Not IsNothing(Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                            .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                        End If
                    End With
                End If
                ' Stored after the grid changes, so if any of them throws, the getter still
                ' reports the previous mode.
                _dataEdit = value
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try

        End Set
    End Property
    ''' <summary>
    ''' CurrentState is a flag set; masking it with InEdit tests only the editing bit, so
    ''' ExitEditMode is only performed while a cell is actually being edited. There is no Try here,
    ''' so errors from leaving edit mode reach the caller.
    ''' </summary>
    Public Sub DataExitEditMode()
        With UltraGrid1
            If (.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) = Infragistics.Win.UltraWinGrid.UltraGridState.InEdit Then
                .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Touches only AllowUpdate and the row selector images, leaving AllowAddNew and AllowDelete as
    ''' they are. False shows the same "RowEditOff" image as DataEdit = False. Because DataEdit
    ''' writes the same AllowUpdate, setting DataEdit = True and then DataReadOnly = True leaves
    ''' updates off while DataEdit still returns True. Errors are not caught here.
    ''' </summary>
    Public Property DataReadOnly() As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(value As Boolean)
            If value Then
                With UltraGrid1.DisplayLayout
                    If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                    .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowReadOnly", Size12)
                End With
            Else
                With UltraGrid1.DisplayLayout
                    If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                    .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                End With
            End If
            _dataReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Handles the wheel on the control itself, not on the grid; the grid moves because assigning
    ''' Value raises VScrollBar1.ValueChanged. SmallChange and Maximum come from UgRegionSize.
    ''' </summary>
    Private Sub ctlData_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Try
            ' Any positive delta scrolls up. Every other delta scrolls down.
            ' The step is always one SmallChange, clamped to 0..Maximum.
            If e.Delta > 0 Then
                If VScrollBar1.Value - VScrollBar1.SmallChange >= 0 Then
                    VScrollBar1.Value -= VScrollBar1.SmallChange
                Else
                    VScrollBar1.Value = 0
                End If
            Else
                ' For example, with Value 95, SmallChange 10 and Maximum 100: 105 > 100, so Value
                ' is set to 100.
                If VScrollBar1.Value + VScrollBar1.SmallChange <= VScrollBar1.Maximum Then
                    VScrollBar1.Value += VScrollBar1.SmallChange
                Else
                    VScrollBar1.Value = VScrollBar1.Maximum
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ctlData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Mono scales the control while its designer code runs, and the dock panes re-parent it before
        ' its grid is bound; there is nothing to size before it is shown and bound.
        If Not IsHandleCreated OrElse UltraGrid1.DataSource Is Nothing Then Exit Sub
        UgRegionSize()
    End Sub

    ''' <summary>
    ''' Sizes the grid and VScrollBar1 to the control. The content height is taken as one row's
    ''' height (or the filter row's height) plus row spacing, and the width as the band extent plus
    ''' the row selector width. The scrollbar is shown and given a range when the control is shorter
    ''' than that content plus any horizontal scrollbar. Any exception, including from the
    ''' reflection reads, skips the rest of the sizing and shows a message box.
    ''' </summary>
    Public Sub UgRegionSize()
        Try
            Dim UgLocation As System.Drawing.Point
            Dim UgSizeMax As System.Drawing.Size
            With UltraGrid1
                UgLocation = .Location
                'nastavení pozice v ose X pokud je v intervalu 1 až Infinity
                If UgLocation.X <> 0 Then .Location = New Point(0, 0)


                ' posun scrollbaru
                ' výpočet nové hodnoty pro element scrollbar
                'vypočítám maximální velikost grid
                UgSizeMax = New System.Drawing.Size(Me.Width, Me.Height)
                '' kde scrollbar může nabývat hodnot 0 až Nejvyšší y souřadnice prvku v gridu + výška posledního prvku
                Dim scMax As Integer = MelneNor.UGrid.ScrollBarMax(UltraGrid1)
                ' Reads the non-public CachedItemRect property of the last column's
                ' RowLayoutColumnInfo by reflection; if that member cannot be found, the resulting
                ' exception ends the sizing here.
                Dim cebLastClient As System.Drawing.Rectangle = CType(.DisplayLayout.Bands(0).Columns(.DisplayLayout.Bands(0).Columns.Count - 1).RowLayoutColumnInfo, Object).GetType().GetProperty("CachedItemRect", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic).GetValue(.DisplayLayout.Bands(0).Columns(.DisplayLayout.Bands(0).Columns.Count - 1).RowLayoutColumnInfo, Nothing)
                'max. velikost kterou může použít grid je nejvyšší y souřadnice prvku v gridu + výška posledního prvku.
                Dim nRowLayoutColumnInfoCellMinHeight As Integer = 0
                ' With no rows, the filter row height (the empty row from UgEmptyRow) stands in
                ' for a row height. Refresh is called before the extents are read in both
                ' branches.
                If .Rows.Count = 0 Then
                    .Refresh()
                    ' For example, band extent 400, row selector 15 and filter row height 120 with
                    ' zero spacing give UgSizeMax = 415 x 120.
                    UgSizeMax = New System.Drawing.Size(.DisplayLayout.Bands(0).GetExtent(Infragistics.Win.UltraWinGrid.BandOrigin.VisibleRegion) + .DisplayLayout.Bands(0).RowSelectorWidthResolved, .Rows.FilterRow.Height + .DisplayLayout.Override.RowSpacingBefore + .DisplayLayout.Override.RowSpacingAfter)
                    ' The smallest cell height in the band's row layout; it becomes the scroll
                    ' step further down.
                    nRowLayoutColumnInfoCellMinHeight = MelneNor.UGrid.GetRowLayoutColumnInfoCellMinHeight(.DisplayLayout.Bands(0))
                Else
                    .Refresh()
                    ' For example, Rows(0).Height 300 with RowSpacingBefore 2 and RowSpacingAfter
                    ' 3 gives a content height of 305.
                    UgSizeMax = New System.Drawing.Size(.DisplayLayout.Bands(0).GetExtent(Infragistics.Win.UltraWinGrid.BandOrigin.VisibleRegion) + .DisplayLayout.Bands(0).RowSelectorWidthResolved, .Rows(0).Height + .DisplayLayout.Override.RowSpacingBefore + .DisplayLayout.Override.RowSpacingAfter)
                    nRowLayoutColumnInfoCellMinHeight = MelneNor.UGrid.GetRowLayoutColumnInfoCellMinHeight(.DisplayLayout.Bands(0))
                End If

                'Akt maximální velikost zobrazované oblasti.
                Dim UgSizeNew As System.Drawing.Size = New System.Drawing.Size(0, 0)
                'Pokud je akt region menší v ose Y nastavuji nastavím velikost grid na právě použitelnou oblast

                'Stanovení velikos Ug pokud by neměl mit scrollbary
                If Height < UgSizeMax.Height Then
                    UgSizeNew.Height = Height
                    UgSizeNew.Width = Width - VScrollBar1.Width
                Else
                    UgSizeNew.Height = Height
                    UgSizeNew.Width = Width
                End If

                ' The scrollbar is pinned to the top-right corner. Its width is fixed at 17 before
                ' Left is computed from it, so it ends exactly at the control's right edge.
                VScrollBar1.Top = 0
                VScrollBar1.Width = 17
                VScrollBar1.Left = Width - VScrollBar1.Width
                ' A non-zero Range on the column scroll region means horizontal scrolling exists,
                ' so the scrollbar is shortened by its own width (17), leaving the bottom-right
                ' corner free. UltraGrid1_AfterCellActivate reserves the same 17 on the same test.
                If .ActiveColScrollRegion.Range = 0 Then
                    VScrollBar1.Height = Me.Height
                Else
                    VScrollBar1.Height = Me.Height - VScrollBar1.Width
                End If

                ' The grid is resized and refreshed before the horizontal scrollbar height is
                ' read, because whether that bar shows depends on the new width.
                .Size = UgSizeNew

                .Refresh()

                Dim Const_HorizontalScrollBarHeight As Integer = GetHorizontalScrollBarHeight()

                'Pokud je akt region menší v ose Y nastavuji nastavím velikost grid na právě použitelnou oblast
                If Me.Height < UgSizeMax.Height + Const_HorizontalScrollBarHeight Then
                    VScrollBar1.Visible = True
                Else
                    VScrollBar1.Visible = False
                End If

                With VScrollBar1
                    .Minimum = 0
                    ' For example, content 300, horizontal bar 17, _ArrowHeight 10 and Height 250:
                    ' 250 < 327, so Maximum = 77, and a current Value of 90 is pulled down to 77.
                    If Me.Height < UgSizeMax.Height + Const_HorizontalScrollBarHeight + _ArrowHeight Then
                        .Maximum = UgSizeMax.Height + Const_HorizontalScrollBarHeight + _ArrowHeight - Me.Height
                        If .Value > .Maximum Then
                            .Value = UgSizeMax.Height + Const_HorizontalScrollBarHeight + _ArrowHeight - Me.Height
                        End If
                        ' The steps come from the minimum cell height h: LargeChange = h times the
                        ' wheel lines, and SmallChange = h. For example, h = 20 and 3 lines gives
                        ' 60 and 20. If 60 exceeds Maximum 50, LargeChange becomes 50/10 = 5 and
                        ' SmallChange 5/3 rounded = 2. Maximum 9 gives 1 and 0, so sc is 0 and the
                        ' previous steps are kept.
                        If nRowLayoutColumnInfoCellMinHeight > 0 Then
                            Dim lc As Integer = nRowLayoutColumnInfoCellMinHeight * SystemInformation.MouseWheelScrollLines
                            Dim sc As Integer = nRowLayoutColumnInfoCellMinHeight
                            If lc > .Maximum Then
                                ' The / operator yields a Double; assigning it to an Integer
                                ' rounds to the nearest whole number, with halves going to the
                                ' even number.
                                lc = .Maximum / 10
                                sc = lc / SystemInformation.MouseWheelScrollLines
                            End If
                            If sc > 0 Then
                                .LargeChange = lc
                                .SmallChange = sc
                            End If
                        End If
                    Else
                        ' The content fits, so the scroll range collapses to zero and the grid
                        ' returns to offset 0.
                        .Value = 0
                        .Maximum = 0
                    End If
                End With
            End With
            ' The offset is applied explicitly because assigning Value its current value raises no
            ' ValueChanged, yet the grid size was just changed.
            VScrollBar_ValueChanged(VScrollBar1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the shared routine, which UgRegionSize and UltraGrid1_AfterColPosChanged also
    ''' call directly.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        VScrollBar_ValueChanged(sender)
    End Sub
    ''' <summary>
    ''' Moves the grid up by Value and makes it taller by the same amount, so its bottom stays at
    ''' the control's bottom edge. For example, Value 40 and Height 300 give Location (0, -40) and a
    ''' height of 340. The width stays as UgRegionSize set it, and sender must be a VScrollBar or
    ''' the cast fails into the Catch.
    ''' </summary>
    Private Sub VScrollBar_ValueChanged(ByVal sender As Object)
        Try
            Dim vs As System.Windows.Forms.VScrollBar = sender
            Dim pt = New Point(0, -1 * vs.Value)
            Dim sz = New System.Drawing.Size(UltraGrid1.Width, Me.Height + vs.Value)
            ' Layout is suspended on both the control and the grid so the new location and size
            ' are applied together.
            Me.SuspendLayout()
            UltraGrid1.SuspendLayout()
            UltraGrid1.Location = pt
            UltraGrid1.Size = sz
            UltraGrid1.ResumeLayout()
            Me.ResumeLayout()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Scrolls down just enough to show the active cell's bottom edge plus _CellDeltaHeight. It
    ''' only ever raises VScrollBar1.Value, never lowers it, and exceptions are dropped silently.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterCellActivate
        Try
            ' The position of the active cell is read from the non-public CachedItemRectCell by
            ' reflection; the rectangle includes the cell's inclination and row spacing.
            Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            If uGrid.ActiveCell Is Nothing Then Exit Sub

            Dim sRowSpacingBefore As Integer = UltraGrid1.DisplayLayout.Override.RowSpacingBefore
            'Je Vscrollbar viditelný pro VŠECHNY sloupce, připočítám šířku
            If (uGrid.ActiveColScrollRegion.Range > 0) Then
                sRowSpacingBefore += VScrollBar1.Width
            End If

            'Poloha aktuálně zvolené buňky
            'Součástí property CachedItemRectCell je Zošikmovaní buňky InclinationResolved a
            'EffectiveRowSpacingBefore. Buňka se zadaným skloněním orámuje obdélník.
            Dim ci As System.Drawing.Rectangle = CType(UltraGrid1.ActiveCell.Column.RowLayoutColumnInfo, Object).GetType.GetProperty("CachedItemRectCell", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic).GetValue(UltraGrid1.ActiveCell.Column.RowLayoutColumnInfo, Nothing)
            'maximální pozice je ci.Top + ci.height. Pokud je ci.height větší než formulář odečtu height formuláře
            Dim ClientBottom As Integer = ci.Top + ci.Height
            If ci.Height > Me.Height Then ClientBottom -= Me.Height
            'Velikost prostoru co potřebuji. tam včetne posunu scrollbary
            Dim FreeSpace As Integer = Me.Height - (sRowSpacingBefore + ClientBottom + _CellDeltaHeight)

            'Podmínky pro VScrollBar 
            ' Ci.Top je vyšší než je prostor který chci zaujmout
            If FreeSpace < 0 Then
                'jednodušší je inverzní verze
                FreeSpace = System.Math.Abs(FreeSpace)
                If FreeSpace > VScrollBar1.Value Then
                    'neco zobrazeného je nahoře, tak to chci taky vidět
                    If FreeSpace > VScrollBar1.Maximum Then
                        FreeSpace = VScrollBar1.Maximum
                    End If
                    ' Assigning Value raises ValueChanged, which moves the grid through
                    ' VScrollBar_ValueChanged.
                    VScrollBar1.Value = FreeSpace
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A column move changes the row layout, so the content is measured again. The extra offset
    ''' call still runs even when UgRegionSize ended in its Catch before reaching its own call.
    ''' </summary>
    Private Sub UltraGrid1_AfterColPosChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterColPosChangedEventArgs) Handles UltraGrid1.AfterColPosChanged
        UgRegionSize()
        VScrollBar_ValueChanged(VScrollBar1)
    End Sub

    Private Sub UltraGrid1_AfterRowRegionSize(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowScrollRegionEventArgs) Handles UltraGrid1.AfterRowRegionSize
    End Sub

    Private Sub UltraGrid1_AfterColRegionSize(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ColScrollRegionEventArgs) Handles UltraGrid1.AfterColRegionSize
    End Sub

    Private Sub UltraGrid1_AfterRowLayoutItemResized(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterRowLayoutItemResizedEventArgs) Handles UltraGrid1.AfterRowLayoutItemResized
    End Sub

    Private Sub UltraGrid1_AfterRowResize(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowResize
    End Sub

    ''' <summary>
    ''' Each Ug event below passes the grid's sender and arguments unchanged, so a host that sets
    ''' Cancel on the cancelable arguments (list drop-down, row update, entering edit mode) cancels
    ''' the grid's own action.
    ''' </summary>
    Public Event UgAfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        RaiseEvent UgAfterCellCancelUpdate(sender, e)
    End Sub
    Public Event UgAfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        RaiseEvent UgAfterCellUpdate(sender, e)
    End Sub
    Public Event UgAfterEnterEditMode(ByVal sender As Object, ByVal e As System.EventArgs)
    Private Sub UltraGrid1_AfterEnterEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterEnterEditMode
        RaiseEvent UgAfterEnterEditMode(sender, e)
    End Sub
    Public Event UgAfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        RaiseEvent UgAfterRowCancelUpdate(sender, e)
    End Sub
    Public Event UgAfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        RaiseEvent UgAfterRowUpdate(sender, e)
    End Sub
    Public Event UgBeforeCellListDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs)
    Private Sub UltraGrid1_BeforeCellListDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
        RaiseEvent UgBeforeCellListDropDown(sender, e)
    End Sub


    Public Event UgBeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
        RaiseEvent UgBeforeRowUpdate(sender, e)
    End Sub

    Public Event UgMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        RaiseEvent UgMouseDown(sender, e)
    End Sub

    Public Event UgCellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        RaiseEvent UgCellChange(sender, e)
    End Sub
    Public Event UgCellDataError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs)
    Private Sub UltraGrid1_CellDataError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs) Handles UltraGrid1.CellDataError
        RaiseEvent UgCellDataError(sender, e)
    End Sub
    Public Event UgClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        RaiseEvent UgClickCellButton(sender, e)
    End Sub
    Public Event UgError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs)
    Private Sub UltraGrid1_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        RaiseEvent UgError(sender, e)
    End Sub


    Public Event UgBeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Private Sub UltraGrid1_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid1.BeforeEnterEditMode
        RaiseEvent UgBeforeEnterEditMode(sender, e)
    End Sub
    Public Event UgMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        RaiseEvent UgMouseUp(sender, e)
    End Sub
    Public Event UgKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Private Sub UltraGrid1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraGrid1.KeyPress
        RaiseEvent UgKeyPress(sender, e)
    End Sub
    ''' <summary>
    ''' UgKeyDown is raised from UltraGrid1_KeyDown further down, before that handler's Delete
    ''' processing.
    ''' </summary>
    Public Event UgKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event UgKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        RaiseEvent UgKeyUp(sender, e)
    End Sub
    Public Event UgDoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs)
    Private Sub UltraGrid1_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid1.DoubleClickCell
        RaiseEvent UgDoubleClickCell(sender, e)
    End Sub
    Public Event UgInitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        RaiseEvent UgInitializeRow(sender, e)
    End Sub
    ''' <summary>
    ''' True turns the grid's filter row into an always-visible empty row, but only while filtering
    ''' is off, so a second call with True does nothing. Every filter cell is disabled so nothing
    ''' can be typed into it. False only switches filtering off again. When the grid has no rows,
    ''' UgRegionSize uses this filter row's height for its sizing. Errors are shown with ex.Message
    ''' rather than the full text.
    ''' </summary>
    Public Sub UgEmptyRow(ByVal bShow As Boolean)
        Try
            If bShow Then
                If UltraGrid1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False Then
                    'Kontroluji zda zobrazeni prazdneho radku nastavilo, pokud ano nekonam
                    With UltraGrid1.DisplayLayout
                        .Override.RowFilterAction = RowFilterAction.SuggestedValues
                        ' The filter row takes the normal row appearance, unless the two already
                        ' compare equal, so the empty row looks like a data row.
                        If .Override.FilterRowAppearance.Equals(.Override.RowAppearance) = False Then .Override.FilterRowAppearance = .Override.RowAppearance
                    End With
                    With UltraGrid1.DisplayLayout.Override
                        .AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                        .FilterUIType = FilterUIType.FilterRow
                        .FilterClearButtonLocation = FilterClearButtonLocation.Cell
                        .FilterOperandStyle = FilterOperandStyle.DropDownLists
                        .FilterOperatorLocation = FilterOperatorLocation.WithOperand
                    End With
                    ' Each cell of the filter row is walked and disabled, so neither operators nor
                    ' values can be entered there.
                    Dim e As CellEnumerator = UltraGrid1.Rows.FilterRow.Cells.GetEnumerator()
                    Do While e.MoveNext
                        Dim temp_Cell As Infragistics.Win.UltraWinGrid.UltraGridCell
                        temp_Cell = e.Current
                        temp_Cell.Activation = Activation.Disabled
                    Loop
                End If
            Else
                If UltraGrid1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True Then
                    UltraGrid1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' The host's UgKeyDown is raised first, so it sees every key even when the Delete handling
    ''' below exits early. Exceptions from that handler are swallowed by the same empty Catch.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            RaiseEvent UgKeyDown(sender, e)

            Dim uGrid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            'protože když je UltraGrid1.DisplayLayout.Override.AllowUpdate = UsedefaultableBoolean.False a DataMode = Detail Then
            'neproběhne DetailList_RowEdit_Leave !!! Takže nemá smysl process delete
            If uGrid.DisplayLayout.Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then Exit Sub

            If uGrid.ActiveRow Is Nothing Then Exit Sub
            ' Rows that are not data rows, such as the filter row shown by UgEmptyRow, are never
            ' cleared.
            If uGrid.ActiveRow.IsDataRow = False Then Exit Sub

            If uGrid.ActiveCell Is Nothing Then Exit Sub
            ' While a cell is being edited, Delete belongs to the editor's text and is left to it.
            If uGrid.ActiveCell.IsInEditMode = True Then Exit Sub
            'Pokud není buňka v editačním módu (maže se celý řádek) a maže se akt. Buňka
            'nelze použít když je potřeba smazat pouze jednu buňku. Používat spíše kdyz se mažou všechny povolené buňky v celém Ltra gridu

            'zajistí nebude smazána buňka, pokud je nějak chráněna !!!
            If uGrid.ActiveCell.Column.CellActivation <> Activation.AllowEdit Then Exit Sub
            If e.KeyCode = Keys.Delete Then
                ' Delete writes DBNull into the active cell only, not into the whole row.
                uGrid.ActiveCell.SetValue(DBNull.Value, True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.BeforeExitEditMode
    End Sub

#Region "Vertikální scrowbar"

    ''' <summary>
    ''' Vrací výšku control HorizontalScrollBarHeightResolved pro aktivní ColScrollRegion. Pokud není viditelné, zprací nulu 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetHorizontalScrollBarHeight() As Integer
        ' Reads the non-public field scrollBarInfoValue from the active column scroll region, then
        ' reads Visible on it late-bound. If the field lookup or that read fails, 0 is returned,
        ' so UgRegionSize then treats the region as having no horizontal scrollbar.
        Try
            Dim csr As Infragistics.Win.UltraWinGrid.ColScrollRegion = UltraGrid1.ActiveColScrollRegion
            Dim flags As System.Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.GetField
            Dim chi As Object = GetType(Infragistics.Win.UltraWinGrid.ColScrollRegion).InvokeMember("scrollBarInfoValue", flags, Nothing, csr, Nothing)
            If chi IsNot Nothing AndAlso chi.Visible Then
                Return UltraGrid1.DisplayLayout.ScrollBarLook.HorizontalScrollBarHeightResolved
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        ' Resize skips sizing while the grid has no DataSource, so this gives one sizing pass when
        ' the first row becomes active; later activations skip it because the flag is cleared.
        If _UgRegionSizeAfterRowActivat Then
            UgRegionSize()
            _UgRegionSizeAfterRowActivat = False
        End If
    End Sub


    ''' <summary>
    ''' Snaps the new scroll position to Maximum when it lands within LargeChange of the end. For
    ''' example, with Maximum 100 and LargeChange 60, a small or large increment landing on 50
    ''' (above 40, below 100) becomes 100.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        Try
            If e.ScrollOrientation = ScrollOrientation.VerticalScroll Then
                Dim s As System.Windows.Forms.VScrollBar = CType(sender, Windows.Forms.VScrollBar)
                ''V případě, že je akt. hodnota větší než maximální hodnota - jedna
                ''protože maximální hodnota je mensí než je maximálný údaj na scrollbaru
                ''tak omezím posun na hodnou scrollbar.maximum
                If e.Type = ScrollEventType.SmallIncrement Then
                    If s.Maximum - s.LargeChange < e.NewValue AndAlso e.NewValue < s.Maximum Then
                        e.NewValue = s.Maximum
                    End If
                ElseIf e.Type = ScrollEventType.LargeIncrement Then
                    If s.Maximum - s.LargeChange < e.NewValue AndAlso e.NewValue < s.Maximum Then
                        e.NewValue = s.Maximum
                    End If
                ElseIf e.Type = ScrollEventType.ThumbTrack Then
                    ' Dragging the thumb snaps only while it moves downward (OldValue < NewValue),
                    ' so dragging back up from the end is not pulled back to Maximum.
                    If s.Maximum - s.LargeChange < e.NewValue AndAlso e.NewValue < s.Maximum AndAlso e.OldValue < e.NewValue Then
                        e.NewValue = s.Maximum
                    End If
                ElseIf e.Type = ScrollEventType.ThumbPosition Then
                    ' On release, the value is held at Maximum only when the bar was already
                    ' there, so letting go near the end after a drag from elsewhere keeps the
                    ' released position.
                    If s.Maximum - s.LargeChange < e.NewValue AndAlso e.NewValue < s.Maximum AndAlso e.OldValue = s.Maximum Then
                        e.NewValue = s.Maximum
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region


End Class
