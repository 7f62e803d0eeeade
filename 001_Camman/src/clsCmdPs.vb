' Evaluates $(Match(text,pattern)) expressions inside a parameter string and replaces each with
' the first regex match it produces. GetLstCmdP splits the string into expression items with their
' parameters, ReplaceMatch evaluates the Match items and then substitutes their results back into
' the text, and clsCmdP carries each item between the two steps.
Imports MelneNor
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text

Public Class clsCmdPs

  ' ##############################################################################################################################################
  ' Convert $(Match($(),)) und noch viel mehr
  ' ##############################################################################################################################################
  Public Shared Function ReplaceMatch(ByVal strPars As String) As String

    Try
      ' Strings without a Match expression are returned unchanged, without running the pattern.
      If strPars.IndexOf("$(Match(", StringComparison.CurrentCultureIgnoreCase) > -1 Then
        ' Alternatives are tried in order, so the named forms come before the last one, which
        ' takes any $( up to the next ')'. A Match ends at the first ')))', or at the first '))'
        ' when no ')))' follows; the other named forms at the first '))'.
        Dim strMatchPattern As String =
          "(?=[/$][/(]Match[/(])(.*?)(?>[/)][/)][/)])|" &
          "(?=[/$][/(]Match[/(])(.*?)(?>[/)][/)])|" &
          "(?=[/$][/(]Left[/(])(.*?)(?>[/)][/)])|" &
          "(?=[/$][/(]Right[/(])(.*?)(?>[/)][/)])|" &
          "(?=[/$][/(]Mid[/(])(.*?)(?>[/)][/)])|" &
          "(?=[/$][/(]SelFiles[/(])(.*?)(?>[/)][/)])|" &
          "(?=[/$][/(]P[IDP][PD][/(])(.*?)(?>[/)][/)])|" &
          "(?=[/$][/(])(.*?)(?>[/)])"
        Dim lstCmdP As List(Of clsCmdP) = clsCmdPs.GetLstCmdP(strPars, strMatchPattern)
        'strPars  = $(Match($(file(mdl)),/mod/*))
        For Each cmdP As clsCmdP In lstCmdP
          If cmdP.P.StartsWith("$(Match(", StringComparison.CurrentCultureIgnoreCase) Then
            ' When the first parameter names an existing file, the pattern runs against the file's
            ' UTF-8 contents instead of the literal text.
            If File.Exists(cmdP.P1) Then cmdP.P1 = File.ReadAllText(cmdP.P1, System.Text.Encoding.UTF8)
            Dim mc As MatchCollection = Regex.Matches(cmdP.P1, cmdP.P2, RegexOptions.IgnoreCase)
            ' Only the first match is kept; with none, V stays empty and the expression is removed
            ' from the string.
            For Each m As Match In mc
              cmdP.V = m.Value
              Exit For
            Next
          End If
        Next
        ' Substitution runs as a separate pass after every value is computed; only Match items are
        ' replaced, and the other parsed forms stay in the text.
        For Each cmdP As clsCmdP In lstCmdP
          If cmdP.P.StartsWith("$(Match(", StringComparison.CurrentCultureIgnoreCase) Then
            ' Every occurrence of the expression text is replaced, ignoring case.
            strPars = MelneNor.Text.Vb6Replace(strPars, cmdP.P, cmdP.V, 1, -1, StringComparison.CurrentCultureIgnoreCase)
          End If
        Next
      End If
      Return strPars
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      ' On error the string is returned as far as it had been replaced at that point.
      Return strPars
    End Try

  End Function

  Private Shared Function GetLstCmdP(ByVal strPars As String, ByVal p0 As String)

    Dim lstCmdP As New List(Of clsCmdP) 'item1=Command; item2=par1; item3=par2
    Dim sb As New StringBuilder
    Dim mc As MatchCollection = Regex.Matches(strPars, p0, RegexOptions.IgnoreCase)
    For Each m As Match In mc
      sb.AppendLine(m.Value)
      Dim cmdP As New clsCmdP
      cmdP.P = m.Value
      If m.Value.StartsWith("$(Match(", StringComparison.CurrentCultureIgnoreCase) Then
        'P(0)=Command; P(1)=Par1; P(2)=Par2
        Dim iStart As Integer = "$(Match(".Length
        ' The command prefix and the closing two characters are cut off; e.g.
        ' $(Match(C:\a.txt,ab+)) leaves C:\a.txt,ab+, which the split at the first comma turns
        ' into P1 C:\a.txt and P2 ab+.
        Dim pars As String = m.Value.Substring(iStart, m.Value.Length - 2 - iStart)
        ' The limit of two keeps later commas inside the pattern, so a regex such as a{1,3}
        ' survives intact.
        Dim vars() As String = pars.Split(",".ToCharArray(), 2)
        For iV As Integer = vars.GetLowerBound(0) To vars.GetUpperBound(0)
          If iV = 0 Then
            cmdP.P1 = vars(iV).Trim()
          ElseIf iV = 1 Then
            cmdP.P2 = vars(iV).Trim()
          End If
          sb.AppendLine(vbTab & vars(iV).Trim())
        Next
      ElseIf m.Value.StartsWith("$(Mid(", StringComparison.CurrentCultureIgnoreCase) Then
        'P(0)=Command; P(1)=Par1; P(2)=Par2
        Dim iStart As Integer = "$(Mid(".Length
        Dim pars As String = m.Value.Substring(iStart, m.Value.Length - 2 - iStart)
        Dim vars() As String = pars.Split(",".ToCharArray(), 2)
        For iV As Integer = vars.GetLowerBound(0) To vars.GetUpperBound(0)
          If iV = 0 Then
            cmdP.P1 = vars(iV).Trim()
          ElseIf iV = 1 Then
            cmdP.P2 = vars(iV).Trim()
          End If
          sb.AppendLine(vbTab & vars(iV).Trim())
        Next
      ElseIf m.Value.StartsWith("$(Left(", StringComparison.CurrentCultureIgnoreCase) Then
        Dim iStart As Integer = "$(Left(".Length
        Dim pars As String = m.Value.Substring(iStart, m.Value.Length - 2 - iStart)
        ' Left, Right and SelFiles take their whole inner text as the single parameter P1.
        cmdP.P1 = pars.Trim()
        sb.AppendLine(vbTab & pars.Trim())
      ElseIf m.Value.StartsWith("$(Right(", StringComparison.CurrentCultureIgnoreCase) Then
        Dim iStart As Integer = "$(Right(".Length
        Dim pars As String = m.Value.Substring(iStart, m.Value.Length - 2 - iStart)
        cmdP.P1 = pars.Trim()
        sb.AppendLine(vbTab & pars.Trim())
      ElseIf m.Value.StartsWith("$(SelFiles(", StringComparison.CurrentCultureIgnoreCase) Then
        Dim iStart As Integer = "$(SelFiles(".Length
        Dim pars As String = m.Value.Substring(iStart, m.Value.Length - 2 - iStart)
        cmdP.P1 = pars.Trim()
        sb.AppendLine(vbTab & pars.Trim())
      End If
      lstCmdP.Add(cmdP)
    Next
    Return lstCmdP

  End Function

  ''' <summary>
  ''' One parsed expression: P is the full matched text used for replacement, V its computed result,
  ''' and P1 and P2 its parameters; all start empty so string calls on them never meet Nothing.
  ''' </summary>
  Friend Class clsCmdP
    Public P As String
    Public V As String
    Public P1 As String
    Public P2 As String
    Sub New()
      P = ""
      V = ""
      P1 = ""
      P2 = ""
    End Sub
  End Class

End Class
