' Draws a text label over the progress bar after each native paint. The label is the Text property
' or, when Text is empty, the completed percentage.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar

Partial Public Class LorvotroCtlProgressBar
    Inherits ProgressBar


    Private _Text As String = ""
    Private Const WmPaint As Integer = &HF

    Public Overrides Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property


    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base paints the bar first, so the label drawn afterwards stays on top of it.
        MyBase.WndProc(m)
        If m.Msg = WmPaint Then
            PaintText()
        End If
    End Sub

    Private Sub PaintText()
        Dim str = Text
        If str = "" Then
            Dim percent As Integer = 0

            ' A zero range gives 0%. For example, Minimum 0, Maximum 200 and Value 50 give
            ' 100*50/200 = 25%.
            If (Maximum - Minimum) <> 0 Then
                percent = CInt(100 * (Value - Minimum) / (Maximum - Minimum))
            End If
            str = percent.ToString() + "%"
        End If

        Using g As Graphics = CreateGraphics()

            Dim textSize As SizeF = g.MeasureString(str, Font)
            Using b As Brush = New SolidBrush(ForeColor)

                g.DrawString(str, Font, Brushes.Black, 5.0F, CSng((Height / 2) - (textSize.Height / 2)))
            End Using
        End Using
    End Sub
End Class
