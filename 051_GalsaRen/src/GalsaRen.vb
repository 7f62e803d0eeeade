' Extends the WinForms PropertyGrid with a toolbar search box, a Find button, a three-mode filter
' split button and a reset button, and turns their input into a BrowsableAttributes filter.
' Setting SelectedObject snapshots the grid's property tree into a DataTable (_dt), with one keyed
' row per property that carries a LocalizedDisplayModeAttribute. Each filter copies that snapshot,
' marks the matching rows plus their ancestors and descendants, and passes the joined display
' modes to the grid as a single attribute. Find walks the same tree flattened depth-first and
' selects the next label that matches the search text, expanding its parents. On Mono, extra steps
' run in OnLayout and Dispose, and label width goes through MonoPropertyGridView.
Imports System.ComponentModel
Imports System.Reflection
Imports GalbeVex

Public Class GalsaRen
    Inherits PropertyGrid
    ''' <summary>
    ''' Wired only for double-click copying; it stays Nothing when the constructor cannot find it,
    ''' and then no handler ever fires.
    ''' </summary>
    Private WithEvents _lbDesc As Label
    ''' <summary>
    ''' Holds the text used by both Find and the filters; it is read only when a button or Enter is
    ''' used, so typing alone changes nothing.
    ''' </summary>
    Private WithEvents _tsTextBox As ToolStripTextBox
    Private WithEvents _tsmiFind As ToolStripMenuItem
    ''' <summary>
    ''' The split button's Tag carries the current filter mode (0 DisplayName, 1 Category, 2 Name);
    ''' picking a drop-down item copies its Tag here, and clicking the button face reapplies that
    ''' mode.
    ''' </summary>
    Private WithEvents _tsmiFilterStripSplitButton As ToolStripSplitButton
    Private WithEvents _tsmiFilter0 As ToolStripMenuItem
    Private WithEvents _tsmiFilter1 As ToolStripMenuItem
    Private WithEvents _tsmiFilter2 As ToolStripMenuItem
    Private WithEvents _tsmiReset As ToolStripMenuItem
    ''' <summary>
    ''' Semicolon-separated display modes that every filter must intersect; empty means no
    ''' display-mode restriction.
    ''' </summary>
    Private _BrowsableAttributesString As String = ""
    ''' <summary>
    ''' Per-object snapshot rebuilt on each SelectedObject set through this class;
    ''' PropertyGridFilter copies it, so its Visible and Browseable flags stay False here.
    ''' </summary>
    Private _dt As DataTable = Nothing

    Public Sub New()
        MyBase.New()
        ' Finds the grid's first ToolStrip child, restyles it and appends the custom items; the
        ' Exit For stops after that one toolbar, so the items are added once.
        Try
            ' Keeps the inherited font family but forces a 9-point size.
            Font = New Font(Font.FontFamily.Name, 9)

            For Each ctl As Control In Controls
                If TypeOf ctl Is ToolStrip Then
                    Dim ts As ToolStrip = ctl
                    ' AutoSize off with a 28x31 minimum gives a fixed-height bar sized for the
                    ' 24x24 images; CanOverflow lets items that do not fit move to the overflow
                    ' menu, which the AsNeeded settings below permit.
                    ts.AutoSize = False
                    ts.ImageScalingSize = New Size(24, 24)
                    ts.MinimumSize = New Size(28, 31)
                    ts.CanOverflow = True
                    For Each tsi As ToolStripItem In TryCast(ctl, ToolStrip).Items
                        ' Built-in items are recognised by ImageIndex; those at 0, 1 and 3 get
                        ' resource icons at the new size, and any other index keeps its stock
                        ' image.
                        If tsi.ImageIndex = 0 Then
                            tsi.Image = My.Resources.Icon00.ToBitmap()
                        ElseIf tsi.ImageIndex = 1 Then
                            tsi.Image = My.Resources.Icon01.ToBitmap()
                        ElseIf tsi.ImageIndex = 3 Then
                            tsi.Image = My.Resources.Icon03.ToBitmap()
                        End If
                    Next
                    '==================================================================================

                    ' Mono lays this fixed-size toolbar out by each item's preferred size, which a ToolStripTextBox
                    ' gives no width: there it is GalsaRen2's box, which takes the free width.
                    _tsTextBox = If(MonoPropertyGridView.IsMono, New GalsaRen2.ToolStripSpringTextBox(), New ToolStripTextBox())
                    _tsTextBox.DisplayStyle = ToolStripItemDisplayStyle.Image
                    _tsTextBox.Name = "tsText"

                    _tsTextBox.ToolTipText = "String"
                    TryCast(ctl, ToolStrip).Items.Add(_tsTextBox)

                    '==================================================================================
                    _tsmiFind = New ToolStripMenuItem
                    _tsmiFind.DisplayStyle = ToolStripItemDisplayStyle.Image
                    _tsmiFind.Image = My.Resources.IconFind.ToBitmap()
                    ' F3 runs Find from the current selection, so pressing it again steps to the
                    ' next match.
                    _tsmiFind.ShortcutKeys = Keys.F3
                    _tsmiFind.Name = "tsmiFind"
                    _tsmiFind.Text = "Find"
                    _tsmiFind.ToolTipText = "Find"
                    _tsmiFind.Overflow = ToolStripItemOverflow.AsNeeded
                    TryCast(ctl, ToolStrip).Items.Add(_tsmiFind)
                    '=================================
                    _tsmiFilter0 = New ToolStripMenuItem
                    _tsmiFilter0.DisplayStyle = ToolStripItemDisplayStyle.Image
                    _tsmiFilter0.Image = My.Resources.IconFilter0.ToBitmap()
                    ' F2 is bound only to the DisplayName item; the Category and Name items have
                    ' no shortcut.
                    _tsmiFilter0.ShortcutKeys = Keys.F2
                    _tsmiFilter0.Name = "tsmiFilter0"
                    _tsmiFilter0.Text = "Filter DisplayName"
                    _tsmiFilter0.ToolTipText = "Filter DisplayName"
                    _tsmiFilter0.Overflow = ToolStripItemOverflow.AsNeeded
                    ' Tag is the mode passed to PropertyGridFilter; 0 selects the DisplayName
                    ' column.
                    _tsmiFilter0.Tag = 0

                    _tsmiFilter1 = New ToolStripMenuItem
                    _tsmiFilter1.DisplayStyle = ToolStripItemDisplayStyle.Image
                    _tsmiFilter1.Image = My.Resources.IconFilter1.ToBitmap()
                    _tsmiFilter1.Name = "tsmiFilter1"
                    _tsmiFilter1.Text = "Filter Category"
                    _tsmiFilter1.ToolTipText = "Filter Category"
                    _tsmiFilter1.Overflow = ToolStripItemOverflow.AsNeeded
                    _tsmiFilter1.Tag = 1

                    _tsmiFilter2 = New ToolStripMenuItem
                    _tsmiFilter2.DisplayStyle = ToolStripItemDisplayStyle.Image
                    _tsmiFilter2.Image = My.Resources.IconFilter2.ToBitmap()
                    _tsmiFilter2.Name = "tsmiFilter2"
                    _tsmiFilter2.Text = "Filter Name"
                    _tsmiFilter2.ToolTipText = "Filter Name"
                    _tsmiFilter2.Overflow = ToolStripItemOverflow.AsNeeded
                    _tsmiFilter2.Tag = 2

                    _tsmiFilterStripSplitButton = New ToolStripSplitButton()
                    _tsmiFilterStripSplitButton.DropDownItems.AddRange({_tsmiFilter0, _tsmiFilter1, _tsmiFilter2})
                    _tsmiFilterStripSplitButton.DisplayStyle = ToolStripItemDisplayStyle.Image
                    ' The split button starts in mode 0, mirroring the DisplayName item's image,
                    ' text, tooltip and Tag.
                    _tsmiFilterStripSplitButton.Image = _tsmiFilter0.Image
                    _tsmiFilterStripSplitButton.Text = _tsmiFilter0.Text
                    _tsmiFilterStripSplitButton.ToolTipText = _tsmiFilter0.ToolTipText
                    _tsmiFilterStripSplitButton.Overflow = ToolStripItemOverflow.AsNeeded
                    _tsmiFilterStripSplitButton.Tag = _tsmiFilter0.Tag
                    _tsmiFilterStripSplitButton.ImageTransparentColor = Color.Magenta
                    _tsmiFilterStripSplitButton.Name = "ToolStripSplitButton1"
                    _tsmiFilterStripSplitButton.Size = New Size(28, 31)
                    TryCast(ctl, ToolStrip).Items.Add(_tsmiFilterStripSplitButton)

                    '==================================================================================
                    _tsmiReset = New ToolStripMenuItem
                    _tsmiReset.DisplayStyle = ToolStripItemDisplayStyle.Image
                    _tsmiReset.Image = My.Resources.IconReset.ToBitmap()
                    ' F5 drops the text filter but keeps BrowsableAttributesString in force.
                    _tsmiReset.ShortcutKeys = Keys.F5
                    _tsmiReset.Name = "tsmiReset"
                    _tsmiReset.Text = "Filter Remove"
                    _tsmiReset.ToolTipText = "Filter Remove"
                    _tsmiReset.Overflow = ToolStripItemOverflow.AsNeeded
                    TryCast(ctl, ToolStrip).Items.Add(_tsmiReset)

                    Exit For
                End If
            Next

            Try
                ' Takes the second child of the grid's first child control as _lbDesc; if that
                ' shape is absent the exception is ignored and copy-on-double-click is simply
                ' unavailable.
                _lbDesc = Controls(0).Controls(1)
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' A failure while building the toolbar is shown instead of thrown, so the control is
            ' still created, possibly with only part of the toolbar.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shadows, not Overrides: only assignments made through a GalsaRen reference run this setter
    ''' and rebuild _dt; assigning through a PropertyGrid-typed reference sets the base property and
    ''' leaves the previous snapshot.
    ''' </summary>
    Public Shadows Property SelectedObject() As Object
        Get
            Return MyBase.SelectedObject
        End Get
        Set(ByVal value As Object)
            KeepToolbarItems(Me, Sub() MyBase.SelectedObject = value)
            ' Runs after the base grid has built its items for the new object, because GetDt walks
            ' those grid items, not the object itself.
            _dt = GetDt()
        End Set
    End Property

    Public Overrides Sub Refresh()
        ' Routes the base Refresh through KeepToolbarItems, as the SelectedObject setter does;
        ' PropertyGridFilter ends by calling this override.
        KeepToolbarItems(Me, AddressOf MyBase.Refresh)
    End Sub

    Protected Overrides Sub OnLayout(e As LayoutEventArgs)
        MyBase.OnLayout(e)
        ' FitView runs after the base layout, so it sees the final sizes; on other platforms
        ' layout is left to the base.
        If MonoPropertyGridView.IsMono Then FitView(Me)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' LeaveMenuMode is called only for explicit disposal on Mono, before the base releases the
        ' controls.
        If disposing AndAlso MonoPropertyGridView.IsMono Then LeaveMenuMode(Me)
        MyBase.Dispose(disposing)
    End Sub
    Public Property BrowsableAttributesString() As String
        Get
            Return _BrowsableAttributesString
        End Get
        Set(ByVal value As String)
            _BrowsableAttributesString = value
            ' Setting the value refilters at once with mode 0 and no text, so a text filter in
            ' effect is dropped; an empty value clears filtering altogether.
            PropertyGridFilter(0, _BrowsableAttributesString, "")
        End Set
    End Property
    Public Sub SelectFirst()
        Try
            ' With nothing selected, GetGridItemRoot returns Nothing and the enumeration throws;
            ' the empty Catch turns that into a no-op.
            If GetAllGridEntries.Count = 0 Then Exit Sub
            GetAllGridEntries(0).Select()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _tsTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _tsTextBox.KeyDown
        ' Enter in the search box runs Find, not a filter; filters apply only from the filter
        ' buttons.
        If e.KeyCode = Keys.Enter Then
            PropertyGridFind()
        End If
    End Sub
    '==============================================================================================
    Private Sub _tsmiFind_Click(sender As Object, e As EventArgs) Handles _tsmiFind.Click
        PropertyGridFind()
    End Sub
    '==============================================================================================
    Private Sub _tsmiFilter0_Click(sender As Object, e As EventArgs) Handles _tsmiFilter0.Click
        Try
            Dim tsmi As ToolStripMenuItem = sender
            ' The picked item becomes the split button's mode (image, tooltip and Tag; its Text is
            ' left as is) before the filter runs with the box's text.
            _tsmiFilterStripSplitButton.Image = tsmi.Image
            _tsmiFilterStripSplitButton.ToolTipText = tsmi.ToolTipText
            _tsmiFilterStripSplitButton.Tag = tsmi.Tag
            Dim strFilter As String = _tsTextBox.Text
            PropertyGridFilter(0, _BrowsableAttributesString, strFilter)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '==============================================================================================
    Private Sub _tsmiFilter1_Click(sender As Object, e As EventArgs) Handles _tsmiFilter1.Click
        Try
            Dim tsmi As ToolStripMenuItem = sender
            _tsmiFilterStripSplitButton.Image = tsmi.Image
            _tsmiFilterStripSplitButton.ToolTipText = tsmi.ToolTipText
            _tsmiFilterStripSplitButton.Tag = tsmi.Tag
            Dim strFilter As String = _tsTextBox.Text
            PropertyGridFilter(1, _BrowsableAttributesString, strFilter)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub _tsmiFilter2_Click(sender As Object, e As EventArgs) Handles _tsmiFilter2.Click
        Try
            Dim tsmi As ToolStripMenuItem = sender
            _tsmiFilterStripSplitButton.Image = tsmi.Image
            _tsmiFilterStripSplitButton.ToolTipText = tsmi.ToolTipText
            _tsmiFilterStripSplitButton.Tag = tsmi.Tag
            Dim strFilter As String = _tsTextBox.Text
            PropertyGridFilter(2, _BrowsableAttributesString, strFilter)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub _tsmiFilterStripSplitButton_Click(sender As Object, e As EventArgs) Handles _tsmiFilterStripSplitButton.Click
        Try
            Dim strFilter As String = _tsTextBox.Text
            Dim tsb As ToolStripSplitButton = sender
            ' CInt(Tag) is the mode last picked from the drop-down, 0 until one is picked.
            PropertyGridFilter(CInt(tsb.Tag), _BrowsableAttributesString, strFilter)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '==============================================================================================
    Private Sub _tsmiReset_Click(sender As Object, e As EventArgs) Handles _tsmiReset.Click
        Try
            'Set All Categorize Treeview

            PropertyGridFilter(0, _BrowsableAttributesString, "")

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '==============================================================================================

    Private Sub PropertyGridFind()
        Try
            If IsNothing(SelectedObject) Then Exit Sub

            Dim strFilter As String = _tsTextBox.Text
            ' Wraps the lowered text in * for the Like operator, so an empty box gives ** and
            ' matches every label; ?, # and [ typed by the user act as Like pattern characters,
            ' not literals.
            strFilter = "*" + strFilter.ToLower + "*"
            Dim gidEntries As List(Of GridItem) = GetAllGridEntries()
            If gidEntries.Count = 0 Then Exit Sub

            Dim gi As GridItem = SelectedGridItem
            ' idxF stays 0 when the current selection is not in the list, so the search then
            ' starts at the top.
            Dim idxF As Integer = 0
            For i As Integer = 0 To gidEntries.Count - 1
                If gidEntries(i).Equals(gi) Then
                    idxF = i
                    Exit For
                End If
            Next
            ' If the current item itself matches, the search starts one past it, so repeated Find
            ' calls step through matches. Example: with 5 entries and entry 4 selected and
            ' matching, idxF becomes 5 and then wraps to 0.
            If gidEntries(idxF).Label.ToLower Like strFilter Then idxF += 1
            If idxF > gidEntries.Count - 1 Then idxF = 0

            ' First pass scans from idxF to the end of the flattened list.
            For i As Integer = idxF To gidEntries.Count - 1
                If gidEntries(i).Label.ToLower Like strFilter Then
                    ' Parents are expanded before Select, so the match is visible in the view.
                    GridItemExpande(gidEntries(i))
                    gidEntries(i).Select()
                    Exit Sub
                End If
            Next

            ' Second pass wraps from the top up to and including idxF; with no match anywhere the
            ' selection is left unchanged.
            For i As Integer = 0 To idxF
                If gidEntries(i).Label.ToLower Like strFilter Then
                    GridItemExpande(gidEntries(i))
                    gidEntries(i).Select()
                    Exit Sub
                End If
            Next
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Flattens the tree below the root in depth-first pre-order (each item, then its descendants);
    ''' the root itself is excluded, and any category items are included, so Find can match a
    ''' category label too.
    ''' </summary>
    Private Function GetAllGridEntries() As List(Of GridItem)
        Dim gi1 As GridItem = GetGridItemRoot()
        Dim lstgi As New List(Of GridItem)
        For Each gi As GridItem In gi1.GridItems
            lstgi.Add(gi)
            GetGridChildEntries(lstgi, gi)
        Next
        Return lstgi
    End Function
    ''' <summary>
    ''' Climbs from the selected item to the item with no parent; returns Nothing when nothing is
    ''' selected, which GetDt checks and other callers leave to their Catch.
    ''' </summary>
    Private Function GetGridItemRoot() As GridItem
        Dim gi As GridItem = SelectedGridItem
        While gi IsNot Nothing AndAlso gi.Parent IsNot Nothing
            gi = gi.Parent
        End While
        Return gi
    End Function

    ''' <summary>
    ''' Appends each child before its own children, which gives the pre-order that Find's index
    ''' arithmetic depends on.
    ''' </summary>
    Private Sub GetGridChildEntries(ByRef lstgi As List(Of GridItem), gi1 As GridItem)
        For Each gi As GridItem In gi1.GridItems
            lstgi.Add(gi)
            GetGridChildEntries(lstgi, gi)
        Next
    End Sub
    ''' <summary>
    ''' Walks from the item up to the root, setting Expanded on it and on every ancestor, so a match
    ''' deep in a collapsed branch is shown.
    ''' </summary>
    Private Sub GridItemExpande(gi As GridItem)
        Dim giChild As GridItem = gi
        While Not IsNothing(giChild)
            '==========================================================
            If Not giChild.Expanded Then giChild.Expanded = True
            Dim strR As Boolean = IsNothing(giChild.PropertyDescriptor)
            '==========================================================
            giChild.Expanded = True
            giChild = giChild.Parent
        End While
    End Sub
    Private Function ImageFind() As Image
        '--------------------------------------------
        Dim img As New Bitmap(16, 16)
        Dim grph = Graphics.FromImage(img)
        grph.DrawLine(Pens.Black, 7, 3, 11, 3)
        grph.DrawLine(Pens.Black, 6, 4, 6, 10)
        grph.DrawLine(Pens.Black, 12, 4, 12, 8)
        grph.DrawLine(Pens.Black, 5, 9, 11, 9)
        grph.DrawLine(Pens.Black, 7, 4, 7, 4)
        grph.DrawLine(Pens.Black, 11, 4, 11, 4)
        grph.DrawLine(Pens.Black, 7, 8, 7, 8)
        grph.DrawLine(Pens.Black, 11, 8, 11, 8)
        grph.DrawLine(Pens.Black, 4, 10, 2, 12)
        grph.DrawLine(Pens.Black, 5, 10, 2, 13)
        grph.DrawLine(Pens.Black, 5, 11, 3, 13)

        Return img
    End Function
    Private Function ImageFilter0() As Image
        ' ImageFilter0, 1 and 2 draw the same line set and differ only in pen colour: black, blue,
        ' green.
        Dim img As New Bitmap(16, 16)
        Dim grph = Graphics.FromImage(img)
        grph.DrawLine(Pens.Black, 3, 4, 12, 4)
        grph.DrawLine(Pens.Black, 3, 5, 6, 8)
        grph.DrawLine(Pens.Black, 12, 5, 9, 8)
        grph.DrawLine(Pens.Black, 6, 9, 6, 12)
        grph.DrawLine(Pens.Black, 9, 9, 9, 12)
        grph.DrawLine(Pens.Black, 7, 12, 8, 12)

        Return img
    End Function
    Private Function ImageFilter1() As Image
        Dim img As New Bitmap(16, 16)
        Dim grph = Graphics.FromImage(img)
        grph.DrawLine(Pens.Blue, 3, 4, 12, 4)
        grph.DrawLine(Pens.Blue, 3, 5, 6, 8)
        grph.DrawLine(Pens.Blue, 12, 5, 9, 8)
        grph.DrawLine(Pens.Blue, 6, 9, 6, 12)
        grph.DrawLine(Pens.Blue, 9, 9, 9, 12)
        grph.DrawLine(Pens.Blue, 7, 12, 8, 12)

        Return img
    End Function
    Private Function ImageFilter2() As Image
        Dim img As New Bitmap(16, 16)
        Dim grph = Graphics.FromImage(img)
        grph.DrawLine(Pens.Green, 3, 4, 12, 4)
        grph.DrawLine(Pens.Green, 3, 5, 6, 8)
        grph.DrawLine(Pens.Green, 12, 5, 9, 8)
        grph.DrawLine(Pens.Green, 6, 9, 6, 12)
        grph.DrawLine(Pens.Green, 9, 9, 9, 12)
        grph.DrawLine(Pens.Green, 7, 12, 8, 12)

        Return img
    End Function
    Private Function ImageReset() As Image
        Dim img As New Bitmap(16, 16)
        Dim grph = Graphics.FromImage(img)
        ' Two pairs of adjacent diagonals cross to form a two-pixel-wide X.
        grph.DrawLine(Pens.Black, 3, 4, 10, 11)
        grph.DrawLine(Pens.Black, 4, 4, 11, 11)
        grph.DrawLine(Pens.Black, 10, 4, 3, 11)
        grph.DrawLine(Pens.Black, 11, 4, 4, 11)
        Return img
    End Function


    Public Property LabelWidth As Integer
        Get
            ' Reaches the base grid's private gridView by reflection (Mono's view otherwise).
            If MonoPropertyGridView.IsMono Then Return MonoPropertyGridView.LabelWidth(Me)
            Dim FieldFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField
            ' The field is looked up on GetType(PropertyGrid), because reflection on the derived
            ' type does not return a base class's private fields.
            Dim gridView As Object = GetType(PropertyGrid).InvokeMember("gridView", FieldFlags, Nothing, Me, Nothing)
            ' The property value comes back as Object and is converted to Integer on return.
            Return gridView.GetType().GetProperty("InternalLabelWidth", FieldFlags).GetValue(gridView, BindingFlags.GetProperty, Nothing, Nothing, Nothing)
        End Get
        Set(ByVal value As Integer)
            ' On Mono the setter delegates and returns before any reflection is attempted.
            If MonoPropertyGridView.IsMono Then MonoPropertyGridView.SetLabelWidth(Me, value) : Return
            Dim FieldFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField
            Dim gridView As Object = GetType(PropertyGrid).InvokeMember("gridView", FieldFlags, Nothing, Me, Nothing)
            ' The width is applied by invoking the view's MoveSplitterTo with the value, not by
            ' setting a property.
            gridView.GetType().GetMethod("MoveSplitterTo", FieldFlags).Invoke(gridView, New Object() {value})
        End Set
    End Property


    ''' <summary>
    ''' Builds one row per property carrying LocalizedDisplayModeAttribute, keyed by the path of
    ''' property names from the top of the tree, joined with /.
    ''' </summary>
    Private Function GetDt() As DataTable
        Dim dt = New DataTable("Filter")
        With dt
            .Columns.Add("Key", GetType(String))
            .Columns.Add("Name", GetType(String))
            .Columns.Add("DisplayName", GetType(String))
            .Columns.Add("Category", GetType(String))
            .Columns.Add("DisplayMode", GetType(String))
            .Columns.Add("Visible", GetType(Boolean))
            .Columns.Add("Browseable", GetType(Boolean))
        End With

        Dim gi1 As GridItem = GetGridItemRoot()
        ' With nothing selected in the grid there is no root, so the table stays empty and later
        ' filters keep no rows.
        If gi1 Is Nothing Then Return dt
        For Each gi As GridItem In gi1.GridItems
            ' Non-property items such as categories leave Key1 empty, so their children start new
            ' paths: property Font under a category gets key Font, and its Size child gets
            ' Font/Size.
            Dim Key1 As String = ""
            If gi.GridItemType = GridItemType.Property Then
                ' The key is set for every property, with or without the attribute, so descendants
                ' of an unmarked property still get full paths.
                Key1 = gi.PropertyDescriptor.Name
                If HasPropDesAttrDisplayMode(gi.PropertyDescriptor) Then
                    dt.Rows.Add(Key1, gi.PropertyDescriptor.Name, gi.PropertyDescriptor.DisplayName,
                                gi.PropertyDescriptor.Category, GetPropDesAttrDisplayMode(gi.PropertyDescriptor),
                                False, False
                                )
                End If
            End If
            GetDtSub(dt, gi, Key1)
        Next
        Return dt
    End Function
    ''' <summary>
    ''' Recursive step of GetDt: extends the parent's key with this property's name, or starts a new
    ''' key when the parent's key is empty.
    ''' </summary>
    Private Sub GetDtSub(ByRef dt As DataTable, gi1 As GridItem, key1 As String)
        For Each gi As GridItem In gi1.GridItems
            Dim Key2 As String = ""
            If gi.GridItemType = GridItemType.Property Then
                If key1.Length = 0 Then
                    Key2 = gi.PropertyDescriptor.Name
                Else
                    Key2 = key1 + "/" + gi.PropertyDescriptor.Name
                End If
                If HasPropDesAttrDisplayMode(gi.PropertyDescriptor) Then
                    dt.Rows.Add(Key2, gi.PropertyDescriptor.Name, gi.PropertyDescriptor.DisplayName,
                                gi.PropertyDescriptor.Category, GetPropDesAttrDisplayMode(gi.PropertyDescriptor),
                                False, False
                                )
                End If
            End If
            GetDtSub(dt, gi, Key2)
        Next
    End Sub
    Private Sub PropertyGridFilter(intFilterMode As Integer, strBrowsableAttributes As String, strFilter As String)
        Try
            ' Without a selected object the call does nothing.
            If IsNothing(SelectedObject) Then
                Exit Sub
            End If

            '================================================================================
            If strBrowsableAttributes.Length() = 0 And strFilter.Length = 0 Then
                ' With neither restriction, the grid's attribute filter is cleared and the whole
                ' tree is shown expanded.
                BrowsableAttributes = Nothing
                ExpandAllGridItems()
                Me.Refresh()
                Exit Sub
            End If


            ' Works on a copy, so the flags set here never reach _dt and every call starts from
            ' all-False rows.
            Dim dt As DataTable = _dt.Copy()
            ' The mode picks the column the text is matched against: 1 Category, 2 Name, any other
            ' value DisplayName.
            Dim strField As String = "DisplayName"
            If intFilterMode = 1 Then
                strField = "Category"
            ElseIf intFilterMode = 2 Then
                strField = "Name"
            End If
            Dim intY As Integer = 0
            ' Display modes only keep rows whose DisplayMode shares a token with
            ' strBrowsableAttributes; text only keeps rows whose chosen field contains the text;
            ' both keep rows that pass both tests. intY counts the rows kept.
            For Each r As DataRow In dt.Rows
                '==========================================================
                'All Categorize Treeview
                If strBrowsableAttributes.Length() > 0 And strFilter.Length = 0 Then
                    If IntersectString(strBrowsableAttributes, r("DisplayMode").ToString()) Then
                        r("Visible") = True
                        r("Browseable") = True
                        intY += 1
                    End If
                    '==========================================================
                    'User:Filter Category, Display Name, Name
                ElseIf strBrowsableAttributes.Length = 0 And strFilter.Length > 0 Then
                    ' A plain case-insensitive substring test, unlike Find's Like pattern: "col"
                    ' matches the DisplayName "BackColor".
                    If r(strField).ToString.IndexOf(strFilter, System.StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        r("Visible") = True
                        r("Browseable") = True
                        intY += 1
                    End If
                Else
                    'All Categorize Treeview
                    'User:Filter Category, Display Name, Name
                    If IntersectString(strBrowsableAttributes, r("DisplayMode").ToString()) Then
                        If r(strField).ToString.IndexOf(strFilter, System.StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            r("Visible") = True
                            r("Browseable") = True
                            intY += 1
                        End If
                    End If
                End If
            Next
            dt.AcceptChanges()

            ' When both are given and the text matched nothing, the filter falls back to the
            ' display-mode rows alone, so the grid shows that set rather than an empty one.
            If strBrowsableAttributes.Length() > 0 And strFilter.Length > 0 And intY = 0 Then
                'All Categorize Treeview
                For Each r As DataRow In dt.Rows
                    'All Categorize Treeview
                    If IntersectString(strBrowsableAttributes, r("DisplayMode").ToString()) Then
                        r("Visible") = True
                        r("Browseable") = True
                        intY += 1
                    End If
                Next
            End If

            ' Keep whole paths reachable. For every kept row, mark the rows whose Key starts
            ' with its Key and "/" (children) and the rows at each parent prefix (ancestors). For
            ' example, keeping "Font" also keeps "Font/Size" and "Font/Bold", and keeping
            ' "Font/Size" also keeps "Font".
            Dim dRows() As DataRow = dt.Select("Browseable = True")
            ' dRows is fixed before propagation, so rows marked inside this loop are not
            ' propagated again; marking an ancestor therefore does not pull in its other children.
            ' Keeping Font/Size marks Font but not Font/Bold.
            For i As Integer = 0 To dRows.Length - 1
                Dim strKey As String = dRows(i)("Key")
                ' An exact match plus LIKE with a trailing "/%" on the key path, so "Font" matches
                ' "Font" itself and every key beneath it.
                Dim dRows1() As DataRow = dt.Select("(Key = '" + strKey + "' OR Key like '" + strKey + "/%') AND Browseable = False")
                For j As Integer = 0 To dRows1.Length - 1
                    dRows1(j)("Browseable") = True
                Next
                dt.AcceptChanges()

                Dim strKeySub As String = strKey
                ' Strips one trailing segment per pass: A/B/C checks A/B, then A.
                While strKeySub.LastIndexOf("/") > -1
                    strKeySub = strKeySub.Substring(0, strKeySub.LastIndexOf("/"))
                    Dim dRows2() As DataRow = dt.Select("Key = '" + strKeySub + "' AND Browseable = False")
                    For j As Integer = 0 To dRows2.Length - 1
                        dRows2(j)("Browseable") = True
                    Next
                End While
                dt.AcceptChanges()
            Next
            dt.AcceptChanges()

            Dim lst1 As New List(Of String)
            ' The kept rows' DisplayMode strings, each possibly itself ;-separated, are joined
            ' with ; into one LocalizedDisplayModeAttribute, and the grid filters its properties
            ' against that single attribute.
            For Each dr2 As DataRow In dt.Select("Browseable = True")
                lst1.Add(dr2("DisplayMode"))
            Next
            If lst1.Count = 0 Then
                ' With no kept rows the grid's attribute filter is cleared instead of hiding
                ' everything, so a text that matches nothing leaves the grid unfiltered.
                BrowsableAttributes = Nothing
            Else
                Dim strList1 As String = Join(lst1.ToArray, ";")
                BrowsableAttributes = New AttributeCollection(New LocalizedDisplayModeAttribute(strList1))
            End If
            ' Like the early exit above, this path expands the whole tree and then refreshes
            ' through the override.
            ExpandAllGridItems()
            Me.Refresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function HasPropDesAttrDisplayMode(ByRef propDes As PropertyDescriptor) As Boolean
        ' True when the descriptor's attribute lookup yields a LocalizedDisplayModeAttribute;
        ' GetDt uses this to decide which properties get rows.
        Dim attr As Attribute = propDes.Attributes(GetType(LocalizedDisplayModeAttribute))
        Dim attrDM As LocalizedDisplayModeAttribute = attr
        If attrDM Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function GetPropDesAttrDisplayMode(ByRef propDes As PropertyDescriptor) As String
        Dim attr As Attribute = propDes.Attributes(GetType(LocalizedDisplayModeAttribute))
        Dim attrDM As LocalizedDisplayModeAttribute = attr
        ' Reads the attribute's non-public instance field named mode (IgnoreCase also accepts
        ' other casing of that name). Callers check HasPropDesAttrDisplayMode first, because a
        ' missing attribute would fail here.
        Return attrDM.GetType().GetField("mode", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase).GetValue(attrDM).ToString()
    End Function

    Private Function IntersectString(str1 As String, str2 As String) As Boolean
        ' True when the two ;-separated lists share at least one token, compared exactly and
        ' case-sensitively: "A;B" and "B;C" give True, "A" and "a" give False. Split keeps empty
        ' tokens, so "A;" and ";B" share the empty token and give True.
        Dim list1 As List(Of String) = str1.Split(";").ToList()
        Dim list2 As List(Of String) = str2.Split(";").ToList()
        Dim list3 As List(Of String) = list1.Intersect(list2).ToList()
        If list3.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub _lbDesc_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles _lbDesc.MouseDoubleClick
        Try
            ' Double-clicking the description label copies its text; Clipboard.SetText throws on
            ' an empty string or a busy clipboard, and those failures are ignored.
            Clipboard.SetText(_lbDesc.Text)
        Catch ex As Exception

        End Try
    End Sub
End Class
