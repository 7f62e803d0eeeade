Imports System.ComponentModel
Imports System.Reflection

Public Class GalsaRen2
    Inherits PropertyGrid

#Region "New Control"

    Friend Class ToolStripSpringTextBox
        Inherits ToolStripTextBox

        ''' <summary>
        ''' Stretches the box over whatever width the other visible items leave, splitting it
        ''' between several such boxes.
        ''' </summary>
        Public Overrides Function GetPreferredSize(ByVal constrainingSize As System.Drawing.Size) As System.Drawing.Size
            ' Use the default size if the text box is on the overflow menu
            ' or is on a vertical ToolStrip.
            If IsOnOverflow OrElse Owner.Orientation = Orientation.Vertical Then
                Return DefaultSize
            End If

            ' Declare a variable to store the total available width as 
            ' it is calculated, starting with the display width of the 
            ' owning ToolStrip.
            Dim width As Integer = Owner.DisplayRectangle.Width

            ' Subtract the width of the overflow button if it is displayed. 
            If Owner.OverflowButton.Visible AndAlso Not MonoPropertyGridView.IsMono Then
                ' Example: display width 400, overflow button hidden, three other items 24 wide
                ' with 2 px margins each: 400 - 3 * 26 = 322, minus this box's 2 px margin leaves
                ' 320.
                width = width - Owner.OverflowButton.Width - _
                    Owner.OverflowButton.Margin.Horizontal
            End If

            ' Declare a variable to maintain a count of ToolStripSpringTextBox 
            ' items currently displayed in the owning ToolStrip. 
            Dim springBoxCount As Integer = 0

            For Each item As ToolStripItem In Owner.Items
                ' Ignore items on the overflow menu. Mono asks for this size before it places the items anew, so an item that
                ' stood in the overflow once was left out, the box took its room and the item stayed there until a refresh
                ' added it again (the filter button's arrow then stood beside the overflow's): under Mono each shown item
                ' counts, at the size the bar gives it, and the overflow button comes only where the box is at its least.
                If If(MonoPropertyGridView.IsMono, Not item.Available, item.IsOnOverflow) Then Continue For

                If TypeOf item Is ToolStripSpringTextBox Then
                    ' For ToolStripSpringTextBox items, increment the count and 
                    ' subtract the margin width from the total available width.
                    springBoxCount += 1
                    width -= item.Margin.Horizontal


                Else
                    ' For all other items, subtract the full width from the total
                    ' available width.
                    width = width - If(MonoPropertyGridView.IsMono, item.GetPreferredSize(Drawing.Size.Empty).Width, item.Width) - item.Margin.Horizontal
                End If
            Next item

            ' If there are multiple ToolStripSpringTextBox items in the owning
            ' ToolStrip, divide the total available width between them. 
            If springBoxCount > 1 Then width = CInt(width / springBoxCount)

            ' If the available width is less than the default width, use the
            ' default width, forcing one or more items onto the overflow menu.
            If width < DefaultSize.Width Then width = DefaultSize.Width

            ' Retrieve the preferred size from the base class, but change the
            ' width to the calculated width. 
            Dim size As Size = MyBase.GetPreferredSize(constrainingSize)
            size.Width = width
            Return size
        End Function
    End Class

    Private WithEvents _lbDesc As Label
    Private WithEvents _tstbFilterText As ToolStripSpringTextBox
    Private WithEvents _tsmiBrowsablePropertiesMode As ToolStripMenuItem
    Private WithEvents _tsmiFilterClear As ToolStripMenuItem

    Private _FilterActive As Boolean
    Private _FilterTextDefault As String = "?"
    Private _FilterText As String = String.Empty
    Private _HasBrowsableProperties As Boolean = False
    Private _BrowsablePropertiesMode As Boolean = False
    Private _BrowsableProperties As List(Of String) = Nothing

    Private _SelectedObject As MySelectedObjectWrapper = Nothing
    Private _SelectedObjectOrginal As Object = Nothing
    Private _BrowsableAttributesString As String = ""

    Property FilterTextDefault() As String
        Get
            Return _FilterTextDefault
        End Get
        Set(ByVal value As String)
            _FilterTextDefault = value
        End Set
    End Property

    Property FilterText() As String
        Get
            Return _FilterText
        End Get
        Set(ByVal value As String)
            ' Only a changed value reapplies the filter. Nothing is accepted; the wrapper treats
            ' it like an empty string.
            If String.Equals(_FilterText, value) = False Then
                _FilterText = value
                FilterApply()
            End If
        End Set
    End Property

    ReadOnly Property HasBrowsableProperties() As Boolean
        Get
            Return _HasBrowsableProperties
        End Get
    End Property

    Property BrowsablePropertiesMode() As Boolean
        Get
            Return _BrowsablePropertiesMode
        End Get
        Set(ByVal value As Boolean)
            _BrowsablePropertiesMode = value
            FilterApply()
        End Set
    End Property

    Property BrowsableProperties() As List(Of String)
        Get
            Return _BrowsableProperties
        End Get
        Set(ByVal value As List(Of String))
            _BrowsableProperties = value
            ' True only for a list with at least one entry; Nothing and an empty list both hide
            ' the toggle.
            If _BrowsableProperties IsNot Nothing AndAlso _BrowsableProperties.Count > 0 Then
                _HasBrowsableProperties = True
            Else
                _HasBrowsableProperties = False
            End If
            FilterApply()
        End Set
    End Property

    Public Sub New()
        Try
            ' Only the first ToolStrip, the grid's own toolbar, is changed; Exit For stops after
            ' it.
            For Each ctl As Control In Me.Controls
                If TypeOf ctl Is ToolStrip Then
                    Dim tls As ToolStrip = DirectCast(ctl, ToolStrip)

                    tls.AutoSize = False
                    tls.ImageScalingSize = New Size(24, 24)
                    tls.MinimumSize = New Size(28, 31)
                    tls.CanOverflow = True

                    For Each item As ToolStripItem In CType(ctl, ToolStrip).Items
                        If item.ImageIndex = 0 Then
                            item.Image = My.Resources.Icon00.ToBitmap
                        ElseIf item.ImageIndex = 1 Then
                            item.Image = My.Resources.Icon01.ToBitmap
                        ElseIf item.ImageIndex = 3 Then
                            item.Image = My.Resources.Icon03.ToBitmap
                        End If
                    Next

                    ' The toggle is hidden until BrowsableProperties holds at least one entry;
                    ' FilterApply shows it.
                    _tsmiBrowsablePropertiesMode = New ToolStripMenuItem
                    With _tsmiBrowsablePropertiesMode
                        .DisplayStyle = ToolStripItemDisplayStyle.Image
                        .Image = My.Resources.IconFilter0.ToBitmap
                        .ShortcutKeys = Keys.None
                        .Name = "tsmiBrowsablePropertiesMode"
                        .Text = "Browsable Properties Mode"
                        .ToolTipText = "Collapse"
                        .Overflow = ToolStripItemOverflow.AsNeeded
                        .CheckOnClick = True
                        .Checked = _BrowsablePropertiesMode
                        .Visible = False
                    End With
                    ' Items are added in order: mode toggle, filter box, clear button.
                    CType(ctl, ToolStrip).Items.Add(_tsmiBrowsablePropertiesMode)

                    _tstbFilterText = New ToolStripSpringTextBox
                    With _tstbFilterText
                        .DisplayStyle = ToolStripItemDisplayStyle.Image
                        .Name = "tstbFilterText"
                        .ToolTipText = "Filter"
                    End With
                    CType(ctl, ToolStrip).Items.Add(_tstbFilterText)

                    _tsmiFilterClear = New ToolStripMenuItem
                    With _tsmiFilterClear
                        .DisplayStyle = ToolStripItemDisplayStyle.Image
                        .Image = My.Resources.IconReset.ToBitmap
                        .ShortcutKeys = Keys.Delete
                        .Name = "tsmiFilterClear"
                        .Text = "FilterClear"
                        .ToolTipText = "FilterClear"
                        .Overflow = ToolStripItemOverflow.AsNeeded
                    End With
                    CType(ctl, ToolStrip).Items.Add(_tsmiFilterClear)
                    If MonoPropertyGridView.IsMono Then KeepOverflowInOrder(tls)

                    Exit For
                End If
            Next ctl

            ' The description label is expected as the second child of the first child control; if
            ' that lookup fails, the error is ignored and _lbDesc stays Nothing.
            Try
                _lbDesc = CType(CType(MyBase.Controls(0), Control).Controls(1), Label)
            Catch ex As System.Exception
            End Try

            _tstbFilterText.Text = _FilterTextDefault
            _tstbFilterText.BackColor = Color.LightYellow
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Font)
            MyBase.Font = value
            ' The filter box keeps the grid's font.
            _tstbFilterText.Font = value
        End Set
    End Property

    Private Sub _tstbFilterText_TextChanged(sender As Object, e As EventArgs) Handles _tstbFilterText.TextChanged
        ' Text set while the box has no focus (the placeholder from the constructor or LostFocus)
        ' must not become the filter.
        If _FilterActive Then
            Dim tstbFilterText As ToolStripSpringTextBox = DirectCast(sender, ToolStripSpringTextBox)
            FilterText = tstbFilterText.Text
        End If
    End Sub

    ''' <summary>
    ''' Clearing _FilterActive first means putting the placeholder back below is ignored by
    ''' TextChanged and never becomes filter text; the filter is emptied explicitly instead.
    ''' </summary>
    Private Sub _tstbFilterText_LostFocus(sender As Object, e As EventArgs) Handles _tstbFilterText.LostFocus
        _FilterActive = False

        Dim tstbFilterText As ToolStripSpringTextBox = DirectCast(sender, ToolStripSpringTextBox)

        tstbFilterText.ForeColor = SystemColors.GrayText
        If String.IsNullOrEmpty(tstbFilterText.Text) Then
            tstbFilterText.Text = _FilterTextDefault
            FilterText = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Setting _FilterActive first lets clearing the placeholder reach TextChanged, so the filter
    ''' becomes empty while the user types.
    ''' </summary>
    Private Sub _tstbFilterText_GotFocus(sender As Object, e As EventArgs) Handles _tstbFilterText.GotFocus
        _FilterActive = True

        Dim tstbFilterText As ToolStripSpringTextBox = DirectCast(sender, ToolStripSpringTextBox)
        tstbFilterText.ForeColor = SystemColors.ControlText
        If tstbFilterText.Text.Equals(_FilterTextDefault) Then
            tstbFilterText.Text = ""
        End If
    End Sub

    Property SelectedObject() As Object
        Get
            Return _SelectedObjectOrginal
        End Get
        Set(ByVal value As Object)
            _SelectedObjectOrginal = value

            ' A new wrapper is given the current text filter and sort before it is shown. The
            ' getter returns the unwrapped object, not the wrapper.
            _SelectedObject = New MySelectedObjectWrapper(If(value Is Nothing OrElse TypeOf value Is ICustomTypeDescriptor, DirectCast(value, ICustomTypeDescriptor), TypeDescriptor.GetProvider(value).GetTypeDescriptor(value)))
            _SelectedObject.BrowsablePropertiesMode = _BrowsablePropertiesMode
            _SelectedObject.BrowsableProperties = _BrowsableProperties
            _SelectedObject.PropertySortMode = Me.PropertySort
            _SelectedObject.FilterText = _FilterText

            KeepToolbarItems(Me, Sub() MyBase.SelectedObject = _SelectedObject)
        End Set
    End Property

    Public Overrides Sub Refresh()
        KeepToolbarItems(Me, AddressOf MyBase.Refresh)
    End Sub

    Protected Overrides Sub OnLayout(e As LayoutEventArgs)
        MyBase.OnLayout(e)
        If MonoPropertyGridView.IsMono Then FitView(Me)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso MonoPropertyGridView.IsMono Then LeaveMenuMode(Me)
        MyBase.Dispose(disposing)
    End Sub

    Sub FilterApply()
        ' Each property is only assigned when it differs. Setting Checked raises CheckedChanged,
        ' which calls FilterApply again; the comparison stops that loop after one round.
        If _tsmiBrowsablePropertiesMode IsNot Nothing AndAlso _tsmiBrowsablePropertiesMode.Visible <> _HasBrowsableProperties Then _tsmiBrowsablePropertiesMode.Visible = _HasBrowsableProperties
        If _tsmiBrowsablePropertiesMode IsNot Nothing AndAlso _tsmiBrowsablePropertiesMode.Checked <> _BrowsablePropertiesMode Then _tsmiBrowsablePropertiesMode.Checked = _BrowsablePropertiesMode

        If _SelectedObject IsNot Nothing Then
            ' The wrapper reads every setting on each query, so all of them are pushed before
            ' the grid asks for properties again. Mono's grid puts the wrapped object in place of
            ' the wrapper among its selected objects, so the wrapper is selected anew.
            _SelectedObject.PropertySortMode = Me.PropertySort
            _SelectedObject.BrowsablePropertiesMode = _BrowsablePropertiesMode
            _SelectedObject.BrowsableProperties = _BrowsableProperties
            _SelectedObject.FilterText = _FilterText
            KeepToolbarItems(Me, Sub() MyBase.SelectedObjects = {_SelectedObject})
        End If
    End Sub

    Private Sub _tsmiFilterClear_Click(sender As Object, e As EventArgs) Handles _tsmiFilterClear.Click
        _tstbFilterText.Clear()
        ' Clear only updates the filter through TextChanged while the box has focus, so the field
        ' is emptied directly to cover a click from elsewhere.
        _FilterText = String.Empty
        FilterApply()
    End Sub

    ''' <summary>
    ''' The sort mode decides whether categories take part in text matching, so the filter is
    ''' reapplied on every sort change.
    ''' </summary>
    Private Sub FilteredPropertyGrid_PropertySortChanged(sender As Object, e As EventArgs) Handles MyBase.PropertySortChanged
        FilterApply()
    End Sub

    Private Sub _tsmiBrowsablePropertiesMode_CheckedChanged(sender As Object, e As EventArgs) Handles _tsmiBrowsablePropertiesMode.CheckedChanged
        Dim tls As ToolStrip = Nothing

        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is ToolStrip Then
                tls = CType(ctl, ToolStrip)
                Exit For
            End If
        Next ctl

        ' The image swap is done inside one suspended layout so the toolbar lays out once.
        tls.SuspendLayout()

        Dim tsmi As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        If tsmi.Checked Then
            tsmi.Image = My.Resources.IconFilter2.ToBitmap
        Else
            tsmi.Image = My.Resources.IconFilter0.ToBitmap
        End If
        tls.ResumeLayout()

        ' The mode follows the check state, whether it changed by a click or by FilterApply.
        _BrowsablePropertiesMode = tsmi.Checked
        FilterApply()
    End Sub

    ''' <summary>
    '''     Gets or sets the width in pixel of the label for each property in the <see cref="T:System.Windows.Forms.PropertyGrid" />.
    ''' </summary>
    ''' <value>The width in pixel of the label for each property.</value>
    Public Property LabelWidth() As Integer

        ' https://stackoverflow.com/questions/10260176/prevent-propertygrid-from-increasing-its-width
        Get
            ' gridView, InternalLabelWidth and MoveSplitterTo are non-public members of
            ' PropertyGrid reached by reflection; Mono's grid has its own view instead.
            If MonoPropertyGridView.IsMono Then Return MonoPropertyGridView.LabelWidth(Me)
            Dim flags As BindingFlags = (BindingFlags.Instance Or BindingFlags.GetField Or BindingFlags.NonPublic)
            Dim obj2 As Object = GetType(PropertyGrid).InvokeMember("gridView", flags, Nothing, Me, Nothing)
            Return CInt(obj2.GetType().GetProperty("InternalLabelWidth", flags).GetValue(obj2, BindingFlags.GetProperty, Nothing, Nothing, Nothing))
        End Get
        Set(ByVal value As Integer)
            If MonoPropertyGridView.IsMono Then MonoPropertyGridView.SetLabelWidth(Me, value) : Return
            Dim flags As BindingFlags = (BindingFlags.Instance Or BindingFlags.GetField Or BindingFlags.NonPublic)
            Dim obj2 As Object = GetType(PropertyGrid).InvokeMember("gridView", flags, Nothing, Me, Nothing)
            ' Moving the splitter sets the width; the getter reads it back.
            obj2.GetType.GetMethod("MoveSplitterTo", flags).Invoke(obj2, New Object() {value})
        End Set
    End Property


    ''' <summary>
    ''' <para>Gets or sets a comma seperated string with categories to show in Browsable Properties Mode.</para>
    ''' <para>If attributes contains a space, category has to be written between double quotes.</para> 
    ''' </summary>
    Property BrowsableAttributesString() As String
        Get
            Return _BrowsableAttributesString
        End Get
        Set(ByVal value As String)
            _BrowsableAttributesString = value

            ' An empty string removes the attribute filter; any other value becomes one
            ' LocalizedDisplayModeAttribute built from the whole string.
            If _BrowsableAttributesString.Length = 0 Then
                MyBase.BrowsableAttributes = Nothing
            Else
                MyBase.BrowsableAttributes = New AttributeCollection(New Attribute() {New GalbeVex.LocalizedDisplayModeAttribute(value)})
            End If
            Refresh()
        End Set
    End Property


    ''' <summary>
    ''' Selects first visible item of property grid.
    ''' </summary>
    Public Sub SelectFirst()
        ' The root is found from SelectedGridItem, so with nothing selected the lookup throws, the
        ' error is ignored and nothing is selected.
        Try
            If Me.GetAllGridEntries.Count = 0 Then Exit Sub
            ' Entries are listed depth first, so item 0 is the first top-level entry; in
            ' categorized view that is a category row.
            Me.GetAllGridEntries.Item(0).Select()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Get all GridEntries of the PropertyGrid.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetAllGridEntries() As List(Of GridItem)

        Dim gir As GridItem = GetGridItemRoot()
        Dim lstgi As New List(Of GridItem)
        For Each gi As GridItem In gir.GridItems
            lstgi.Add(gi)
            GetGridChildEntries(lstgi, gi)
        Next

        Return lstgi
    End Function

    ''' <summary>
    ''' Get the root GridItem of the PropertyGrid.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetGridItemRoot() As GridItem
        ' Walks up from the current selection to the root; the selection must not be Nothing.
        Dim root As GridItem = SelectedGridItem
        Do While root.Parent IsNot Nothing
            root = root.Parent
        Loop
        Return root
    End Function

    ''' <summary>
    ''' Get recursive all children of the given GridItem
    ''' </summary>
    ''' <param name="lstgi"></param>
    ''' <param name="gi1"></param>
    Private Sub GetGridChildEntries(ByRef lstgi As List(Of GridItem), ByVal gi1 As GridItem)
        For Each gi2 As GridItem In gi1.GridItems
            lstgi.Add(gi2)
            GetGridChildEntries(lstgi, gi2)
        Next
    End Sub


