' Provides logging and resource helpers shared across the application. Both log methods format a
' "method | info | text" line, send it to My.Application.Log with the given severity, and append
' it to the shared Log buffer. GetMethod can supply the dotted call path for the method argument,
' and GetString returns formatted texts from the project resources for the current UI culture.
Imports System.Text
Imports System.Resources

Public Class clsGlobal
    ' ---------------------------------------------------------------------------------
    ' Variables
    ' ---------------------------------------------------------------------------------

    ' ---------------------------------------------------------------------------------
    ' Procedures / Functions
    ' ---------------------------------------------------------------------------------
    Public Shared Log As New StringBuilder

    Public Shared Sub LogWriteException(ex As Exception, severity As TraceEventType, methode As String, additionalInfo As String)
        Try
            ' https://learn.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming/computer-resources/how-to-write-an-entry-in-the-application-event-log

            Dim msg As String = String.Format("{0} | {1} | {2}", methode, additionalInfo, ex.Message)
            My.Application.Log.WriteEntry(msg, severity)
            Log.AppendLine(msg)
        Catch ex1 As Exception
            ' If writing the entry fails, the logging error itself is written instead of being
            ' rethrown.
            My.Application.Log.WriteException(ex1)
        End Try
    End Sub

    Public Shared Sub LogWriteEntry(message As String, severity As TraceEventType, methode As String, additionalInfo As String)
        Try
            ' https://learn.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming/computer-resources/how-to-write-an-entry-in-the-application-event-log

            Dim msg As String = String.Format("{0} | {1} | {2}", methode, additionalInfo, message)
            My.Application.Log.WriteEntry(msg, severity)
            Log.AppendLine(msg)
        Catch ex1 As Exception
            My.Application.Log.WriteException(ex1)
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to the resource name itself when no such resource exists or when formatting
    ''' fails, for example when the text holds {1} but only one argument is passed.
    ''' </summary>
    Public Shared Function GetString(name As String, ParamArray args() As Object) As String
        Try
            Dim res As String = My.Resources.Resources.ResourceManager.GetString(name)
            If IsNothing(res) Then
                Return name
            Else
                Return String.Format(res, args)
            End If
        Catch ex As Exception
            Return name
        End Try
    End Function

    ''' <summary>
    ''' Walks the stack from GetMethod outward until the first virtual method, then drops GetMethod
    ''' and the outermost frame it kept. With frames GetMethod, Inner, Outer and Main, none of them
    ''' virtual, the result is "Outer.Inner".
    ''' </summary>
    Public Shared Function GetMethod() As String
        Dim methodList As New List(Of String)
        Try
            Dim st As New StackTrace(True)
            For i As Integer = 0 To st.FrameCount - 1
                Dim sf As StackFrame = st.GetFrame(i)
                Dim mb As Reflection.MethodBase = sf.GetMethod()
                If mb.IsVirtual Then
                    Exit For
                End If
                methodList.Add(mb.Name)
            Next i
            methodList.Reverse()
            If methodList.Count > 0 Then
                methodList.RemoveAt(methodList.Count - 1)
            End If
            If methodList.Count > 0 Then
                methodList.RemoveAt(0)
            End If
            Return Join(methodList.ToArray(), ".")
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
