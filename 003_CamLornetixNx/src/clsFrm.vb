Option Explicit On
Option Strict On

Imports MelneNorSettings

Public Class clsFrm

  ' Layout aus Registry laden
  Public Shared Sub LayoutLoad(ByRef frm As Form)
    With clsGlobal.StU
      frm.SuspendLayout()

      ' Windowstatus
      Dim myState As System.Windows.Forms.FormWindowState = FormWindowState.Normal
      ' Maximized is only the default for resizable forms that have a maximize box. A stored state
      ' always overrides it.
      If frm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable AndAlso frm.MaximizeBox = True Then
        myState = System.Windows.Forms.FormWindowState.Maximized
      End If

      myState = CType(.Item(frm.Name & ".WindowState", myState), System.Windows.Forms.FormWindowState)
      If myState = System.Windows.Forms.FormWindowState.Normal Then

        ' Bildschirm-Resolution kann sich ändern, darum Location/Size nur übernehmen wenn Data != Vorgabe
        Dim PosIst As System.Drawing.Point = CType(.Item(frm.Name & ".Location", New System.Drawing.Point(0, 0)), System.Drawing.Point)
        ' A stored location of 0,0 counts as unset, so a form saved exactly there keeps its
        ' current location.
        If PosIst.IsEmpty = False AndAlso frm.Location <> PosIst Then
          frm.Location = PosIst
        End If

        Dim SizeIst As System.Drawing.Size = CType(.Item(frm.Name & ".Size", New System.Drawing.Size(0, 0)), System.Drawing.Size)
        If SizeIst.IsEmpty = False AndAlso frm.Size <> SizeIst Then
          frm.Size = SizeIst
        End If
      End If

      ' The state is applied after location and size. A form restored to Normal then uses the
      ' bounds set just above.
      If frm.WindowState <> myState Then
        frm.WindowState = myState
      End If

      frm.ResumeLayout()
      frm.Update()
    End With
  End Sub

  ' Layout in Registry sichern
  Public Shared Sub LayoutSave(ByRef frm As Form)
    With clsGlobal.StU
      ' Windowstatus
      .Item(frm.Name & ".WindowState") = frm.WindowState

      ' Bildschirm-Resolution kann sich ändern, darum Location/Size nur speichern wenn "normal" = sichtbar
      If frm.WindowState = System.Windows.Forms.FormWindowState.Normal Then
        .Item(frm.Name & ".Location") = frm.Location
        .Item(frm.Name & ".Size") = frm.Size
      End If
    End With
  End Sub

  ' nur Size aus Registry laden
  Public Shared Sub LayoutLoadSize(ByRef frm As Form)
    With clsGlobal.StU
      frm.SuspendLayout()

      ' Bildschirm-Resolution kann sich ändern, darum Location/Size nur übernehmen wenn Data != Vorgabe
      Dim SizeIst As System.Drawing.Size = CType(.Item(frm.Name & ".Size", New System.Drawing.Size(0, 0)), System.Drawing.Size)
      If SizeIst.IsEmpty = False AndAlso frm.Size <> SizeIst Then
        frm.Size = SizeIst
      End If

      frm.ResumeLayout()
      frm.Update()
    End With
  End Sub

  ' nur Size in Registry sichern
  Public Shared Sub LayoutSaveSize(ByRef frm As Form)
    clsGlobal.StU.Item(frm.Name & ".Size") = frm.Size
  End Sub

  ' Cursor Position an die Maus übergeben
  Public Shared Sub CursorPosition(ByRef frm As Form)
    Dim mySc As Screen = Screen.FromPoint(System.Windows.Forms.Cursor.Position)
    Dim myPt As New System.Drawing.Point(CType(System.Windows.Forms.Cursor.Position, System.Drawing.Size))

    ' Cursor etwas links oben zu Formular
    myPt.X = CInt(myPt.X - frm.Size.Width / 5)
    myPt.Y = CInt(myPt.Y - frm.Size.Height / 5)

    ' Pushes the form back so its right and bottom edges stay inside the working area. With the
    ' cursor at 1900,1000 on a 1920x1040 area, the form moves to 1420,740.
    If myPt.X + frm.Size.Width > mySc.WorkingArea.X + mySc.WorkingArea.Width Then _
      myPt.X = mySc.WorkingArea.X + mySc.WorkingArea.Width - frm.Size.Width
    If myPt.Y + frm.Size.Height > mySc.WorkingArea.Y + mySc.WorkingArea.Height Then _
      myPt.Y = mySc.WorkingArea.Y + mySc.WorkingArea.Height - frm.Size.Height

    If myPt.X <> frm.Location.X Or myPt.Y <> frm.Location.Y Then
      ' Negative values are only clamped to 0 when the form is actually moved.
      If myPt.X < 0 Then myPt.X = 0
      If myPt.Y < 0 Then myPt.Y = 0
      frm.Location = myPt
    End If
  End Sub

End Class
