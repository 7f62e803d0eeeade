' A progress bar that, after each Windows paint message, draws a caption over the bar: the Text
' property when set, otherwise the percentage of Value between Minimum and Maximum.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Drawing


Public Class LorvotroCtlProgressBar
    Inherits Windows.Forms.ProgressBar

    Dim _Text As String

    Public Overrides Property Text As String
        Get
            ' Never Nothing, as the base control's Text: Mono creates the window with this text.
            Return If(_Text, "")
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property

    Const WmPaint As Integer = 15

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base control paints the bar first, so the caption drawn afterwards stays on top of
        ' it.
        MyBase.WndProc(m)
        If m.Msg = WmPaint Then PaintText()
    End Sub

    Private Sub PaintText()
        Dim txt As String = Text
        If txt = "" Then
            Dim percent As Integer = 0
            If (Maximum - Minimum) <> 0 Then
                ' Division is floating point and CInt rounds half to even: Minimum 0, Maximum 8,
                ' Value 1 gives 12.5, shown as "12%"; Maximum equal to Minimum skips this and
                ' shows "0%".
                percent = CInt(100 * (Value - Minimum) / (Maximum - Minimum))
            End If
            txt = percent.ToString & "%"
        End If

        Using e As Graphics = CreateGraphics()
            Dim szF As SizeF = e.MeasureString(txt, Font)

            Using b As Brush = New SolidBrush(ForeColor)
                e.DrawString(txt, Font, Brushes.Black, 5, Height / 2 - szF.Height / 2)
            End Using
        End Using
    End Sub

End Class
