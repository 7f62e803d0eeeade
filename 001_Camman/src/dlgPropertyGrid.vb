' Hosts GalsaRen1 in a dialog whose title, window layout and label column width persist between
' uses. Load applies the stored layout and width, and FormClosing writes them back. Escape closes
' the form, which also triggers that save.
Option Strict Off
Option Explicit On

Public Class dlgPropertyGrid
    Public Sub New()
        MyBase.New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub dlgPropertyGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The window layout is passed to clsFrm.LayoutSave every time, but the label width is
            ' saved only when clsGlobal.LayoutSave is set.
            Call clsFrm.LayoutSave(Me)
            With StU
                If clsGlobal.LayoutSave Then .Item(Me.Name & ".LabelWidth", Nothing) = GalsaRen1.LabelWidth
            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgPropertyGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyValue = Keys.Escape Then
                Me.Close()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgPropertyGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = Rm.GetString(Me.Name & "_Text", "PropertyGrid")
            Call clsFrm.LayoutLoad(Me)
            With StU
                ' The width is stored under the form name plus ".LabelWidth"; with no stored value
                ' it defaults to 40% of GalsaRen1's width, so 500 px gives 200.
                GalsaRen1.LabelWidth = .Item(Me.Name & ".LabelWidth", CInt(GalsaRen1.Width * 0.4))
            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
