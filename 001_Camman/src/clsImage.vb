Public Class clsImage
  ''' <summary>
  ''' convert bitmap to byte[]
  ''' </summary>
  Public Shared Function BitmapToByteArray(ByRef bmp As System.Drawing.Bitmap) As Byte()
    Dim converter As New System.Drawing.ImageConverter
    ' ImageConverter writes the image in its own encoded form, and BitmapFromByteArray reverses
    ' it.
    Return CType(converter.ConvertTo(bmp, GetType(Byte())), Byte())
  End Function
  ''' <summary>
  ''' convert byte[] to bitmap
  ''' </summary>
  Public Shared Function BitmapFromByteArray(ByRef ary As Byte()) As Bitmap
    Dim converter As New System.Drawing.ImageConverter
    ' The bytes must hold an image that GDI+ can decode.
    Return CType(converter.ConvertFrom(ary), Bitmap)
  End Function
End Class
