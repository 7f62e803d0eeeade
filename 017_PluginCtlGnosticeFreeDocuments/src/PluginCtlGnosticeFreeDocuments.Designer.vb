<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginCtlGnosticeFreeDocuments
  Inherits System.Windows.Forms.UserControl

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim FormatterSettings1 As Gnostice.Documents.FormatterSettings = New Gnostice.Documents.FormatterSettings()
    Dim TXTFormatterSettings1 As Gnostice.Documents.TXTFormatterSettings = New Gnostice.Documents.TXTFormatterSettings()
    Dim PageSettings1 As Gnostice.Documents.PageSettings = New Gnostice.Documents.PageSettings()
    Dim margins1 As Gnostice.Documents.Margins = New Gnostice.Documents.Margins()
    Dim RenderingSettings1 As Gnostice.Graphics.RenderingSettings = New Gnostice.Graphics.RenderingSettings()
    Dim ImageRenderingSettings1 As Gnostice.Graphics.ImageRenderingSettings = New Gnostice.Graphics.ImageRenderingSettings()
    Dim LineArtRenderingSettings1 As Gnostice.Graphics.LineArtRenderingSettings = New Gnostice.Graphics.LineArtRenderingSettings()
    Dim ResolutionSettings1 As Gnostice.Graphics.ResolutionSettings = New Gnostice.Graphics.ResolutionSettings()
    Dim TextRenderingSettings1 As Gnostice.Graphics.TextRenderingSettings = New Gnostice.Graphics.TextRenderingSettings()
    Me.DocumentViewer1 = New Gnostice.Documents.Controls.WinForms.DocumentViewer()
    Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.tsZoomMode = New System.Windows.Forms.ToolStripComboBox()
    Me.tsZoomPercent = New System.Windows.Forms.ToolStripTextBox()
    Me.ContextMenuStrip1.SuspendLayout()
    Me.SuspendLayout()
    '
    'DocumentViewer1
    '
    Me.DocumentViewer1.BackColor = System.Drawing.SystemColors.ControlDark
    Me.DocumentViewer1.BorderWidth = 10
    Me.DocumentViewer1.ContextMenuStrip = Me.ContextMenuStrip1
    Me.DocumentViewer1.CurrentPage = 0
    Me.DocumentViewer1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.DocumentViewer1.HScrollBar.LargeChange = 40
    Me.DocumentViewer1.HScrollBar.SmallChange = 20
    Me.DocumentViewer1.HScrollBar.Value = 0
    Me.DocumentViewer1.HScrollBar.Visibility = Gnostice.Documents.Controls.WinForms.ScrollBarVisibility.Show
    Me.DocumentViewer1.Location = New System.Drawing.Point(0, 0)
    Me.DocumentViewer1.Name = "DocumentViewer1"
    Me.DocumentViewer1.NavigationPane.ActivePage = Nothing
    Me.DocumentViewer1.NavigationPane.Location = New System.Drawing.Point(0, 0)
    Me.DocumentViewer1.NavigationPane.Name = ""
    Me.DocumentViewer1.NavigationPane.TabIndex = 0
    Me.DocumentViewer1.NavigationPane.Visibility = Gnostice.Documents.Controls.WinForms.Visibility.Show
    Me.DocumentViewer1.NavigationPane.Visible = False
    Me.DocumentViewer1.NavigationPane.WidthPercentage = 20
    Me.DocumentViewer1.PageLayout = Nothing
    Me.DocumentViewer1.PageRotation = Gnostice.Documents.Controls.WinForms.RotationAngle.Rotate0
    TXTFormatterSettings1.Font = New System.Drawing.Font("Calibri", 12.0!)
    PageSettings1.Height = 11.6929!
    margins1.Bottom = 1.0!
    margins1.Footer = 0.0!
    margins1.Header = 0.0!
    margins1.Left = 1.0!
    margins1.Right = 1.0!
    margins1.Top = 1.0!
    PageSettings1.Margin = margins1
    PageSettings1.Orientation = Gnostice.Graphics.Orientation.Portrait
    PageSettings1.PageSize = Gnostice.Documents.PageSize.Letter
    PageSettings1.Width = 8.2677!
    TXTFormatterSettings1.PageSettings = PageSettings1
    FormatterSettings1.TXT = TXTFormatterSettings1
    Me.DocumentViewer1.Preferences.FormatterSettings = FormatterSettings1
    Me.DocumentViewer1.Preferences.KeyNavigation = True
    ImageRenderingSettings1.CompositingMode = Gnostice.Graphics.CompositingMode.SourceCopy
    ImageRenderingSettings1.CompositingQuality = Gnostice.Graphics.CompositingQuality.Default
    ImageRenderingSettings1.InterpolationMode = Gnostice.Graphics.InterpolationMode.HighQualityBicubic
    ImageRenderingSettings1.PixelOffsetMode = Gnostice.Graphics.PixelOffsetMode.Default
    RenderingSettings1.Image = ImageRenderingSettings1
    LineArtRenderingSettings1.SmoothingMode = Gnostice.Graphics.SmoothingMode.HighQuality
    RenderingSettings1.LineArt = LineArtRenderingSettings1
    ResolutionSettings1.DpiX = 96.0!
    ResolutionSettings1.DpiY = 96.0!
    ResolutionSettings1.ResolutionMode = Gnostice.Graphics.ResolutionMode.Screen
    RenderingSettings1.Resolution = ResolutionSettings1
    TextRenderingSettings1.TextContrast = 3
    TextRenderingSettings1.TextRenderingHint = Gnostice.Graphics.TextRenderingHint.AntiAliasGridFit
    RenderingSettings1.Text = TextRenderingSettings1
    Me.DocumentViewer1.Preferences.RenderingSettings = RenderingSettings1
    Me.DocumentViewer1.Preferences.Units = Gnostice.Graphics.MeasurementUnit.Inch
    Me.DocumentViewer1.Size = New System.Drawing.Size(150, 150)
    Me.DocumentViewer1.TabIndex = 0
    Me.DocumentViewer1.VScrollBar.LargeChange = 40
    Me.DocumentViewer1.VScrollBar.SmallChange = 20
    Me.DocumentViewer1.VScrollBar.Value = 0
    Me.DocumentViewer1.VScrollBar.Visibility = Gnostice.Documents.Controls.WinForms.ScrollBarVisibility.Show
    Me.DocumentViewer1.Zoom.ZoomMode = Gnostice.Documents.Controls.WinForms.ZoomMode.FitWidth
    Me.DocumentViewer1.Zoom.ZoomPercent = 100.0R
    '
    'ContextMenuStrip1
    '
    Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsZoomMode, Me.tsZoomPercent})
    Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
    Me.ContextMenuStrip1.Size = New System.Drawing.Size(182, 56)
    '
    'tsZoomMode
    '
    Me.tsZoomMode.Name = "tsZoomMode"
    Me.tsZoomMode.Size = New System.Drawing.Size(121, 23)
    '
    'tsZoomPercent
    '
    Me.tsZoomPercent.Name = "tsZoomPercent"
    Me.tsZoomPercent.Size = New System.Drawing.Size(100, 23)
    '
    'PluginCtlGnosticeFreeDocuments
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.DocumentViewer1)
    Me.Name = "PluginCtlGnosticeFreeDocuments"
    Me.ContextMenuStrip1.ResumeLayout(False)
    Me.ContextMenuStrip1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents DocumentViewer1 As Gnostice.Documents.Controls.WinForms.DocumentViewer
  Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents tsZoomMode As System.Windows.Forms.ToolStripComboBox
  Friend WithEvents tsZoomPercent As System.Windows.Forms.ToolStripTextBox

End Class
