' Shared helpers giving the application and temp folders used to build file paths, and NZ, which
' swaps Nothing or DBNull for a caller-given default, so an empty XML cell can become "".
Imports System
Imports System.Data.Odbc
Imports System.IO

Public Class clsGlobal
    Public Shared Function AppDir() As String
        AppDir = My.Application.Info.DirectoryPath
    End Function
    Public Shared Function TmpDir() As String
        TmpDir = IO.Path.GetTempPath()
    End Function
    Public Shared Function NZ(Value As Object, DefaultValue As Object) As Object
        If IsNothing(Value) Then
            Return DefaultValue
        ElseIf IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function
End Class
