''' <summary>
''' Keeps a form's state, location and size in a settings store under the form's Name, so forms
''' that share a Name also share one saved layout.
''' </summary>
Public NotInheritable Class MyForm

    Public Shared Sub LayoutLoad(ByRef frm As Form, ByVal st As MelneNorSettings.MelneNorSettings)
        With st
            frm.SuspendLayout()

            ' With no stored value, only a sizable form with a maximize box starts maximized.
            Dim fws As FormWindowState = FormWindowState.Normal
            If frm.FormBorderStyle = FormBorderStyle.Sizable AndAlso frm.MaximizeBox Then fws = FormWindowState.Maximized
            fws = CType(.Value(frm.Name & ".WindowState", fws), FormWindowState)

            ' A maximized form gets only its location back, so it maximizes on the monitor that
            ' holds the saved point. A stored (0,0) counts as empty.
            If fws = FormWindowState.Maximized OrElse fws = FormWindowState.Normal Then
                Dim pt As Point = CType(.Value(frm.Name & ".Location", New Point(0, 0)), Point)
                If Not pt.IsEmpty AndAlso frm.Location <> pt AndAlso IsOnScreen(New Rectangle(pt, New Size(10, 10))) Then
                    frm.StartPosition = FormStartPosition.Manual
                    frm.Location = pt
                End If
            End If
            If fws = FormWindowState.Normal Then
                Dim sz As Size = CType(.Value(frm.Name & ".Size", New Size(0, 0)), Size)
                If Not sz.IsEmpty AndAlso frm.Size <> sz Then frm.Size = sz
            End If

            ' The state comes last, so location and size become the normal bounds.
            If frm.WindowState <> fws Then frm.WindowState = fws
            frm.ResumeLayout()
        End With
    End Sub

    ''' <summary>
    ''' A minimized form stores only its state.
    ''' </summary>
    Public Shared Sub LayoutSave(ByRef frm As Form, ByVal st As MelneNorSettings.MelneNorSettings, ByVal layoutSave As Boolean)
        If Not layoutSave Then Exit Sub
        With st
            .Value(frm.Name & ".WindowState") = frm.WindowState
            If frm.WindowState = FormWindowState.Maximized Then
                .Value(frm.Name & ".Location") = frm.Location
            ElseIf frm.WindowState = FormWindowState.Normal Then
                .Value(frm.Name & ".Location") = frm.Location
                .Value(frm.Name & ".Size") = frm.Size
            End If
        End With
    End Sub

    Public Shared Sub LayoutLoadSize(ByRef frm As Form, ByVal st As MelneNorSettings.MelneNorSettings)
        Dim sz As Size = CType(st.Value(frm.Name & ".Size", New Size(0, 0)), Size)
        If Not sz.IsEmpty AndAlso frm.Size <> sz Then frm.Size = sz
    End Sub

    Public Shared Sub LayoutSaveSize(ByRef frm As Form, ByVal st As MelneNorSettings.MelneNorSettings, ByVal layoutSave As Boolean)
        If layoutSave Then st.Value(frm.Name & ".Size") = frm.Size
    End Sub

    ''' <summary>
    ''' Places the form so that the cursor lands inside it near its top-left corner, kept within
    ''' the working area of the cursor's screen.
    ''' </summary>
    Public Shared Sub CursorPosition(ByRef frm As Form)
        Dim wa As Rectangle = Screen.FromPoint(Cursor.Position).WorkingArea
        Dim pt As Point = Cursor.Position
        pt.X = CInt(pt.X - frm.Width / 5)
        pt.Y = CInt(pt.Y - frm.Height / 5)
        If pt.X + frm.Width > wa.Right Then pt.X = wa.Right - frm.Width
        If pt.X < wa.X Then pt.X = wa.X
        If pt.Y + frm.Height > wa.Bottom Then pt.Y = wa.Bottom - frm.Height
        If pt.Y < wa.Y Then pt.Y = wa.Y
        frm.StartPosition = FormStartPosition.Manual
        frm.Location = pt
    End Sub

    ''' <summary>
    ''' Any overlap with any screen's working area counts.
    ''' </summary>
    Public Shared Function IsOnScreen(ByVal windowRect As Rectangle) As Boolean
        Return Screen.AllScreens.Any(Function(sc) sc.WorkingArea.IntersectsWith(windowRect))
    End Function

    ''' <summary>
    ''' Follows ActiveControl down through nested containers.
    ''' </summary>
    Public Shared Function FindFocusedControlName(ByVal control As Control) As String
        If control Is Nothing Then Return ""
        Dim container As ContainerControl = TryCast(control, ContainerControl)
        While container IsNot Nothing AndAlso container.ActiveControl IsNot Nothing
            control = container.ActiveControl
            container = TryCast(control, ContainerControl)
        End While
        Return control.Name
    End Function

    ''' <summary>
    ''' The nearest UserControl at or above the given control, or "".
    ''' </summary>
    Public Shared Function FindFocusedUserControlName(ByVal control As Control) As String
        While control IsNot Nothing
            If TypeOf control Is UserControl Then Return control.Name
            control = control.Parent
        End While
        Return ""
    End Function

End Class
