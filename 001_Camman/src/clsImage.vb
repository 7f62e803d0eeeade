Public Class clsImage
  ''' <summary>
  ''' convert bitmap to byte[]
  ''' </summary>
  Public Shared Function BitmapToByteArray(ByRef bmp As System.Drawing.Bitmap) As Byte()
    Dim converter As New System.Drawing.ImageConverter
    Dim ary As Byte()
    ' ImageConverter writes the image in its own encoded form, and BitmapFromByteArray reverses
    ' it.
    ary = CType(converter.ConvertTo(bmp, GetType(Byte())), Byte())
    Return ary
  End Function
  ''' <summary>
  ''' convert byte[] to bitmap
  ''' </summary>
  Public Shared Function BitmapFromByteArray(ByRef ary As Byte()) As Bitmap
    Dim converter As New System.Drawing.ImageConverter
    Dim bmp As System.Drawing.Bitmap
    ' The bytes must hold an image that GDI+ can decode.
    bmp = CType(converter.ConvertFrom(ary), Bitmap)
    Return bmp
  End Function
End Class
