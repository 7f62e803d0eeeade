Imports System.IO

''' <summary>
''' Extras - file search check: lists the files below a folder in every file search mode and shows
''' the count and time of each, so the fastest mode can be set as FileSearchMode.
''' </summary>
Public Class dlgFileSearchCheck
  Inherits dlgInfo

  Friend WithEvents TextBoxDir As System.Windows.Forms.TextBox
  Friend WithEvents TextBoxResult As System.Windows.Forms.TextBox

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.TextBoxDir = New System.Windows.Forms.TextBox() With {.Name = "TextBoxDir", .Dock = System.Windows.Forms.DockStyle.Top}
    Me.TextBoxResult = New System.Windows.Forms.TextBox() With {
      .Name = "TextBoxResult", .Dock = System.Windows.Forms.DockStyle.Fill, .Multiline = True, .ReadOnly = True,
      .ScrollBars = System.Windows.Forms.ScrollBars.Vertical, .WordWrap = False, .Font = New System.Drawing.Font("Consolas", 10)}
    Me.Panel1.Controls.Add(Me.TextBoxResult)
    Me.Panel1.Controls.Add(Me.TextBoxDir)
    Me.OK_Button.Text = "Start"
    Me.Name = "dlgFileSearchCheck"
  End Sub

  Private Sub dlgFileSearchCheck_Load(sender As Object, e As EventArgs) Handles Me.Load
    Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Dateisuche prüfen")
    ' With no AcceptButton, pressing Enter in TextBoxDir does not start the check.
    Me.AcceptButton = Nothing
    ' The folder is read from the per-user setting Me.Name & ".Dir", the same key that OK writes
    ' back.
    TextBoxDir.Text = CStr(clsGlobal.StU(Me.Name & ".Dir", EvteVik.EvteVik.ComDocsAppDir))
  End Sub

  ''' <summary>OK starts the check instead of closing the dialog.</summary>
  Public Overrides Sub OK_Button_Click(sender As Object, e As EventArgs)
    Try
      Dim strDir As String = TextBoxDir.Text.Trim
      ' A folder that does not exist ends the check silently and leaves the previous result in
      ' place.
      If Not Directory.Exists(strDir) Then Exit Sub
      ' The folder is stored only once it exists.
      clsGlobal.StU(Me.Name & ".Dir", Nothing) = strDir
      ' Every mode uses the same FileSearchDepth value, so the counts of the modes can be
      ' compared.
      Dim intDepth As Integer = CInt(clsGlobal.StA("FileSearchDepth", -1))
      Dim sb As New System.Text.StringBuilder
      Using New MelneNor.WaitCursor
        For Each mode As EvteVik.enumFileSearchMode In New EvteVik.enumFileSearchMode() {
            EvteVik.enumFileSearchMode.Normal, EvteVik.enumFileSearchMode.Parallel, EvteVik.enumFileSearchMode.Dos,
            EvteVik.enumFileSearchMode.DosParallel, EvteVik.enumFileSearchMode.Api, EvteVik.enumFileSearchMode.ApiParallel,
            EvteVik.enumFileSearchMode.NormalwSp, EvteVik.enumFileSearchMode.ParallelwSp}
          ' A fresh stopwatch per mode times only the listing and its Count.
          Dim sw As Stopwatch = Stopwatch.StartNew
          Dim intCount As Integer = EvteVik.EvteVik.GetFileListSearchPatternLike(strDir, intDepth, mode, "*", "*").Count
          sw.Stop()
          ' The mode name is padded to 12 characters, and the count and milliseconds are
          ' right-aligned in 8 characters, for example "Normal           1234       56 ms".
          sb.AppendLine(String.Format("{0,-12} {1,8} {2,8} ms", mode.ToString, intCount, sw.ElapsedMilliseconds))
        Next
      End Using
      ' The text appears only after all eight modes have finished. An exception in any mode skips
      ' the output and shows the message instead.
      TextBoxResult.Text = sb.ToString
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
