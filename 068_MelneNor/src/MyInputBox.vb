''' <summary>
''' Builds a MyInputBox2 form, copies the input type, prompt, caption, default value and button
''' images onto it, and shows it modally. Only when the dialog returns OK is newValue set from
''' InputResponse; otherwise the caller's variable is left unchanged. The form is closed and
''' disposed before the result returns.
''' </summary>
Public Class MyInputBox
    Public Shared Function Show(ByVal inputBoxType As enumInputBoxType, ByVal prompt As String,
                                 ByVal title As String, ByVal defaultValue As String,
                                 ByRef newValue As Object,
                                 ByVal btnOK_Image As System.Drawing.Image,
                                 ByVal btnCancel_Image As System.Drawing.Image) As DialogResult

        Dim frm As New MyInputBox2()
        With frm
            .InputBoxType = inputBoxType
            .FormPrompt = prompt
            .FormCaption = title
            .DefaultValue = defaultValue
            .btnOK_Image = btnOK_Image
            .btnCancel_Image = btnCancel_Image
        End With
        Dim Result As DialogResult = frm.ShowDialog

        If Result = DialogResult.OK Then
            newValue = frm.InputResponse
        End If
        frm.Close()
        frm.Dispose()
        Return Result
    End Function

End Class
