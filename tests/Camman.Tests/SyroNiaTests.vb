Imports System.Drawing.Imaging
Imports System.IO

''' <summary>SyroNia (009): a screen region saved at a maximum size and a JPEG quality.</summary>
Public Class SyroNiaTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it after the test, so each test has
    ''' a folder of its own.
    ''' </summary>
    Private ReadOnly _Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "SyroNiaTests_" & Guid.NewGuid.ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dir, True)
    End Sub

    ''' <summary>A noisy 400 x 200 region, so the JPEG quality shows in the file size.</summary>
    Private Shared Function NewRegion() As Bitmap
        ' 400 x 200 pixels keeps a 2:1 ratio that the scaled size has to preserve.
        Dim bmp As New Bitmap(400, 200)
        ' Seed 1 gives the same noise on every run; noise compresses badly, so the quality setting
        ' clearly changes the file size.
        Dim rnd As New Random(1)
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                bmp.SetPixel(x, y, Color.FromArgb(rnd.Next(256), rnd.Next(256), rnd.Next(256)))
            Next
        Next
        Return bmp
    End Function

    <Fact>
    Public Sub RegionIsSavedScaledToTheMaximumPixelsAtTheQuality()
        Dim strLow As String = Path.Combine(_Dir, "low.jpg"), strHigh As String = Path.Combine(_Dir, "high.jpg")
        Using bmp As Bitmap = NewRegion()
            ' The same region is saved with a maximum of 100 pixels at quality 10 and at quality
            ' 95.
            SyroNia.ImageHandler.Save(bmp, strLow, 100, 10)
            SyroNia.ImageHandler.Save(bmp, strHigh, 100, 95)
        End Using
        Using img As Image = Image.FromFile(strLow)
            Assert.Equal(ImageFormat.Jpeg.Guid, img.RawFormat.Guid)
            ' The longer side 400 is scaled down to 100, and the height follows at the same ratio:
            ' 200 × 100 / 400 = 50.
            Assert.Equal(New Size(100, 50), img.Size)
        End Using
        ' The lower quality gives the smaller file.
        Assert.True(New FileInfo(strLow).Length < New FileInfo(strHigh).Length)
    End Sub

    <Fact>
    Public Sub SmallerRegionKeepsItsSizeAndBmpKeepsItsFormat()
        Dim strBmp As String = Path.Combine(_Dir, "region.bmp")
        Using bmp As Bitmap = NewRegion()
            ' A maximum of 1000 is above both sides, so the region is not enlarged; the .bmp
            ' extension chooses the format.
            SyroNia.ImageHandler.Save(bmp, strBmp, 1000, 50)
        End Using
        Using img As Image = Image.FromFile(strBmp)
            Assert.Equal(ImageFormat.Bmp.Guid, img.RawFormat.Guid)
            Assert.Equal(New Size(400, 200), img.Size)
        End Using
    End Sub

End Class
