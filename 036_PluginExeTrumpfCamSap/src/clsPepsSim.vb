Imports System.Text.RegularExpressions

''' <summary>
''' Runs the TRUMPF CAM (PEPS) call of a machine and waits for its end; the test commands of the settings (Cmd)
''' are typed into the running program, one per line, as keyboard input.
''' </summary>
Public Class clsPepsSim

  ''' <summary>
  ''' Starts strCmd ("program args", the program quoted when it holds spaces), waits lSleep1 ms, types each
  ''' command of vCmd followed by lSleep2 ms, then waits up to lTimeOut ms (0 = without limit) for the end.
  ''' A failed start or a timeout (the program is ended) returns False with the reason in sCmdErr.
  ''' </summary>
  Public Shared Function ShellAndWaitForTermination(ByVal strCmd As String, ByVal nWinStyle As ProcessWindowStyle, ByRef sCmdErr As String,
                                                    ByVal lTimeOut As Long, ByVal lSleep1 As Long, ByVal lSleep2 As Long,
                                                    ByVal vCmd() As String) As Boolean
    Try
      Dim m As Match = Regex.Match(strCmd, "^\s*(""([^""]*)""|(\S+))\s*(.*)$")
      Dim psi As New ProcessStartInfo(m.Groups(2).Value & m.Groups(3).Value, m.Groups(4).Value)
      psi.UseShellExecute = False
      psi.WindowStyle = nWinStyle
      psi.RedirectStandardInput = True
      Using p As Process = Process.Start(psi)
        Threading.Thread.Sleep(CInt(lSleep1))
        For Each sCmd As String In vCmd
          If sCmd.Trim.Length > 0 AndAlso Not p.HasExited Then
            p.StandardInput.WriteLine(sCmd)
            Threading.Thread.Sleep(CInt(lSleep2))
          End If
        Next
        p.StandardInput.Close()
        If Not p.WaitForExit(If(lTimeOut > 0, CInt(lTimeOut), -1)) Then
          p.Kill()
          sCmdErr = String.Format("TimeOut ({0} ms): {1}", lTimeOut, strCmd)
          Return False
        End If
      End Using
      Return True
    Catch ex As Exception
      sCmdErr = ex.Message & ": " & strCmd
      Return False
    End Try
  End Function

End Class