#End Region

    ''' <summary>
    ''' Wrapper class to filter the categorized and alphabetized Property Grid.
    ''' </summary>
    Public Class MySelectedObjectWrapper
        Inherits CustomTypeDescriptor

        Private _Original As ICustomTypeDescriptor
        Public Property Original() As ICustomTypeDescriptor
            Get
                Return Me._Original
            End Get
            Set(ByVal value As ICustomTypeDescriptor)
                Me._Original = value
            End Set
        End Property

        Private _BrowsablePropertiesMode As Boolean
        Public Property BrowsablePropertiesMode() As Boolean
            Get
                Return Me._BrowsablePropertiesMode
            End Get
            Set(ByVal value As Boolean)
                Me._BrowsablePropertiesMode = value
            End Set
        End Property

        Private _BrowsableProperties As List(Of String)
        Public Property BrowsableProperties() As List(Of String)
            Get
                Return Me._BrowsableProperties
            End Get
            Set(ByVal value As List(Of String))
                Me._BrowsableProperties = value
            End Set
        End Property

        Private _PropertySortMode As PropertySort
        Public Property PropertySortMode() As PropertySort
            Get
                Return Me._PropertySortMode
            End Get
            Set(ByVal value As PropertySort)
                Me._PropertySortMode = value
            End Set
        End Property

        Private _FilterText As String
        ''' <summary>
        ''' Filters the PropertyGrid by text in PropertyDescriptor.DisplayName or PropertyDescriptor.Category.
        ''' </summary>
        ''' <returns></returns>
        Public Property FilterText() As String
            Get
                Return Me._FilterText
            End Get
            Set(ByVal value As String)
                Me._FilterText = value
            End Set
        End Property

        ''' <summary>
        ''' Instanzates new MySelectedObjectWrapper class.
        ''' </summary>
        ''' <param name="originalDescriptor">The original selected object.</param>
        Public Sub New(ByVal originalDescriptor As ICustomTypeDescriptor)
            MyBase.New(originalDescriptor)
            Me.BrowsablePropertiesMode = False
            Me.BrowsableProperties = Nothing

            Me.PropertySortMode = PropertySort.Categorized
            Me.FilterText = Nothing
            ' Original is kept so the filtering paths can read the wrapped object's properties
            ' directly.
            Me.Original = originalDescriptor
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return Me.GetProperties(New Attribute() {})
        End Function

        ''' <summary>
        ''' Returns the properties, restricted to the browsable properties in Browsable Properties Mode
        ''' and to those matching the FilterText.
        ''' </summary>
        ''' <param name="attributes">The attributes.</param>
        ''' <returns>The listing of the included properties.</returns>
        Public Overrides Function GetProperties(attributes As Attribute()) As PropertyDescriptorCollection

            ' Neither restriction applies: an empty or missing list counts as no list, and a list
            ' is ignored while the mode is off. Only this path passes attributes on.
            If ((Me.BrowsableProperties Is Nothing OrElse Me.BrowsableProperties.Count = 0) Or Not Me.BrowsablePropertiesMode) And (Me.FilterText Is Nothing OrElse Me.FilterText.Length = 0) Then
                Return CategoriesApart(MyBase.GetProperties(attributes))
            End If

            ' Text filter only. The attributes argument is not used on this path.
            If ((Me.BrowsableProperties Is Nothing OrElse Me.BrowsableProperties.Count = 0) Or Not Me.BrowsablePropertiesMode) And (Me.FilterText IsNot Nothing AndAlso Me.FilterText.Length > 0) Then
                Dim myProperties As New List(Of PropertyDescriptor)
                Dim hlpProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me.Original)

                For Each prop As PropertyDescriptor In hlpProperties
                    If StringContaints(prop.DisplayName, prop.Category) Then
                        myProperties.Add(prop)
                    End If
                Next
                Return CategoriesApart(New PropertyDescriptorCollection(myProperties.ToArray()))
            End If

            Dim myPropertiesIB As New List(Of PropertyDescriptor)
            Dim hlpPropertiesIB As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me.Original)

            ' The list is matched against the property Name, ignoring case, while the text filter
            ' matches DisplayName and Category.
            If Me.FilterText Is Nothing OrElse Me.FilterText.Length = 0 Then
                For Each prop As PropertyDescriptor In hlpPropertiesIB
                    If Me.BrowsableProperties.Contains(prop.Name, StringComparer.OrdinalIgnoreCase) Then
                        myPropertiesIB.Add(prop)
                    End If
                Next
            Else
                For Each prop As PropertyDescriptor In hlpPropertiesIB
                    If Me.BrowsableProperties.Contains(prop.Name, StringComparer.OrdinalIgnoreCase) AndAlso StringContaints(prop.DisplayName, prop.Category) Then
                        myPropertiesIB.Add(prop)
                    End If
                Next
            End If

            Return CategoriesApart(New PropertyDescriptorCollection(myPropertiesIB.ToArray()))
        End Function

        ''' <summary>
        ''' Check if the PropertySortMode is set to "Alphabetical". 
        ''' In the latter case only the DisplayName is matched with the FilterText
        ''' else the Category is additionally matched.
        ''' </summary>
        ''' <param name="strDisplayName">The displayname of the property.</param>
        ''' <param name="strCategory">The root group of the property, which contains the property.</param>
        ''' <returns>True, if the strings contains the FilterText.</returns>
        Private Function StringContaints(ByVal strDisplayName As String, ByVal strCategory As String) As Boolean
            ' Matching is a case-insensitive substring test. A filter of "col" matches DisplayName
            ' "BackColor" in any mode, but a property in category "Colors" only when the sort is
            ' not Alphabetical.
            If Me.PropertySortMode = PropertySort.Alphabetical Then
                If strDisplayName.IndexOf(Me.FilterText, StringComparison.OrdinalIgnoreCase) > -1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                If strDisplayName.IndexOf(Me.FilterText, StringComparison.OrdinalIgnoreCase) > -1 OrElse strCategory.IndexOf(Me.FilterText, StringComparison.OrdinalIgnoreCase) > -1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

    End Class
End Class
