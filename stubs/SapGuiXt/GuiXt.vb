' Stand-in for SAP GUI with GuiXT (guixt.exe / saplgpad.exe), the host program that PluginExePriteRenGuixt starts
' with the CSV file it filled. It takes the call and notes it in guixt.log in the temporary folder, one line per
' call: the time and the arguments.
Imports System.IO

Module GuiXt

  Sub Main(ByVal args As String())
    File.AppendAllText(Path.Combine(Path.GetTempPath(), "guixt.log"), Now.ToString("s") & " " & String.Join(" ", args) & Environment.NewLine)
  End Sub

End Module
