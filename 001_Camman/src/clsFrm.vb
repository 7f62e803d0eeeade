''' <summary>
''' Shared helpers that save and restore a form's window state, location and size through
''' clsGlobal.StU, under keys made from the form's Name plus .WindowState, .Location or .Size.
''' LayoutLoad and LayoutSave handle all three keys, while LayoutLoadSize and LayoutSaveSize use
''' only the size key. The save methods write only while clsGlobal.LayoutSave is true, but the load
''' methods read regardless and pass a default with each read. The class also places a form near the
''' mouse cursor, tests whether a rectangle touches any screen, and finds either the focused
''' control's name or the nearest enclosing user control's name. DisplayOptionConverter lets a
''' property grid expand an object into its own properties.
''' </summary>
Public Class clsFrm

   Public Shared Sub LayoutLoad(ByRef frm As Form)
      With clsGlobal.StU
         ' Suspending layout lets location, size and state change together before one layout pass
         ' at ResumeLayout.
         frm.SuspendLayout()

         Dim fws As FormWindowState = FormWindowState.Normal
         ' The default state is Maximized only for a sizable form with a maximize box, and Normal
         ' otherwise.
         If frm.FormBorderStyle = FormBorderStyle.Sizable AndAlso frm.MaximizeBox Then fws = FormWindowState.Maximized
         fws = CType(.Value(frm.Name & ".WindowState", fws), FormWindowState)

         ' Only a 10 by 10 square at the saved top-left corner is tested. For example, a point at
         ' (-5, 100) still passes next to a screen that starts at x = 0, because the square
         ' reaches x = 5.
         Dim sz As New Size(10, 10)

         If fws = FormWindowState.Maximized Then
            Dim pt As Point = CType(.Value(frm.Name & ".Location", New Point(0, 0)), Point)
            ' Point.IsEmpty is true for (0, 0), so a saved location of exactly (0, 0) is never
            ' applied. In the maximized case only the location is restored, before the state is
            ' set.
            If ((pt.IsEmpty = False) AndAlso (frm.Location <> pt)) Then
               Dim rec As New Rectangle(pt, sz)
               If IsOnScreen(rec) Then frm.Location = pt
            End If
         ElseIf fws = FormWindowState.Normal Then
            Dim pt As Point = CType(.Value(frm.Name & ".Location", New Point(0, 0)), Point)
            If ((pt.IsEmpty = False) AndAlso (frm.Location <> pt)) Then
               Dim rec As New Rectangle(pt, sz)
               If IsOnScreen(rec) Then frm.Location = pt
            End If
            ' Size.IsEmpty is true for 0 by 0, the default passed when no size is stored, and the
            ' form then keeps its designed size.
            Dim my_size As Size = CType(.Value(frm.Name + ".Size", New Size(0, 0)), Size)
            If my_size.IsEmpty = False AndAlso frm.Size <> my_size Then frm.Size = my_size
         End If

         ' The state is applied last, after the location and size are in place.
         If frm.WindowState <> fws Then frm.WindowState = fws
         frm.ResumeLayout()
         frm.Update()
      End With ' GlobalSettings
   End Sub

   ''' <summary>
   ''' The location is saved for the Normal and Maximized states, and the size only for Normal. A
   ''' minimized form records just its state.
   ''' </summary>
   Public Shared Sub LayoutSave(ByRef frm As Form)
      If clsGlobal.LayoutSave Then
         With clsGlobal.StU
            .Value(frm.Name & ".WindowState") = frm.WindowState

            If frm.WindowState = FormWindowState.Maximized Then
               .Value(frm.Name & ".Location") = frm.Location
            ElseIf frm.WindowState = FormWindowState.Normal Then
               .Value(frm.Name & ".Location") = frm.Location
               .Value(frm.Name & ".Size") = frm.Size
            End If
         End With ' GlobalSettings
      End If
   End Sub

   ''' <summary>
   ''' Restores only the size, under the same key that LayoutLoad uses.
   ''' </summary>
   Public Shared Sub LayoutLoadSize(ByRef frm As Form)
      With clsGlobal.StU
         frm.SuspendLayout()

         Dim my_size As Size = CType(.Value(frm.Name + ".Size", New Size(0, 0)), Size)

         If my_size.IsEmpty = False AndAlso frm.Size <> my_size Then frm.Size = my_size
         frm.ResumeLayout()
         frm.Update()
      End With ' GlobalSettings
   End Sub

   ''' <summary>
   ''' Saves only the size, and only while clsGlobal.LayoutSave is true.
   ''' </summary>
   Public Shared Sub LayoutSaveSize(ByRef frm As Form)
      If clsGlobal.LayoutSave Then
         clsGlobal.StU.Value(frm.Name & ".Size") = frm.Size
      End If
   End Sub

   ''' <summary>
   ''' Moves the form so the cursor sits a fifth of its width and height in from its top-left
   ''' corner, then clamps it to the working area of the screen under the cursor. Example: cursor at
   ''' (1000, 500) with a 400 by 300 form gives (920, 440), which fits a 1920 by 1040 area at the
   ''' origin. With the cursor at (1900, 500), x is pulled back to 1520.
   ''' </summary>
   Public Shared Sub CursorPosition(ByRef frm As Form)
      Dim sc As Screen = Screen.FromPoint(Cursor.Position)
      Dim pt As Point = CType(Cursor.Position, System.Drawing.Point)

      ' Rechts unten
      pt.X = CInt(pt.X - frm.Size.Width / 5)
      pt.Y = CInt(pt.Y - frm.Size.Height / 5)

      ' Am rechten Rand ?
      If pt.X + frm.Size.Width > sc.WorkingArea.X + sc.WorkingArea.Width Then pt.X = sc.WorkingArea.X + sc.WorkingArea.Width - frm.Size.Width
      ' This left-edge test runs after the right-edge test, so a form wider than the working area
      ' ends up aligned to the left edge.
      If pt.X < sc.WorkingArea.X Then pt.X = sc.WorkingArea.X

      ' Am unteren Rand ?
      If pt.Y + frm.Size.Height > sc.WorkingArea.Y + sc.WorkingArea.Height Then pt.Y = sc.WorkingArea.Y + sc.WorkingArea.Height - frm.Size.Height
      ' Likewise, a form taller than the working area ends up aligned to the top.
      If pt.Y < sc.WorkingArea.Y Then pt.Y = sc.WorkingArea.Y

      ' Sicheres Bild positionieren
      If Not pt.X = frm.Location.X Or Not pt.Y = frm.Location.Y Then
         ' These checks apply only when the point differs from the current location, and they move
         ' any coordinate outside the working area back to its left or top edge.
         If Not (sc.WorkingArea.Left <= pt.X And pt.X <= sc.WorkingArea.Left + sc.WorkingArea.Width) Then pt.X = sc.WorkingArea.Left
         If Not (sc.WorkingArea.Top <= pt.Y And pt.Y <= sc.WorkingArea.Top + sc.WorkingArea.Height) Then pt.Y = sc.WorkingArea.Top
         frm.Location = pt
      End If
   End Sub

   ''' <summary>
   ''' Returns True as soon as the rectangle intersects the working area of any screen. Working
   ''' areas exclude the taskbar, so a rectangle lying only on a taskbar counts as off screen.
   ''' </summary>
   Public Shared Function IsOnScreen(ByVal windowRect As Rectangle) As Boolean
      Dim result As Boolean = False

      For Each sc As System.Windows.Forms.Screen In Screen.AllScreens
         If sc.WorkingArea.IntersectsWith(windowRect) Then
            result = True
            Exit For
         End If
      Next

      Return result
   End Function

   ''' <summary>
   ''' Follows ActiveControl down through nested container controls until it reaches a control that
   ''' is not one, and returns that control's name. For example, Form to UserControl to TextBox
   ''' yields the TextBox name. It returns an empty string when the input is Nothing or a container
   ''' has no active control.
   ''' </summary>
   Public Shared Function FindFocusedControlName(ByVal control As Control) As String
      If control Is Nothing Then
         Return ""
      End If

      Dim container As ContainerControl = TryCast(control, ContainerControl)

      While Not container Is Nothing
         control = container.ActiveControl
         container = TryCast(control, ContainerControl)
      End While

      If control Is Nothing Then Return ""
      Return control.Name
   End Function

   ''' <summary>
   ''' Does not look at focus. It returns the name of the nearest UserControl, starting with the
   ''' control itself and then each parent in turn, or an empty string if there is none.
   ''' </summary>
   Public Shared Function FindFocusedUserControlName(ByVal control As Control) As String
      If control Is Nothing Then
         Return ""
      Else
         If TypeOf control Is UserControl Then Return control.Name

         While control.Parent IsNot Nothing
            control = control.Parent

            If TypeOf control Is UserControl Then
               Return control.Name
            End If
         End While
      End If
      Return ""
   End Function

End Class

Namespace clsPGUltraGridLayout
   ''' <summary>
   ''' GetPropertiesSupported returns True and GetProperties returns the value's own properties
   ''' filtered by the given attributes. Together they let a property grid show the object as
   ''' expandable.
   ''' </summary>
   Friend Class DisplayOptionConverter
      'https://www.codeproject.com/Articles/37943/Using-Generic-You-Land-of-Many-Controls
      'https://www.codeproject.com/kb/library/propertygridsorter.aspx?fid=1246754&df=90&mpp=25&sort=Position&spc=Relaxed&tid=2892654 Dieser ist gut!

      Inherits ComponentModel.TypeConverter

      Public Overloads Overrides Function GetProperties( _
          ByVal context As System.ComponentModel.ITypeDescriptorContext, _
          ByVal value As Object, _
          ByVal filter() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
         Return ComponentModel.TypeDescriptor.GetProperties(value, filter)
      End Function

      Public Overloads Overrides Function GetPropertiesSupported( _
          ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
         Return True
      End Function

   End Class
End Namespace
