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
End Module
