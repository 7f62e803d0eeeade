' Restores and stores form window state, location and size in the user settings store
' clsGlobal.StU, and places forms near the mouse cursor. The keys are the form Name plus
' ".WindowState", ".Location" or ".Size", so LayoutLoad and LayoutLoadSize read only what
' LayoutSave and LayoutSaveSize wrote under the same form Name. Saving is skipped while
' clsGlobal.LayoutSave is False. IsOnScreen keeps restored locations away from screens that are no
' longer present, and the two Find helpers walk the control tree to report a control's name.
Imports MelneNorSettings


Public Class clsFrm

#Region "Public Methods: LayoutLoad, LayoutSave,..."
  
  Public Shared Sub LayoutLoad(ByRef frm As Form)
    With clsGlobal.StU  ' Benutzereinstellungen
      frm.SuspendLayout()
      Dim ws As FormWindowState = FormWindowState.Normal
      ' The default state is Maximized only for a sizable form with a maximize box, otherwise
      ' Normal. It is used when nothing is stored, and it also replaces a stored Minimized state,
      ' so a form never reopens minimized.
      If frm.FormBorderStyle = FormBorderStyle.Sizable AndAlso frm.MaximizeBox Then ws = FormWindowState.Maximized
      Dim wsDefault As FormWindowState = ws
      ws = CType(.Item(frm.Name & ".WindowState", ws), FormWindowState)
      If ws = FormWindowState.Minimized Then ws = wsDefault
      Dim minSize As New Size(10, 10)
      If ws = FormWindowState.Maximized Then
        ' A maximized form gets back only its location, which puts it on the screen it was last
        ' on. A stored (0,0), also the default for a missing key, counts as nothing stored.
        Dim p = CType(.Item(frm.Name & ".Location", New Point(0, 0)), Point)
        If Not p.IsEmpty AndAlso frm.Location <> p Then
          If IsOnScreen(New Rectangle(p, minSize)) Then frm.Location = p
        End If
      ElseIf ws = FormWindowState.Normal Then
        Dim p = CType(.Item(frm.Name & ".Location", New Point(0, 0)), Point)
        If Not p.IsEmpty AndAlso frm.Location <> p Then
          If IsOnScreen(New Rectangle(p, minSize)) Then frm.Location = p
        End If
        ' The stored size is applied without an on-screen check. Only the 10×10 rectangle at the
        ' restored top-left corner must meet some screen's working area.
        Dim s = CType(.Item(frm.Name & ".Size", New Size(0, 0)), Size)
        If Not s.IsEmpty AndAlso frm.Size <> s Then
          frm.Size = s
        End If
      End If
      If frm.WindowState <> ws Then frm.WindowState = ws
      frm.ResumeLayout()
      frm.Update()
    End With
  End Sub

  ''' <summary>
  ''' Does nothing while clsGlobal.LayoutSave is False. A minimized form stores nothing, so its
  ''' last state, location and size are kept.
  ''' </summary>
  Public Shared Sub LayoutSave(ByRef frm As Form)
    If Not clsGlobal.LayoutSave Then Exit Sub
    With clsGlobal.StU  ' Benutzereinstellungen
      If frm.WindowState <> FormWindowState.Minimized Then .Item(frm.Name & ".WindowState") = frm.WindowState
      If frm.WindowState = FormWindowState.Maximized Then
        ' Only the location is stored while maximized, so the last Normal size stays in the store
        ' for the next restore.
        .Item(frm.Name & ".Location") = frm.Location
      ElseIf frm.WindowState = FormWindowState.Normal Then
        .Item(frm.Name & ".Location") = frm.Location
        .Item(frm.Name & ".Size") = frm.Size
      End If
    End With  ' StU
  End Sub

  Public Shared Sub LayoutLoadSize(ByRef frm As Form)
    With clsGlobal.StU  ' Benutzereinstellungen
      frm.SuspendLayout()
      ' A stored empty size (0,0), which is also the default when the key is missing, leaves the
      ' form's current size unchanged.
      Dim s = CType(.Item(frm.Name & ".Size", New Size(0, 0)), Size)
      If Not s.IsEmpty AndAlso frm.Size <> s Then
        frm.Size = s
      End If
      frm.ResumeLayout()
      frm.Update()
    End With
  End Sub

  Public Shared Sub LayoutSaveSize(ByRef frm As Form)
    If Not clsGlobal.LayoutSave Then Exit Sub
    With clsGlobal.StU  ' Benutzereinstellungen
      .Item(frm.Name & ".Size") = frm.Size
    End With  ' StU
  End Sub

