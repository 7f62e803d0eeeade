' Converts bitmaps to and from byte arrays through ImageConverter and stacks images on one canvas.
' MergeImages folds a list pairwise through Merge2Images and disposes only the intermediate
' bitmaps it creates itself.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Bitmap
Imports System.Drawing.Image

Public Class MyImage


    ' *****************************************
    ' *
    ' * BitmapToByteArray
    ' *
    ' ****************************************

    Public Shared Function BitmapToByteArray(ByRef bmp As Bitmap) As Byte()
        Dim converter As New ImageConverter
        Return CType(converter.ConvertTo(bmp, GetType(Byte())), Byte())
    End Function

    ' *****************************************
    ' *
    ' * BitmapFromByteArray
    ' *
    ' ****************************************

    Public Shared Function BitmapFromByteArray(ByRef ary() As Byte) As Bitmap
        Dim converter As New ImageConverter
        ' The cast throws if the bytes decode to an image that is not a Bitmap.
        Return CType(converter.ConvertFrom(ary), Bitmap)
    End Function

    ''' <summary>
    ''' Merge images together
    ''' </summary>
    ''' <param name="lstImage">List of images to merge</param>
    ''' <returns>Merged Images</returns>
    Public Shared Function MergeImages(ByVal lstImage As List(Of Image)) As Image
        ' An empty list returns Nothing, and a single-image list returns that same instance rather
        ' than a copy.
        Dim Result As Image = Nothing
        For Ndx As Integer = 0 To lstImage.Count - 1
            If Ndx = 0 Then
                Result = lstImage(Ndx)
            Else
                Dim Prev As Image = Result
                Result = Merge2Images(Result, lstImage(Ndx))
                ' At Ndx = 1 the previous result is the caller's first image, so it stays alive;
                ' later ones are our own merges. With A, B, C: A+B gives M1, then M1+C gives M2
                ' and M1 is disposed.
                If Ndx > 1 Then Prev.Dispose()
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Merge 2 images together
    ''' </summary>
    ''' <param name="image1">Image 1 (Bottom layer)</param>
    ''' <param name="image2">Image 2 (Top Layer)</param>
    ''' <returns>Merged Image</returns>
    Public Shared Function Merge2Images(ByVal image1 As Image, ByVal image2 As Image) As Image
        ' The canvas takes the larger value in each dimension, e.g. 16x32 and 24x20 give 24x32;
        ' both images are drawn at the origin, image2 on top.
        Dim img As Bitmap = New Bitmap(Math.Max(image1.Width, image2.Width), Math.Max(image1.Height, image2.Height))
        Using g As Graphics = Graphics.FromImage(img)
            g.Clear(Color.Transparent)
            g.DrawImage(image1, 0, 0)
            g.DrawImage(image2, 0, 0)
        End Using
        Return img
    End Function

End Class
