Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Saves a picture: scaled down to a maximum number of pixels on its longer side and, as JPEG,
''' at a quality from 1 to 100. A file name with .bmp, .png, .gif or .tif keeps that format.
''' </summary>
Public Class ImageHandler

  ''' <summary>
  ''' maxPixel 0 keeps the size; quality 0 keeps the encoder's default quality.
  ''' </summary>
  Public Shared Sub Save(ByVal img As Image, ByVal fileName As String, ByVal maxPixel As Integer, ByVal quality As Integer)
    Dim bmp As Image = img
    Dim longSide As Integer = Math.Max(img.Width, img.Height)
    If maxPixel > 0 AndAlso longSide > maxPixel Then
      Dim scale As Double = maxPixel / longSide
      bmp = New Bitmap(img, Math.Max(1, CInt(img.Width * scale)), Math.Max(1, CInt(img.Height * scale)))
    End If
    Try
      Select Case Path.GetExtension(fileName).ToLower
        Case ".bmp" : bmp.Save(fileName, ImageFormat.Bmp)
        Case ".png" : bmp.Save(fileName, ImageFormat.Png)
        Case ".gif" : bmp.Save(fileName, ImageFormat.Gif)
        Case ".tif", ".tiff" : bmp.Save(fileName, ImageFormat.Tiff)
        Case Else
          Dim jpeg As ImageCodecInfo = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
          Using pars As New EncoderParameters(1)
            pars.Param(0) = New EncoderParameter(Encoder.Quality, CLng(If(quality > 0, quality, 75)))
            bmp.Save(fileName, jpeg, pars)
          End Using
      End Select
    Finally
      If bmp IsNot img Then bmp.Dispose()
    End Try
  End Sub

End Class
