Imports SettingsIface
Imports BrariTro
Imports MelneNorSettings
Imports GalbeVex
Imports EvteVik
Imports MelneNorResources

''' <summary>
''' Turns one placeholder spec into the token to search for and the way to fill it. The constructor
''' wraps the spec in "$(" and ")" to build Find and takes the text before any "(" as Field. The
''' comma-separated arguments after it give an array index and an optional length or quoted
''' separator, which sets ReplaceType.
''' </summary>
Public Class clsItemReplace

    Public ReplaceType As enumReplaceType
    Public Find As String
    Public Field As String
    ''' <summary>
    ''' Stays -1 when the spec has no "(" argument list.
    ''' </summary>
    Public AryIndex As Integer
    Public StrFromLineLength As Integer
    Public StrToLineSeparator As String

    Public Sub New(value As String)

        Dim strA() As String = Nothing
        Dim strB() As String = Nothing

        ReplaceType = enumReplaceType.Normal
        Find = "$(" & value & ")"
        Field = ""
        AryIndex = -1
        StrFromLineLength = 0
        StrToLineSeparator = ""
        strA = value.Split("(")
        Field = strA(0).Trim()
        If (strA.Length > 1) Then
            ' The opening paren inside the spec needs a second closer, so spec Name(2,10 gives
            ' Find $(Name(2,10)), Field Name, AryIndex 2, StrFromLineLength 10.
            Find = Find & ")"
            strB = strA(1).Split(",")
            If (strB.Length > 0) Then
                AryIndex = Integer.Parse(strB(0).Trim)
            Else
                AryIndex = -1
            End If
            If (strB.Length > 1) Then
                ' A quote in the second argument selects separator mode: "1,';'" gives
                ' separator ";". Without a quote the argument must be an integer, or
                ' Integer.Parse throws.
                If strB(1).IndexOf("'") = -1 Then
                    StrFromLineLength = Integer.Parse(strB(1).Trim)
                    ReplaceType = enumReplaceType.StrFromLine
                Else
                    StrToLineSeparator = strB(1).Trim().Replace("'", "")
                    ReplaceType = enumReplaceType.StrToLine
                End If
            End If
        End If

    End Sub

End Class
