' Hosts an Infragistics UltraGrid inside a user control and scrolls it with a separate VScrollBar
' instead of the grid's own row scrolling. UgRegionSize makes the grid as tall as one row's full
' content and sets the bar's range to the overflow. VScrollBar_ValueChanged then shifts the grid
' upward by the bar's value, so the mouse wheel, the bar and cell activation all scroll by
' changing that value. UltraGridInit should run before use: it restores a per-user saved layout or
' falls back to UltraGridInit2's defaults. DataEdit and DataReadOnly switch the grid's update
' permission and row-selector images, and most grid events are re-raised to the host as Ug*
' events.
Imports System.Drawing
Imports MelneNor
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports JalleLia

Public Class ctlData
    ''' <summary>
    ''' Creates the dataset instance after the designer has built UltraGrid1 and VScrollBar1; layout
    ''' is not applied here, so UltraGridInit must be called separately.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _objDs = New DsNcData
    End Sub

    Private _objDs As JalleLia.DsNcData

    ''' <summary>
    ''' Starts as SingleEdit and is overwritten only by SettingUpdate.
    ''' </summary>
    Private _dataEditMode As clsPGAllUsersSettings.enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit

    Private _dataEdit As Boolean = False
    Private _dataReadOnly As Boolean

    ''' <summary>
    ''' Tries the saved layout first and builds the default layout only when no file exists, so a
    ''' saved layout fully replaces UltraGridInit2's settings.
    ''' </summary>
    Public Sub UltraGridInit()
        Try
            Me.BackColor = SystemColors.Control
            ' Laduj z XML
            Dim strF As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, Me.UltraGrid1.Name))
            If IO.File.Exists(strF) Then
                With UltraGrid1
                    .Text = ""
                    .DisplayLayout.LoadFromXml(strF)
                    ' UpdateMode and RowUpdateCancelAction belong to the grid itself, not to
                    ' DisplayLayout, so the XML does not restore them and both branches must set
                    ' them: edits are committed when the active row changes, and a cancelled row
                    ' update keeps the edited values and the active row.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnRowChange
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                End With
            Else
                UltraGridInit2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Default layout: one band laid out vertically, no adding of rows, copy/paste/undo across
    ''' cells, separate row-selector header, no row filtering and no column swapping.
    ''' </summary>
    Public Sub UltraGridInit2()
        Try
            With UltraGrid1
                ' Ustaw położenie
                .Location = New Point(0, 0)
                .Text = ""

                ' INFO Settings > BandAndColumn

                ' Ustaw standardy gdy nie ma XML
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                ' Grid ma być ReadOnly więc ustawiam tak
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No

                ' The flags are OR-ed together, so all three multi-cell operations are enabled at
                ' once.
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy _
                    Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste _
                    Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

                ' Wyświetlaj RowSelectors
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                ' Zezwolenie na zaznaczenie
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag


                ' from property seting
                ' allow moving setting.
                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Default
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False

                ' Załatwia potrzeby - setting
                ' Ustaw domyślne Apperance
                MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)

                ' With selected and active appearances off, a selected or active row keeps the row
                ' appearance set just above.
                .DisplayLayout.Override.SelectedAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.ActiveAppearancesEnabled = Infragistics.Win.DefaultableBoolean.False

                ' Skroluj pozioma zawartość wiersza
                .DisplayLayout.UseFixedHeaders = True

                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None

                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnRowChange
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                ' Limiting the grid to one column and one row scroll region means
                ' ActiveColScrollRegion and ActiveRowScrollRegion, used by UgRegionSize and the
                ' cell-activation handler, are the only regions there are.
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                ' Colours are filled in only when still empty, so anything set by
                ' DefaultRowAppearance is kept.
                If .DisplayLayout.Override.CellAppearance.BackColor.IsEmpty Then .DisplayLayout.Override.CellAppearance.BackColor = Color.White
                If .DisplayLayout.Override.CellAppearance.ForeColor.IsEmpty Then .DisplayLayout.Override.CellAppearance.ForeColor = Color.Black

                .DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None

                ' Zawsze używaj fixed headers,
                ' (robię to specjalnie bo preferuję UltraGrid bez tej właściwości, używam swojego wyplecionego z VScrollBar
                ' gdyż odwrotnie to nie działa w PropertyEditor
                MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Reads "DataEditMode" from the settings, converts it to an integer and casts it to the enum;
    ''' a value that is not numeric throws, is reported, and leaves the previous mode in place.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            _dataEditMode = CType(CInt(clsGlobal.StA("DataEditMode", Nothing)), clsPGAllUsersSettings.enumDataEditMode)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Both branches block adding and deleting rows; only AllowUpdate and the active-row image
    ''' differ. Each property is compared before it is assigned, so an unchanged value is not
    ''' written again.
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
        Set(ByVal Value As Boolean)
            Try
                If Value Then
                    With UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> AllowAddNew.No Then .Override.AllowAddNew = AllowAddNew.No
                        If .Override.AllowDelete <> DefaultableBoolean.False Then .Override.AllowDelete = DefaultableBoolean.False
                        If .Override.AllowUpdate <> DefaultableBoolean.True Then .Override.AllowUpdate = DefaultableBoolean.True

                        ' When no image source is set, the permissions still change but the
                        ' row-selector images stay as they were.
                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOn", clsGlobal.Size12)
                        End If
                    End With
                Else
                    With UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> AllowAddNew.No Then .Override.AllowAddNew = AllowAddNew.No
                        If .Override.AllowDelete <> DefaultableBoolean.False Then .Override.AllowDelete = DefaultableBoolean.False
                        If .Override.AllowUpdate <> DefaultableBoolean.False Then .Override.AllowUpdate = DefaultableBoolean.False

                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                        End If
                    End With
                End If

                ' The field is stored only after the grid was updated; if any step throws, the
                ' property keeps its old value.
                _dataEdit = Value
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' CurrentState is a flag set, so the InEdit bit is masked out; ExitEditMode is sent only when
    ''' a cell is actually being edited.
    ''' </summary>
    Public Sub DataExitEditMode()
        With UltraGrid1
            If ((.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) = Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) Then
                .PerformAction(UltraGridAction.ExitEditMode)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Toggles only AllowUpdate and the row-selector images, leaving AllowAddNew and AllowDelete as
    ''' DataEdit or the layout set them.
    ''' </summary>
    Public Property DataReadOnly() As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                With UltraGrid1.DisplayLayout
                    If .Override.AllowUpdate <> DefaultableBoolean.False Then .Override.AllowUpdate = DefaultableBoolean.False
                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                End With
            Else
                With UltraGrid1.DisplayLayout
                    If .Override.AllowUpdate <> DefaultableBoolean.True Then .Override.AllowUpdate = DefaultableBoolean.True
                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                End With
            End If
            _dataReadOnly = Value
        End Set
    End Property

    ' Ustawienie pływające VScrollBar1
    Private Sub ctlData_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Setting Value raises ValueChanged, which moves the grid, so this handler only computes
        ' the new value. A full SmallChange step is taken when it stays within 0..Maximum,
        ' otherwise a step of 1; e.g. Value 3, SmallChange 5 scrolling up gives 3-5<0, so Value
        ' becomes 2.
        Try
            Dim vsbScroll As VScrollBar
            ' Any positive delta moves up; every other delta moves down.
            If e.Delta > 0 Then
                If VScrollBar1.Value - VScrollBar1.SmallChange >= 0 Then
                    vsbScroll = Me.VScrollBar1
                    vsbScroll.Value -= VScrollBar1.SmallChange
                ElseIf VScrollBar1.Value - 1 >= 0 Then
                    vsbScroll = Me.VScrollBar1
                    vsbScroll.Value -= 1
                End If
            Else
                If VScrollBar1.Value + VScrollBar1.SmallChange <= VScrollBar1.Maximum Then
                    vsbScroll = Me.VScrollBar1
                    vsbScroll.Value += VScrollBar1.SmallChange
                ElseIf VScrollBar1.Value + 1 <= VScrollBar1.Maximum Then
                    vsbScroll = Me.VScrollBar1
                    vsbScroll.Value += 1
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub ctlData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.UgRegionSize()
    End Sub
    ''' <summary>
    ''' Recomputes the scroll geometry from the first band's content and must run again whenever the
    ''' control or the column layout changes size.
    ''' </summary>
    Public Sub UgRegionSize()
        Try
            With Me.UltraGrid1
                If .Location.X <> 0 Then .Location = New Point(0, 0)
                ' With no rows, A keeps the control's own size, so the height test below is false
                ' and the scrollbar is hidden.
                Dim A As Size = New Size(Me.Width, Me.Height)
                If .Rows.Count <> 0 Then
                    .Refresh()
                    With .DisplayLayout.Bands(0)
                        ' Width is the band's cell-area extent plus the row selector; height is
                        ' one row's height plus its spacing before and after, the height of the
                        ' single vertical row this layout shows.
                        A = New Size(.GetExtent(Infragistics.Win.UltraWinGrid.BandOrigin.RowCellArea) + .RowSelectorWidthResolved, Me.UltraGrid1.Rows(0).Height + .Override.RowSpacingBefore + .Override.RowSpacingAfter)
                    End With
                End If

                Dim B As Size = New Size(0, 0)
                ' Content taller than the control: the grid gives up the scrollbar's width on the
                ' right and the bar is shown; otherwise the grid takes the full area.
                If Me.Height < A.Height Then
                    B.Height = Me.Height
                    B.Width = Me.Width - Me.VScrollBar1.Width

                    Me.VScrollBar1.Visible = True
                Else
                    B.Height = Me.Height
                    B.Width = Me.Width

                    Me.VScrollBar1.Visible = False
                End If
                Me.VScrollBar1.Top = 0
                Me.VScrollBar1.Left = Me.Width - Me.VScrollBar1.Width

                ' A nonzero column-region range means the content can scroll sideways, so the bar
                ' is shortened by its own width to leave the bottom strip free.
                If .ActiveColScrollRegion.Range = 0 Then
                    Me.VScrollBar1.Height = Me.Height
                Else
                    Me.VScrollBar1.Height = Me.Height - Me.VScrollBar1.Width
                End If

                .Size = B

                With Me.VScrollBar1
                    .Minimum = 0
                    If Me.Height < A.Height Then
                        ' The bar's range is the overflow. For a control 200 high and content 500
                        ' high, Maximum becomes 300, and a Value above 300 is first pulled down to
                        ' it so it stays inside the new range.
                        If .Value > A.Height - Me.Height Then .Value = A.Height - Me.Height
                        .Maximum = A.Height - Me.Height
                    Else
                        .Value = 0
                        .Maximum = 0
                    End If
                End With

            End With

            ' Reapplies the current offset, since B above set the grid's height without accounting
            ' for the bar's value.
            Me.VScrollBar_ValueChanged(Me.VScrollBar1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        Me.VScrollBar_ValueChanged(sender)
    End Sub
    ''' <summary>
    ''' Takes the scrollbar as a parameter so UgRegionSize and the column-move handler can call it
    ''' directly without event arguments.
    ''' </summary>
    Private Sub VScrollBar_ValueChanged(ByVal sender As Object)
        Try
            Dim tVscrl As VScrollBar = CType(sender, VScrollBar)

            ' Layout is suspended so the move and resize are applied together and not laid out
            ' twice.
            Me.SuspendLayout()
            Me.UltraGrid1.SuspendLayout()
            With tVscrl
                ' The grid is moved up by Value and grown by the same amount so its bottom stays
                ' at the control's bottom; e.g. Value 120 in a control 200 high places the grid at
                ' y=-120 with height 320.
                Me.UltraGrid1.Location = New Point(0, (-1 * .Value))
                Me.UltraGrid1.Size = New Size(Me.UltraGrid1.Width, (Me.Height + .Value))
            End With

            Me.UltraGrid1.ResumeLayout()
            Me.ResumeLayout()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Scrolls the outer bar so a newly activated cell that is not currently displayed becomes
    ''' visible.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterCellActivate
        Try
            With CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
                If .ActiveCell Is Nothing Then Exit Sub
                ' The cell has no UI element in the active regions when it is not currently drawn,
                ' which is the only case that needs scrolling.
                If CType(.ActiveCell.GetUIElement(.ActiveRowScrollRegion, .ActiveColScrollRegion), Infragistics.Win.UltraWinGrid.CellUIElement) Is Nothing Then
                    Dim ytScrollBarOffset As Integer = UltraGrid1.ActiveCell.Band.Override.RowSpacingBefore
                    If .ActiveColScrollRegion.Range > 0 Then ytScrollBarOffset += VScrollBar1.Width
                    ' Reads the cell's rectangle from a non-public property found by reflection;
                    ' if the property is not present, GetProperty returns Nothing, the GetValue
                    ' call throws, and the Catch below reports it.
                    Dim activeCellBounds As Rectangle = CType(UltraGrid1.ActiveCell.Column.RowLayoutColumnInfo.GetType().GetProperty("CachedItemRectCell", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic).GetValue(UltraGrid1.ActiveCell.Column.RowLayoutColumnInfo, Nothing), Rectangle)

                    ' Negative delta means the cell's bottom, plus row spacing and any bottom
                    ' strip, lies below the control. E.g. height 200, offset 5, cell Y 250 and
                    ' height 20 give -75, so Value becomes 75; the bar accepts only values within
                    ' its Minimum and Maximum.
                    Dim ytScrollDelta As Integer = Me.Height - (ytScrollBarOffset + activeCellBounds.Y + activeCellBounds.Height)
                    If ytScrollDelta < 0 Then
                        VScrollBar1.Value = System.Math.Abs(ytScrollDelta)
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Moving a column can change the band's extent, so the scroll range is recomputed and the
    ''' current offset reapplied.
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
    ''' From here on, each grid event is raised again unchanged, with the grid, not this control, as
    ''' sender. Cancelable arguments are the same objects, so a host that sets Cancel affects the
    ''' grid's own processing.
    ''' </summary>
    Public Event UgAfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        RaiseEvent UgAfterCellCancelUpdate(sender, e)
    End Sub
    Public Event UgAfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        RaiseEvent UgAfterCellUpdate(sender, e)
    End Sub
    Public Event UgAfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        RaiseEvent UgAfterRowCancelUpdate(sender, e)
    End Sub
    Public Event UgAfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs)
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        RaiseEvent UgAfterRowUpdate(sender, e)
    End Sub
    Public Event UgBeforeCellListDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs)
    Private Sub UltraGrid1_BeforeCellListDropDown(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
        RaiseEvent UgBeforeCellListDropDown(sender, e)
    End Sub
    Public Event UgBeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs)
    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
        RaiseEvent UgBeforeRowUpdate(sender, e)
    End Sub
    Public Event UgMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Private Sub UltraGrid1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        RaiseEvent UgMouseDown(sender, e)
    End Sub
    Public Event UgCellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_CellChange(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        RaiseEvent UgCellChange(sender, e)
    End Sub
    Public Event UgCellDataError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs)
    Private Sub UltraGrid1_CellDataError(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs) Handles UltraGrid1.CellDataError
        RaiseEvent UgCellDataError(sender, e)
    End Sub
    Public Event UgClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)
    Private Sub UltraGrid1_ClickCellButton(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        RaiseEvent UgClickCellButton(sender, e)
    End Sub
    Public Event UgError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs)
    Private Sub UltraGrid1_Error(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        RaiseEvent UgError(sender, e)
    End Sub
    Public Event UgBeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Private Sub UltraGrid1_BeforeEnterEditMode(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid1.BeforeEnterEditMode
        RaiseEvent UgBeforeEnterEditMode(sender, e)
    End Sub

    Public Event UgMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Private Sub UltraGrid1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        RaiseEvent UgMouseUp(sender, e)
    End Sub
    Public Event UgKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Private Sub UltraGrid1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraGrid1.KeyPress
        RaiseEvent UgKeyPress(sender, e)
    End Sub
    Public Event UgKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Private Sub UltraGrid1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        RaiseEvent UgKeyUp(sender, e)
    End Sub
    Public Event UgDoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs)
    Private Sub UltraGrid1_DoubleClickCell(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid1.DoubleClickCell
        RaiseEvent UgDoubleClickCell(sender, e)
    End Sub
    Public Event UgInitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs)
    Private Sub UltraGrid1_InitializeRow(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        RaiseEvent UgInitializeRow(sender, e)
    End Sub
End Class
