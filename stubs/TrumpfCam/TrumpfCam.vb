' Stand-in for the TRUMPF CAM (TruTops / PEPS), the host program that PluginExeTrumpfCamSap starts per machine with
' the machine's call (Machine.PepsCall, e.g. TrumpfCam.exe "$(FullFileJob)", the job <DirJob>\<name>.vdm). It reads
' the command file <name>.cmd beside the job ([PARAMETER] CMD, TmpMachine, DirNc): CMD=0 imports the drawing
' <name>.dxf beside it into the job <name>.vdm, CMD=1 makes the NC program <DirNc>\<name>.nc of the machine from
' that job. It answers in <name>.ini ([PARAMETER] cmd=0, err=the reason when the input is missing).
Imports System.IO

Module TrumpfCam

  Sub Main(ByVal args As String())
    Dim strCmdFile As String = Path.ChangeExtension(args(0).Replace("\"c, Path.DirectorySeparatorChar), ".cmd")
    Dim dicPara As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    For Each strLine As String In File.ReadAllLines(strCmdFile)
      Dim iPos As Integer = strLine.IndexOf("="c)
      If iPos > 0 Then dicPara(strLine.Substring(0, iPos)) = strLine.Substring(iPos + 1)
    Next
    Dim strDir As String = Path.GetDirectoryName(Path.GetFullPath(strCmdFile))
    Dim strName As String = Path.GetFileNameWithoutExtension(strCmdFile)
    Dim strJob As String = Path.Combine(strDir, strName & ".vdm")
    Dim strErr As String = ""
    If dicPara("CMD") = "0" Then
      Dim strDxf As String = Path.Combine(strDir, strName & ".dxf")
      If File.Exists(strDxf) Then
        File.WriteAllText(strJob, "JOB " & strName & Environment.NewLine & File.ReadAllText(strDxf))
      Else
        strErr = "DXF file missing: " & strDxf
      End If
    ElseIf File.Exists(strJob) Then
      File.WriteAllText(Path.Combine(dicPara("DirNc").Replace("\"c, Path.DirectorySeparatorChar), strName & ".nc"),
                        "NC " & strName & " MACHINE " & dicPara("TmpMachine") & Environment.NewLine)
    Else
      strErr = "Job file missing: " & strJob
    End If
    File.WriteAllText(Path.Combine(strDir, strName & ".ini"), "[PARAMETER]" & Environment.NewLine & "cmd=0" & Environment.NewLine & "err=" & strErr & Environment.NewLine)
  End Sub

End Module
