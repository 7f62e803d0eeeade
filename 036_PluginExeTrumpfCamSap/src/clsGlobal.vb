''' <summary>
''' The settings stores of the program: its own (StA, StU) and Camman's (StACam), the resource manager and the
''' program's files (log, debug log, ini).
''' </summary>
Public Class clsGlobal
    Public Shared Rm As MelneNorResources.MelneNorResourceManager
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared LayoutSave As Boolean = True
    Public Shared LogFile As String = ""
    Public Shared LogFileDebug As String = ""
    Public Shared IniFile As String = ""

    '--------- Class Methods --------------------------------------------------------------------------------------------
    ''' <summary>The name of the calling method, for the log.</summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Shared Function GetMethod() As String
        Try
            ' Frame 0 is GetMethod itself and frame 1 is its caller.
            Return New StackTrace().GetFrame(1).GetMethod.Name
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
