''' <summary>
''' A message box whose prompt is HTML, with the buttons of a MsgBoxStyle. Its size is kept in
''' the settings under strName.
''' </summary>
Public Class dlgMsgBoxHtml
    Inherits Form

    Private _StU As MelneNorSettings.MelneNorSettings

    Public Sub New(ByVal strPrompt As String, ByVal objMsgBoxStyle As MsgBoxStyle, ByVal strTitle As String,
                   ByVal strName As String, ByVal intFontSize As Integer, ByRef objStU As MelneNorSettings.MelneNorSettings)
        ' An empty strName falls back to the class name, so the form's Name is never empty.
        Name = If(String.IsNullOrEmpty(strName), "dlgMsgBoxHtml", strName)
        Text = strTitle
        Size = New Size(480, 320)
        StartPosition = FormStartPosition.CenterParent
        _StU = objStU

        ' Font sizes of zero or below become 10pt; for example, 12 gives font-size:12pt. The
        ' prompt is inserted as HTML without escaping, so its markup is rendered.
        Dim html As String = String.Format("<html><body style=""font-family:sans-serif;font-size:{0}pt"">{1}</body></html>", If(intFontSize > 0, intFontSize, 10), strPrompt)
        Dim view As Control
        Try
            ' Mono creates its WebBrowser without a browser engine: it draws nothing.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New PlatformNotSupportedException()
            view = New WebBrowser With {.DocumentText = html, .AllowWebBrowserDrop = False}
        Catch ex As Exception
            ' Without a browser engine the prompt is shown as plain text.
            view = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical,
                                     .Text = System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(strPrompt, "<[^>]*>", ""))}
        End Try
        ' The view comes from whichever branch succeeded, and it fills the space the bottom button
        ' panel leaves.
        view.Dock = DockStyle.Fill

        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
        Dim results As DialogResult()
        ' And &H7 keeps only the button-group bits and drops the icon and modality bits; for
        ' example, YesNo Or Critical is 4 Or 16 = 20, and 20 And 7 = 4, which is YesNo.
        Select Case objMsgBoxStyle And &H7
            ' Each list runs right to left, because the RightToLeft flow puts the first button at
            ' the right edge; OkCancel therefore shows OK, then Cancel, reading from the left.
            Case MsgBoxStyle.OkCancel : results = {DialogResult.Cancel, DialogResult.OK}
            Case MsgBoxStyle.AbortRetryIgnore : results = {DialogResult.Ignore, DialogResult.Retry, DialogResult.Abort}
            Case MsgBoxStyle.YesNoCancel : results = {DialogResult.Cancel, DialogResult.No, DialogResult.Yes}
            Case MsgBoxStyle.YesNo : results = {DialogResult.No, DialogResult.Yes}
            Case MsgBoxStyle.RetryCancel : results = {DialogResult.Cancel, DialogResult.Retry}
            Case Else : results = {DialogResult.OK}
        End Select
        For Each r As DialogResult In results
            Dim btn As New Button With {.Text = r.ToString(), .DialogResult = r}
            pnl.Controls.Add(btn)
            ' Esc gives Cancel where a Cancel button exists, or OK when OK is the only button.
            ' AbortRetryIgnore and YesNo get no CancelButton.
            If r = DialogResult.Cancel OrElse results.Length = 1 Then CancelButton = btn
        Next
        ' The view comes first in the collection, so the panel is docked first at the bottom and
        ' the view fills the rest.
        Controls.AddRange(New Control() {view, pnl})
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The stored size is applied before the base class raises Load.
        If _StU IsNot Nothing Then LayoutLoadSize(Me, _StU)
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _StU IsNot Nothing Then LayoutSaveSize(Me, _StU, True)
        MyBase.OnFormClosing(e)
    End Sub

End Class
