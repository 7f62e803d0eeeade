' Shows one image file in a panel that the user can zoom, pan and zoom to a dragged selection.
' Setting Filename hands the path to a background worker, whose DoWork decodes it through GetBmp
' into a single bitmap; RunWorkerCompleted stores that bitmap and fits it to the panel. The view
' is a scale plus the panel position of the image's top-left corner (_Pnt2), and Panel1_Paint
' draws with exactly that transform. _Pnt1 and _Siz1 keep the origin and panel size of the last
' committed view, so each mouse, wheel and resize handler computes the next view from them and
' commits it after invalidating. An Infragistics toolbar manager built in UltraTbsMngInit offers
' zoom, rotate and customize tools, and Init must store the form name and directory before
' LoadLayout or SaveLayout build the layout file path from them.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports PluginIface.PluginCtlIface

Public Class PluginCtlImageView

    Private myHost As IPluginHost = Nothing
    Private myPlugin As IPlugin = Nothing
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent
    Private _Filename As String
    ''' <summary>
    ''' Newest path waiting to be decoded; an empty string means nothing is waiting. Filename writes
    ''' it on the UI thread and DoWork clears it on the worker thread.
    ''' </summary>
    Private _fileQueue As String = ""
    ''' <summary>
    ''' Path the worker is decoding in its current pass, empty between passes.
    ''' </summary>
    Private _fileQueueBgw As String = ""
    Private _Parameter As String
    Private _Id As String
    ''' <summary>
    ''' When True, a left double-click is raised as this control's own DoubleClick event instead of
    ''' resetting the view to 1:1.
    ''' </summary>
    Public ImageDoubleClick As Boolean = False

    ''' <summary>
    ''' Updated on each left mouse-down with the image size and the clicked point in image pixels,
    ''' so a host can read where in the image the user clicked.
    ''' </summary>
    Private _ImageSize As Size = Size.Empty
    Private _ImageMousePosition As Point = Point.Empty

    ''' <summary>
    ''' Bitmap being painted: the drawn wait cursor while loading, then the decoded file, or the
    ''' fallback from Simley.
    ''' </summary>
    Private _Img As System.Drawing.Image = Nothing
    ''' <summary>
    ''' _Pnt2 is where the image's top-left corner is drawn in panel pixels; _Pnt1 keeps the last
    ''' committed value, except during a middle-button pan, when it holds the offset from that
    ''' corner to the cursor.
    ''' </summary>
    Private _Pnt1 As New PointF(0.0, 0.0)
    Private _Pnt2 As New PointF(0.0, 0.0)
    ''' <summary>
    ''' _Siz1 is the panel size at the last view change, the base for the resize handlers; _Siz2 is
    ''' scratch, the panel size in the zoom methods and a size ratio in the resize handlers.
    ''' </summary>
    Private _Siz1 As New SizeF(0.0, 0.0)
    Private _Siz2 As New SizeF(0.0, 0.0)

    ''' <summary>
    ''' Left-drag selection in panel pixels measured from the image origin: X,Y is the start,
    ''' Width,Height the signed extent after the first move, negative when dragging left or up. All
    ''' four zero means no selection.
    ''' </summary>
    Private _Rect As New RectangleF(0.0, 0.0, 0.0, 0.0)
    ''' <summary>
    ''' One image pixel is drawn as _Scale panel pixels.
    ''' </summary>
    Private _Scale As Single = 1.0
    ''' <summary>
    ''' Button of the last mouse-down, needed because the DoubleClick event carries no button.
    ''' </summary>
    Private _MouseButton As System.Windows.Forms.MouseButtons = MouseButtons.None
    ''' <summary>
    ''' Set by a left double-click so the mouse-up that follows skips the zoom-to-selection step.
    ''' </summary>
    Private _DoubleClickLeft As Boolean = False
    ''' <summary>
    ''' Set by Init; both parts of the toolbar layout file path.
    ''' </summary>
    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""

    Public Property PluginHost As IPluginHost
        Get
            Return myHost
        End Get
        Set(value As IPluginHost)
            myHost = value
        End Set
    End Property

    Public Property Plugin As IPlugin
        Get
            Return myPlugin
        End Get
        Set(value As IPlugin)
            myPlugin = value
        End Set
    End Property

    Public Property Filename As String
        Get
            Return _Filename
        End Get
        Set(value As String)
            ' The path is stored first, so the getter returns it even while an earlier file is
            ' still being decoded.
            _Filename = value
            If IO.File.Exists(_Filename) Then
                ' While a load runs the path is only queued, overwriting any path queued before,
                ' so only the newest is loaded by DoWork's loop or by RunWorkerCompleted.
                If (BackgroundWorker1.IsBusy) Then
                    _fileQueue = _Filename
                    Return
                End If
                ' The cursor is drawn, not its handle taken as an icon handle: under Mono that handle is no icon.
                _Img = New Bitmap(32, 32)
                Using g As Graphics = Graphics.FromImage(_Img)
                    System.Windows.Forms.Cursors.WaitCursor.Draw(g, New Rectangle(0, 0, 32, 32))
                End Using
                ' The placeholder is shown centred at 1:1 until the worker finishes.
                ImageZoomNormal()
                _fileQueue = _Filename
                ' DoWork reads _fileQueue rather than this argument.
                BackgroundWorker1.RunWorkerAsync(_fileQueue)
            Else                    'WICHTIG
                ' A path that does not exist shows the fallback image at once, fitted to the
                ' panel, without using the worker.
                _Img = Simley()
                ImageZoomAll()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decodes a file into one Image on the worker thread. WMF files are read as a metafile; TIF
    ''' and every other format have all pages stacked top to bottom into one bitmap as wide as the
    ''' widest page. On any exception the 256x256 shell thumbnail of _Filename is returned, or the
    ''' fallback from Simley when no thumbnail comes back.
    ''' </summary>
    Private Function GetBmp(GraphicFile As String) As Image

        ' Replaced by the decoded file in the WMF branch and by the fallback in the catch block.
        Dim bmp As Image = New Bitmap(100, 100)

        Try
            If GraphicFile.EndsWith(".wmf", StringComparison.CurrentCultureIgnoreCase) Then
                Dim fs As New System.IO.FileStream(GraphicFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                bmp = System.Drawing.Image.FromStream(fs)
                fs.Close()
                ' The file is opened a second time as a Metafile only to read its header.
                Dim oMetaFile As New System.Drawing.Imaging.Metafile(GraphicFile)
                Dim oMetaFileHdr As System.Drawing.Imaging.MetafileHeader = oMetaFile.GetMetafileHeader
                ' A placeable WMF is redrawn into a raster bitmap of the same pixel size; any
                ' other WMF is returned as decoded.
                If oMetaFileHdr.IsWmfPlaceable Then
                    Dim bmpNew As New Bitmap(bmp.Width, bmp.Height)
                    Using g = Graphics.FromImage(bmpNew)
                        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        g.DrawImage(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height), New Rectangle(0, 0, bmp.Width, bmp.Height), GraphicsUnit.Pixel)
                    End Using
                    Return bmpNew
                Else
                    Return bmp
                End If
            ElseIf GraphicFile.EndsWith(".tif", StringComparison.CurrentCultureIgnoreCase) Then
                Dim theImage As Image = Nothing

                ' Own block for CA2202 error
                Dim tifStream As System.IO.Stream = System.IO.File.Open(GraphicFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                Try
                    ' The whole TIF is read into memory and the file closed in Finally, so the
                    ' file is not held open while frames are selected below.
                    Dim imgData As Byte() = New Byte(tifStream.Length - 1) {}
                    tifStream.Read(imgData, 0, imgData.Length)
                    theImage = Image.FromStream(New System.IO.MemoryStream(imgData))
                Finally
                    tifStream.Close()
                End Try

                ' First pass sums page heights and keeps the widest page. Example: pages of
                ' 800x600 and 1000x400 give a 1000x1000 output bitmap.
                Dim numberOfPages As Integer = (theImage.GetFrameCount(Imaging.FrameDimension.Page))
                Dim totalHeight As Integer = 0, maxWidth As Integer = 0
                For counter As Integer = 0 To numberOfPages - 1
                    theImage.SelectActiveFrame(Imaging.FrameDimension.Page, counter)
                    totalHeight += theImage.Height
                    maxWidth = Math.Max(maxWidth, theImage.Width)
                Next
                Dim outputImage As New Bitmap(maxWidth, totalHeight)

                Dim framePosition As Integer = 0
                For counter As Integer = 0 To numberOfPages - 1
                    theImage.SelectActiveFrame(Imaging.FrameDimension.Page, counter)
                    EmbedBitmap(theImage, outputImage, framePosition)
                    ' Each page starts one row below the previous page's bottom: pages 600 and 400
                    ' high are drawn at y=0 and y=601.
                    framePosition += (theImage.Height + 1)
                Next

                Return outputImage

            Else
                ' Every other format takes the same page-stacking steps as TIF; a single-page
                ' image is one frame copied once.
                Dim theImage As Image = Nothing

                ' Own block for CA2202 error
                ' The image reads its stream again when frames are selected and drawn: it gets a copy.
                Using fs = New System.IO.FileStream(GraphicFile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim ms As New System.IO.MemoryStream
                    fs.CopyTo(ms)
                    theImage = Image.FromStream(ms)
                    fs.Close()
                End Using

                Dim numberOfPages As Integer = (theImage.GetFrameCount(Imaging.FrameDimension.Page))
                Dim totalHeight As Integer = 0, maxWidth As Integer = 0
                For counter As Integer = 0 To numberOfPages - 1
                    theImage.SelectActiveFrame(Imaging.FrameDimension.Page, counter)
                    totalHeight += theImage.Height
                    maxWidth = Math.Max(maxWidth, theImage.Width)
                Next

                Dim outputImage As New Bitmap(maxWidth, totalHeight)

                Dim framePosition As Integer = 0
                For counter As Integer = 0 To numberOfPages - 1
                    theImage.SelectActiveFrame(Imaging.FrameDimension.Page, counter)
                    EmbedBitmap(theImage, outputImage, framePosition)
                    framePosition += (theImage.Height + 1)
                Next

                Return outputImage
            End If

        Catch ex As Exception
            Dim ThumbnailWidth, ThumbnailHeight As Integer
            ThumbnailWidth = 256
            ThumbnailHeight = 256
            Dim imgThumbnail As Bitmap = WindowsThumbnailProvider.GetThumbnail(_Filename, ThumbnailWidth, ThumbnailHeight, ThumbnailOptions.None)
            If imgThumbnail Is Nothing Then
                bmp = Simley()
            Else
                bmp = CType(imgThumbnail.Clone(), Image)
            End If
            Return bmp
        End Try

    End Function

    ''' <summary>
    ''' Draws the whole source at its own pixel size into the destination with its top-left corner
    ''' at (0, VerticalPosition); GDI+ clips whatever falls outside the destination.
    ''' </summary>
    Private Sub EmbedBitmap(ByVal SourceBitmap As Bitmap, ByRef DestinationBitmap As Bitmap, ByVal VerticalPosition As Integer)
        Dim srcRect As New Rectangle(New Point(0, 0), New Size(SourceBitmap.Width, SourceBitmap.Height))
        Dim dstRect As New Rectangle(New Point(0, VerticalPosition), _
        New Size(SourceBitmap.Width, SourceBitmap.Height))

        Using g As Graphics = Graphics.FromImage(DestinationBitmap)
            g.DrawImage(SourceBitmap, dstRect, srcRect, GraphicsUnit.Pixel)
        End Using

    End Sub

    Public Property Parameter As String
        Get
            Return _Parameter
        End Get
        Set(value As String)
            _Parameter = value
        End Set
    End Property

    Public Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property

    Public Property ImageSize As Size
        Get
            Return _ImageSize
        End Get
        Set(value As Size)
            _ImageSize = value
        End Set
    End Property

    Public Property ImageMousePosition As Point
        Get
            Return _ImageMousePosition
        End Get
        Set(value As Point)
            _ImageMousePosition = value
        End Set
    End Property

    ''' <summary>
    ''' Fits the whole image into the panel, centred and keeping its aspect ratio, by taking the
    ''' smaller of the two panel/image ratios. Example: a 2000x1000 image in an 800x600 panel gives
    ''' ratios 0.4 and 0.6, so scale 0.4, a drawn size of 800x400 and an origin of (0, 100).
    ''' </summary>
    Private Sub ImageZoomAll()
        Try
            ' Clearing _Rect removes any selection rectangle from the next paint.
            _Rect.X = 0
            _Rect.Y = 0
            _Rect.Width = 0
            _Rect.Height = 0

            Dim scaleWidth As Single = Panel1.Width / _Img.Width
            Dim scaleHeight As Single = Panel1.Height / _Img.Height
            If (scaleWidth < scaleHeight) Then
                _Scale = scaleWidth
            Else
                _Scale = scaleHeight
            End If

            _Siz2.Width = Panel1.Width
            _Siz2.Height = Panel1.Height
            _Pnt2.X = (_Siz2.Width - _Img.Width * _Scale) / 2
            _Pnt2.Y = (_Siz2.Height - _Img.Height * _Scale) / 2

            ' Invalidate only queues a repaint, so committing _Pnt1 and _Siz1 after it is still in
            ' time for that paint.
            Panel1.Invalidate()

            ' This view becomes the base for the next pan, wheel zoom or resize.
            _Pnt1.X = _Pnt2.X
            _Pnt1.Y = _Pnt2.Y
            _Siz1.Width = Panel1.Width
            _Siz1.Height = Panel1.Height

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the image at one image pixel per panel pixel, centred; an image larger than the panel
    ''' gets a negative origin. Example: a 1000x500 image in a 400x300 panel is drawn from (-300,
    ''' -100).
    ''' </summary>
    Private Sub ImageZoomNormal()

        Try
            _Rect.X = 0
            _Rect.Y = 0
            _Rect.Width = 0
            _Rect.Height = 0

            _Scale = 1.0

            _Siz2.Width = Panel1.Width
            _Siz2.Height = Panel1.Height
            _Pnt2.X = (_Siz2.Width - _Img.Width * _Scale) / 2
            _Pnt2.Y = (_Siz2.Height - _Img.Height * _Scale) / 2

            Panel1.Invalidate()

            _Pnt1.X = _Pnt2.X
            _Pnt1.Y = _Pnt2.Y
            _Siz1.Width = Panel1.Width
            _Siz1.Height = Panel1.Height

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub ImageResize()
        Try
            ' While the control is hidden nothing changes, including _Pnt1 and _Siz1.
            If Not Visible Then Return

            _Siz2.Width = Panel1.Width / _Siz1.Width
            _Siz2.Height = Panel1.Height / _Siz1.Height

            Dim sca0 As Single = _Scale
            ' The square root of the product of squares is the plain product, so the scale follows
            ' the ratio of panel areas: going from 400x300 to 800x600 multiplies it by 4.
            _Scale = _Scale * Math.Sqrt(Math.Pow(Panel1.Width, 2) * Math.Pow(Panel1.Height, 2)) / Math.Sqrt(Math.Pow(_Siz1.Width, 2) * Math.Pow(_Siz1.Height, 2))
            ' The origin is moved so the image point that sat at the old panel centre sits at the
            ' new panel centre: the new origin equals new centre minus that image point times the
            ' new scale.
            _Pnt2.X = _Pnt1.X - ((_Siz1.Width / 2 - _Pnt1.X) / sca0 - (Panel1.Width / 2 - _Pnt1.X) / _Scale) * _Scale
            _Pnt2.Y = _Pnt1.Y - ((_Siz1.Height / 2 - _Pnt1.Y) / sca0 - (Panel1.Height / 2 - _Pnt1.Y) / _Scale) * _Scale

            Panel1.Invalidate()

            _Pnt1.X = _Pnt2.X
            _Pnt1.Y = _Pnt2.Y
            _Siz1.Width = Panel1.Width
            _Siz1.Height = Panel1.Height

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Middle double-click fits the image; left double-click raises this control's DoubleClick when
    ''' ImageDoubleClick is set, otherwise resets to 1:1, and either way marks the mouse-up that
    ''' follows. Other buttons do nothing.
    ''' </summary>
    Private Sub Panel1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Panel1.DoubleClick

        Try
            If _MouseButton = MouseButtons.Middle Then
                ImageZoomAll()
            ElseIf _MouseButton = MouseButtons.Left Then
                _DoubleClickLeft = True
                If ImageDoubleClick Then
                    MyBase.OnDoubleClick(e)
                Else
                    ImageZoomNormal()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseDown
        Try
            ' Taking focus lets the control receive the wheel events handled in Panel1_MouseWheel.
            Me.Focus()

            _MouseButton = e.Button
            ' Middle button starts a pan: _Pnt1 becomes the offset from the image origin to the
            ' cursor, e.g. origin (50, 20) and click (200, 100) store (150, 80), which MouseMove
            ' keeps constant.
            If e.Button = MouseButtons.Middle Then
                Panel1.Cursor = Cursors.NoMove2D
                _Pnt1.X = e.X - _Pnt1.X
                _Pnt1.Y = e.Y - _Pnt1.Y

            ElseIf e.Button = MouseButtons.Left Then
                ' Left button starts a selection at the click measured from the image origin;
                ' Width and Height hold the raw click position until MouseMove or MouseUp set the
                ' signed extent.
                _Rect.X = e.X - _Pnt1.X
                _Rect.Y = e.Y - _Pnt1.Y
                _Rect.Width = e.X
                _Rect.Height = e.Y

                Try
                    _ImageSize.Width = _Img.Width
                    _ImageSize.Height = _Img.Height
                    ' Panel to image pixels: subtract the origin, divide by the scale. Example:
                    ' origin (100, 50), scale 0.5 and click (300, 150) give image pixel (400,
                    ' 200).
                    _ImageMousePosition.X = CInt((e.X - _Pnt2.X) / _Scale)
                    _ImageMousePosition.Y = CInt((e.Y - _Pnt2.Y) / _Scale)
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseMove

        Try
            ' The NoMove2D cursor set in MouseDown marks a pan in progress; the origin follows the
            ' cursor at the stored offset.
            If Panel1.Cursor = Cursors.NoMove2D Then
                _Pnt2.X = e.X - _Pnt1.X
                _Pnt2.Y = e.Y - _Pnt1.Y
                Panel1.Invalidate()

            ElseIf e.Button = MouseButtons.Left Then
                ' Signed extent is the current point, measured from the image origin, minus the
                ' start point.
                _Rect.Width = e.X - _Pnt1.X - _Rect.X
                _Rect.Height = e.Y - _Pnt1.Y - _Rect.Y
                ' A zero width or height skips the repaint.
                If (_Rect.Width = 0 Or _Rect.Height = 0) Then Exit Sub
                Panel1.Invalidate()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub Panel1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseUp

        Try
            ' End of a pan: the dragged origin becomes the committed one, replacing the grab
            ' offset.
            If Panel1.Cursor = Cursors.NoMove2D Then
                _Pnt1.X = _Pnt2.X
                _Pnt1.Y = _Pnt2.Y

            ElseIf e.Button = MouseButtons.Left Then
                If _DoubleClickLeft Then
                    _DoubleClickLeft = False
                    Return
                End If

                _Rect.Width = e.X - _Pnt1.X - _Rect.X
                _Rect.Height = e.Y - _Pnt1.Y - _Rect.Y
                ' A click without movement has zero extent and leaves here, so no zoom happens and
                ' _Rect keeps its values.
                If (_Rect.Width = 0 Or _Rect.Height = 0) Then Exit Sub
                If Not (_Rect.X = 0 And _Rect.Y = 0 And _Rect.Width = 0 And _Rect.Height = 0) Then
                    ' The selection is normalised to a top-left corner and positive sizes
                    ' whichever way the drag went: start X 300 with width -200 becomes X 100,
                    ' width 200.
                    Dim rect_0 As New RectangleF(0.0, 0.0, 0.0, 0.0)
                    If _Rect.Width >= 0 Then
                        rect_0.X = _Rect.X
                        rect_0.Width = _Rect.Width
                    Else
                        rect_0.X = _Rect.X + _Rect.Width
                        rect_0.Width = -1.0 * _Rect.Width
                    End If
                    If _Rect.Height >= 0 Then
                        rect_0.Y = _Rect.Y
                        rect_0.Height = _Rect.Height
                    Else
                        rect_0.Y = _Rect.Y + _Rect.Height
                        rect_0.Height = -1.0 * _Rect.Height
                    End If

                    Dim sca0 As Single = _Scale

                    ' The selection divided by the old scale is its size in image pixels, so these
                    ' ratios make it fill the panel; the smaller one keeps it whole. Example:
                    ' scale 1, a 200x100 selection in an 800x600 panel gives 4 and 6, so scale 4.
                    Dim scaleWidth As Single = Panel1.Width * _Scale / rect_0.Width
                    Dim scaleHeight As Single = Panel1.Height * _Scale / rect_0.Height
                    If (scaleWidth < scaleHeight) Then
                        _Scale = scaleWidth
                    Else
                        _Scale = scaleHeight
                    End If

                    ' Puts the selection's top-left corner at the panel's top-left: with the
                    ' example above and the selection starting at (100, 50), the origin becomes
                    ' (-400, -200).
                    _Pnt2.X = -1.0 * rect_0.X / sca0 * _Scale
                    _Pnt2.Y = -1.0 * rect_0.Y / sca0 * _Scale
                End If

                ' Cleared so Paint stops drawing the selection.
                _Rect.X = 0
                _Rect.Y = 0
                _Rect.Width = 0
                _Rect.Height = 0

                Panel1.Invalidate()

                _Pnt1.X = _Pnt2.X
                _Pnt1.Y = _Pnt2.Y

            ElseIf e.Button = MouseButtons.Right Then
                ' Right button opens the popup menu defined in UltraTbsMngInit.
                UltraToolbarsManager1.ShowPopup("MenuPopupImage")
            End If

            ' Any release restores the default cursor, which is also what ends a pan for
            ' MouseMove.
            Panel1.Cursor = Cursors.Default

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' If a load is still running when the window handle goes away, the worker is aborted and
    ''' disposed.
    ''' </summary>
    Private Sub PluginCtlImageView_HandleDestroyed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.HandleDestroyed
        Try
            If BackgroundWorker1.IsBusy Then
                BackgroundWorker1.Abort()
                BackgroundWorker1.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to the control's own MouseWheel, not the panel's.
    ''' </summary>
    Private Sub Panel1_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseWheel
        Try

            Dim sca0 As Single = _Scale
            ' Any positive delta zooms out by 5%, and anything else zooms in by 5%. Example:
            ' 1.0 becomes 0.95 or 1.05.
            If e.Delta > 0 Then
                _Scale -= _Scale / 100 * 5 'Estos *5 son el valor en % de zoom in y zoom out. Si quieres un incremento mas lento modifica este valor.
            Else
                _Scale += _Scale / 100 * 5
            End If

            ' Keeps the scale positive; a value at or below zero is reset to 0.05.
            If _Scale <= 0 Then
                _Scale = 0.05
            End If

            ' The origin moves so the image point under the cursor stays under it. Example: origin
            ' 0, cursor x 100 and scale 1 to 1.05 give 0 - (100 - 100/1.05) * 1.05 = -5, and (100
            ' + 5) / 1.05 is again 100.
            _Pnt2.X = _Pnt1.X - ((e.X - _Pnt1.X) / sca0 - (e.X - _Pnt1.X) / _Scale) * _Scale
            _Pnt2.Y = _Pnt1.Y - ((e.Y - _Pnt1.Y) / sca0 - (e.Y - _Pnt1.Y) / _Scale) * _Scale

            Panel1.Invalidate()
            _Pnt1.X = _Pnt2.X
            _Pnt1.Y = _Pnt2.Y

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Panel1.Paint
        Try
            Dim g As Graphics = e.Graphics

            ' No image clears the panel; an infinite or NaN scale, as from dividing by a zero
            ' panel or image size, skips drawing.
            If _Img Is Nothing Then
                g.Clear(Color.Transparent)
                Exit Sub
            ElseIf Single.IsInfinity(_Scale) Or Single.IsNaN(_Scale) Then
                Exit Sub
            End If

            g.SmoothingMode = Drawing2D.SmoothingMode.Default
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            ' Translating before scaling puts image pixel (0, 0) at _Pnt2 and makes each image
            ' pixel cover _Scale panel pixels.
            g.TranslateTransform(_Pnt2.X, _Pnt2.Y)
            g.ScaleTransform(_Scale, _Scale)
            g.DrawImage(_Img, 0, 0)

            ' The selection is drawn inside the same transform, so its panel-pixel values are
            ' divided by the scale to come out at their panel size; negative extents are flipped
            ' into a positive rectangle.
            If Not (_Rect.X = 0 And _Rect.Y = 0 And _Rect.Width = 0 And _Rect.Height = 0) Then
                Dim p1 As New Pen(Color.Red)
                p1.DashStyle = Drawing2D.DashStyle.Dash
                Dim rect_0 As New Rectangle(0, 0, 0, 0)
                If _Rect.Width >= 0 Then
                    rect_0.X = CInt(_Rect.X / _Scale)
                    rect_0.Width = CInt(_Rect.Width / _Scale)
                Else
                    rect_0.X = CInt(_Rect.X / _Scale + _Rect.Width / _Scale)
                    rect_0.Width = CInt(-1.0 * _Rect.Width / _Scale)
                End If
                If _Rect.Height >= 0 Then
                    rect_0.Y = CInt(_Rect.Y / _Scale)
                    rect_0.Height = CInt(_Rect.Height / _Scale)
                Else
                    rect_0.Y = CInt(_Rect.Y / _Scale + _Rect.Height / _Scale)
                    rect_0.Height = CInt(-1.0 * _Rect.Height / _Scale)
                End If
                g.DrawRectangle(p1, rect_0)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the image point at the old panel centre at the new centre, as ImageResize does.
    ''' </summary>
    Private Sub Panel1_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Panel1.Resize
        Try
            ' Before Load there is no image and _Siz1 is zero, which the ratios below would divide
            ' by.
            If _Img Is Nothing Then Exit Sub

            _Siz2.Width = Panel1.Width / _Siz1.Width
            _Siz2.Height = Panel1.Height / _Siz1.Height

            Dim sca0 As Single = _Scale
            ' Here the scale follows the square root of the area ratio: going from 400x300 to
            ' 800x600 doubles it.
            _Scale = _Scale * Math.Sqrt(Panel1.Width * Panel1.Height) / Math.Sqrt(_Siz1.Width * _Siz1.Height)
            _Pnt2.X = _Pnt1.X - ((_Siz1.Width / 2 - _Pnt1.X) / sca0 - (Panel1.Width / 2 - _Pnt1.X) / _Scale) * _Scale
            _Pnt2.Y = _Pnt1.Y - ((_Siz1.Height / 2 - _Pnt1.Y) / sca0 - (Panel1.Height / 2 - _Pnt1.Y) / _Scale) * _Scale

            Panel1.Invalidate()

            _Pnt1.X = _Pnt2.X
            _Pnt1.Y = _Pnt2.Y
            _Siz1.Width = Panel1.Width
            _Siz1.Height = Panel1.Height

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub PluginCtlImageView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If Controls.Count = 1 Then Return 'Stop at DesignMode

            ' Builds the shared clsGlobal settings from the all-users settings file and applies
            ' their defaults.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.SettingsDefault(clsGlobal.StA)

            ' A blank image and the starting panel size give the resize and zoom code values to
            ' work from until a file is set.
            _Img = New Bitmap(16, 16)
            Me.SuspendLayout()
            _Siz1.Width = Panel1.Width
            _Siz1.Height = Panel1.Height
            Me.ResumeLayout()
            Panel1.Invalidate()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fallback image: PluginCtlImageView.bmp, else PluginCtlImageView.jpg, from the Resources
    ''' folder beside the application, else a blank 100x100 bitmap.
    ''' </summary>
    Private Function Simley() As Bitmap
        Dim bmp As Bitmap
        Dim file As String = ""

        file = IO.Path.Combine(My.Application.Info.DirectoryPath, "Resources\PluginCtlImageView.bmp")
        If IO.File.Exists(file) Then
            bmp = Bitmap.FromFile(file)
            Return bmp
        End If

        file = IO.Path.Combine(My.Application.Info.DirectoryPath, "Resources\PluginCtlImageView.jpg")
        If IO.File.Exists(file) Then
            bmp = Bitmap.FromFile(file)
            Return bmp
        End If

        bmp = New Bitmap(100, 100)
        Return bmp

    End Function

    ''' <summary>
    ''' The layout file becomes &lt;strComDocsAppUserDir&gt;\&lt;strFrmName&gt;_&lt;control
    ''' Name&gt;_UltraToolbarsManager1.xml.
    ''' </summary>
    Public Sub Init(strFrmName As String, strComDocsAppUserDir As String)
        Try
            _frmName = strFrmName
            _ComDocsAppUserDir = strComDocsAppUserDir
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub LoadLayout()
        Try
            UltraTbsMngInit()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The layout is written only when clsGlobal.LayoutSave is set, to the same path
    ''' UltraTbsMngInit builds; the call on clsGlobal.RmI runs either way.
    ''' </summary>
    Public Sub SaveLayout()
        Dim strFile As String = ""

        Try

            If clsGlobal.LayoutSave Then
                strFile = IO.Path.Combine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(strFile, True)
            End If

            clsGlobal.RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Describes tools, the popup, the docked bar and the ribbon tabs as dictionaries and hands
    ''' them with the layout path to MelneNor.UTbsMng.Init, then localizes the manager, allows
    ''' customizing and creates a restore point. Errors are shown in a message box and leave the
    ''' manager as far as it got.
    ''' </summary>
    Private Sub UltraTbsMngInit()

        Dim dicUtT As Dictionary(Of String, MelneNor.cUT) = Nothing
        Dim dicUtB As Dictionary(Of String, MelneNor.cUB) = Nothing
        Dim lstUtP As List(Of MelneNor.cUTP) = Nothing
        Dim dicUrT As Dictionary(Of String, MelneNor.cURT) = Nothing
        Dim lstUrF As List(Of String) = Nothing
        Dim strFile As String = ""
        Try

            '-------------------------
            'UltraToolbars aufbauen
            '-------------------------

            '----------------------------------------------
            ' Tool-Dictionary erstellen 
            '----------------------------------------------
            dicUtT = New Dictionary(Of String, MelneNor.cUT)
            ' These keys must match the ones tested in UltraToolbarsManager1_ToolClick and the
            ' popup name shown in Panel1_MouseUp.
            dicUtT.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            dicUtT.Add("ToolZoomAll", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUtT.Add("ToolZoomNormal", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUtT.Add("ToolRotate", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUtT.Add("MenuPopupImage", New MelneNor.cUT(MelneNor.enumToolType.PopupMenue, ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() _
                                                     {New MelneNor.cUTP("ToolZoomAll", DefaultableBoolean.Default) _
                                                    , New MelneNor.cUTP("ToolZoomNormal", DefaultableBoolean.Default) _
                                                    , New MelneNor.cUTP("ToolRotate", DefaultableBoolean.Default) _
                                                    , New MelneNor.cUTP("ToolCustomize", DefaultableBoolean.True) _
                                                     })))
            '----------------------------------------------
            ' Bar-Dictionary erstellen 
            '----------------------------------------------
            dicUtB = New Dictionary(Of String, MelneNor.cUB)
            lstUtP = New List(Of MelneNor.cUTP)
            ' The right-docked bar gets each key starting with "Tool", so the four buttons but not
            ' MenuPopupImage; a new tool named that way joins the bar without further changes.
            For Each item As KeyValuePair(Of String, MelneNor.cUT) In dicUtT
                If item.Key.StartsWith("Tool") Then
                    lstUtP.Add(New MelneNor.cUTP(item.Key, DefaultableBoolean.False))
                End If
            Next
            dicUtB.Add("TbBar", New MelneNor.cUB(DockedPosition.Right, 0, 0, False, False, lstUtP))

            '----------------------------------------------
            ' Gruppen-Dictionary erstellen 
            '----------------------------------------------
            dicUrT = UltraTbsMngInitRibbon()

            lstUrF = New List(Of String)

            '----------------------------------------------
            ' UltraToolbarsManager1 initialisieren
            '----------------------------------------------
            strFile = IO.Path.Combine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, dicUtT, dicUtB, dicUrT, strFile, lstUrF)

            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.RmI, "MenuPopupImage")

            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            UltraToolbarsManager1.CreateRestorePoint()
            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds two ribbon tabs, RibbonTabView with a group for the zoom and rotate tools and
    ''' RibbonTabLayout with a group for Customize, keyed by tab and group names.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim dicUrG As Dictionary(Of String, MelneNor.cURTG) = Nothing
        Dim dicUrT As New Dictionary(Of String, MelneNor.cURT)

        dicUrG = New Dictionary(Of String, MelneNor.cURTG)
        dicUrG.Add("RibbonTabView_Settings", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() _
                             {New MelneNor.cUTP("ToolZoomAll", DefaultableBoolean.False) _
                            , New MelneNor.cUTP("ToolZoomNormal", DefaultableBoolean.False) _
                            , New MelneNor.cUTP("ToolRotate", DefaultableBoolean.False) _
                             })))
        dicUrT.Add("RibbonTabView", New MelneNor.cURT(False, dicUrG))

        dicUrG = New Dictionary(Of String, MelneNor.cURTG)
        dicUrG.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() _
                             {New MelneNor.cUTP("ToolCustomize", DefaultableBoolean.False) _
                            })))
        dicUrT.Add("RibbonTabLayout", New MelneNor.cURT(False, dicUrG))

        Return dicUrT
    End Function

    ''' <summary>
    ''' An empty key does nothing; unknown keys fall through as well.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "" Then
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolZoomAll" Then
                ImageZoomAll()
            ElseIf e.Tool.Key = "ToolZoomNormal" Then
                ImageZoomNormal()
            ElseIf e.Tool.Key = "ToolRotate" Then
                ' Rotates the bitmap itself 90 degrees clockwise, so the rotation lasts until
                ' another image is loaded, then refits because width and height swap.
                _Img.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
                ImageZoomAll()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Loops while a path is queued: each pass takes the queued path, decodes it and clears the
    ''' queue only if it still holds that path. e.Result keeps only the last decoded image, so
    ''' RunWorkerCompleted shows the newest file; exceptions end the loop silently.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Try
            Panel1.UseWaitCursor = True
            While (_fileQueue.Length <> 0)
                _fileQueueBgw = _fileQueue
                If (_fileQueue = _fileQueueBgw) Then
                    e.Result = GetBmp(_fileQueueBgw)
                    ' A path queued by Filename while this one was decoding stays for the next pass.
                    Threading.Interlocked.CompareExchange(_fileQueue, "", _fileQueueBgw)
                    _fileQueueBgw = ""
                End If
            End While

        Catch ex As System.Exception

        End Try

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged

    End Sub

    ''' <summary>
    ''' Shows the decoded image fitted to the panel and clears the wait cursor that DoWork set.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            ' A non-Image result makes the cast throw, which the empty Catch swallows before the
            ' queue check.
            _Img = CType(e.Result, Image)
            ImageZoomAll()
            Panel1.UseWaitCursor = False
            ' A path queued after DoWork's last pass is loaded now.
            If _fileQueue.Length <> 0 Then Filename = _fileQueue

        Catch
        End Try

    End Sub

End Class
