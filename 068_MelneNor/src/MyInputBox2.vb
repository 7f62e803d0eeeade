''' <summary>
''' The input box of MyInputBox: a prompt, one text field and OK/Cancel. OK is accepted only when
''' the text is a value of InputBoxType; InputResponse then holds that value.
''' </summary>
Public Class MyInputBox2
    Inherits Form

    ''' <summary>
    ''' btnOK_Click picks its parse rule from this value. typeText, and any value with no Case of
    ''' its own, takes the text as typed.
    ''' </summary>
    Public InputBoxType As enumInputBoxType = enumInputBoxType.typeText
    Public FormPrompt As String = ""
    Public FormCaption As String = ""
    Public DefaultValue As String = ""
    Public btnOK_Image As Image = Nothing
    Public btnCancel_Image As Image = Nothing
    ''' <summary>
    ''' This stays Nothing until an entry is accepted. Each OK click sets it again, so a rejected
    ''' entry leaves Nothing.
    ''' </summary>
    Public InputResponse As Object = Nothing

    Private lblPrompt As New Label With {.Dock = DockStyle.Top, .Height = 40}
    Private txtValue As New TextBox With {.Dock = DockStyle.Top}
    ''' <summary>
    ''' btnOK has no DialogResult, so clicking it does not close the form; only btnOK_Click can
    ''' close it after a valid entry. btnCancel closes the form at once.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Text = "OK", .Dock = DockStyle.Right, .ImageAlign = ContentAlignment.MiddleLeft}
    Private btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right, .ImageAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        Name = "MyInputBox2"
        Size = New Size(340, 140)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        ' Both buttons dock right, and the one docked first sits outermost, so Cancel ends up at
        ' the right edge with OK to its left.
        pnl.Controls.AddRange(New Control() {btnOK, btnCancel})
        ' The control added last docks first, so lblPrompt sits at the top, txtValue below it, and
        ' pnl at the bottom.
        Controls.AddRange(New Control() {pnl, txtValue, lblPrompt})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The public fields are copied only on Load, so callers must set them before showing the
        ' form.
        Text = FormCaption
        lblPrompt.Text = FormPrompt
        txtValue.Text = DefaultValue
        btnOK.Image = btnOK_Image
        btnCancel.Image = btnCancel_Image
        MyBase.OnLoad(e)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Numeric kinds parse the trimmed text, but typeText returns Text untrimmed.
        Dim s As String = txtValue.Text.Trim()
        Dim i16 As Short, i32 As Integer, d As Double
        Select Case InputBoxType
            Case enumInputBoxType.typeNatural
                ' "12" gives 12, while "-5" parses but fails the >= 0 test and is rejected.
                If Integer.TryParse(s, i32) AndAlso i32 >= 0 Then InputResponse = i32 Else InputResponse = Nothing
            Case enumInputBoxType.typeInt16
                ' "40000" is out of Short range, so TryParse fails and the entry is rejected.
                If Short.TryParse(s, i16) Then InputResponse = i16 Else InputResponse = Nothing
            Case enumInputBoxType.typeInt32
                If Integer.TryParse(s, i32) Then InputResponse = i32 Else InputResponse = Nothing
            Case enumInputBoxType.typeDouble
                If Double.TryParse(s, d) Then InputResponse = d Else InputResponse = Nothing
            Case Else
                InputResponse = txtValue.Text
        End Select
        If InputResponse Is Nothing Then
            ' On rejection the form stays open, with the text selected so the user can retype it.
            txtValue.SelectAll()
            txtValue.Focus()
        Else
            DialogResult = DialogResult.OK
        End If
    End Sub

End Class
