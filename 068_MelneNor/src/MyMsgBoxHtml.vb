''' <summary>
''' Creates a dlgMsgBoxHtml from the prompt, style, title, name, font size and settings object,
''' shows it modally over owner, disposes it and returns its result.
''' </summary>
Public Class MyMsgBoxHtml

    Public Shared Function Show(ByVal owner As IWin32Window, ByVal strPrompt As String, ByVal objMsgBoxStyle As MsgBoxStyle, _
                                ByVal strTitle As String, ByVal strName As String, ByVal intFontSize As Integer, _
                                ByRef objStU As MelneNorSettings.MelneNorSettings) As DialogResult
        Using dlg As New dlgMsgBoxHtml(strPrompt, objMsgBoxStyle, strTitle, strName, intFontSize, objStU)
            Return dlg.ShowDialog(owner)
        End Using
    End Function

End Class
