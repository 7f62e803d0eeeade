' A dialog that restores and saves its window layout and the label width of GalsaRen1 through the
' settings object StU. Load reads the stored label width, defaulting to 40% of the control's
' width, and closing writes it back only while LayoutSave is True. Escape closes the form and so
' also triggers that save.
Imports MelneNorSettings

Public Class dlgPropertyGrid

  Public StU As MelneNorSettings.MelneNorSettings = Nothing
  ''' <summary>
  ''' When False, closing skips storing the label width, and the flag is also passed to
  ''' MyForm.LayoutSave.
  ''' </summary>
  Public LayoutSave As Boolean = True

  ''' ----------------------------------------------------------------------------
  ''' <summary>
  ''' Formular: closing event
  ''' </summary>
  ''' ----------------------------------------------------------------------------
  Private Sub dlgPropertyGrid_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    Try
      If Not StU Is Nothing Then
        MyForm.LayoutSave(Me, StU, LayoutSave)

        With StU
          If LayoutSave Then
            ' The key is built from the form's Name and must match the key read in the Load
            ' handler.
            .Item(Name & ".LabelWidth") = GalsaRen1.LabelWidth
          End If
        End With
      End If

    Catch ex As Exception
      ' The error is only shown and not rethrown, so the form still closes.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' ----------------------------------------------------------------------------
  ''' <summary>
  ''' Formular: KeyDown event
  ''' </summary>
  ''' ----------------------------------------------------------------------------
  Private Sub dlgPropertyGrid_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    Try
      If e.KeyValue = Windows.Forms.Keys.Escape Then
        Me.Close()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' ----------------------------------------------------------------------------
  ''' <summary>
  ''' Formular: load event
  ''' </summary>
  ''' ----------------------------------------------------------------------------
  Private Sub dlgPropertyGrid_Load(sender As Object, e As System.EventArgs) Handles Me.Load

    Try
      Me.Text = RmI.GetString(Name & "_Text", "PropertyGrid")

      If Not StU Is Nothing Then
        LayoutLoad(Me, StU)

        With StU
          ' Example: with a control 500 pixels wide and no stored value, the width is CInt(500 *
          ' 0.4) = 200.
          GalsaRen1.LabelWidth = .Item(Name & ".LabelWidth", CInt(GalsaRen1.Width * 0.4))
        End With
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

End Class
