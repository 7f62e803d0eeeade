' Saves and restores a form's window state, location and size through clsGlobal.StU, under keys
' made of the form name plus a suffix such as .WindowState. It also places forms near the mouse
' cursor. LayoutLoad and LayoutSave work as a pair, as do LayoutLoadSize and LayoutSaveSize, which
' handle only the size; the save methods write only while clsGlobal.LayoutSave is True. IsOnScreen
' guards restored locations, and two helpers walk the control tree to name the focused control or
' its enclosing UserControl.
Imports System.Runtime.InteropServices

Public Class clsFrm

    ''' <summary>
    ''' Dialog Load Verhalten
    ''' </summary>
    ''' <param name="frm">The frm.</param>
    Public Shared Sub LayoutLoad(ByRef frm As Form)
        With clsGlobal.StU
            frm.SuspendLayout()
            Dim myStartPosition = FormWindowState.Normal
            ' The default is maximized only for resizable forms that have a maximize box; a stored
            ' state then overrides this default.
            If frm.FormBorderStyle = FormBorderStyle.Sizable AndAlso frm.MaximizeBox Then myStartPosition = FormWindowState.Maximized
            myStartPosition = .Item(frm.Name & ".WindowState", myStartPosition)
            Dim msgPoint As Point
            ' A 10x10 rectangle at the saved corner is tested, so the form is moved only if its
            ' top-left area lies on some screen's working area.
            Dim msgSize As New Size(10, 10)
            If myStartPosition = FormWindowState.Maximized Then
                msgPoint = .Item(frm.Name & ".Location", New Point(0, 0))
                ' Point (0,0) counts as empty, so a location saved at the origin is never applied.
                If Not msgPoint.IsEmpty AndAlso frm.Location <> msgPoint Then
                    If IsOnScreen(New Rectangle(msgPoint, msgSize)) Then frm.Location = msgPoint
                End If
            ElseIf myStartPosition = FormWindowState.Normal Then
                msgPoint = .Item(frm.Name & ".Location", New Point(0, 0))
                If Not msgPoint.IsEmpty AndAlso frm.Location <> msgPoint Then
                    If IsOnScreen(New Rectangle(msgPoint, msgSize)) Then frm.Location = msgPoint
                End If
                ' Size is restored only for the normal state; a stored Minimized state restores
                ' neither location nor size.
                Dim msgSz As Size = .Item(frm.Name & ".Size", New Size(0, 0))
                If Not msgSz.IsEmpty AndAlso frm.Size <> msgSz Then frm.Size = msgSz
            End If
            ' The state is applied after location and size, while layout is still suspended.
            If frm.WindowState <> myStartPosition Then frm.WindowState = myStartPosition
            frm.ResumeLayout()
            frm.Update()
        End With
    End Sub

    ''' <summary>
    ''' Dialog Save Verhalten
    ''' </summary>
    ''' <param name="frm">The frm.</param>
    Public Shared Sub LayoutSave(ByRef frm As Form)
        If clsGlobal.LayoutSave Then
            With clsGlobal.StU
                .Item(frm.Name & ".WindowState", Nothing) = frm.WindowState
                If frm.WindowState = FormWindowState.Maximized Then
                    .Item(frm.Name & ".Location", Nothing) = frm.Location
                ElseIf frm.WindowState = FormWindowState.Normal Then
                    .Item(frm.Name & ".Location", Nothing) = frm.Location
                    .Item(frm.Name & ".Size", Nothing) = frm.Size
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Dialog Load Verhalten nur die Grösse
    ''' </summary>
    ''' <param name="frm">The frm.</param>
    Public Shared Sub LayoutLoadSize(ByRef frm As Form)
        With clsGlobal.StU
            frm.SuspendLayout()
            Dim myStartSize As Size = .Item(frm.Name & ".Size", New Size(0, 0))
            If Not myStartSize.IsEmpty AndAlso frm.Size <> myStartSize Then frm.Size = myStartSize
            frm.ResumeLayout()
            frm.Update()
        End With
    End Sub

    ''' <summary>
    ''' Dialog save Verhalten nur die Grösse
    ''' </summary>
    ''' <param name="frm">The frm.</param>
    Public Shared Sub LayoutSaveSize(ByRef frm As Form)
        If clsGlobal.LayoutSave Then
            With clsGlobal.StU
                .Item(frm.Name & ".Size", Nothing) = frm.Size
            End With
        End If
    End Sub

    ''' <summary>
    ''' Platziert das aktive Fromular an der Curser Position.
    ''' </summary>
    ''' <param name="frm">The frm.</param>
    Public Shared Sub CursorPosition(ByRef frm As Form)
        Dim scr = Screen.FromPoint(Cursor.Position)
        ' Worked example: a 500x300 form with the cursor at (1000,800) starts at (900,740), so the
        ' cursor sits a fifth of the way into the form.
        Dim pos As New Point(Cursor.Position)
        pos.X -= CInt(frm.Size.Width / 5)
        pos.Y -= CInt(frm.Size.Height / 5)
        ' The right and bottom edges are clamped first, then the left and top, so a form larger
        ' than the working area keeps its top-left corner visible.
        If (pos.X + frm.Size.Width) > (scr.WorkingArea.X + scr.WorkingArea.Width) Then pos.X = (scr.WorkingArea.X + scr.WorkingArea.Width) - frm.Size.Width
        If pos.X < scr.WorkingArea.X Then pos.X = scr.WorkingArea.X
        If (pos.Y + frm.Size.Height) > (scr.WorkingArea.Y + scr.WorkingArea.Height) Then pos.Y = (scr.WorkingArea.Y + scr.WorkingArea.Height) - frm.Size.Height
        If pos.Y < scr.WorkingArea.Y Then pos.Y = scr.WorkingArea.Y
        ' The form is moved only when the computed position differs from its current location.
        If pos.X <> frm.Location.X Or pos.Y <> frm.Location.Y Then
            If Not (scr.WorkingArea.Left <= pos.X And pos.X <= (scr.WorkingArea.Left + scr.WorkingArea.Width)) Then
                pos.X = scr.WorkingArea.Left
            End If
            If Not (scr.WorkingArea.Top <= pos.Y And pos.Y <= (scr.WorkingArea.Top + scr.WorkingArea.Height)) Then
                pos.Y = scr.WorkingArea.Top
            End If
            frm.Location = pos
        End If
    End Sub

    Public Shared Function IsOnScreen(ByVal windowRect As Rectangle) As Boolean
        ' Returns False when no screen's working area intersects the rectangle.
        Dim isOnAnyScreen = False
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.IntersectsWith(windowRect) Then
                isOnAnyScreen = True
                Exit For
            End If
        Next
        Return isOnAnyScreen
    End Function

    ''' <summary>
    ''' Findet Focused Control
    ''' </summary>
    ''' <param name="control">The control.</param>
    Public Shared Function FindFocusedControlName(ByVal control As Control) As String
        If control Is Nothing Then Return ""
        ' Forms and UserControls are ContainerControls, so this loop follows the ActiveControl
        ' chain down to the innermost focused control.
        Do While TypeOf control Is ContainerControl
            control = DirectCast(control, ContainerControl).ActiveControl
        Loop
        ' The chain can end in Nothing when a container has no active control.
        If control Is Nothing Then Return ""
        Return control.Name
    End Function

    ''' <summary>
    ''' Findet das aktive UserControl im Objekt-Baum
    ''' </summary>
    ''' <param name="control">The control.</param>
    Public Shared Function FindFocusedUserControlName(ByVal control As Control) As String
        If control Is Nothing Then Return ""
        If TypeOf control Is UserControl Then Return control.Name
        ' Walks up the parents and returns the nearest UserControl, counting the control itself;
        ' returns an empty string when none is found.
        Do While Not control.Parent Is Nothing
            control = control.Parent
            If TypeOf control Is UserControl Then Return control.Name
        Loop
        Return ""
    End Function

End Class
