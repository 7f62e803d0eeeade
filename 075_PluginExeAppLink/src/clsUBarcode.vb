' Renders QR, Code 128 and Code 39 barcodes with Infragistics controls, either into a bitmap or
' straight to an image file. Init creates the three shared controls and passes them with
' clsGlobal.StA to a new clsAllUserSettings object, which is not kept. GetBitmap recreates any
' control that is still missing, so it also runs without Init. GetImageFormat maps the target
' file's extension to the GDI+ format used when saving.
Imports MelneNorSettings
Imports Infragistics
Imports Infragistics.Win.DataVisualization

Public Class clsUBarcode
  ''' <summary>
  ''' There is one control per barcode type, reused across calls; each call overwrites its Data.
  ''' </summary>
  Private Shared _QRCode As Win.DataVisualization.UltraQRCodeBarcode = Nothing
  Private Shared _Code128 As Win.DataVisualization.UltraCode128Barcode = Nothing
  Private Shared _Code39 As Win.DataVisualization.UltraCode39Barcode = Nothing
  Public Shared Sub Init()
    _QRCode = New Win.DataVisualization.UltraQRCodeBarcode
    _Code128 = New Win.DataVisualization.UltraCode128Barcode
    _Code39 = New Win.DataVisualization.UltraCode39Barcode
    Dim app As New clsAllUserSettings(clsGlobal.StA, _QRCode, _Code128, _Code39)
  End Sub ' Init
  ''' <summary>
  ''' sCode picks the type case-insensitively: "qr", "128" or "39". Any other value throws after the
  ''' bitmap has been created. An sFile that starts with a dot asks for drawing into the returned
  ''' bitmap. Any other sFile is saved as a file of iWidth by iHeight.
  ''' </summary>
  Public Shared Function GetBitmap(ByVal sCode As String,
                                   ByVal sFile As String,
                                   ByVal sData As String,
                                   ByVal iWidth As Integer,
                                   ByVal iHeight As Integer) As Bitmap
    Dim ImageFormat As Imaging.ImageFormat
    ImageFormat = GetImageFormat(sFile)
    Dim size As New Drawing.Size(iWidth, iHeight)
    Dim BM As Bitmap = New Bitmap(size.Width, size.Height)
    ' http://help.infragistics.com/doc/WinForms/2011.2/webframe.html#UltraQRCodeBarcodebyInfragistic.htm

    If sCode.ToLower = "qr" Then
      If IsNothing(_QRCode) Then _QRCode = New Win.DataVisualization.UltraQRCodeBarcode
      With _QRCode
        .Data = sData
        ' DrawToBitmap paints at the control's own Size rather than the requested size. In the
        ' SaveTo branch the returned bitmap is left as created.
        If sFile.StartsWith(".") Then
          ' QRCode an die geerbte Draw to Bitmap übergeben
          .DrawToBitmap(BM, New Drawing.Rectangle(0, 0, .Size.Width, .Size.Height))
        Else
          .SaveTo(sFile, ImageFormat, size)
        End If
      End With
      Return BM
    ElseIf sCode.ToLower = "128" Then
      If IsNothing(_Code128) Then _Code128 = New Win.DataVisualization.UltraCode128Barcode
      With _Code128
        .Data = sData
        If sFile.StartsWith(".") Then
          ' Barcode an die geerbte Draw to Bitmap übergeben
          .DrawToBitmap(BM, New Drawing.Rectangle(0, 0, .Size.Width, .Size.Height))
        Else
          .SaveTo(sFile, ImageFormat, size)
        End If
      End With
      Return BM
    ElseIf sCode.ToLower = "39" Then
      If IsNothing(_Code39) Then _Code39 = New Win.DataVisualization.UltraCode39Barcode
      With _Code39
        .Data = sData
        If sFile.StartsWith(".") Then
          ' Barcode an die geerbte Draw to Bitmap übergeben
          .DrawToBitmap(BM, New Drawing.Rectangle(0, 0, .Size.Width, .Size.Height))
        Else
          .SaveTo(sFile, ImageFormat, size)
        End If
      End With
      Return BM
    End If
    Throw New Exception("Unsupported barcode type: " & sCode)
  End Function ' GetBitmap
  Private Shared Function GetImageFormat(ByVal fullFile As String) As Imaging.ImageFormat
    ' GetExtension of a bare ".png" also yields ".png", so the dot-only form still maps to a
    ' format. Unknown or missing extensions fall back to JPEG.
    Dim ext As String = System.IO.Path.GetExtension(fullFile).ToLower
    Select Case ext
      Case ".bmp" : Return Imaging.ImageFormat.Bmp
      Case ".emf" : Return Imaging.ImageFormat.Emf
      Case ".exif" : Return Imaging.ImageFormat.Exif
      Case ".gif" : Return Imaging.ImageFormat.Gif
      Case ".ico" : Return Imaging.ImageFormat.Icon
      Case ".jpg", ".jpeg" : Return Imaging.ImageFormat.Jpeg
      Case ".png" : Return Imaging.ImageFormat.Png
      Case ".tif", ".tiff" : Return Imaging.ImageFormat.Tiff
      Case ".wmf" : Return Imaging.ImageFormat.Wmf
      Case Else : Return Imaging.ImageFormat.Jpeg
    End Select
  End Function ' GetImageFormat
End Class ' clsUBarcode
