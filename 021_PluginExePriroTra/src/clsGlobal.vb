''' <summary>
''' Holds program-wide shared state: the resource manager, the settings stores, layout flags and
''' file paths. GetMethod walks the current stack from the innermost frame, collecting method names
''' until it meets a virtual method, then reverses the list and drops its own name. It returns the
''' next name, which is normally its caller's. If the caller is virtual, it returns "GetMethod", and
''' on any exception it returns an empty string.
''' </summary>
Public Class clsGlobal
    Public Shared Rm As MelneNorResources.MelneNorResourceManager
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared Size16 As Size = New Size(16, 16)
    Public Shared LayoutSave As Boolean = True
    Public Shared bolLayoutRemove As Boolean = False
    Public Shared LogFile As String = ""
    Public Shared IniFile As String = ""

    '--------- Class Methods --------------------------------------------------------------------------------------------
    Public Shared Function GetMethod() As String
        Dim meth As String = String.Empty
        Dim stack As New List(Of String)

        Try
            Dim curStack As New StackTrace(True)
            For i As Integer = 0 To curStack.FrameCount - 1
                Dim curMethod As System.Reflection.MethodBase
                curMethod = curStack.GetFrame(i).GetMethod
                If curMethod.IsVirtual Then Exit For

                stack.Add(curMethod.Name)
            Next

            stack.Reverse()
            If stack.Count > 1 Then stack.RemoveAt(stack.Count - 1)
            If stack.Count = 0 Then Return ""

            Return stack.Item(stack.Count - 1)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


End Class
