' Writes debug output prefixed with the calling method's name, taken from stack frame 1, in DEBUG
' builds only.
Imports System.Windows.Forms

Friend Class clsGlobal

    Public Shared Sub DebugPrint(message As String)
#If DEBUG Then
        Dim callers As New StackTrace
        Debug.WriteLine(callers.GetFrame(1).GetMethod.Name + "=" + message)
#End If
    End Sub


End Class
