''' <summary>
''' Shows the screenshot in PictureBox1; the user drags the region to keep. After OK, Image holds
''' that region (the whole screenshot when none was dragged); after Abbrechen, Nothing.
''' </summary>
Public Class Form2

  Private _Start As Point
  Private _Region As Rectangle = Rectangle.Empty
  Private _Image As Image = Nothing

  Public ReadOnly Property Image As Image
    Get
      Return _Image
    End Get
  End Property

  ''' <summary>
  ''' The region in picture coordinates, limited to the picture.
  ''' </summary>
  Public Property Region As Rectangle
    Get
      Return _Region
    End Get
    Set(value As Rectangle)
      _Region = Rectangle.Intersect(value, New Rectangle(Point.Empty, PictureBox1.Image.Size))
      PictureBox1.Invalidate()
    End Set
  End Property

  Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDown
    If e.Button = MouseButtons.Left Then _Start = e.Location
  End Sub

  Private Sub PictureBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseMove
    If e.Button = MouseButtons.Left AndAlso PictureBox1.Image IsNot Nothing Then
      Region = New Rectangle(Math.Min(_Start.X, e.X), Math.Min(_Start.Y, e.Y), Math.Abs(e.X - _Start.X), Math.Abs(e.Y - _Start.Y))
    End If
  End Sub

  Private Sub PictureBox1_Paint(sender As Object, e As PaintEventArgs) Handles PictureBox1.Paint
    If _Region.Width > 0 AndAlso _Region.Height > 0 Then
      Using pen As New Pen(Color.Red, 2)
        e.Graphics.DrawRectangle(pen, _Region)
      End Using
    End If
  End Sub

  Private Sub Form2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    If DialogResult <> DialogResult.OK OrElse PictureBox1.Image Is Nothing Then Exit Sub
    If _Region.Width > 0 AndAlso _Region.Height > 0 Then
      _Image = CType(PictureBox1.Image, Bitmap).Clone(_Region, PictureBox1.Image.PixelFormat)
    Else
      _Image = CType(PictureBox1.Image.Clone(), Image)
    End If
  End Sub

End Class