#End Region 'Public Methods: LayoutLoad, LayoutSave,...

#Region "Public Methods: CursorPosiion, IsOnScreen"

  Public Shared Sub CursorPosition(ByRef frm As Form)
    Dim scr As Screen = Screen.FromPoint(Cursor.Position)
    Dim p As New Point(Cursor.Position)
    ' The form is moved up and left by a fifth of its size, then clamped into the working area of
    ' the screen under the cursor. Example: cursor (1800,1000), form 500×250 and working area
    ' 0,0,1920,1040 give (1700,950), which is clamped to (1420,790).
    p.X = CInt(p.X - (frm.Size.Width / 5))
    p.Y = CInt(p.Y - (frm.Size.Height / 5))
    If p.X + frm.Size.Width > scr.WorkingArea.X + scr.WorkingArea.Width Then p.X = scr.WorkingArea.X + scr.WorkingArea.Width - frm.Size.Width
    ' The left and top clamps run after the right and bottom ones, so a form larger than the
    ' working area is aligned to the working area's left or top edge.
    If p.X < scr.WorkingArea.X Then p.X = scr.WorkingArea.X
    If p.Y + frm.Size.Height > scr.WorkingArea.Y + scr.WorkingArea.Height Then p.Y = scr.WorkingArea.Y + scr.WorkingArea.Height - frm.Size.Height
    If p.Y < scr.WorkingArea.Y Then p.Y = scr.WorkingArea.Y
    If p.X <> frm.Location.X Or p.Y <> frm.Location.Y Then
      If Not (scr.WorkingArea.Left <= p.X And p.X <= (scr.WorkingArea.Left + scr.WorkingArea.Width)) Then p.X = scr.WorkingArea.Left
      If Not (scr.WorkingArea.Top <= p.Y And p.Y <= (scr.WorkingArea.Top + scr.WorkingArea.Height)) Then p.Y = scr.WorkingArea.Top
      frm.Location = p
    End If
  End Sub

  Public Shared Function IsOnScreen(ByVal windowRect As Rectangle) As Boolean
    Dim onScreen As Boolean = False
    For Each s As Screen In Screen.AllScreens
      ' Any intersection with a screen's working area counts as on screen, even a single pixel.
      If s.WorkingArea.IntersectsWith(windowRect) Then
        onScreen = True
        Exit For
      End If
    Next
    Return onScreen
  End Function

#End Region  'Public Methods: CursorPosition, IsOnScreen

#Region "Public Methods: FindFocusedControlName, FindFocusedUserControlName"

  Public Shared Function FindFocusedControlName(ByVal control As Control) _
      As String

    If control Is Nothing Then Return ""

    ' If the current control is a ContainerControl then 
    ' we need to see if it has an active control.
    Dim container As ContainerControl
    ' Descends through nested containers via ActiveControl: Form → UserControl → TextBox yields
    ' the TextBox name. It stops at a control that is not a container, or at Nothing, which gives
    ' "".
    Do
      container = TryCast(control, ContainerControl)
      If container IsNot Nothing Then
        control = container.ActiveControl
      End If
    Loop While container IsNot Nothing

    ' Now control is the focused control.
    If control Is Nothing Then Return ""
    Return control.Name
  End Function

  Public Shared Function FindFocusedUserControlName(ByVal control As Control) _
      As String

    If control Is Nothing Then Return ""

    ' Now control is the focused control.
    If TypeOf control Is UserControl Then
      Return control.Name
    Else
      Do While (control.Parent IsNot Nothing)
        control = control.Parent
        If TypeOf control Is UserControl Then
          Return control.Name
        End If
      Loop
    End If
    Return ""
  End Function
#End Region 'Public Methods: Find...

End Class
