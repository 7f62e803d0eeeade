Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Mono's PropertyGrid has no private gridView: its view is property_grid_view, whose splitter is
''' set as a share of the grid's width. LabelWidth of GalsaRen and GalsaRen2 goes through here there.
''' </summary>
Friend Module MonoPropertyGridView
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private ReadOnly ViewField As FieldInfo = GetType(PropertyGrid).GetField("property_grid_view", Flags)

    Friend ReadOnly Property IsMono As Boolean
        Get
            Return ViewField IsNot Nothing
        End Get
    End Property

    Friend Function LabelWidth(pg As PropertyGrid) As Integer
        Dim view As Object = ViewField.GetValue(pg)
        Return CInt(view.GetType.GetProperty("SplitterLocation", Flags).GetValue(view, Nothing))
    End Function

    Friend Sub SetLabelWidth(pg As PropertyGrid, value As Integer)
        Dim view As Object = ViewField.GetValue(pg)
        view.GetType.GetProperty("SplitterPercent", Flags).SetValue(view, CDbl(value) / Math.Max(pg.Width, 1), Nothing)
    End Sub

    ''' <summary>
    ''' Mono's view is not docked: its border panel fits it when the panel is resized, and a form's auto-scaling then
    ''' scales the view once more, so it stood wider than the grid and the selected row's "..." button lay outside the
    ''' grid. After each layout of the grid the view is fitted to the panel again.
    ''' </summary>
    Friend Sub FitView(pg As PropertyGrid)
        Dim view As Control = CType(ViewField.GetValue(pg), Control)
        If view.Parent IsNot Nothing Then view.Size = view.Parent.ClientSize - New Size(2, 2)
    End Sub

    ''' <summary>
    ''' Mono's PropertyGrid rebuilds its toolbar of its own buttons (its nested types) alone on each SelectedObjects and
    ''' Refresh, so the items that GalsaRen, GalsaRen2 and its dialogs add to that toolbar were gone: they are added again behind them.
    ''' </summary>
    Friend Sub KeepToolbarItems(pg As PropertyGrid, rebuild As Action)
        Dim tls As ToolStrip = pg.Controls.OfType(Of ToolStrip).FirstOrDefault
        Dim items As ToolStripItem() = If(tls Is Nothing, {}, tls.Items.Cast(Of ToolStripItem).Where(Function(i) i.GetType.DeclaringType IsNot GetType(PropertyGrid)).ToArray)
        rebuild()
        For Each item As ToolStripItem In items.Where(Function(i) Not tls.Items.Contains(i))
            tls.Items.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Mono's toolbar hands an item that moves from its overflow back onto the bar over to the bar, which lays the
    ''' overflow out with its old items first: the item kept its place in the drop-down, was drawn over the bar's first
    ''' buttons and was missing from the drop-down. The overflow's layout waits until the bar's is done. A click on an
    ''' item in the overflow closed only the bar's own drop-downs, so the overflow stayed open over the dialog the item
    ''' opened, and on screen for good: it closes on the click.
    ''' </summary>
    Friend Sub KeepOverflowInOrder(tls As ToolStrip)
        AddHandler tls.Layout, Sub() tls.OverflowButton.DropDown.SuspendLayout()
        AddHandler tls.LayoutCompleted, Sub() tls.OverflowButton.DropDown.ResumeLayout()
        AddHandler tls.OverflowButton.DropDown.ItemClicked, Sub() tls.OverflowButton.HideDropDown()
    End Sub

    ''' <summary>
    ''' Mono keeps the grid's toolbar, left in menu mode (a drop-down of it closed by Escape), as the keyboard capture after
    ''' the grid is disposed, and the next mouse click ended the program on it: the toolbar leaves menu mode first, as the
    ''' toolbar stand-in's menus do.
    ''' </summary>
    Friend Sub LeaveMenuMode(pg As PropertyGrid)
        Dim tls As ToolStrip = pg.Controls.OfType(Of ToolStrip).FirstOrDefault
        If tls IsNot Nothing Then GetType(ToolStrip).GetMethod("ProcessDialogKey", Flags).Invoke(tls, {Keys.Escape})
    End Sub

    ''' <summary>
    ''' Mono's categorised view looks a property's category up among the property rows first (by their labels), so a
    ''' category bearing a property's name took that row as its category and its properties were shown nowhere. There
    ''' such a category gets a trailing space, which keeps it apart from the row and looks the same.
    ''' </summary>
    Friend Function CategoriesApart(props As PropertyDescriptorCollection) As PropertyDescriptorCollection
        If Not IsMono Then Return props
        Dim names As New HashSet(Of String)(props.Cast(Of PropertyDescriptor).Select(Function(p) p.DisplayName))
        Return New PropertyDescriptorCollection(props.Cast(Of PropertyDescriptor).Select(Function(p) If(names.Contains(p.Category), New CategoryApart(p), p)).ToArray)
    End Function

    ''' <summary>The settings' own (localized) descriptor with that category.</summary>
    Private Class CategoryApart
        Inherits GalbeVex.LocalizedPropertyDescriptor

        Public Sub New(pd As PropertyDescriptor)
            MyBase.New(pd)
        End Sub

        Public Overrides ReadOnly Property Category As String
            Get
                Return MyBase.Category & " "
            End Get
        End Property
    End Class
End Module
