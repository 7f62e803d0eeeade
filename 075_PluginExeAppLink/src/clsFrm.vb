Imports MelneNorSettings

''' <summary>
''' Stores and restores form layout under keys built from the form's Name, so two forms with the
''' same Name share one stored layout.
''' </summary>
Public Class clsFrm

#Region "Form stored and restored"
  'Restore Location and Size of EACH form / 'register in access

  Public Shared Sub LayoutLoad(ByRef frm As System.Windows.Forms.Form)
    'restore Position and Size from Database
    Dim uSet As MelneNorSettings.MelneNorSettings = clsGlobal.StU
    ' Layout is suspended so location, size and state are applied together and drawn once.
    frm.SuspendLayout()

    'get default windowstate
    Dim winState As FormWindowState = FormWindowState.Normal
    'this will set also dialog to maximized, but since this will not work (not sizable), will remain dialog
    If frm.FormBorderStyle = FormBorderStyle.Sizable AndAlso frm.MaximizeBox Then winState = FormWindowState.Maximized

    'get setting
    winState = CType(uSet(frm.Name & ".WindowState", winState), FormWindowState)

    'define size for windows
    Dim sMin As New Size(10, 10)
    'define position and size
    Dim pos As Point
    Dim siz As Size

    ' Location is applied before the window state at the end, so a maximized form maximizes on the
    ' monitor of its restored location. A stored Minimized state skips location and size, but the
    ' state itself is still applied.
    Select Case winState
      Case FormWindowState.Minimized
      'don't restore this
      Case FormWindowState.Maximized
        'Maximized: set only Location as it seems impossible to restore size again
        pos = CType(uSet(frm.Name & ".Location", New Point(0, 0)), Point) 'default center screen
        ' Point (0,0) counts as empty, so a form saved exactly at the top-left of the primary
        ' screen is not moved.
        If Not pos.IsEmpty Then
          ' Only a 10 by 10 square at the saved point has to overlap a working area. A position on
          ' a monitor that is no longer attached keeps the form's current location.
          If frm.Location <> pos Then
            'without setting size: if on same monitor: use this, else set windowstate normal and use bounds of screen, this should be ok
            If IsOnScreen(New Rectangle(pos, sMin)) Then frm.Location = pos
          End If
        End If
      Case FormWindowState.Normal
        'set Location
        pos = CType(uSet(frm.Name & ".Location", New Point(0, 0)), Point) 'default center screen
        If Not pos.IsEmpty Then
          If frm.Location <> pos Then
            'without setting size: if on same monitor: use this, else set windowstate normal and use bounds of screen, this should be ok
            If IsOnScreen(New Rectangle(pos, sMin)) Then frm.Location = pos
          End If
        End If
        'set size
        siz = CType(uSet(frm.Name & ".Size", New Size(0, 0)), Size)
        ' Size is empty only when width and height are both 0, which is the default when nothing
        ' is stored.
        If Not siz.IsEmpty Then
          If Not frm.Size = siz Then
            frm.Size = siz
          End If
        End If
    End Select
    'set windowstate if changed
    If frm.WindowState <> winState Then frm.WindowState = winState

    frm.ResumeLayout()
    frm.Update()
    uSet = Nothing
  End Sub

  ''' <summary>
  ''' Saves only when clsGlobal.LayoutSave is set. A minimized form keeps its earlier location and
  ''' size in the settings, while the state itself is stored as Minimized.
  ''' </summary>
  Public Shared Sub LayoutSave(ByRef frm As System.Windows.Forms.Form)
    'save Position and size into DB
    If clsGlobal.LayoutSave Then
      Dim uSet As MelneNorSettings.MelneNorSettings = clsGlobal.StU
      'windowstate always save
      uSet(frm.Name & ".WindowState", Nothing) = frm.WindowState

      Select Case frm.WindowState
        Case FormWindowState.Minimized
          'do not save this
        Case FormWindowState.Maximized
          'Maximized: save only Location
          uSet(frm.Name & ".Location", Nothing) = frm.Location
        Case FormWindowState.Normal
          'set Location and Size
          uSet(frm.Name & ".Location", Nothing) = frm.Location
          uSet(frm.Name & ".Size", Nothing) = frm.Size
      End Select

      uSet = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Uses the same ".Size" key as LayoutLoad, so both pairs of methods read and write one stored
  ''' size.
  ''' </summary>
  Public Shared Sub LayoutLoadSize(ByRef frm As System.Windows.Forms.Form)
    'restore Size from Database
    Dim uSet As MelneNorSettings.MelneNorSettings = clsGlobal.StU
    frm.SuspendLayout()

    Dim siz As Size = CType(uSet(frm.Name & ".Size", New Size(0, 0)), Size)

    'set size
    If Not siz.IsEmpty Then
      If frm.Size <> siz Then frm.Size = siz
    End If

    frm.ResumeLayout()
    frm.Update()
  End Sub

  ''' <summary>
  ''' Stores the current Size whatever the window state is, including the size of a maximized form.
  ''' </summary>
  Public Shared Sub LayoutSaveSize(ByRef frm As System.Windows.Forms.Form)
    'save size into DB

    If clsGlobal.LayoutSave Then
      'only Size is saved in Settings-File
      clsGlobal.StU(frm.Name & ".Size", Nothing) = frm.Size
    End If
  End Sub


#End Region

#Region "Form Position"

  ''' <summary>
  ''' Places the form so the cursor sits one fifth of its width and height inside it, then clamps it
  ''' into the working area of the cursor's monitor. Example: a form of 500 by 300 with the cursor
  ''' at (1000, 600) gives (900, 540) before clamping.
  ''' </summary>
  Public Shared Sub CursorPosition(ByRef frm As System.Windows.Forms.Form)
    'set Position of given form to Point of cursor

    'find screen
    Dim scr As Screen = Screen.FromPoint(Cursor.Position)
    Dim pt As Point = New Point(Cursor.Position)

    'define top-left of screen
    pt.X = pt.X - frm.Size.Width / 5
    pt.Y = pt.Y - frm.Size.Height / 5

    'check maximum xy
    If pt.X + frm.Size.Width > scr.WorkingArea.X + scr.WorkingArea.Width Then pt.X = scr.WorkingArea.X + scr.WorkingArea.Width - frm.Size.Width
    If pt.X < scr.WorkingArea.X Then pt.X = scr.WorkingArea.X
    If pt.Y + frm.Size.Height > scr.WorkingArea.Y + scr.WorkingArea.Height Then pt.Y = scr.WorkingArea.Y + scr.WorkingArea.Height - frm.Size.Height
    If pt.Y < scr.WorkingArea.Y Then pt.Y = scr.WorkingArea.Y

    ' Location is set only when it changes.
    If (pt.X <> frm.Location.X) Or (pt.Y <> frm.Location.Y) Then
      'at least one is changed
      'Sometimes on two monitors the value for form is invalid
      If scr.WorkingArea.Left <= pt.X And pt.X <= (scr.WorkingArea.Left + scr.WorkingArea.Width) Then
        'ok
      Else
        pt.X = scr.WorkingArea.Left
      End If
      If scr.WorkingArea.Top <= pt.Y And pt.Y <= (scr.WorkingArea.Top + scr.WorkingArea.Height) Then
        'ok
      Else
        pt.Y = scr.WorkingArea.Top
      End If
      frm.Location = pt
    End If

  End Sub

  ''' <summary>
  ''' True when any monitor's working area overlaps the rectangle. The taskbar area and edges that
  ''' only touch do not count.
  ''' </summary>
  Public Shared Function IsOnScreen(windowRect As Rectangle) As Boolean
    'Test if rect completely or partially on screen
    Dim onScreen As Boolean = False

    For Each scr As Screen In Screen.AllScreens
      ' The screen contains a part of the rectangle
      If scr.WorkingArea.IntersectsWith(windowRect) Then
        onScreen = True
        Exit For
      End If
    Next

    Return onScreen
  End Function

#End Region

#Region "find focused control of form"

  ''' <summary>
  ''' Follows ActiveControl down through nested containers to the innermost active control. Nothing
  ''' gives an empty string.
  ''' </summary>
  Public Shared Function FindFocusedControlName(ByVal control As Control) As String
    If control Is Nothing Then Return ""
    Dim container As ContainerControl = TryCast(control, ContainerControl)
    While container IsNot Nothing
      control = container.ActiveControl
      container = TryCast(control, ContainerControl)
    End While
    If control Is Nothing Then Return ""
    Return control.Name
  End Function

  ''' <summary>
  ''' Returns the name of the control itself if it is a UserControl, else of its nearest UserControl
  ''' parent, else an empty string.
  ''' </summary>
  Public Shared Function FindFocusedUserControlName(ByVal control As Control) As String
    If control Is Nothing Then Return ""
    Dim searchTrace As List(Of String) = New List(Of String)()
    If TypeOf control Is UserControl Then
      Return control.Name
    End If

    While control.Parent IsNot Nothing
      control = control.Parent

      If TypeOf control Is UserControl Then
        Return control.Name
      End If
    End While

    Return ""
  End Function

#End Region

End Class
