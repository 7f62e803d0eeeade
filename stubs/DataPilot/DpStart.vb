' Stand-in for DataPilot's start program (DPSTART.exe), the host program that PluginExePriteRenDataPilot starts with
' the machine's REG file after it prepared the NC and DXF files. It takes the call and notes it in DPSTART.log in the
' temporary folder, one line per call: the time and the arguments.
Imports System.IO

Module DpStart

  Sub Main(ByVal args As String())
    File.AppendAllText(Path.Combine(Path.GetTempPath(), "DPSTART.log"), Now.ToString("s") & " " & String.Join(" ", args) & Environment.NewLine)
  End Sub

End Module
